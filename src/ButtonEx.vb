''' <summary>
''' The dialog's Button, kept as its own type for the designer.
''' </summary>
Public Class ButtonEx
    Inherits System.Windows.Forms.Button

End Class
