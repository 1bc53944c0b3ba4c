Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The licence manager's main window, opened as a user opens it, in the deployed folder beside the tools.
Public Class LicensingTests
    Implements IDisposable
    Private ReadOnly _closer As New SEHost.DialogCloser()
    Private ReadOnly _langDir As String = Path.Combine(Path.GetDirectoryName(GetType(SEHost.SEHost).Assembly.Location), "Languages")
    ' The texts are looked up under the entry assembly's name, which in a test run is the test runner's.
    Private ReadOnly _entryName As String = Assembly.GetEntryAssembly().GetName().Name
    Private ReadOnly _form As Licensing.frmMain

    Public Sub New()
        For Each f As String In Directory.GetFiles(_langDir, "Licensing_lan_*.txt")
            File.Copy(f, Path.Combine(_langDir, Path.GetFileName(f).Replace("Licensing_", _entryName & "_")), True)
        Next
        _form = New Licensing.frmMain()
        _form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
        _closer.Dispose()
        For Each f As String In Directory.GetFiles(_langDir, _entryName & "_lan_*.txt")
            File.Delete(f)
        Next
    End Sub

    Private Function Tools() As SEAddinTools
        Return CType(GetType(Licensing.frmMain).GetField("MyTools", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form), SEAddinTools)
    End Function

    Private Sub CallPrivate(ByVal Name As String, ParamArray Args As Object())
        GetType(Licensing.frmMain).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_form, Args)
    End Sub

    <Fact>
    Public Sub StartListsTheToolsOfTheToolsFolderAsUnlicensed()
        Assert.Contains("Solid Edge 110", _form.labInstalledSEVersion.Text)
        Assert.StartsWith("Lizenzen dieses Rechners", _form.gboxLicenses.Text)
        Dim toolCount As Integer = Tools().Count
        Assert.True(toolCount > 0)
        Assert.Equal(toolCount, _form.lvwProducts.Items.Count)
        Assert.All(_form.lvwProducts.Items.Cast(Of ListViewItem), Sub(i) Assert.False(i.Checked))
    End Sub

    <Fact>
    Public Sub AnInvalidLicenceFileIsRefusedAndNothingCanBeSaved()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllLines(file, {"; licence", "", "not a licence", "1:DimEd:Dimension Editor"})
        CallPrivate("OpenLicenseFile", file)
        Assert.StartsWith("Lizenzdatei ungültig", _form.gboxLicenses.Text)
        Assert.False(_form.btnSave.Enabled)
        Assert.True(_form.btnReread.Enabled)
        Assert.All(_form.lvwProducts.Items.Cast(Of ListViewItem), Sub(i) Assert.False(i.Checked))
    End Sub

    <Fact>
    Public Sub AnUnlicensedToolCannotBeSwitchedOn()
        Dim item As ListViewItem = _form.lvwProducts.Items(0)
        item.Checked = True
        Assert.False(item.Checked)
        Assert.False(_form.btnSave.Enabled)
    End Sub

    <Fact>
    Public Sub GlobalPathIsSetAndReset()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "globprefs_" & Guid.NewGuid().ToString("N"))).FullName
        Try
            _form.txtGlobalPref.Text = dir
            CallPrivate("txtGlobalPref_Leave", _form, EventArgs.Empty)
            Assert.Equal(dir, Tools().GlobalPreferencesPath)
        Finally
            _form.BtnPrefReset.PerformClick()
        End Try
        Assert.Equal(Tools().DefaultGlobalPreferencesPath, Tools().GlobalPreferencesPath)
        Assert.Equal("(Standard)", _form.txtGlobalPref.Text)
    End Sub

    <Fact>
    Public Sub ToolPreferencesAreEditedAndSavedInTheGlobalFolder()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "globprefs_" & Guid.NewGuid().ToString("N"))).FullName
        File.Copy(Path.Combine(Tools().DefaultGlobalPreferencesPath, "SymCol.xml"), Path.Combine(dir, "SymCol.xml"))
        Try
            _form.txtGlobalPref.Text = dir
            CallPrivate("txtGlobalPref_Leave", _form, EventArgs.Empty)
            Dim prefs As New Licensing.Preferences With {.Tools = Tools(), .ToolKey = 11, .EditMode = True,
                .ProgramOptions = CType(GetType(Licensing.frmMain).GetField("ProgOptions", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form), Licensing.MyProgramOptions),
                .MsgNLS = CType(GetType(Licensing.frmMain).GetField("MyNLS", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form), VALRETIA.Framework.Text.NLS)}
            prefs.InitForm()
            Assert.True(prefs.IsInitialized)
            Dim page As Object = CType(prefs.TabControl1.TabPages(0).Controls(0), PropertyGrid).SelectedObject
            page.GroupName = "SymbolSummary2"
            _closer.Answer = DialogResult.Yes
            prefs.Show()
            prefs.BtnSave.PerformClick()
            prefs.Close()
            Assert.Contains("<GroupName>SymbolSummary2</GroupName>", File.ReadAllText(Path.Combine(dir, "SymCol.xml")))
        Finally
            _form.BtnPrefReset.PerformClick()
        End Try
    End Sub

    <Fact>
    Public Sub ToolInfoShowsTheTableOfAllTools()
        Dim rows As Integer = -1, title As String = ""
        _closer.Inspect = Sub(f)
                              Dim info As Licensing.ToolInfo = TryCast(f, Licensing.ToolInfo)
                              If info Is Nothing Then Exit Sub
                              title = info.Text
                              rows = info.DataListView.Items.Count
                          End Sub
        _form.lvwProducts.SelectedItems.Clear()
        _form.btnInfo.PerformClick()
        Assert.Equal("Werkzeuge", title)
        Assert.Equal(Tools().Count, rows)
    End Sub

    <Fact>
    Public Sub LanguageSwitchRelabelsTheWindow()
        Try
            CallPrivate("ToolStripLang_Click", New ToolStripMenuItem With {.Tag = "en-US"}, EventArgs.Empty)
            Assert.StartsWith("Licenses of this computer", _form.gboxLicenses.Text)
        Finally
            CallPrivate("ToolStripLang_Click", New ToolStripMenuItem With {.Tag = "SolidEdge"}, EventArgs.Empty)
        End Try
        Assert.StartsWith("Lizenzen dieses Rechners", _form.gboxLicenses.Text)
    End Sub
End Class
