' Holds the user-editable settings for collecting surface symbols as plain public properties.
' XmlSerializer can write and read them, and a property grid can show them using each property's
' DisplayName, Description and Category attributes. Each property starts from the default in its
' initializer. When a stored file lacks an element, the serializer leaves that default in place,
' so new properties can be added without breaking older files. XML element names come from the
' property names, not from DisplayName, so renaming a property orphans its stored value.
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports VALRETIA

''' <summary>
''' The root element name differs from the class name, and files already saved use it, so changing
''' it makes those files unreadable.
''' </summary>
<XmlRoot("SymbColectionProperties0")> _
 Public Class ToolGlobalPreferences0
    ' ---------------------------------TAB 1
    ' ---------------------------------TAB 1GROUP "Pickup info"
    Public Enum GeneralDataSource
        ''' <summary>
        ''' XmlSerializer stores enum values by member name rather than by number, so renaming a
        ''' member breaks existing files even if its number stays the same.
        ''' </summary>
        Interactive = 0 ' ask user for data
        Model = 1 ' search for data in selected solid
    End Enum
    ''' <summary>
    ''' Defaults to Interactive, so a fresh or incomplete settings file asks the user unless Model
    ''' is chosen explicitly.
    ''' </summary>
    <System.ComponentModel.DisplayName("DataSourceForGeneralData")> _
    <System.ComponentModel.Description("Source for default and placeholder symbols")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property DataSourceForGeneralData As GeneralDataSource = GeneralDataSource.Interactive

    <System.ComponentModel.Description("Stop if no information can be found in 3D Model")> _
    <System.ComponentModel.DisplayName("DataSourceStopAtModelError")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property DataSourceStopAtModelError As Boolean = True

    ' ---------------------------------TAB 2
    ' ---------------------------------TAB 2GROUP "General"
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.Description("Allow drawings of assemblies")> _
    <System.ComponentModel.DisplayName("AllowAssemblyDrawings")> _
    Public Property AllowAssemblyDrawings As Boolean = True
    ' ---------------------------------TAB 2GROUP "Surfaces"
    <System.ComponentModel.Description("List of Production method, can be dual language (lang1/lang2)")> _
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("ListProductionMethod")> _
     Public Property ListProductionMethod As List(Of String) = New List(Of String) From _
        {
        "geschliffen/ground",
        "hohnen",
        "poliert"
        }
    ''' <summary>
    ''' Entries are kept as display strings with a space and a comma as decimal separator; no number
    ''' parsing happens in this class.
    ''' </summary>
    <System.ComponentModel.DisplayName("ListSurfaceRoughness")> _
    <System.ComponentModel.Description("Surface roughness list (Ra, Rz, Nx ...)")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property ListSurfaceRoughness As List(Of String) = New List(Of String) From _
        {
        "Ra 0,8",
        "Ra 1,6",
        "Ra 3,2",
        "Ra 6,3",
        "Ra 12,5"
        }
    ''' <summary>
    ''' Entries mix plain words with one written in regular-expression syntax (anchors ^ and $, the
    ''' class [uo], \s+), so keep that syntax intact when editing it.
    ''' </summary>
    <System.ComponentModel.Description("Exclude symbols with this roughness (list)")> _
      <System.ComponentModel.DisplayName("ListSurfaceRoughnessExcludes")> _
      <System.ComponentModel.Category("SymbCol")> _
      Public Property ListSurfaceRoughnessExcludes As List(Of String) = New List(Of String) From _
             {
             "Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"
             }
    ''' <summary>
    ''' Each list initializer runs per instance, so every preferences object gets its own list and
    ''' edits to one do not leak into another.
    ''' </summary>
    <System.ComponentModel.Description("Exclude symbols with this production method (list)")> _
         <System.ComponentModel.DisplayName("ListProductionMethodExcludes")> _
         <System.ComponentModel.Category("SymbCol")> _
         Public Property ListProductionMethodExcludes As List(Of String) = New List(Of String) From _
                {
                "Lackiert"
                }
    ''' <summary>
    ''' These defaults use a different style from ListSurfaceRoughness: no space after the
    ''' parameter, a dot as decimal separator, and a "(x)" prefix on the second entry.
    ''' </summary>
    <System.ComponentModel.Description("Values for placeholder symbols (list)")> _
     <System.ComponentModel.DisplayName("ListPlaceholderDefinitions")> _
     <System.ComponentModel.Category("SymbCol")> _
     Public Property ListPlaceholderDefinitions As List(Of String) = New List(Of String) From _
            {
            "Rz10",
            "(x)Ra6.3"
            }
    ''' <summary>
    ''' Together with PropertyNameForPlaceholders, this name links the Model data source to the 3D
    ''' file, so changing either value changes which file property is read.
    ''' </summary>
    <System.ComponentModel.Description("Name of 3D file property that defines the default symbol (source=model")> _
     <System.ComponentModel.DisplayName("PropertyNameForDefaultSymbol")> _
    <System.ComponentModel.Category("SymbCol")> _
  Public Property PropertyNameForDefaultSymbol As String = "Surfaces"
    <System.ComponentModel.Description("Name of 3D file property that defines the placeholder symbol (source=model)")> _
       <System.ComponentModel.DisplayName("PropertyNameForPlaceholders")> _
          <System.ComponentModel.Category("SymbCol")> _
     Public Property PropertyNameForPlaceholders As String = "GeneralSymbol"
    <System.ComponentModel.Description("Name of group for symbol collection")> _
     <System.ComponentModel.DisplayName("GroupName")> _
    <System.ComponentModel.Category("SymbCol")> _
     Public Property GroupName As String = "Oberflaechensymbole"

    ' ---------------------------------TAB 3
     <System.ComponentModel.Description("Show commas")> _
     <System.ComponentModel.DisplayName("Do Commas")> _
        <System.ComponentModel.Category("SymbCol")> _
   Public Property DoCommas As Boolean = False
    ''' <summary>
    ''' With the defaults, Gap2 (0.0005) is half of Gap1 (0.001), and TextSize (0.0025) is 2.5 times
    ''' Gap1.
    ''' </summary>
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("Gap 1")> _
    <System.ComponentModel.Description("Gap between 1st symbol and parenthesis")> _
  Public Property Gap1 As Double = 0.001

    <System.ComponentModel.DisplayName("Gap 2")> _
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.Description("Gap between elements inside parentheses")> _
    Public Property Gap2 As Double = 0.0005
    ''' <summary>
    ''' Stored as a font family name string; this class does not check it against installed fonts.
    ''' </summary>
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("Font")> _
    <System.ComponentModel.Description("Font to use in symbols")> _
    Public Property Font As String = "Arial"
    <System.ComponentModel.DisplayName("TextSize")> _
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.Description("Text height in symbols")> _
   Public Property TextSize As Double = 0.0025

    ''' <summary>
    ''' Each sheet size named in a property has its own X/Y pair. These pairs have no Description
    ''' attribute, so the grid shows no help text for them. Every Y defaults to 0.1, and only X
    ''' differs.
    ''' </summary>
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("PosX_A4_L")> _
    Public Property PosX_A4_L As Double = 0.087
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("PosY_A4_L")> _
    Public Property PosY_A4_L As Double = 0.1

    <System.ComponentModel.DisplayName("PosX_A4_P")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A4_P As Double = 0
    <System.ComponentModel.DisplayName("PosY_A4_P")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A4_P As Double = 0.1

    <System.ComponentModel.DisplayName("PosX_A3")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A3 As Double = 0.21
    <System.ComponentModel.DisplayName("PosY_A3")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A3 As Double = 0.1

    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("PosX_A2")> _
    Public Property PosX_A2 As Double = 0.384
    <System.ComponentModel.DisplayName("PosY_A2")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property PosY_A2 As Double = 0.1

    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("PosX_A1")> _
    Public Property PosX_A1 As Double = 0.631
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("PosY_A1")> _
    Public Property PosY_A1 As Double = 0.1

    ''' <summary>
    ''' The X defaults grow with the named size (0.087, 0.21, 0.384, 0.631, 0.979 from A4_L to A0),
    ''' apart from PosX_A4_P, which is 0.
    ''' </summary>
    <System.ComponentModel.DisplayName("PosX_A0")> _
    <System.ComponentModel.Category("SymbCol")> _
    Public Property PosX_A0 As Double = 0.979
    <System.ComponentModel.Category("SymbCol")> _
    <System.ComponentModel.DisplayName("PosY_A0")> _
    Public Property PosY_A0 As Double = 0.1

End Class
