Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The licence manager's main window, opened as a user opens it, in the deployed folder beside the tools.
Public Class LicensingTests
    Implements IDisposable
    ''' <summary>
    ''' Closes the dialogs the form opens during a test. Its Answer, Shown and Inspect members are
    ''' used below to choose the reply, read the messages shown and look at the forms opened.
    ''' </summary>
    Private ReadOnly _closer As New SEHost.DialogCloser()
    ''' <summary>
    ''' Languages folder beside the SEHost assembly, which is where the form looks for its text
    ''' files in the deployed layout.
    ''' </summary>
    Private ReadOnly _langDir As String = Path.Combine(Path.GetDirectoryName(GetType(SEHost.SEHost).Assembly.Location), "Languages")
    ' The texts are looked up under the entry assembly's name, which in a test run is the test runner's.
    Private ReadOnly _entryName As String = Assembly.GetEntryAssembly().GetName().Name
    Private ReadOnly _form As Licensing.frmMain

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own language file copies
    ''' and a freshly shown main window.
    ''' </summary>
    Public Sub New()
        For Each f As String In Directory.GetFiles(_langDir, "Licensing_lan_*.txt")
            ' Each Licensing_lan_*.txt is copied under the entry assembly's name; for example,
            ' Licensing_lan_de.txt becomes <runner>_lan_de.txt. Overwriting means leftovers from
            ' an earlier run do not make Copy throw.
            File.Copy(f, Path.Combine(_langDir, Path.GetFileName(f).Replace("Licensing_", _entryName & "_")), True)
        Next
        _form = New Licensing.frmMain()
        _form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose removes only the copies made by the constructor, so the Languages folder ends up
        ' as it was before the test.
        _form.Dispose()
        _closer.Dispose()
        For Each f As String In Directory.GetFiles(_langDir, _entryName & "_lan_*.txt")
            File.Delete(f)
        Next
    End Sub

    Private Function Tools() As SEAddinTools
        ' Reads the form's private MyTools field by reflection. If the field is renamed, GetField
        ' returns Nothing and this call fails.
        Return CType(GetType(Licensing.frmMain).GetField("MyTools", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form), SEAddinTools)
    End Function

    Private Sub CallPrivate(ByVal Name As String, ParamArray Args As Object())
        ' Invokes a private instance method of the form. Args must match its parameters, and an
        ' exception thrown inside arrives wrapped in a TargetInvocationException.
        GetType(Licensing.frmMain).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_form, Args)
    End Sub

    <Fact>
    Public Sub StartListsTheToolsOfTheToolsFolderAsUnlicensed()
        ' The texts are expected in German because that is the language the form starts with.
        Assert.Contains("Solid Edge 110", _form.labInstalledSEVersion.Text)
        Assert.StartsWith("Lizenzen dieses Rechners", _form.gboxLicenses.Text)
        Dim toolCount As Integer = Tools().Count
        Assert.True(toolCount > 0)
        Assert.Equal(toolCount, _form.lvwProducts.Items.Count)
        ' With no licence installed, every listed tool is unchecked.
        Assert.All(_form.lvwProducts.Items.Cast(Of ListViewItem), Sub(i) Assert.False(i.Checked))
    End Sub

    <Fact>
    Public Sub AnInvalidLicenceFileIsRefusedAndNothingCanBeSaved()
        Dim file As String = Path.GetTempFileName()
        ' The file has a comment line, a blank line, a line that is no licence data and a tool
        ' line, so it has the shape of a licence file without its content.
        IO.File.WriteAllLines(file, {"; licence", "", "not a licence", "1:DimEd:Dimension Editor"})
        CallPrivate("OpenLicenseFile", file)
        Assert.StartsWith("Lizenzdatei ungültig", _form.gboxLicenses.Text)
        Assert.False(_form.btnSave.Enabled)
        ' After a refused file, Reread stays available while Save is disabled.
        Assert.True(_form.btnReread.Enabled)
        Assert.All(_form.lvwProducts.Items.Cast(Of ListViewItem), Sub(i) Assert.False(i.Checked))
    End Sub

    <Fact>
    Public Sub AnUnlicensedToolCannotBeSwitchedOn()
        Dim item As ListViewItem = _form.lvwProducts.Items(0)
        ' The form undoes the check on an unlicensed tool, so the item reads unchecked right after
        ' being set.
        item.Checked = True
        Assert.False(item.Checked)
        Assert.False(_form.btnSave.Enabled)
    End Sub

    <Fact>
    Public Sub GlobalPathIsSetAndReset()
        ' A new folder is made per run; the GUID in "N" format gives 32 hex digits without
        ' hyphens, so names do not clash.
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "globprefs_" & Guid.NewGuid().ToString("N"))).FullName
        Try
            _form.txtGlobalPref.Text = dir
            ' The path is applied by calling the Leave handler directly, as leaving the text box
            ' would.
            CallPrivate("txtGlobalPref_Leave", _form, EventArgs.Empty)
            Assert.Equal(dir, Tools().GlobalPreferencesPath)
        Finally
            ' The reset is done in Finally so that a failed assertion does not leave the global
            ' path on the temp folder. The lines after it check that the default path and
            ' "(Standard)" come back.
            _form.BtnPrefReset.PerformClick()
        End Try
        Assert.Equal(Tools().DefaultGlobalPreferencesPath, Tools().GlobalPreferencesPath)
        Assert.Equal("(Standard)", _form.txtGlobalPref.Text)
    End Sub

    ''' <summary>The preferences dialog of a tool (a key of the tool list), initialised as BtnPreferences does.</summary>
    Private Function PrefsDialog(ByVal ToolKey As Integer) As Licensing.Preferences
        ' The dialog gets the same tool list, program options and text lookup as the main form;
        ' the last two are read from private fields by reflection. EditMode is switched on.
        Dim prefs As New Licensing.Preferences With {.Tools = Tools(), .ToolKey = ToolKey, .EditMode = True,
            .ProgramOptions = CType(GetType(Licensing.frmMain).GetField("ProgOptions", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form), Licensing.MyProgramOptions),
            .MsgNLS = CType(GetType(Licensing.frmMain).GetField("MyNLS", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_form), VALRETIA.Framework.Text.NLS)}
        prefs.InitForm()
        Return prefs
    End Function

    ''' <summary>Sets a value in the dialog's first page, saves it in the global folder and returns the saved file.</summary>
    Private Function EditAndSave(ByVal ToolKey As Integer, ByVal Edit As Action(Of Object)) As String
        ' The target is the tool's global preferences file name placed in a new temp folder.
        Dim file As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "globprefs_" & Guid.NewGuid().ToString("N"))).FullName,
                                          Tools().Item(ToolKey).ToolGlobalPrefsFile)
        ' The default file is copied in first, so the dialog loads real preferences from the
        ' global folder.
        IO.File.Copy(Path.Combine(Tools().DefaultGlobalPreferencesPath, Path.GetFileName(file)), file)
        Try
            _form.txtGlobalPref.Text = Path.GetDirectoryName(file)
            CallPrivate("txtGlobalPref_Leave", _form, EventArgs.Empty)
            Dim prefs As Licensing.Preferences = PrefsDialog(ToolKey)
            Assert.True(prefs.IsInitialized)
            ' The first tab's first control is a PropertyGrid. Its SelectedObject is handed to
            ' Edit late-bound, so the edited property is resolved at run time.
            Edit(CType(prefs.TabControl1.TabPages(0).Controls(0), PropertyGrid).SelectedObject)
            ' Any confirmation asked on saving is answered Yes.
            _closer.Answer = DialogResult.Yes
            prefs.Show()
            prefs.BtnSave.PerformClick()
            ' The temp folder is kept and its file returned, so the caller can read what was saved
            ' after the global path has been reset.
            prefs.Close()
        Finally
            _form.BtnPrefReset.PerformClick()
        End Try
        Return file
    End Function

    <Fact>
    Public Sub ToolPreferencesAreEditedAndSavedInTheGlobalFolder()
        ' Tool key 11 exposes a GroupName property on its first page; the saved XML must contain
        ' the new value.
        Dim file As String = EditAndSave(11, Sub(page) page.GroupName = "SymbolSummary2")
        Assert.Contains("<GroupName>SymbolSummary2</GroupName>", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub TheToleranceTableReadsThePreferencesSavedHere()
        ' Tool key 4 is edited through its Schriftart property before the tool itself reads the
        ' file.
        Dim file As String = EditAndSave(4, Sub(page) page.Schriftart = "Arial")
        ' The tool (ClsTab) started with this global folder, as the add-in starts it.
        Dim info As SEAddinToolInfo = Tools().Item(4)
        ' Initialises the tool with the folder of the saved file as its global path.
        info.DoInitialize(Nothing, Nothing, Path.GetDirectoryName(file), "")
        Assert.True(info.IsInitalised)
        ' ToolOptions is a non-public shared property of the tool type, and GlobalConfig is a
        ' non-public instance property of it; Schriftart on the result is read late-bound.
        Dim options As Object = info.Tool.GetType().GetProperty("ToolOptions", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Assert.Equal("Arial", options.GetType().GetProperty("GlobalConfig", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(options).Schriftart)
    End Sub

    <Fact>
    Public Sub WithoutAGlobalFolderTheDefaultFileIsShown()
        Dim prefs As Licensing.Preferences = PrefsDialog(4)
        Assert.True(prefs.IsInitialized)
        ' Loading the default file shows no message.
        Assert.Empty(_closer.Shown)
        Assert.False(prefs.BtnSave.Enabled)
        ' The default file reports preferences version 1, and Save stays disabled because there is
        ' no global folder.
        Assert.Equal(1, CType(prefs.TabControl1.TabPages(0).Controls(0), PropertyGrid).SelectedObject.FilePrefsVersion)
    End Sub

    <Fact>
    Public Sub ToolInfoShowsTheTableOfAllTools()
        Dim rows As Integer = -1, title As String = ""
        ' Only ToolInfo forms are recorded: their caption and row count. Any other form passed in
        ' is ignored.
        _closer.Inspect = Sub(f)
                              Dim info As Licensing.ToolInfo = TryCast(f, Licensing.ToolInfo)
                              If info Is Nothing Then Exit Sub
                              title = info.Text
                              rows = info.DataListView.Items.Count
                          End Sub
        ' With no product selected, Info is expected to list every tool, so the row count must
        ' equal the tool count.
        _form.lvwProducts.SelectedItems.Clear()
        _form.btnInfo.PerformClick()
        Assert.Equal("Werkzeuge", title)
        Assert.Equal(Tools().Count, rows)
    End Sub

    <Fact>
    Public Sub LanguageSwitchRelabelsTheWindow()
        Try
            ' The menu item's Tag carries the language to switch to.
            CallPrivate("ToolStripLang_Click", New ToolStripMenuItem With {.Tag = "en-US"}, EventArgs.Empty)
            Assert.StartsWith("Licenses of this computer", _form.gboxLicenses.Text)
        Finally
            ' Switching back runs in Finally so later tests see German texts; the assertion after
            ' it checks that they do.
            CallPrivate("ToolStripLang_Click", New ToolStripMenuItem With {.Tag = "SolidEdge"}, EventArgs.Empty)
        End Try
        Assert.StartsWith("Lizenzen dieses Rechners", _form.gboxLicenses.Text)
    End Sub
End Class
