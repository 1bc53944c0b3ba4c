' Holds the settings for a tolerance table on a draft sheet: corner offsets, column layout, value
' filtering and rounding, languages, and cell and text styling, with defaults set in the
' constructor. The settings are stored on the sheet as XML. ToXmlString serializes the whole
' object, SavePasTabAttributes writes that string into a named attribute, and ReadPasTabAttributes
' reads it back through FromXmlString. If the stored XML does not deserialize as this class,
' reading parses it as TolTablePreferences0 and copies the values across with
' UpgradeFromPreviousVersion. The System.ComponentModel attributes group, label and hide
' properties for a property editor.
Imports System.Xml.Serialization
Imports System.IO
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.SolidEdgeCommunity
Imports VALRETIA.SolidEdge

''' <summary>
''' XmlSerializer only accepts XML whose root element has this name. Renaming it makes every stored
''' setting fail the current-format read and drop into the TolTablePreferences0 fallback.
''' </summary>
<XmlRootAttribute("TolTableProperties1")>
<System.ComponentModel.Category("VALRETIAToolGlobalPreferences")>
Public Class TolTablePreferences

    ''' <summary>
    ''' Fixed at 1 and only exposed through a read-only property, so XmlSerializer never writes it;
    ''' it always reflects the running code, not the stored data.
    ''' </summary>
    Private _ToolPrefsVersion As Integer = 1
    ''' <summary>
    ''' A new instance starts at 0. UpgradeFromPreviousVersion sets 1, and the public read/write
    ''' property carries the value through the XML round trip.
    ''' </summary>
    Private _FilePrefsVersion As Integer = 0


    <System.ComponentModel.DisplayName("FilePrefsVersion")>
    <System.ComponentModel.Description("Version of these preferences = 1, do NOT change")>
    <System.ComponentModel.Category("Class")>
    Public Property FilePrefsVersion As Integer
        Get
            Return _FilePrefsVersion
        End Get
        Set(value As Integer)
            _FilePrefsVersion = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion As Integer
        Get
            Return _ToolPrefsVersion
        End Get
    End Property

    'Tabelle
    Private Const ATTR_LIST_NAME As String = "PBUSETools"
    ''' <summary>
    ''' Read, save, clear and presence checks all address the same pair: this attribute name inside
    ''' the ATTR_LIST_NAME list on the sheet.
    ''' </summary>
    Private Const ATTR_NAME_TOL_TAB As String = "TolTableAttr"

    ''' <summary>
    ''' These must be constants because they are used as attribute arguments on the properties
    ''' below.
    ''' </summary>
    Private Const CAT_TABLE As String = "Table"
    Private Const CAT_POSITION As String = "TablePosition"
    Private Const CAT_COL As String = "TableColumns"
    Private Const CAT_VAL As String = "ValueOptions"
    Private Const CAT_CELLS As String = "TableCells"
    Private Const CAT_TEXT As String = "TableText"

    ''' <summary>
    ''' XmlSerializer runs this parameterless constructor before applying the stored elements, so
    ''' any property missing from older XML keeps the defaults set here.
    ''' </summary>
    Public Sub New()
        ' Layer and group names are ';'-separated, whereas SecondaryLanguages below uses commas.
        Me.TableLayerNames = "Passmaß;Passmass"
        Me.TableGroupNames = "ToleranceTable;Passmass-Tabelle"

        Me.SelectPos = TablePosition.TopLeft
        Me.BottomL = 0.005
        Me.LeftB = 0.005
        Me.LeftT = 0.005
        Me.TopL = 0.005
        Me.TopR = 0.005
        Me.RightT = 0.005
        Me.RightB = 0.005
        Me.BottomR = 0.005
        Me.AutoAlign = True
        Me.AllowTableMove = True

        Me.ColumnHeaderAtTop = True
        ' TableForm.Tolerances has the value 1; the enum has no member 0.
        Me.TabellenForm = Global.LanreBex.TolTablePreferences.TableForm.Tolerances
        Me.BreiteMass = 0.024
        Me.BreiteAbmass = 0.024
        Me.BreiteHoechstmass = 0.027
        Me.BreiteMindestmass = 0.027
        Me.BreiteGrenzmass = 0.025
        Me.HAlignMass = SETextHzAlignment.TextHzAlignCenter
        Me.HAlignAbmass = SETextHzAlignment.TextHzAlignCenter
        Me.HAlignHoechstmass = SETextHzAlignment.TextHzAlignCenter
        Me.HAlignMindestmass = SETextHzAlignment.TextHzAlignCenter
        Me.HAlignGrenzmass = SETextHzAlignment.TextHzAlignCenter

        Me.Filter = DimFilterConstants.TolerancesAndClasses
        Me.UseSEValueDisplay = True

        Me.RundenMass = 2
        Me.RundenToleranz = 3
        Me.RundenGrenze = 3

        Me.PrimaryLanguage = "DE"
        Me.DoMultiLanguage = False
        Me.SecondaryLanguages = "EN,FR"
        ' No second-language row is configured by default.
        Me.SecondLanguageRow = String.Empty
        Me.SecondLanguageScale = 0.7

        Me.CellHeight = 0.00573
        ' RandOffset is hidden from the editor, but as a public read/write property it is still
        ' serialized and stored.
        Me.RandOffset = 0.000
        ' LineWidth is in metres according to its description, so 0.00025 is 0.25 mm.
        Me.LineWidth = 0.00025
        Me.LineColor = "BLACK"
        Me.SortAscending = True
        Me.Schriftart = "Solid Edge ISO"
        Me.Schriftgrad = 0.0035
        Me.Schriftfarbe = "BLACK"

    End Sub

    '    'Tabelle     ''''''''''''''''''''''''''''''''''''''''s
    '    'table category 

    <System.ComponentModel.DisplayName("TableLayerNames")>
    <System.ComponentModel.Description("Table Layer Name, use ';' to add old names to delete")>
    <System.ComponentModel.Category(CAT_TABLE)>
    Public Property TableLayerNames As String

    <System.ComponentModel.Category(CAT_TABLE)>
    <System.ComponentModel.DisplayName("TableGroupNames")>
    <System.ComponentModel.Description("Table Group Name, use ';' to add old names to delete")>
    Public Property TableGroupNames As String

    ''' <summary>
    ''' TablePosition picks the anchoring corner; the eight distances below form one x/y pair per
    ''' corner, according to their descriptions.
    ''' </summary>
    <System.ComponentModel.Category(CAT_POSITION)>
    <System.ComponentModel.DisplayName("SelectPos")>
    <System.ComponentModel.Description("Key Point")>
    Public Property SelectPos As TablePosition

    ''' <summary>
    ''' All eight corner distances default to 0.005 in the constructor.
    ''' </summary>
    <System.ComponentModel.Description("Distance to bottom/left y")>
    <System.ComponentModel.DisplayName("BottomL")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property BottomL As Double

    <System.ComponentModel.Description("Distance to bottom/left x")>
    <System.ComponentModel.DisplayName("LeftB")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property LeftB As Double

    <System.ComponentModel.Description("Distance to top/left x")>
    <System.ComponentModel.DisplayName("LeftT")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property LeftT As Double

    <System.ComponentModel.Description("Distance to top/left y")>
    <System.ComponentModel.DisplayName("TopL")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property TopL As Double

    <System.ComponentModel.Description("Distance to top/right y")>
    <System.ComponentModel.DisplayName("TopR")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property TopR As Double

    <System.ComponentModel.Description("Distance to top/right x")>
    <System.ComponentModel.DisplayName("RightT")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property RightT As Double

    <System.ComponentModel.Description("Distance to bottom/right x")>
    <System.ComponentModel.DisplayName("RightB")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property RightB As Double

    <System.ComponentModel.Description("Distance to bottom/right y")>
    <System.ComponentModel.DisplayName("BottomR")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property BottomR As Double

    <System.ComponentModel.Description("Auto alignment")>
    <System.ComponentModel.DisplayName("AutoAlign")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property AutoAlign As Boolean

    <System.ComponentModel.Description("Allow Table movement")>
    <System.ComponentModel.DisplayName("TableMovable")>
    <System.ComponentModel.Category(CAT_POSITION)>
    Public Property AllowTableMove As Boolean

    <System.ComponentModel.Description("Column header at top or bottom")>
    <System.ComponentModel.DisplayName("ColumnHeaderAtTop")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property ColumnHeaderAtTop As Boolean

    ''' <summary>
    ''' Members are numbered explicitly from fitSize = 0 to min = 4.
    ''' </summary>
    Public Enum TableColumns As Integer
        fitSize = 0
        tolerance = 1
        limit = 2
        max = 3
        min = 4
    End Enum
    ''' <summary>
    ''' Auto-numbered from 1: Tolerances 1, Limits 2, TolerancesLimits 3, ToleranceUpperLower 4,
    ''' UpperLower 5. XmlSerializer stores enum members by name, so renaming a member breaks reading
    ''' of stored settings.
    ''' </summary>
    Public Enum TableForm As Integer
        Tolerances = 1
        Limits
        TolerancesLimits
        ToleranceUpperLower
        UpperLower
    End Enum
    <System.ComponentModel.Description("Table form, what columns are shown")>
    <System.ComponentModel.DisplayName("Form")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property TabellenForm As TableForm

    ''' <summary>
    ''' The five widths appear as ColWidth1 to ColWidth5; their defaults are 0.024, 0.024, 0.027,
    ''' 0.027 and 0.025.
    ''' </summary>
    <System.ComponentModel.Description("Col width Dimension")>
    <System.ComponentModel.DisplayName("ColWidth1")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property BreiteMass As Double

    <System.ComponentModel.Description("Col width Tolerances")>
    <System.ComponentModel.DisplayName("ColWidth2")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property BreiteAbmass As Double

    <System.ComponentModel.Description("Col width upper limit")>
    <System.ComponentModel.DisplayName("ColWidth3")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property BreiteHoechstmass As Double

    <System.ComponentModel.Description("Col width lower limit")>
    <System.ComponentModel.DisplayName("ColWidth4")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property BreiteMindestmass As Double

    <System.ComponentModel.Description("Col width limits")>
    <System.ComponentModel.DisplayName("ColWidth5")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property BreiteGrenzmass As Double

    ''' <summary>
    ''' The Global-qualified type is the SETextHzAlignment enum nested at the end of this class; all
    ''' five alignments default to TextHzAlignCenter (1).
    ''' </summary>
    <System.ComponentModel.Description("Col alignment Dimension")>
    <System.ComponentModel.DisplayName("ColAlign1")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property HAlignMass As Global.LanreBex.TolTablePreferences.SETextHzAlignment

    <System.ComponentModel.Description("Col alignment Tolerances")>
    <System.ComponentModel.DisplayName("ColAlign2")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property HAlignAbmass As Global.LanreBex.TolTablePreferences.SETextHzAlignment

    <System.ComponentModel.Description("Col alignment upper limit")>
    <System.ComponentModel.DisplayName("ColAlign3")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property HAlignHoechstmass As Global.LanreBex.TolTablePreferences.SETextHzAlignment

    <System.ComponentModel.Description("Col alignment lower limit")>
    <System.ComponentModel.DisplayName("ColAlign4")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property HAlignMindestmass As Global.LanreBex.TolTablePreferences.SETextHzAlignment

    <System.ComponentModel.Description("Col alignment limits")>
    <System.ComponentModel.DisplayName("ColAlign5")>
    <System.ComponentModel.Category(CAT_COL)>
    Public Property HAlignGrenzmass As Global.LanreBex.TolTablePreferences.SETextHzAlignment

    ''' <summary>
    ''' Defaults to TolerancesAndClasses, the value 1 in DimFilterConstants.
    ''' </summary>
    <System.ComponentModel.Category(CAT_VAL)>
    <System.ComponentModel.DisplayName("Filter")>
    <System.ComponentModel.Description("Filter Dimensions")>
    Public Property Filter As Global.LanreBex.TolTablePreferences.DimFilterConstants

    <System.ComponentModel.Description("value like displayed on sheet")>
    <System.ComponentModel.DisplayName("UseDimDiplayValue")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property UseSEValueDisplay As Boolean

    ''' <summary>
    ''' These three properties give decimal places: values default to 2 and tolerances and limits to
    ''' 3.
    ''' </summary>
    <System.ComponentModel.Description("Round value to n decimals")>
    <System.ComponentModel.DisplayName("RoundValue")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property RundenMass As Integer

    <System.ComponentModel.Description("Round tolerances to n decimals")>
    <System.ComponentModel.DisplayName("RoundTolerance")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property RundenToleranz As Integer

    <System.ComponentModel.Description("Round limits to n decimals")>
    <System.ComponentModel.DisplayName("RoundLimit")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property RundenGrenze As Integer

    <System.ComponentModel.Description("Primary language")>
    <System.ComponentModel.DisplayName("PrimaryLanguage")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property PrimaryLanguage As String

    <System.ComponentModel.Description("Generate tables in multiple languages (use Groups if True, use Layers if False (old behavior)")>
    <System.ComponentModel.DisplayName("DoMultiLanguage")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property DoMultiLanguage As Boolean

    ''' <summary>
    ''' Defaults to "EN,FR" alongside PrimaryLanguage "DE".
    ''' </summary>
    <System.ComponentModel.Description("Comma separated list of desired languages, layer must exist")>
    <System.ComponentModel.DisplayName("SecondaryLanguages")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property SecondaryLanguages As String

    <System.ComponentModel.Description("Second language row")>
    <System.ComponentModel.DisplayName("SecondLanguage")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property SecondLanguageRow As String

    <System.ComponentModel.Description("Second language scale")>
    <System.ComponentModel.DisplayName("SecondLanguageScale")>
    <System.ComponentModel.Category(CAT_VAL)>
    Public Property SecondLanguageScale As Double

    ''' <summary>
    ''' CellHeight receives the old LineHeight value when upgrading.
    ''' </summary>
    <System.ComponentModel.Description("Cell height")>
    <System.ComponentModel.DisplayName("CellHeight")>
    <System.ComponentModel.Category(CAT_CELLS)>
    Public Property CellHeight As Double

    ''' <summary>
    ''' Hidden from the editor and not copied by UpgradeFromPreviousVersion, so upgraded settings
    ''' keep the default 0.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    <System.ComponentModel.Description("Text Padding")>
    Public Property RandOffset As Double

    <System.ComponentModel.Description("Line width (m)")>
    <System.ComponentModel.DisplayName("LineWidth")>
    <System.ComponentModel.Category(CAT_CELLS)>
    Public Property LineWidth As Double

    ''' <summary>
    ''' Colours are kept as name strings such as "BLACK", not as numeric colour values.
    ''' </summary>
    <System.ComponentModel.Description("line color")>
    <System.ComponentModel.DisplayName("LineColor")>
    <System.ComponentModel.Category(CAT_CELLS)>
    Public Property LineColor As String

    <System.ComponentModel.Description("sort direction")>
    <System.ComponentModel.DisplayName("SortDirectionAscending")>
    <System.ComponentModel.Category(CAT_CELLS)>
    Public Property SortAscending As Boolean

    <System.ComponentModel.Description("font type")>
    <System.ComponentModel.DisplayName("Schriftart")>
    <System.ComponentModel.Category(CAT_TEXT)>
    Public Property Schriftart As String

    <System.ComponentModel.Description("font size")>
    <System.ComponentModel.DisplayName("Schriftgrad")>
    <System.ComponentModel.Category(CAT_TEXT)>
    Public Property Schriftgrad As Double

    <System.ComponentModel.Description("line color")>
    <System.ComponentModel.DisplayName("Schriftfarbe")>
    <System.ComponentModel.Category(CAT_TEXT)>
    Public Property Schriftfarbe As String


#Region "Upgrade Handling"

    ''' <summary>
    ''' Copies the old settings property by property into this instance. TableLayerNames,
    ''' TableGroupNames, AllowTableMove, RandOffset and all language settings are not copied, so
    ''' they keep whatever this instance already holds; ReadPasTabAttributes calls this on a fresh
    ''' instance, so those are the constructor defaults.
    ''' </summary>
    Friend Sub UpgradeFromPreviousVersion(ByVal oldCon As TolTablePreferences0)
        With oldCon
            ' CType converts enums by their integer value, not by member name. For example, an old
            ' value of 2 becomes TopLeft here, so the numbering of these enums must stay in step
            ' with the old class.
            Me.SelectPos = CType(.SelectPos, TolTablePreferences.TablePosition)
            Me.AutoAlign = .AutoAlign
            Me.BottomL = .BottomL
            Me.LeftB = .LeftB
            Me.LeftT = .LeftT
            Me.TopL = .TopL
            Me.TopR = .TopR
            Me.RightT = .RightT
            Me.RightB = .RightB
            Me.BottomR = .BottomR
            Me.ColumnHeaderAtTop = .ColumnHeaderAtTop
            Me.TabellenForm = CType(.TabellenForm, TolTablePreferences.TableForm)
            Me.BreiteMass = .BreiteMass
            Me.BreiteAbmass = .BreiteAbmass
            Me.BreiteHoechstmass = .BreiteHoechstmass
            Me.BreiteMindestmass = .BreiteMindestmass
            Me.BreiteGrenzmass = .BreiteGrenzmass
            Me.HAlignMass = CType(.HAlignMass, SETextHzAlignment)
            Me.HAlignAbmass = CType(.HAlignAbmass, SETextHzAlignment)
            Me.HAlignHoechstmass = CType(.HAlignHoechstmass, SETextHzAlignment)
            Me.HAlignMindestmass = CType(.HAlignMindestmass, SETextHzAlignment)
            Me.HAlignGrenzmass = CType(.HAlignGrenzmass, SETextHzAlignment)
            Me.Filter = CType(.Filter, DimFilterConstants)
            Me.UseSEValueDisplay = .UseSEValueDisplay
            Me.RundenMass = .RundenMass
            Me.RundenToleranz = .RundenToleranz
            Me.RundenGrenze = .RundenGrenze
            ' The old LineHeight setting maps onto CellHeight here.
            Me.CellHeight = .LineHeight
            Me.LineWidth = .LineWidth
            Me.LineColor = .LineColor
            Me.SortAscending = .SortAscending
            Me.Schriftart = .Schriftart
            Me.Schriftgrad = .Schriftgrad
            Me.Schriftfarbe = .Schriftfarbe
        End With
        'set current version
        Me.FilePrefsVersion = 1
    End Sub

    ''' <summary>
    ''' Instance shortcut for the shared overload, saving this object's settings to the given sheet.
    ''' </summary>
    Friend Sub SavePasTabAttributes(ByRef DftSheet As SolidEdgeDraft_VALRETIA.Sheet)
        SavePasTabAttributes(DftSheet, Me)
    End Sub

