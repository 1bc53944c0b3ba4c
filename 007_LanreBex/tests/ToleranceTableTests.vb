Imports System.IO
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports LanreBex
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The Tolerance Table tool (ClsTab) called as the add-in (012) calls it once the licence check has passed: the info
' object, InitializeToolEx with the stand-in Solid Edge 110 and a global path, the command table, StartCommand with
' the active draft; Solid Edge then ends a run-and-terminate command (Terminate after Activate).
Public Class ToleranceTableTests
    Implements IDisposable

    Private Const DETAIL_ENV As String = "{08244193-b78d-11d2-9216-00c04f79be98}"
    ''' <summary>
    ''' Folder of the entry assembly; its Preferences\ClsTab.xml is copied for each test.
    ''' </summary>
    Private Shared ReadOnly SETools As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
    ''' <summary>
    ''' A new folder per test instance, used as the tool's global path and deleted in Dispose.
    ''' </summary>
    Private ReadOnly _global As String = Path.Combine(Path.GetTempPath(), "clstab_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _closer As New SEHost.DialogCloser()
    ''' <summary>
    ''' Version 110 is the one GetToolSEVersion reports. An application of 109 is refused in
    ''' WrongVersionMissingPreferencesAndNoDocumentAreRefused.
    ''' </summary>
    Private ReadOnly _app As New Application(110)
    Private ReadOnly _doc As New DraftDocument
    Private ReadOnly _background As Sheet
    Private ReadOnly _sheet As Sheet
    Private ReadOnly _tool As New VALRETIATool

    ''' <summary>
    ''' Only the preferences file and the sheets are prepared here. Tests call Init themselves so
    ''' they can pass another application or remove the file first.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_global)
        File.Copy(Path.Combine(SETools, "Preferences", "ClsTab.xml"), Path.Combine(_global, "ClsTab.xml"))
        _app.Documents.AddDocument(_doc)
        ' A background-section sheet, linked to the working sheet below and visible, so settings
        ' and the frame can live on it.
        _background = _doc.AddSheet("Background1", SheetSectionTypeConstants.igBackgroundSection)
        _sheet = _doc.AddSheet("Sheet1")
        _sheet.Background = _background
        _sheet.BackgroundVisible = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _tool.TerminateTool()
        _closer.Dispose()
        Directory.Delete(_global, True)
    End Sub

    ''' <summary>
    ''' The language is set to en-US on a new info object and handed to the tool. App defaults to
    ''' the fixture's application.
    ''' </summary>
    Private Function Init(Optional ByVal App As Application = Nothing) As Boolean
        Dim info As New VALRETIAToolInfo
        info.GetLanguage()
        info.SetLanguage("en-US")
        Return _tool.InitializeToolEx(info.GetLanguage(), If(App, _app), _global)
    End Function

    ''' <summary>Starts a command on the active document; a run-and-terminate command then ends as in Solid Edge.</summary>
    Private Sub Run(ByVal CmdIndex As Short)
        ' The document is passed as Object. A command with Flags 1 is then ended by setting Done,
        ' which triggers its Terminate as Solid Edge would after Activate.
        _tool.StartCommand(CmdIndex, CObj(_app.ActiveDocument))
        If _app.ActiveCommand IsNot Nothing AndAlso _app.ActiveCommand.Flags = 1 Then _app.ActiveCommand.Done = True
    End Sub

    Private Function Table(ByVal s As Sheet) As Group
        ' Nothing when the sheet has no table group. SingleOrDefault throws if two groups carry
        ' the name.
        Return s.Groups.OfType(Of Group).SingleOrDefault(Function(g) g.UserDefinedName = "ToleranceTable")
    End Function

    Private Function Texts(ByVal g As Group) As List(Of String)
        Return g.TextBoxes.OfType(Of TextBox).Select(Function(t) t.Text).ToList()
    End Function

    Private Function Stored(ByVal s As Sheet) As String
        ' The sheet's table settings are the XML text of attribute TolTableAttr in list
        ' PBUSETools; after deletion it reads "".
        Dim attrs As New VALRETIA.SolidEdge.Model.SEAttributes With {.AttributeListName = "PBUSETools"}
        Return attrs.GetAttributeByName(s, "TolTableAttr")
    End Function

    Private Function AddDim(ByVal Value As Double, Optional ByVal Upper As String = "", Optional ByVal Lower As String = "", Optional ByVal Symbol As String = "") As Dimension
        ' Values are in metres; the table shows millimetres, for example 0.025 becomes "25".
        Dim d As New Dimension With {.Value = Value, .PrimaryUpperTolerance = Upper, .PrimaryLowerTolerance = Lower, .PrimaryToleranceSymbol = Symbol}
        _sheet.Dimensions.Add(d)
        Return d
    End Function

    ''' <summary>A drawing frame on the background, the fit classes H7 and g6 in the class table of Solid Edge, and
    ''' dimensions: a hole/shaft fit, a fit, one without tolerance, a toleranced one and the fit once more.</summary>
    Private Sub Drawing()
        ' Four lines forming the frame from (0.01, 0.01) to (0.41, 0.287); the table's top is
        ' aligned with y 0.287.
        _background.Lines2d.AddBy2Points(0.01, 0.01, 0.41, 0.01)
        _background.Lines2d.AddBy2Points(0.41, 0.01, 0.41, 0.287)
        _background.Lines2d.AddBy2Points(0.41, 0.287, 0.01, 0.287)
        _background.Lines2d.AddBy2Points(0.01, 0.287, 0.01, 0.01)
        Dim classes As String = Path.Combine(_global, "classes.txt")
        ' Limits in micrometres per class and size range. Trace: 60 H7 falls in 50–80 and gives
        ' +0.030/0, 60 g6 gives -0.010/-0.029, and 40 H7 in 30–50 gives +0.025/0.
        File.WriteAllLines(classes, {"; class;over;up to;upper;lower (um)", "H7;30;50;25;0", "H7;50;80;30;0", "g6;50;80;-10;-29"})
        ' Points Solid Edge's class table at the file, from which the tool reads the fit limits.
        _app.SetGlobalParameter(ApplicationGlobalConstants.appGlobalParameterClassTable, classes)
        ' The fit H7/g6 produces two rows, "60 H7" and "60 g6". The untoleranced 0.01 produces
        ' none, and the repeated 40 H7 only one.
        AddDim(0.06, Symbol:="H7/g6")
        AddDim(0.04, Symbol:="H7")
        AddDim(0.01)
        AddDim(0.025, "+0.1", "-0.05")
        AddDim(0.04, Symbol:="H7")
    End Sub

    Private Sub AssertTopLeft(ByVal t As TextBox, ByVal x As Double, ByVal y As Double)
        ' Positions are compared to nine decimal places.
        Assert.Equal(x, t.X, 9)
        Assert.Equal(y, t.Y, 9)
    End Sub

    <Fact>
    Public Sub ToolInfoCommandTableAndActivationAsTheAddinReadsThem()
        Dim info As New VALRETIAToolInfo
        info.SetLanguage("en-US")
        Assert.Equal("en-US", info.GetLanguage())
        Assert.Equal({"ClsTab", "Tolerance Table", "{E09F1CA6-8902-413e-A2F4-EEC3C46D4392}"}, {info.GetToolShortName(), info.GetToolName(), info.GetToolKey()})
        Assert.Equal({4, 110}, {info.GetToolIndex(), info.GetToolSEVersion()})
        info.SetLanguage("de-DE")
        Assert.Equal("Toleranztabelle", info.GetToolName())

        Assert.True(Init())
        Assert.Equal(3, _tool.GetCommandCount())
        Assert.Equal({"Tolerance table", "Table settings", "Delete table"}, {_tool.GetCommandText(0), _tool.GetCommandText(1), _tool.GetCommandText(2)})
        Assert.Equal("ClsTab_Refresh.png", _tool.GetCommandIconFile(0))
        ' All three commands belong to the detail environment.
        Assert.Equal({0, 1, 2}, _tool.GetEnvironmentCommands(DETAIL_ENV))
        Assert.Null(_tool.GetEnvironmentCommands("{26618395-09d6-11d1-ba07-080036230602}"))
        ' On a working sheet every command is enabled.
        Assert.Equal({1, 1, 1}, {_tool.GetUpdatedUICommand(0), _tool.GetUpdatedUICommand(1), _tool.GetUpdatedUICommand(2)})
        ' On a background sheet only Delete is offered; a part document offers nothing.
        _doc.ActiveSheet = _background
        Assert.Equal({0, 0, 1}, {_tool.GetUpdatedUICommand(0), _tool.GetUpdatedUICommand(1), _tool.GetUpdatedUICommand(2)})
        _app.Documents.AddDocument(New SolidEdgePart_VALRETIA.PartDocument())
        ' With a part document active, even Delete is disabled.
        Assert.Equal(0, _tool.GetUpdatedUICommand(2))

        ' The header translations are stored in the global path for the tables in several languages.
        Dim translations As String = File.ReadAllText(Path.Combine(_global, "Translations.xml"))
        Assert.Contains("CLSTAB_HEADERS", translations)
        Assert.Contains("Passmaß", translations)
        Assert.Contains("Deviation", translations)
        ' Arguments are key, language and the text returned when no translation exists.
        Assert.Equal("Intern", New LangTranslations(Path.Combine(_global, "Translations.xml")).GetTranslation("INTERN", "DE", "INTERN"))
    End Sub

    <Fact>
    Public Sub AnEmptySheetGetsTheHeaderAndItsSettingsOnTheSheet()
        Assert.True(Init())
        ' On an empty sheet only the header row is drawn. Under the default settings its texts are
        ' German although the tool runs in en-US.
        Run(0)
        Dim g As Group = Table(_sheet)
        Assert.Equal({"Passmaß", "Abmaß"}, Texts(g))
        ' The group holds the sheet's own text boxes, not copies.
        Assert.Same(g.TextBoxes.Item(1), _sheet.TextBoxes.Item(1))
        ' Settings are stored in the current format, TolTableProperties1.
        Assert.StartsWith("<?xml", Stored(_sheet))
        Assert.Contains("<TolTableProperties1", Stored(_sheet))
        ' The drawing unit is set back when Solid Edge ends the command.
        Assert.Equal(1, _doc.UnitsOfMeasure.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units)
        Assert.Null(_app.ActiveCommand)
    End Sub

    <Fact>
    Public Sub InsertsTheTableOfTolerancedAndFitDimensionsInsideTheFrame()
        Drawing()
        ' A note in the upper left corner of the frame: the table is placed right of it.
        _background.TextBoxes.Add(New TextBox With {.X = 0.01, .Y = 0.287, .Width = 0.05, .Height = 0.02})
        Assert.True(Init())
        Run(0)
        Dim g As Group = Table(_sheet)
        Assert.Equal({"Passmaß", "Abmaß",
                      "25", "+0.100" & vbLf & "-0.050",
                      "40 H7", "+0.025" & vbLf & "0",
                      "60 g6", "-0.010" & vbLf & "-0.029",
                      "60 H7", "+0.030" & vbLf & "0"}, Texts(g).Select(Function(t) t.Trim()))
        ' Second column at 0.084, making the first column 0.024 wide.
        AssertTopLeft(g.TextBoxes.Item(1), 0.06, 0.287)
        AssertTopLeft(g.TextBoxes.Item(2), 0.084, 0.287)
        ' Rows hang below the header by the row height 0.00573.
        AssertTopLeft(g.TextBoxes.Item(3), 0.06, 0.287 - 0.00573)
        Assert.Equal(0.00573, g.TextBoxes.Item(3).Height, 9)
        Assert.Equal(TextBorderTypeConstants.igTextBorderTypeRectangular, g.TextBoxes.Item(3).BorderType)
        ' The two-line deviation cell uses half the text size, 0.00175.
        Assert.Equal(0.0035 / 2, g.TextBoxes.Item(4).Edit.TextSize, 9)
        ' 2 headers plus 4 rows of 2 cells.
        Assert.Equal(10, _sheet.TextBoxes.Count)
    End Sub

    <Fact>
    Public Sub RefreshRedrawsTheChangedValuesWhereTheTableWasMovedTo()
        Drawing()
        ' A further toleranced dimension whose upper tolerance is changed after the first run.
        Dim d As Dimension = AddDim(0.03, "+0.2", "0")
        Assert.True(Init())
        Run(0)
        For Each t As TextBox In Table(_sheet).TextBoxes
            ' The table is moved 0.1 to the right; the refresh keeps it there.
            t.X += 0.1
        Next
        d.PrimaryUpperTolerance = "+0.3"
        ' Removes the H7/g6 fit, so both 60 rows disappear.
        _sheet.Dimensions.Remove(_sheet.Dimensions.Item(1))
        Run(0)
        Dim g As Group = Table(_sheet)
        Assert.Equal({"Passmaß", "Abmaß", "25", "+0.100" & vbLf & "-0.050", "30", "+0.300" & vbLf & "0", "40 H7", "+0.025" & vbLf & "0"},
                     Texts(g).Select(Function(t) t.Trim()))
        ' Frame left 0.01 plus the 0.1 move.
        AssertTopLeft(g.TextBoxes.Item(1), 0.11, 0.287)
        ' The old text boxes are replaced: 2 headers plus 3 rows of 2.
        Assert.Equal(8, _sheet.TextBoxes.Count)
    End Sub

    <Fact>
    Public Sub SettingsOfTheBackgroundSheetAreUsedAndStoredOnTheSheet()
        Drawing()
        ' With AutoAlign False the sheet edges are used, not the frame. OnlyTolerances drops the
        ' fit rows, and PrimaryLanguage "" takes the headers from the tool's texts.
        Dim prefs As New TolTablePreferences With {.TabellenForm = TolTablePreferences.TableForm.Limits, .AutoAlign = False,
            .SelectPos = TolTablePreferences.TablePosition.TopRight, .RightT = 0.02, .TopR = 0.03, .PrimaryLanguage = "",
            .Filter = TolTablePreferences.DimFilterConstants.OnlyTolerances}
        ' The settings go to the background sheet; the working sheet has none and uses them.
        TolTablePreferences.SavePasTabAttributes(_background, prefs)
        Assert.True(Init())
        Run(0)
        Dim g As Group = Table(_sheet)
        ' Right to left from the chosen corner: the limits, then the value; the headers come from the tool's texts.
        Assert.Equal({"Limits", "Dimension", "25.100" & vbLf & "24.950", "25"}, Texts(g).Select(Function(t) t.Trim()))
        ' Sheet width 0.42 minus RightT 0.02 minus the 0.025 column width; top 0.297 minus TopR
        ' 0.03. The limits are 25 + 0.1 and 25 - 0.05.
        AssertTopLeft(g.TextBoxes.Item(1), 0.42 - 0.02 - 0.025, 0.297 - 0.03)
        AssertTopLeft(g.TextBoxes.Item(2), 0.42 - 0.02 - 0.025 - 0.024, 0.297 - 0.03)
        Assert.Contains("<TabellenForm>Limits</TabellenForm>", Stored(_sheet))
    End Sub

    <Fact>
    Public Sub TheSecondHeaderLineIsInTheChosenLanguage()
        ' Each header column then gets three boxes: the German text, the English one and an empty
        ' one.
        TolTablePreferences.SavePasTabAttributes(_sheet, New TolTablePreferences With {.SecondLanguageRow = "en-US"})
        Assert.True(Init())
        Run(0)
        Assert.Equal({"Passmaß", "Dimension", "", "Abmaß", "Deviation", ""}, Texts(Table(_sheet)))
    End Sub

    <Fact>
    Public Sub SettingsInTheOldFormatAreUpgraded()
        AddDim(0.025, "+0.1", "-0.05")
        Dim attrs As New VALRETIA.SolidEdge.Model.SEAttributes With {.AttributeListName = "PBUSETools"}
        ' The previous format named TolTableProperties with LineHeight.
        attrs.SetAttributeByName(_sheet, "TolTableAttr", "<TolTableProperties><TabellenForm>TolerancesLimits</TabellenForm><LineHeight>0.008</LineHeight>" &
                                 "<AutoAlign>false</AutoAlign><SelectPos>BottomLeft</SelectPos><LeftB>0.02</LeftB><BottomL>0.03</BottomL></TolTableProperties>")
        Assert.True(Init())
        Run(0)
        Dim g As Group = Table(_sheet)
        ' Bottom left: the row first, the header above it, each 8 mm high.
        Assert.Equal({"25", "+0.100" & vbLf & "-0.050", "25.100" & vbLf & "24.950", "Passmaß", "Abmaß", "Grenzmaß"}, Texts(g).Select(Function(t) t.Trim()))
        ' The first row's top is BottomL 0.03 plus the 0.008 row height, at LeftB 0.02.
        AssertTopLeft(g.TextBoxes.Item(1), 0.02, 0.03 + 0.008)
        Assert.Equal(0.008, g.TextBoxes.Item(1).Height, 9)
        Assert.Contains("<TolTableProperties1", Stored(_sheet))
        ' The old LineHeight is carried over as CellHeight.
        Assert.Contains("<CellHeight>0.008</CellHeight>", Stored(_sheet))
    End Sub

    <Fact>
    Public Sub TheDialogsJobsThroughTheTableLogic()
        ' frmMain hosts WPF, which does not run here; its buttons call these.
        Drawing()
        Assert.True(Init())
        ' InitObjects must run before the other TolTabelle calls; ReleaseObjects ends the test.
        Dim handler As New CommandHandler(VALRETIATool.MyCommands) With {.SETable = New SE_Table}
        TolTabelle.InitObjects(handler)
        Dim props As New TolTableProperties(VALRETIATool.ToolOptions.GlobalConfig) With {.TabellenFormWPF = TolTablePreferences.TableForm.TolerancesLimits}
        ' Redraw: widths and row height fitted to the texts, the table at its calculated place.
        TolTabelle.CorrectColWidthAndHeight(props, handler.SETable.HeaderTexts)
        TolTabelle.PositionOption = TolTableProperties.TablePositionOption.CalculatedPosition
        TolTabelle.PasTab_Zeichnen(handler, props, Nothing)
        Assert.Equal({"Passmaß", "Abmaß", "Grenzmaß"}, Texts(Table(_sheet)).Take(3))
        Assert.Equal(0.0035, Table(_sheet).TextBoxes.Item(4).Height, 9)
        ' Save to the background sheet, then delete the table with its settings on the sheet.
        TolTabelle.SavePassTabAttributes(props.TablePreferences, True)
        TolTabelle.SavePassTabAttributes(props.TablePreferences, False)
        TolTabelle.Delete_PasTab(handler)
        TolTabelle.ClearWorkingPassTabAttributes()
        Assert.Null(Table(_sheet))
        Assert.Equal("", Stored(_sheet))
        Assert.Contains("<TabellenForm>TolerancesLimits</TabellenForm>", Stored(_background))
        ' The user's own copy of the preferences.
        VALRETIATool.ToolOptions.SaveToUserUpgradePath(props.TablePreferences, props.TablePreferences.FilePrefsVersion)
        Dim userCopy As String = Path.Combine(VALRETIATool.ToolOptions.GlobalPrefsUserPath, VALRETIATool.ToolOptions.GlobalConfigFilename)
        Assert.Contains("<TabellenForm>TolerancesLimits</TabellenForm>", File.ReadAllText(userCopy))
        TolTabelle.ReleaseObjects()
    End Sub

    <Fact>
    Public Sub WrongVersionMissingPreferencesAndNoDocumentAreRefused()
        ' Another major version of Solid Edge: the commands stay locked.
        Assert.False(Init(New Application(109)))
        Assert.Equal(0, _tool.GetUpdatedUICommand(0))
        _tool.StartCommand(0, CObj(_doc))
        Assert.Null(_app.ActiveCommand)
        ' No global preferences: a message names the file and the commands stay locked.
        File.Delete(Path.Combine(_global, "ClsTab.xml"))
        Assert.False(Init())
        ' The message names the missing file, and Delete is disabled too.
        Assert.StartsWith("ClsTab: The global preferences of the tolerance table cannot be read:", _closer.Shown.Single())
        Assert.Contains(Path.Combine(_global, "ClsTab.xml"), _closer.Shown.Single())
        Assert.Equal(0, _tool.GetUpdatedUICommand(2))
        ' With preferences but without a document.
        File.Copy(Path.Combine(SETools, "Preferences", "ClsTab.xml"), Path.Combine(_global, "ClsTab.xml"))
        Assert.True(Init())
        _tool.StartCommand(0, Nothing)
        ' The message prefix is mapped to "Tolerance Table: " so either prefix passes.
        Assert.Equal("Tolerance Table: Keine Referenz auf SE Dokument", _closer.Shown.Last().Replace("LanreBex: ", "Tolerance Table: "))
        Assert.Null(_app.ActiveCommand)
    End Sub

    <Fact>
    Public Sub EraseRemovesTheTableAndItsSettings()
        Assert.True(Init())
        Run(0)
        ' Delete removes the group, its text boxes and the stored settings, then updates the
        ' window once.
        Run(2)
        Assert.Null(Table(_sheet))
        Assert.Equal(0, _sheet.TextBoxes.Count)
        Assert.Equal("", Stored(_sheet))
        Assert.Equal(1, CType(_app.ActiveWindow, Window).UpdateCount)
    End Sub

    <Fact>
    Public Sub OnABackgroundSheetNoTableIsDrawnAndEraseOnlyClearsItsSettings()
        Assert.True(Init())
        TolTablePreferences.SavePasTabAttributes(_background, New TolTablePreferences)
        _doc.ActiveSheet = _background
        ' On a background sheet no table is drawn; Delete only clears the stored settings.
        Run(0)
        Assert.Null(Table(_background))
        Run(2)
        Assert.Equal("", Stored(_background))
    End Sub

End Class
