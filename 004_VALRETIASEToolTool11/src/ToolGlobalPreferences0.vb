' Holds the user preferences for surface symbol collections. XmlSerializer persists it, and a
' property grid can edit it under one category. XmlSerializer runs the constructor before reading
' a file, so every value set there is the fallback for any element a saved file lacks. The lists
' name the production methods and roughness values to offer or exclude. The remaining properties
' set the symbol layout: group name, commas, gaps, font, text size and one X/Y position pair per
' sheet size.
Imports System.ComponentModel
Imports System.Xml.Serialization

''' <summary>
''' The root element name comes from this attribute, not the class name, so the class can be renamed
''' without breaking saved files, but changing this string would stop existing files from loading.
''' </summary>
<XmlRoot("SymbColectionProperties0")> _
Friend Class ToolGlobalPreferences0

    ' default values are set in the constructor (important for XmlSerializer to work)

    Public Enum GeneralDataSource
        Interactive
        Model
    End Enum

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor; removing it or adding required
    ''' parameters breaks loading.
    ''' </summary>
    Public Sub New()
        DataSourceForGeneralData = GeneralDataSource.Interactive
        DataSourceStopAtModelError = True
        AllowAssemblyDrawings = True

        ' Per the property description, an entry may hold two languages separated by a slash, as
        ' the first default does.
        ListProductionMethod = New List(Of String) From {"geschliffen/ground", "hohnen", "poliert"}
        ListSurfaceRoughness = New List(Of String) From {"Ra 0,8", "Ra 1,6", "Ra 3,2", "Ra 6,3", "Ra 12,5"}
        ' The third entry uses regular-expression anchors and \s+, while the first two contain no
        ' special characters, so they read the same whether taken literally or as patterns.
        ListSurfaceRoughnessExcludes = New List(Of String) From {"Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"}
        ListProductionMethodExcludes = New List(Of String) From {"Lackiert"}
        ListPlaceholderDefinitions = New List(Of String) From {"Rz10", "(x)Ra6.3"}
        PropertyNameForDefaultSymbol = "Surfaces"
        PropertyNameForPlaceholders = "GeneralSymbol"

        GroupName = "Oberflaechensymbole"
        ' Commas are off by default, so symbols are shown without them unless the user enables
        ' this.
        DoCommas = False

        ' Gap1 (0.001) is twice Gap2 (0.0005), so the space before the parenthesis is wider than
        ' the spacing between elements inside it.
        Gap1 = 0.001
        Gap2 = 0.0005
        Font = "Arial"
        TextSize = 0.0025

        ' Each sheet size has its own X/Y pair. Every default Y is 0.1, and the X values rise from
        ' 0 for PosX_A4_P to 0.979 for A0.
        PosX_A4_L = 0.087
        PosY_A4_L = 0.1
        PosX_A4_P = 0
        PosY_A4_P = 0.1
        PosX_A3 = 0.21
        PosY_A3 = 0.1
        PosX_A2 = 0.384
        PosY_A2 = 0.1
        PosX_A1 = 0.631
        PosY_A1 = 0.1
        PosX_A0 = 0.979
        PosY_A0 = 0.1
    End Sub

    ''' <summary>
    ''' XmlSerializer ignores these ComponentModel attributes. They only group and label the
    ''' property in the grid, so a changed DisplayName never affects stored files.
    ''' </summary>
    <Category("SymbCol"), DisplayName("DataSourceForGeneralData"), Description("Source for default and placeholder symbols")>
    Public Property DataSourceForGeneralData As GeneralDataSource

    <Category("SymbCol"), DisplayName("DataSourceStopAtModelError"), Description("Stop if no information can be found in 3D Model")>
    Public Property DataSourceStopAtModelError As Boolean

    <Category("SymbCol"), DisplayName("AllowAssemblyDrawings"), Description("Allow drawings of assemblies")>
    Public Property AllowAssemblyDrawings As Boolean

    <Category("SymbCol"), DisplayName("ListProductionMethod"), Description("List of Production method, can be dual language (lang1/lang2)")>
    Public Property ListProductionMethod As List(Of String)

    <Category("SymbCol"), DisplayName("ListSurfaceRoughness"), Description("Surface roughness list (Ra, Rz, Nx ...)")>
    Public Property ListSurfaceRoughness As List(Of String)

    <Category("SymbCol"), DisplayName("ListSurfaceRoughnessExcludes"), Description("Exclude symbols with this roughness (list)")>
    Public Property ListSurfaceRoughnessExcludes As List(Of String)

    <Category("SymbCol"), DisplayName("ListProductionMethodExcludes"), Description("Exclude symbols with this production method (list)")>
    Public Property ListProductionMethodExcludes As List(Of String)

    <Category("SymbCol"), DisplayName("ListPlaceholderDefinitions"), Description("Values for placeholder symbols (list)")>
    Public Property ListPlaceholderDefinitions As List(Of String)

    <Category("SymbCol"), DisplayName("PropertyNameForDefaultSymbol"), Description("Name of 3D file property that defines the default symbol (source=model")>
    Public Property PropertyNameForDefaultSymbol As String

    <Category("SymbCol"), DisplayName("PropertyNameForPlaceholders"), Description("Name of 3D file property that defines the placeholder symbol (source=model)")>
    Public Property PropertyNameForPlaceholders As String

    <Category("SymbCol"), DisplayName("GroupName"), Description("Name of group for symbol collection")>
    Public Property GroupName As String

    <Category("SymbCol"), DisplayName("Do Commas"), Description("Show commas")>
    Public Property DoCommas As Boolean

    <Category("SymbCol"), DisplayName("Gap 1"), Description("Gap between 1st symbol and parenthesis")>
    Public Property Gap1 As Double

    <Category("SymbCol"), DisplayName("Gap 2"), Description("Gap between elements inside parentheses")>
    Public Property Gap2 As Double

    <Category("SymbCol"), DisplayName("Font"), Description("Font to use in symbols")>
    Public Property Font As String

    <Category("SymbCol"), DisplayName("TextSize"), Description("Text height in symbols")>
    Public Property TextSize As Double

    ''' <summary>
    ''' Unlike the properties above, the position properties have no Description, so the grid shows
    ''' only their names.
    ''' </summary>
    <Category("SymbCol"), DisplayName("PosX_A4_L")>
    Public Property PosX_A4_L As Double

    <Category("SymbCol"), DisplayName("PosY_A4_L")>
    Public Property PosY_A4_L As Double

    <Category("SymbCol"), DisplayName("PosX_A4_P")>
    Public Property PosX_A4_P As Double

    <Category("SymbCol"), DisplayName("PosY_A4_P")>
    Public Property PosY_A4_P As Double

    <Category("SymbCol"), DisplayName("PosX_A3")>
    Public Property PosX_A3 As Double

    <Category("SymbCol"), DisplayName("PosY_A3")>
    Public Property PosY_A3 As Double

    <Category("SymbCol"), DisplayName("PosX_A2")>
    Public Property PosX_A2 As Double

    <Category("SymbCol"), DisplayName("PosY_A2")>
    Public Property PosY_A2 As Double

    <Category("SymbCol"), DisplayName("PosX_A1")>
    Public Property PosX_A1 As Double

    <Category("SymbCol"), DisplayName("PosY_A1")>
    Public Property PosY_A1 As Double

    <Category("SymbCol"), DisplayName("PosX_A0")>
    Public Property PosX_A0 As Double

    <Category("SymbCol"), DisplayName("PosY_A0")>
    Public Property PosY_A0 As Double

End Class
