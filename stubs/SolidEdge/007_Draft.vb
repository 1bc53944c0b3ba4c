' Stand-in: the members of Solid Edge's Draft, Framework and FrameworkSupport interop that the tolerance table
' tool (007) calls beyond those of 009_*.vb: documents with sheets in sections, layers, named groups of text
' boxes with borders, the sheet's dimensions, units, the window and global parameters. In-memory: the
' collections hold what is added. Not Solid Edge; no COM. AddSheet/Add*/Set* let a host or a test build a drawing.
Namespace SolidEdgeFramework_VALRETIA

    Partial Public Class Application

        Public Property ScreenUpdating As Boolean = True
        Public ReadOnly Property ActiveSelectSet As New SelectSet
        ''' <summary>Counts DoIdle calls.</summary>
        Public ReadOnly Property IdleCount As Integer

        Public Sub DoIdle()
            _IdleCount += 1
        End Sub

        ''' <summary>Host side: the value Solid Edge keeps for a global parameter (a file path, ...).</summary>
        Public Sub SetGlobalParameter(ByVal Parameter As ApplicationGlobalConstants, ByVal Value As Object)
            GlobalParameters(Parameter) = Value
        End Sub
    End Class

    Partial Public Class SelectSet
        Public Sub RemoveAll()
            _list.Clear()
        End Sub
    End Class

    Partial Public Class Window
        ''' <summary>Counts Update calls.</summary>
        Public ReadOnly Property UpdateCount As Integer
        Public Sub Update()
            _UpdateCount += 1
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
    Partial Public Class UnitsOfMeasure
        Private _items As New Dictionary(Of SolidEdgeConstants_VALRETIA.UnitTypeConstants, UnitOfMeasure)

        Public Function Item(ByVal UnitType As SolidEdgeConstants_VALRETIA.UnitTypeConstants) As UnitOfMeasure
            If Not _items.ContainsKey(UnitType) Then _items(UnitType) = New UnitOfMeasure With {.Units = 1}
            Return _items(UnitType)
        End Function

        Public Function ParseUnit(ByVal UnitType As SolidEdgeConstants_VALRETIA.UnitTypeConstants, ByVal Text As String) As Object
            Dim v As Double = Double.Parse(Text.Replace("mm", "").Replace("m", "").Trim(), Globalization.CultureInfo.InvariantCulture)
            Return If(Item(UnitType).Units = 17 AndAlso Not Text.Trim().EndsWith(" m"), v / 1000, v)
        End Function
    End Class

End Namespace

Namespace SolidEdgeDraft_VALRETIA

    Public Enum SheetSectionTypeConstants
        igWorkingSection = 0
        igBackgroundSection = 1
        igSheetSectionModelSpace = 2
        igSheetSectionDrawingView = 3
    End Enum

    Partial Public Class DraftDocument
        Private _sheets As New List(Of Sheet)

        ''' <summary>A new drawing has one sheet; AddSheet adds more.</summary>
        Public Property ActiveSheet As New Sheet
        Public ReadOnly Property UnitsOfMeasure As New SolidEdgeFramework_VALRETIA.UnitsOfMeasure
        Public ReadOnly Property SelectSet As New SolidEdgeFramework_VALRETIA.SelectSet

        Public ReadOnly Property ActiveSectionType As SheetSectionTypeConstants
            Get
                Return ActiveSheet.Section.Type
            End Get
        End Property

        ''' <summary>Host side: adds a sheet of the given section (A3 landscape unless sized); a working sheet
        ''' becomes the active one.</summary>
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

    ''' <summary>The window of a drawing (the stand-in application has one window).</summary>
    Public Class SheetWindow
        Inherits SolidEdgeFramework_VALRETIA.Window
    End Class

    ''' <summary>A sheet of a document, in a section, with its layers; new text boxes go on the active layer.</summary>
    Partial Public Class Sheet
        Private _layers As SolidEdgeFramework_VALRETIA.Layers

        Friend Sub New(ByVal Document As DraftDocument, ByVal Name As String, ByVal Section As SheetSectionTypeConstants)
            Me.Document = Document
            Me.Name = Name
            Me.Section = New Section With {.Type = Section}
            TextBoxes.Sheet = Me
            Groups.Sheet = Me
        End Sub

        Public Property Name As String
        Public ReadOnly Property Document As DraftDocument
        Public ReadOnly Property Application As Object
            Get
                Return Document.Application
            End Get
        End Property
        Public ReadOnly Property Section As Section
        Public ReadOnly Property Dimensions As New SolidEdgeFrameworkSupport_VALRETIA.Dimensions

        Public ReadOnly Property Layers As SolidEdgeFramework_VALRETIA.Layers
            Get
                If _layers Is Nothing Then _layers = New SolidEdgeFramework_VALRETIA.Layers(Me)
                Return _layers
            End Get
        End Property

        Public Sub Activate()
            Document.ActiveSheet = Me
        End Sub
    End Class

    Partial Public Class DrawingView
        Public Property Sheet As Sheet
    End Class

End Namespace

