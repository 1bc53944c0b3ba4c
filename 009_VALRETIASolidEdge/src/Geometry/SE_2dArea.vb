' Models an axis-aligned 2D rectangle, inheriting Area2D, built from the extents of Solid Edge
' draft objects, and classifies how a second rectangle sits next to it. The constructors and the
' Add methods grow the box by passing corner points to AddPoint. Those corners come from each
' object's Range, origin or key point, and most of these paths swallow COM errors.
' IsHorizontalNear and IsVerticalNear choose an outside or inside test based on UseAreaInside.
' They return a classification plus a signed offset, computed as a's edge minus the matched edge
' of Me. Every test sets the shared GeometryBase.CompTolerance to OverlapTolerance for the base
' containment check and sets it back to 0 before returning.
Imports System
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.Framework.Math.MathExt

Imports VALRETIA.Framework.Geometry


Namespace Geometry

Public Class SE_2dArea
    Inherits VALRETIA.Framework.Geometry.Area2D


#Region "Enum"


    ''' <summary>
    ''' Result of IsHorizontalNear. NotNear is 0 and is the reset value. Overlap means the base
    ''' containment test failed. Below means a's top is within clearance of Me's bottom, and Above
    ''' means a's bottom is near Me's top. BottomNear and TopNear mean the matching edges of the two
    ''' areas line up within clearance.
    ''' </summary>
    Public Enum HorizontalNear As Integer
        NotNear = 0
        Overlap
        Below
        BottomNear
        TopNear
        Above
    End Enum

    ''' <summary>
    ''' Result of IsVerticalNear, mirroring HorizontalNear on the X axis. Left means a's right edge
    ''' is near Me's left edge, and Right means a's left edge is near Me's right edge. LeftNear and
    ''' RightNear mean the matching edges line up within clearance.
    ''' </summary>
    Public Enum VerticalNear As Integer
        NotNear = 0
        Overlap
        Left
        LeftNear
        RightNear
        Right
    End Enum


#End Region


#Region "Constructors"


    ''' <summary>
    ''' Every constructor sets the same defaults: both indexes -1 and both tolerances 0.001. A new
    ''' constructor should do the same, or the near tests will run with zero tolerances.
    ''' </summary>
    Public Sub New()
        _GroupIndex = -1
        _BlockOccIndex = -1
        _UseAreaInside = False
        _ClearanceTolerance = 0.001
        _OverlapTolerance = 0.001
    End Sub

    ''' <summary>
    ''' Copies the bounds of an existing Area2D through the base constructor, then applies the
    ''' defaults.
    ''' </summary>
    Public Sub New(ByVal a As VALRETIA.Framework.Geometry.Area2D)
        MyBase.New(a)
        _GroupIndex = -1
        _BlockOccIndex = -1
        _UseAreaInside = False
        _ClearanceTolerance = 0.001
        _OverlapTolerance = 0.001
    End Sub

    Sub New(ByVal xmin As Double, ByVal ymin As Double, ByVal xmax As Double, ByVal ymax As Double)
        MyBase.New(xmin, ymin, xmax, ymax)
        _GroupIndex = -1
        _BlockOccIndex = -1
        _UseAreaInside = False
        _ClearanceTolerance = 0.001
        _OverlapTolerance = 0.001
    End Sub

    ''' <summary>
    ''' Range returns the two opposite corners of the block occurrence. If the object is Nothing or
    ''' the COM call throws, the area keeps no points and no error reaches the caller.
    ''' </summary>
    Sub New(ByVal BOcc As SolidEdgeDraft_VALRETIA.BlockOccurrence)
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        _GroupIndex = -1
        _BlockOccIndex = -1
        _UseAreaInside = False
        _ClearanceTolerance = 0.001
        _OverlapTolerance = 0.001
        If BOcc IsNot Nothing Then
            Try
                BOcc.Range(x1, y1, x2, y2)
                Me.AddPoint(x1, y1)
                Me.AddPoint(x2, y2)
            Catch Ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Treats the text box origin as its top-left corner. The opposite corner is width to the right
    ''' and height downward, hence y - Height.
    ''' </summary>
    Sub New(ByVal TBox As SolidEdgeFrameworkSupport_VALRETIA.TextBox)
        Dim x As Double
        Dim y As Double
        Dim z As Double
        _GroupIndex = -1
        _BlockOccIndex = -1
        _UseAreaInside = False
        _ClearanceTolerance = 0.001
        _OverlapTolerance = 0.001
        If TBox IsNot Nothing Then
            Try
                TBox.GetOrigin(x, y, z)
                Me.AddPoint(x, y)
                Me.AddPoint(x + TBox.Width, y - TBox.Height)
            Catch Ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Key point 0 is used as the balloon centre. The half-height is Height/2 plus Height times
    ''' VerticalBoxGap. The half-width is CalloutTextWidth/2 plus Height times TextClearanceGap.
    ''' Example: Height 0.005 and VerticalBoxGap 0.2 give wt = 0.0025 + 0.001 = 0.0035, so the box
    ''' is 0.007 tall around the centre.
    ''' </summary>
    Sub New(ByVal Bln As SolidEdgeFrameworkSupport_VALRETIA.Balloon)
        Dim x As Double
        Dim y As Double
        Dim z As Double
        Dim KeyPointType As KeyPointType
        Dim Index As Integer
        Dim wt As Double
        Dim Height2 As Double
        Dim Width2 As Double
        _GroupIndex = -1
        _BlockOccIndex = -1
        _UseAreaInside = False
        _ClearanceTolerance = 0.001
        _OverlapTolerance = 0.001
        If Bln IsNot Nothing Then
            Try
                Bln.GetKeyPoint(0, x, y, z, KeyPointType, Index)
                Height2 = Bln.Style.Height
                wt = Height2 / 2 + Height2 * Bln.Style.VerticalBoxGap
                Width2 = Bln.CalloutTextWidth / 2 + Height2 * Bln.Style.TextClearanceGap
                Me.AddPoint(x - Width2, y - wt)
                Me.AddPoint(x + Width2, y + wt)
            Catch Ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses the bounding range of the line, so diagonal and axis-parallel lines both give their
    ''' enclosing rectangle.
    ''' </summary>
    Sub New(ByVal Line As SolidEdgeFrameworkSupport_VALRETIA.Line2d)
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        _GroupIndex = -1
        _BlockOccIndex = -1
        _UseAreaInside = False
        _ClearanceTolerance = 0.001
        _OverlapTolerance = 0.001
        If Line IsNot Nothing Then
            Try
                Line.Range(x1, y1, x2, y2)
                Me.AddPoint(x1, y1)
                Me.AddPoint(x2, y2)
            Catch Ex As Exception

            End Try
        End If
    End Sub


#End Region


#Region "Properties"


    ''' <summary>
    ''' Defaults to -1. It is only stored here, for callers to read back.
    ''' </summary>
    Private _GroupIndex As Integer
    Public Property GroupIndex As Integer
        Get
            Return _GroupIndex
        End Get
        Set(ByVal Value As Integer)
            _GroupIndex = Value
        End Set
    End Property

    Private _BlockOccIndex As Integer
    Public Property BlockOccIndex As Integer
        Get
            Return _BlockOccIndex
        End Get
        Set(ByVal Value As Integer)
            _BlockOccIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects which test the near methods use. False tests a lying outside Me; True tests a lying
    ''' inside Me.
    ''' </summary>
    Private _UseAreaInside As Boolean
    Public Property UseAreaInside As Boolean
        Get
            Return _UseAreaInside
        End Get
        Set(ByVal Value As Boolean)
            _UseAreaInside = Value
        End Set
    End Property

    ''' <summary>
    ''' Largest edge gap still counted as near. It also disables the tests on small areas: when it
    ''' exceeds a third of Me's height, or of its width for the vertical test, the result is always
    ''' NotNear. For example, a height of 0.0024 with clearance 0.001 gives 0.001 &gt; 0.0008.
    ''' </summary>
    Private _ClearanceTolerance As Double
    Public Property ClearanceTolerance As Double
        Get
            Return _ClearanceTolerance
        End Get
        Set(ByVal Value As Double)
            _ClearanceTolerance = Value
        End Set
    End Property

    ''' <summary>
    ''' Tolerance placed in GeometryBase.CompTolerance only while the base IsAreaOutside or
    ''' IsAreaInside check runs.
    ''' </summary>
    Private _OverlapTolerance As Double
    Public Property OverlapTolerance As Double
        Get
            Return _OverlapTolerance
        End Get
        Set(ByVal Value As Double)
            _OverlapTolerance = Value
        End Set
    End Property


#End Region


#Region "Add SolidEdge Geometry"


    ''' <summary>
    ''' Grows the area by the line's range. Any failure, including a Nothing line, is swallowed and
    ''' leaves the area unchanged.
    ''' </summary>
    Public Sub AddSELine2D( _
        ByVal line As SolidEdgeFrameworkSupport_VALRETIA.Line2d)
        Dim p1_x As Double
        Dim p1_y As Double
        Dim p2_x As Double
        Dim p2_y As Double
        Try
            line.Range(p1_x, p1_y, p2_x, p2_y)
            Call MyBase.AddPoint(p1_x, p1_y)
            Call MyBase.AddPoint(p2_x, p2_y)
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Solid Edge collections are 1-based. Each item is released right after use so COM references
    ''' are not held. On an exception the current item is released and the loop stops, and items
    ''' already added remain in the area.
    ''' </summary>
    Public Sub AddSELines2D( _
        ByVal lines As SolidEdgeFrameworkSupport_VALRETIA.Lines2d)
        Dim line As SolidEdgeFrameworkSupport_VALRETIA.Line2d = Nothing
        Dim i As Integer
        Try
            For i = 1 To lines.Count
                line = lines.Item(i)
                Call Me.AddSELine2D(line)
                Call ReleaseCOM(line)
            Next
        Catch Ex As Exception
            Call ReleaseCOM(line)
        End Try
    End Sub

    ''' <summary>
    ''' No error handling here: a failing Range call or a Nothing circle throws to the caller.
    ''' Inside AddSECircles2D that ends the loop.
    ''' </summary>
    Public Sub AddSECircle2D( _
        ByVal circle As SolidEdgeFrameworkSupport_VALRETIA.Circle2d)
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        circle.Range(x1, y1, x2, y2)
        Call MyBase.AddPoint(x1, y1)
        Call MyBase.AddPoint(x2, y2)
    End Sub

    ''' <summary>
    ''' Same pattern as AddSELines2D: a 1-based loop, release per item, and stop at the first
    ''' failure.
    ''' </summary>
    Public Sub AddSECircles2D( _
        ByVal circles As SolidEdgeFrameworkSupport_VALRETIA.Circles2d)
        Dim circle As SolidEdgeFrameworkSupport_VALRETIA.Circle2d = Nothing
        Dim i As Integer
        Try
            For i = 1 To circles.Count
                circle = circles.Item(i)
                Call Me.AddSECircle2D(circle)
                Call ReleaseCOM(circle)
            Next
        Catch Ex As Exception
            Call ReleaseCOM(circle)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the arc's bounding range rather than its end points. Exceptions propagate as in
    ''' AddSECircle2D.
    ''' </summary>
    Public Sub AddSEArc2D( _
        ByVal arc As SolidEdgeFrameworkSupport_VALRETIA.Arc2d)
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        arc.Range(x1, y1, x2, y2)
        Call MyBase.AddPoint(x1, y1)
        Call MyBase.AddPoint(x2, y2)
    End Sub

    ''' <summary>
    ''' Same pattern as AddSELines2D, applied to arcs.
    ''' </summary>
    Public Sub AddSEArcs2D( _
        ByVal arcs As SolidEdgeFrameworkSupport_VALRETIA.Arcs2d)
        Dim arc As SolidEdgeFrameworkSupport_VALRETIA.Arc2d = Nothing
        Dim i As Integer
        Try
            For i = 1 To arcs.Count
                arc = arcs.Item(i)
                Call Me.AddSEArc2D(arc)
                Call ReleaseCOM(arc)
            Next
        Catch Ex As Exception
            Call ReleaseCOM(arc)
        End Try
    End Sub


#End Region


#Region "_IsHorizontalNear"


    ''' <summary>
    ''' Returns True only when Near ends as something other than NotNear or Overlap. DistY is the
    ''' vertical offset of a's matched edge from Me's edge, so subtracting it from a's Y coordinates
    ''' would align those edges.
    ''' </summary>
    Public Function IsHorizontalNear( _
        ByVal a As SE_2dArea, _
        ByRef DistY As Double, _
        ByRef Near As SE_2dArea.HorizontalNear) _
        As Boolean
        If _UseAreaInside Then
            Return IsHorizontalNearInside(a, _ClearanceTolerance, _OverlapTolerance, DistY, Near)
        Else
            Return IsHorizontalNearOutside(a, _ClearanceTolerance, _OverlapTolerance, DistY, Near)
        End If
    End Function

    ''' <summary>
    ''' Both outputs are reset first, so every path that matches no case leaves NotNear and 0.
    ''' </summary>
    Private Function IsHorizontalNearOutside( _
        ByVal a As SE_2dArea, _
        ByVal ClearanceTolerance As Double, _
        ByVal OverlapTolerance As Double, _
        ByRef DistY As Double, _
        ByRef Near As SE_2dArea.HorizontalNear) _
        As Boolean
        Dim s1 As Boolean
        Dim s2 As Boolean
        Dim DistToBottom As Double
        Dim DistToTop As Double
        DistY = 0
        Near = SE_2dArea.HorizontalNear.NotNear
        ' Must be set before IsAreaOutside so the base test applies the overlap tolerance. Both
        ' branches reset it to 0, so later comparisons and IsInIntervall below run with zero
        ' tolerance.
        GeometryBase.CompTolerance = OverlapTolerance
        If Me.IsAreaOutside(a) Then
            GeometryBase.CompTolerance = 0
            ' A clearance above a third of Me's height would let one gap match several edges, so
            ' the test gives up with NotNear.
            If ClearanceTolerance > Me.Height / 3 Then
                Near = SE_2dArea.HorizontalNear.NotNear
            ElseIf a.Height < Me.Height Then
                s1 = IsInIntervall(a.YMax, Me.YMin, Me.YMax, GeometryBase.CompTolerance)
                s2 = IsInIntervall(a.YMin, Me.YMin, Me.YMax, GeometryBase.CompTolerance)
                ' a lies wholly within Me's vertical band, so it snaps to the nearer of Me's
                ' bottom or top edge without any clearance check. Example: Me Y 0..10 and a Y 2..5
                ' give DistToBottom 2 and DistToTop 5, so the result is BottomNear with DistY 2.
                ' Equal distances choose TopNear.
                If s1 And s2 Then
                    DistToBottom = a.YMin - Me.YMin
                    DistToTop = Me.YMax - a.YMax
                    If DistToBottom < DistToTop Then
                        Near = SE_2dArea.HorizontalNear.BottomNear
                        DistY = DistToBottom
                    Else
                        Near = SE_2dArea.HorizontalNear.TopNear
                        DistY = -DistToTop
                    End If
                ElseIf s1 Then
                    If Math.Abs(a.YMax - Me.YMin) < ClearanceTolerance Then
                        Near = SE_2dArea.HorizontalNear.Below
                        DistY = a.YMax - Me.YMin
                    ElseIf Math.Abs(a.YMin - Me.YMin) < ClearanceTolerance Then
                        Near = SE_2dArea.HorizontalNear.BottomNear
                        DistY = a.YMin - Me.YMin
                    End If
                ElseIf s2 Then
                    If Math.Abs(a.YMin - Me.YMax) < ClearanceTolerance Then
                        Near = SE_2dArea.HorizontalNear.Above
                        DistY = a.YMin - Me.YMax
                    ElseIf Math.Abs(a.YMax - Me.YMax) < ClearanceTolerance Then
                        Near = SE_2dArea.HorizontalNear.TopNear
                        DistY = a.YMax - Me.YMax
                    End If
                Else
                    If Math.Abs(a.YMin - Me.YMax) < ClearanceTolerance Then
                        Near = SE_2dArea.HorizontalNear.Above
                        DistY = a.YMin - Me.YMax
                    ElseIf Math.Abs(a.YMax - Me.YMin) < ClearanceTolerance Then
                        Near = SE_2dArea.HorizontalNear.Below
                        DistY = a.YMax - Me.YMin
                    End If
                End If
            Else
                ' a is at least as tall as Me. The four edge pairs are tried in the order Above,
                ' Below, TopNear, BottomNear, and the first match within clearance wins.
                If Math.Abs(a.YMin - Me.YMax) < ClearanceTolerance Then
                    Near = SE_2dArea.HorizontalNear.Above
                    DistY = a.YMin - Me.YMax
                ElseIf Math.Abs(a.YMax - Me.YMin) < ClearanceTolerance Then
                    Near = SE_2dArea.HorizontalNear.Below
                    DistY = a.YMax - Me.YMin
                ElseIf Math.Abs(a.YMax - Me.YMax) < ClearanceTolerance Then
                    Near = SE_2dArea.HorizontalNear.TopNear
                    DistY = a.YMax - Me.YMax
                ElseIf Math.Abs(a.YMin - Me.YMin) < ClearanceTolerance Then
                    Near = SE_2dArea.HorizontalNear.BottomNear
                    DistY = a.YMin - Me.YMin
                End If
            End If
            Return Near <> SE_2dArea.HorizontalNear.NotNear
        Else
            ' A failed outside test is reported as Overlap and returns False, unlike the NotNear
            ' result.
            GeometryBase.CompTolerance = 0
            Near = SE_2dArea.HorizontalNear.Overlap
            Return False
        End If
    End Function

    ''' <summary>
    ''' Used when UseAreaInside is True: a must pass IsAreaInside. Then only edge alignment is
    ''' tested, bottom before top.
    ''' </summary>
    Private Function IsHorizontalNearInside( _
        ByVal a As SE_2dArea, _
        ByVal ClearanceTolerance As Double, _
        ByVal OverlapTolerance As Double, _
        ByRef DistY As Double, _
        ByRef Near As SE_2dArea.HorizontalNear) _
        As Boolean
        DistY = 0
        Near = SE_2dArea.HorizontalNear.NotNear
        GeometryBase.CompTolerance = OverlapTolerance
        If Me.IsAreaInside(a) Then
            GeometryBase.CompTolerance = 0
            ' Uses the same one-third-of-height cutoff as the outside test.
            If ClearanceTolerance > Me.Height / 3 Then
                Near = SE_2dArea.HorizontalNear.NotNear
            ElseIf Math.Abs(a.YMin - Me.YMin) < ClearanceTolerance Then
                Near = SE_2dArea.HorizontalNear.BottomNear
                DistY = a.YMin - Me.YMin
            ElseIf Math.Abs(a.YMax - Me.YMax) < ClearanceTolerance Then
                Near = SE_2dArea.HorizontalNear.TopNear
                DistY = a.YMax - Me.YMax
            End If
            Return Near <> SE_2dArea.HorizontalNear.NotNear
        Else
            GeometryBase.CompTolerance = 0
            Near = SE_2dArea.HorizontalNear.Overlap
            Return False
        End If
    End Function


#End Region


#Region "_IsVerticalNear"


    ''' <summary>
    ''' Mirrors IsHorizontalNear on the X axis. DistX is a's matched edge minus Me's edge.
    ''' </summary>
    Public Function IsVerticalNear( _
        ByVal a As SE_2dArea, _
        ByRef DistX As Double, _
        ByRef Near As SE_2dArea.VerticalNear) _
        As Boolean
        If _UseAreaInside Then
            Return IsVerticalNearInside(a, _ClearanceTolerance, _OverlapTolerance, DistX, Near)
        Else
            Return IsVerticalNearOutside(a, _ClearanceTolerance, _OverlapTolerance, DistX, Near)
        End If
    End Function

    ''' <summary>
    ''' Same structure as IsHorizontalNearOutside, using X extents and Width. s11 and s22 test
    ''' whether a's right and left edges fall within Me's X range.
    ''' </summary>
    Private Function IsVerticalNearOutside( _
        ByVal a As SE_2dArea, _
        ByVal ClearanceTolerance As Double, _
        ByVal OverlapTolerance As Double, _
        ByRef DistX As Double, _
        ByRef Near As SE_2dArea.VerticalNear) _
        As Boolean
        Dim s11 As Boolean
        Dim s22 As Boolean
        Dim DistToLeft As Double
        Dim DistToRight As Double
        DistX = 0
        Near = SE_2dArea.VerticalNear.NotNear
        GeometryBase.CompTolerance = OverlapTolerance
        If IsAreaOutside(a) Then
            GeometryBase.CompTolerance = 0
            If ClearanceTolerance > Me.Width / 3 Then
                Near = SE_2dArea.VerticalNear.NotNear
            ElseIf a.Width < Me.Width Then
                s11 = IsInIntervall(a.XMax, Me.XMin, Me.XMax, GeometryBase.CompTolerance)
                s22 = IsInIntervall(a.XMin, Me.XMin, Me.XMax, GeometryBase.CompTolerance)
                ' a lies wholly within Me's horizontal band, so it snaps to the nearer side.
                ' Example: Me X 0..10 and a X 6..9 give DistToLeft 6 and DistToRight 1, so the
                ' result is RightNear with DistX -1. A tie chooses RightNear.
                If s11 And s22 Then
                    DistToLeft = a.XMin - Me.XMin
                    DistToRight = Me.XMax - a.XMax
                    If DistToLeft < DistToRight Then
                        Near = SE_2dArea.VerticalNear.LeftNear
                        DistX = DistToLeft
                    Else
                        Near = SE_2dArea.VerticalNear.RightNear
                        DistX = -DistToRight
                    End If
                ElseIf s11 Then
                    If Math.Abs(a.XMax - Me.XMin) < ClearanceTolerance Then
                        Near = SE_2dArea.VerticalNear.Left
                        DistX = a.XMax - Me.XMin
                    ElseIf Math.Abs(a.XMin - Me.XMin) < ClearanceTolerance Then
                        Near = SE_2dArea.VerticalNear.LeftNear
                        DistX = a.XMin - Me.XMin
                    End If
                ElseIf s22 Then
                    If Math.Abs(a.XMin - Me.XMax) < ClearanceTolerance Then
                        Near = SE_2dArea.VerticalNear.Right
                        DistX = a.XMin - Me.XMax
                    ElseIf Math.Abs(a.XMax - Me.XMax) < ClearanceTolerance Then
                        Near = SE_2dArea.VerticalNear.RightNear
                        DistX = a.XMax - Me.XMax
                    End If
                Else
                    If Math.Abs(a.XMin - Me.XMax) < ClearanceTolerance Then
                        Near = SE_2dArea.VerticalNear.Right
                        DistX = a.XMin - Me.XMax
                    ElseIf Math.Abs(a.XMax - Me.XMin) < ClearanceTolerance Then
                        Near = SE_2dArea.VerticalNear.Left
                        DistX = a.XMax - Me.XMin
                    End If
                End If
            Else
                ' a is at least as wide as Me. The order tried is Right, Left, RightNear,
                ' LeftNear, and the first match wins.
                If Math.Abs(a.XMin - Me.XMax) < ClearanceTolerance Then
                    Near = SE_2dArea.VerticalNear.Right
                    DistX = a.XMin - Me.XMax
                ElseIf Math.Abs(a.XMax - Me.XMin) < ClearanceTolerance Then
                    Near = SE_2dArea.VerticalNear.Left
                    DistX = a.XMax - Me.XMin
                ElseIf Math.Abs(a.XMax - Me.XMax) < ClearanceTolerance Then
                    Near = SE_2dArea.VerticalNear.RightNear
                    DistX = a.XMax - Me.XMax
                ElseIf Math.Abs(a.XMin - Me.XMin) < ClearanceTolerance Then
                    Near = SE_2dArea.VerticalNear.LeftNear
                    DistX = a.XMin - Me.XMin
                End If
            End If
            Return Near <> SE_2dArea.VerticalNear.NotNear
        Else
            GeometryBase.CompTolerance = 0
            Near = SE_2dArea.VerticalNear.Overlap
            Return False
        End If
    End Function

    ''' <summary>
    ''' Inside variant on X: after IsAreaInside, left alignment is tested before right. Otherwise
    ''' Overlap is reported.
    ''' </summary>
    Private Function IsVerticalNearInside( _
        ByVal a As SE_2dArea, _
        ByVal ClearanceTolerance As Double, _
        ByVal OverlapTolerance As Double, _
        ByRef DistX As Double, _
        ByRef Near As SE_2dArea.VerticalNear) _
        As Boolean
        DistX = 0
        Near = SE_2dArea.VerticalNear.NotNear
        GeometryBase.CompTolerance = OverlapTolerance
        If IsAreaInside(a) Then
            GeometryBase.CompTolerance = 0
            If ClearanceTolerance > Me.Width / 3 Then
                Near = SE_2dArea.VerticalNear.NotNear
            ElseIf Math.Abs(a.XMin - Me.XMin) < ClearanceTolerance Then
                Near = SE_2dArea.VerticalNear.LeftNear
                DistX = a.XMin - Me.XMin
            ElseIf Math.Abs(a.XMax - Me.XMax) < ClearanceTolerance Then
                Near = SE_2dArea.VerticalNear.RightNear
                DistX = a.XMax - Me.XMax
            End If
            Return Near <> SE_2dArea.VerticalNear.NotNear
        Else
            GeometryBase.CompTolerance = 0
            Near = SE_2dArea.VerticalNear.Overlap
            Return False
        End If
    End Function


#End Region


#Region "_ReleaseCOM"


    ''' <summary>
    ''' Accepts Nothing and non-COM objects without effect, so catch blocks can call it on a loop
    ''' variable that may never have been assigned.
    ''' </summary>
    Private Shared Sub ReleaseCOM(ByVal [this] As Object)
        If [this] IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject([this]) Then System.Runtime.InteropServices.Marshal.ReleaseComObject([this])
    End Sub


#End Region


End Class

End Namespace