#End Region


#Region "Copy utility methods"
    ''' <summary>
    ''' MemberwiseClone copies every field. All fields here are value types, enums or immutable
    ''' strings, so changing the copy's properties never affects the original.
    ''' </summary>
    Friend Function ShallowCopy() As TolTablePreferences
        Return DirectCast(MyBase.MemberwiseClone(), TolTablePreferences)
    End Function
#End Region


#Region "SerializationMethods"
    ''' <summary>
    ''' Serializes every public read/write property. On any exception it shows a message box and
    ''' returns Nothing instead of throwing, and SavePasTabAttributes then stores that result
    ''' unchanged.
    ''' </summary>
    Private Function ToXmlString() As String
        Try
            Dim SerialObj As New XmlSerializer(GetType(Global.LanreBex.TolTablePreferences))
            Dim writer As New System.IO.StringWriter()
            SerialObj.Serialize(writer, Me)
            ' StringWriter keeps its buffer readable after Close, so ToString still returns the
            ' XML.
            writer.Close()
            Return writer.ToString()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error xml serializer")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the sheet's attribute list is empty or when neither the current nor the
    ''' old format parses. An empty stored string yields a default instance, because FromXmlString
    ''' treats "" as no settings.
    ''' </summary>
    Friend Shared Function ReadPasTabAttributes(ByRef DftSheet As SolidEdgeDraft_VALRETIA.Sheet) As TolTablePreferences
        Dim SeAttr As New VALRETIA.SolidEdge.Model.SEAttributes
        Dim Con = New TolTablePreferences

        SeAttr.AttributeListName = ATTR_LIST_NAME
        If SeAttr.AttributesCount(DftSheet) > 0 Then
            Dim strConfigs As String = SeAttr.GetAttributeByName(DftSheet, ATTR_NAME_TOL_TAB)

            Try
                ' FromXmlString does not catch exceptions, so a root-name or content mismatch
                ' reaches the Catch below and triggers the old-format attempt.
                Con = FromXmlString(strConfigs)
                Return Con
            Catch ex As Exception
                Try
                    ' The old format is parsed and then upgraded into a new instance, so settings
                    ' unknown to the old class start from the constructor defaults.
                    Dim oldCopy As TolTablePreferences0 =
                        LanreBex.TolTablePreferences0.FromXmlString(strConfigs)
                    Con = New TolTablePreferences()
                    Con.UpgradeFromPreviousVersion(oldCopy)
                    Return Con
                Catch ex2 As Exception
                End Try
                ' Reached only when both the current and the old format fail to parse; the second
                ' exception is discarded.
                Return Nothing
            End Try

        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' A Nothing sheet is ignored silently; otherwise the attribute is overwritten with the full
    ''' XML of the given settings.
    ''' </summary>
    Public Shared Sub SavePasTabAttributes(ByRef DftSheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal NewTabPreferences As TolTablePreferences)
        Dim SeAttr As New VALRETIA.SolidEdge.Model.SEAttributes
        Dim newXMLConfigs As String

        If DftSheet Is Nothing Then Exit Sub

        SeAttr.AttributeListName = ATTR_LIST_NAME
        newXMLConfigs = NewTabPreferences.ToXmlString()
        SeAttr.SetAttributeByName(DftSheet, ATTR_NAME_TOL_TAB, newXMLConfigs)
    End Sub
    ''' <summary>
    ''' Throws on malformed XML and leaves the handling to the caller. In Visual Basic, Nothing = ""
    ''' is True, so both a Nothing and an empty string return a fresh default instance instead of
    ''' deserializing.
    ''' </summary>
    Friend Shared Function FromXmlString(serialString As String) As TolTablePreferences
        Dim serializerObj As XmlSerializer =
            New XmlSerializer(GetType(Global.LanreBex.TolTablePreferences))
        Dim TablePreferences As Global.LanreBex.TolTablePreferences = Nothing

        If serialString = "" Then
            TablePreferences = New Global.LanreBex.TolTablePreferences
        Else
            Using reader As New StringReader(serialString)
                TablePreferences = CType(
                serializerObj.Deserialize(reader), Global.LanreBex.TolTablePreferences)
            End Using
        End If

        Return TablePreferences

    End Function

    ''' <summary>
    ''' Deletes only the tolerance-table attribute; any other attributes in the same list stay on
    ''' the sheet.
    ''' </summary>
    Public Shared Sub ClearPasTabAttributes(ByRef DftSheet As SolidEdgeDraft_VALRETIA.Sheet)
        Dim SeAttr As New VALRETIA.SolidEdge.Model.SEAttributes

        If DftSheet Is Nothing Then Exit Sub

        SeAttr.AttributeListName = ATTR_LIST_NAME
        SeAttr.DeleteAttributeByName(DftSheet, ATTR_NAME_TOL_TAB)

    End Sub

    ''' <summary>
    ''' AndAlso short-circuits, so IsAttributePresent is only asked when the list holds at least one
    ''' attribute; an empty list gives False directly.
    ''' </summary>
    Public Shared Function HasPasTabAttributes(ByRef DftSheet As SolidEdgeDraft_VALRETIA.Sheet) As Boolean
        Dim SeAttr As New VALRETIA.SolidEdge.Model.SEAttributes

        SeAttr.AttributeListName = ATTR_LIST_NAME

        Return SeAttr.AttributesCount(DftSheet) > 0 AndAlso SeAttr.IsAttributePresent(DftSheet, ATTR_NAME_TOL_TAB)
    End Function

#End Region

    ''' <summary>
    ''' Auto-numbered 1 to 3. The upgrade converts the old filter by this number, and XML stores the
    ''' member name.
    ''' </summary>
    Public Enum DimFilterConstants As Integer
        TolerancesAndClasses = 1
        OnlyClasses
        OnlyTolerances
    End Enum


    ''' <summary>
    ''' The numbers are set explicitly. UpgradeFromPreviousVersion converts old alignments by
    ''' number, so changing them would remap stored upgrades.
    ''' </summary>
    Public Enum SETextHzAlignment As Integer
        TextHzAlignLeft = 0
        TextHzAlignCenter = 1
        TextHzAlignRight = 2
        TextHzAlignIndent = 3
        TextHzAlignJustify = 16
    End Enum

    ''' <summary>
    ''' Undefined is 0, then BottomLeft 1, TopLeft 2, TopRight 3 and BottomRight 4; the constructor
    ''' selects TopLeft.
    ''' </summary>
    Public Enum TablePosition As Integer
        Undefined = 0
        BottomLeft
        TopLeft
        TopRight
        BottomRight
    End Enum


End Class
