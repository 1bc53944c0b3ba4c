Namespace VALRETIA.Framework.Geometry

    ''' <summary>A point in the plane.</summary>
    Public Class Point2D
        Inherits GeometryBase

        Public Sub New(ByVal X As Double, ByVal Y As Double)
            Me.X = X
            Me.Y = Y
        End Sub

        Public Property X As Double
        Public Property Y As Double

        ''' <summary>
        ''' Euclidean distance, the root of the summed squared differences: (0,0) to (3,4) gives
        ''' √(9+16) = 5. CompTolerance plays no part.
        ''' </summary>
        Public Function DistanceBetweenPoints(ByVal p As Point2D) As Double
            Return System.Math.Sqrt((p.X - X) ^ 2 + (p.Y - Y) ^ 2)
        End Function

    End Class

End Namespace
