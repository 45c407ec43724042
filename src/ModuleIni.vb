' Declares Win32 INI-file functions for reading strings and integers and writing strings by
' section and key. These functions share the module-level path that callers pass as the file name.
Imports System.Runtime.InteropServices
Imports System.Text

Module ModuleIni

    Friend iniFile As String = Nothing

    ''' <summary>
    ''' Auto lets the platform pick the Unicode entry point. The buffer's capacity must be passed as
    ''' nSize, and the return value is the number of characters copied.
    ''' </summary>
    Declare Auto Function GetPrivateProfileString Lib "KERNEL32.DLL" _
    (ByVal lpAppName As String, _
     ByVal lpKeyName As String, _
     ByVal lpDefault As String, _
     ByVal lpReturnedString As StringBuilder, _
     ByVal nSize As Integer, _
     ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Without Auto this declaration marshals strings as ANSI.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" (ByVal _
        lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String,
        ByVal lpFileName As String) As Integer

    Declare Auto Function GetPrivateProfileInt Lib "KERNEL32.DLL" _
    (ByVal lpAppName As String, _
     ByVal lpKeyName As String, _
     ByVal nDefault As Integer, _
     ByVal lpFileName As String) As Integer

End Module
