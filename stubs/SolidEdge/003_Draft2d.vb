' Stand-in: the 2D draft geometry of Solid Edge that 003 (RndTan) calls: sheets and their lines and
' relations, drawing views with their lines, references to picked view lines, linear styles,
' highlight sets, the status bar and global parameters. Not Solid Edge; plain in-memory objects.
Namespace SolidEdgeFramework_VALRETIA

    Public Enum ObjectType
        igLine2d = 1252379340
        igReference3d = -1594685440
        igDrawingView = -1614236216
    End Enum

    Public Enum ApplicationGlobalConstants
        seConnectHighlightColor = 75
    End Enum

    ''' <summary>
    ''' Base of the stand-in graphic objects. Solid Edge objects answer "Type" through IDispatch
    ''' whatever wrapper asks; declaring it once here lets reflection read it the same way.
    ''' </summary>
    Public MustInherit Class GraphicObject
        Private ReadOnly _type As ObjectType
        Protected Sub New(ByVal ObjType As ObjectType)
            _type = ObjType
        End Sub
        Public ReadOnly Property Type As ObjectType
            Get
                Return _type
            End Get
        End Property
    End Class

    Partial Public Class Application
        Private _globalParameters As New Dictionary(Of ApplicationGlobalConstants, Object) From {
            {ApplicationGlobalConstants.seConnectHighlightColor, &HFF00}}

        Public Property StatusBar As String = ""

        Public Sub GetGlobalParameter(ByVal Parameter As ApplicationGlobalConstants, ByRef Value As Object)
            Value = _globalParameters(Parameter)
        End Sub
    End Class

    Partial Public Class SolidEdgeDocument
        Private _highlightSets As HighlightSets
        Public ReadOnly Property HighlightSets As HighlightSets
            Get
                If _highlightSets Is Nothing Then _highlightSets = New HighlightSets
                Return _highlightSets
            End Get
        End Property
    End Class

    Public Class HighlightSets
        Private _list As New List(Of HighlightSet)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Add() As HighlightSet
            Dim hs As New HighlightSet(Me)
            _list.Add(hs)
            Return hs
        End Function

        ''' <summary>1-based.</summary>
        Public Function Item(ByVal Index As Integer) As HighlightSet
            Return _list(Index - 1)
        End Function

        Friend Sub Remove(ByVal hs As HighlightSet)
            _list.Remove(hs)
        End Sub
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
            MyBase.New(ObjectType.igReference3d)
            Parent = View
            [Object] = Obj
        End Sub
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

    ''' <summary>A 2D line; keypoint 0 is its start, 1 its end. Style is the linear style it was drawn in.</summary>
    Public Class Line2d
        Inherits SolidEdgeFramework_VALRETIA.GraphicObject
        Private _x1, _y1, _x2, _y2 As Double

        Friend Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal Name As String, ByVal Style As String)
            MyBase.New(SolidEdgeFramework_VALRETIA.ObjectType.igLine2d)
            _x1 = x1 : _y1 = y1 : _x2 = x2 : _y2 = y2
            Me.Name = Name
            Me.Style = Style
        End Sub

        Public Property Name As String
        Public Property Style As String

        Public Sub GetStartPoint(ByRef x As Double, ByRef y As Double)
            x = _x1 : y = _y1
        End Sub

        Public Sub GetEndPoint(ByRef x As Double, ByRef y As Double)
            x = _x2 : y = _y2
        End Sub
    End Class

    Public Class Lines2d
        Implements IEnumerable
        Private _list As New List(Of Line2d)
        Private _styles As Func(Of String)

        ''' <summary>Styles gives the active linear style of the document the lines are drawn in.</summary>
        Friend Sub New(ByVal Styles As Func(Of String))
            _styles = Styles
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Public Function Item(ByVal Index As Integer) As Line2d
            Return _list(Index - 1)
        End Function

        Public Function AddBy2Points(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Line2d
            Dim ln As New Line2d(x1, y1, x2, y2, "Line2d" & (_list.Count + 1), _styles())
            _list.Add(ln)
            Return ln
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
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
        Implements IEnumerable
        Private Const TOL As Double = 0.000000001
        Private _list As New List(Of Relation2d)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function AddKeypoint(ByVal Object1 As Object, ByVal KeypointIndex1 As Integer, ByVal Object2 As Object, ByVal KeypointIndex2 As Integer) As Relation2d
            Dim x1, y1, x2, y2 As Double
            Keypoint(Object1, KeypointIndex1, x1, y1)
            Keypoint(Object2, KeypointIndex2, x2, y2)
            If Math.Abs(x1 - x2) > TOL OrElse Math.Abs(y1 - y2) > TOL Then Throw New InvalidOperationException("Keypoints do not coincide")
            Dim rel As New Relation2d With {.Kind = RelationKind.Keypoint, .Object1 = Object1, .Keypoint1 = KeypointIndex1, .Object2 = Object2, .Keypoint2 = KeypointIndex2}
            _list.Add(rel)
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
            _list.Add(rel)
            Return rel
        End Function

        ''' <summary>1-based.</summary>
        Public Function Item(ByVal Index As Integer) As Relation2d
            Return _list(Index - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function

        Private Sub Keypoint(ByVal Obj As Object, ByVal Index As Integer, ByRef x As Double, ByRef y As Double)
            If Obj Is Nothing Then Throw New ArgumentNullException("Object")
            If Index = 0 Then Obj.GetStartPoint(x, y) Else Obj.GetEndPoint(x, y)
        End Sub
    End Class

End Namespace

Namespace SolidEdgeDraft_VALRETIA

    Public Enum SheetSectionTypeConstants
        igWorkingSection = 0
        igBackgroundSection = 1
        igSheetSectionModelSpace = 2
        igSheetSectionDrawingView = 3
    End Enum

    ''' <summary>
    ''' A sheet of a draft. Working sheets hold drawing views; each drawing view has a sheet of its
    ''' own (section DrawingView for a view of a model, ModelSpace for a view of 2D model space).
    ''' </summary>
    Public Class Sheet
        Private _doc As DraftDocument
        Private _lines As SolidEdgeFrameworkSupport_VALRETIA.Lines2d
        Private _relations As New SolidEdgeFrameworkSupport_VALRETIA.Relations2d

        Friend Sub New(ByVal Document As DraftDocument, ByVal Section As SheetSectionTypeConstants)
            _doc = Document
            SectionType = Section
            _lines = New SolidEdgeFrameworkSupport_VALRETIA.Lines2d(Function() _doc.LinearStyles.Active)
        End Sub

        Public ReadOnly Property SectionType As SheetSectionTypeConstants
        Public ReadOnly Property DrawingViews As New List(Of DrawingView)
        Public ReadOnly Property Lines2d As SolidEdgeFrameworkSupport_VALRETIA.Lines2d
            Get
                Return _lines
            End Get
        End Property
        Public ReadOnly Property Relations2d As SolidEdgeFrameworkSupport_VALRETIA.Relations2d
            Get
                Return _relations
            End Get
        End Property

        Public Sub Activate()
            _doc.ActiveSheet = Me
        End Sub

        ''' <summary>Host side: places a drawing view on this sheet, with its own sheet of the given section.</summary>
        Public Function AddDrawingView(ByVal Name As String, ByVal ViewSection As SheetSectionTypeConstants) As DrawingView
            Dim dv As New DrawingView(Name, New Sheet(_doc, ViewSection))
            DrawingViews.Add(dv)
            Return dv
        End Function
    End Class

    Partial Public Class DraftDocument
        Private _linearStyles As SolidEdgeFramework_VALRETIA.LinearStyles
        Private _activeSheet As Sheet

        Public ReadOnly Property LinearStyles As SolidEdgeFramework_VALRETIA.LinearStyles
            Get
                If _linearStyles Is Nothing Then _linearStyles = New SolidEdgeFramework_VALRETIA.LinearStyles
                Return _linearStyles
            End Get
        End Property

        Public Property ActiveSheet As Sheet
            Get
                If _activeSheet Is Nothing Then _activeSheet = New Sheet(Me, SheetSectionTypeConstants.igWorkingSection)
                Return _activeSheet
            End Get
            Friend Set(value As Sheet)
                _activeSheet = value
            End Set
        End Property
    End Class

    Public Class DrawingView
        Inherits SolidEdgeFramework_VALRETIA.GraphicObject
        Private _sheet As Sheet

        Friend Sub New(ByVal Name As String, ByVal ViewSheet As Sheet)
            MyBase.New(SolidEdgeFramework_VALRETIA.ObjectType.igDrawingView)
            Me.Name = Name
            _sheet = ViewSheet
        End Sub

        Public Property Name As String
        ''' <summary>The view's own sheet, which holds its 2D geometry.</summary>
        Public ReadOnly Property Sheet As Object
            Get
                Return _sheet
            End Get
        End Property
        Public ReadOnly Property DVLines2d As New List(Of DVLine2d)
        ''' <summary>How often the view was updated.</summary>
        Public ReadOnly Property UpdateCount As Integer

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
            MyBase.New(CType(877758166, SolidEdgeFramework_VALRETIA.ObjectType))
            _x1 = x1 : _y1 = y1 : _x2 = x2 : _y2 = y2
            Me.Name = Name
        End Sub

        Public Property Name As String

        Public Sub GetStartPoint(ByRef x As Double, ByRef y As Double)
            x = _x1 : y = _y1
        End Sub

        Public Sub GetEndPoint(ByRef x As Double, ByRef y As Double)
            x = _x2 : y = _y2
        End Sub
    End Class

End Namespace
