' Groups the spline, line, arc and combined file paths with writers for spline, line, arc and log
' output.
Imports System.IO

Public Class Gear_TempFileClass
    Public eFilePath_SP As String
    Public eFilePath_LINE As String
    Public eFilePath_ARC As String
    Public eFilePath_ALL As String

    Public swFile_SP As StreamWriter
    Public swFile_Line As StreamWriter
    Public swFile_ARC As StreamWriter
    Public swFile_Log As StreamWriter

End Class
