' Stand-in: the draft sheet and 2D elements of Solid Edge's Draft and FrameworkSupport interop that the helper
' library 009 calls: sheets with their background, lines, line strings, circles, arcs, groups, block
' occurrences, text boxes and balloons, and the dimensions it reads. Not Solid Edge; no COM. The collections
' hold what a host (or a test) adds with Add/AddBy* members.
Namespace SolidEdgeFrameworkSupport_VALRETIA

    ''' <summary>A collection of the stand-in: Count, Item(1 to Count), For Each; Add/Remove for the host.</summary>
    Partial Public Class ItemList(Of T)
        Implements IEnumerable
        Protected _list As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As T
            Return _list(Index - 1)
        End Function

        Public Sub Add(ByVal Value As T)
            _list.Add(Value)
        End Sub

        Public Sub Remove(ByVal Value As T)
            _list.Remove(Value)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    Partial Public Class Line2d
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            Me.X1 = x1 : Me.Y1 = y1 : Me.X2 = x2 : Me.Y2 = y2
        End Sub

        Public Property X1 As Double
        Public Property Y1 As Double
        Public Property X2 As Double
        Public Property Y2 As Double

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            End Get
        End Property

        Public Sub GetStartPoint(ByRef x As Double, ByRef y As Double)
            x = X1 : y = Y1
        End Sub

        Public Sub GetEndPoint(ByRef x As Double, ByRef y As Double)
            x = X2 : y = Y2
        End Sub

        Public Sub Range(ByRef xMin As Double, ByRef yMin As Double, ByRef xMax As Double, ByRef yMax As Double)
            xMin = Math.Min(X1, X2) : yMin = Math.Min(Y1, Y2) : xMax = Math.Max(X1, X2) : yMax = Math.Max(Y1, Y2)
        End Sub
    End Class

    Partial Public Class Lines2d
        Inherits ItemList(Of Line2d)

        Public Function AddBy2Points(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Line2d
            Dim l As New Line2d(x1, y1, x2, y2)
            Add(l)
            Return l
        End Function
    End Class

    ''' <summary>A polyline through its vertices (x,y pairs).</summary>
    Public Class LineString2d
        Private _xy As Double()

        Public Sub New(ByVal Points As Double())
            _xy = Points
        End Sub

        Public Sub GetVertices(ByRef NumVertices As Integer, ByRef Vertices As Array)
            NumVertices = _xy.Length \ 2
            Vertices = CType(_xy.Clone(), Double())
        End Sub

        Public Sub Range(ByRef xMin As Double, ByRef yMin As Double, ByRef xMax As Double, ByRef yMax As Double)
            Dim xs = _xy.Where(Function(v, i) i Mod 2 = 0), ys = _xy.Where(Function(v, i) i Mod 2 = 1)
            xMin = xs.Min() : yMin = ys.Min() : xMax = xs.Max() : yMax = ys.Max()
        End Sub
    End Class

    Public Class LineStrings2d
        Inherits ItemList(Of LineString2d)

        ''' <summary>Adds a line string through NumPoints points given as x,y pairs.</summary>
        Public Overloads Function Add(ByVal NumPoints As Integer, ByVal Points As Array) As LineString2d
            Dim xy(NumPoints * 2 - 1) As Double
            For i As Integer = 0 To xy.Length - 1
                xy(i) = CDbl(Points.GetValue(i))
            Next
            Dim s As New LineString2d(xy)
            MyBase.Add(s)
            Return s
        End Function
    End Class

    Public Class Circle2d
        Public Property XCenter As Double
        Public Property YCenter As Double
        Public Property Radius As Double

        Public Sub Range(ByRef xMin As Double, ByRef yMin As Double, ByRef xMax As Double, ByRef yMax As Double)
            xMin = XCenter - Radius : yMin = YCenter - Radius : xMax = XCenter + Radius : yMax = YCenter + Radius
        End Sub
    End Class

    Public Class Circles2d
        Inherits ItemList(Of Circle2d)
    End Class

    ''' <summary>An arc around a centre from StartAngle counter-clockwise by SweepAngle (radians).</summary>
    Public Class Arc2d
        Public Property XCenter As Double
        Public Property YCenter As Double
        Public Property Radius As Double
        Public Property StartAngle As Double
        Public Property SweepAngle As Double

        Public Sub Range(ByRef xMin As Double, ByRef yMin As Double, ByRef xMax As Double, ByRef yMax As Double)
            Dim pts As New List(Of Double()) From {{Point(StartAngle)}, {Point(StartAngle + SweepAngle)}}
            For k As Integer = -8 To 8
                If k * Math.PI / 2 > StartAngle AndAlso k * Math.PI / 2 < StartAngle + SweepAngle Then pts.Add(Point(k * Math.PI / 2))
            Next
            xMin = pts.Min(Function(p) p(0)) : yMin = pts.Min(Function(p) p(1))
            xMax = pts.Max(Function(p) p(0)) : yMax = pts.Max(Function(p) p(1))
        End Sub

        Private Function Point(ByVal a As Double) As Double()
            Return {XCenter + Radius * Math.Cos(a), YCenter + Radius * Math.Sin(a)}
        End Function
    End Class

    Public Class Arcs2d
        Inherits ItemList(Of Arc2d)
    End Class

    ''' <summary>A text box placed by its top-left corner (origin), Width to the right and Height down.</summary>
    Partial Public Class TextBox
        Public Property X As Double
        Public Property Y As Double
        Public Property Width As Double
        Public Property Height As Double

        Public Sub GetOrigin(ByRef x As Double, ByRef y As Double, ByRef z As Double)
            x = Me.X : y = Me.Y : z = 0
        End Sub
    End Class

    Partial Public Class TextBoxes
        Inherits ItemList(Of TextBox)
    End Class

    Public Class BalloonStyle
        Public Property Height As Double = 0.0035
        Public Property VerticalBoxGap As Double = 0.5
        Public Property TextClearanceGap As Double = 0.5
    End Class

    ''' <summary>A balloon at (X, Y) (key point 0), its callout text CalloutTextWidth wide.</summary>
    Partial Public Class Balloon
        Public Property X As Double
        Public Property Y As Double
        Public Property Callout As Integer = 1
        Public Property Leader As Boolean
        Public Property RotationAngle As Double
        Public Property CalloutTextWidth As Double
        Public ReadOnly Property Style As New BalloonStyle

        ''' <summary>
        ''' This stub ignores Index: every index gives the balloon's own (X, Y) as a centre key
        ''' point with handle type 0, while in Solid Edge each index names a different key point of
        ''' the balloon.
        ''' </summary>
        Public Sub GetKeyPoint(ByVal Index As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef KeyPointType As SolidEdgeFramework_VALRETIA.KeyPointType, ByRef HandleType As Integer)
            x = Me.X : y = Me.Y : z = 0
            KeyPointType = SolidEdgeFramework_VALRETIA.KeyPointType.igKeyPointCenter
            HandleType = 0
        End Sub
    End Class

    Partial Public Class Balloons
        Inherits ItemList(Of Balloon)
    End Class

    ''' <summary>A group of lines and line strings; Range is the box around what it holds.</summary>
    Partial Public Class Group
        Public ReadOnly Property Lines2d As New Lines2d
        Public ReadOnly Property LineStrings2d As New LineStrings2d

        Public Sub Range(ByRef xMin As Double, ByRef yMin As Double, ByRef xMax As Double, ByRef yMax As Double)
            Dim boxes As New List(Of Double())
            Dim a, b, c, d As Double
            For Each l As Line2d In Lines2d
                l.Range(a, b, c, d) : boxes.Add({a, b, c, d})
            Next
            For Each s As LineString2d In LineStrings2d
                s.Range(a, b, c, d) : boxes.Add({a, b, c, d})
            Next
            If boxes.Count = 0 Then Return
            xMin = boxes.Min(Function(r) r(0)) : yMin = boxes.Min(Function(r) r(1))
            xMax = boxes.Max(Function(r) r(2)) : yMax = boxes.Max(Function(r) r(3))
        End Sub
    End Class

    Partial Public Class Groups
        Inherits ItemList(Of Group)
    End Class

