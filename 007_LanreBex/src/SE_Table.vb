' Builds a table of text boxes on a draft sheet from column headers and rows of cell text. The
' table is placed either as one named group, as a group whose headers are repeated per language on
' language layers, or as loose boxes on one named layer. Callers set layout properties and
' ColumnCount, fill rows with AddRow, then call DrawTable, which routes to DrawTableOnLayer,
' DrawGroupTable or DrawMultiLanguageTable; the group routes go through DrawTableAsGroup. Each
' route derives a start corner, column direction and row step in InitTableDraw, then draws via
' ZeichneKopfzeile and ZeichneDatenZeile, which place cells with TextNormal, TextHalbe or
' TextBox2Languages. Headers and Rows are shared state, and changing ColumnCount clears all rows,
' so columns must be configured before rows are added. FindTableOnSheet, GetExistingTableArea and
' GetTableStartFromCurrentArea let a caller find a table already on the sheet and reuse its corner
' as the start point.
Imports System.Collections.Generic
Imports System.Linq
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Geometry
Imports VALRETIA.Framework.Math
Imports VALRETIA.Framework.String
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Friend Class SE_Table
    ''' <summary>
    ''' Names the table corner that StartX/StartY refer to. InitTableDraw uses it to pick whether
    ''' columns run rightward or leftward and whether rows step up or down; Undefined is drawn
    ''' exactly like BottomRight, while GetTableStartFromCurrentArea leaves the start unchanged for
    ''' Undefined.
    ''' </summary>
    Public Enum ETablePosition
        Undefined = 0
        BottomLeft = 1
        TopLeft = 2
        TopRight = 3
        BottomRight = 4
    End Enum

    ''' <summary>
    ''' The header row is drawn first only when HeaderTop meets a top reference corner or
    ''' HeaderBottom meets a bottom one. In every other combination, HideHeader included, the
    ''' drawing routines draw the header row after the data rows, at the far end of the table.
    ''' </summary>
    Public Enum HeaderDisplayType
        HideHeader
        HeaderTop
        HeaderBottom
    End Enum

    ''' <summary>
    ''' Settings for one column. Key is passed to the translation lookup in SetHeaderTexts, Width is
    ''' used for both header and data cells, and Show=False leaves the column out of Width and out
    ''' of drawing. Index is fixed at construction to the column's zero-based position.
    ''' </summary>
    Friend Class HeaderInfo
        Sub New(ByVal i As Integer)
            _index = i
        End Sub

        Private ReadOnly _index As Integer

        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        Public Property Key As String
        Public Property Text As String
        Public Property TextHAlign As TextHorizontalAlignmentConstants
        Public Property SecondText As String
        Public Property SecondTextHAlign As TextHorizontalAlignmentConstants
        Public Property Width As Double
        Public Property Show As Boolean

        Public Overrides Function ToString() As String
            Return _Text
        End Function
    End Class

    ''' <summary>
    ''' One data row. AddRow fills RowCells with one cell per column, and Height sets the height of
    ''' this row's boxes, although the spacing between rows while drawing always uses the table's
    ''' RowHeight.
    ''' </summary>
    Friend Class RowInfo
        Sub New(ByVal i As Integer)
            _index = i
            RowCells = New List(Of RowCell)
        End Sub

        Private ReadOnly _index As Integer
        Public ReadOnly Property Index As Integer
            Get
                Return _index
            End Get
        End Property

        Public Property RowCells As List(Of RowCell)
        Public Property Height As Double

        Public Overrides Function ToString() As String
            Return "Cells (" & RowCells.Count.ToString() & ")"
        End Function
    End Class

    ''' <summary>
    ''' IsHalf makes ZeichneDatenZeile draw the cell through TextHalbe, at half the font size;
    ''' TextHAlign is overwritten by AddRow with the column's alignment.
    ''' </summary>
    Friend Class RowCell
        Public Property Text As String
        Public Property IsHalf As Boolean = False
        Public Property TextHAlign As TextHorizontalAlignmentConstants = TextHorizontalAlignmentConstants.igTextAlignLeft
    End Class

    ''' <summary>
    ''' Field initializers run before this body, so _Headers exists and DefaultHorizontalAlignment
    ''' is set when ColumnCount = 1 runs its setter and creates the first header, Header1. The two
    ''' name lists each start with one entry that still contains the semicolon, because the split
    ''' done by the LayerName and GroupName setters is bypassed here.
    ''' </summary>
    Sub New()
        _HeaderDisplay = HeaderDisplayType.HeaderTop
        UseSecondHeaderLine = False
        AllowTableMove = False
        ColumnCount = 1
        _HeaderHeight = 0.0035
        _SecondHeaderHeight = 0.0025
        _RowHeight = 0.0035
        _SingleLangLayerNames = New List(Of String) From {"Passmaß;Passmass"}
        _MultiLangGroupNames = New List(Of String) From {"ToleranceTable;Passmass-Tabelle"}
    End Sub
    ''' <summary>
    ''' When True, DrawTable writes loose text boxes on the layer named LayerName instead of
    ''' building a group, and FindTableOnSheet checks that layer before looking for the group.
    ''' </summary>
    Public Property DrawOnLayer As Boolean = False
    ''' <summary>
    ''' StartX/StartY hold the coordinates of the corner chosen by ReferencePointPosition;
    ''' GetTableStartFromCurrentArea may overwrite them with the corner of an existing table.
    ''' </summary>
    Public Property StartX As Double
    Public Property StartY As Double
    Public Property ReferencePointPosition As ETablePosition
    ''' <summary>
    ''' Copied onto the new group's Locatable flag when DrawTableAsGroup creates the group.
    ''' </summary>
    Public Property AllowTableMove As Boolean
    ''' <summary>
    ''' Must be set by GetExistingTableArea before GetTableStartFromCurrentArea reads it.
    ''' </summary>
    Public Property CurrentTableRectangle As MyRectangle

    ''' <summary>
    ''' Sums only visible columns: three columns of 0.01 with one hidden give 0.02.
    ''' </summary>
    Public ReadOnly Property Width As Double
        Get
            Dim Result As Double = 0
            For Each h As HeaderInfo In _Headers
                If h.Show Then
                    Result += h.Width
                End If
            Next
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Counts HeaderHeight unless the header is hidden, adds SecondHeaderHeight when the second
    ''' line is on, then RowCount times the uniform RowHeight, ignoring each row's own Height. With
    ''' the defaults and 4 rows: 0.0035 + 4 * 0.0035 = 0.0175.
    ''' </summary>
    Public ReadOnly Property Height(ByVal RowCount As Integer) As Double
        Get
            Dim result As Double = 0.0
            If Not HeaderDisplay = HeaderDisplayType.HideHeader Then
                result += HeaderHeight
                If UseSecondHeaderLine Then
                    result += SecondHeaderHeight
                End If
            End If
            result += RowCount * RowHeight
            Return result
        End Get
    End Property

    Private _columnCount As Integer

    ''' <summary>
    ''' Any real change clears every row, since existing RowCells lists would no longer match the
    ''' column count; setting the same value keeps rows. Shrinking removes headers from the end.
    ''' Growing appends visible headers 0.01 wide with Key and Text "Header" plus the 1-based
    ''' number, e.g. going from 1 to 3 adds Header2 at index 1 and Header3 at index 2.
    ''' </summary>
    Public Property ColumnCount As Integer
        Get
            Return _columnCount
        End Get
        Set(ByVal Value As Integer)
            If Value <> _columnCount Then
                _Rows.Clear()
                If Value < _columnCount Then
                    While _columnCount > Value
                        _columnCount -= 1
                        _Headers.RemoveAt(_columnCount)
                    End While
                Else
                    While _columnCount < Value
                        _columnCount += 1
                        ' The index is zero-based, so it matches the header's position in
                        ' _Headers.
                        Dim NeueSpalteInfo = New HeaderInfo(_columnCount - 1)
                        NeueSpalteInfo.Key = "Header" & _columnCount
                        NeueSpalteInfo.Text = NeueSpalteInfo.Key
                        NeueSpalteInfo.TextHAlign = DefaultHorizontalAlignment
                        NeueSpalteInfo.SecondText = ""
                        NeueSpalteInfo.SecondTextHAlign = DefaultHorizontalAlignment
                        NeueSpalteInfo.Width = 0.01
                        NeueSpalteInfo.Show = True
                        _Headers.Add(NeueSpalteInfo)
                    End While
                End If
            End If
        End Set
    End Property

    Private _Headers As New List(Of HeaderInfo)
    ''' <summary>
    ''' Returns the internal list itself, so edits to its HeaderInfo items take effect on the next
    ''' draw.
    ''' </summary>
    Public ReadOnly Property Headers As List(Of HeaderInfo)
        Get
            Return _Headers
        End Get
    End Property
    ''' <summary>
    ''' Builds a new list on each call, in column order, hidden columns included.
    ''' </summary>
    Public ReadOnly Property HeaderTexts As List(Of String)
        Get
            Dim result As New List(Of String)
            For Each HeaderCell In Headers
                result.Add(HeaderCell.Text)
            Next
            Return result
        End Get
    End Property
    ''' <summary>
    ''' When True, ZeichneKopfzeile builds each header cell with TextBox2Languages, adding a second
    ''' text band of SecondHeaderHeight, and the row position after the header moves by that extra
    ''' height.
    ''' </summary>
    Public Property UseSecondHeaderLine As Boolean
    ''' <summary>
    ''' Selects DrawMultiLanguageTable; combined with DrawOnLayer, DrawTable shows an error box and
    ''' draws nothing.
    ''' </summary>
    Public Property DoMultipleLanguages As Boolean
    ''' <summary>
    ''' Languages drawn after PrimaryLanguage. Entries equal to PrimaryLanguage (case-sensitive) are
    ''' skipped, and the list is iterated directly, so it must be set whenever DoMultipleLanguages
    ''' is on.
    ''' </summary>
    Public Property SecondaryLanguageList As List(Of String)
    Public Property PrimaryLanguage As String
    Public Property HeaderDisplay As HeaderDisplayType
    Public Property HeaderHeight As Double
    Public Property SecondHeaderHeight As Double
    ''' <summary>
    ''' Font-size factor that TextBox2Languages applies to a header's SecondText, whichever band
    ''' that text is placed in.
    ''' </summary>
    Public Property SecondTextScale As Double
    Public Property SecondLanguage As String
    Public Property RowHeight As Double
    Public Property DefaultHorizontalAlignment As TextHorizontalAlignmentConstants = TextHorizontalAlignmentConstants.igTextAlignLeft
    ''' <summary>
    ''' Inset for every cell box: each box starts Padding inside the cell's start corner, ends
    ''' Padding short of its far corner, and uses Padding as its border offset.
    ''' </summary>
    Public Property Padding As Double
    Public Property Font As String
    Public Property FontSize As Double
    Public Property FontColor As String
    Public Property LineWidth As Double
    Public Property LineColor As String

    ''' <summary>
    ''' Rows in drawing order; each RowInfo's Index is the row count at the moment AddRow created
    ''' it.
    ''' </summary>
    Private _Rows As New List(Of RowInfo)
    Public ReadOnly Property Rows As List(Of RowInfo)
        Get
            Return _Rows
        End Get
    End Property

    ''' <summary>
    ''' DeleteTable tries every name in this list as a table layer, while drawing and
    ''' FindTableOnSheet use only the first name, through LayerName.
    ''' </summary>
    Private _SingleLangLayerNames As List(Of String)

    ''' <summary>
    ''' The setter splits on ';' and keeps every piece, so "A;B" makes A the drawing layer and makes
    ''' both A and B layers that DeleteTable clears. A Nothing value throws in Split.
    ''' </summary>
    Public Property LayerName As String
        Get
            Return _SingleLangLayerNames.Item(0)
        End Get
        Set(ByVal value As String)
            Dim names As String() = value.Split(";"c)
            If names.Count > 0 Then
                _SingleLangLayerNames = names.ToList()
            End If
        End Set
    End Property
    ''' <summary>
    ''' DeleteTable removes a group for every name in this list. The first name is the one new
    ''' groups get and the one FindTableOnSheet, ReadExistingTableArea and the secondary-language
    ''' pass look for.
    ''' </summary>
    Private _MultiLangGroupNames As List(Of String)

    ''' <summary>
    ''' Same splitting rule as LayerName: the first piece becomes the group name, and all pieces are
    ''' targets for DeleteTable.
    ''' </summary>
    Public Property GroupName As String
        Get
            Return _MultiLangGroupNames.Item(0)
        End Get
        Set(ByVal value As String)
            Dim names As String() = value.Split(";"c)
            If names.Count > 0 Then
                _MultiLangGroupNames = names.ToList()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns True when the table exists: with DrawOnLayer, when the LayerName layer is found and
    ''' not empty; otherwise, or when that layer is missing, when any sheet group's user-defined
    ''' name matches GroupName case-insensitively. Exceptions are caught, and the value set so far
    ''' is returned, which is False unless a match was already recorded.
    ''' </summary>
    Public Function FindTableOnSheet(ByVal ThisSheet As Sheet) As Boolean
        Dim TableLayer As Layer = Nothing
        Dim ThisSheetLayers As New SE_Layers(Of MyDraftLayer)(ThisSheet)
        If ThisSheet Is Nothing Then Return False
        Try
            If DrawOnLayer Then
                TableLayer = ThisSheetLayers.LookupByName(ThisSheet, LayerName)
            End If
            If TableLayer IsNot Nothing Then
                ' return exists
                Return Not TableLayer.IsEmpty
            Else
                Dim SheetGroups As Groups = ThisSheet.Groups
                Dim oGroup As Group = Nothing
                ' Sheet groups are 1-based. Groups that don't match are passed to ReleaseCOM
                ' inside the loop, and the matched group is released after the loop.
                For GroupIndex = 1 To SheetGroups.Count
                    oGroup = SheetGroups.Item(GroupIndex)
                    If oGroup.UserDefinedName.ToLower = GroupName.ToLower Then
                        FindTableOnSheet = True
                        Exit For
                    Else
                        ToolBase.ReleaseCOM(oGroup)
                    End If
                Next
                ToolBase.ReleaseCOM(oGroup)
                ToolBase.ReleaseCOM(SheetGroups)
            End If
        Catch ex As Exception

        Finally

            ThisSheetLayers = Nothing
            ToolBase.ReleaseCOM(TableLayer)

        End Try

    End Function

    Public Sub ClearRows()
        _Rows.Clear()
    End Sub
    ''' <summary>
    ''' Gives the new row one cell per column, each cell taking its column's TextHAlign, and uses
    ''' RowHeight as the row's Height. The returned row is the live object, so the caller fills in
    ''' each cell's Text afterwards.
    ''' </summary>
    Public Function AddRow() As RowInfo
        Dim DatenZeile As New RowInfo(_Rows.Count)
        For cellIndex = 0 To ColumnCount - 1
            DatenZeile.RowCells.Add(New RowCell)
            DatenZeile.RowCells(cellIndex).TextHAlign = Headers(cellIndex).TextHAlign
        Next
        DatenZeile.Height = RowHeight
        _Rows.Add(DatenZeile)
        Return DatenZeile
    End Function

    ''' <summary>
    ''' Stores the bounds of the existing group table: an empty MyRectangle when no group matches,
    ''' Nothing when the sheet is Nothing.
    ''' </summary>
    Public Sub GetExistingTableArea(ByVal ThisSheet As Sheet)
        CurrentTableRectangle = ReadExistingTableArea(ThisSheet)
    End Sub

    ''' <summary>
    ''' Moves StartX/StartY to the corner of the existing area that matches ReferencePointPosition,
    ''' so a redraw lands where the old table was; TopRight, for example, takes (XMax, YMax).
    ''' Nothing changes unless the area reports IsValidArea.
    ''' </summary>
    Public Sub GetTableStartFromCurrentArea()
        If CurrentTableRectangle.IsValidArea Then
            Dim RecX, RecY As Double
            Select Case ReferencePointPosition
                Case ETablePosition.TopLeft
                    RecX = CurrentTableRectangle.XMin
                    RecY = CurrentTableRectangle.YMax
                Case ETablePosition.TopRight
                    RecX = CurrentTableRectangle.XMax
                    RecY = CurrentTableRectangle.YMax
                Case ETablePosition.BottomLeft
                    RecX = CurrentTableRectangle.XMin
                    RecY = CurrentTableRectangle.YMin
                Case ETablePosition.BottomRight
                    RecX = CurrentTableRectangle.XMax
                    RecY = CurrentTableRectangle.YMin
                Case Else
                    RecX = StartX
                    RecY = StartY
            End Select
            ' The start is overwritten only when MathExt.EqualWithTolerance at 0.0001 reports a
            ' difference in either coordinate. Plain And evaluates both comparisons.
            If Not (MathExt.EqualWithTolerance(StartX, RecX, 0.0001) And MathExt.EqualWithTolerance(StartY, RecY, 0.0001)) Then
                StartX = RecX
                StartY = RecY
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the table in both forms. For each layer name, the layer is shown, its text boxes are
    ''' deleted through ClearLayerTable, and the layer is deleted if it then reports empty. For each
    ''' group name, the first group matching case-insensitively has its text boxes and then itself
    ''' deleted. Errors on a layer are ignored, and processing moves on to the next name.
    ''' </summary>
    Public Sub DeleteTable(ByRef ThisSheet As Sheet)
        If ThisSheet Is Nothing Then Exit Sub

        Dim ThisSheetLayers As New SE_Layers(Of MyDraftLayer)(ThisSheet)
        Dim gcbTextBoxes As TextBoxes = ThisSheet.TextBoxes
        Dim TableLayer As Layer = Nothing

        ' Passmaß Layer löschen
        For Each singleLayerName As String In _SingleLangLayerNames
            TableLayer = ThisSheetLayers.LookupByName(ThisSheet, singleLayerName)
            If TableLayer IsNot Nothing Then
                Try
                    TableLayer.Show = True
                    ClearLayerTable(gcbTextBoxes, TableLayer)
                    ' Deletion runs only when IsEmpty holds after clearing, so a layer that still
                    ' carries other items is kept.
                    If TableLayer.IsEmpty Then
                        TableLayer.Delete()
                    End If
                Catch ex As Exception
                    ' lösche leere Layer funktioniert nicht ???
                End Try
            End If
        Next
        ToolBase.ReleaseCOM(gcbTextBoxes)
        ' Passmaß Gruppe löschen
        Dim Groups As Groups = ThisSheet.Groups
        Dim oGroup As Group = Nothing
        For Each multiGroupName As String In _MultiLangGroupNames
            For GroupIndex = 1 To Groups.Count
                oGroup = Groups.Item(GroupIndex)
                If oGroup.UserDefinedName.ToLower = multiGroupName.ToLower Then
                    oGroup.Locatable = True
                    gcbTextBoxes = oGroup.TextBoxes
                    If gcbTextBoxes.Count > 0 Then

                        ' Text boxes are deleted from the last index down to 1, so each deletion
                        ' leaves the indices still to be visited unchanged.
                        For index = gcbTextBoxes.Count To 1 Step -1
                            gcbTextBoxes.Item(index).Delete()
                        Next
                    End If
                    ToolBase.ReleaseCOM(gcbTextBoxes)
                    Try
                        ' Only the first matching group per name is handled: the search for this
                        ' name stops whether Delete succeeds or throws. After a successful delete,
                        ' oGroup is set to Nothing before the release that follows the loop.
                        oGroup.Delete()
                        oGroup = Nothing
                        Exit For
                    Catch ex As Exception
                        Exit For
                    End Try

                Else
                    ToolBase.ReleaseCOM(oGroup)
                End If
            Next
            ToolBase.ReleaseCOM(oGroup)
        Next
        ToolBase.ReleaseCOM(Groups)
        ToolBase.ReleaseCOM(gcbTextBoxes)
        ToolBase.ReleaseCOM(TableLayer)
        TableLayer = Nothing

    End Sub

    ''' <summary>
    ''' The group routes return the languages for which DrawTableAsGroup returned True, joined with
    ''' commas; the layer route always returns an empty string.
    ''' </summary>
    Public Function DrawTable(ByRef ThisSheet As Sheet) As String
        If _DrawOnLayer Then
            If Not DoMultipleLanguages Then
                DrawTableOnLayer(ThisSheet)
                Return ""
            Else
                MsgBox("Multiple languages not possible on one layer", MsgBoxStyle.Critical)
                Return ""
            End If
        End If
        If DoMultipleLanguages Then
            Return DrawMultiLanguageTable(ThisSheet)
        Else
            Return DrawGroupTable(ThisSheet)
        End If
    End Function
    ''' <summary>
    ''' Passes an empty Language, so DrawTableAsGroup takes its single-language branch. That branch
    ''' never sets NewLanguageTable, so this function returns an empty string in every case.
    ''' </summary>
    Private Function DrawGroupTable(ByRef ThisSheet As Sheet) As String
        Dim result As String = ""
        If DrawTableAsGroup(ThisSheet, "", False, False, False, False) Then
            result = PrimaryLanguage
        End If
        Return result
    End Function

    ''' <summary>
    ''' Draws the primary-language table with headers and data, then one header-only pass per other
    ''' language into the same group, each on that language's layer. SetHeaderTexts rewrites the
    ''' header texts for every pass, so after this call they hold the texts for the last language
    ''' processed.
    ''' </summary>
    Private Function DrawMultiLanguageTable(ByRef ThisSheet As Sheet) As String
        Dim result As String = ""
        Dim TranslationFound As Boolean = SetHeaderTexts(VALRETIATool.MyTranslations, PrimaryLanguage, True)

        ' With a second header line, the primary pass runs with HeaderOnOwnLayer and
        ' ForceLayerCreate off, so a missing language layer does not stop it. Without the second
        ' line, the header goes on a layer named after the language, and that layer is created
        ' when it is absent.
        If UseSecondHeaderLine Then
            If DrawTableAsGroup(ThisSheet, PrimaryLanguage, TranslationFound, False, False, False) Then
                result = PrimaryLanguage
            End If
        Else
            If DrawTableAsGroup(ThisSheet, PrimaryLanguage, TranslationFound, False, True, True) Then
                result = PrimaryLanguage
            End If
        End If
        ' With the second header line on, each secondary translation goes into SecondText and Text
        ' is blanked; otherwise it replaces Text. Each secondary pass is header-only and needs an
        ' existing language layer, since ForceLayerCreate is False, or DrawTableAsGroup returns
        ' False for that language.
        For Each Lang In SecondaryLanguageList
            If Not Lang.Equals(PrimaryLanguage) Then
                TranslationFound = SetHeaderTexts(VALRETIATool.MyTranslations, Lang, Not UseSecondHeaderLine)
                If DrawTableAsGroup(ThisSheet, Lang, TranslationFound, True, False, False) Then
                    ' Joins with commas, so primary language A followed by B gives "A,B" when both
                    ' passes returned True.
                    If result <> "" Then
                        result &= ","
                    End If
                    result &= Lang
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Draws one pass into a named group and returns NewLanguageTable. That is True only for a
    ''' language pass that reached the end with TranslationFound False, and False for the
    ''' single-language pass and every early exit. HeaderOnly skips drawing data rows but still
    ''' advances the position, so a header drawn after the rows lands where it would in a full
    ''' table. HeaderOnOwnLayer activates the language layer for the header and pops the layers
    ''' before the data rows. ForceLayerCreate lets a missing language layer be added.
    ''' </summary>
    Private Function DrawTableAsGroup(ByVal ThisSheet As Sheet, ByVal Language As String, ByVal TranslationFound As Boolean, ByVal HeaderOnly As Boolean, ByVal HeaderOnOwnLayer As Boolean, ByVal ForceLayerCreate As Boolean) As Boolean
        If ThisSheet Is Nothing Then Return False
        Dim ThisSheetLayers As New SE_Layers(Of MyDraftLayer)(ThisSheet)
        Dim NewLanguageTable As Boolean = False
        Dim SkipNextLayerPop As Boolean = False
        Dim TableGroups As Groups = Nothing
        Dim TableGroup As Group = Nothing
        ThisSheet.Application.ActiveSelectSet.RemoveAll()
        ' The single-language pass deletes the previous table and creates a fresh group; if adding
        ' the group throws, nothing is drawn and False is returned.
        If Language = "" Then
            ' single language
            DeleteTable(ThisSheet)
            TableGroups = ThisSheet.Groups
            Try
                ' Add new group
                TableGroup = TableGroups.Add(GroupName)
                TableGroup.Locatable = AllowTableMove
            Catch ex As Exception
                TableGroup = Nothing
                Return False
            End Try
        Else
            '*** Multiple languages ***
            ThisSheetLayers.PushLayers()
            ' The primary pass deletes the previous table and tries to activate the language
            ' layer. When activation fails, the layer is added if ForceLayerCreate is set;
            ' otherwise the pass returns False without drawing if HeaderOnOwnLayer needs that
            ' layer. PopLayers runs before TableGroups.Add and PushLayers right after, and the
            ' language layer is activated again only when HeaderOnOwnLayer is set.
            If Language = PrimaryLanguage Then
                ' Primary language
                DeleteTable(ThisSheet)
                If Not ThisSheetLayers.ActivateLayer(ThisSheet, Language) Then
                    If ForceLayerCreate Then
                        ThisSheetLayers.Add(ThisSheet, Language)
                    ElseIf HeaderOnOwnLayer Then
                        Return False
                    End If
                End If
                If Not TranslationFound Then
                    NewLanguageTable = True
                End If
                ThisSheetLayers.PopLayers(ThisSheet)
                TableGroups = ThisSheet.Groups
                Try
                    TableGroup = TableGroups.Add(GroupName)
                    TableGroup.Locatable = AllowTableMove
                Catch ex As Exception
                    TableGroup = Nothing
                    Return False
                End Try
                ThisSheetLayers.PushLayers()
                If HeaderOnOwnLayer Then
                    ThisSheetLayers.ActivateLayer(ThisSheet, Language)
                End If
            Else
                ' Add table to existing language
                If Not ThisSheetLayers.ActivateLayer(ThisSheet, Language) Then
                    If ForceLayerCreate Then
                        ThisSheetLayers.Add(ThisSheet, Language)
                        If Not ThisSheetLayers.ActivateLayer(ThisSheet, Language) Then
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
                If Not TranslationFound Then
                    NewLanguageTable = True
                End If
                TableGroups = ThisSheet.Groups
                ' On a case-insensitive name match, the loop stops with TableGroup holding the
                ' existing group, and this pass's header boxes are added to it.
                For GroupIndex = 1 To TableGroups.Count
                    TableGroup = TableGroups.Item(GroupIndex)
                    If TableGroup.UserDefinedName.ToLower = GroupName.ToLower Then
                        Exit For
                    Else
                        ToolBase.ReleaseCOM(TableGroup)
                    End If
                Next
            End If
        End If

        ' Write Table
        Dim xStartPos As Double = StartX
        Dim yStartPos As Double = StartY
        Dim xDirection As Boolean
        Dim yRowDelta As Double
        ' xStartPos/yStartPos begin at the reference corner. InitTableDraw shifts y for top
        ' corners and supplies the column direction and the signed row step.
        InitTableDraw(xStartPos, yStartPos, xDirection, yRowDelta)
        ' The header goes first only when its side matches the reference corner. With HeaderTop
        ' and TopLeft, for example, the header sits at the corner and rows step downward below it;
        ' in all other cases SkipNextLayerPop defers the header until after the rows.
        If (HeaderDisplay = HeaderDisplayType.HeaderTop And (ReferencePointPosition = ETablePosition.TopLeft Or ReferencePointPosition = ETablePosition.TopRight)) Or
           (HeaderDisplay = HeaderDisplayType.HeaderBottom And (ReferencePointPosition = ETablePosition.BottomLeft Or ReferencePointPosition = ETablePosition.BottomRight)) Then
            If HeaderOnOwnLayer Then
                ThisSheetLayers.ActivateLayer(ThisSheet, Language)
            End If
            ZeichneKopfzeile(ThisSheet, TableGroup, xStartPos, yStartPos, xDirection)
            ' Moves past the header by one RowHeight step, not by HeaderHeight, plus
            ' SecondHeaderHeight with the step's sign when a second line is drawn. For TopLeft
            ' with the defaults, the header box starts at StartY-0.0035 and the first row at
            ' StartY-0.0035-0.0035-0.0025 = StartY-0.0095.
            yStartPos += yRowDelta
            If UseSecondHeaderLine Then
                yStartPos += System.Math.Sign(yRowDelta) * SecondHeaderHeight
            End If
        Else
            SkipNextLayerPop = True
        End If
        If HeaderOnOwnLayer And Not HeaderOnly Then
            ThisSheetLayers.PopLayers(ThisSheet)
        End If
        ' Every row advances the position by the uniform step even when HeaderOnly suppresses
        ' drawing it.
        For Each RowData In _Rows
            If Not HeaderOnly Then
                ZeichneDatenZeile(ThisSheet, TableGroup, RowData, xStartPos, yStartPos, xDirection)
            End If
            yStartPos += yRowDelta
        Next
        ' The deferred header is drawn at the position after the last row. For BottomLeft with
        ' HeaderTop and 2 rows, rows start at StartY and StartY+0.0035 and the header at
        ' StartY+0.007. Layers are pushed again only when LayersPushed is False, since an earlier
        ' PopLayers may already have run.
        If SkipNextLayerPop Then
            If Not ThisSheetLayers.LayersPushed Then
                ThisSheetLayers.PushLayers()
            End If
            If HeaderOnOwnLayer Then
                ThisSheetLayers.ActivateLayer(ThisSheet, Language)
            End If
            ZeichneKopfzeile(ThisSheet, TableGroup, xStartPos, yStartPos, xDirection)
        End If
        ThisSheetLayers.PopLayers(ThisSheet)

        ToolBase.ReleaseCOM(TableGroups)
        ToolBase.ReleaseCOM(TableGroup)

        Return NewLanguageTable
    End Function

    ''' <summary>
    ''' Draws the table as ungrouped text boxes on the LayerName layer. If that layer can be
    ''' activated, its existing boxes are cleared first; otherwise the layer is added and activated.
    ''' Header and rows are then placed exactly as in DrawTableAsGroup, but with no group, and the
    ''' layer's Locatable is set False at the end. Headers use whatever Text and SecondText they
    ''' currently hold.
    ''' </summary>
    Private Sub DrawTableOnLayer(ByVal ThisSheet As Sheet)
        If ThisSheet Is Nothing Then Exit Sub
        Dim ThisSheetLayers As New SE_Layers(Of MyDraftLayer)(ThisSheet)
        Dim gcbTextBoxes As TextBoxes = Nothing
        Dim SkipNextLayerPop As Boolean = False

        ThisSheetLayers.PushLayers()
        If ThisSheetLayers.ActivateLayer(ThisSheet, LayerName) Then
            gcbTextBoxes = ThisSheet.TextBoxes
            Dim ThisTableLayer As Layer = ThisSheetLayers.LookupByName(ThisSheet, LayerName)
            ClearLayerTable(gcbTextBoxes, ThisTableLayer)
            ToolBase.ReleaseCOM(gcbTextBoxes)
            ToolBase.ReleaseCOM(ThisTableLayer)
        Else
            ' A layer that could not be activated is added and then activated; a new layer has
            ' nothing to clear.
            ThisSheetLayers.Add(ThisSheet, LayerName)
            ThisSheetLayers.ActivateLayer(ThisSheet, LayerName)
        End If
        Dim xStartPos As Double = StartX
        Dim yStartPos As Double = StartY
        Dim xDirection As Boolean
        Dim yRowDelta As Double
        InitTableDraw(xStartPos, yStartPos, xDirection, yRowDelta)
        If (HeaderDisplay = HeaderDisplayType.HeaderTop And (ReferencePointPosition = ETablePosition.TopLeft Or ReferencePointPosition = ETablePosition.TopRight)) Or
           (HeaderDisplay = HeaderDisplayType.HeaderBottom And (ReferencePointPosition = ETablePosition.BottomLeft Or ReferencePointPosition = ETablePosition.BottomRight)) Then
            ZeichneKopfzeile(ThisSheet, Nothing, xStartPos, yStartPos, xDirection)
            yStartPos += yRowDelta
            If UseSecondHeaderLine Then
                yStartPos += System.Math.Sign(yRowDelta) * SecondHeaderHeight
            End If
        Else
            SkipNextLayerPop = True
        End If
        For Each RowData In _Rows
            ZeichneDatenZeile(ThisSheet, Nothing, RowData, xStartPos, yStartPos, xDirection)
            yStartPos += yRowDelta
        Next
        If SkipNextLayerPop Then
            ZeichneKopfzeile(ThisSheet, Nothing, xStartPos, yStartPos, xDirection)
        End If
        Dim ExistsTableTextLayer As Layer = ThisSheetLayers.LookupByName(ThisSheet, LayerName)
        ExistsTableTextLayer.Locatable = False
        ThisSheetLayers.PopLayers(ThisSheet)

        ToolBase.ReleaseCOM(ExistsTableTextLayer)
        ToolBase.ReleaseCOM(gcbTextBoxes)

    End Sub
    ''' <summary>
    ''' XDirection True makes columns run rightward from x, and False leftward, with x as the right
    ''' edge. YDelta is +RowHeight for bottom corners, so rows go up, and -RowHeight for top
    ''' corners. For top corners yStart drops by one RowHeight, because each box is drawn upward
    ''' from its y and must end at the corner. xStart is never changed.
    ''' </summary>
    Private Sub InitTableDraw(ByRef xStart As Double, ByRef yStart As Double, ByRef XDirection As Boolean, ByRef YDelta As Double)
        Select Case ReferencePointPosition
            Case ETablePosition.BottomLeft
                XDirection = True
                YDelta = RowHeight
            Case ETablePosition.TopLeft
                XDirection = True
                YDelta = -RowHeight
                yStart -= RowHeight
            Case ETablePosition.TopRight
                XDirection = False
                YDelta = -RowHeight
                yStart -= RowHeight
            Case ETablePosition.Undefined, ETablePosition.BottomRight
                XDirection = False
                YDelta = RowHeight
        End Select
    End Sub

    ''' <summary>
    ''' Fills every header, hidden ones included, from TransDict.GetTranslation with
    ''' "ClsTab_HEADERS", Lang and the header's Key. IsPrimary writes Text and clears SecondText;
    ''' otherwise Text is blanked and SecondText receives the result. Returns True if at least one
    ''' result is non-empty, so three columns with one found give True.
    ''' </summary>
    Private Function SetHeaderTexts(ByVal TransDict As LangTranslations, ByVal Lang As String, ByVal IsPrimary As Boolean) As Boolean
        Dim result As Boolean = False
        With Me
            If IsPrimary Then
                For ColumnNr = 0 To .ColumnCount - 1
                    .Headers(ColumnNr).Text = TransDict.GetTranslation("ClsTab_HEADERS", Lang, .Headers(ColumnNr).Key)
                    If Not String.IsNullOrEmpty(.Headers(ColumnNr).Text) Then
                        result = True
                    End If
                    .Headers(ColumnNr).SecondText = ""
                Next
            Else
                For ColumnNr = 0 To .ColumnCount - 1
                    .Headers(ColumnNr).Text = ""
                    .Headers(ColumnNr).SecondText = TransDict.GetTranslation("ClsTab_HEADERS", Lang, .Headers(ColumnNr).Key)
                    If Not String.IsNullOrEmpty(.Headers(ColumnNr).SecondText) Then
                        result = True
                    End If
                Next
            End If
        End With
        Return result
    End Function

    ''' <summary>
    ''' Accumulates, through MyRectangle.AddArea, the area of every text box in the first group
    ''' whose name matches _MultiLangGroupNames(0) case-insensitively. Returns a new empty
    ''' MyRectangle when no group matches and Nothing for a Nothing sheet; only the group form of
    ''' the table is measured.
    ''' </summary>
    Private Function ReadExistingTableArea(ByVal ThisSheet As Sheet) As MyRectangle
        If ThisSheet Is Nothing Then Return Nothing
        Dim ThisSheetGroups As Groups = ThisSheet.Groups
        Dim ThisGroup As Group = Nothing
        Dim ThisGroupTextBoxes As TextBoxes = Nothing
        Dim result As New MyRectangle

        For groupIndex = 1 To ThisSheetGroups.Count
            Try
                ThisGroup = ThisSheetGroups.Item(groupIndex)
                If ThisGroup.UserDefinedName.ToLower = _MultiLangGroupNames(0).ToLower Then
                    Try
                        ThisGroupTextBoxes = ThisGroup.TextBoxes
                        For tbIndex = 1 To ThisGroupTextBoxes.Count
                            result.AddArea(New MyRectangle(ThisGroupTextBoxes.Item(tbIndex)))
                        Next
                    Finally
                        ToolBase.ReleaseCOM(ThisGroupTextBoxes)
                    End Try
                    ' The early return releases the groups collection here, and the enclosing
                    ' Finally still releases the matched group.
                    ToolBase.ReleaseCOM(ThisSheetGroups)
                    Return result
                End If
            Finally
                ToolBase.ReleaseCOM(ThisGroup)
            End Try
        Next
        ToolBase.ReleaseCOM(ThisSheetGroups)
        Return New MyRectangle
    End Function

    ''' <summary>
    ''' Draws one header cell per visible column. Going rightward, each cell is placed at X and X
    ''' then grows by the width; going leftward, the width is subtracted first, so XPos is the right
    ''' edge and columns keep their left-to-right order. With widths 0.01 and 0.02 leftward, column
    ''' 1 starts at XPos-0.02 and column 0 at XPos-0.03. Header cells always use left alignment,
    ''' whatever each header's TextHAlign says.
    ''' </summary>
    Private Sub ZeichneKopfzeile(ByVal ThisSheet As Sheet,
                                 ByVal ElementsGroup As Group,
                                 ByVal XPos As Double, ByVal YPos As Double,
                                 ByVal XPositiveDirection As Boolean)
        Dim oTextBoxes As TextBoxes = ThisSheet.TextBoxes
        Dim X As Double = XPos
        Dim Y As Double = YPos
        Dim Textboxen As New List(Of TextBox)

        If XPositiveDirection Then
            For columnIndex = 0 To ColumnCount - 1
                If Headers(columnIndex).Show Then
                    If UseSecondHeaderLine Then
                        Dim TBList As List(Of TextBox) = TextBox2Languages(oTextBoxes, X, Y, Headers(columnIndex).Text, Headers(columnIndex).SecondText, Headers(columnIndex).Width, HeaderHeight, SecondHeaderHeight, TextHorizontalAlignmentConstants.igTextAlignLeft)
                        Textboxen.AddRange(TBList)
                    Else
                        Textboxen.Add(TextNormal(oTextBoxes, X, Y, Headers(columnIndex).Text, Headers(columnIndex).Width, HeaderHeight, TextHorizontalAlignmentConstants.igTextAlignLeft))
                    End If
                    X += Headers(columnIndex).Width
                End If
            Next
        Else
            For columnIndex = ColumnCount - 1 To 0 Step -1
                If Headers(columnIndex).Show Then
                    X -= Headers(columnIndex).Width
                    If UseSecondHeaderLine Then
                        Dim TBList As List(Of TextBox) = TextBox2Languages(oTextBoxes, X, Y, Headers(columnIndex).Text, Headers(columnIndex).SecondText, Headers(columnIndex).Width, HeaderHeight, SecondHeaderHeight, TextHorizontalAlignmentConstants.igTextAlignLeft)
                        Textboxen.AddRange(TBList)
                    Else
                        Textboxen.Add(TextNormal(oTextBoxes, X, Y, Headers(columnIndex).Text, Headers(columnIndex).Width, HeaderHeight, TextHorizontalAlignmentConstants.igTextAlignLeft))
                    End If
                End If
            Next
        End If
        ' When a group is given, all new boxes are copied into an array and passed to AddToGroup
        ' in one call with their count; the array slots are then cleared and every box goes to
        ' ReleaseCOM. Any exception in this block is caught and ignored.
        Try
            If ElementsGroup IsNot Nothing AndAlso Textboxen.Count > 0 Then
                ThisSheet.Document.SelectSet.RemoveAll()

                Dim arAdd As TextBox() = New TextBox(Textboxen.Count - 1) {}
                For Index = 0 To Textboxen.Count - 1
                    arAdd(Index) = Textboxen(Index)
                Next
                ElementsGroup.AddToGroup(Textboxen.Count, arAdd)
                For Index = 0 To Textboxen.Count - 1
                    arAdd(Index) = Nothing
                Next
            End If
            For Each tb As TextBox In Textboxen
                ToolBase.ReleaseCOM(tb)
            Next
            Textboxen.Clear()
        Catch ex As Exception

        End Try
        ToolBase.ReleaseCOM(oTextBoxes)
    End Sub

    ''' <summary>
    ''' Places cells exactly as ZeichneKopfzeile places header cells, but iterates the row's own
    ''' cells and reads Show and Width from the header at the same index, so a row may not hold more
    ''' cells than there are headers. Each cell keeps its own alignment and uses Row.Height, and
    ''' IsHalf cells go through TextHalbe.
    ''' </summary>
    Private Sub ZeichneDatenZeile(ByVal ThisSheet As Sheet, ByVal ElementsGroup As Group,
                                  ByVal Row As RowInfo,
                                  ByVal XPos As Double, ByVal YPos As Double,
                                  ByVal XPositiveDirection As Boolean)
        Dim oTextBoxes As TextBoxes = ThisSheet.TextBoxes
        Dim Textboxen As New List(Of TextBox)
        Dim X As Double = XPos
        Dim Y As Double = YPos
        If XPositiveDirection Then
            For i = 0 To Row.RowCells.Count - 1
                If Headers(i).Show Then
                    If Row.RowCells(i).IsHalf Then
                        Textboxen.Add(TextHalbe(oTextBoxes, X, Y, Row.RowCells(i).Text, Headers(i).Width, Row.Height, Row.RowCells(i).TextHAlign))
                    Else
                        Textboxen.Add(TextNormal(oTextBoxes, X, Y, Row.RowCells(i).Text, Headers(i).Width, Row.Height, Row.RowCells(i).TextHAlign))
                    End If
                    X += Headers(i).Width
                End If
            Next
        Else
            For i = Row.RowCells.Count - 1 To 0 Step -1
                If Headers(i).Show Then
                    X -= Headers(i).Width
                    If Row.RowCells(i).IsHalf Then
                        Textboxen.Add(TextHalbe(oTextBoxes, X, Y, Row.RowCells(i).Text, Headers(i).Width, Row.Height, Row.RowCells(i).TextHAlign))
                    Else
                        Textboxen.Add(TextNormal(oTextBoxes, X, Y, Row.RowCells(i).Text, Headers(i).Width, Row.Height, Row.RowCells(i).TextHAlign))
                    End If
                End If
            Next
        End If
        Try
            ' Same grouping and release sequence as in ZeichneKopfzeile; exceptions are caught and
            ' ignored.
            If ElementsGroup IsNot Nothing AndAlso Textboxen.Count > 0 Then
                ThisSheet.Document.SelectSet.RemoveAll()
                Dim arAdd As TextBox() = New TextBox(Textboxen.Count - 1) {}
                For Index = 0 To Textboxen.Count - 1
                    arAdd(Index) = Textboxen(Index)
                Next
                ElementsGroup.AddToGroup(Textboxen.Count, arAdd)
                For Index = 0 To Textboxen.Count - 1
                    arAdd(Index) = Nothing
                Next

            End If
            For Each tb As TextBox In Textboxen
                ToolBase.ReleaseCOM(tb)
            Next
            Textboxen.Clear()
        Catch ex As Exception

        End Try
        ToolBase.ReleaseCOM(oTextBoxes)

    End Sub

    ''' <summary>
    ''' Deletes from TableTextBoxes every box whose Layer equals the layer's name, walking from the
    ''' last index down to 1 so deletions don't shift items still to be visited. Does nothing for a
    ''' Nothing layer or for one that reports IsEmpty.
    ''' </summary>
    Private Sub ClearLayerTable(ByRef TableTextBoxes As TextBoxes, ByRef TableLayer As Layer)
        If TableLayer Is Nothing Then
            Return
        End If
        If Not TableLayer.IsEmpty Then ' TextBox prüfen !!!
            Dim TableLayerName As String = TableLayer.Name
            For delIndex = TableTextBoxes.Count To 1 Step -1
                If TableTextBoxes.Item(delIndex).Layer = TableLayerName Then
                    TableTextBoxes.Item(delIndex).Delete()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates one bordered cell box from (X+Padding, Y+Padding) to (X+Width-Padding,
    ''' Y+Height-Padding). With X 0, Width 0.01 and Padding 0.0005, for example, the box spans x
    ''' 0.0005 to 0.0095. Height is then set to the full cell height. On an exception the box is
    ''' returned as far as it was set up, or Nothing if creation itself failed.
    ''' </summary>
    Private Function TextNormal(ByVal oTextBoxes As TextBoxes,
                               ByVal X As Double, ByVal Y As Double,
                               ByVal Text As String, ByVal Width As Double, ByVal Height As Double,
                               ByVal HAlign As TextHorizontalAlignmentConstants) As TextBox
        Dim tBox As TextBox = Nothing
        Dim tEdit As TextEdit = Nothing
        Try
            tBox = oTextBoxes.AddByTwoPoints(X + Padding, Y + Padding, 0, X + Width - Padding, Y + Height - Padding, 0)
            tEdit = tBox.Edit
            tBox.BorderLineStyle = "Continuous"
            tBox.BorderLineWidth = LineWidth
            tBox.BorderType = TextBorderTypeConstants.igTextBorderTypeRectangular
            tBox.BorderOffset = Padding
            tEdit.TextSize = FontSize
            tEdit.Font = Font
            tEdit.HorizontalAlignment = HAlign
            tBox.Height = Height
            tBox.Text = Text
        Catch ex As Exception

        Finally
            ToolBase.ReleaseCOM(tEdit)
        End Try
        Return tBox

    End Function
    ''' <summary>
    ''' Builds a two-band header cell from up to three boxes: one per non-empty text, plus a
    ''' bordered frame over both bands when PrimaryText is non-empty. Secondary-language passes
    ''' blank Text, so they get no frame. SecondaryText is always the text scaled by
    ''' SecondTextScale.
    ''' </summary>
    Private Function TextBox2Languages(ByRef oTextBoxes As TextBoxes,
                               ByVal X As Double, ByVal Y As Double,
                               ByVal PrimaryText As String,
                               ByVal SecondaryText As String,
                               ByVal Width As Double,
                               ByVal PrimaryHeight As Double,
                               ByVal SecondaryHeight As Double,
                               ByVal HAlign As TextHorizontalAlignmentConstants) As List(Of TextBox)
        Dim GeneratedTexts As New List(Of TextBox)
        Dim xStart As Double, XEnde As Double
        Dim yPrimStart As Double
        Dim ySecondStart As Double, ySecondEnd As Double
        Dim tbFrame As TextBox = Nothing
        Dim tbPrim As TextBox = Nothing
        Dim tePrim As TextEdit = Nothing
        Dim tbSecond As TextBox = Nothing
        Dim teSecond As TextEdit = Nothing

        Dim PrimaryLanguageText = PrimaryText
        Dim SecondLangaugeText = SecondaryText
        Dim PrimaryTextScale = 1.0
        Dim SecondTextScale = _SecondTextScale
        xStart = X + _Padding
        XEnde = X + Width - Padding
        ' For top corners, PrimaryText fills the upper band and SecondaryText the band below Y.
        ' With Y 0.1, heights 0.0035/0.0025 and Padding 0.0005, the bands are 0.103 to 0.1 and 0.1
        ' to 0.098. For bottom corners the texts swap: SecondaryText goes from Y+Padding to
        ' Y+SecondaryHeight, and PrimaryText above it.
        If (ReferencePointPosition = ETablePosition.TopLeft Or ReferencePointPosition = ETablePosition.TopRight) Then
            PrimaryLanguageText = PrimaryText
            SecondLangaugeText = SecondaryText
            yPrimStart = Y + PrimaryHeight - Padding
            ySecondStart = Y
            ySecondEnd = ySecondStart - SecondaryHeight + Padding
            PrimaryTextScale = 1.0
            SecondTextScale = _SecondTextScale
        Else
            PrimaryLanguageText = SecondaryText
            SecondLangaugeText = PrimaryText
            yPrimStart = Y + Padding
            ySecondStart = Y + SecondaryHeight
            ySecondEnd = ySecondStart + PrimaryHeight - Padding
            PrimaryTextScale = Me.SecondTextScale
            SecondTextScale = 1.0
        End If
        Try
            If Not String.IsNullOrEmpty(PrimaryLanguageText) Then
                tbPrim = oTextBoxes.AddByTwoPoints(xStart, yPrimStart, 0, XEnde, ySecondStart, 0)
                GeneratedTexts.Add(tbPrim)
                tePrim = tbPrim.Edit
                tePrim.TextSize = FontSize * PrimaryTextScale
                tePrim.Font = Font
                tePrim.HorizontalAlignment = HAlign
                tbPrim.Text = PrimaryLanguageText
            End If
            If Not String.IsNullOrEmpty(SecondLangaugeText) Then
                tbSecond = oTextBoxes.AddByTwoPoints(xStart, ySecondStart, 0, XEnde, ySecondEnd, 0)
                GeneratedTexts.Add(tbSecond)
                teSecond = tbSecond.Edit
                teSecond.TextSize = FontSize * SecondTextScale
                teSecond.Font = Font
                teSecond.HorizontalAlignment = HAlign
                tbSecond.Text = SecondLangaugeText
            End If
            If Not String.IsNullOrEmpty(PrimaryText) Then
                tbFrame = oTextBoxes.AddByTwoPoints(xStart, yPrimStart, 0, XEnde, ySecondEnd, 0)
                GeneratedTexts.Add(tbFrame)
                tbFrame.BorderLineStyle = "Continuous"
                tbFrame.BorderLineWidth = LineWidth
                tbFrame.BorderType = TextBorderTypeConstants.igTextBorderTypeRectangular
                tbFrame.BorderOffset = Padding
            End If
        Finally
            ToolBase.ReleaseCOM(tePrim)
            ToolBase.ReleaseCOM(teSecond)
        End Try
        Return GeneratedTexts
    End Function

    ''' <summary>
    ''' Same box geometry, border and final height as TextNormal, but the font is FontSize/2 and the
    ''' text is assigned before formatting.
    ''' </summary>
    Private Function TextHalbe(ByVal SETextBoxes As TextBoxes,
                               ByVal X As Double, ByVal Y As Double,
                               ByVal Text As String, ByVal Width As Double, ByVal Height As Double,
                               ByVal HAlign As TextHorizontalAlignmentConstants) As TextBox
        Dim tBox As TextBox = Nothing
        Dim tEdit As TextEdit = Nothing
        Try
            tBox = SETextBoxes.AddByTwoPoints(X + Padding, Y + Padding, 0, X + Width - Padding, Y + Height - Padding, 0)
            tEdit = tBox.Edit
            tBox.Text = Text
            tBox.BorderLineStyle = "Continuous"
            tBox.BorderLineWidth = LineWidth
            tBox.BorderType = TextBorderTypeConstants.igTextBorderTypeRectangular
            tBox.Edit.TextSize = FontSize / 2
            tBox.BorderOffset = Padding
            tBox.Edit.Font = Font
            tBox.Edit.HorizontalAlignment = HAlign
            tBox.Height = Height
        Catch ex As Exception

        Finally
            ToolBase.ReleaseCOM(tEdit)
        End Try
        Return tBox

    End Function

End Class
