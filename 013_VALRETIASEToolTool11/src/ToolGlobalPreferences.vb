' Holds the settings for the symbol tool as one object that a property grid can show and
' XmlSerializer can read and write. The attributes supply grid categories, labels and editors, and
' XmlRoot names the stored root element. The constructor fills every setting with a default,
' including a table of start points per paper size built from the nested PaperSizeStartPoint
' class. UpgradeFromPreviousVersion carries settings over from the older ToolGlobalPreferences0
' layout: it copies each matching value, moves the old per-size X/Y fields into StartPos rows, and
' stamps FilePrefsVersion to 1. It relies on the StartPos rows the constructor creates, so it must
' run on a constructed instance.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports VALRETIA.Draw.Tool11.EnumXmlConverter

<Category("VALRETIAToolGlobalPreferences")> _
<DefaultPropertyAttribute("DataSourceForGeneralData")>
<XmlRoot("SymbColectionProperties1")>
<DisplayName("Preferences")>
Public Class ToolGlobalPreferences


#Region " P R O P E R T I E S  "

    ''' <summary>
    ''' The members take the implicit values 0 and 1. UpgradeFromPreviousVersion converts the old
    ''' enum by number, so reordering or inserting members here changes how old settings map.
    ''' </summary>
    Public Enum GeneralDataSource
        Interactive
        Model
    End Enum

    ''' <summary>
    ''' Fixed at 1 and without a setter, so XmlSerializer never writes it and it always reflects the
    ''' running code. FilePrefsVersion records what a loaded file held.
    ''' </summary>
    Private _ToolPrefsVersion As Integer = 1
    <Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion As Integer
        Get
            Return _ToolPrefsVersion
        End Get
    End Property

    ''' <summary>
    ''' Stays 0 unless a file supplies it or UpgradeFromPreviousVersion stamps it to 1. Because of
    ''' DefaultValue(0), a value of 0 is left out on save, and a file without the element keeps the
    ''' constructor's 0.
    ''' </summary>
    Private _FilePrefsVersion As Integer = 0
    <Category("Class")>
    <Description("Version of these preferences = 1, do NOT change")>
    <DisplayName("FilePrefsVersion")>
    <DefaultValueAttribute(0)>
    Public Property FilePrefsVersion As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property


    ''' <summary>
    ''' Each name pairs a sheet size with an orientation, Wide or Tall. The values are not in
    ''' declaration order. XmlSerializer stores enum members by name, so renaming a member breaks
    ''' loading of files that use it.
    ''' </summary>
    Public Enum PaperSize As Integer
        IsoA5Wide = 27
        IsoA4Wide = 29
        IsoA3Wide = 31
        IsoA2Wide = 33
        IsoA1Wide = 35
        IsoA0Wide = 37
        IsoA5Tall = 26
        IsoA4Tall = 28
        IsoA3Tall = 30
        IsoA2Tall = 32
        IsoA1Tall = 34
        IsoA0Tall = 36
        IsoB4Wide = 41
        IsoB5Wide = 39
        IsoC5Wide = 43
        IsoDLWide = 45
        IsoQuatroWide = 47
        IsoB4Tall = 40
        IsoB5Tall = 38
        IsoC5Tall = 42
        IsoDLTall = 44
        IsoQuatroTall = 46
    End Enum


    ''' <summary>
    ''' One row of the StartPos table: a sheet size and the X/Y start point for it, in metres per
    ''' StartPos's description. The default constructor and read-write properties let XmlSerializer
    ''' and the grid's collection editor create and fill rows.
    ''' </summary>
    Public Class PaperSizeStartPoint

        Public Overrides Function ToString() As String
            ' Used as the row label in editors. For the default A4 tall row the text is "<name>:
            ' x=0, y=0.1", with the decimal mark following the current culture. The name is looked
            ' up by number in PaperSizeConstants, not in PaperSize.
            Return String.Format("{0}: x={1}, y={2}", System.Enum.GetName(GetType(SolidEdgeConstants_VALRETIA.PaperSizeConstants), SizeName), StartX, StartY)
        End Function

        Private _SizeName As PaperSize
        Public Property SizeName As PaperSize
            Get
                Return _SizeName
            End Get
            Set(value As PaperSize)
                _SizeName = value
            End Set
        End Property

        Private _StartX As Double
        Public Property StartX As Double
            Get
                Return _StartX
            End Get
            Set(value As Double)
                _StartX = value
            End Set
        End Property

        Private _StartY As Double
        Public Property StartY As Double
            Get
                Return _StartY
            End Get
            Set(value As Double)
                _StartY = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' XmlSerializer creates the object through this constructor before it applies stored values,
    ''' so every default here also remains for any element a loaded file omits.
    ''' </summary>
    Public Sub New()


        ' Must agree with the DefaultValue attribute on the property. If the two differed, a value
        ' equal to the attribute would be left out on save and come back as the constructor's
        ' value instead.
        _DataSourceForGeneralData = GeneralDataSource.Interactive
        _DataSourceStopAtModelError = True
        _AllowAssemblyDrawings = True
        _PropertyNameForDefaultSymbol = "Surfaces"
        _PropertyNameForPlaceholders = "GeneralSymbol"

        _ListProductionMethod = New List(Of String)(New String() {"geschliffen/ground", "hohnen", "poliert"})
        _ListSurfaceRoughness = New List(Of String)(New String() {"Ra 0,8", "Ra 1,6", "Ra 3,2", "Ra 6,3", "Ra 12,5"})
        _ListPlaceholderDefinitions = New List(Of String)(New String() {"Rz10", "(x)Ra6.3"})
        ' As a regular expression, the third entry is anchored at both ends. It matches only the
        ' whole text, such as "manufacturing allowance" or "manufactoring  allowance" with any run
        ' of whitespace between the words.
        _ListSurfaceRoughnessExcludes = New List(Of String)(New String() {"Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"})
        _ListProductionMethodExcludes = New List(Of String)(New String() {"Lackiert"})
        _GroupName = "Oberflaechensymbole"
        _DoCommas = False

        ' Lengths are in metres: 1/1000 gives 0.001 m, 0.5/1000 gives 0.0005 m, and the text
        ' height 2.5/1000 gives 0.0025 m.
        _Gap1 = 1 / 1000
        _Gap2 = 0.5 / 1000
        _Font = "Arial"
        _TextSize = 2.5 / 1000

        ' Only six sizes get a row here, and these are exactly the six that
        ' UpgradeFromPreviousVersion fills. X differs per size while Y is 0.1 m in every row; for
        ' example, A3 wide starts at x=0.21 m, y=0.1 m.
        _StartPos = New List(Of PaperSizeStartPoint) From
            {
                New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA0Wide, .StartX = 979 / 1000, .StartY = 100 / 1000},
                New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA1Wide, .StartX = 631 / 1000, .StartY = 100 / 1000},
                New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA2Wide, .StartX = 384 / 1000, .StartY = 100 / 1000},
                New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA3Wide, .StartX = 210 / 1000, .StartY = 100 / 1000},
                New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA4Wide, .StartX = 87 / 1000, .StartY = 100 / 1000},
                New PaperSizeStartPoint() With {.SizeName = PaperSize.IsoA4Tall, .StartX = 0 / 1000, .StartY = 100 / 1000}
            }


    End Sub


#Region "Data Source"

    '*********************************
    '* Data Source
    '*********************************

    Private _DataSourceForGeneralData As GeneralDataSource
    ''' <summary>
    ''' The descriptions of the two PropertyNameFor settings below tie them to the Model choice,
    ''' where symbol data comes from properties of the 3D file.
    ''' </summary>
    <Category("Main")>
    <Description("Source for default and placeholder symbols")>
    <DisplayName("DataSourceForGeneralData")>
    <DefaultValueAttribute(GeneralDataSource.Interactive)>
    Public Property DataSourceForGeneralData As GeneralDataSource
        Get
            Return _DataSourceForGeneralData
        End Get
        Set(value As GeneralDataSource)
            _DataSourceForGeneralData = value
        End Set
    End Property

    ''' <summary>
    ''' This property has no DefaultValue attribute, so XmlSerializer always writes it and the grid
    ''' never treats it as unchanged.
    ''' </summary>
    Private _DataSourceStopAtModelError As Boolean
    <Category("Main")>
    <Description("Stop if no information can be found in 3D Model")>
    <DisplayName("DataSourceStopAtModelError")>
    Public Property DataSourceStopAtModelError As Boolean
        Get
            Return _DataSourceStopAtModelError
        End Get
        Set(value As Boolean)
            _DataSourceStopAtModelError = value
        End Set
    End Property

    Private _AllowAssemblyDrawings As Boolean
    <Description("Allow drawings of assemblies")>
    <Category("Main")>
    <DisplayName("AllowAssemblyDrawings")>
    Public Property AllowAssemblyDrawings As Boolean
        Get
            Return _AllowAssemblyDrawings
        End Get
        Set(value As Boolean)
            _AllowAssemblyDrawings = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor default is "Surfaces". The description marks this as used only when the data
    ''' source is Model.
    ''' </summary>
    Private _PropertyNameForDefaultSymbol As String
    <Category("Main")>
    <Description("Name of 3D file property that defines the default symbol (source=model")>
    <DisplayName("PropertyNameForDefaultSymbol")>
    Public Property PropertyNameForDefaultSymbol As String
        Get
            Return _PropertyNameForDefaultSymbol
        End Get
        Set(value As String)
            _PropertyNameForDefaultSymbol = value
        End Set
    End Property

    Private _PropertyNameForPlaceholders As String
    <Category("Main")>
    <Description("Name of 3D file property that defines the placeholder symbol (source=model)")>
    <DisplayName("PropertyNameForPlaceholders")>
    Public Property PropertyNameForPlaceholders As String
        Get
            Return _PropertyNameForPlaceholders
        End Get
        Set(value As String)
            _PropertyNameForPlaceholders = value
        End Set
    End Property


#End Region

#Region "Value Lists"

    '*********************************
    '* Symbol Values
    '*********************************

    Private _ListProductionMethod As List(Of String)
    ''' <summary>
    ''' The editor type is named by a string, so the grid resolves it at run time from
    ''' System.Design. The getter returns the field itself, so edits in the grid change this
    ''' object's list directly.
    ''' </summary>
    <Category("ValueLists")>
    <Description("List of Production method values, can be dual language (lang1/lang2)")>
    <DisplayName("ListProductionMethod")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListProductionMethod As List(Of String)
        Get
            Return _ListProductionMethod
        End Get
        Set(value As List(Of String))
            _ListProductionMethod = value
        End Set
    End Property

    Private _ListSurfaceRoughness As List(Of String)
    <Category("ValueLists")>
    <Description("List of Surface roughness values (Ra, Rz, Nx ...)")>
    <DisplayName("ListSurfaceRoughness")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListSurfaceRoughness As List(Of String)
        Get
            Return _ListSurfaceRoughness
        End Get
        Set(value As List(Of String))
            _ListSurfaceRoughness = value
        End Set
    End Property

    ''' <summary>
    ''' The placeholder entries are free text; the constructor seeds two of them.
    ''' </summary>
    Private _ListPlaceholderDefinitions As List(Of String)
    <Category("ValueLists")>
    <Description("List of Values for placeholder symbols, use for placeholders x,y,z... (list)")>
    <DisplayName("ListPlaceholderDefinitions")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListPlaceholderDefinitions As List(Of String)
        Get
            Return _ListPlaceholderDefinitions
        End Get
        Set(value As List(Of String))
            _ListPlaceholderDefinitions = value
        End Set
    End Property

    ''' <summary>
    ''' The description allows regular expressions. Plain entries such as "WN238" contain no
    ''' anchors, so as patterns they match anywhere inside a value.
    ''' </summary>
    Private _ListSurfaceRoughnessExcludes As List(Of String)
    <Category("Filter")>
    <Description("Exclude list of symbols with this roughness, Regular Expressions can be used")>
    <DisplayName("ListSurfaceRoughnessExcludes")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListSurfaceRoughnessExcludes As List(Of String)
        Get
            Return _ListSurfaceRoughnessExcludes
        End Get
        Set(value As List(Of String))
            _ListSurfaceRoughnessExcludes = value
        End Set
    End Property

    Private _ListProductionMethodExcludes As List(Of String)
    <Category("Filter")>
    <Description("Exclude symbols with this production method, Regular Expressions can be used")>
    <DisplayName("ListProductionMethodExcludes")>
    <Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))>
    Public Property ListProductionMethodExcludes As List(Of String)
        Get
            Return _ListProductionMethodExcludes
        End Get
        Set(value As List(Of String))
            _ListProductionMethodExcludes = value
        End Set
    End Property

#End Region

#Region "Format"

    '*********************************
    '*  Format
    '*********************************

    Private _GroupName As String
    <Category("Format")>
    <Description("Name of group for symbol collection")>
    <DisplayName("GroupName")>
    Public Property GroupName As String
        Get
            Return _GroupName
        End Get
        Set(value As String)
            _GroupName = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor default is False.
    ''' </summary>
    Private _DoCommas As Boolean
    <Category("Format")>
    <Description("Show commas")>
    <DisplayName("Do Commas")>
    Public Property DoCommas As Boolean
        Get
            Return _DoCommas
        End Get
        Set(value As Boolean)
            _DoCommas = value
        End Set
    End Property

    Private _Gap1 As Double
    <Category("Format")>
    <Description("Gap between 1st symbol and parenthesis (m)")>
    <DisplayName("Gap 1")>
    Public Property Gap1 As Double
        Get
            Return _Gap1
        End Get
        Set(value As Double)
            _Gap1 = value
        End Set
    End Property

    Private _Gap2 As Double
    <Category("Format")>
    <Description("Gap between elements inside parentheses (m)")>
    <DisplayName("Gap 2")>
    Public Property Gap2 As Double
        Get
            Return _Gap2
        End Get
        Set(value As Double)
            _Gap2 = value
        End Set
    End Property

    Private _Font As String
    <Category("Format")>
    <Description("Font to use in symbols")>
    <DisplayName("Font")>
    Public Property Font As String
        Get
            Return _Font
        End Get
        Set(value As String)
            _Font = value
        End Set
    End Property

    Private _TextSize As Double
    <Description("Text height in symbols (m)")>
    <Category("Format")>
    <DisplayName("TextSize")>
    Public Property TextSize As Double
        Get
            Return _TextSize
        End Get
        Set(value As Double)
            _TextSize = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the start-point rows. A sheet size with no row has no start point in this table.
    ''' </summary>
    Private _StartPos As List(Of PaperSizeStartPoint)
    <Description("List of start position per paper size of the sheet (Unit is m)")>
    <DisplayName("Positions")>
    <Category("Position")>
    Public Property StartPos As List(Of PaperSizeStartPoint)
        Get
            Return _StartPos
        End Get
        Set(value As List(Of PaperSizeStartPoint))
            _StartPos = value
        End Set
    End Property

#End Region


#End Region

    ''' <summary>
    ''' Expects a freshly constructed instance. Settings absent from the old layout keep this
    ''' object's constructor defaults.
    ''' </summary>
    Friend Sub UpgradeFromPreviousVersion(oldCon As ToolGlobalPreferences0)
        With oldCon
            ' The conversion goes by number, so the old value 0 or 1 becomes Interactive or Model
            ' here.
            Me.DataSourceForGeneralData = CType(.DataSourceForGeneralData, GeneralDataSource)
            Me.DataSourceStopAtModelError = .DataSourceStopAtModelError
            Me.AllowAssemblyDrawings = .AllowAssemblyDrawings
            ' List(Of String) is a reference type, so each list assigned here is the same instance
            ' the old object holds, not a copy.
            Me.ListProductionMethod = .ListProductionMethod
            Me.ListSurfaceRoughness = .ListSurfaceRoughness
            Me.ListSurfaceRoughnessExcludes = .ListSurfaceRoughnessExcludes
            Me.ListProductionMethodExcludes = .ListProductionMethodExcludes
            Me.ListPlaceholderDefinitions = .ListPlaceholderDefinitions
            Me.PropertyNameForDefaultSymbol = .PropertyNameForDefaultSymbol
            Me.PropertyNameForPlaceholders = .PropertyNameForPlaceholders
            Me.GroupName = .GroupName
            Me.DoCommas = .DoCommas
            Me.Gap1 = .Gap1
            Me.Gap2 = .Gap2
            Me.Font = .Font
            Me.TextSize = .TextSize

            ' The result is cast to a row and skipped when Nothing, so a StartPos without a row
            ' for that size leaves the old position unused.
            Dim ss As PaperSizeStartPoint = CType(Extensions.LookupByPaperSize(Me.StartPos, PaperSize.IsoA4Wide), PaperSizeStartPoint)
            If Not ss Is Nothing Then
                ' In the old layout, the _L fields of A4 feed the Wide row and the _P fields feed
                ' the Tall row. The old A3 to A0 fields each map onto the Wide row only.
                ss.StartX = .PosX_A4_L
                ss.StartY = .PosY_A4_L
            End If

            ss = CType(Extensions.LookupByPaperSize(Me.StartPos, PaperSize.IsoA4Tall), PaperSizeStartPoint)
            If Not ss Is Nothing Then
                ss.StartX = .PosX_A4_P
                ss.StartY = .PosY_A4_P
            End If

            ss = CType(Extensions.LookupByPaperSize(Me.StartPos, PaperSize.IsoA3Wide), PaperSizeStartPoint)
            If Not ss Is Nothing Then
                ss.StartX = .PosX_A3
                ss.StartY = .PosY_A3
            End If

            ss = CType(Extensions.LookupByPaperSize(Me.StartPos, PaperSize.IsoA2Wide), PaperSizeStartPoint)
            If Not ss Is Nothing Then
                ss.StartX = .PosX_A2
                ss.StartY = .PosY_A2
            End If

            ss = CType(Extensions.LookupByPaperSize(Me.StartPos, PaperSize.IsoA1Wide), PaperSizeStartPoint)
            If Not ss Is Nothing Then
                ss.StartX = .PosX_A1
                ss.StartY = .PosY_A1
            End If

            ss = CType(Extensions.LookupByPaperSize(Me.StartPos, PaperSize.IsoA0Wide), PaperSizeStartPoint)
            If Not ss Is Nothing Then
                ss.StartX = .PosX_A0
                ss.StartY = .PosY_A0
            End If

            ' Set only after all values are copied. It records that the data now follows version 1
            ' of the layout.
            Me.FilePrefsVersion = 1

        End With
    End Sub

End Class
