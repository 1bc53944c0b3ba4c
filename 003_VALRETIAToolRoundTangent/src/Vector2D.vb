''' <summary>
''' 2D points and lines for the intersection of two picked lines.
''' </summary>
Module Vector2D

    Private Const EPS As Double = 0.000000001

    Public Structure Point2
        Public x As Double
        Public y As Double
    End Structure

    ''' <summary>
    ''' Line a*x + b*y = c through two points.
    ''' </summary>
    Public Structure Line2
        Public a As Double
        Public b As Double
        Public c As Double
    End Structure

    Public Function V2LineThroughTwoPoints(ByVal p1 As Point2, ByVal p2 As Point2) As Line2
        Dim l As Line2
        l.a = p2.y - p1.y
        l.b = p1.x - p2.x
        l.c = l.a * p1.x + l.b * p1.y
        Return l
    End Function

    ''' <summary>
    ''' False for parallel (or degenerate) lines; p is then left unchanged.
    ''' </summary>
    Public Function V2PointOfIntersectionLineLine(ByVal l1 As Line2, ByVal l2 As Line2, ByRef p As Point2) As Boolean
        Dim det As Double = l1.a * l2.b - l2.a * l1.b
        Dim n1 As Double = System.Math.Sqrt(l1.a * l1.a + l1.b * l1.b)
        Dim n2 As Double = System.Math.Sqrt(l2.a * l2.a + l2.b * l2.b)
        If n1 < EPS Or n2 < EPS Then Return False
        If System.Math.Abs(det) / (n1 * n2) < EPS Then Return False
        p.x = (l1.c * l2.b - l2.c * l1.b) / det
        p.y = (l1.a * l2.c - l2.a * l1.c) / det
        Return True
    End Function

    ''' <summary>
    ''' Where p lies on the line from a to b: 0 to 1 on the segment, exactly -1 beyond a, -2 beyond b.
    ''' </summary>
    Public Function V2ParameterOfPointOnLineFromPointToPoint(ByVal p As Point2, ByVal a As Point2, ByVal b As Point2) As Double
        Dim dx As Double = b.x - a.x
        Dim dy As Double = b.y - a.y
        Dim len2 As Double = dx * dx + dy * dy
        If len2 < EPS * EPS Then Return 0.0
        Dim t As Double = ((p.x - a.x) * dx + (p.y - a.y) * dy) / len2
        If t < -EPS Then Return -1.0
        If t > 1.0 + EPS Then Return -2.0
        Return System.Math.Min(System.Math.Max(t, 0.0), 1.0)
    End Function

End Module
