''' <summary>
''' The dialog's CheckBox, kept as its own type for the designer.
''' </summary>
Public Class CheckBoxEx
    Inherits System.Windows.Forms.CheckBox

End Class
