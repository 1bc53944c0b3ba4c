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
    Private Shared ReadOnly SETools As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)
    Private ReadOnly _global As String = Path.Combine(Path.GetTempPath(), "clstab_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _closer As New DialogCloser()
    Private ReadOnly _app As New Application(110)
    Private ReadOnly _doc As New DraftDocument
    Private ReadOnly _background As Sheet
    Private ReadOnly _sheet As Sheet
    Private ReadOnly _tool As New VALRETIATool

    Public Sub New()
        Directory.CreateDirectory(_global)
        File.Copy(Path.Combine(SETools, "Preferences", "ClsTab.xml"), Path.Combine(_global, "ClsTab.xml"))
        _app.Documents.AddDocument(_doc)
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

    Private Function Init(Optional ByVal App As Application = Nothing) As Boolean
        Dim info As New VALRETIAToolInfo
        info.GetLanguage()
        info.SetLanguage("en-US")
        Return _tool.InitializeToolEx(info.GetLanguage(), If(App, _app), _global)
    End Function

    ''' <summary>Starts a command on the active document; a run-and-terminate command then ends as in Solid Edge.</summary>
    Private Sub Run(ByVal CmdIndex As Short)
        _tool.StartCommand(CmdIndex, CObj(_app.ActiveDocument))
        If _app.ActiveCommand IsNot Nothing AndAlso _app.ActiveCommand.Flags = 1 Then _app.ActiveCommand.Done = True
    End Sub

    Private Function Table(ByVal s As Sheet) As Group
        Return s.Groups.OfType(Of Group).SingleOrDefault(Function(g) g.UserDefinedName = "ToleranceTable")
    End Function

    Private Function Texts(ByVal g As Group) As List(Of String)
        Return g.TextBoxes.OfType(Of TextBox).Select(Function(t) t.Text).ToList()
    End Function

    Private Function Stored(ByVal s As Sheet) As String
        Dim attrs As New VALRETIA.SolidEdge.Model.SEAttributes With {.AttributeListName = "PBUSETools"}
        Return attrs.GetAttributeByName(s, "TolTableAttr")
    End Function

    <Fact>
    Public Sub ToolInfoCommandTableAndActivationAsTheAddinReadsThem()
        Dim info As New VALRETIAToolInfo
        Assert.Equal("en-US", info.GetLanguage())
        Assert.Equal({"ClsTab", "Tolerance Table", "{E09F1CA6-8902-413e-A2F4-EEC3C46D4392}"}, {info.GetToolShortName(), info.GetToolName(), info.GetToolKey()})
        Assert.Equal({4, 110}, {info.GetToolIndex(), info.GetToolSEVersion()})
        info.SetLanguage("de-DE")
        Assert.Equal("Toleranztabelle", info.GetToolName())

        Assert.True(Init())
        Assert.Equal(3, _tool.GetCommandCount())
        Assert.Equal({"Tolerance table", "Table settings", "Delete table"}, {_tool.GetCommandText(0), _tool.GetCommandText(1), _tool.GetCommandText(2)})
        Assert.Equal("ClsTab_Refresh.png", _tool.GetCommandIconFile(0))
        Assert.Equal({0, 1, 2}, _tool.GetEnvironmentCommands(DETAIL_ENV))
        Assert.Null(_tool.GetEnvironmentCommands("{26618395-09d6-11d1-ba07-080036230602}"))
        Assert.Equal({1, 1, 1}, {_tool.GetUpdatedUICommand(0), _tool.GetUpdatedUICommand(1), _tool.GetUpdatedUICommand(2)})
        ' On a background sheet only Delete is offered; a part document offers nothing.
        _doc.ActiveSheet = _background
        Assert.Equal({0, 0, 1}, {_tool.GetUpdatedUICommand(0), _tool.GetUpdatedUICommand(1), _tool.GetUpdatedUICommand(2)})
        _app.Documents.AddDocument(New SolidEdgePart_VALRETIA.PartDocument())
        Assert.Equal(0, _tool.GetUpdatedUICommand(2))

        ' The header translations are stored in the global path for the tables in several languages.
        Dim translations As String = File.ReadAllText(Path.Combine(_global, "Translations.xml"))
        Assert.Contains("CLSTAB_HEADERS", translations)
        Assert.Contains("Passmaß", translations)
        Assert.Contains("Deviation", translations)
    End Sub

    <Fact>
    Public Sub AnEmptySheetGetsTheHeaderAndItsSettingsOnTheSheet()
        Assert.True(Init())
        Run(0)
        Dim g As Group = Table(_sheet)
        Assert.Equal({"Passmaß", "Abmaß"}, Texts(g))
        Assert.Same(g.TextBoxes.Item(1), _sheet.TextBoxes.Item(1))
        Assert.StartsWith("<?xml", Stored(_sheet))
        Assert.Contains("<TolTableProperties1", Stored(_sheet))
        ' The drawing unit is set back when Solid Edge ends the command.
        Assert.Equal(1, _doc.UnitsOfMeasure.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units)
        Assert.Null(_app.ActiveCommand)
    End Sub

    <Fact>
    Public Sub EraseRemovesTheTableAndItsSettings()
        Assert.True(Init())
        Run(0)
        Run(2)
        Assert.Null(Table(_sheet))
        Assert.Equal(0, _sheet.TextBoxes.Count)
        Assert.Equal("", Stored(_sheet))
        Assert.Equal(1, CType(_app.ActiveWindow, SheetWindow).UpdateCount)
    End Sub

    <Fact>
    Public Sub OnABackgroundSheetNoTableIsDrawnAndEraseOnlyClearsItsSettings()
        Assert.True(Init())
        TolTablePreferences.SavePasTabAttributes(_background, New TolTablePreferences)
        _doc.ActiveSheet = _background
        Run(0)
        Assert.Null(Table(_background))
        Run(2)
        Assert.Equal("", Stored(_background))
    End Sub

End Class
