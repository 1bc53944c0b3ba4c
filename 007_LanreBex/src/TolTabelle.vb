' Builds a tolerance table from the dimensions on the active Solid Edge draft sheet, and keeps its
' settings stored on that sheet or on its background sheet. InitObjects must run first. It caches
' the draft, the active sheet and the units collection, and switches the distance unit.
' ReleaseObjects restores the unit and frees those references. PasTab_Zeichnen collects dimension
' data with GetDimData, configures the table helper in PrepareTable, sets a start point and fills
' the rows, then draws. The saved-preference methods record in the public flags where the settings
' were found or written. Column widths are measured by placing temporary text boxes on the sheet.
Imports VALRETIA
Imports VALRETIA.Framework.Text
Imports VALRETIA.SolidEdge.Basic

Module TolTabelle
    ''' <summary>
    ''' Taken from the active document with DirectCast, so the active document must be a draft when
    ''' InitObjects runs.
    ''' </summary>
    Private _CurrentDraft As SolidEdgeDraft_VALRETIA.DraftDocument
    ''' <summary>
    ''' Sheet that drawing, reading, saving and measuring all work on; when it is Nothing, most
    ''' public members here return early or do nothing.
    ''' </summary>
    Private _CurrentSheet As SolidEdgeDraft_VALRETIA.Sheet
    ''' <summary>
    ''' Units collection of the draft; FormatLength and ParseLength use its distance unit, which
    ''' InitObjects switches and ReleaseObjects restores.
    ''' </summary>
    Private _UOMmm As SolidEdgeFramework_VALRETIA.UnitsOfMeasure
    ''' <summary>
    ''' Distance unit in force before InitObjects changed it, kept so ReleaseObjects can put it
    ''' back.
    ''' </summary>
    Private _UOMOriginalUnit As Integer = 0

    ''' <summary>
    ''' Set from the table search in InitObjects and GetDraftInfo and after drawing; cleared by
    ''' Delete_PasTab and ReleaseObjects.
    ''' </summary>
    Public IsTableOnSheet As Boolean = False
    Public PositionOption As TolTableProperties.TablePositionOption
    ''' <summary>
    ''' True when settings were found on or saved to the working sheet itself, or after a table was
    ''' drawn; GetSavedPassTabAttributes, ClearWorkingPassTabAttributes and Delete_PasTab reset it.
    ''' </summary>
    Public FoundSheetOptions As Boolean = False
    Public SheetName As String = ""
    Public FoundBackgroundSheetOptions As Boolean = False
    ''' <summary>
    ''' Name of the background sheet behind the working sheet, set only by GetSavedPassTabAttributes
    ''' and left empty when no background is visible.
    ''' </summary>
    Public BackgroudSheetName As String = ""
    ''' <summary>
    ''' Reports where GetSavedPassTabAttributes found the settings it returned.
    ''' </summary>
    Public Enum PasTabSaveLocation
        NotFound
        OnSheet
        OnBackgroundSheet
    End Enum

    ''' <summary>
    ''' Caches the active draft and sheet and forces the distance unit to the value 17, remembering
    ''' the old unit first. It then gives the table helper the global layer and group names and five
    ''' columns, so FindTableOnSheet can look for an existing table on the sheet.
    ''' </summary>
    Public Sub InitObjects(ByVal TCmd As CommandHandler)
        _CurrentDraft = DirectCast(VALRETIATool.SEApplication.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument)
        _UOMmm = _CurrentDraft.UnitsOfMeasure
        ' Read before the switch below, so ReleaseObjects restores the unit the user had rather
        ' than the forced one.
        _UOMOriginalUnit = _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units
        If _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units <> 17 Then
            _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = 17
        End If
        _CurrentSheet = _CurrentDraft.ActiveSheet
        ' Without a table helper the sheet is still cached, but IsTableOnSheet keeps whatever
        ' value it had before.
        If Not TCmd.SETable Is Nothing Then
            With TCmd.SETable
                .LayerName = VALRETIATool.ToolOptions.GlobalConfig.TableLayerNames
                .GroupName = VALRETIATool.ToolOptions.GlobalConfig.TableGroupNames
                .ColumnCount = 5
                IsTableOnSheet = .FindTableOnSheet(_CurrentSheet)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Restores the distance unit only when it still differs, then releases the units collection
    ''' and the sheet. After this, members that check _CurrentSheet do nothing until InitObjects
    ''' runs again.
    ''' </summary>
    Public Sub ReleaseObjects()
        If Not _UOMmm Is Nothing Then
            If _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units <> _UOMOriginalUnit Then
                _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = _UOMOriginalUnit
            End If
        End If
        ToolBase.ReleaseCOM(_UOMmm)
        _UOMmm = Nothing
        IsTableOnSheet = False
        ToolBase.ReleaseCOM(_CurrentSheet)
        _CurrentSheet = Nothing
    End Sub

    ''' <summary>
    ''' Deletes the table from the visible background and from the working sheet, with screen
    ''' updating off for both deletes. The flags are cleared even when no sheet is cached.
    ''' </summary>
    Public Sub Delete_PasTab(ByVal TCmd As CommandHandler)
        If Not _CurrentSheet Is Nothing Then
            _CurrentSheet.Application.ScreenUpdating = False
            If _CurrentSheet.BackgroundVisible Then
                TCmd.SETable.DeleteTable(_CurrentSheet.Background)
            End If
            TCmd.SETable.DeleteTable(_CurrentSheet)
            _CurrentSheet.Application.ScreenUpdating = True
        End If
        FoundSheetOptions = False
        IsTableOnSheet = False
    End Sub

    ''' <summary>
    ''' Dimensions are collected first because their count feeds the table height used for
    ''' positioning. PrepareTable runs before CalculateTablePosition, so the settings it applies to
    ''' the helper are in place when the helper's height and width are read. Rows are filled before
    ''' drawing, and the flags are set only after DrawTable returns.
    ''' </summary>
    Public Sub PasTab_Zeichnen(ByVal TCmd As CommandHandler, ByVal TabAttributes As TolTableProperties,
                               ByRef ProgrBar As System.Windows.Forms.ProgressBar)

        If _CurrentSheet Is Nothing Then
            Return
        End If

        Dim Filter As TolTablePreferences.DimFilterConstants = TabAttributes.TablePreferences.Filter
        Dim DimList As DimTolList = GetDimData(TCmd, _CurrentSheet,
                                               TabAttributes.TablePreferences, Filter)
        PrepareTable(TabAttributes, TCmd.SETable)
        ' FindExistingTablePosition first computes a position, then reads the area of a table
        ' already on the sheet and takes the start from it. RestorePreviousPosition only uses the
        ' area the helper already holds. Any other option leaves the helper's start point
        ' unchanged.
        Select Case PositionOption
            Case TolTableProperties.TablePositionOption.CalculatedPosition
                CalculateTablePosition(TCmd, _CurrentSheet, TabAttributes, DimList.TolList.Count)
            Case TolTableProperties.TablePositionOption.FindExistingTablePosition
                CalculateTablePosition(TCmd, _CurrentSheet, TabAttributes, DimList.TolList.Count)
                TCmd.SETable.GetExistingTableArea(_CurrentSheet)
                TCmd.SETable.GetTableStartFromCurrentArea()
            Case TolTableProperties.TablePositionOption.RestorePreviousPosition
                TCmd.SETable.GetTableStartFromCurrentArea()
        End Select
        FillTolerancesToTable(DimList, TCmd.SETable, TabAttributes)

        _CurrentSheet.Application.ScreenUpdating = False
        ' A table on the visible background is removed before the table is drawn on the working
        ' sheet.
        If _CurrentSheet.BackgroundVisible Then
            TCmd.SETable.DeleteTable(_CurrentSheet.Background)
        End If
        Dim ErrLang As String = ""
        ' A non-empty result is inserted into the translation-not-found message. Drawing still
        ' counts as done and the flags are set below.
        ErrLang = TCmd.SETable.DrawTable(_CurrentSheet)
        If Not String.IsNullOrEmpty(ErrLang) Then
            MsgBox(VALRETIATool.ToolNls.GetNLString("MessageText.TranslationNotFound", Nothing, {ErrLang}),
                   MsgBoxStyle.Information)
        End If
        _CurrentSheet.Application.ScreenUpdating = True

        FoundSheetOptions = True
        IsTableOnSheet = True

        _CurrentSheet.Activate()
    End Sub

    ''' <summary>
    ''' Builds multi-line text: the background name when a background is visible, then a dimensions
    ''' label, then the sheet height and width formatted by FormatLength in the current distance
    ''' unit. Errors while reading the sheet are swallowed, and RC only receives the status from
    ''' GetNLString.
    ''' </summary>
    Public Function GetDraftInfo(ByVal TCmd As CommandHandler) As String
        Dim SheetSetup As SolidEdgeDraft_VALRETIA.SheetSetup = Nothing
        Dim RC As Integer
        Dim Info As String = ""
        Try
            SheetSetup = _CurrentSheet.SheetSetup
            If _CurrentSheet.BackgroundVisible Then
                Info = _CurrentSheet.Background.Name & ControlChars.Lf
            End If
            IsTableOnSheet = TCmd.SETable.FindTableOnSheet(_CurrentSheet)
        Catch
            'Nichts
        End Try

        With VALRETIATool.ToolNls
            Info &= .GetNLString("FormMainTab1.Dimensions", RC)
            Info &= ControlChars.Lf & .GetNLString("FormMainTab1.SheetHeight", RC,
                    FormatLength(SheetSetup.SheetHeight))
            Info &= ControlChars.Lf & .GetNLString("FormMainTab1.SheetWidth", RC,
                    FormatLength(SheetSetup.SheetWidth))
        End With

        ToolBase.ReleaseCOM(SheetSetup)
        Return Info
    End Function

    ''' <summary>
    ''' Returns True only for a sheet in the working section; background sheets, a missing sheet or
    ''' any failure to read the section give False.
    ''' </summary>
    Public Function IsSheetAllowedForPMTable() As Boolean
        If _CurrentSheet Is Nothing Then
            Return False
        End If
        Dim Sec As SolidEdgeDraft_VALRETIA.Section = Nothing
        Dim IsAllowed As Boolean = False
        Try
            Sec = _CurrentSheet.Section
            IsAllowed = (Sec.Type = SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection)
        Catch ex As Exception
            'Nichts
        Finally
            ToolBase.ReleaseCOM(Sec)
        End Try
        Return IsAllowed
    End Function

    ''' <summary>
    ''' Resets SaveLocation and both flags first, so any failure reports NotFound. Only
    ''' working-section sheets are searched. The working sheet wins: the background's settings are
    ''' used only when the sheet has none. Example: the sheet has none and the background has some,
    ''' giving OnBackgroundSheet and the background's settings. If both have settings, the result is
    ''' OnSheet with the sheet's settings, while FoundBackgroundSheetOptions is still True.
    ''' </summary>
    Public Function GetSavedPassTabAttributes(ByRef SaveLocation As PasTabSaveLocation) As TolTablePreferences
        Dim R_Value As TolTablePreferences
        Dim BSheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        Dim SecInfo As SolidEdgeDraft_VALRETIA.Section = Nothing

        R_Value = Nothing
        SaveLocation = PasTabSaveLocation.NotFound
        FoundSheetOptions = False
        FoundBackgroundSheetOptions = False
        If Not _CurrentSheet Is Nothing Then
            Try
                SecInfo = _CurrentSheet.Section
                Select Case SecInfo.Type
                    Case SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection
                        ' SheetName is updated only for working-section sheets; for other sheets
                        ' it keeps its previous value.
                        SheetName = _CurrentSheet.Name
                        If TolTablePreferences.HasPasTabAttributes(_CurrentSheet) Then
                            SaveLocation = PasTabSaveLocation.OnSheet
                            FoundSheetOptions = True
                            R_Value = TolTablePreferences.ReadPasTabAttributes(_CurrentSheet)
                        End If
                        BackgroudSheetName = ""
                        If _CurrentSheet.BackgroundVisible Then
                            BSheet = _CurrentSheet.Background
                            If Not BSheet Is Nothing Then
                                BackgroudSheetName = BSheet.Name
                                FoundBackgroundSheetOptions = TolTablePreferences.HasPasTabAttributes(BSheet)
                                If Not FoundSheetOptions And FoundBackgroundSheetOptions Then
                                    SaveLocation = PasTabSaveLocation.OnBackgroundSheet
                                    R_Value = TolTablePreferences.ReadPasTabAttributes(BSheet)
                                    ' If reading the background fails, the location falls back to
                                    ' NotFound, although FoundBackgroundSheetOptions stays True.
                                    If R_Value Is Nothing Then
                                        SaveLocation = PasTabSaveLocation.NotFound
                                    End If
                                End If
                            End If
                        End If
                End Select
            Catch ex As Exception
                'Nichts
            Finally
                ToolBase.ReleaseCOM(SecInfo)
                ToolBase.ReleaseCOM(BSheet)
            End Try
        End If
        Return R_Value
    End Function

    ''' <summary>
    ''' On a working sheet, the flag chooses the sheet or its visible background. With
    ''' SaveToBackground set and no background visible, nothing is saved. When the cached sheet is
    ''' itself in the background section, it is saved there whatever the flag says. Exceptions are
    ''' swallowed, so a failed save leaves the flag unset.
    ''' </summary>
    Public Sub SavePassTabAttributes(ByVal PasTabAttr As TolTablePreferences, ByVal SaveToBackground As Boolean)
        Dim BSheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        Dim SecInfo As SolidEdgeDraft_VALRETIA.Section = Nothing
        If Not _CurrentSheet Is Nothing Then
            Try
                SecInfo = _CurrentSheet.Section
                Select Case SecInfo.Type
                    Case SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection
                        If Not SaveToBackground Then
                            TolTablePreferences.SavePasTabAttributes(_CurrentSheet, PasTabAttr)
                            FoundSheetOptions = True
                        Else
                            If _CurrentSheet.BackgroundVisible Then
                                BSheet = _CurrentSheet.Background
                                If Not BSheet Is Nothing Then
                                    TolTablePreferences.SavePasTabAttributes(BSheet, PasTabAttr)
                                    FoundBackgroundSheetOptions = True
                                End If
                            End If
                        End If

                    Case SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igBackgroundSection
                        TolTablePreferences.SavePasTabAttributes(_CurrentSheet, PasTabAttr)
                        FoundBackgroundSheetOptions = True
                End Select
            Catch ex As Exception
                'Nichts
            Finally
                ToolBase.ReleaseCOM(SecInfo)
                ToolBase.ReleaseCOM(BSheet)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears only a working-section sheet; any settings on its background sheet are left in place.
    ''' </summary>
    Public Sub ClearWorkingPassTabAttributes()
        Dim SecInfo As SolidEdgeDraft_VALRETIA.Section = Nothing
        If Not _CurrentSheet Is Nothing Then
            Try
                SecInfo = _CurrentSheet.Section
                If SecInfo.Type = SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection Then
                    TolTablePreferences.ClearPasTabAttributes(_CurrentSheet)
                    FoundSheetOptions = False
                End If
            Catch ex As Exception
                'Nichts
            Finally
                ToolBase.ReleaseCOM(SecInfo)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unlike ClearWorkingPassTabAttributes, this ignores the sheet's section and leaves the flags
    ''' untouched; any exception is swallowed.
    ''' </summary>
    Public Sub ClearSheetPassTabAttributes()
        Try
            TolTablePreferences.ClearPasTabAttributes(_CurrentSheet)
        Catch ex As Exception
            'Nichts
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Widens each of the five column widths to at least the measured width of its header text and
    ''' never narrows them. It then sets the line height to the measured height of a test string.
    ''' HeaderTexts needs at least five entries, matched by index 0 to 4 to the width properties in
    ''' the order shown.
    ''' </summary>
    Public Sub CorrectColWidthAndHeight(ByVal TabAttributes As TolTableProperties, ByVal HeaderTexts As List(Of String))
        TabAttributes.BreiteMassWPF = CorrectColWidth(TabAttributes, HeaderTexts(0), TabAttributes.BreiteMassWPF)
        TabAttributes.BreiteAbmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(1), TabAttributes.BreiteAbmassWPF)
        TabAttributes.BreiteHoechstmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(2), TabAttributes.BreiteHoechstmassWPF)
        TabAttributes.BreiteMindestmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(3), TabAttributes.BreiteMindestmassWPF)
        TabAttributes.BreiteGrenzmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(4), TabAttributes.BreiteGrenzmassWPF)
        TabAttributes.LineHeightWPF = CorrectRowHeight(TabAttributes)
    End Sub

    ''' <summary>
    ''' Same widening as CorrectColWidthAndHeight, but the line height is left unchanged.
    ''' </summary>
    Public Sub CorrectColWiths(ByVal PasTabAttr As TolTableProperties, ByVal HeaderTexts As List(Of String))
        PasTabAttr.BreiteMassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(0), PasTabAttr.BreiteMassWPF)
        PasTabAttr.BreiteAbmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(1), PasTabAttr.BreiteAbmassWPF)
        PasTabAttr.BreiteHoechstmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(2), PasTabAttr.BreiteHoechstmassWPF)
        PasTabAttr.BreiteMindestmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(3), PasTabAttr.BreiteMindestmassWPF)
        PasTabAttr.BreiteGrenzmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(4), PasTabAttr.BreiteGrenzmassWPF)
    End Sub

    ''' <summary>
    ''' Copies the preferences into the table helper: heights, language options, layer and group,
    ''' header texts, widths, alignments, visible columns, reference point and header placement.
    ''' Headers come from the tool's own texts when no primary language is set, otherwise from that
    ''' language's file. If that file cannot be loaded, the headers keep their previous text.
    ''' </summary>
    Public Sub PrepareTable(ByVal TabAttributes As TolTableProperties, ByRef TolTabelle As SE_Table)
        Dim lang As NLS
        Dim RC As Integer
        With TolTabelle
            .HeaderHeight = TabAttributes.TablePreferences.CellHeight
            .RowHeight = TabAttributes.TablePreferences.CellHeight
            ' Second header height is the cell height times the second-language scale, e.g. 5 ×
            ' 0.7 = 3.5.
            .SecondHeaderHeight = .HeaderHeight * TabAttributes.TablePreferences.SecondLanguageScale
            .SecondTextScale = TabAttributes.TablePreferences.SecondLanguageScale

            .SecondLanguage = TabAttributes.TablePreferences.SecondLanguageRow
            .UseSecondHeaderLine = Not String.IsNullOrEmpty(TabAttributes.TablePreferences.SecondLanguageRow)
            .DoMultipleLanguages = TabAttributes.TablePreferences.DoMultiLanguage
            .PrimaryLanguage = TabAttributes.TablePreferences.PrimaryLanguage
            ' Split on commas; an empty setting gives a list holding one empty string.
            .SecondaryLanguageList = TabAttributes.TablePreferences.SecondaryLanguages.Split(","c).ToList
            .AllowTableMove = TabAttributes.TablePreferences.AllowTableMove

            .LayerName = TabAttributes.TablePreferences.TableLayerNames
            .GroupName = TabAttributes.TablePreferences.TableGroupNames

            .ColumnCount = 5
            If String.IsNullOrEmpty(.PrimaryLanguage) Then
                For i As Integer = 0 To .ColumnCount - 1
                    .Headers(i).Text = VALRETIATool.ToolNls.GetNLString("Table." & .Headers(i).Key, RC)
                Next
            Else
                lang = GetLanguageNLS(.PrimaryLanguage)
                If Not lang Is Nothing Then
                    For i As Integer = 0 To .ColumnCount - 1
                        .Headers(i).Text = lang.GetNLString("Table." & .Headers(i).Key, RC)
                    Next
                End If
            End If
            ' Second-language header texts are taken from TabAttributes only outside
            ' multi-language mode; otherwise the SecondText values are left as they were.
            If Not .DoMultipleLanguages AndAlso Not String.IsNullOrEmpty(.SecondLanguage) Then
                For i As Integer = 0 To .ColumnCount - 1
                    .Headers(i).SecondText = TabAttributes.TextHeadersSecLang(i)
                Next
            End If

            .Padding = TabAttributes.TablePreferences.RandOffset

            .Font = TabAttributes.TablePreferences.Schriftart
            .FontSize = TabAttributes.TablePreferences.Schriftgrad
            .FontColor = TabAttributes.TablePreferences.Schriftfarbe

            .LineColor = TabAttributes.TablePreferences.LineColor
            .LineWidth = TabAttributes.TablePreferences.LineWidth

            .Headers(0).Width = TabAttributes.TablePreferences.BreiteMass
            .Headers(1).Width = TabAttributes.TablePreferences.BreiteAbmass
            .Headers(2).Width = TabAttributes.TablePreferences.BreiteHoechstmass
            .Headers(3).Width = TabAttributes.TablePreferences.BreiteMindestmass
            .Headers(4).Width = TabAttributes.TablePreferences.BreiteGrenzmass

            .Headers(0).TextHAlign = TabAttributes.TablePreferences.HAlignMass
            .Headers(1).TextHAlign = TabAttributes.TablePreferences.HAlignAbmass
            .Headers(2).TextHAlign = TabAttributes.TablePreferences.HAlignHoechstmass
            .Headers(3).TextHAlign = TabAttributes.TablePreferences.HAlignMindestmass
            .Headers(4).TextHAlign = TabAttributes.TablePreferences.HAlignGrenzmass

            ' Column 0 is never switched here; the form picks which of columns 1 to 4 show. For
            ' example, TolerancesLimits shows 1 and 4. A form not listed leaves every Show flag as
            ' it was.
            Select Case TabAttributes.TablePreferences.TabellenForm
                Case TolTablePreferences.TableForm.Tolerances
                    .Headers(1).Show = True
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = False
                Case TolTablePreferences.TableForm.Limits
                    .Headers(1).Show = False
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = True
                Case TolTablePreferences.TableForm.TolerancesLimits
                    .Headers(1).Show = True
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = True
                Case TolTablePreferences.TableForm.ToleranceUpperLower
                    .Headers(1).Show = True
                    .Headers(2).Show = True
                    .Headers(3).Show = True
                    .Headers(4).Show = False
                Case TolTablePreferences.TableForm.UpperLower
                    .Headers(1).Show = False
                    .Headers(2).Show = True
                    .Headers(3).Show = True
                    .Headers(4).Show = False
            End Select

            .ReferencePointPosition = ConvertTableReferencePoint(TabAttributes.SelectPosWPF)
            If TabAttributes.TablePreferences.ColumnHeaderAtTop Then
                .HeaderDisplay = SE_Table.HeaderDisplayType.HeaderTop
            Else
                .HeaderDisplay = SE_Table.HeaderDisplayType.HeaderBottom
            End If
            If Not String.IsNullOrEmpty(TabAttributes.TablePreferences.SecondLanguageRow) Then
                .UseSecondHeaderLine = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Maps each corner of the preference enum to the same-named corner of the table enum.
    ''' </summary>
    Public Function ConvertTableReferencePoint(ByVal Position As TolTablePreferences.TablePosition) As SE_Table.ETablePosition
        If Position = TolTablePreferences.TablePosition.TopLeft Then
            Return SE_Table.ETablePosition.TopLeft
        ElseIf Position = TolTablePreferences.TablePosition.TopRight Then
            Return SE_Table.ETablePosition.TopRight
        ElseIf Position = TolTablePreferences.TablePosition.BottomLeft Then
            Return SE_Table.ETablePosition.BottomLeft
        ElseIf Position = TolTablePreferences.TablePosition.BottomRight Then
            Return SE_Table.ETablePosition.BottomRight
        End If
    End Function

    ''' <summary>
    ''' Applies shared settings before the loop: the class table file from the application's global
    ''' parameter, rounding, and trailing zeros. Every info object built in the loop therefore uses
    ''' the same values. OnlyClasses keeps dimensions with a class, TolerancesAndClasses keeps those
    ''' with either a tolerance or a class, and OnlyTolerances keeps toleranced ones. Under both
    ''' class filters, a hole/shaft class adds a second entry read in OnlyHoleShaftClasses mode, so
    ''' one dimension can give two rows.
    ''' </summary>
    Private Function GetDimData(ByVal TCmd As CommandHandler, ByRef ThisSheet As SolidEdgeDraft_VALRETIA.Sheet,
                                ByVal TabAttributes As TolTablePreferences, ByVal DimFilter As TolTablePreferences.DimFilterConstants) As DimTolList

        Dim DimClassFile As Object
        Dim R_Value As New DimTolList
        Dim DimCount As Integer = 0
        Dim DimInfo As SEDimTolInfoEx
        Dim Dim1 As SolidEdgeFrameworkSupport_VALRETIA.Dimension
        Dim ColDimensions As SolidEdgeFrameworkSupport_VALRETIA.Dimensions = Nothing

        ' If the dimensions cannot be read, the count stays 0 and an empty list is returned,
        ' though the shared settings below are still applied.
        Try
            ColDimensions = ThisSheet.Dimensions
            DimCount = ColDimensions.Count
        Catch ex As Exception
            DimCount = 0
        End Try

        DimClassFile = Nothing
        VALRETIATool.SEApplication.GetGlobalParameter(SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants.appGlobalParameterClassTable, DimClassFile)
        VALRETIA.SolidEdge.Basic.SEDimTolInfo.SEClassesFile = DimClassFile.ToString
        SEDimTolInfo.ProcessUnitTolerances = True
        SEDimInfo.ValueDecimals = TabAttributes.RundenMass
        SEDimTolInfo.ToleranceDecimals = TabAttributes.RundenToleranz
        SEDimTolInfo.LimitDecimals = TabAttributes.RundenGrenze
        SEDimInfo.ShowTrailingZeros = True

        Dim ErrNr As Integer
        Dim ErrText As String = VALRETIATool.ToolNls.GetNLString("MessageText.ConvertErrorDim", ErrNr)
        Dim ErrMsg As New System.Text.StringBuilder

        Dim1 = Nothing
        ' The dimensions collection is indexed from 1 up to Count.
        For i As Integer = 1 To DimCount
            Dim1 = ColDimensions.Item(i)

            DimInfo = New SEDimTolInfoEx(Dim1, True, SEDimTolInfo.ToleranceClassReadMode.AllowValueAndTextName)
            Select Case DimFilter
                Case TolTablePreferences.DimFilterConstants.OnlyClasses
                    If Not DimInfo.HasClass Then
                        Continue For
                    End If
                    R_Value.Add(DimInfo)
                    If Not DimInfo Is Nothing AndAlso DimInfo.HasHoleShaftClass Then
                        DimInfo = New SEDimTolInfoEx(Dim1, True, SEDimTolInfo.ToleranceClassReadMode.OnlyHoleShaftClasses)
                        R_Value.Add(DimInfo)
                    End If
                Case TolTablePreferences.DimFilterConstants.TolerancesAndClasses
                    If Not (DimInfo.HasTolerance Or DimInfo.HasClass) Then
                        Continue For
                    End If
                    R_Value.Add(DimInfo)
                    If Not DimInfo Is Nothing AndAlso DimInfo.HasHoleShaftClass Then
                        DimInfo = New SEDimTolInfoEx(Dim1, True, SEDimTolInfo.ToleranceClassReadMode.OnlyHoleShaftClasses)
                        R_Value.Add(DimInfo)
                    End If
                Case TolTablePreferences.DimFilterConstants.OnlyTolerances
                    If Not DimInfo.HasTolerance Then
                        Continue For
                    End If
                    R_Value.Add(DimInfo)
            End Select
        Next
        Return R_Value
    End Function

    ''' <summary>
    ''' With auto align on, AutoDoc finds the start from the table's height for DimCount rows and
    ''' its width. Otherwise the margins are measured from the sheet edges. Left and bottom margins
    ''' are used directly, and right and top margins are subtracted from the sheet width and height.
    ''' Example: BottomRight on a sheet 420 wide, with RightB 10 and BottomR 10, gives a start of
    ''' (410, 10). A position not listed leaves the start at (0, 0).
    ''' </summary>
    Private Sub CalculateTablePosition(ByVal TCmd As CommandHandler, ByRef ThisSheet As SolidEdgeDraft_VALRETIA.Sheet,
                                       ByVal TabAttributes As TolTableProperties, ByVal DimCount As Integer)

        Dim StartX As Double
        Dim StartY As Double
        Dim AutoDockX As Double
        Dim AutoDockY As Double
        Dim SSetup As SolidEdgeDraft_VALRETIA.SheetSetup

        If TabAttributes.TablePreferences.AutoAlign = True Then
            AutoDockX = 0.0#
            AutoDockY = 0.0#
            AutoDoc.GetAutoDockPosition(ThisSheet, TabAttributes, StartX, StartY,
                                        TCmd.SETable.Height(DimCount), TCmd.SETable.Width)
        Else
            SSetup = ThisSheet.SheetSetup
            Select Case TabAttributes.SelectPosWPF
                Case TolTablePreferences.TablePosition.BottomLeft
                    StartX = TabAttributes.TablePreferences.LeftB
                    StartY = TabAttributes.TablePreferences.BottomL
                Case TolTablePreferences.TablePosition.TopLeft
                    StartX = TabAttributes.TablePreferences.LeftT
                    ' Top positions measure down from the sheet height to the top edge of the table.
                    ' For a sheet height of 297 and TopL 10, StartY is 297 - 10 = 287.
                    StartY = SSetup.SheetHeight - TabAttributes.TablePreferences.TopL
                Case TolTablePreferences.TablePosition.TopRight
                    StartX = SSetup.SheetWidth - TabAttributes.TablePreferences.RightT
                    StartY = SSetup.SheetHeight - TabAttributes.TablePreferences.TopR
                Case TolTablePreferences.TablePosition.BottomRight
                    StartX = SSetup.SheetWidth - TabAttributes.TablePreferences.RightB
                    StartY = TabAttributes.TablePreferences.BottomR
            End Select
            ToolBase.ReleaseCOM(SSetup)
        End If
        TCmd.SETable.StartX = StartX
        TCmd.SETable.StartY = StartY
    End Sub

    ''' <summary>
    ''' Clears all rows, then adds one row per list entry at the helper's row height. SortAscending
    ''' and the table corner together choose the order. With sorting on, top corners add entries in
    ''' list order and bottom corners in reverse. With sorting off it is the other way round. For
    ''' example, SortAscending with BottomLeft adds the last entry first.
    ''' </summary>
    Private Sub FillTolerancesToTable(ByVal DimList As DimTolList, ByVal TolTabelle As SE_Table, ByVal TabAttributes As TolTableProperties)
        Dim DoAscending As Boolean
        Dim row As SE_Table.RowInfo

        TolTabelle.ClearRows()
        If TabAttributes.TablePreferences.SortAscending Then
            If TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopLeft Or
                TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopRight Then
                DoAscending = True
            Else
                DoAscending = False
            End If
        Else
            If TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopLeft Or
                TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopRight Then
                DoAscending = False
            Else
                DoAscending = True
            End If
        End If
        If DoAscending Then
            For ListIndex As Integer = 0 To DimList.TolList.Count - 1
                row = TolTabelle.AddRow
                row.Height = TolTabelle.RowHeight
                FillRow(row, DimList.TolList.Values(ListIndex), TabAttributes.UseSEValueDisplayWPF)
            Next
        Else
            For ListIndex As Integer = DimList.TolList.Count - 1 To 0 Step -1
                row = TolTabelle.AddRow
                row.Height = TolTabelle.RowHeight
                FillRow(row, DimList.TolList.Values(ListIndex), TabAttributes.UseSEValueDisplayWPF)
            Next
        End If
    End Sub

    ''' <summary>
    ''' All five cells are filled whatever columns are shown, so changing the table form needs no
    ''' refill. Column 0 is the value and class joined by a space; UseSEValueDisplay picks the value
    ''' as Solid Edge shows it instead of the formatted string. Columns 1 and 4 hold the upper and
    ''' lower values on two lines and are marked half.
    ''' </summary>
    Private Sub FillRow(ByVal row As SE_Table.RowInfo, ByVal DInfo As SEDimTolInfo, ByVal UseSEValueDisplay As Boolean)
        With DInfo
            If UseSEValueDisplay Then
                row.RowCells(0).Text = .DimValueDisplayed & " " & .Class
            Else
                row.RowCells(0).Text = .DimValueString & " " & .Class
            End If
            row.RowCells(1).Text = .UpperTolString & ControlChars.Lf & .LowerTolString
            row.RowCells(1).IsHalf = True
            row.RowCells(2).Text = .UpperLimitString
            row.RowCells(3).Text = .LowerLimitString
            row.RowCells(4).Text = .UpperLimitString & ControlChars.Lf & .LowerLimitString
            row.RowCells(4).IsHalf = True
        End With
    End Sub

    ''' <summary>
    ''' Pads the header with one space on each side before measuring, then returns the larger of the
    ''' measured width and the current width. Example: a measured width of 18 against 15 gives 18.
    ''' </summary>
    Private Function CorrectColWidth(ByVal TabAttributes As TolTableProperties, ByVal TestText As String, ByVal TestValue As Double) As Double
        Dim BBoxWidth As Double, BBoxHeight As Double
        GetMinimumTextBoxSize(TabAttributes, " " & TestText & " ", TabAttributes.TablePreferences.Schriftart,
                              TabAttributes.TablePreferences.Schriftgrad, BBoxWidth, BBoxHeight)
        If BBoxWidth > TestValue Then
            Return BBoxWidth
        Else
            Return TestValue
        End If
    End Function

    ''' <summary>
    ''' Row height is the measured height of "MM" in the table font, including the border offset on
    ''' both sides.
    ''' </summary>
    Public Function CorrectRowHeight(ByVal TabAttributes As TolTableProperties) As Double
        Dim BBoxWidth As Double, BBoxHeight As Double
        GetMinimumTextBoxSize(TabAttributes, "MM", TabAttributes.TablePreferences.Schriftart,
                              TabAttributes.TablePreferences.Schriftgrad, BBoxWidth, BBoxHeight)
        Return BBoxHeight
    End Function

    ''' <summary>
    ''' Measures text by adding a temporary text box at the origin of the current sheet. It sets the
    ''' font, size, border offset and text, reads the box size plus twice the offset, then deletes
    ''' the box. Example: width 12 with offset 1 gives 14. With no sheet or on failure, the outputs
    ''' keep the callers' values (0), so CorrectColWidth keeps the old width and CorrectRowHeight
    ''' returns 0.
    ''' </summary>
    Private Sub GetMinimumTextBoxSize(ByVal TabAttributes As TolTableProperties, ByVal TestText As String,
                                      ByVal Schriftart As String, ByVal Schriftgrad As Double,
                                      ByRef BoxWidth As Double, ByRef BoxHeight As Double)
        If _CurrentSheet Is Nothing Then
            Return
        End If
        Dim TBoxes As SolidEdgeFrameworkSupport_VALRETIA.TextBoxes = Nothing
        Dim TextB As SolidEdgeFrameworkSupport_VALRETIA.TextBox = Nothing
        Dim TEdit As SolidEdgeFrameworkSupport_VALRETIA.TextEdit = Nothing
        Try
            TBoxes = _CurrentSheet.TextBoxes
            TextB = TBoxes.Add(0.0#, 0.0#, 0.0#)
            TEdit = TextB.Edit
            TEdit.Font = Schriftart
            TEdit.TextSize = Schriftgrad
            TextB.BorderOffset = TabAttributes.TablePreferences.RandOffset
            TextB.Text = TestText
            TextB.PlacementType = SolidEdgeFrameworkSupport_VALRETIA.TextPlacementTypeConstants.igLeftBottom
            BoxWidth = TextB.Width + (2 * TextB.BorderOffset)
            BoxHeight = TextB.Height + (2 * TextB.BorderOffset)
            ' Cleared after release so the Finally block only releases the objects the Try block
            ' did not.
            ToolBase.ReleaseCOM(TEdit)
            TEdit = Nothing
            TextB.Delete()
            TextB = Nothing
        Catch ex As Exception

        Finally
            ToolBase.ReleaseCOM(TEdit)
            ToolBase.ReleaseCOM(TextB)
            ToolBase.ReleaseCOM(TBoxes)
        End Try
    End Sub

    ''' <summary>
    ''' Formats in the draft's current distance unit, which InitObjects switched; if that fails, it
    ''' falls back to the plain Double text.
    ''' </summary>
    Public Function FormatLength(ByVal Value As Double) As String
        Dim value1 As String
        Try
            value1 = _UOMmm.FormatUnit(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Value).ToString
        Catch ex As Exception
            value1 = Value.ToString()
        End Try
        Return value1
    End Function

    ''' <summary>
    ''' Any failure returns 0, so an unparsable text cannot be told apart from a real zero.
    ''' </summary>
    Public Function ParseLength(ByVal Text As String) As Double
        Dim Value As Double
        Try
            Value = 0.0#
            Value = _UOMmm.ParseUnit(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Text)
            Return Value
        Catch ex As Exception
            Return 0.0#
        End Try
    End Function

    ''' <summary>
    ''' Loads the ClsTab language texts for the given language from the application's language
    ''' source. It returns Nothing for an empty language or when the loader reports an error, and
    ''' PrepareTable then leaves the headers as they are.
    ''' </summary>
    Private Function GetLanguageNLS(ByVal lang As String) As NLS
        If String.IsNullOrEmpty(lang) Then
            Return Nothing
        End If
        Dim ls As String = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        Dim LangNls As New NLS("ClsTab", lang, ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath))
        If LangNls.LastError <> "" Then
            Return Nothing
        End If
        Return LangNls
    End Function

End Module
