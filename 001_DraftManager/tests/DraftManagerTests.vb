Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Calls the tool as the add-in (012) does once the licence check has passed, on the Solid Edge stand-in
''' with a Teamcenter store folder: assembly 1000 holds parts 2000 and 3000 and subassembly 4000 (part 5000).
''' </summary>
Public Class DraftManagerTests
    Implements IDisposable

    ''' <summary>
    ''' Environment GUID given to GetEnvironmentCommands; the first test expects command index 0 for
    ''' it, as for the second GUID, and Nothing for the third.
    ''' </summary>
    Private Const PART_ENV As String = "{26618396-09d6-11d1-ba07-080036230602}"
    ''' <summary>
    ''' StartCommand raises BeforeCommandRun with this ID, and the open tests raise AfterCommandRun
    ''' with the same ID.
    ''' </summary>
    Private Const CMD_ID As Integer = 1000
    ''' <summary>
    ''' Reference time for file dates: models get T0 and drafts T0 plus one day, so a draft counts
    ''' as current; 2000.dft is later set to T0 minus one day and so shows coral.
    ''' </summary>
    Private Shared ReadOnly T0 As New DateTime(2026, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own folder, and Dispose deletes
    ''' it; tests share no files.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "dftmgr_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Store As String = Path.Combine(Root, "store")
    Private ReadOnly Cache As String = Path.Combine(Root, "cache")
    ''' <summary>
    ''' The version given here is the one the tool expects (GetToolSEVersion returns 109); setting
    ''' App.Version to 110 makes InitTool fail.
    ''' </summary>
    Private ReadOnly App As New SolidEdgeFramework_VALRETIA.Application(109)
    Private ReadOnly Top As AssemblyDocument
    ''' <summary>
    ''' Occurrences of the top assembly by document name, so ShowsOnlyTheCheckedParts can read each
    ''' Visible flag.
    ''' </summary>
    Private ReadOnly Occ As New Dictionary(Of String, Occurrence)
    Private Tool As VALRETIATool
    ''' <summary>
    ''' Collects the texts of shown message boxes in Shown; tests check it stays empty or holds the
    ''' refusal text.
    ''' </summary>
    Private ReadOnly Closer As New SEHost.DialogCloser()

    Public Sub New()
        Directory.CreateDirectory(Store)
        ' A non-empty login counts as a logged-in user; the no-login test overwrites this file
        ' with an empty text.
        File.WriteAllText(Path.Combine(Store, "Login.txt"), "alice")
        ' One "internal=display" pair per line; the filter drop-down lists the display names in
        ' this order.
        File.WriteAllText(Path.Combine(Store, "Types.txt"), "Asm=Assembly" & vbLf & "Prt=Part" & vbLf & "Std=Standard part")
        ' Item 2000 also holds a PDF, which never shows in the list, so only .dft files are
        ' drafts; 3000 and 4000 have no draft and give a row without one.
        AddItem("1000", "Asm", "1000.asm", "1000.dft")
        AddItem("2000", "Prt", "2000.par", "2000.dft", "2000-2.dft", "2000.pdf")
        AddItem("3000", "Std", "3000.par")
        AddItem("4000", "Asm", "4000.asm")
        ' 5000 sits only under subassembly 4000, so it is listed only after reading one more
        ' level.
        AddItem("5000", "Prt", "5000.par", "5000.dft")
        ' 2000.dft was drawn before the last change of its model
        File.SetLastWriteTimeUtc(Path.Combine(Store, "2000", "A", "2000.dft"), T0.AddDays(-1))
        App.SolidEdgeTCE.StorePath = Store
        App.SolidEdgeTCE.CachePath = Cache
        ' Models and two drafts are checked out into the cache; 2000-2.dft stays only in the
        ' store, so its row has no dataset name and is not green.
        For Each f As String In {"1000.asm", "2000.par", "3000.par", "4000.asm", "5000.par", "1000.dft", "2000.dft"}
            ' The item ID is the first four characters, which holds because every name here starts
            ' with its four-digit ID, e.g. "2000-2.dft" gives "2000".
            App.SolidEdgeTCE.CheckOutDocumentsFromTeamCenterServer(f.Substring(0, 4), "A", True, f, DocumentDownloadLevel.DownLoad_Default)
        Next

        ' Subassembly 4000 with part 5000 forms the second level of the structure.
        Dim SubAsm As AssemblyDocument = Model(New AssemblyDocument, "4000.asm")
        SubAsm.Occurrences.Add(Model(New SolidEdgePart_VALRETIA.PartDocument, "5000.par"))
        Top = Model(New AssemblyDocument, "1000.asm")
        For Each d As SolidEdgeDocument In {Model(New SolidEdgePart_VALRETIA.PartDocument, "2000.par"), Model(New SolidEdgePart_VALRETIA.PartDocument, "3000.par"), SubAsm}
            Occ(d.Name) = Top.Occurrences.Add(d)
        Next
        ' Adding the top assembly makes it App.ActiveDocument, which StartCommand hands to the
        ' tool; a later AddDocument replaces it.
        App.Documents.AddDocument(Top)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Forms are closed before TerminateTool so a form's closing work runs first; ToList copies
        ' OpenForms because closing removes entries from it while it is walked.
        For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        If Tool IsNot Nothing Then Tool.TerminateTool()
        Closer.Dispose()
        Directory.Delete(Root, True)
    End Sub

    Private Sub AddItem(ByVal Id As String, ByVal Type As String, ByVal ParamArray Files As String())
        Dim folder As String = Path.Combine(Store, Id, "A")
        Directory.CreateDirectory(folder)
        ' Every revision is "A", status Released and not checked out; a test appends a second
        ' CheckedOutBy line to mark another user.
        File.WriteAllText(Path.Combine(folder, "Revision.txt"), "Type=" & Type & vbLf & "Name=Item " & Id & vbLf & "Status=Released" & vbLf & "CheckedOutBy=")
        For Each f As String In Files
            ' The content does not matter, only that the file exists and has the write time set
            ' below.
            File.WriteAllText(Path.Combine(folder, f), f)
            ' drafts are newer than their models
            File.SetLastWriteTimeUtc(Path.Combine(folder, f), If(f.EndsWith(".dft"), T0.AddDays(1), T0))
        Next
    End Sub

    Private Function Model(Of T As SolidEdgeDocument)(ByVal Doc As T, ByVal Name As String) As T
        ' Solid Edge reports Windows paths (MONO_IOMAP lets the file calls take them)
        Doc.FullName = Cache & "\" & Name
        Doc.Name = Name
        Return Doc
    End Function

    ''' <summary>InitializeToolEx2 with the add-in object, as 012 does for interface version 2.</summary>
    Private Function InitTool() As Boolean
        ' A new tool on each call; a test that calls twice works on the second one.
        Tool = New VALRETIATool
        Dim AddIn As Object = New AddIn(App, "{00000000-0000-0000-0000-000000000001}")
        ' Returns False when Solid Edge has no Teamcenter or runs another version, as the
        ' locked-command test shows.
        Return Tool.InitializeToolEx2("en-US", AddIn, "")
    End Function

    ''' <summary>The user clicks the ribbon button: Solid Edge raises BeforeCommandRun, then the add-in starts the command.</summary>
    Private Function StartCommand() As Form
        App.FireBeforeCommandRun(CMD_ID)
        Tool.StartCommand(0, CObj(App.ActiveDocument))
        ' Returns Nothing when the command was refused; SingleOrDefault would throw if two live
        ' forms of that name were open.
        Return System.Windows.Forms.Application.OpenForms.Cast(Of Form)().SingleOrDefault(Function(f) f.Name = "ModelsAndDrafts" AndAlso Not f.IsDisposed)
    End Function

    ''' <summary>A control or item of the form (its Friend WithEvents property).</summary>
    Private Shared Function Ctl(ByVal Frm As Form, ByVal Name As String) As Object
        ' VB exposes WithEvents members as non-public properties, so those are tried first and
        ' plain fields after; an unknown name ends in a NullReferenceException.
        Dim p As PropertyInfo = Frm.GetType().GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance)
        If p IsNot Nothing Then Return p.GetValue(Frm)
        Return Frm.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Frm)
    End Function

    Private Shared Function List(ByVal Frm As Form) As ListView
        Return CType(Ctl(Frm, "ListView1"), ListView)
    End Function

    Private Shared Function Button(ByVal Frm As Form, ByVal Name As String) As ToolStripItem
        Return CType(Ctl(Frm, Name), ToolStripItem)
    End Function

    ''' <summary>Rows as "item/rev model draftfile" (display columns 0, 3 and 5), sorted.</summary>
    Private Shared Function Rows(ByVal Frm As Form) As String()
        ' Ordinal sort makes the order independent of the list's own sorting and culture:
        ' "2000-2.dft" comes before "2000.dft" since '-' sorts below '.'.
        Return (From r As ListViewItem In List(Frm).Items Select Row(r)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    Private Shared Function Row(ByVal r As ListViewItem) As String
        ' Trim removes the trailing blank of a row without draft: "3000/A 3000.par " becomes
        ' "3000/A 3000.par".
        Return (r.SubItems(0).Text & " " & r.SubItems(3).Text & " " & r.SubItems(5).Text).Trim()
    End Function

    Private Shared Sub Check(ByVal Frm As Form, ByVal ParamArray RowTexts As String())
        For Each r As ListViewItem In List(Frm).Items
            ' Every row is set, so rows not named are unchecked.
            r.Checked = RowTexts.Contains(Row(r))
        Next
    End Sub

    <Fact>
    Public Sub OffersOneCommandInPartAndAssemblyEnvironments()
        Dim Info As New VALRETIAToolInfo
        Info.SetLanguage("en-US")
        Assert.Equal("en-US", Info.GetLanguage())
        Assert.Equal("DftMgr", Info.GetToolShortName())
        Assert.Equal("TC Drawing Manager", Info.GetToolName())
        Assert.Equal(10, Info.GetToolIndex())
        Assert.Equal(109, Info.GetToolSEVersion())
        Assert.Equal("{956D0F7F-2A1F-4709-B44D-F27BD21DBDFD}", Info.GetToolKey())

        Assert.True(InitTool())
        Assert.Equal(1, Tool.GetCommandCount())
        Assert.Equal("Drawing Manager", Tool.GetCommandText(0))
        Assert.Equal("Teamcenter:1:1", Tool.GetCommandGroup(0))
        Assert.Equal("DftMgr.png", Tool.GetCommandIconFile(0))
        Assert.Equal({0}, Tool.GetEnvironmentCommands(PART_ENV))
        Assert.Equal({0}, Tool.GetEnvironmentCommands("{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}"))
        Assert.Null(Tool.GetEnvironmentCommands("{08244193-B78D-11D2-9216-00C04F79BE98}"))
        ' 1 means enabled while a user is logged in; without login the same call returns 0.
        Assert.Equal(1, Tool.GetUpdatedUICommand(0))

        ' the floating form hides while Solid Edge is minimised
        Dim Frm As Form = StartCommand()
        ' Visibility follows the window state only when the tool is polled through
        ' GetUpdatedUICommand.
        App.WindowState = 1
        Tool.GetUpdatedUICommand(0)
        Assert.False(Frm.Visible)
        App.WindowState = 0
        Tool.GetUpdatedUICommand(0)
        Assert.True(Frm.Visible)
    End Sub

    <Fact>
    Public Sub ListsTheModelsWithTheirDrafts()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()

        ' One row per model and draft, and one row for a model without draft; 5000 is missing
        ' because only the first level is read.
        Assert.Equal({"1000/A 1000.asm 1000.dft", "2000/A 2000.par 2000-2.dft", "2000/A 2000.par 2000.dft", "3000/A 3000.par", "4000/A 4000.asm"}, Rows(Frm))
        ' Row texts are unique here, so they serve as keys.
        Dim ByRow = List(Frm).Items.Cast(Of ListViewItem)().ToDictionary(Function(r) Row(r))
        ' type display name, item name, status, dataset name of a cached draft
        Assert.Equal({"1000/A", "Item 1000", "Assembly", "1000.asm", "Released", "1000.dft", "1000"}, ByRow("1000/A 1000.asm 1000.dft").SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray())
        ' cached and up to date: green; cached but older than the model: coral; only on the server: no colour
        Assert.Equal(Drawing.Color.LightGreen, ByRow("1000/A 1000.asm 1000.dft").BackColor)
        Assert.Equal(Drawing.Color.LightCoral, ByRow("2000/A 2000.par 2000.dft").BackColor)
        ' Column 6 stays empty for a draft not yet in the cache.
        Assert.Equal("", ByRow("2000/A 2000.par 2000-2.dft").SubItems(6).Text)
        Assert.NotEqual(Drawing.Color.LightGreen, ByRow("2000/A 2000.par 2000-2.dft").BackColor)
        Assert.True(Button(Frm, "TSBOpenDraft").Enabled)
        Assert.True(Button(Frm, "TSBShowMarked").Enabled)
        Assert.Equal("Teamcenter ON", CType(Ctl(Frm, "StatusInfo"), ToolStripItem).Text)
        Assert.Empty(Closer.Shown)
    End Sub

    <Fact>
    Public Sub ACachedDraftCheckedOutByAnotherUserHasAnOpaqueTextColour()
        ' The appended line follows the empty one, so item 1000 reads as checked out by another
        ' user.
        File.AppendAllText(Path.Combine(Store, "1000", "A", "Revision.txt"), vbLf & "CheckedOutBy=bob")
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        Dim Other As ListViewItem = List(Frm).Items.Cast(Of ListViewItem)().Single(Function(r) Row(r) = "1000/A 1000.asm 1000.dft")
        ' The text colour is this exact ARGB value with full opacity.
        Assert.Equal(Drawing.Color.FromArgb(255, &HFF, &H8B, &H1B), Other.ForeColor)
    End Sub

    <Fact>
    Public Sub OpensTheCheckedDraftsWhenTheCommandHasEnded()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        ' One cached and one uncached draft of the same model.
        Check(Frm, "2000/A 2000.par 2000.dft", "2000/A 2000.par 2000-2.dft")

        ' The click ends the command and downloads the missing draft, but nothing is opened yet:
        ' only the assembly is a document.
        Button(Frm, "TSBOpenDraft").PerformClick()
        ' the command has ended (its form is closed), the draft missing in the cache is downloaded
        Assert.False(Frm.Visible)
        Assert.True(File.Exists(Path.Combine(Cache, "2000-2.dft")))
        Assert.Equal(1, App.Documents.Count)

        ' The checked drafts open only when AfterCommandRun arrives for the command.
        App.FireAfterCommandRun(CMD_ID)
        Dim Opened As String() = (From d As SolidEdgeDocument In App.Documents Where d.Type = DocumentTypeConstants.igDraftDocument Select d.Name).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
        Assert.Equal({"2000-2.dft", "2000.dft"}, Opened)
        Assert.True(App.DisplayAlerts)
        ' another command's end opens nothing again
        App.FireAfterCommandRun(CMD_ID)
        ' Still three documents: the assembly and the two drafts.
        Assert.Equal(3, App.Documents.Count)
    End Sub

    <Fact>
    Public Sub ADraftThatCannotBeOpenedLeavesAlertsOnAndIsNotTriedAgain()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        Check(Frm, "2000/A 2000.par 2000.dft")
        Button(Frm, "TSBOpenDraft").PerformClick()
        ' The cached draft is removed between the click and the command end, so opening it fails.
        File.Delete(Path.Combine(Cache, "2000.dft"))

        ' The failure leaves FireAfterCommandRun as an exception, yet alerts end up switched on
        ' again.
        Assert.Throws(Of FileNotFoundException)(Sub() App.FireAfterCommandRun(CMD_ID))
        Assert.True(App.DisplayAlerts)
        ' The second end must not throw, so the failed draft is not pending any more.
        App.FireAfterCommandRun(CMD_ID)
    End Sub

    <Fact>
    Public Sub LoadsTheCheckedDraftsIntoTheCache()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        Check(Frm, "2000/A 2000.par 2000-2.dft")

        ' Loading only downloads and reads the list again; it opens no document.
        Button(Frm, "TSBLoadDraft").PerformClick()

        Assert.True(File.Exists(Path.Combine(Cache, "2000-2.dft")))
        ' Unchecked drafts are not downloaded.
        Assert.False(File.Exists(Path.Combine(Cache, "5000.dft")))
        ' the list is read again: the loaded draft is now cached (named, green)
        Dim Loaded As ListViewItem = List(Frm).Items.Cast(Of ListViewItem)().Single(Function(r) Row(r) = "2000/A 2000.par 2000-2.dft")
        ' The dataset name is the file name without extension.
        Assert.Equal("2000-2", Loaded.SubItems(6).Text)
        Assert.Equal(Drawing.Color.LightGreen, Loaded.BackColor)
        Assert.Equal(1, App.Documents.Count)
    End Sub

    <Fact>
    Public Sub ShowsOnlyTheCheckedParts()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        Check(Frm, "2000/A 2000.par 2000.dft")

        Button(Frm, "TSBShowMarked").PerformClick()

        Assert.True(Occ("2000.par").Visible)
        Assert.False(Occ("3000.par").Visible)
        Assert.False(Occ("4000.asm").Visible)
        ' Screen updating is on again after the occurrences were shown and hidden.
        Assert.True(App.ScreenUpdating)
    End Sub

    <Fact>
    Public Sub HidesTheRowsOfAFilteredItemType()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        Dim Filter As ToolStripSplitButton = CType(Button(Frm, "TSBFilter"), ToolStripSplitButton)
        ' A heading item "Item types" comes first, then the display names from Types.txt;
        ' separators are left out of the comparison.
        Assert.Equal({"Item types", "Assembly", "Part", "Standard part"}, Filter.DropDownItems.Cast(Of ToolStripItem)().Where(Function(i) TypeOf i IsNot ToolStripSeparator).Select(Function(i) i.Text).ToArray())

        ' Clicking a type marks it; the split button's own click applies or removes the filter.
        Filter.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Part").PerformClick()
        Filter.PerformButtonClick()

        ' The Part row of item 2000 is gone; its two drafts went with it.
        Assert.Equal({"1000/A 1000.asm 1000.dft", "3000/A 3000.par", "4000/A 4000.asm"}, Rows(Frm))
        ' While a filter is applied the button text reads "Off"; the next click shows all five
        ' rows again.
        Assert.Equal("Off", Filter.Text)
        Filter.PerformButtonClick()
        Assert.Equal(5, List(Frm).Items.Count)
    End Sub

    <Fact>
    Public Sub ReadsAgainWithMoreLevels()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        Dim Levels As ToolStripComboBox = CType(Button(Frm, "TSComboLevels"), ToolStripComboBox)
        Assert.False(Rows(Frm).Any(Function(r) r.Contains("5000")))

        ' Index 1 adds one level; changing it enables Reread until the list is read again.
        Levels.SelectedIndex = 1
        Assert.True(Button(Frm, "TSBReread").Enabled)
        Button(Frm, "TSBReread").PerformClick()

        Assert.Contains("5000/A 5000.par 5000.dft", Rows(Frm))
        ' Six rows: the five first-level rows and the row of 5000.
        Assert.Equal(6, List(Frm).Items.Count)
        Assert.False(Button(Frm, "TSBReread").Enabled)
    End Sub

    <Fact>
    Public Sub SortsByAColumnAndSelectsRowsWithADraft()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        Dim LV As ListView = List(Frm)
        ' Calls the protected OnColumnClick, as a header click would raise ColumnClick.
        Dim ClickColumn = Sub(c As Integer) GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(LV, {New ColumnClickEventArgs(c)})

        ' The first click on the model column puts 4000.asm first; the second click reverses the
        ' order.
        ClickColumn(3)
        Assert.Equal("4000.asm", LV.Items(0).SubItems(3).Text)
        ClickColumn(3)
        Assert.Equal("1000.asm", LV.Items(0).SubItems(3).Text)

        ' Checks exactly the rows that have a draft; Toggle then inverts each row.
        Button(Frm, "ListMenuAllDftOn").PerformClick()
        Assert.Equal({"1000/A 1000.asm 1000.dft", "2000/A 2000.par 2000-2.dft", "2000/A 2000.par 2000.dft"}, (From r As ListViewItem In LV.Items Where r.Checked Select Row(r)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray())
        Button(Frm, "ListMenuToggle").PerformClick()
        Assert.Equal({"3000/A 3000.par", "4000/A 4000.asm"}, (From r As ListViewItem In LV.Items Where r.Checked Select Row(r)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray())
    End Sub

    <Fact>
    Public Sub KeepsPositionAndColumnWidthsForTheUser()
        Assert.True(InitTool())
        Dim Frm As Form = StartCommand()
        List(Frm).Columns(1).Width = 77
        Frm.Left = 50
        Frm.Top = 60

        Frm.Close()
        ' closing the form ends the command; the options file of the user holds the form state
        Assert.Null(App.ActiveCommand)
        ' The path follows the options class: the application data folder,
        ' VALRETIA\VALRETIA_Tools, and the tool's short name DftMgr with .xml.
        Dim Stored As String = File.ReadAllText(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\VALRETIA\VALRETIA_Tools\DftMgr.xml")
        ' Widths are stored as a list of values, so only the value 77 is looked for.
        Assert.Contains(">77<", Stored)
        Assert.Contains("<FormLeft>50</FormLeft>", Stored)

        Frm = StartCommand()
        Assert.Equal(77, List(Frm).Columns(1).Width)
        Assert.Equal(50, Frm.Left)
        Assert.Equal(60, Frm.Top)
    End Sub

    <Fact>
    Public Sub WithoutATeamcenterLoginTheCommandIsDisabledAndListsNothing()
        ' An empty login means no user is logged in: the command is disabled, yet the form opens
        ' empty with a German status text.
        File.WriteAllText(Path.Combine(Store, "Login.txt"), "")
        Assert.True(InitTool())
        Assert.Equal(0, Tool.GetUpdatedUICommand(0))
        Assert.StartsWith("No user is logged in to Teamcenter", Tool.GetCommandStatusBar(0))

        Dim Frm As Form = StartCommand()
        Assert.Equal(0, List(Frm).Items.Count)
        Assert.False(Button(Frm, "TSBOpenDraft").Enabled)
        Assert.Equal("nicht angemeldet", CType(Ctl(Frm, "StatusInfo"), ToolStripItem).Text)
    End Sub

    <Fact>
    Public Sub WithoutTeamcenterOrWithAnotherVersionTheCommandStaysLocked()
        ' An empty store path means Solid Edge runs without Teamcenter, so InitTool fails and no
        ' form opens.
        App.SolidEdgeTCE.StorePath = ""
        Assert.False(InitTool())
        Assert.StartsWith("Solid Edge does not run with Teamcenter", Tool.GetCommandStatusBar(0))
        Assert.Null(StartCommand())

        App.SolidEdgeTCE.StorePath = Store
        ' Teamcenter is back, but a version other than 109 keeps the command locked too.
        App.Version = "110.00.00.00"
        Assert.False(InitTool())
        Assert.Null(StartCommand())
    End Sub

    <Fact>
    Public Sub APartAfterAnAssemblyListsItselfWithoutTheAssemblyFunctions()
        Assert.True(InitTool())
        StartCommand().Close()
        ' The part becomes the active document for the next start.
        App.Documents.AddDocument(Model(New SolidEdgePart_VALRETIA.PartDocument, "2000.par"))

        Dim Frm As Form = StartCommand()
        ' Only the part's own rows; showing occurrences and filtering are disabled without an
        ' assembly.
        Assert.Equal({"2000/A 2000.par 2000-2.dft", "2000/A 2000.par 2000.dft"}, Rows(Frm))
        Assert.True(Button(Frm, "TSBOpenDraft").Enabled)
        Assert.False(Button(Frm, "TSBShowMarked").Enabled)
        Assert.False(Button(Frm, "TSBFilter").Enabled)
    End Sub

    <Fact>
    Public Sub ADraftAsActiveDocumentListsNothing()
        Assert.True(InitTool())
        ' A draft as active document gives an empty list and a disabled open button.
        App.Documents.AddDocument(New SolidEdgeDraft_VALRETIA.DraftDocument)
        Dim Frm As Form = StartCommand()
        Assert.Equal(0, List(Frm).Items.Count)
        Assert.False(Button(Frm, "TSBOpenDraft").Enabled)
    End Sub

    <Fact>
    Public Sub StartWithoutADocumentIsRefused()
        Assert.True(InitTool())
        ' Without a document the start shows a message ending in the German text and leaves no
        ' active command.
        Tool.StartCommand(0, Nothing)
        Assert.EndsWith(": Keine Referenz auf SE Document", Closer.Shown.Single())
        Assert.Null(App.ActiveCommand)
    End Sub

End Class
