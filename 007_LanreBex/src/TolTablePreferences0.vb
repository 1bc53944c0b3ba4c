' Holds the settings for a tolerance table on a drawing sheet (corner position and offsets, column
' form, widths and alignments, filtering, rounding, line and font styling) and rebuilds them from
' an XML string. Properties in category "ClsTab" carry DisplayName and Description texts for a
' property grid. Properties marked Browsable(False) are hidden from that grid: the lists that feed
' choice controls, and a parallel set ending in "WPF". FromXmlString hands the string to
' XmlSerializer, which creates the object with the parameterless constructor and then overwrites
' only the properties present in the XML.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.ComponentModel

''' <summary>
''' XmlSerializer reads and writes this root element name rather than the class name, so stored
''' strings must start with a TolTableProperties element.
''' </summary>
<XmlRoot("TolTableProperties")> _
Public Class TolTablePreferences0

    'Verwendung als Key im SEI-File
    Private Const ATTR_LIST_NAME As String = "PBUSETools"
    'Liste im File
    Private Const ATTR_NAME_TOL_TAB As String = "TolTableAttr"

    'enumerationen
    Public Enum DimFilterConstants
        ''' <summary>
        ''' Numbering starts at 1, so a property of this type that is never assigned holds 0, which
        ''' matches no member.
        ''' </summary>
        TolerancesAndClasses = 1
        OnlyClasses = 2
        OnlyTolerances = 3
    End Enum

    ''' <summary>
    ''' Undefined is 0 and is therefore the value of any unassigned TablePosition, such as
    ''' SelectPosWPF, while SelectPos itself starts as TopLeft.
    ''' </summary>
    Public Enum TablePosition
        Undefined
        BottomLeft
        TopLeft
        TopRight
        BottomRight
    End Enum

    'In SE enthalten, nur eigene Reihenfolge
    Public Enum TableColumns
        fitSize
        tolerance
        limit
        max
        min
    End Enum

    ''' <summary>
    ''' XmlSerializer stores enum members by name, so renaming a member makes older stored strings
    ''' fail to deserialize; the numeric values here run 0 to 3 and then jump to 16.
    ''' </summary>
    Public Enum SETextHzAlignment
        TextHzAlignLeft
        TextHzAlignCenter
        TextHzAlignRight
        TextHzAlignIndent
        TextHzAlignJustify = 16
    End Enum

    'Abbilden der Tabellenspalten als Kombination, Flag
    <FlagsAttribute()> _
    Public Enum TableForm
        ''' <summary>
        ''' As flags, the values combine bitwise: TolerancesLimits is 3 = Tolerances Or Limits, and
        ''' UpperLower is 5 = ToleranceUpperLower Or Tolerances, so a HasFlag(Tolerances) test is
        ''' true for 1, 3 and 5.
        ''' </summary>
        Tolerances = 1
        Limits = 2
        TolerancesLimits = 3
        ToleranceUpperLower = 4
        UpperLower = 5
    End Enum

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor; property initializers run here,
    ''' which gives every setting missing from the XML its default.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The list properties are created empty, so deserialization can append items to them, and
    ''' callers never see Nothing unless a setter replaces the list.
    ''' </summary>
    <Browsable(False)> _
    Public Property TextHeadersSecLang As New List(Of String)
    <Browsable(False)> _
    Public Property LangList As New List(Of String)
    <Browsable(False)> _
    Public Property Decimals As New List(Of KeyValuePair(Of Integer, String))

    <Browsable(False)> _
    <DisplayName("LineWidthList")> _
    Public Property LineWidthList As New List(Of KeyValuePair(Of String, Double))
    <Browsable(False)> _
    Public Property FontList As New List(Of String)
    <Browsable(False)> _
    Public Property AlignmentList As New List(Of KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String))
    <Browsable(False)> _
    Public Property TableColumnsList As New List(Of KeyValuePair(Of TolTablePreferences.TableForm, String))
    <Browsable(False)> _
    Public Property SampleDataArray As New List(Of List(Of String))
    <Browsable(False)> _
    Public Property SheetInfoWPF As String

    ''' <summary>
    ''' SelectPos picks the key corner, and each corner has its own x and y offset pair below, all
    ''' defaulting to 0.005.
    ''' </summary>
    <Category("ClsTab")> _
    <DisplayName("SelectPos")> _
    <Description("Key Point")> _
    Public Property SelectPos As TablePosition = TablePosition.TopLeft

    <Description("Distance to bottom/left y")> _
    <Category("ClsTab")> _
    <DisplayName("BottomL")> _
    Public Property BottomL As Double = 0.005

    <Description("Distance to bottom/left x")> _
    <Category("ClsTab")> _
    <DisplayName("LeftB")> _
    Public Property LeftB As Double = 0.005

    <Description("Distance to top/left x")> _
    <Category("ClsTab")> _
    <DisplayName("LeftT")> _
    Public Property LeftT As Double = 0.005

    <Description("Distance to top/left y")> _
    <Category("ClsTab")> _
    <DisplayName("TopL")> _
    Public Property TopL As Double = 0.005

    <Description("Distance to top/right y")> _
    <Category("ClsTab")> _
    <DisplayName("TopR")> _
    Public Property TopR As Double = 0.005

    <Description("Distance to top/right x")> _
    <Category("ClsTab")> _
    <DisplayName("RightT")> _
    Public Property RightT As Double = 0.005

    <Description("Distance to bottom/right x")> _
    <Category("ClsTab")> _
    <DisplayName("RightB")> _
    Public Property RightB As Double = 0.005

    <Description("Distance to bottom/right y")> _
    <Category("ClsTab")> _
    <DisplayName("BottomR")> _
    Public Property BottomR As Double = 0.005

    <Description("Auto alignment")> _
    <Category("ClsTab")> _
    <DisplayName("AutoAlign")> _
    Public Property AutoAlign As Boolean = True


    ''' <summary>
    ''' The WPF-suffixed properties have no initializers, so after construction they hold 0, False
    ''' or Nothing rather than the defaults of their grid counterparts.
    ''' </summary>
    <Browsable(False)> _
    Public Property SelectPosWPF As TablePosition

    <Browsable(False)> _
    Public Property BottomLWPF As Double

    <Browsable(False)> _
    Public Property LeftBWPF As Double

    <Browsable(False)> _
    Public Property LeftTWPF As Double
    <Browsable(False)> _
    Public Property TopLWPF As Double
    <Browsable(False)> _
    Public Property TopRWPF As Double
    <Browsable(False)> _
    Public Property RightTWPF As Double
    <Browsable(False)> _
    Public Property RightBWPF As Double
    <Browsable(False)> _
    Public Property BottomRWPF As Double
    <Browsable(False)> _
    Public Property AutoAlignWPF As Boolean
    <Browsable(False)> _
    Public Property NoAutoAlignWPF As Boolean


    ''' <summary>
    ''' True puts the column header row at the top of the table; ColumnHeaderAtTopWPF and
    ''' ColumnHeaderAtBottomWPF are two separate booleans, and nothing here keeps them opposite.
    ''' </summary>
    <Description("Column header at top or bottom")> _
    <Category("ClsTab")> _
    <DisplayName("ColumnHeaderAtTop")> _
    Public Property ColumnHeaderAtTop As Boolean = True

    '*** Falls bereits auf dem Blatt eine Tablle, die oben steht! 
    <Description("Table form, what columns are shown")> _
    <Category("ClsTab")> _
    <DisplayName("Form")> _
    Public Property TabellenForm As TableForm = TableForm.Tolerances
    '*** "Liste" der Spaltenbreiten
    <Description("Col width Dimension")> _
    <Category("ClsTab")> _
    <DisplayName("ColWidth1")> _
    Public Property BreiteMass As Double = 0.01

    ''' <summary>
    ''' Each of the five column widths defaults to 0.01, and each has an alignment below that
    ''' defaults to TextHzAlignCenter; a column's number in its DisplayName matches its partner, for
    ''' example ColWidth2 and ColAlign2.
    ''' </summary>
    <Description("Col width Tolerances")> _
    <Category("ClsTab")> _
    <DisplayName("ColWidth2")> _
    Public Property BreiteAbmass As Double = 0.01

    <Description("Col width upper limit")> _
    <Category("ClsTab")> _
    <DisplayName("ColWidth3")> _
    Public Property BreiteHoechstmass As Double = 0.01

    <Description("Col width lower limit")> _
    <Category("ClsTab")> _
    <DisplayName("ColWidth4")> _
    Public Property BreiteMindestmass As Double = 0.01

    <Description("Col width limits")> _
    <Category("ClsTab")> _
    <DisplayName("ColWidth5")> _
    Public Property BreiteGrenzmass As Double = 0.01

    <Description("Col alignment Dimension")> _
    <Category("ClsTab")> _
    <DisplayName("ColAlign1")> _
    Public Property HAlignMass As SETextHzAlignment = SETextHzAlignment.TextHzAlignCenter

    <Description("Col alignment Tolerances")> _
    <Category("ClsTab")> _
    <DisplayName("ColAlign2")> _
    Public Property HAlignAbmass As SETextHzAlignment = SETextHzAlignment.TextHzAlignCenter

    <Description("Col alignment upper limit")> _
    <Category("ClsTab")> _
    <DisplayName("ColAlign3")> _
    Public Property HAlignHoechstmass As SETextHzAlignment = SETextHzAlignment.TextHzAlignCenter

    <Description("Col alignment lower limit")> _
    <Category("ClsTab")> _
    <DisplayName("ColAlign4")> _
    Public Property HAlignMindestmass As SETextHzAlignment = SETextHzAlignment.TextHzAlignCenter

    <Description("Col alignment limits")> _
    <Category("ClsTab")> _
    <DisplayName("ColAlign5")> _
    Public Property HAlignGrenzmass As SETextHzAlignment = SETextHzAlignment.TextHzAlignCenter


    ''' <summary>
    ''' ColumnCount has no initializer, so it stays 0 until it is set or read from XML.
    ''' </summary>
    <Browsable(False)> _
    Public Property ColumnCount As Integer

    <Browsable(False)> _
    Public Property ColumnHeaderAtTopWPF As Boolean

    <Browsable(False)> _
    Public Property ColumnHeaderAtBottomWPF As Boolean

    <Browsable(False)> _
    Public Property TabellenFormWPF As TableForm

    <Browsable(False)> _
    Public Property BreiteMassWPF As Double

    <Browsable(False)> _
    Public Property BreiteAbmassWPF As Double

    <Browsable(False)> _
    Public Property BreiteHoechstmassWPF As Double

    <Browsable(False)> _
    Public Property BreiteMindestmassWPF As Double

    <Browsable(False)> _
    Public Property BreiteGrenzmassWPF As Double

    <Browsable(False)> _
    Public Property HAlignMassWPF As SETextHzAlignment

    <Browsable(False)> _
    Public Property HAlignAbmassWPF As SETextHzAlignment

    <Browsable(False)> _
    Public Property HAlignHoechstmassWPF As SETextHzAlignment

    <Browsable(False)> _
    Public Property HAlignMindestmassWPF As SETextHzAlignment

    <Browsable(False)> _
    Public Property HAlignGrenzmassWPF As SETextHzAlignment
    '******ENDE 5 Spalten WPF

    '*** Filter üb/tol 
    '*** Filter manuell de/aktivieren
    <Description("Filter Dimensions")> _
    <Category("ClsTab")> _
    <DisplayName("Filter")> _
    Public Property Filter As DimFilterConstants = DimFilterConstants.TolerancesAndClasses

    ''' <summary>
    ''' True means values are taken as displayed on the sheet, per the Description, instead of being
    ''' built from the rounding settings that follow.
    ''' </summary>
    <Description("value like displayed on sheet")> _
    <Category("ClsTab")> _
    <DisplayName("UseDimDiplayValue")> _
    Public Property UseSEValueDisplay As Boolean = True

    '*** Runden
    '*** Runden manuell de/aktivieren
    <Description("Round value to n decimals")> _
    <Category("ClsTab")> _
    <DisplayName("RoundValue")> _
    Public Property RundenMass As Integer = 2

    ''' <summary>
    ''' The defaults differ: 2 decimals for the nominal value, and 3 each for tolerances and limits.
    ''' </summary>
    <Description("Round tolerances to n decimals")> _
    <Category("ClsTab")> _
    <DisplayName("RoundTolerance")> _
    Public Property RundenToleranz As Integer = 3

    <Description("Round limits to n decimals")> _
    <Category("ClsTab")> _
    <DisplayName("RoundLimit")> _
    Public Property RundenGrenze As Integer = 3

    ''' <summary>
    ''' FilterWPF starts at 0, which is not a DimFilterConstants member, while Filter starts as
    ''' TolerancesAndClasses (1).
    ''' </summary>
    <Browsable(False)> _
    Public Property FilterWPF As DimFilterConstants

    <Browsable(False)> _
    Public Property UseSEValueDisplayWPF As Boolean

    <Browsable(False)> _
    Public Property RundenMassWPF As Integer
    <Browsable(False)> _
    Public Property RundenToleranzWPF As Integer
    <Browsable(False)> _
    Public Property RundenGrenzeWPF As Integer

    <Browsable(False)> _
    Public Property SecondLanguageWPF As String

    '************ Linienbreite
    <Description("Cell height")> _
    <Category("ClsTab")> _
    <DisplayName("Height")> _
    Public Property LineHeight As Double = 0.00573

    <Description("Line width (m)")> _
    <Category("ClsTab")> _
    <DisplayName("LineWidth")> _
    Public Property LineWidth As Double = 0.00025

    <Description("line color")> _
    <Category("ClsTab")> _
    <DisplayName("LineColor")> _
    Public Property LineColor As String = "BLACK"

    <Description("sort direction")> _
    <Category("ClsTab")> _
    <DisplayName("SortDirection")> _
    Public Property SortAscending As Boolean = True

    <Browsable(False)> _
    Public Property LineHeightWPF As Double

    <Browsable(False)> _
    <DisplayName("LineWidthWPF")> _
    Public Property LineWidthWPF As Double

    <Browsable(False)> _
    <DisplayName("SortAscendingWPF")> _
    Public Property SortAscendingWPF As Boolean
    'Liniebreite
    'Schriftgrad
    'Schriftart
    'Schriftfarbe

    <Category("ClsTab")> _
    <DisplayName("Schriftart")> _
    <Description("font type")> _
    Public Property Schriftart As String = "Solid Edge ISO"

    ''' <summary>
    ''' In the same unit as the line settings, a font size of 0.0035 is 3.5 mm.
    ''' </summary>
    <Category("ClsTab")> _
    <DisplayName("Schriftgrad")> _
    <Description("font size")> _
    Public Property Schriftgrad As Double = 0.0035

    <Description("line color")> _
    <Category("ClsTab")> _
    <DisplayName("Schriftfarbe")> _
    Public Property Schriftfarbe As String = "BLACK"

    <Browsable(False)> _
    Public Property SchriftartWPF As String

    <Browsable(False)> _
    Public Property SchriftgradWPF As Double

    <Browsable(False)> _
    Public Property SchriftfarbeWPF As String


    ''' <summary>
    ''' Deserialize a TolTablePreferences from a XML string
    ''' </summary>
    Friend Shared Function FromXmlString(ByVal serialString As String) As TolTablePreferences0
        ' The serializer is built before the empty check, so it is created even when the default
        ' object is returned.
        Dim serializer As New XmlSerializer(GetType(TolTablePreferences0))
        'create the reader that reads a XML string
        If serialString = "" Then
            ' In Visual Basic, Nothing compares equal to "", so a Nothing argument also lands here
            ' and gets all default values.
            Return New TolTablePreferences0
        Else
            Dim reader As New StringReader(serialString)
            ' Malformed XML, or a root element other than TolTableProperties, makes Deserialize
            ' throw; the exception reaches the caller and Close below is not run.
            Dim obj As TolTablePreferences0 = CType(serializer.Deserialize(reader), TolTablePreferences0)
            reader.Close()
            ' The result holds the initializer defaults for every property the XML omits, so older
            ' strings without newer settings still load.
            Return obj
        End If
    End Function
End Class
