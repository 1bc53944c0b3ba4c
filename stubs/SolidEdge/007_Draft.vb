' Stand-in: the members of Solid Edge's Draft, Framework and FrameworkSupport interop that the tolerance table
' tool (007) calls: sheets with their sections, backgrounds, layers, groups, text boxes with borders, lines,
' balloons, block occurrences, dimensions, attribute sets and units. In-memory: the collections hold what is
' added. Not Solid Edge; no COM. Add*/New members let a host or a test build a drawing.
Namespace SolidEdgeFramework_VALRETIA

    Public Enum ApplicationGlobalConstants
        appGlobalParameterClassTable = 215
    End Enum

    Public Enum KeyPointType
        igKeyPointNone = 0
        igKeyPointEnd = 1
        igKeyPointMiddle = 2
        igKeyPointCenter = 3
        igArcCenter = 4
    End Enum

    Public Enum AttributeTypeConstants
        igAttrTypeInteger = 3
        igAttrTypeDouble = 5
        igVariantStringAttribute = 8
    End Enum

    Partial Public Class Application
        Private _globals As New Dictionary(Of ApplicationGlobalConstants, Object)
        Private _window As New SolidEdgeDraft_VALRETIA.SheetWindow

        Public Property hWnd As Integer
        Public Property StatusBar As String = ""
        Public Property WindowState As Integer
        Public Property ScreenUpdating As Boolean = True
        Public ReadOnly Property ActiveSelectSet As New SelectSet
        ''' <summary>Counts DoIdle calls.</summary>
        Public ReadOnly Property IdleCount As Integer

        Public ReadOnly Property ActiveDocumentType As DocumentTypeConstants
            Get
                If ActiveDocument Is Nothing Then Return DocumentTypeConstants.igUnknownDocument
                Return CType(ActiveDocument, SolidEdgeDocument).Type
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Object
            Get
                Return _window
            End Get
        End Property

        Public Sub DoIdle()
            _IdleCount += 1
        End Sub

        Public Sub GetGlobalParameter(ByVal Parameter As ApplicationGlobalConstants, ByRef Value As Object)
            Value = If(_globals.ContainsKey(Parameter), _globals(Parameter), "")
        End Sub

        ''' <summary>Host side: the value Solid Edge keeps for a global parameter (a file path, ...).</summary>
        Public Sub SetGlobalParameter(ByVal Parameter As ApplicationGlobalConstants, ByVal Value As Object)
            _globals(Parameter) = Value
        End Sub
    End Class

    Partial Public Class Command
        Public Event KeyPress(ByRef KeyAscii As Short)
    End Class

    Public Class SelectSet
        Public ReadOnly Property Items As New List(Of Object)
        Public Sub RemoveAll()
            Items.Clear()
        End Sub
    End Class

    Public Class Layer
        Private _owner As Layers

        Friend Sub New(ByVal Owner As Layers, ByVal Name As String)
            _owner = Owner
            Me.Name = Name
        End Sub

        Public Property Name As String
        Public Property Show As Boolean = True
        Public Property Locatable As Boolean = True
        Public ReadOnly Property HiddenIn As New List(Of Object)

        ''' <summary>True when no text box of the sheet lies on this layer.</summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Not _owner.Sheet.TextBoxes.OfType(Of SolidEdgeFrameworkSupport_VALRETIA.TextBox).Any(Function(t) t.Layer = Name)
            End Get
        End Property

        Public Sub Activate()
            _owner.ActiveLayer = Me
        End Sub

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub

        Public Sub ShowInContext(ByVal Context As Object)
            HiddenIn.Remove(Context)
        End Sub

        Public Sub HideInContext(ByVal Context As Object)
            If Not HiddenIn.Contains(Context) Then HiddenIn.Add(Context)
        End Sub
    End Class

    Public Class Layers
        Implements IEnumerable
        Private _list As New List(Of Layer)

        Friend Sub New(ByVal Sheet As SolidEdgeDraft_VALRETIA.Sheet)
            Me.Sheet = Sheet
            ActiveLayer = Add("Default")
        End Sub

        Friend ReadOnly Property Sheet As SolidEdgeDraft_VALRETIA.Sheet
        Public Property ActiveLayer As Layer

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Object) As Layer
            If TypeOf Index Is String Then Return _list.First(Function(l) l.Name = CStr(Index))
            Return _list(CInt(Index) - 1)
        End Function

        Public Function Add(ByVal Name As String) As Layer
            Dim l As New Layer(Me, Name)
            _list.Add(l)
            Return l
        End Function

        Friend Sub Remove(ByVal l As Layer)
            _list.Remove(l)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ''' <summary>One unit setting of a document; Units is the readout unit of that kind.</summary>
    Public Class UnitOfMeasure
        Public Property Units As Integer
    End Class

    ''' <summary>Distance readout: unit 17 (the one the tool sets) is millimetres, values are metres.</summary>
    Public Class UnitsOfMeasure
        Private _items As New Dictionary(Of SolidEdgeConstants_VALRETIA.UnitTypeConstants, UnitOfMeasure)

        Public Function Item(ByVal UnitType As SolidEdgeConstants_VALRETIA.UnitTypeConstants) As UnitOfMeasure
            If Not _items.ContainsKey(UnitType) Then _items(UnitType) = New UnitOfMeasure With {.Units = 1}
            Return _items(UnitType)
        End Function

        Public Function FormatUnit(ByVal UnitType As SolidEdgeConstants_VALRETIA.UnitTypeConstants, ByVal Value As Double) As Object
            If Item(UnitType).Units = 17 Then Return (Value * 1000).ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " mm"
            Return Value.ToString(Globalization.CultureInfo.InvariantCulture) & " m"
        End Function

        Public Function ParseUnit(ByVal UnitType As SolidEdgeConstants_VALRETIA.UnitTypeConstants, ByVal Text As String) As Object
            Dim v As Double = Double.Parse(Text.Replace("mm", "").Replace("m", "").Trim(), Globalization.CultureInfo.InvariantCulture)
            Return If(Item(UnitType).Units = 17 AndAlso Not Text.Trim().EndsWith(" m"), v / 1000, v)
        End Function
    End Class

    Public Class Attribute
        Public Property Name As String
        Public Property Value As Object
        Public Property Type As Integer
    End Class

    Public Class AttributeSet
        Implements IEnumerable
        Private _list As New List(Of Attribute)

        Public Property SetName As String

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Add(ByVal Name As String, ByVal Type As AttributeTypeConstants) As Attribute
            Dim a As New Attribute With {.Name = Name, .Type = Type}
            _list.Add(a)
            Return a
        End Function

        Public Sub Remove(ByVal Name As String)
            _list.RemoveAll(Function(a) a.Name = Name)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class AttributeSets
        Implements IEnumerable
        Private _list As New List(Of AttributeSet)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Add(ByVal Name As String) As AttributeSet
            Dim s As New AttributeSet With {.SetName = Name}
            _list.Add(s)
            Return s
        End Function

        Public Sub Remove(ByVal Name As String)
            _list.RemoveAll(Function(s) s.SetName = Name)
        End Sub

        Public Function Contains(ByVal Name As String) As Boolean
            Return _list.Any(Function(s) s.SetName = Name)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

End Namespace

Namespace SolidEdgeConstants_VALRETIA
    Public Enum UnitTypeConstants
        igUnitDistance = 1
        igUnitAngle = 2
    End Enum
End Namespace

Namespace SolidEdgeDraft_VALRETIA

    Public Enum SheetSectionTypeConstants
        igWorkingSection = 0
        igBackgroundSection = 1
    End Enum

    Partial Public Class DraftDocument
        Private _sheets As New List(Of Sheet)

        Public Property ActiveSheet As Sheet
        Public ReadOnly Property UnitsOfMeasure As New SolidEdgeFramework_VALRETIA.UnitsOfMeasure
        Public ReadOnly Property SelectSet As New SolidEdgeFramework_VALRETIA.SelectSet

        Public ReadOnly Property ActiveSectionType As SheetSectionTypeConstants
            Get
                Return ActiveSheet.Section.Type
            End Get
        End Property

        ''' <summary>Host side: adds a sheet of the given section (A3 landscape unless sized) and makes a working
        ''' sheet the active one.</summary>
        Public Function AddSheet(ByVal Name As String, Optional ByVal Section As SheetSectionTypeConstants = SheetSectionTypeConstants.igWorkingSection) As Sheet
            Dim s As New Sheet(Me, Name, Section)
            _sheets.Add(s)
            If ActiveSheet Is Nothing OrElse Section = SheetSectionTypeConstants.igWorkingSection Then ActiveSheet = s
            Return s
        End Function
    End Class

    Public Class Section
        Public Property Type As SheetSectionTypeConstants
    End Class

    Public Class SheetSetup
        Public Property SheetWidth As Double = 0.42
        Public Property SheetHeight As Double = 0.297
    End Class

    Public Class SheetWindow
        ''' <summary>Counts Update calls.</summary>
        Public ReadOnly Property UpdateCount As Integer
        Public Sub Update()
            _UpdateCount += 1
        End Sub
    End Class

    Public Class Sheet
        Private _attributeSets As New SolidEdgeFramework_VALRETIA.AttributeSets

        Friend Sub New(ByVal Document As DraftDocument, ByVal Name As String, ByVal Section As SheetSectionTypeConstants)
            Me.Document = Document
            Me.Name = Name
            Me.Section = New Section With {.Type = Section}
            Layers = New SolidEdgeFramework_VALRETIA.Layers(Me)
            TextBoxes = New SolidEdgeFrameworkSupport_VALRETIA.TextBoxes(Me)
            Groups = New SolidEdgeFrameworkSupport_VALRETIA.Groups(Me)
        End Sub

        Public Property Name As String
        Public ReadOnly Property Document As DraftDocument
        Public ReadOnly Property Application As Object
            Get
                Return Document.Application
            End Get
        End Property
        Public ReadOnly Property Section As Section
        Public ReadOnly Property SheetSetup As New SheetSetup
        Public Property Background As Sheet
        Public Property BackgroundVisible As Boolean
        Public ReadOnly Property Layers As SolidEdgeFramework_VALRETIA.Layers
        Public ReadOnly Property TextBoxes As SolidEdgeFrameworkSupport_VALRETIA.TextBoxes
        Public ReadOnly Property Groups As SolidEdgeFrameworkSupport_VALRETIA.Groups
        Public ReadOnly Property Dimensions As New SolidEdgeFrameworkSupport_VALRETIA.Dimensions
        Public ReadOnly Property Lines2d As New SolidEdgeFrameworkSupport_VALRETIA.Lines2d
        Public ReadOnly Property Balloons As New SolidEdgeFrameworkSupport_VALRETIA.Balloons
        Public ReadOnly Property BlockOccurrences As New BlockOccurrences
        Public ReadOnly Property DrawingViews As New List(Of DrawingView)

        Public ReadOnly Property AttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets
            Get
                Return _attributeSets
            End Get
        End Property

        Public Function IsAttributeSetPresent(ByVal Name As String) As Boolean
            Return _attributeSets.Contains(Name)
        End Function

        Public Sub Activate()
            Document.ActiveSheet = Me
        End Sub
    End Class

    Public Class DrawingView
        Public Property Sheet As Sheet
    End Class

    Public Class BlockView
        Public ReadOnly Property Lines2d As New SolidEdgeFrameworkSupport_VALRETIA.Lines2d
    End Class

    Public Class BlockOccurrence
        Public Property XMin As Double
        Public Property YMin As Double
        Public Property XMax As Double
        Public Property YMax As Double
        Public ReadOnly Property BlockView As New BlockView

        Public Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            x1 = XMin : y1 = YMin : x2 = XMax : y2 = YMax
        End Sub
    End Class

    Public Class BlockOccurrences
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of BlockOccurrence)
    End Class

