''' <summary>
''' Holds one 3D coordinate with an integer result code.
''' </summary>
Public Class Gear_Point3DClass

    Public x As Double
    Public y As Double
    Public z As Double
    Public ret As Integer

End Class