End Namespace

Namespace SolidEdgeDraft_VALRETIA

    Partial Public Class SheetSetup
        Public Property SheetWidth As Double = 0.42
        Public Property SheetHeight As Double = 0.297
    End Class

    ''' <summary>A sheet; a working sheet shows the elements of its Background sheet when BackgroundVisible.</summary>
    Partial Public Class Sheet
        Public Sub New()
        End Sub

        Public ReadOnly Property SheetSetup As New SheetSetup
        Public Property Background As Sheet
        Public Property BackgroundVisible As Boolean
        Public ReadOnly Property Lines2d As New SolidEdgeFrameworkSupport_VALRETIA.Lines2d
        Public ReadOnly Property LineStrings2d As New SolidEdgeFrameworkSupport_VALRETIA.LineStrings2d
        Public ReadOnly Property Groups As New SolidEdgeFrameworkSupport_VALRETIA.Groups
        Public ReadOnly Property BlockOccurrences As New BlockOccurrences
        Public ReadOnly Property TextBoxes As New SolidEdgeFrameworkSupport_VALRETIA.TextBoxes
        Public ReadOnly Property Balloons As New SolidEdgeFrameworkSupport_VALRETIA.Balloons
        Public ReadOnly Property AttributeSets As New SolidEdgeFramework_VALRETIA.AttributeSets

        Public Function IsAttributeSetPresent(ByVal Name As String) As Boolean
            Return AttributeSets.Contains(Name)
        End Function
    End Class

    Partial Public Class BlockView
        Public ReadOnly Property Lines2d As New SolidEdgeFrameworkSupport_VALRETIA.Lines2d
        Public ReadOnly Property LineStrings2d As New SolidEdgeFrameworkSupport_VALRETIA.LineStrings2d
    End Class

    ''' <summary>A placed block: the box XMin..YMax it covers on the sheet and the view of its elements.</summary>
    Partial Public Class BlockOccurrence
        Public Property XMin As Double
        Public Property YMin As Double
        Public Property XMax As Double
        Public Property YMax As Double
        Public ReadOnly Property BlockView As New BlockView

        Public Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            x1 = XMin : y1 = YMin : x2 = XMax : y2 = YMax
        End Sub
    End Class

    Partial Public Class BlockOccurrences
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of BlockOccurrence)
    End Class

End Namespace
