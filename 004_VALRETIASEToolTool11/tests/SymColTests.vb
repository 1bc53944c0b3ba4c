Imports System.IO
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeConstants_VALRETIA
Imports VALRETIA.Framework.Config
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The tool called as the add-in (012) calls it once the licence check has passed. Its command steps
' (ToolBehavior_GenSymbList) hold the WPF dialog, which Mono cannot load; the jobs behind them (drawing,
' model data, sheet data, preferences) are called as the steps call them.
Public Class SymColTests
    Implements IDisposable
    ''' <summary>
    ''' Environment key for which GetEnvironmentCommands returns command 0. Any other key returns
    ''' Nothing rather than an empty array.
    ''' </summary>
    Private Const DRAFT_CATID As String = "{08244193-B78D-11D2-9216-00C04F79BE98}"
    ''' <summary>
    ''' Collects every message the tool shows in its Shown list instead of letting it block. Tests
    ''' assert on that list to tell reported errors from silent ones.
    ''' </summary>
    Private ReadOnly _closer As New SEHost.DialogCloser()
    ''' <summary>
    ''' The version 109 given here is the one VALRETIAToolInfo.GetToolSEVersion reports, so the tool
    ''' accepts this application.
    ''' </summary>
    Private ReadOnly _app As New Application(109)
    Private ReadOnly _tool As New VALRETIATool
    Private ReadOnly _doc As New DraftDocument
    ''' <summary>
    ''' Taken from ActiveSheet after the document is added. That is the sheet
    ''' DrawSymbolsOnActiveSheet draws on, so fixture symbols and drawn items share one sheet.
    ''' </summary>
    Private ReadOnly _sheet As Sheet

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test gets a fresh application, document
    ''' and tool. VALRETIATool.ToolOptions and MyCommands are reached through the type and shared,
    ''' which is why the assembly runs its tests one at a time.
    ''' </summary>
    Public Sub New()
        _tool.InitializeToolEx("en-US", _app, "")
        _app.Documents.AddDocument(_doc)
        _sheet = _doc.ActiveSheet
    End Sub

    ''' <summary>
    ''' The tool is terminated while the closer is still active, so a message shown while
    ''' terminating is still collected.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _tool.TerminateTool()
        _closer.Dispose()
    End Sub

    ''' <summary>
    ''' Every fixture symbol is placed at (0.1, 0.1); only the drawn ones get laid out. The
    ''' roughness goes into SamplingLength, the text Drawn reads. Arguments left out stay Nothing.
    ''' </summary>
    Private Function AddSymbol(ByVal Type As Integer, Optional ByVal Roughness As String = Nothing, Optional ByVal Method As String = Nothing, Optional ByVal Requirements As String = Nothing) As SurfaceFinishSymbol
        Dim s As SurfaceFinishSymbol = _sheet.SurfaceFinishSymbols.Add(CType(Type, DimSurfTextureSymTypeConstants), 0.1, 0.1)
        s.SamplingLength = Roughness
        s.ProductionMethod = Method
        s.Requirements = Requirements
        Return s
    End Function

    ''' <summary>The symbols and texts the tool drew (those after the sheet's own), left to right.</summary>
    Private Function Drawn(ByVal Before As Integer) As List(Of String)
        ' Pairs of X position and label, so symbols and text boxes can be merged into one reading
        ' order.
        Dim items As New List(Of Tuple(Of Double, String))
        ' Before is the number of symbols the test added itself; the tool appends its symbols
        ' after them. For example, with 9 fixture symbols the first drawn one is Item(10).
        For i As Integer = Before + 1 To _sheet.SurfaceFinishSymbols.Count
            Dim s As SurfaceFinishSymbol = _sheet.SurfaceFinishSymbols.Item(i)
            ' Label is the symbol type as a number, a colon, then the sampling length with double
            ' spaces collapsed, for example "6:Ra 12,5" or "1:" for an empty text.
            items.Add(Tuple.Create(s.X, CInt(s.SurfaceFinishSymbol) & ":" & s.SamplingLength.Replace("  ", " ")))
        Next
        ' All text boxes are taken because the tests add none; the ones present are the tool's
        ' parentheses and commas.
        For Each t As TextBox In _sheet.TextBoxes
            items.Add(Tuple.Create(t.X, t.Text))
        Next
        ' LINQ OrderBy is stable, so items with equal X keep their order (symbols before text
        ' boxes).
        Return items.OrderBy(Function(i) i.Item1).Select(Function(i) i.Item2).ToList()
    End Function

    <Fact>
    Public Sub ToolInfoAndCommandsAsTheAddinReadsThem()
        ' A separate info object. Setting it to de-DE gives the German tool name, while the tool
        ' itself was initialised in en-US and returns English command texts.
        Dim info As New VALRETIAToolInfo
        info.SetLanguage("de-DE")
        Assert.Equal("de-DE", info.GetLanguage())
        Assert.Equal("Oberflächensymbole zusammenfassen", info.GetToolName())
        Assert.Equal("SymCol", info.GetToolShortName())
        Assert.Equal(11, info.GetToolIndex())
        Assert.Equal("{14B64356-B85F-475F-AE9E-7BE8FDFF6E1B}", info.GetToolKey())
        Assert.Equal(109, info.GetToolSEVersion())

        Assert.Equal(1, _tool.GetCommandCount())
        Assert.Equal("Surface Texture Summary", _tool.GetCommandText(0))
        Assert.Equal("SymCol.png", _tool.GetCommandIconFile(0))
        ' The style value is only compared as the add-in reads it.
        Assert.Equal(5, _tool.GetCommandStyle(0))
        Assert.Equal({0}, _tool.GetEnvironmentCommands(DRAFT_CATID))
        Assert.Null(_tool.GetEnvironmentCommands("{26618395-09D6-11D1-BA07-080036230602}"))
        Assert.Equal(1, _tool.GetUpdatedUICommand(0))
        ' None of the info and command-table calls shows a message.
        Assert.Empty(_closer.Shown)
    End Sub

    <Fact>
    Public Sub StartCommandRunsASolidEdgeCommandUntilItIsEnded()
        ' The started command has Flags 2, not the 1 that ToleranceTableTests.Run treats as
        ' run-and-terminate, so it stays active until Done is set.
        _tool.StartCommand(0, _doc)

        Dim cmd As Command = _app.ActiveCommand
        Assert.Equal(2, cmd.Flags)
        Assert.NotNull(VALRETIATool.MyCommands.CurrentCommand)
        ' Activate reached the command steps, whose WPF dialog Mono cannot load: reported, not thrown
        Assert.Contains("SurfaceDialog", _closer.Shown.Single())
        ' Ending the command makes the tool drop it from MyCommands.CurrentCommand.
        cmd.Done = True
        Assert.Null(VALRETIATool.MyCommands.CurrentCommand)
        ' Restarting the ended command reaches no handler, so no second dialog attempt is recorded
        ' and Shown keeps one entry.
        cmd.Start()                                     ' its events no longer reach the tool
        Assert.Single(_closer.Shown)
    End Sub

    <Fact>
    Public Sub DrawsTheGeneralSymbolAndTheSheetsSymbolsInParenthesesAsAGroup()
        ' "Ra 3,2" is added twice but drawn once.
        AddSymbol(6, "Ra 3,2")
        AddSymbol(6, "Rz 25")
        AddSymbol(6, "Ra 3,2")                          ' duplicate
        ' Written without a space, yet drawn as "Ra 0,8", so roughness texts are normalised before
        ' comparing.
        AddSymbol(6, "Ra0,8", "geschliffen")
        AddSymbol(6, "Bearbeitungszugabe")              ' excluded roughness
        AddSymbol(6, "Ra 1,6", "Lackiert")              ' excluded production method
        ' Placeholder symbols (types 1 and 4 here) are drawn as type 5 with the placeholder's
        ' roughness. The two "x" symbols yield one "Ra 6.3".
        AddSymbol(1)                                    ' placeholder without letter: "Rz10"
        AddSymbol(4, Requirements:="x")                 ' placeholder x: "(x)Ra6.3"
        AddSymbol(4, Requirements:="x")
        Dim general As New SurfFinishSymb With {.SurfaceFinishSymbol = CType(6, DimSurfTextureSymTypeConstants), .SamplingLength = "Ra 12,5"}

        ' The placeholder definitions come from the shared global preferences; the general symbol
        ' is given by the caller.
        ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_doc, general, VALRETIATool.ToolOptions.GlobalConfig.ListPlaceholderDefinitions)

        ' Trace: general symbol first, then "(" and the five kept entries, Ra before Rz and each
        ' ascending, then ")". Excluded texts, the excluded method and the duplicate are gone.
        Assert.Equal({"6:Ra 12,5", "(", "6:Ra 0,8", "6:Ra 3,2", "5:Ra 6.3", "5:Rz 10", "6:Rz 25", ")"}, Drawn(9))
        Dim prefs As ToolGlobalPreferences = VALRETIATool.ToolOptions.GlobalConfig
        Dim first As SurfaceFinishSymbol = _sheet.SurfaceFinishSymbols.Item(10)
        Assert.Equal(0.21, first.X, 6)                   ' start position of ISO A3 landscape
        Assert.Equal(0.1, first.Y, 6)
        Assert.Equal("Arial", first.Style.Font)
        Assert.Equal(prefs.TextSize, first.Style.TextSize)
        ' Range returns the bounding box through its ByRef arguments; only xmax is used to check
        ' the spacing.
        Dim xmin, ymin, xmax, ymax As Double
        first.Range(xmin, ymin, xmax, ymax)
        Dim open As TextBox = _sheet.TextBoxes.Item(1)
        ' Each item starts at the right edge of the previous one plus a gap. Gap1 separates the
        ' general symbol from "(", Gap2 separates "(" from the first list symbol.
        Assert.Equal(xmax + prefs.Gap1, open.X, 9)
        open.Range(xmin, ymin, xmax, ymax)
        Assert.Equal(xmax + prefs.Gap2, _sheet.SurfaceFinishSymbols.Item(11).X, 9)
        ' One group holds everything drawn: 6 symbols (general plus five listed) and the 2
        ' parentheses. It carries the default GroupName.
        Dim grp As Group = _sheet.Groups.Cast(Of Group).Single()
        Assert.Equal("Oberflaechensymbole", grp.UserDefinedName)
        Assert.Equal(6, grp.SurfaceFinishSymbols.Count)
        Assert.Equal(2, grp.TextBoxes.Count)
    End Sub

    <Fact>
    Public Sub ASheetWithoutSymbolsGetsTheGeneralSymbolAlone()
        Dim general As New SurfFinishSymb
        ' The "(2)" prefix selects the symbol type: it is drawn as type 4, while "(1)" in the
        ' model test gives type 3.
        general.GetSymbolFromString("(2)Ra 3,2")

        ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_doc, general, New List(Of String))

        ' With no sheet symbols and no placeholders, no parentheses are drawn, but the single
        ' symbol is still grouped.
        Assert.Equal({"4:Ra 3,2"}, Drawn(0))
        Assert.Single(_sheet.Groups.Cast(Of Group).Single().SurfaceFinishSymbols)
    End Sub

    <Fact>
    Public Sub CommasAndThePaperSizeOfTheSheetAreFollowed()
        ' Set on the shared global preferences, so the following drawing separates list entries
        ' with comma text boxes.
        VALRETIATool.ToolOptions.GlobalConfig.DoCommas = True
        _sheet.SheetSetup.SheetSizeOption = PaperSizeConstants.igIsoA4Tall
        AddSymbol(6, "Ra 3,2")
        AddSymbol(6, "Ra 1,6")

        ' A default SurfFinishSymb draws as type 1 with an empty text, hence "1:".
        ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_doc, New SurfFinishSymb, New List(Of String))

        Assert.Equal({"1:", "(", "6:Ra 1,6", ",", "6:Ra 3,2", ")"}, Drawn(2))
        ' Item(3) is the first drawn symbol (two fixtures precede it); the A4 tall start position
        ' puts it at X 0.
        Assert.Equal(0, _sheet.SurfaceFinishSymbols.Item(3).X)
    End Sub

    ''' <summary>A part with the file properties the model path reads, shown by the drawing.</summary>
    Private Function LinkModel(ByVal Model As SolidEdgeDocument, ByVal GeneralSymbol As String, ByVal Placeholders As String) As SolidEdgeDocument
        ' The general-symbol string is stored under the property Surfaces and the placeholder list
        ' under GeneralSymbol; the model path reads them by these names. An empty Surfaces yields
        ' the "file property Surfaces ... is empty" error in ModelErrorsAreReported.
        Model.Properties.Item("Custom").Add("Surfaces", GeneralSymbol)
        Model.Properties.Item("Custom").Add("GeneralSymbol", Placeholders)
        ' Linking the model to the drawing is what IsModelLinkOK checks first.
        _doc.ModelLinks.Add(Model)
        Return Model
    End Function

    <Fact>
    Public Sub DrawsTheGeneralSymbolAndThePlaceholdersOfTheModel()
        ' Placeholders are separated by "|". "(y)Rz16" matches the type 4 symbol with requirement
        ' y. "Rz10" has no letter and is not drawn, because the sheet has no type 1 symbol.
        LinkModel(New SolidEdgePart_VALRETIA.PartDocument, "(1)Ra 3,2", "(y)Rz16|Rz10")
        AddSymbol(4, Requirements:="y")
        AddSymbol(6, "Ra 1,6")
        Dim prefs As ToolGlobalPreferences = VALRETIATool.ToolOptions.GlobalConfig
        ' useDialog starts True; a model with a general symbol clears it, so the steps go on
        ' without asking the user.
        Dim useDialog As Boolean = True, errText As String = Nothing, symbolText As String = Nothing
        Dim placeholders As New List(Of String)

        ' the steps of the model path (ToolBehavior_GenSymbList, STEP_TestCondition and STEP_GenSymbList)
        Assert.True(ModulePart.IsModelLinkOK(_doc, prefs, VALRETIATool.ToolNls, False, useDialog, errText))
        Assert.False(useDialog)
        ' Fills symbolText from Surfaces and placeholders from GeneralSymbol of the linked model.
        Assert.True(ModulePart.getPartInfos(_doc, prefs, VALRETIATool.ToolNls, symbolText, placeholders, errText))
        Dim general As New SurfFinishSymb
        general.GetSymbolFromString(symbolText)
        ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_doc, general, placeholders)

        Assert.Equal({"3:Ra 3,2", "(", "6:Ra 1,6", "5:Rz 16", ")"}, Drawn(2))
    End Sub

    <Fact>
    Public Sub ModelErrorsAreReported()
        Dim prefs As ToolGlobalPreferences = VALRETIATool.ToolOptions.GlobalConfig
        Dim nls As VALRETIA.Framework.Text.NLS = VALRETIATool.ToolNls
        Dim useDialog As Boolean, errText As String = Nothing, symbolText As String = Nothing
        Dim placeholders As New List(Of String)

        ' No model link gives False and the message in errText.
        Assert.False(ModulePart.IsModelLinkOK(_doc, prefs, nls, False, useDialog, errText))
        Assert.Equal("The drawing shows no model.", errText)

        Dim asm As SolidEdgeDocument = LinkModel(New SolidEdgeAssembly_VALRETIA.AssemblyDocument, "", "")
        ' Assemblies are refused only while this preference is False. It is set back before the
        ' next step, since GlobalConfig is shared.
        prefs.AllowAssemblyDrawings = False
        Assert.False(ModulePart.IsModelLinkOK(_doc, prefs, nls, False, useDialog, errText))
        Assert.Equal("Assembly1.asm is an assembly; drawings of assemblies are not allowed.", errText)

        ' a model without general symbol: the user is asked
        prefs.AllowAssemblyDrawings = True
        ' The link is accepted, but useDialog turns True because the model's Surfaces is empty.
        Assert.True(ModulePart.IsModelLinkOK(_doc, prefs, nls, False, useDialog, errText))
        Assert.True(useDialog)
        Assert.False(ModulePart.getPartInfos(_doc, prefs, nls, symbolText, placeholders, errText))
        Assert.Equal("The file property Surfaces of Assembly1.asm is empty.", errText)
        ' Model errors come back in errText; none is shown.
        Assert.Empty(_closer.Shown)
    End Sub

    <Fact>
    Public Sub TheDialogsChoicesAreKeptOnTheSheet()
        Dim prefs As ToolGlobalPreferences = VALRETIATool.ToolOptions.GlobalConfig
        ' Reads the choices stored on the given sheet. A sheet without stored choices gives index
        ' 0 and an empty roughness, as the New Sheet check shows.
        Dim choices As New LocalWPFOptions(prefs, VALRETIATool.ToolNls, _sheet)
        Assert.Equal({"Material removal required", "Material removal prohibited", "Any production method"}, choices.SymbolTypes)
        Assert.Equal(prefs.ListSurfaceRoughness, choices.SurfaceRoughnesses)
        Assert.Equal(0, choices.SymbolIndex)
        choices.SymbolIndex = 2
        choices.ProductionMethod = "poliert"
        choices.SurfaceRoughness = "Ra 1,6"

        ' Stores the three choices on the sheet, where the next LocalWPFOptions on that sheet
        ' finds them.
        choices.SaveDataToSheet(_sheet)

        Dim again As New LocalWPFOptions(prefs, VALRETIATool.ToolNls, _sheet)
        Assert.Equal(2, again.SymbolIndex)
        Assert.Equal("poliert", again.ProductionMethod)
        Assert.Equal("Ra 1,6", again.SurfaceRoughness)
        Dim other As New LocalWPFOptions(prefs, VALRETIATool.ToolNls, New Sheet)
        Assert.Equal(0, other.SymbolIndex)
        Assert.Equal("", other.SurfaceRoughness)
    End Sub

    <Fact>
    Public Sub APaperSizeWithoutStartPositionDrawsNothing()
        ' No start position is defined for this size, so drawing stops before any symbol or group
        ' is made and the reason is shown.
        _sheet.SheetSetup.SheetSizeOption = PaperSizeConstants.igIsoB4Wide

        ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_doc, New SurfFinishSymb, New List(Of String))

        Assert.Equal(0, _sheet.SurfaceFinishSymbols.Count)
        Assert.Equal(0, _sheet.Groups.Count)
        Assert.EndsWith(": No start position is set for the paper size igIsoB4Wide.", _closer.Shown.Single())
    End Sub

    ''' <summary>The file the licence manager writes for a tool's preferences (ProgramOptions named after the tool).</summary>
    Private Function WritePreferences(ByVal Prefs As Object) As String
        ' A new folder per call keeps the written files of different tests apart.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "symcol_" & Guid.NewGuid().ToString("N"))
        ' The file is written as dir\SymCol.xml, the name
        ' MissingOrBrokenPreferencesGiveTheDefaults overwrites. The folder is then read as the
        ' global path.
        Dim options As New ProgramOptions("SymCol") With {.PrivatePath = dir}
        ' Prefs is Object so both the current and the previous preference class can be written.
        options.AddPrivateOption(Prefs)
        options.SaveUserChanges()
        Return dir
    End Function

    <Fact>
    Public Sub SavedPreferencesAreReadBack()
        Dim saved As New ToolGlobalPreferences With {.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model, .GroupName = "Summary"}
        saved.ListSurfaceRoughness = New List(Of String) From {"Ra 9"}
        ' One start position is changed to prove the paper-size list is read back, not rebuilt
        ' from defaults.
        saved.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA3Wide).StartX = 0.3

        Dim read As New MyProgramOptions(WritePreferences(saved))

        Assert.True(read.HasGlobalPrefs)
        With read.GlobalConfig
            Assert.Equal(ToolGlobalPreferences.GeneralDataSource.Model, .DataSourceForGeneralData)
            Assert.Equal("Summary", .GroupName)
            Assert.Equal({"Ra 9"}, .ListSurfaceRoughness)
            Assert.Equal(6, .StartPos.Count)
            Assert.Equal(0.3, .StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA3Wide).StartX)
            ' A file written from the current class carries the tool's own version number.
            Assert.Equal(.ToolPrefsVersion, .FilePrefsVersion)
        End With
    End Sub

    <Fact>
    Public Sub PreferencesOfThePreviousVersionAreUpgraded()
        ' The previous class kept the A3 start as PosX_A3/PosY_A3. After reading they appear in
        ' the IsoA3Wide entry of StartPos, and the file version reads 1.
        Dim old As New ToolGlobalPreferences0 With {.GroupName = "Old", .PosX_A3 = 0.25, .PosY_A3 = 0.05}
        old.ListProductionMethod = New List(Of String) From {"gefräst"}

        Dim read As New MyProgramOptions(WritePreferences(old))

        Assert.True(read.HasGlobalPrefs)
        With read.GlobalConfig
            Assert.Equal("Old", .GroupName)
            Assert.Equal({"gefräst"}, .ListProductionMethod)
            Dim a3 As ToolGlobalPreferences.PaperSizeStartPoint = .StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA3Wide)
            Assert.Equal(0.25, a3.StartX)
            Assert.Equal(0.05, a3.StartY)
            Assert.Equal(1, .FilePrefsVersion)
        End With
    End Sub

    <Fact>
    Public Sub MissingOrBrokenPreferencesGiveTheDefaults()
        ' A folder that does not exist: not found, an error text, and the defaults (such as the
        ' default group name).
        Dim missing As New MyProgramOptions(Path.Combine(Path.GetTempPath(), "symcol_none"))
        Assert.False(missing.HasGlobalPrefs)
        Assert.NotEqual("", missing.GlobalPrefsError)
        Assert.Equal("Oberflaechensymbole", missing.GlobalConfig.GroupName)

        Dim dir As String = WritePreferences(New ToolGlobalPreferences)
        ' Truncated XML also counts as not found and leaves the defaults, five roughness entries
        ' among them.
        File.WriteAllText(Path.Combine(dir, "SymCol.xml"), "<ProgramOptions><ToolGlobalPreferences>")
        Dim broken As New MyProgramOptions(dir)
        Assert.False(broken.HasGlobalPrefs)
        Assert.Equal(5, broken.GlobalConfig.ListSurfaceRoughness.Count)
    End Sub
End Class
