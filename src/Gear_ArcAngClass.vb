''' <summary>
''' Angles of an arc about its center, in radians, as SetArcAng computes them.
''' </summary>
Public Class Gear_ArcAngClass

    Public startAng As Double
    Public endAng As Double
    Public sweepAng As Double

End Class
