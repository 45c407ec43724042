' Stand-in for SolidWorksTools and SolidWorksTools.File: the add-in attribute that registration
' reads, and the bitmap helper the command group holds.
Namespace SolidWorksTools

    <AttributeUsage(AttributeTargets.Class)>
    Public Class SwAddinAttribute
        Inherits Attribute

        Public Property Description As String
        Public Property Title As String
        Public Property LoadAtStartup As Boolean
    End Class

End Namespace

Namespace SolidWorksTools.File

    ' Holds no bitmaps here: the command group reads its icons from the files beside the DLL.
    Public Class BitmapHandler
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
