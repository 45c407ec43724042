''' <summary>
''' The dialog's Label, kept as its own type for the designer.
''' </summary>
Public Class LabelEx
    Inherits System.Windows.Forms.Label

End Class
