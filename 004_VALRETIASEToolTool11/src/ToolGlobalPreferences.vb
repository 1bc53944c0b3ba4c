Imports System.ComponentModel
Imports System.Xml.Serialization

<DefaultProperty("DataSourceForGeneralData"),
    XmlRoot("SymbColectionProperties1"),
    DisplayName("Preferences"),
    Category("VALRETIAToolGlobalPreferences")
>
Public Class ToolGlobalPreferences

    Sub New()
        DataSourceForGeneralData = GeneralDataSource.Interactive
        DataSourceStopAtModelError = True
        AllowAssemblyDrawings = True

        PropertyNameForDefaultSymbol = "Surfaces"
        PropertyNameForPlaceholders = "GeneralSymbol"

        ListProductionMethod = New List(Of String)({"geschliffen/ground", "hohnen", "poliert"})

        ListSurfaceRoughness = New List(Of String)({"Ra 0,8", "Ra 1,6", "Ra 3,2", "Ra 6,3", "Ra 12,5"})

        ListPlaceholderDefinitions = New List(Of String)({"Rz10", "(x)Ra6.3"})

        ListSurfaceRoughnessExcludes = New List(Of String)({"Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"})
        ListProductionMethodExcludes = New List(Of String)({"Lackiert"})

        GroupName = "Oberflaechensymbole"

        DoCommas = False

        Gap1 = 0.001                             ' 1 mm
        Gap2 = 0.0005                            ' 0.5 mm

        Font = "Arial"

        TextSize = 0.0025                        ' in m

        StartPos = New List(Of PaperSizeStartPoint) From {
            New PaperSizeStartPoint With {
                .SizeName = PaperSize.IsoA0Wide,
                .StartX = 0.979,
                .StartY = 0.1
            },
            New PaperSizeStartPoint With {
                .SizeName = PaperSize.IsoA1Wide,
                .StartX = 0.631,
                .StartY = 0.1
            },
            New PaperSizeStartPoint With {
                .SizeName = PaperSize.IsoA2Wide,
                .StartX = 0.384,
                .StartY = 0.1
            },
            New PaperSizeStartPoint With {
                .SizeName = PaperSize.IsoA3Wide,
                .StartX = 0.21,
                .StartY = 0.1
            },
            New PaperSizeStartPoint With {
                .SizeName = PaperSize.IsoA4Wide,
                .StartX = 0.087,
                .StartY = 0.1
            },
            New PaperSizeStartPoint With {
                .SizeName = PaperSize.IsoA4Tall,
                .StartX = 0,
                .StartY = 0.1
            }
       }
    End Sub

    Public Enum GeneralDataSource
        Interactive
        Model
    End Enum

    Public Enum PaperSize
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

    Public Class PaperSizeStartPoint

        Public Overrides Function ToString() As String
            Return String.Format("{0}: x={1}, y={2}", [Enum].GetName(GetType(SolidEdgeConstants_VALRETIA.PaperSizeConstants), Me.SizeName), Me.StartX, Me.StartY)
        End Function

        Public Property SizeName As PaperSize

        Public Property StartX As Double

        Public Property StartY As Double

    End Class

    Private _ToolPrefsVersion As Integer = 1
    <Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion As Integer
        Get
            Return _ToolPrefsVersion
        End Get
    End Property

    Private _FilePrefsVersion As Integer = 1
    <CategoryAttribute("Class"),
        DefaultValue(1),
        Description("Version of these preferences = 1, do NOT change"),
        DisplayName("FilePrefsVersion")
    >
    Public Property FilePrefsVersion As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property

    Private _DataSourceForGeneralData As GeneralDataSource
    <CategoryAttribute("Main"),
        DefaultValue(0),
        Description("Source for default and placeholder symbols"),
        DisplayName("DataSourceForGeneralData")
    >
    Public Property DataSourceForGeneralData As GeneralDataSource
        Get
            Return _DataSourceForGeneralData
        End Get
        Set(value As GeneralDataSource)
            _DataSourceForGeneralData = value
        End Set
    End Property

    Private _DataSourceStopAtModelError As Boolean
    <CategoryAttribute("Main"),
        DisplayName("DataSourceStopAtModelError"),
        Description("Stop if no information can be found in 3D Model")
    >
    Public Property DataSourceStopAtModelError As Boolean
        Get
            Return _DataSourceStopAtModelError
        End Get
        Set(value As Boolean)
            _DataSourceStopAtModelError = value
        End Set
    End Property

    Private _AllowAssemblyDrawings As Boolean
    <CategoryAttribute("Main"),
        DisplayName("AllowAssemblyDrawings"),
        Description("Allow drawings of assemblies")
    >
    Public Property AllowAssemblyDrawings As Boolean
        Get
            Return _AllowAssemblyDrawings
        End Get
        Set(value As Boolean)
            _AllowAssemblyDrawings = value
        End Set
    End Property

    Private _PropertyNameForDefaultSymbol As String
    <CategoryAttribute("Main"),
        Description("Name of 3D file property that defines the default symbol (source=model"),
        DisplayName("PropertyNameForDefaultSymbol")
    >
    Public Property PropertyNameForDefaultSymbol As String
        Get
            Return _PropertyNameForDefaultSymbol
        End Get
        Set(value As String)
            _PropertyNameForDefaultSymbol = value
        End Set
    End Property

    Private _PropertyNameForPlaceholders As String
    <CategoryAttribute("Main"),
        Description("Name of 3D file property that defines the placeholder symbol (source=model)"),
        DisplayName("PropertyNameForPlaceholders")
    >
    Public Property PropertyNameForPlaceholders As String
        Get
            Return _PropertyNameForPlaceholders
        End Get
        Set(value As String)
            _PropertyNameForPlaceholders = value
        End Set
    End Property

    Private _ListProductionMethod As List(Of String)
    <CategoryAttribute("ValueLists"),
        Description("List of Production method values, can be dual language (lang1/lang2)"),
        DisplayName("ListProductionMethod"),
        Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))
    >
    Public Property ListProductionMethod As List(Of String)
        Get
            Return _ListProductionMethod
        End Get
        Set(value As List(Of String))
            _ListProductionMethod = value
        End Set
    End Property


    Private _ListSurfaceRoughness As List(Of String)
    <CategoryAttribute("ValueLists"),
        Description("List of Surface roughness values (Ra, Rz, Nx ...)"),
        DisplayName("ListSurfaceRoughness"),
        Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))
    >
    Public Property ListSurfaceRoughness As List(Of String)
        Get
            Return _ListSurfaceRoughness
        End Get
        Set(value As List(Of String))
            _ListSurfaceRoughness = value
        End Set
    End Property

    Private _ListPlaceholderDefinitions As List(Of String)
    <CategoryAttribute("ValueLists"),
        Description("List of Values for placeholder symbols, use for placeholders x,y,z... (list)"),
        DisplayName("ListPlaceholderDefinitions"),
        Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))
    >
    Public Property ListPlaceholderDefinitions As List(Of String)
        Get
            Return _ListPlaceholderDefinitions
        End Get
        Set(value As List(Of String))
            _ListPlaceholderDefinitions = value
        End Set
    End Property

    Private _ListSurfaceRoughnessExcludes As List(Of String)
    <CategoryAttribute("Filter"),
        Description("Exclude list of symbols with this roughness, Regular Expressions can be used"),
        DisplayName("ListSurfaceRoughnessExcludes"),
        Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))
    >
    Public Property ListSurfaceRoughnessExcludes As List(Of String)
        Get
            Return _ListSurfaceRoughnessExcludes
        End Get
        Set(value As List(Of String))
            _ListSurfaceRoughnessExcludes = value
        End Set
    End Property

    Private _ListProductionMethodExcludes As List(Of String)
    <CategoryAttribute("Filter"),
        Description("Exclude symbols with this production method, Regular Expressions can be used"),
        DisplayName("ListProductionMethodExcludes"),
        Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))
    >
    Public Property ListProductionMethodExcludes As List(Of String)
        Get
            Return _ListProductionMethodExcludes
        End Get
        Set(value As List(Of String))
            _ListProductionMethodExcludes = value
        End Set
    End Property

    Private _GroupName As String
    <CategoryAttribute("Format"),
        Description("Name of group for symbol collection"),
        DisplayName("GroupName")
    >
    Public Property GroupName As String
        Get
            Return _GroupName
        End Get
        Set(value As String)
            _GroupName = value
        End Set
    End Property


    Private _DoCommas As Boolean
    <CategoryAttribute("Format"),
      Description("Show commas"),
      DisplayName("Do Commas")>
    Public Property DoCommas As Boolean
        Get
            Return _DoCommas
        End Get
        Set(value As Boolean)
            _DoCommas = value
        End Set
    End Property

    Private _Gap1 As Double
    <CategoryAttribute("Format"),
        DisplayName("Gap 1"),
        Description("Gap between 1st symbol and parenthesis (m)")
    >
    Public Property Gap1 As Double
        Get
            Return _Gap1
        End Get
        Set(value As Double)
            _Gap1 = value
        End Set
    End Property

    Private _Gap2 As Double
    <CategoryAttribute("Format"),
        DisplayName("Gap 2"),
        Description("Gap between elements inside parentheses (m)")
    >
    Public Property Gap2 As Double
        Get
            Return _Gap2
        End Get
        Set(value As Double)
            _Gap2 = value
        End Set
    End Property

    Private _Font As String
    <CategoryAttribute("Format"),
        Description("Font to use in symbols"),
        DisplayName("Font")
    >
    Public Property Font As String
        Get
            Return _Font
        End Get
        Set(value As String)
            _Font = value
        End Set
    End Property

    Private _TextSize As Double
    <CategoryAttribute("Format"),
        DisplayName("TextSize"),
        Description("Text height in symbols (m)")
    >
    Public Property TextSize As Double
        Get
            Return _TextSize
        End Get
        Set(value As Double)
            _TextSize = value
        End Set
    End Property

    Private _StartPos As List(Of PaperSizeStartPoint)
    <CategoryAttribute("Position"),
        Description("List of start position per paper size of the sheet (Unit is m)"),
        DisplayName("Positions")
    >
    Public Property StartPos As List(Of PaperSizeStartPoint)
        Get
            Return _StartPos
        End Get
        Set(value As List(Of PaperSizeStartPoint))
            _StartPos = value
        End Set
    End Property

    Friend Sub UpgradeFromPreviousVersion(oldCon As ToolGlobalPreferences0)
        With oldCon
            Me.DataSourceForGeneralData = .DataSourceForGeneralData
            Me.DataSourceStopAtModelError = .DataSourceStopAtModelError
            Me.AllowAssemblyDrawings = .AllowAssemblyDrawings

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

            Dim sp As PaperSizeStartPoint

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA4Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A4_L
                sp.StartY = .PosY_A4_L
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA4Tall)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A4_P
                sp.StartY = .PosY_A4_P
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA3Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A3
                sp.StartY = .PosY_A3
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA2Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A2
                sp.StartY = .PosY_A2
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA1Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A1
                sp.StartY = .PosY_A1
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA0Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A0
                sp.StartY = .PosY_A0
            End If

            Me.FilePrefsVersion = 1
        End With
    End Sub

End Class
