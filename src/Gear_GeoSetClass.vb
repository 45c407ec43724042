''' <summary>
''' One drawing element read back from DrawGear.csv. EntityType 1 is a line, 2 an arc and 3 a
''' spline, whose points SplinePoint holds from index 0 to n − 1.
''' </summary>
Public Class Gear_GeoSetClass

    Public EntityType As Integer
    Public StartPoint As Gear_Point3DClass
    Public EndPoint As Gear_Point3DClass
    Public MidPoint As Gear_Point3DClass
    Public CenterPoint As Gear_Point3DClass
    Public n As Integer

    Private points() As Gear_Point3DClass

    ' Setting an index past the end grows the list, so every point a spline header names fits.
    Public Property SplinePoint(ByVal i As Integer) As Gear_Point3DClass
        Get
            Return points(i)
        End Get
        Set(ByVal value As Gear_Point3DClass)
            If points Is Nothing OrElse i > UBound(points) Then
                ReDim Preserve points(i)
            End If
            points(i) = value
        End Set
    End Property

End Class