Namespace SolidEdgeFrameworkSupport_VALRETIA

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

    ''' <summary>A text box: placed by two points it keeps that size; placed by one point it takes the size of its
    ''' text (0.6 x text size a character, one text size a line).</summary>
    Partial Public Class TextBox
        Private _text As String = ""
        Friend Owner As TextBoxes
        Friend SizeFromText As Boolean

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                If SizeFromText Then
                    Width = _text.Split(ControlChars.Lf).Max(Function(l) l.Length) * Edit.TextSize * 0.6
                    Height = _text.Split(ControlChars.Lf).Length * Edit.TextSize
                End If
            End Set
        End Property
        Public ReadOnly Property Edit As New TextEdit
        Public Property Layer As String = ""
        Public Property BorderOffset As Double
        Public Property BorderLineStyle As String
        Public Property BorderLineWidth As Double
        Public Property BorderType As TextBorderTypeConstants
        Public Property PlacementType As TextPlacementTypeConstants

        ''' <summary>Key points 0 to 7 run round the box from the lower left corner; 4 is the upper right.</summary>
        Public Sub GetKeyPoint(ByVal Index As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef KeyPointType As SolidEdgeFramework_VALRETIA.KeyPointType, ByRef HandleType As Integer)
            Dim xs As Double() = {Me.X, Me.X + Width / 2, Me.X + Width, Me.X + Width, Me.X + Width, Me.X + Width / 2, Me.X, Me.X}
            Dim ys As Double() = {Me.Y - Height, Me.Y - Height, Me.Y - Height, Me.Y - Height / 2, Me.Y, Me.Y, Me.Y, Me.Y - Height / 2}
            x = xs(Index) : y = ys(Index) : z = 0
        End Sub

        ''' <summary>Removes the box from its sheet and from the groups of the sheet.</summary>
        Public Sub Delete()
            If Owner Is Nothing Then Return
            Owner.Remove(Me)
            If Owner.Sheet Is Nothing Then Return
            For Each g As Group In Owner.Sheet.Groups
                g.TextBoxes.Remove(Me)
            Next
        End Sub
    End Class

    Partial Public Class TextBoxes
        Friend Property Sheet As SolidEdgeDraft_VALRETIA.Sheet

        Public Overloads Function Add(ByVal x As Double, ByVal y As Double, ByVal z As Double) As TextBox
            Return Place(New TextBox With {.X = x, .Y = y, .SizeFromText = True})
        End Function

        Public Function AddByTwoPoints(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As TextBox
            Return Place(New TextBox With {.X = Math.Min(x1, x2), .Y = Math.Max(y1, y2), .Width = Math.Abs(x2 - x1), .Height = Math.Abs(y2 - y1), .PlacementType = TextPlacementTypeConstants.igTwoPoint})
        End Function

        Private Function Place(ByVal t As TextBox) As TextBox
            t.Owner = Me
            If Sheet IsNot Nothing Then t.Layer = Sheet.Layers.ActiveLayer.Name
            Add(t)
            Return t
        End Function
    End Class

    Partial Public Class Group
        Friend Owner As Groups

        Public Property UserDefinedName As String = ""
        Public Property Locatable As Boolean = True
        ''' <summary>The text boxes of the group; deleting one deletes it from the sheet.</summary>
        Public ReadOnly Property TextBoxes As New TextBoxes

        Public Sub AddToGroup(ByVal Count As Integer, ByVal Items As Array)
            For i As Integer = 0 To Count - 1
                If TypeOf Items.GetValue(i) Is TextBox Then TextBoxes.Add(CType(Items.GetValue(i), TextBox))
                If TypeOf Items.GetValue(i) Is SurfaceFinishSymbol Then SurfaceFinishSymbols.Add(CType(Items.GetValue(i), SurfaceFinishSymbol))
            Next
        End Sub

        Public Sub Delete()
            If Owner IsNot Nothing Then Owner.Remove(Me)
        End Sub
    End Class

    Partial Public Class Groups
        Friend Property Sheet As SolidEdgeDraft_VALRETIA.Sheet

        Public Overloads Function Add(ByVal Name As String) As Group
            Dim g As New Group With {.UserDefinedName = Name, .Owner = Me}
            Add(g)
            Return g
        End Function
    End Class

    Partial Public Class Line2d
        ''' <summary>Direction of the line from its start point, radians.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Return Math.Atan2(Y2 - Y1, X2 - X1)
            End Get
        End Property
    End Class

    Partial Public Class Balloon
        ''' <summary>The box of the callout: its text and the clearance around it.</summary>
        Public Sub Range(ByRef xMin As Double, ByRef yMin As Double, ByRef xMax As Double, ByRef yMax As Double)
            Dim dx As Double = CalloutTextWidth / 2 + Style.TextClearanceGap * Style.Height
            Dim dy As Double = Style.Height / 2 + Style.VerticalBoxGap * Style.Height
            xMin = X - dx : yMin = Y - dy : xMax = X + dx : yMax = Y + dy
        End Sub
    End Class

    Public Class Dimensions
        Inherits ItemList(Of Dimension)
    End Class

End Namespace
