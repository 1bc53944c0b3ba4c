Imports System.IO
Imports SolidEdgeFramework_VALRETIA
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The add-in driven as Solid Edge drives it, through the host example's Connect. A free test tool sits in
' the Tools folder beside the deployed tools, which have no licence here.
Public Class AddinTests
    Implements IDisposable
    ''' <summary>
    ''' A FreeTest folder under Tools, beside the SEHost assembly, where the add-in looks for tool
    ''' assemblies.
    ''' </summary>
    Private ReadOnly _toolDir As String = Path.Combine(Path.GetDirectoryName(GetType(SEHost.SEHost).Assembly.Location), "Tools", "FreeTest")
    Private ReadOnly _closer As New SEHost.DialogCloser()
    Private _addin As ISolidEdgeAddIn
    Private _addinObject As AddIn
    Private _app As Application
    Private Const FREE_ID As Integer = 10000 ' free tools get keys from 100 on: key * 100 + command index

    ''' <summary>
    ''' The test assembly itself is copied in as the free tool. Calls and Caption are shared, so
    ''' they are reset before each connect, and Connect fills _addin through its ByRef argument.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_toolDir)
        File.Copy(GetType(AddinTests).Assembly.Location, Path.Combine(_toolDir, "FreeTestTool.dll"), True)
        VALRETIATool.Calls.Clear()
        VALRETIATool.Caption = "Run"
        _addinObject = SEHost.SEHost.Connect(110, _addin)
        _app = CType(_addinObject.Application, Application)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _closer.Dispose()
        ' The recursive delete also removes the copied tool assembly.
        Directory.Delete(_toolDir, True)
    End Sub

    <Fact>
    Public Sub ConnectLoadsTheToolsFolderAndTheLicences()
        ' The description begins with a line feed.
        Assert.Equal(vbLf & "VALRETIA Werkzeuge", _addinObject.Description)
        Assert.Equal("https://www.cad-partner.example", Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Unigraphics Solutions\Solid Edge\Version 110\StartupPage\CurrentLinks", "Sample CAD Partner", Nothing))
        Assert.Equal(1, _addinObject.Sinks.Count)
        ' The init record holds the language and the type name of the application object passed to
        ' the tool.
        Assert.Contains("init de-DE Application", VALRETIATool.Calls)
        Dim tools = mod_Commands.m_AddinTools.Tools
        Assert.Contains(tools, Function(t) t.ToolShortName = "FreeTl" AndAlso t.IsInitalised)
        ' Without any licence, no tool that needs one is licensed or initialised.
        Assert.All(tools.Where(Function(t) t.NeedsLicense), Sub(t) Assert.False(t.IsLicensed OrElse t.IsInitalised))
    End Sub

    <Fact>
    Public Sub ConnectToEnvironmentPlacesTheCommandsOnTheRibbon()
        Dim part As Environment = _app.Environments.Item("Part")
        ' Only the free tool's command reaches Part; the deployed tools are unlicensed and add
        ' none.
        Assert.Equal({FREE_ID}, part.AddInCommandIDs)
        ' The command name is a prefix, the short name and a two-digit suffix, followed by the
        ' caption, status bar text and description, separated by line feeds.
        Assert.Equal("VALRETIA_TOOLSFreeTl00" & vbLf & "Run" & vbLf & "Runs the test now" & vbLf & "Runs the test", part.AddInCommandNames(0))
        Dim button As CommandBarButton = part.CommandBars.Buttons.Single()
        Assert.Equal("VALRETIA Werkzeuge" & vbLf & "Tests", button.Caption)
        ' Style 3 is taken from the tool's GetCommandStyle.
        Assert.Equal(3, button.Style)
        Assert.Equal(FREE_ID, button.HelpContextId) ' the id rounded down to the hundred
        ' The tool gives no icon file, so a default image is used.
        Assert.EndsWith("Wolke.png", button.FaceFile)
        ' Detail gets no commands because the tool returns Nothing for every CATID except one.
        Assert.Empty(_app.Environments.Item("Detail").AddInCommandIDs)
    End Sub

    <Fact>
    Public Sub CommandUpdateUIReportsTheToolStateAndChangedTexts()
        Dim sink As ISEAddInEventsEx = _addinObject.Sinks.Single()
        Dim flags As Integer, text As String = Nothing, bmp As Integer
        ' Flags 1 comes from the tool's GetUpdatedUICommand.
        sink.OnCommandUpdateUI(FREE_ID, flags, text, bmp)
        Assert.Equal(1, flags)
        VALRETIATool.Caption = "Run again"
        sink.OnCommandUpdateUI(FREE_ID, flags, text, bmp)
        ' 1025 is 1 plus 1024; the 1024 bit comes with the new text, which is passed back as
        ' "caption=Run again".
        Assert.Equal(1025, flags) ' enabled, with a changed text
        Assert.Equal("caption=Run again", text)
        ' An id that no tool owns is disabled.
        text = Nothing
        ' No tool owns id 4200.
        sink.OnCommandUpdateUI(4200, flags, text, bmp)
        Assert.Equal(0, flags)
        Assert.Null(text)
    End Sub

    <Fact>
    Public Sub ReconnectedEnvironmentsSetUpTheirButtonsOnTheNextUIPoll()
        Dim button As CommandBarButton = _app.Environments.Item("Part").CommandBars.Buttons.Single()
        ' Style and help id are cleared so the test can show that the next UI poll sets them
        ' again.
        button.Style = 0
        button.HelpContextId = 0
        ' Solid Edge connects again with the buttons it kept; each environment's own commands style them.
        For Each env As Environment In _app.Environments
            ' False is passed as the first-time flag, as when Solid Edge reconnects environments
            ' whose buttons it kept.
            _addin.OnConnectToEnvironment(env.CATID, env, False)
        Next
        ' The poll that styles the button runs in Part, the environment that owns the command.
        _app.ActivateEnvironment("Part")
        Dim flags As Integer, text As String = Nothing, bmp As Integer
        _addinObject.Sinks.Single().OnCommandUpdateUI(FREE_ID, flags, text, bmp)
        Assert.Equal(3, button.Style)
        Assert.Equal(FREE_ID, button.HelpContextId)
    End Sub

    <Fact>
    Public Sub CommandStartsTheToolCommandWithTheActiveDocument()
        ' Adding a part document makes Part1.par the active document that the command receives.
        _app.Documents.AddDocument(New SolidEdgePart_VALRETIA.PartDocument())
        Dim sink As ISEAddInEventsEx = _addinObject.Sinks.Single()
        ' The unowned id starts nothing, so only one start is recorded.
        sink.OnCommand(4200)
        sink.OnCommand(FREE_ID)
        ' The tool receives command index 0 and the active document.
        Assert.Equal("start 0 Part1.par", VALRETIATool.Calls.Last())
        Assert.Single(VALRETIATool.Calls.Where(Function(c) c.StartsWith("start")))
    End Sub

    <Fact>
    Public Sub EnvironmentActivationWarnsOnceOfTheMissingLicence()
        ' The Application environment has no tools, so no warning is shown.
        _app.ActivateEnvironment("Application")
        Assert.Empty(_closer.Shown)
        _app.ActivateEnvironment("Part")
        _app.ActivateEnvironment("Detail")
        ' Exactly one message is shown across Part and Detail.
        Assert.Equal(1, _closer.Shown.Count)
        Assert.Contains("Ungültige Lizenz", _closer.Shown(0))
    End Sub

    <Fact>
    Public Sub DisconnectTerminatesTheToolsAndUnhooksTheEvents()
        ' A shutdown disconnect terminates the tools and removes the event sink.
        _addin.OnDisconnection(SeDisconnectMode.seDisconnectAtShutdown)
        Assert.Equal("terminate", VALRETIATool.Calls.Last())
        Assert.Empty(_addinObject.Sinks)
    End Sub

    <Fact>
    Public Sub UnreachableGlobalFolderWithoutASyncedCopyFallsBackToTheDefault()
        Dim tools = mod_Commands.m_AddinTools
        ' An empty offline folder under AppData, so no synced copy is available.
        Dim offline = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "VALRETIA\VALRETIA_Tools", "Offline")
        Dim PrefPath = SEAddinToolInfo.ToolsRegistryPath(False, 110)
        Dim before As Object = Microsoft.Win32.Registry.GetValue(PrefPath, "GlobalPreferencesPath", "")
        Directory.CreateDirectory(offline)
        ' An empty last sync date means no sync is recorded.
        Microsoft.Win32.Registry.SetValue(SEAddinToolInfo.ToolsRegistryPath(True, 110), "GlobalsLastSyncDate", "")
        Try
            ' A UNC path to a host that cannot be reached.
            Microsoft.Win32.Registry.SetValue(PrefPath, "GlobalPreferencesPath", "\\nohost\share")
            ' ToolPath is assigned its own value so that its setter runs with the registry changed
            ' above.
            tools.ToolPath = tools.ToolPath
            Assert.Equal(tools.DefaultGlobalPreferencesPath, tools.GlobalPreferencesPath)
            Assert.False(tools.GlobalPathIsOffline OrElse tools.GlobalPathExists)
        Finally
            ' Restores the earlier value, or "" when none was set.
            Microsoft.Win32.Registry.SetValue(PrefPath, "GlobalPreferencesPath", before)
            Directory.Delete(offline, True)
        End Try
    End Sub

    <Fact>
    Public Sub RegistrationWithoutTheSetupReportsTheError()
        Dim out As New StringWriter, std As TextWriter = Console.Out
        ' Console output is captured to read the registration messages. In Finally, output is
        ' restored and the registration is undone even if registering throws.
        Console.SetOut(out)
        Try
            VALRETIAAddin.RegisterFunction(GetType(VALRETIAAddin))
        Finally
            Console.SetOut(std)
            VALRETIAAddin.UnregisterFunction(GetType(VALRETIAAddin))
        End Try
        Assert.Contains("Register for environment", out.ToString())
        Assert.Contains("Registration error: ", out.ToString())
    End Sub
End Class
