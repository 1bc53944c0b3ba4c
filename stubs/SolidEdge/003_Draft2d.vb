' Stand-in: the 2D draft members of Solid Edge that 003 (RndTan) calls beyond those of 007_*.vb and 009_*.vb:
' relations between lines, drawing views with their own sheet and view lines, references to picked view
' lines, linear styles and highlight sets. Not Solid Edge; plain in-memory objects. Add*/New members let a
' host or a test build a drawing.
Namespace SolidEdgeFramework_VALRETIA

    ''' <summary>
    ''' Base of the picked graphic objects. Solid Edge objects answer "Type" through IDispatch
    ''' whatever wrapper asks; declaring it once here lets reflection read it the same way.
    ''' </summary>
    Public MustInherit Class GraphicObject
        Protected MustOverride ReadOnly Property GraphicType As ObjectType
        Public ReadOnly Property Type As ObjectType
            Get
                Return GraphicType
            End Get
        End Property
    End Class

    Partial Public Class SolidEdgeDocument
        Public ReadOnly Property HighlightSets As New HighlightSets
    End Class

    Public Class HighlightSets
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of HighlightSet)

        Public Overloads Function Add() As HighlightSet
            Dim hs As New HighlightSet(Me)
            Add(hs)
            Return hs
        End Function
    End Class

    ''' <summary>Items are what is highlighted; Drawn is what the last Draw showed.</summary>
    Public Class HighlightSet
        Private _parent As HighlightSets
        Public ReadOnly Property Items As New List(Of Object)
        Public ReadOnly Property Drawn As New List(Of Object)
        Public Property Color As Integer

        Friend Sub New(ByVal Parent As HighlightSets)
            _parent = Parent
        End Sub

        Public Sub AddItem(ByVal Item As Object)
            Items.Add(Item)
        End Sub

        Public Sub RemoveAll()
            Items.Clear()
        End Sub

        Public Sub Draw()
            Drawn.Clear()
            Drawn.AddRange(Items)
        End Sub

        Public Sub Delete()
            Items.Clear()
            Drawn.Clear()
            _parent.Remove(Me)
        End Sub
    End Class

    ''' <summary>A picked object inside a drawing view: the view (Parent, ImmediateParent) and the object.</summary>
    Public Class Reference
        Inherits GraphicObject
        Public Sub New(ByVal View As Object, ByVal Obj As Object)
            Parent = View
            [Object] = Obj
        End Sub
        Protected Overrides ReadOnly Property GraphicType As ObjectType
            Get
                Return ObjectType.igReference3d
            End Get
        End Property
        Public ReadOnly Property Parent As Object
        Public ReadOnly Property ImmediateParent As Object
            Get
                Return Parent
            End Get
        End Property
        Public ReadOnly Property [Object] As Object
    End Class

    Public Class LinearStyle
        Public Property Name As String
        Public Property Width As Double
    End Class

    ''' <summary>Linear styles of a draft document, 1-based; a new document holds "Normal", active.</summary>
    Public Class LinearStyles
        Private _list As New List(Of LinearStyle) From {New LinearStyle With {.Name = "Normal", .Width = 0.00025}}
        Private _active As String = "Normal"

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>Only a style of the document can be made active; another name throws.</summary>
        Public Property Active As String
            Get
                Return _active
            End Get
            Set(value As String)
                _active = Item(value).Name
            End Set
        End Property

        ''' <summary>1-based position or name.</summary>
        Public Function Item(ByVal Index As Object) As LinearStyle
            If TypeOf Index Is String Then
                Dim st As LinearStyle = _list.Find(Function(s) s.Name = CStr(Index))
                If st Is Nothing Then Throw New ArgumentException("Linear style not found: " & CStr(Index))
                Return st
            End If
            Return _list(CInt(Index) - 1)
        End Function

        ''' <summary>A new style as a copy of its parent style.</summary>
        Public Function Add(ByVal Name As String, ByVal ParentName As String) As LinearStyle
            If _list.Exists(Function(s) s.Name = Name) Then Throw New ArgumentException("Linear style exists: " & Name)
            Dim st As New LinearStyle With {.Name = Name, .Width = Item(ParentName).Width}
            _list.Add(st)
            Return st
        End Function
    End Class

End Namespace

Namespace SolidEdgeFrameworkSupport_VALRETIA

    ''' <summary>Keypoint 0 of a line is its start, 1 its end.</summary>
    Partial Public Class Line2d
        Inherits SolidEdgeFramework_VALRETIA.GraphicObject
        Public Property Name As String = ""
        Protected Overrides ReadOnly Property GraphicType As SolidEdgeFramework_VALRETIA.ObjectType
            Get
                Return SolidEdgeFramework_VALRETIA.ObjectType.igLine2d
            End Get
        End Property
    End Class

    Public Enum RelationKind
        Keypoint = 1
        Colinear = 2
    End Enum

    ''' <summary>A relation between two elements; for a keypoint relation the keypoint of each (0 start, 1 end).</summary>
    Public Class Relation2d
        Public Property Kind As RelationKind
        Public Property Object1 As Object
        Public Property Keypoint1 As Integer
        Public Property Object2 As Object
        Public Property Keypoint2 As Integer
    End Class

    ''' <summary>
    ''' Relations of a sheet. A keypoint relation needs two coinciding keypoints, a colinear one two
    ''' lines on one straight line; otherwise the relation cannot be placed and the call throws.
    ''' </summary>
    Public Class Relations2d
        Inherits ItemList(Of Relation2d)
        Private Const TOL As Double = 0.000000001

        Public Function AddKeypoint(ByVal Object1 As Object, ByVal KeypointIndex1 As Integer, ByVal Object2 As Object, ByVal KeypointIndex2 As Integer) As Relation2d
            Dim x1, y1, x2, y2 As Double
            Keypoint(Object1, KeypointIndex1, x1, y1)
            Keypoint(Object2, KeypointIndex2, x2, y2)
            If Math.Abs(x1 - x2) > TOL OrElse Math.Abs(y1 - y2) > TOL Then Throw New InvalidOperationException("Keypoints do not coincide")
            Dim rel As New Relation2d With {.Kind = RelationKind.Keypoint, .Object1 = Object1, .Keypoint1 = KeypointIndex1, .Object2 = Object2, .Keypoint2 = KeypointIndex2}
            Add(rel)
            Return rel
        End Function

        Public Function AddColinear(ByVal Object1 As Object, ByVal Object2 As Object) As Relation2d
            Dim ax, ay, bx, by, cx, cy, dx, dy As Double
            Keypoint(Object1, 0, ax, ay)
            Keypoint(Object1, 1, bx, by)
            Keypoint(Object2, 0, cx, cy)
            Keypoint(Object2, 1, dx, dy)
            Dim len As Double = Math.Sqrt((bx - ax) ^ 2 + (by - ay) ^ 2)
            If len < TOL OrElse Math.Abs((bx - ax) * (cy - ay) - (by - ay) * (cx - ax)) / len > TOL OrElse
               Math.Abs((bx - ax) * (dy - ay) - (by - ay) * (dx - ax)) / len > TOL Then
                Throw New InvalidOperationException("Elements are not colinear")
            End If
            Dim rel As New Relation2d With {.Kind = RelationKind.Colinear, .Object1 = Object1, .Object2 = Object2}
            Add(rel)
            Return rel
        End Function

        Private Sub Keypoint(ByVal Obj As Object, ByVal Index As Integer, ByRef x As Double, ByRef y As Double)
            If Obj Is Nothing Then Throw New ArgumentNullException("Object")
            If Index = 0 Then Obj.GetStartPoint(x, y) Else Obj.GetEndPoint(x, y)
        End Sub
    End Class

End Namespace

Namespace SolidEdgeDraft_VALRETIA

    Partial Public Class Sheet
        Public ReadOnly Property Relations2d As New SolidEdgeFrameworkSupport_VALRETIA.Relations2d
        Public ReadOnly Property SectionType As SheetSectionTypeConstants
            Get
                Return Section.Type
            End Get
        End Property
    End Class

    Partial Public Class DraftDocument
        Public ReadOnly Property LinearStyles As New SolidEdgeFramework_VALRETIA.LinearStyles
    End Class

    ''' <summary>
    ''' A drawing view; its Sheet is the view's own sheet (section DrawingView for a view of a model,
    ''' ModelSpace for a view of 2D model space), which holds its 2D geometry.
    ''' </summary>
    Partial Public Class DrawingView
        Inherits SolidEdgeFramework_VALRETIA.GraphicObject
        Public Property Name As String = ""
        Public ReadOnly Property DVLines2d As New List(Of DVLine2d)
        ''' <summary>How often the view was updated.</summary>
        Public ReadOnly Property UpdateCount As Integer

        Protected Overrides ReadOnly Property GraphicType As SolidEdgeFramework_VALRETIA.ObjectType
            Get
                Return SolidEdgeFramework_VALRETIA.ObjectType.igDrawingView
            End Get
        End Property

        Public Sub Update()
            _UpdateCount += 1
        End Sub

        ''' <summary>Host side: a line of the view's model edges.</summary>
        Public Function AddDVLine2d(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As DVLine2d
            Dim ln As New DVLine2d(x1, y1, x2, y2, "DVLine2d" & (DVLines2d.Count + 1))
            DVLines2d.Add(ln)
            Return ln
        End Function
    End Class

    ''' <summary>A drawing view line; its Type is the number Solid Edge reports for it.</summary>
    Public Class DVLine2d
        Inherits SolidEdgeFramework_VALRETIA.GraphicObject
        Private _x1, _y1, _x2, _y2 As Double

        Friend Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Name As String)
            _x1 = x1 : _y1 = y1 : _x2 = x2 : _y2 = y2
            Me.Name = Name
        End Sub

        Public Property Name As String

        Protected Overrides ReadOnly Property GraphicType As SolidEdgeFramework_VALRETIA.ObjectType
            Get
                Return CType(877758166, SolidEdgeFramework_VALRETIA.ObjectType)
            End Get
        End Property

        Public Sub GetStartPoint(ByRef x As Double, ByRef y As Double)
            x = _x1 : y = _y1
        End Sub

        Public Sub GetEndPoint(ByRef x As Double, ByRef y As Double)
            x = _x2 : y = _y2
        End Sub
    End Class

End Namespace
