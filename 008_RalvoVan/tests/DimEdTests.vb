Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports Guifreaks.Navisuite
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Dimension Editor driven as the add-in (012) drives it once the licence check has passed, with the
''' Solid Edge stand-in raising the command and mouse events. Each test has its own per-user settings folder.
''' </summary>
Public Class DimEdTests
    Implements IDisposable
    ''' <summary>
    ''' Category id passed to GetEnvironmentCommands in the registration test, which expects command
    ''' index 0 back for it, as it does for the Part environment.
    ''' </summary>
    Private Const DRAFT_ENV As String = "{08244193-b78d-11d2-9216-00c04f79be98}"
    ''' <summary>
    ''' Its Shown list collects the dialog texts that tests assert on, and its Inspect hook, when
    ''' set, receives each dialog so a test can fill it in and confirm it, as
    ''' CountDialogSetsTheRepeatCount does.
    ''' </summary>
    Private ReadOnly _closer As New SEHost.DialogCloser()
    ''' <summary>
    ''' A fresh folder for each test instance, so palette settings saved by one test never reach
    ''' another; within one test it persists across a tool restart, which
    ''' PaletteSettingsSurviveARestart relies on.
    ''' </summary>
    Private ReadOnly _configHome As String = Path.Combine(Path.GetTempPath(), "dimed_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Kept so Dispose can put the variable back once the test ends.
    ''' </summary>
    Private ReadOnly _oldConfigHome As String = System.Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    Private _app As Application
    Private _doc As SolidEdgeDraft_VALRETIA.DraftDocument
    Private _tool As VALRETIATool

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own application, document
    ''' and settings folder. The variable is set before anything else is created, so every settings
    ''' read sees the temporary folder.
    ''' </summary>
    Public Sub New()
        System.Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _configHome)
        ' The version number given here is the one GetToolSEVersion is expected to return; a test
        ' that changes Version afterwards shows init failing on a mismatch.
        _app = New Application(109)
        ' This draft document is what StartCommand receives in every test that starts the palette.
        _doc = CType(_app.Documents.AddDocument(New SolidEdgeDraft_VALRETIA.DraftDocument()), SolidEdgeDraft_VALRETIA.DraftDocument)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the palette also ends the command (see
        ' CommandOpensThePaletteAndClosingItEndsTheCommand), so this runs before the tool is
        ' terminated; Palette returns Nothing when no palette was opened.
        If Palette() IsNot Nothing Then Palette().Close()
        If _tool IsNot Nothing Then _tool.TerminateTool()
        _closer.Dispose()
        System.Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _oldConfigHome)
        ' The check covers tests that never write any settings, where the folder is never created.
        If Directory.Exists(_configHome) Then Directory.Delete(_configHome, True)
    End Sub

    ''' <summary>What 012 does after the licence check: init, then the command on the active document.</summary>
    Private Function StartPalette() As Form
        ' Assert.True fails the test at once if init returns False, as it does on a different
        ' application version.
        _tool = New VALRETIATool()
        Assert.True(_tool.InitializeToolEx("en-US", _app, ""))
        ' Index 0 is the only command registered (GetCommandCount is 1); the palette is then found
        ' among the open forms, so the result is Nothing if the command opened none.
        _tool.StartCommand(0, _doc)
        Return Palette()
    End Function

    Private Shared Function Palette() As Form
        ' Matches on the type name among all open forms and returns Nothing when none match, which
        ' Dispose and several assertions depend on.
        Return System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "frmMainGroups")
    End Function

    Private Shared Function Buttons(ByVal Parent As Control) As IEnumerable(Of Button)
        ' Recursive: a Button is returned without searching inside it, and any other control is
        ' searched through its children, so buttons come back in control-tree order.
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is Button, {CType(c, Button)}, Buttons(c)))
    End Function

    Private Shared Function Find(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
        ' Find with True searches all descendants; Single throws on zero or several matches, which
        ' fails the test.
        Return CType(Parent.Controls.Find(Name, True).Single(), T)
    End Function

    ''' <summary>A palette button, then a click on the object in the Solid Edge window.</summary>
    Private Sub Apply(ByVal Func As DimFunctions, ByVal Picked As Object)
        ' Palette buttons carry their DimFunctions value in Tag, and First throws if no button has
        ' it. The click selects the function, then the mouse event delivers Picked as the object
        ' clicked on the sheet.
        Buttons(Palette()).First(Function(b) CInt(b.Tag) = Func).PerformClick()
        _app.ActiveCommand.Mouse.FireClick(0.05, 0, 0, Picked)
    End Sub

    Private Shared Function LinearDimension() As Dimension
        ' Value is in metres, so 0.1 is 100 mm; the multiply tests rely on this (100 / 2 gives "2
        ' x 50", 100 / 5 gives "5 x 20").
        Dim d As New Dimension With {.DimensionType = DimTypeConstants.igDimTypeLinear, .Value = 0.1}
        ' The two terminators run left to right along x, the order the one-sided arrow assertion
        ' depends on.
        d.AddTerminator(0, 0, 0)
        d.AddTerminator(0.1, 0, 0)
        Return d
    End Function

    <Fact>
    Public Sub ToolInfoDescribesTheToolInTheChosenLanguage()
        ' A new info object starts in en-US before any language is set.
        Dim info As New VALRETIAToolInfo()
        Assert.Equal("en-US", info.GetLanguage())
        Assert.Equal("Dimension Editor", info.GetToolName())
        info.SetLanguage("de-DE")
        Assert.Equal("de-DE", info.GetLanguage())
        Assert.Equal("Bemaßungseditor", info.GetToolName())
        Assert.Equal("Einfaches Ändern besonderer Maßdarstellungen", info.GetToolDescription())
        Assert.Equal("DimEd", info.GetToolShortName())
        Assert.Equal(1, info.GetToolIndex())
        Assert.Equal("{E4BCB700-2476-40d2-8B57-9B8AB3C25F4E}", info.GetToolKey())
        Assert.Equal(109, info.GetToolSEVersion())
        ' A language without a file falls back to the tool's default language, with a message.
        info.SetLanguage("fr-FR")
        Assert.Equal("en-US", info.GetLanguage())
        Assert.Equal("Dimension Editor", info.GetToolName())
        ' The fallback message reaches the dialog closer rather than blocking the test.
        Assert.Contains(_closer.Shown, Function(m) m.Contains("Language file error"))
    End Sub

    <Fact>
    Public Sub InitRegistersOneCommandForTheDraftAndModelEnvironments()
        _tool = New VALRETIATool()
        Assert.True(_tool.InitializeToolEx("de-DE", _app, ""))
        Assert.Equal(1, _tool.GetCommandCount())
        Assert.Equal("Bemaßungseditor", _tool.GetCommandText(0))
        Assert.Equal("Bemaßung", _tool.GetCommandGroup(0))
        Assert.Equal("DimEd.png", _tool.GetCommandIconFile(0))
        Assert.Equal(3, _tool.GetCommandStyle(0))
        Assert.Equal(1, _tool.GetHelpContext(0))
        Assert.StartsWith("Ändert die Darstellung", _tool.GetCommandStatusBar(0))
        ' The arrays are compared element by element: command 0 is offered in the draft and Part
        ' environments and none in the Application environment.
        Assert.Equal({0}, _tool.GetEnvironmentCommands(DRAFT_ENV))
        Assert.Equal({0}, _tool.GetEnvironmentCommands(_app.Environments.Item("Part").CATID))
        Assert.Null(_tool.GetEnvironmentCommands(_app.Environments.Item("Application").CATID))
        ' A successful init gives 1 here; the next test shows 0 after a failed init.
        Assert.Equal(1, _tool.GetUpdatedUICommand(0))
    End Sub

    <Fact>
    Public Sub OnAnotherSolidEdgeVersionTheCommandStaysDisabled()
        ' Set before the tool is created so that init sees the changed version.
        _app.Version = "110.00.00.00"
        _tool = New VALRETIATool()
        Assert.False(_tool.InitializeToolEx("en-US", _app, ""))
        Assert.Equal(0, _tool.GetUpdatedUICommand(0))
        ' After a failed init, starting the command creates no active command and opens no
        ' palette.
        _tool.StartCommand(0, _doc)
        Assert.Null(_app.ActiveCommand)
        Assert.Null(Palette())
    End Sub

    <Fact>
    Public Sub CommandOpensThePaletteAndClosingItEndsTheCommand()
        Dim f As Form = StartPalette()
        Assert.True(f.Visible)
        Assert.Equal("Dimension Editor", f.Text)
        Dim cmd As Command = _app.ActiveCommand
        Assert.Equal({34}, cmd.Mouse.LocateFilters)
        ' Sorted by the integer in Tag rather than by control order, so index 0 is Favourites and
        ' the captions follow the order asserted below.
        Dim groups = f.Controls.OfType(Of Guifreaks.Navisuite.NaviGroup)().OrderBy(Function(g) CInt(g.Tag)).ToList()
        Assert.Equal({"Favourites", "Lines and symbols", "Arrows", "Value position", "Prefix", "Special", "Reset", "Dimension type"}, groups.Select(Function(g) g.Caption))
        ' All 49 buttons sit in the other groups; Favourites starts empty because the settings
        ' folder is new.
        Assert.Equal(49, Buttons(f).Count())
        Assert.Empty(Buttons(groups(0)))
        ' Solid Edge minimized hides the palette, restored brings it back; Deactivate hides it.
        _app.WindowState = 1
        ' The idle event is where the palette reads the window state, so the state has to be set
        ' before it fires.
        cmd.FireIdle(1, False)
        Assert.False(f.Visible)
        _app.WindowState = 0
        cmd.FireIdle(1, False)
        Assert.True(f.Visible)
        cmd.FireDeactivate()
        Assert.False(f.Visible)
        ' Closing the palette ends the command: Done becomes True, the active command is cleared
        ' and the form is gone.
        f.Close()
        Assert.True(cmd.Done)
        Assert.Null(_app.ActiveCommand)
        Assert.Null(Palette())
    End Sub

    <Fact>
    Public Sub InAPartThePaletteShowsTheDimensionsOfTheSelectedFeatures()
        ' The feature is selected in Part before the command starts, and starting it switches on
        ' the feature's dimension display.
        _app.ActivateEnvironment("Part")
        Dim feature As New SelectedFeature()
        CType(_app.ActiveWindow, Window).SelectSet.Add(feature)
        StartPalette()
        Assert.True(feature.ShowDimensions)
    End Sub

    <Fact>
    Public Sub StartWithoutADocumentOnlyShowsAMessage()
        _tool = New VALRETIATool()
        _tool.InitializeToolEx("en-US", _app, "")
        ' Without a document no command starts; the expected message text is German even though
        ' init used en-US.
        _tool.StartCommand(0, Nothing)
        Assert.Null(_app.ActiveCommand)
        Assert.Contains(_closer.Shown, Function(m) m.EndsWith("Keine Referenz auf SE Dokument"))
    End Sub

    <Fact>
    Public Sub PickedFunctionChangesTheClickedDimension()
        StartPalette()
        Dim d As Dimension = LinearDimension()
        Apply(DimFunctions.PrefixDiameter, d)
        Assert.Equal("%DI", d.PrefixString)
        Assert.Equal("Diameter symbol on/off, select a dimension", _app.StatusBar)
        ' A second click on the same dimension with the same function clears the diameter prefix
        ' again.
        _app.ActiveCommand.Mouse.FireClick(0.05, 0, 0, d)
        Assert.Equal("", d.PrefixString)
        Apply(DimFunctions.MultiplyX2, d)
        Assert.Equal("2 x 50 ( =", d.PrefixString)
        Assert.Equal(")", d.SuffixString)
        ' The arrow on one side: the terminators run from left to right, so the right one stays.
        Apply(DimFunctions.LineArrowLeft, d)
        Assert.Equal(DimTermDisplayTypeConstants.seDimTermDisplayExtension, d.Style.TerminatorDisplay)
        Assert.Equal(DimProjDisplayTypeConstants.seDimProjExtension, d.Style.ProjectionLineDisplay)
        Apply(DimFunctions.InspectionDim, d)
        Assert.True(d.Inspection)
        ' ResetAll reverses prefix, suffix, inspection and the terminator display together.
        Apply(DimFunctions.ResetAll, d)
        Assert.Equal("", d.PrefixString & d.SuffixString)
        Assert.False(d.Inspection)
        Assert.Equal(DimTermDisplayTypeConstants.seDimTermDisplayBoth, d.Style.TerminatorDisplay)
        ' After the first change, each function begins an undo step named after the palette.
        Assert.Equal(Enumerable.Repeat("Dimension Editor", 4), _app.ActiveCommand.UndoTransactions)
    End Sub

    <Fact>
    Public Sub ClicksOnOtherObjectsOrUnfittingDimensionsChangeNothing()
        StartPalette()
        Dim d As Dimension = LinearDimension()
        ' A click on nothing, on an object that is no dimension, or with functions that do not fit
        ' a linear dimension must leave the dimension untouched and open no undo step.
        Apply(DimFunctions.PrefixTilde, Nothing)
        Apply(DimFunctions.PrefixTilde, New OtherObject())
        Apply(DimFunctions.RadiusLineConnect, d)
        Apply(DimFunctions.PrefixSphereRadius, d)
        Assert.Equal("", d.PrefixString)
        Assert.False(d.Style.LineConnect)
        Assert.Empty(_app.ActiveCommand.UndoTransactions)
    End Sub

    <Fact>
    Public Sub ToleranceListSwitchesTheToleranceForm()
        ' Unlike AlphaTolerancesNeedMaintenancePackTwo, which keeps the default version and sees
        ' no change, this version string lets the alpha display types be applied.
        _app.Version = "109.00.02.00"
        Dim f As Form = StartPalette()
        Dim d As Dimension = LinearDimension()
        d.PrimaryUpperTolerance = "0.1"
        d.PrimaryLowerTolerance = "0.05"
        Dim list As ComboBox = Find(Of ComboBox)(f, "DropDwnToleranceDisplay")
        ' Choosing the tolerance function enables the list and fills it with three forms.
        Buttons(f).First(Function(b) CInt(b.Tag) = DimFunctions.DimValueTolerance).PerformClick()
        Assert.True(list.Enabled)
        Assert.Equal({"Deviations (+/-)", "Deviations as text with signs", "Deviations as text with ±"}, list.Items.Cast(Of String)())
        ' Index 1 gives the alpha display with explicit signs: upper "0.1" becomes "+0.1" and
        ' lower "0.05" becomes "-0.05".
        list.SelectedIndex = 1
        _app.ActiveCommand.Mouse.FireClick(0, 0, 0, d)
        Assert.Equal(DimDispTypeConstants.seDimDispAddTolAlpha, d.DisplayType)
        Assert.Equal("+0.1|-0.05", d.PrimaryUpperTolerance & "|" & d.PrimaryLowerTolerance)
        list.SelectedIndex = 2
        _app.ActiveCommand.Mouse.FireClick(0, 0, 0, d)
        Assert.Equal(DimDispTypeConstants.seDimDispAddTolAlphaPlusMinus, d.DisplayType)
        list.SelectedIndex = 0
        _app.ActiveCommand.Mouse.FireClick(0, 0, 0, d)
        Assert.Equal(DimDispTypeConstants.igDimDispTypeNoParenPlusMin, d.DisplayType)
        ' A dimension without tolerances keeps its display.
        Dim plain As Dimension = LinearDimension()
        _app.ActiveCommand.Mouse.FireClick(0, 0, 0, plain)
        Assert.Equal(DimDispTypeConstants.igDimDispTypeNoParen, plain.DisplayType)
    End Sub

    <Fact>
    Public Sub FitListsNeedAToleranceSymbolAndTheirClasses()
        Dim f As Form = StartPalette()
        Dim list As ComboBox = Find(Of ComboBox)(f, "DropDwnToleranceDisplay")
        Dim holeOnly As Dimension = LinearDimension()
        holeOnly.PrimaryToleranceSymbol = "H7"
        holeOnly.HoleClassString = "H7"
        Buttons(f).First(Function(b) CInt(b.Tag) = DimFunctions.DimValueTolClass).PerformClick()
        ' With the class function, index 2 sets the class display and switches on standard limit
        ' and fit tolerances for a hole-only class.
        list.SelectedIndex = 2
        _app.ActiveCommand.Mouse.FireClick(0, 0, 0, holeOnly)
        Assert.Equal(DimDispTypeConstants.igDimDispTypeClass, holeOnly.DisplayType)
        Assert.True(holeOnly.UseStandardLimitAndFitTolerance)
        ' A hole/shaft fit needs both classes.
        holeOnly = LinearDimension()
        holeOnly.PrimaryToleranceSymbol = "H7"
        holeOnly.HoleClassString = "H7"
        Dim fit As Dimension = LinearDimension()
        fit.PrimaryToleranceSymbol = "H7/g6"
        fit.HoleClassString = "H7"
        fit.ShaftClassString = "g6"
        Buttons(f).First(Function(b) CInt(b.Tag) = DimFunctions.DimValueHoleShaft).PerformClick()
        ' Switching to the hole/shaft function keeps three entries in the list.
        Assert.Equal(3, list.Items.Count)
        list.SelectedIndex = 1
        _app.ActiveCommand.Mouse.FireClick(0, 0, 0, holeOnly)
        _app.ActiveCommand.Mouse.FireClick(0, 0, 0, fit)
        ' The hole-only dimension keeps the NoParen display a new dimension starts with, while the
        ' fit with both classes gets DimPlusMin.
        Assert.Equal(DimDispTypeConstants.igDimDispTypeNoParen, holeOnly.DisplayType)
        Assert.Equal(DimDispTypeConstants.igDimDispTypeDimPlusMin, fit.DisplayType)
    End Sub

    <Fact>
    Public Sub AlphaTolerancesNeedMaintenancePackTwo()
        Dim f As Form = StartPalette()
        Dim d As Dimension = LinearDimension()
        d.PrimaryUpperTolerance = "+0.1"
        d.DisplayType = DimDispTypeConstants.seDimDispAddTolAlpha
        Buttons(f).First(Function(b) CInt(b.Tag) = DimFunctions.DimValueTolerance).PerformClick()
        ' With the default version, a dimension already in alpha display keeps both its display
        ' and its tolerance text.
        _app.ActiveCommand.Mouse.FireClick(0, 0, 0, d)
        Assert.Equal(DimDispTypeConstants.seDimDispAddTolAlpha, d.DisplayType)
        Assert.Equal("+0.1", d.PrimaryUpperTolerance)
    End Sub

    <Fact>
    Public Sub CountDialogSetsTheRepeatCount()
        Dim f As Form = StartPalette()
        Dim count As String = "5"
        ' The lambda captures count, so setting it to "6" later changes what the second dialog
        ' receives.
        _closer.Inspect = Sub(dlg)
                              If dlg.GetType().Name <> "frmDimCount" Then Return
                              Find(Of System.Windows.Forms.TextBox)(dlg, "Text1").Text = count
                              Find(Of Button)(dlg, "CommandOK").PerformClick()
                          End Sub
        Dim d As Dimension = LinearDimension()
        Apply(DimFunctions.MultiplyXn, d)
        ' Single also checks that exactly one dialog appeared up to this point.
        Assert.Equal("Count: frmDimCount", _closer.Shown.Single())
        Assert.Equal("5 x 20 ( =", d.PrefixString)
        Assert.Equal(")", d.SuffixString)
        Assert.Equal("n x with the single value (n: 5), select a dimension", _app.StatusBar)
        ' A full circle of an angular dimension always shows the sum.
        count = "6"
        Dim angle As New Dimension With {.DimensionType = DimTypeConstants.igDimTypeAngular, .Value = Math.PI / 3}
        ' Worked example: PI/3 radians is 60°, and 6 × 60° gives the 360° sum in the suffix.
        Apply(DimFunctions.MultiplyXnFullCircle, angle)
        Assert.Equal("6 x 60°", angle.PrefixString)
        Assert.Equal("( = 360° )", angle.SuffixString)
        Assert.Equal(DimDispTypeConstants.seDimDispProjectedAndNoParen, angle.DisplayType)
        Assert.Equal("Full circle n x 360°/n (n: 6), select a dimension", _app.StatusBar)
    End Sub

    <Fact>
    Public Sub PaletteSettingsSurviveARestart()
        Dim f As Form = StartPalette()
        Dim tilde As Button = Buttons(f).First(Function(b) CInt(b.Tag) = DimFunctions.PrefixTilde)
        ' The first context-menu entry on a palette button adds it to Favourites; after the
        ' restart the same first entry on the favourite copy removes it.
        ChooseFromMenu(tilde, tilde.ContextMenuStrip)
        ' Takes the first NaviGroup in control order, not in Tag order.
        Dim groupMenu As ContextMenuStrip = f.Controls.OfType(Of NaviGroup)().First().HeaderContextMenuStrip
        groupMenu.Items("TSMWider").PerformClick()
        groupMenu.Items("TSMCollapse").PerformClick()
        CType(Find(Of MenuStrip)(f, "MenuStrip1").Items("WindowFloat"), ToolStripMenuItem).PerformClick()
        ' Clicking the button last selects its function before the settings are saved by closing
        ' the form and terminating the tool.
        tilde.PerformClick()
        f.Close()
        Assert.True(_tool.TerminateTool())

        ' The second start reads the same settings folder, so everything changed above must be
        ' restored from it.
        f = StartPalette()
        Dim groups = f.Controls.OfType(Of NaviGroup)().OrderBy(Function(g) CInt(g.Tag)).ToList()
        Dim favourite As Button = Buttons(groups(0)).Single()
        Assert.Equal(DimFunctions.PrefixTilde, CType(favourite.Tag, DimFunctions))
        Assert.Equal(5 * 40 + 2, f.DisplayRectangle.Width)
        Assert.Equal({False, True, False, False, True, False, False, False}, groups.Select(Function(g) g.Expanded))
        Assert.False(CType(Find(Of MenuStrip)(f, "MenuStrip1").Items("WindowFloat"), ToolStripMenuItem).Checked)
        ' The tilde button in group 4 shows the OrangeRed border after the restart.
        Assert.Equal(Color.OrangeRed, Buttons(groups(4)).First(Function(b) CInt(b.Tag) = DimFunctions.PrefixTilde).FlatAppearance.BorderColor)
        ChooseFromMenu(favourite, favourite.ContextMenuStrip)
        Assert.Empty(Buttons(groups(0)))
    End Sub

    ''' <summary>A right click on the control opens its context menu (WM_CONTEXTMENU); the user picks the first entry.</summary>
    Private Shared Sub ChooseFromMenu(ByVal Source As Control, ByVal Menu As ContextMenuStrip)
        ' An lParam of -1 marks WM_CONTEXTMENU as coming from the keyboard, so no mouse position
        ' is needed.
        Dim m As Message = Message.Create(Source.Handle, &H7B, Source.Handle, New IntPtr(-1))
        ' WndProc is protected, so reflection calls it directly and the message runs through the
        ' control's normal handling, which opens its ContextMenuStrip.
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Source, New Object() {m})
        Menu.Items(0).PerformClick()
        ' Closed explicitly so the menu does not stay open into the next step.
        Menu.Close()
    End Sub
End Class

''' <summary>A selected part feature, whose dimensions can be shown.</summary>
Public Class SelectedFeature
    ''' <summary>
    ''' Set when the command starts in the Part environment with this feature selected.
    ''' </summary>
    Public Property ShowDimensions As Boolean
End Class

''' <summary>A picked object that is no dimension, e.g. a line.</summary>
Public Class OtherObject
    ''' <summary>
    ''' Picked in ClicksOnOtherObjectsOrUnfittingDimensionsChangeNothing to show that a click on
    ''' something that is no Dimension changes nothing.
    ''' </summary>
    Public ReadOnly Property Type As Integer = 1
End Class