End Namespace

Namespace SolidEdgeFrameworkSupport_VALRETIA

    ''' <summary>A collection of the stand-in: Count, Item(1 to Count), For Each; Add/Remove for the host.</summary>
    Public Class ItemList(Of T)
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

    Public Enum TextHorizontalAlignmentConstants
        igTextAlignLeft = 0
        igTextAlignCenter = 1
        igTextAlignRight = 2
    End Enum

    Public Enum TextBorderTypeConstants
        igTextBorderTypeNone = 0
        igTextBorderTypeRectangular = 1
    End Enum

    Public Enum TextPlacementTypeConstants
        igLeftBottom = 0
        igTwoPoint = 1
    End Enum

    Public Class TextEdit
        Public Property Font As String = ""
        Public Property TextSize As Double = 0.0035
        Public Property HorizontalAlignment As TextHorizontalAlignmentConstants
    End Class

    ''' <summary>A text box: by two points it has that size, placed by one point it takes the size of its text
    ''' (0.6 x text size a character, one text size a line).</summary>
    Public Class TextBox
        Private _owner As TextBoxes
        Private _width As Double = -1
        Private _height As Double = -1

        Friend Sub New(ByVal Owner As TextBoxes, ByVal X As Double, ByVal Y As Double)
            _owner = Owner
            Me.X = X
            Me.Y = Y
            Layer = Owner.Sheet.Layers.ActiveLayer.Name
        End Sub

        Public Property X As Double
        Public Property Y As Double
        Public Property Text As String = ""
        Public ReadOnly Property Edit As New TextEdit
        Public Property Layer As String
        Public Property BorderOffset As Double
        Public Property BorderLineStyle As String
        Public Property BorderLineWidth As Double
        Public Property BorderType As TextBorderTypeConstants
        Public Property PlacementType As TextPlacementTypeConstants

        Public Property Width As Double
            Get
                If _width >= 0 Then Return _width
                Return Text.Split(ControlChars.Lf).Max(Function(l) l.Length) * Edit.TextSize * 0.6
            End Get
            Set(value As Double)
                _width = value
            End Set
        End Property

        Public Property Height As Double
            Get
                If _height >= 0 Then Return _height
                Return Text.Split(ControlChars.Lf).Length * Edit.TextSize
            End Get
            Set(value As Double)
                _height = value
            End Set
        End Property

        ''' <summary>Key points 0 to 7 run round the box from the lower left corner; 4 is the upper right.</summary>
        Public Sub GetKeyPoint(ByVal Index As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef KeyPointType As SolidEdgeFramework_VALRETIA.KeyPointType, ByRef HandleType As Integer)
            Dim xs As Double() = {X, X + Width / 2, X + Width, X + Width, X + Width, X + Width / 2, X, X}
            Dim ys As Double() = {Y, Y, Y, Y + Height / 2, Y + Height, Y + Height, Y + Height, Y + Height / 2}
            x = xs(Index) : y = ys(Index) : z = 0
        End Sub

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class

    Public Class TextBoxes
        Implements IEnumerable
        Private _list As New List(Of TextBox)

        Friend Sub New(ByVal Sheet As SolidEdgeDraft_VALRETIA.Sheet)
            Me.Sheet = Sheet
        End Sub

        Friend ReadOnly Property Sheet As SolidEdgeDraft_VALRETIA.Sheet

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As TextBox
            Return _list(Index - 1)
        End Function

        Public Function Add(ByVal x As Double, ByVal y As Double, ByVal z As Double) As TextBox
            Dim t As New TextBox(Me, x, y)
            _list.Add(t)
            Return t
        End Function

        Public Function AddByTwoPoints(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As TextBox
            Dim t As New TextBox(Me, Math.Min(x1, x2), Math.Min(y1, y2)) With {.Width = Math.Abs(x2 - x1), .Height = Math.Abs(y2 - y1), .PlacementType = TextPlacementTypeConstants.igTwoPoint}
            _list.Add(t)
            Return t
        End Function

        Friend Sub Include(ByVal t As TextBox)
            _list.Add(t)
        End Sub

        ''' <summary>Deleting a box removes it from the sheet and from its group.</summary>
        Friend Sub Remove(ByVal t As TextBox)
            Sheet.TextBoxes._list.Remove(t)
            For Each g As Group In Sheet.Groups
                g.TextBoxes._list.Remove(t)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Group
        Private _owner As Groups

        Friend Sub New(ByVal Owner As Groups)
            _owner = Owner
            TextBoxes = New TextBoxes(Owner.Sheet)
        End Sub

        Public Property UserDefinedName As String
        Public Property Locatable As Boolean = True
        ''' <summary>The text boxes of the group; deleting one deletes it from the sheet.</summary>
        Public ReadOnly Property TextBoxes As TextBoxes
        Public ReadOnly Property Lines2d As New Lines2d

        Public Sub AddToGroup(ByVal Count As Integer, ByVal Items As Array)
            For i As Integer = 0 To Count - 1
                If TypeOf Items.GetValue(i) Is TextBox Then TextBoxes.Include(CType(Items.GetValue(i), TextBox))
            Next
        End Sub

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class

    Public Class Groups
        Implements IEnumerable
        Private _list As New List(Of Group)

        Friend Sub New(ByVal Sheet As SolidEdgeDraft_VALRETIA.Sheet)
            Me.Sheet = Sheet
        End Sub

        Friend ReadOnly Property Sheet As SolidEdgeDraft_VALRETIA.Sheet

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As Group
            Return _list(Index - 1)
        End Function

        Public Function Add(Optional ByVal Name As String = "") As Group
            Dim g As New Group(Me) With {.UserDefinedName = Name}
            _list.Add(g)
            Return g
        End Function

        Friend Sub Remove(ByVal g As Group)
            _list.Remove(g)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Line2d
        Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            Me.X1 = x1 : Me.Y1 = y1 : Me.X2 = x2 : Me.Y2 = y2
        End Sub

        Public Property X1 As Double
        Public Property Y1 As Double
        Public Property X2 As Double
        Public Property Y2 As Double

        Public ReadOnly Property Angle As Double
            Get
                Return Math.Atan2(Y2 - Y1, X2 - X1)
            End Get
        End Property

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

    Public Class Lines2d
        Inherits ItemList(Of Line2d)

        Public Function AddBy2Points(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Line2d
            Dim l As New Line2d(x1, y1, x2, y2)
            Add(l)
            Return l
        End Function
    End Class

    Public Class Balloon
        Public Property Callout As Integer = 1
        Public Property Leader As Boolean
        Public Property XMin As Double
        Public Property YMin As Double
        Public Property XMax As Double
        Public Property YMax As Double

        Public Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            x1 = XMin : y1 = YMin : x2 = XMax : y2 = YMax
        End Sub
    End Class

    Public Class Balloons
        Inherits ItemList(Of Balloon)
    End Class

    Public Class DimStyle
        Public Property Name As String = "Normal"
    End Class

    Partial Public Class Dimension
        Public Property Style As New DimStyle
    End Class

    Public Class Dimensions
        Inherits ItemList(Of Dimension)
    End Class

End Namespace
