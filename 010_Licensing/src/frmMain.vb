' Lets the user see which add-in tools on this computer are licensed and enabled, and change that,
' using either the computer's stored licenses or a license file. On load the form reads the
' program options and sets up localized texts, then checks the global preferences path. InitForm
' then sets captions and the controls that depend on admin rights, and FillForm loads the tools
' and licenses and builds the list through DisplayLicenseModel. While the code itself rebuilds the
' list, m_WaitForUserChanges is False, so the check handlers ignore those check changes; it is set
' True again afterwards. Saving writes any file licenses first and then each row's check state
' into the matching tool's enabled state.
Imports VALRETIA
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Internet
Imports VALRETIA.Framework.WinForms
Imports VALRETIA.Framework.ObjectLists
Imports System.Security.Principal
Imports System.Windows.Forms
Imports System.IO


Public Class frmMain

  ''' <summary>
  ''' Source of all localized texts; its Language follows MyTools.Culture and is set again when the
  ''' language menu changes.
  ''' </summary>
  Private MyNLS As VALRETIA.Framework.Text.NLS
  ''' <summary>
  ''' Shared error code that every GetNLString call overwrites, so it reflects only the latest
  ''' lookup; InitForm reads it right after the title lookup.
  ''' </summary>
  Private NLSErr As Integer

  Private ProgOptions As MyProgramOptions
  ''' <summary>
  ''' Set by InitForm; it decides whether users may change check boxes, the enabled group boxes and
  ''' the edit mode of the preferences form.
  ''' </summary>
  Private IsRunAsAdmin As Boolean

  ''' <summary>
  ''' Suffix added to the license group caption; it is only filled when the process lacks
  ''' administrator rights, and otherwise stays empty.
  ''' </summary>
  Private AdminHint As String = ""
  Private MyTools As SEAddinTools
  ''' <summary>
  ''' Receives the version text from InternetHelper.NewVersionAvailable when that call reports a
  ''' newer setup.
  ''' </summary>
  Private NewVersion As String

  ''' <summary>
  ''' Licenses read for the computer by ReadAllLicenses; FillForm creates this object and
  ''' RereadFromRegistry reuses it.
  ''' </summary>
  Private m_ComputerLics As VALRETIATools_Licenses
  ''' <summary>
  ''' Licenses parsed from an opened file; created on the first OpenLicenseFile call and reused for
  ''' later files.
  ''' </summary>
  Private m_FileLics As VALRETIATools_Licenses
  ''' <summary>
  ''' Set only by OpenLicenseFile after a file is accepted; StoreNewLicenses uses it to decide
  ''' whether file licenses are saved before the tool checks.
  ''' </summary>
  Private m_IsFileLicenses As Boolean
  Private m_IsRegLicenses As Boolean

  ''' <summary>
  ''' While False, lvwProducts_ItemCheck and lvwProducts_ItemChecked let check changes through
  ''' untouched, so the code can fill the list freely.
  ''' </summary>
  Private m_WaitForUserChanges As Boolean
  ''' <summary>
  ''' Created on first use in BtnPreferences_Click and kept for later calls.
  ''' </summary>
  Private MyPreferencesForm As Preferences
  ''' <summary>
  ''' Created on first use in btnInfo_Click and reused, with its GlobalInfo list cleared before each
  ''' display.
  ''' </summary>
  Private MyTooInfoForm As ToolInfo

  Private LangToolStripItems As List(Of ToolStripMenuItem)

  Private Const PROG_TITLE As String = "VALRETIA SE Tools License manager"
  ''' <summary>
  ''' Tag of the language menu entry that means "follow the SE culture"; ToolStripLang_Click turns
  ''' it into an empty preference key.
  ''' </summary>
  Private Const USE_SE_CULTURE_TAG As String = "SolidEdge"

  ''' <summary>
  ''' MyTools must exist before the NLS language is set from its Culture, and the texts must be
  ''' loaded before the path checks, because those checks show localized messages.
  ''' </summary>
  Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' Get The Options
    ProgOptions = New MyProgramOptions("")
    MyTools = New SEAddinTools

    ' Localization
    MyNLS = New VALRETIA.Framework.Text.NLS
    MyNLS.AppName = My.Application.Info.AssemblyName
    MyNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
    MyNLS.Language = MyTools.Culture

    ' A load error only warns; the form still continues with the default language.
    If MyNLS.LastError <> "" Then
      MsgBox("Error while loading texts: " & vbCrLf & MyNLS.LastError & vbCrLf & vbCrLf & "using default Language", MsgBoxStyle.Exclamation)
    End If

    ' Find the settings
    MyTools.ToolPath = My.Application.Info.DirectoryPath & "\Tools"
    ' Cases: existing path shows the saved path and warns if offline. Missing path with fallback
    ' warns, and warns again if the default folder is absent. A missing network path hides the
    ' preferences button. A missing default path warns. Any other missing path asks to switch to
    ' the default.
    If MyTools.ToolPath <> "" Then
      If MyTools.GlobalPathExists Then
        ' Path ok
        txtGlobalPref.Text = MyTools.SavedGlobalPreferencesPath
        If MyTools.GlobalPathIsOffline Then
          MsgBox(MyNLS.GetNLString("Errors.GlobalPathOffline", NLSErr, {MyTools.OfflineHours.ToString}), MsgBoxStyle.Exclamation)
        End If
      Else
        txtGlobalPref.Text = MyTools.SavedGlobalPreferencesPath
        If MyTools.GlobalPathFallbackToDefault Then
          MsgBox(MyNLS.GetNLString("Errors.GlobalPathUseDefault", NLSErr), MsgBoxStyle.Exclamation)
          If Not Directory.Exists(MyTools.GlobalPreferencesPath) Then
            MsgBox(MyNLS.GetNLString("Errors.GlobalDefaultPathError", NLSErr), MsgBoxStyle.Exclamation)
          End If
        Else
          If MyTools.GlobalPathIsOnNetwork Then
            BtnPreferences.Visible = False
          ElseIf MyTools.GlobalPreferencesPath = MyTools.DefaultGlobalPreferencesPath Then
            If Not Directory.Exists(MyTools.GlobalPreferencesPath) Then
              MsgBox(MyNLS.GetNLString("Errors.GlobalDefaultPathError", NLSErr), MsgBoxStyle.Exclamation)
            End If
          Else
            ' Only a Yes answer stores the default path; with No the missing saved path stays
            ' stored and is shown.
            Dim ret As DialogResult

            ret = MsgBox(MyNLS.GetNLString("Errors.GLobalPathNotFound", NLSErr), MsgBoxStyle.YesNo Or MsgBoxStyle.Question)
            If ret = DialogResult.Yes Then
              ' Use the default path
              MyTools.SetGlobalPath(MyTools.DefaultGlobalPreferencesPath)
              txtGlobalPref.Text = MyTools.SavedGlobalPreferencesPath
            End If
          End If
        End If
      End If
    End If
    ' The stored geometry goes through WindowsForms.CorrectWindowPositions and only then is
    ' applied to the form.
    With ProgOptions.PrivateConfig
      ' Form
      WindowsForms.CorrectWindowPositions(Me, .MainFormTop, .MainFormLeft, .MainFormWidth, .MainFormHeight)

      Me.Top = .MainFormTop
      Me.Left = .MainFormLeft
      Me.Width = .MainFormWidth
      Me.Height = .MainFormHeight

      ' An empty last path falls back to My Documents so the open dialog has a start folder.
      If .LastUsedLicPath = "" Then
        .LastUsedLicPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments
      End If
    End With

    ' The flags start False so the list filling in FillForm does not trigger the check handler
    ' logic; the flag is set True only after both setup calls.
    m_IsFileLicenses = False
    m_IsRegLicenses = False
    m_WaitForUserChanges = False


    ' Initialize Form Elemente
    InitForm(MyTools)
    FillForm(MyTools)

    ' Now we are ready to respond to user input
    m_WaitForUserChanges = True

  End Sub

  ''' <summary>
  ''' Window geometry is saved on every normal close; the abort button saves it itself, since it
  ''' ends the program with End.
  ''' </summary>
  Private Sub Mainform_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    SaveFormPosition()
  End Sub

  ''' <summary>
  ''' After OK, the file is loaded, focus goes to Save, and the file's parent folder is stored and
  ''' persisted as the next start folder.
  ''' </summary>
  Private Sub OpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenFile.Click

    OpenFileDialog.FileName = ""
    OpenFileDialog.Title = MyNLS.GetNLString("MainForm.FileDialogTitle", NLSErr)
    OpenFileDialog.InitialDirectory = ProgOptions.PrivateConfig.LastUsedLicPath

    Select Case OpenFileDialog.ShowDialog()
      Case Windows.Forms.DialogResult.Cancel
        ' do nothing
      Case Windows.Forms.DialogResult.OK
        txtInputFile.Text = OpenFileDialog.FileName.ToString
        OpenLicenseFile(OpenFileDialog.FileName.ToString)

        btnSave.Focus()
        ProgOptions.PrivateConfig.LastUsedLicPath = Directory.GetParent(OpenFileDialog.FileName).FullName
        ProgOptions.SaveMyUserChanges()
    End Select

  End Sub

  ''' <summary>
  ''' Only an existing directory is stored; the text is then redrawn from the stored value, so an
  ''' invalid entry is replaced by the saved path or the default label.
  ''' </summary>
  Private Sub txtGlobalPref_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGlobalPref.Leave
    ' save the path
    If Directory.Exists(txtGlobalPref.Text) Then
      MyTools.SetGlobalPath(txtGlobalPref.Text)
    End If
    txtGlobalPref.Text = GetPrefPathText()
  End Sub

  Private Sub btnPreferencePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreferencePath.Click
    FolderBrowserDialog.Reset()
    ' The dialog starts at the path currently in effect, which may be the default rather than the
    ' saved path.
    FolderBrowserDialog.SelectedPath = MyTools.GlobalPreferencesPath
    FolderBrowserDialog.Description = MyNLS.GetNLString("MainForm.FolderDialogTitle", NLSErr)

    Select Case FolderBrowserDialog.ShowDialog()
      Case Windows.Forms.DialogResult.Cancel
        ' do nothing
      Case Windows.Forms.DialogResult.OK
        MyTools.SetGlobalPath(FolderBrowserDialog.SelectedPath)
        txtGlobalPref.Text = MyTools.SavedGlobalPreferencesPath
    End Select

  End Sub

  Private Sub BtnPrefReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrefReset.Click
    ' An empty path resets the setting; GetPrefPathText then shows the default label for the empty
    ' saved path.
    MyTools.SetGlobalPath("")
    txtGlobalPref.Text = GetPrefPathText()
  End Sub

  Private Sub ButtonReread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReread.Click
    RereadFromRegistry()
  End Sub

  ''' <summary>
  ''' btnSave.Enabled serves as the unsaved-changes indicator. The End statement stops the process
  ''' without raising FormClosing, which is why the position is saved first. If saving fails, a
  ''' message is shown, and the program ends on every path.
  ''' </summary>
  Private Sub ButtonAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbbrechen.Click

    SaveFormPosition()

    If btnSave.Enabled Then
      Dim ret As MsgBoxResult
      Dim ret2 As Boolean

      ret = MsgBox(MyNLS.GetNLString("Save.AskSave", NLSErr), MsgBoxStyle.YesNo Or MsgBoxStyle.Question)

      If ret = MsgBoxResult.Yes Then
        ret2 = StoreNewLicenses()
        If Not ret2 Then
          MsgBox(MyNLS.GetNLString("Errors.SaveNoAdmin", NLSErr), MsgBoxStyle.Exclamation)
        End If
      End If
      End
    Else
      End
    End If

  End Sub

  ''' <summary>
  ''' After storing, the licenses are read back so the list shows the stored state; on success both
  ''' buttons are disabled afterwards.
  ''' </summary>
  Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

    Dim ret As Boolean

    ret = StoreNewLicenses()
    RereadFromRegistry()
    If Not ret Then
      MsgBox(MyNLS.GetNLString("Errors.SaveNoAdmin", NLSErr), MsgBoxStyle.Exclamation)
    Else
      btnReread.Enabled = False
      btnSave.Enabled = False
    End If

  End Sub

  ''' <summary>
  ''' With a row selected, it shows one tool's details and command table; with none selected, it
  ''' lists all tools with the tool and preferences paths.
  ''' </summary>
  Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click

    If MyTooInfoForm Is Nothing Then
      MyTooInfoForm = New ToolInfo
    End If
    MyTooInfoForm.GlobalInfo.Clear()
    MyTooInfoForm.ProgramOptions = ProgOptions

    If lvwProducts.SelectedItems.Count > 0 Then
      Dim Key As Integer
      Dim ToolInfo As SEAddinToolInfo
      Dim SECommandCount As Short
      Dim TCL As List(Of ToolCommandInfoHelper)
      Dim TCLItem As ToolCommandInfoHelper
      Dim CommandIndex As Short

      ' Row tags hold the integer tool key set in DisplayLicenseModel.
      Key = CInt(lvwProducts.SelectedItems.Item(0).Tag)

      If MyTools.ContainsKey(Key) Then
        ToolInfo = MyTools.Item(Key)


        MyTooInfoForm.Text = MyNLS.GetNLString("ToolsInfo.ToolInfo", NLSErr, {MyTools.Item(Key).AsmName})
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolName", NLSErr), MyTools.Item(Key).ToolName))
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.FileVersion", NLSErr), MyTools.Item(Key).AsmVersionNumber))
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolInternalName", NLSErr), MyTools.Item(Key).ToolShortName))
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolDescription", NLSErr), MyTools.Item(Key).ToolDescription))
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolID", NLSErr), MyTools.Item(Key).ToolIndex.ToString))
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolLanguage", NLSErr), MyTools.Item(Key).DefaultLanguage))
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolLicense", NLSErr), GetLicenseString(MyTools.Item(Key))))

        ' DoInitialize runs before CommandCount and the command arrays are read, with the current
        ' preferences and help paths.
        MyTools.Item(Key).DoInitialize(Nothing, Nothing, MyTools.GlobalPreferencesPath, MyTools.HelpPath)
        SECommandCount = CShort(ToolInfo.CommandCount)
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.ToolCommands", NLSErr), SECommandCount.ToString))
        ' zweite Tabelle füllen
        TCL = New List(Of ToolCommandInfoHelper)

        ' The parallel arrays are read at the same index, from 0 to SECommandCount minus 1; for
        ' example, a count of 3 gives rows 0, 1 and 2. A count of 0 gives the range 0 To -1, which
        ' runs no rows.
        If ToolInfo.Commands.Count > 0 Then
          For CommandIndex = 0 To CShort(SECommandCount - 1)
            TCLItem = New ToolCommandInfoHelper
            TCLItem.ID = CommandIndex
            TCLItem.Command = ToolInfo.Commands(CommandIndex)
            TCLItem.Description = ToolInfo.ToolTipTexts(CommandIndex)
            TCLItem.Message = ToolInfo.StatusBarTexts(CommandIndex)
            TCLItem.Group = ToolInfo.Groups(CommandIndex)
            TCLItem.Icon = ToolInfo.Icons(CommandIndex)
            TCLItem.Style = ToolInfo.CommandStyles(CommandIndex)
            TCL.Add(TCLItem)
          Next CommandIndex
        End If

        ' Extra rows report an invalid tool ID or a tool version that does not match, after the
        ' command table is built.
        If Not MyTools.Item(Key).HasValidID Then
          MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.WrongToolID", NLSErr), MyTools.Item(Key).ToolIndex))
        End If
        If Not MyTools.Item(Key).HasValidVersion Then
          MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr), MyTools.Item(Key).ToolSEVersion))
        End If
        MyTooInfoForm.SetupCommandList(TCL, MyNLS)
        MyTooInfoForm.ShowDialog()

        ToolInfo = Nothing
      Else
        MsgBox(MyNLS.GetNLString("ToolsInfo.ToolNotFound", NLSErr), MsgBoxStyle.Exclamation)
      End If
    Else
      ' The empty argument fills the tool placeholder of the overview caption.
      MyTooInfoForm.Text = MyNLS.GetNLString("ToolsInfo.ToolsInfo", NLSErr, {""})
      If MyTools.Count > 0 Then

        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("ToolsInfo.GlobalNamePath", NLSErr), MyTools.ToolPath))
        MyTooInfoForm.GlobalInfo.Add(New ToolGlobalInfoHelper(MyNLS.GetNLString("MainForm.GroupGlobalPreferences", NLSErr), MyTools.GlobalPreferencesPath))

        MyTooInfoForm.SetupToolList(MyTools.Tools, MyNLS)

        MyTooInfoForm.ShowDialog()
      Else
        MsgBox(MyNLS.GetNLString("ToolsInfo.NoTools", NLSErr), MsgBoxStyle.Information)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Attached to each language item in InitForm. The tag holds a language designator or the SE tag,
  ''' which is stored as an empty preference. The whole form is then rebuilt with change tracking
  ''' off.
  ''' </summary>
  Private Sub ToolStripLang_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim Key As String = CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag.ToString
    If Key = USE_SE_CULTURE_TAG Then
      Key = ""
    End If

    MyTools.SetLanguagePreference(Key)
    MyNLS.Language = MyTools.Culture

    m_WaitForUserChanges = False
    InitForm(MyTools)
    FillForm(MyTools)

    m_WaitForUserChanges = True
  End Sub

  Private Sub lvwProducts_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwProducts.ItemCheck
    ' For a non-admin user, every user change is undone by keeping the current value; during
    ' code-driven filling the flag is False, so changes pass.
    If m_WaitForUserChanges And Not IsRunAsAdmin Then
      e.NewValue = e.CurrentValue
    End If
  End Sub

  ''' <summary>
  ''' Once tracking is on, a row may stay checked only if its tool needs no license or is licensed;
  ''' any accepted change enables Save and Reread. Rows whose tag is not a known tool are always
  ''' unchecked.
  ''' </summary>
  Private Sub lvwProducts_ItemChecked(sender As System.Object, _
                                      e As System.Windows.Forms.ItemCheckedEventArgs) _
                                      Handles lvwProducts.ItemChecked
    Dim ToolInfo As SEAddinToolInfo
    Dim Tag As Integer

    If m_WaitForUserChanges Then
      Tag = CInt(e.Item.Tag)
      If MyTools.ContainsKey(Tag) Then
        ToolInfo = MyTools.Item(Tag)
        If Not ToolInfo.NeedsLicense Or (ToolInfo.NeedsLicense And ToolInfo.IsLicensed) Then
          btnSave.Enabled = True
          btnReread.Enabled = True
        Else
          e.Item.Checked = False
        End If
        ToolInfo = Nothing
      Else
        ' das Tool ist in meiner Liste nicht vorhanden
        e.Item.Checked = False
      End If
    End If

  End Sub

  Private Sub lvwProducts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwProducts.SelectedIndexChanged
    Dim Key As Integer

    ' The preferences button is enabled, and highlighted, only for a known tool that reports
    ' global preferences; with no selection the button keeps its last state.
    If lvwProducts.SelectedItems.Count > 0 Then
      Key = CInt(lvwProducts.SelectedItems.Item(0).Tag)
      If MyTools.ContainsKey(Key) Then
        ' enable preferences
        BtnPreferences.Enabled = MyTools.Item(Key).ToolHasGlobalPrefs
        If BtnPreferences.Enabled Then
          BtnPreferences.BackColor = SystemColors.MenuHighlight
        Else
          BtnPreferences.BackColor = SystemColors.Control
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Opens the shared preferences form only for a tool with at least one global preference type. It
  ''' edits only when running as admin, and shows the form only if its InitForm succeeded.
  ''' </summary>
  Private Sub BtnPreferences_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPreferences.Click
    Dim Key As Integer
    Dim ToolInfo As SEAddinToolInfo

    If lvwProducts.SelectedItems.Count > 0 Then

      Key = CInt(lvwProducts.SelectedItems.Item(0).Tag)

      If MyPreferencesForm Is Nothing Then
        MyPreferencesForm = New Preferences
      End If

      If MyTools.ContainsKey(Key) Then
        ToolInfo = MyTools.Item(Key)

        If ToolInfo.ToolGlobalPrefTypes.Count > 0 Then
          MyPreferencesForm.ProgramOptions = ProgOptions
          MyPreferencesForm.Tools = MyTools
          MyPreferencesForm.ToolKey = Key
          MyPreferencesForm.MsgNLS = MyNLS
          MyPreferencesForm.EditMode = IsRunAsAdmin
          MyPreferencesForm.InitForm()

          If MyPreferencesForm.IsInitialized Then
            MyPreferencesForm.ShowDialog()
          End If
        End If

        ToolInfo = Nothing
      End If
    End If
  End Sub

  ''' <summary>
  ''' The per-user box is usable only while the all-users message is on. InitForm's assignment of
  ''' Checked also raises this handler when it changes the state.
  ''' </summary>
  Private Sub CbxShowNewVersion_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CbxShowNewVersion.CheckedChanged
    MyTools.SetShowAllUsersVersionMessage(CbxShowNewVersion.Checked)
    CbxUserShowNewVersion.Enabled = CbxShowNewVersion.Checked
  End Sub

  Private Sub CbxUserShowNewVersion_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CbxUserShowNewVersion.CheckedChanged
    MyTools.SetShowMyVersionMessage(CbxUserShowNewVersion.Checked)
  End Sub

  ''' <summary>
  ''' Checks the current Windows identity's token for the built-in Administrators role; under UAC a
  ''' process that is not elevated gets False.
  ''' </summary>
  Private Function GetIsRunAsAdmin() As Boolean
    Dim principal As New WindowsPrincipal(WindowsIdentity.GetCurrent())
    Return principal.IsInRole(WindowsBuiltInRole.Administrator)
  End Function

  ''' <summary>
  ''' Called on load and after each language change. It rebuilds the language menu and all texts,
  ''' and recomputes admin mode and the version line. It always leaves Save and Reread disabled, so
  ''' pending edits are no longer offered for saving.
  ''' </summary>
  Private Sub InitForm(ByVal Tools As SEAddinTools)
    Dim ToolIndex As Integer
    Dim ToolStripItem As ToolStripMenuItem
    Dim ProgTitle As String
    Dim helpstring As String
    Dim Languages As List(Of KeyValuePair(Of String, String))

    ToolIndex = 0
    ' get runas mode
    IsRunAsAdmin = GetIsRunAsAdmin()

    ' The menu is cleared first so repeated calls do not duplicate entries or handlers on live
    ' items.
    ToolStripMenuItem1.DropDownItems.Clear()

    Languages = GetPossibleLanguages(Tools, MyNLS.LangFilePath)
    ' Any exception while building the menu is swallowed, keeping the entries added so far.
    Try
      For Each LangKey As KeyValuePair(Of String, String) In Languages

        ToolStripItem = New ToolStripMenuItem
        ToolStripItem.Text = LangKey.Value
        ToolStripItem.Tag = LangKey.Key
        ' The SE entry is checked when the culture comes from SE. Other entries are checked only
        ' when it does not, and their key equals the current language.
        If LangKey.Key = USE_SE_CULTURE_TAG Then
          ToolStripItem.Checked = Tools.UseCultureFromSolidEdge
        ElseIf Not Tools.UseCultureFromSolidEdge Then
          ToolStripItem.Checked = LangKey.Key = MyNLS.Language
        End If
        ToolStripMenuItem1.DropDownItems.Add(ToolStripItem)
        AddHandler ToolStripItem.Click, AddressOf ToolStripLang_Click

      Next LangKey
    Catch ex As Exception

    End Try

    ProgTitle = MyNLS.GetNLString("MainForm.Title", NLSErr)

    ' A failed title lookup falls back to the built-in English title.
    If NLSErr > 0 Then
      ProgTitle = PROG_TITLE
    End If

    ' Status Run as Admin
    If Not IsRunAsAdmin Then
      AdminHint = ". " & MyNLS.GetNLString("MainForm.NoAdmin", NLSErr)
    End If

    ' The caption is the title, a dash, the setup version, the assembly version in parentheses,
    ' then [Admin] or [].
    Me.Text = ProgTitle & " - " & MyTools.SetupVersion.ToString & _
              "  (" & My.Application.Info.Version.ToString & ") " & CType(IIf(IsRunAsAdmin, "[Admin]", "[]"), String).ToString


    ' Without admin rights, the preferences and file groups are disabled and the license caption
    ' turns crimson.
    gboxPreferences.Enabled = IsRunAsAdmin
    gboxReadLicense.Enabled = IsRunAsAdmin
    If Not IsRunAsAdmin Then
      gboxLicenses.ForeColor = Color.Crimson
    End If
    btnSave.Enabled = IsRunAsAdmin

    ' Sprachmenü ändern
    ToolStripMenuItem1.Text = MyNLS.GetNLString("MainForm.LanguageMenu", NLSErr)
    LblNewVersionMessage.Text = MyNLS.GetNLString("MainForm.ShowNewVersionInSE", NLSErr)
    CbxShowNewVersion.Text = MyNLS.GetNLString("MainForm.ShowAllUsersVersionMessage", NLSErr)
    CbxShowNewVersion.Checked = Not Tools.IsAllUsersVersionMessageHidden
    CbxShowNewVersion.Enabled = IsRunAsAdmin
    CbxUserShowNewVersion.Text = My.User.Name
    CbxUserShowNewVersion.Checked = Not Tools.IsMyVersionMessageHidden
    CbxUserShowNewVersion.Enabled = CbxShowNewVersion.Checked

    ' Falls es keine installierte Version gibt wird SEVersion = 0
    If MyTools.SEVersion <> 0 Then
      ' The online check runs only for a setup version with a major part above 0. A True result
      ' puts the newer version into helpstring; "?" means the check could not be done; otherwise
      ' the installed version is current. If the check is skipped, helpstring stays empty.
      helpstring = ""
      If Not MyTools.SetupVersion Is Nothing And MyTools.SetupVersion.Major > 0 Then
        If InternetHelper.NewVersionAvailable(Tools.SetupVersion, helpstring) Then
          NewVersion = helpstring
          helpstring = MyNLS.GetNLString("MainForm.NewVersion", NLSErr, New String() {helpstring})
          labInstalledSEVersion.ForeColor = Color.Red
        ElseIf helpstring = "?" Then
          ' Konnte nicht nachschauen
          helpstring = MyNLS.GetNLString("MainForm.NoVersionInfo", NLSErr, New String() {helpstring})
        Else
          labInstalledSEVersion.ForeColor = Color.Green
          helpstring = MyNLS.GetNLString("MainForm.ValidVersion", NLSErr, New String() {helpstring})
        End If
      End If
      labInstalledSEVersion.Text = MyNLS.GetNLString("MainForm.ComputerInfo", NLSErr, New String() {My.Computer.Name, MyTools.SEVersion.ToString, helpstring})
    Else
      labInstalledSEVersion.Text = MyNLS.GetNLString("MainForm.ComputerInfoSEUnknown", NLSErr, New String() {My.Computer.Name})
    End If
    gboxPreferences.Text = MyNLS.GetNLString("MainForm.GroupGlobalPreferences", NLSErr)
    txtGlobalPref.Text = GetPrefPathText()

    gboxReadLicense.Text = MyNLS.GetNLString("MainForm.GroupReadLic", NLSErr)

    txtInputFile.Text = MyNLS.GetNLString("MainForm.FileReadText", NLSErr)

    gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & AdminHint

    ' The version and license-type labels start with "?" until DisplayLicenseModel fills them.
    labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, New String() {"?"})
    labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, New String() {"?"})
    labVonBis.Text = ""

    ' Enter triggers Save and Escape triggers the abort button, which can end the program.
    AcceptButton = btnSave
    CancelButton = btnAbbrechen

    ToolTip1.SetToolTip(btnPreferencePath, MyNLS.GetNLString("MainForm.BtnGlobPathTip", NLSErr))
    BtnPrefReset.Text = MyNLS.GetNLString("MainForm.BtnResetGlobal", NLSErr)
    ToolTip1.SetToolTip(BtnPrefReset, MyNLS.GetNLString("MainForm.BtnResetGlobalTip", NLSErr))
    ToolTip1.SetToolTip(btnOpenFile, MyNLS.GetNLString("MainForm.BtnLicFileTip", NLSErr))
    btnAbbrechen.Text = MyNLS.GetNLString("MainForm.BtnAbort", NLSErr)
    ToolTip1.SetToolTip(btnAbbrechen, MyNLS.GetNLString("MainForm.BtnAbortTip", NLSErr))
    btnReread.Enabled = False
    btnReread.Text = MyNLS.GetNLString("MainForm.BtnReread", NLSErr)
    ToolTip1.SetToolTip(btnReread, MyNLS.GetNLString("MainForm.BtnRereadTip", NLSErr))

    btnSave.Enabled = False
    btnSave.Text = MyNLS.GetNLString("MainForm.BtnSave", NLSErr)
    ToolTip1.SetToolTip(btnSave, MyNLS.GetNLString("MainForm.BtnSaveTip", NLSErr))

    btnInfo.Text = MyNLS.GetNLString("MainForm.BtnInfo", NLSErr)
    ToolTip1.SetToolTip(btnInfo, MyNLS.GetNLString("MainForm.BtnInfoTip", NLSErr))
    ToolTip1.SetToolTip(BtnPreferences, MyNLS.GetNLString("MainForm.BtnPreferencesTip", NLSErr))

    ' legend for ListView
    TextBoxLicense.Text = MyNLS.GetNLString("MainForm.ListLegendLicensed", NLSErr)
    TextBoxLicense.BackColor = Color.LightBlue

    TextBoxNoLicense.Text = MyNLS.GetNLString("MainForm.ListLegendNotLicensed", NLSErr)
    TextBoxNoLicense.BackColor = Color.Wheat

    TextBoxFree.Text = MyNLS.GetNLString("MainForm.ListLegendFree", NLSErr)
    TextBoxFree.BackColor = Color.LightGreen

    TextBoxError.Text = MyNLS.GetNLString("MainForm.ListLegendError", NLSErr)
    TextBoxError.BackColor = Color.LightPink

    ' Without a detected installation (version 0), no license file can be opened.
    If Tools.SEVersion = 0 Then
      btnOpenFile.Enabled = False
      labInstalledSEVersion.ForeColor = Color.DarkRed
    End If

    ' where it should always be
    BtnPreferences.Visible = True
  End Sub

  ''' <summary>
  ''' An empty saved path or one equal to the default is shown as the localized default text in
  ''' parentheses; any other path is shown as is.
  ''' </summary>
  Private Function GetPrefPathText() As String
    Dim ret As String

    If MyTools.SavedGlobalPreferencesPath = "" Or MyTools.SavedGlobalPreferencesPath = MyTools.DefaultGlobalPreferencesPath Then
      ret = String.Format("({0})", MyNLS.GetNLString("MainForm.GlobalPathDefaultText", NLSErr))
    Else
      ret = MyTools.SavedGlobalPreferencesPath
    End If
    Return ret
  End Function

  Private Sub SaveFormPosition()
    ' The current geometry is stored, passed through CorrectWindowPositions, and then persisted
    ' with the user options.
    With ProgOptions.PrivateConfig
      ' Form
      .MainFormTop = Me.Top
      .MainFormLeft = Me.Left
      .MainFormHeight = Me.Height
      .MainFormWidth = Me.Width

      WindowsForms.CorrectWindowPositions(Me, .MainFormTop, .MainFormLeft, .MainFormWidth, .MainFormHeight)
    End With
    ProgOptions.SaveMyUserChanges()
  End Sub

  ''' <summary>
  ''' Does nothing when SEVersion is 0, leaving the list empty. Otherwise it reads the computer
  ''' licenses, loads every tool, and applies the licenses to the tools only if the tool path is set
  ''' and the licenses are valid with a version above 0. In every other case the list is shown with
  ''' the licenses as read.
  ''' </summary>
  Private Sub FillForm(ByVal Tools As SEAddinTools)
    Dim NoLicenseError As String = ""

    If Tools.SEVersion > 0 Then

      m_ComputerLics = New VALRETIATools_Licenses
      m_ComputerLics.ReadAllLicenses(Tools.SEVersion)

      ' With no tool path, the error text is passed to DisplayLicenseModel below, so the list
      ' shows a single error row.
      If Tools.ToolPath = "" Then
        NoLicenseError = MyNLS.GetNLString("ToolsInfo.NoTools", NLSErr)
        MsgBox(MyNLS.GetNLString("MainForm.NoTools", NLSErr, {MyTools.ToolErrors}), MsgBoxStyle.Exclamation)
        btnInfo.Enabled = False
      Else
        ' we need to load all Tools, even the ones w/o a license
        Tools.LoadPBUSETools(Nothing, Nothing, Nothing, False, MyNLS)
        If Tools.ToolErrors <> "" Then
          MsgBox(MyNLS.GetNLString("MainForm.ToolError", NLSErr) & vbCrLf & Tools.ToolErrors, MsgBoxStyle.Exclamation)
        End If
      End If

      If Tools.ToolPath <> "" And m_ComputerLics.ValidLicenses And m_ComputerLics.LicenseVersion > 0 Then
        gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & AdminHint

        ' put the info to the tool
        Tools.SetAllToolLicenses(m_ComputerLics)
        DisplayLicenseModel(m_ComputerLics, "")
        ' Selecting the first row raises SelectedIndexChanged, which sets up the preferences
        ' button for that tool.
        lvwProducts.Items(0).Selected = True
        m_IsRegLicenses = True
      Else
        gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & AdminHint

        DisplayLicenseModel(m_ComputerLics, NoLicenseError)
        m_IsRegLicenses = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' Tracking is switched off, and the licenses of any opened file are removed from the tools
  ''' before the stored licenses are read again. The tools' enabled states are refreshed and the
  ''' list is redrawn. The button states depend on whether a license version was found.
  ''' </summary>
  Private Sub RereadFromRegistry()
    m_WaitForUserChanges = False

    txtInputFile.Text = MyNLS.GetNLString("MainForm.FileReadText", NLSErr)
    ClearToolLics()

    m_ComputerLics.ReadAllLicenses(MyTools.SEVersion)
    ' put the info to the tool
    MyTools.SetAllToolLicenses(m_ComputerLics)
    MyTools.RefreshAllEnabled(MyTools.SEVersion)

    If m_ComputerLics.LicenseVersion > 0 Then
      DisplayLicenseModel(m_ComputerLics, "")
      btnReread.Enabled = False
      btnSave.Enabled = False
    Else
      m_IsRegLicenses = True
      DisplayLicenseModel(m_ComputerLics, "")
      btnReread.Enabled = True
      btnSave.Enabled = False
    End If

    gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr) & AdminHint
    m_WaitForUserChanges = True
  End Sub

  ''' <summary>
  ''' With file licenses, they are saved only if their version is above 0; otherwise the result
  ''' stays False and no tool checks are written. Without file licenses, only the tool checks are
  ''' written. Tracking is left on either way.
  ''' </summary>
  Private Function StoreNewLicenses() As Boolean
    Dim ret As Boolean

    If m_IsFileLicenses = True Then
      If m_FileLics.LicenseVersion > 0 Then
        ret = m_FileLics.SaveAllLicenses
        If ret Then
          ret = SaveToolChecksToReg(MyTools)
        End If
      End If
    Else
      ret = SaveToolChecksToReg(MyTools)
    End If
    m_WaitForUserChanges = True
    Return ret
  End Function

  ''' <summary>
  ''' Walks every list row. Rows are written only for keys from 100 up or tools with LicenseOK. A
  ''' tool version of 0, or one equal to SEVersion, takes the row's check; any other version is
  ''' disabled. For example, key 12, LicenseOK, tool version 5 and SEVersion 6 gives
  ''' SetEnabled(False).
  ''' </summary>
  Private Function SaveToolChecksToReg(ByVal TheTools As SEAddinTools) As Boolean
    ' update tools in registry
    Dim allOK As Boolean = True
    Dim lvIndex As Integer
    Dim key As Integer
    Dim ToolSEVersion As Integer

    For lvIndex = 0 To lvwProducts.Items.Count - 1
      key = CInt(lvwProducts.Items(lvIndex).Tag)
      ' An exception in one row is swallowed so the remaining rows are still written.
      Try
        If TheTools.Count > 0 And TheTools.ContainsKey(key) Then
          ToolSEVersion = TheTools.Item(key).ToolSEVersion
          If key >= 100 Or TheTools.Item(key).LicenseStatus = SEAddinToolInfo.LicenseStatusEnum.LicenseOK Then
            If ToolSEVersion = 0 Or ToolSEVersion = TheTools.SEVersion Then
              TheTools.Item(key).SetEnabled(lvwProducts.Items(lvIndex).Checked)
            Else
              TheTools.Item(key).SetEnabled(False)
            End If
          End If
        End If
      Catch ex As Exception

      End Try
    Next
    Return allOK
  End Function

  ''' <summary>
  ''' The file is read and decoded, and the tools' current licenses are cleared, before evaluation.
  ''' A result above 0 accepts the file, pins it to the installed version and enables Save.
  ''' Otherwise an error is shown, and only Reread stays available to return to the computer
  ''' licenses.
  ''' </summary>
  Private Sub OpenLicenseFile(ByVal InputFile As String)
    Dim ProductData As String

    If m_FileLics Is Nothing Then
      m_FileLics = New VALRETIATools_Licenses
    End If

    ' Entschlüsseln
    ProductData = ReadLicenseFile(InputFile)

    m_WaitForUserChanges = False
    ClearToolLics()

    gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsFile", NLSErr) & AdminHint

    If m_FileLics.EvaluateLicenseString(ProductData, MyTools.SEVersion) > 0 Then
      ' Läuft
      m_FileLics.ForceSEVersion(MyTools.SEVersion)
      m_IsFileLicenses = True
      ' Lizensierungsinfos checken. gültige Lizenz?
      m_IsRegLicenses = False

      btnSave.Enabled = True
      btnReread.Enabled = True

      ' put the info to the tool
      MyTools.SetAllToolLicenses(m_FileLics)
      DisplayLicenseModel(m_FileLics, "")
    Else
      btnReread.Enabled = True
      gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsFileError", NLSErr) & AdminHint

      ' A file built for an older version than the installed one gets its own message naming the
      ' file's version; every other failure gets the general message.
      If m_FileLics.LicenseFileVersion < MyTools.SEVersion Then
        DisplayLicenseModel(m_FileLics, MyNLS.GetNLString("MainForm.InvalidSolidEdgeVersion", NLSErr, New String() {m_FileLics.LicenseFileVersion.ToString}))
        btnSave.Enabled = False
      Else
        DisplayLicenseModel(m_FileLics, MyNLS.GetNLString("MainForm.NoValidLicenseFile", NLSErr))
        btnSave.Enabled = False
      End If
    End If

    ' we are done. Now we can listen again
    m_WaitForUserChanges = True
  End Sub

  ''' <summary>
  ''' Skips leading lines that are empty or start with ";", and decodes only the first remaining
  ''' line. Every later line is appended unchanged with a "#" in front. For example, the lines ";x",
  ''' "", "L", "A", "B" give DecryptText("L") &amp; "#A#B".
  ''' </summary>
  Public Function ReadLicenseFile(ByVal FileName As String) As String
    Dim fileReader As StreamReader
    Dim CodedString As String
    Dim MultiCoded As String = ""
    Dim ReadBuffer As String = ""
    Dim MyStream As FileStream

    MyStream = New FileStream(FileName, FileMode.Open, FileAccess.Read)
    fileReader = New StreamReader(MyStream)

    Do
      CodedString = fileReader.ReadLine()
    Loop While CodedString.StartsWith(";") Or String.IsNullOrEmpty(CodedString)
    Do Until fileReader.EndOfStream _
       = True
      MultiCoded &= "#" & fileReader.ReadLine
    Loop
    fileReader.Close()
    MyStream.Close()
    ReadBuffer = DecryptText(CodedString) & MultiCoded
    Return ReadBuffer
  End Function

  Private Sub ClearToolLics()
    ' set all lics to nothing
    MyTools.SetAllToolLicenses(Nothing)
  End Sub

  ''' <summary>
  ''' Sets the version and license-type labels from the license set. It then fills the list from
  ''' three sources: entries in the license set, tools that need a license but lack a valid one, and
  ''' free tools. A non-empty ErrorString replaces the list with one error row.
  ''' </summary>
  Private Sub DisplayLicenseModel(ByVal VALRETIALics As VALRETIATools_Licenses, ByVal ErrorString As String)
    Dim lvItem As ListViewItem
    Dim vs As String
    Dim i As Integer
    Dim pblic As VALRETIATools_Licenses.tLicense

    labVersion.ForeColor = Color.Black

    If VALRETIALics.LicenseVersion = 0 Then
      labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, New String() {"?"})
    Else
      ' When the file version differs from the license version, both are shown; for example, file
      ' 5 and license 6 give "5  ((6))".
      If VALRETIALics.LicenseFileVersion > 0 And VALRETIALics.LicenseFileVersion <> VALRETIALics.LicenseVersion Then
        ' show both
        vs = VALRETIALics.LicenseFileVersion.ToString & "  ((" & VALRETIALics.LicenseVersion.ToString & "))"
        labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, New String() {vs})
      Else
        labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, New String() {VALRETIALics.LicenseVersion.ToString})
      End If
      If Not VALRETIALics.ValidLicenses Then
        labVersion.Text &= ":: Error"
        labVersion.ForeColor = Color.Red

      End If
    End If

    ' The license form selects the date text. Demo and Subscription count as current from
    ' ValidFrom up to the end of the ValidTo day, since AddDays(1) makes that whole day count.
    Select Case VALRETIALics.LicenseForm
      Case VALRETIATools_Licenses.eLicenseForm.Demo
        labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, {VALRETIALics.LicenseFormName})
        labVonBis.Text = MyNLS.GetNLString("MainForm.LableLicDates", NLSErr, _
                                          {FormatDateTime(VALRETIALics.LicenseValidFrom, DateFormat.ShortDate), _
                                           FormatDateTime(VALRETIALics.LicenseValidTo, DateFormat.ShortDate)})
        ToolTip1.SetToolTip(labVonBis, MyNLS.GetNLString("MainForm.LableLicDaysLeft", NLSErr, {VALRETIALics.DaysToLicenseEnd(Now).ToString}))

        If Now >= VALRETIALics.LicenseValidFrom And Now < VALRETIALics.LicenseValidTo.AddDays(1) Then
          labVonBis.ForeColor = Color.Green
        Else
          labVonBis.Text = MyNLS.GetNLString("MainForm.LableTestExpired", NLSErr, _
                                            {FormatDateTime(VALRETIALics.LicenseValidFrom, DateFormat.ShortDate), _
                                             FormatDateTime(VALRETIALics.LicenseValidTo, DateFormat.ShortDate)})
          labVonBis.ForeColor = Color.Red
        End If
      Case VALRETIATools_Licenses.eLicenseForm.Subscription
        labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, New String() {VALRETIALics.LicenseFormName})
        labVonBis.Text = MyNLS.GetNLString("MainForm.LableLicSubscrDates", NLSErr, _
                                          {CStr(VALRETIALics.LicenseCount), _
                                           FormatDateTime(VALRETIALics.LicenseValidTo, DateFormat.ShortDate), _
                                           VALRETIALics.DaysToLicenseEnd(Now).ToString})

        If Now >= VALRETIALics.LicenseValidFrom And Now < VALRETIALics.LicenseValidTo.AddDays(1) Then
          labVonBis.ForeColor = Color.Green
        Else
          labVonBis.ForeColor = Color.Red
        End If
      Case VALRETIATools_Licenses.eLicenseForm.Normal
        labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, New String() {VALRETIALics.LicenseFormName})
        labVonBis.Text = ""
      Case VALRETIATools_Licenses.eLicenseForm.Unknown
        labLicType.Text = MyNLS.GetNLString("MainForm.LableInvalidLicType", NLSErr, New String() {": " & VALRETIALics.LicenseFormName})
        labVonBis.Text = ""
        lvwProducts.Items.Clear()
      ' An undefined license form empties the list and leaves before columns or rows are built; an
      ' unknown form empties it but goes on.
      Case VALRETIATools_Licenses.eLicenseForm.Undefined
        labLicType.Text = MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr, New String() {CType(VALRETIALics.LicenseForm, Integer)})
        labVonBis.Text = ""
        lvwProducts.Items.Clear()
        Exit Sub
    End Select
    lvwProducts.CheckBoxes = True
    lvwProducts.View = View.Details
    lvwProducts.FullRowSelect = True
    lvwProducts.ShowItemToolTips = True
    lvwProducts.Items.Clear()

    lvwProducts.FullRowSelect = True

    ' Column headers and widths come from the language file, so they change with the language.
    If ErrorString = "" And Not MyTools Is Nothing Then
      lvwProducts.Columns.Clear()
      lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColName", NLSErr), MyNLS.GetNLInt("MainForm.ListColNameWidth", NLSErr), HorizontalAlignment.Left)
      lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColID", NLSErr), MyNLS.GetNLInt("MainForm.ListColIDWidth", NLSErr), HorizontalAlignment.Center)
      lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColVersion", NLSErr), MyNLS.GetNLInt("MainForm.ListColVersionWidth", NLSErr), HorizontalAlignment.Center)
      lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColTool", NLSErr), MyNLS.GetNLInt("MainForm.ListColToolWidth", NLSErr), HorizontalAlignment.Left)

      If VALRETIALics Is Nothing Then
        labLicType.Text = MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
        labVonBis.Text = ""
        lvwProducts.Items.Clear()
      ElseIf Not VALRETIALics.ValidLicenses Then
        labLicType.Text = MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
        labVonBis.Text = VALRETIALics.LicenseErrorText
        lvwProducts.Items.Clear()
      End If

      ' Licensed rows are added only for a valid set with days left before the license end.
      If VALRETIALics.ValidLicenses AndAlso VALRETIALics.DaysToLicenseEnd(Now) > 0 Then
        ' Entries with an empty name are skipped. A row is tagged with the license index, and an
        ' index with no loaded tool gets a pink row that stays unchecked.
        For i = 0 To VALRETIALics.MaxIndex - 1
          pblic = VALRETIALics(i)

          If pblic.LicName <> "" Then
            Try
              lvItem = New ListViewItem(pblic.LicName)
              lvItem.Tag = CType(VALRETIALics(i).LicIndex, Integer)
              lvItem.SubItems.Add(pblic.LicIndex.ToString)
              If Not MyTools.ContainsKey(pblic.LicIndex) Then
                lvItem.BackColor = Color.LightPink
                lvItem.ToolTipText = MyNLS.GetNLString("MainForm.ToolNotFound", NLSErr)
                lvItem.Checked = False
              Else
                lvItem.Text = MyTools.Item(pblic.LicIndex).ToolName
                lvItem.SubItems.Add(MyTools.Item(pblic.LicIndex).ToolSEVersion.ToString)
                lvItem.SubItems.Add(MyTools.Item(pblic.LicIndex).AsmName)
                lvItem.Checked = MyTools.Item(pblic.LicIndex).Enabled
                lvItem.ToolTipText = GetVersionString(MyTools.Item(pblic.LicIndex))
                lvItem.ToolTipText &= vbCrLf & " " & GetLicenseString(MyTools.Item(pblic.LicIndex))

                ' Here a tool version must equal SEVersion exactly; otherwise the row is unchecked
                ' and shown in red with a hint.
                If MyTools.SEVersion = MyTools.Item(pblic.LicIndex).ToolSEVersion Then
                  lvItem.Checked = MyTools.Item(pblic.LicIndex).Enabled
                Else
                  lvItem.Checked = False
                  lvItem.ToolTipText &= vbCrLf & " " & MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, New String() {MyTools.Item(pblic.LicIndex).ToolSEVersion})
                  lvItem.ForeColor = Color.Red
                End If

                lvItem.BackColor = Color.LightBlue

              End If
              lvwProducts.Items.Add(lvItem)
            Catch ex As Exception

            End Try

          End If
        Next
      End If

      ' also add all other Tools we know but user has no license for
      Application.DoEvents()

      For i = 0 To MyTools.Count - 1
        Dim TmpToolInfo As SEAddinToolInfo = MyTools.Values(i)

        ' Tools that need a license and are not LicenseOK are listed unchecked. Gray means the
        ' version matches and red means it does not; the background marks an invalid license or a
        ' failed date check.
        If TmpToolInfo.NeedsLicense And Not (TmpToolInfo.LicenseStatus = SEAddinToolInfo.LicenseStatusEnum.LicenseOK) Then
          Try
            lvItem = New ListViewItem(TmpToolInfo.ToolName)
            lvItem.Tag = CType(TmpToolInfo.ToolIndex, Integer)
            lvItem.SubItems.Add(TmpToolInfo.ToolIndex.ToString)
            lvItem.Checked = False
            lvItem.SubItems.Add(TmpToolInfo.ToolSEVersion.ToString)
            lvItem.SubItems.Add(TmpToolInfo.AsmName)
            lvItem.ToolTipText = GetVersionString(TmpToolInfo)
            lvItem.ToolTipText &= vbCrLf & " " & GetLicenseString(TmpToolInfo)

            If MyTools.SEVersion = TmpToolInfo.ToolSEVersion Then
              lvItem.ForeColor = Color.Gray
            Else
              lvItem.ToolTipText &= vbCrLf & " " & MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, New String() {TmpToolInfo.ToolSEVersion})
              lvItem.ForeColor = Color.Red
            End If
            If TmpToolInfo.LicenseStatus = SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid Then
              lvItem.BackColor = Color.Wheat
            ElseIf TmpToolInfo.LicenseStatus = SEAddinToolInfo.LicenseStatusEnum.LicenseDateFail Then
              lvItem.BackColor = Color.Orange
            End If
            lvwProducts.Items.Add(lvItem)
          Catch ex As Exception

          End Try
        End If
        TmpToolInfo = Nothing
      Next
      ' also add all free Tools we know
      Application.DoEvents()
      ' Free tools use keys 100 to 200 and are read in order until the first missing key, so only
      ' a run of keys without gaps from 100 appears.
      For i = 100 To 200
        If Not MyTools.ContainsKey(i) Then
          Exit For
        End If

        Dim MyToolInfo As SEAddinToolInfo

        MyToolInfo = MyTools.Item(i)

        lvItem = New ListViewItem(MyToolInfo.ToolName)
        lvItem.Tag = CType(i, Integer)
        lvItem.SubItems.Add("-")
        lvItem.SubItems.Add(MyToolInfo.ToolSEVersion.ToString)
        lvItem.Checked = MyTools.Item(i).Enabled
        lvItem.BackColor = Color.LightGreen
        lvItem.ToolTipText = GetVersionString(MyTools.Item(i))
        lvItem.ToolTipText &= vbCrLf & " " & GetLicenseString(MyTools.Item(i))
        lvItem.SubItems.Add(MyToolInfo.AsmName)

        ' Free tools also accept tool version 0 as matching the installed version.
        If MyTools.SEVersion = MyTools.Item(i).ToolSEVersion Or MyTools.Item(i).ToolSEVersion = 0 Then
          lvItem.Checked = MyTools.Item(i).Enabled
        Else
          lvItem.Checked = False
          lvItem.ToolTipText &= vbCrLf & " " & MyNLS.GetNLString("ToolsInfo.WrongToolVersion", NLSErr, New String() {MyTools.Item(i).ToolSEVersion})
          lvItem.ForeColor = Color.Red
        End If
        lvwProducts.Items.Add(lvItem)
        MyToolInfo = Nothing
      Next i

    Else
      ' show the error string
      lvwProducts.CheckBoxes = False
      lvwProducts.Columns.Clear()
      lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ToolError", NLSErr), 340, HorizontalAlignment.Left)
      lvItem = New ListViewItem(ErrorString)
      lvwProducts.Items.Add(lvItem)
    End If
  End Sub

  ''' <summary>
  ''' Splits AsmVersion at commas; with at least two parts, the first two fill the ListTT text under
  ''' the description, for example "a,b,c" gives a and b. With no comma, only the description is
  ''' returned.
  ''' </summary>
  Private Function GetVersionString(ByVal TInfo As SEAddinToolInfo) As String
    Dim vers As String
    Dim parts() As String
    Dim ret As String

    vers = TInfo.AsmVersion
    parts = vers.Split(CChar(","))

    ret = TInfo.ToolDescription
    If parts.Length > 1 Then
      ret &= vbCrLf & vbCrLf & MyNLS.GetNLString("MainForm.ListTT", NLSErr, New String() {parts(0), parts(1)})
    End If
    Return ret
  End Function

  ''' <summary>
  ''' Maps the license status to its localized text, and tools that need no license get the
  ''' free-tool text; a status outside the listed cases gives "".
  ''' </summary>
  Private Function GetLicenseString(ByVal TInfo As SEAddinToolInfo) As String
    If TInfo.NeedsLicense Then
      Select Case TInfo.LicenseStatus
        Case SEAddinToolInfo.LicenseStatusEnum.LicenseOK
          Return MyNLS.GetNLString("MainForm.LicOK", NLSErr)
        Case SEAddinToolInfo.LicenseStatusEnum.LicenseNotFound
          Return MyNLS.GetNLString("MainForm.LicNoLicense", NLSErr)
        Case SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid
          Return MyNLS.GetNLString("MainForm.LicInvalid", NLSErr)
        Case SEAddinToolInfo.LicenseStatusEnum.LicenseDateFail
          Return MyNLS.GetNLString("MainForm.LicDate", NLSErr)
        Case SEAddinToolInfo.LicenseStatusEnum.LicenseNoTool
          Return MyNLS.GetNLString("MainForm.LicTool", NLSErr)
        Case SEAddinToolInfo.LicenseStatusEnum.LicenseVersionFail
          Return MyNLS.GetNLString("MainForm.LicVers", NLSErr)
      End Select
    Else
      Return MyNLS.GetNLString("MainForm.ListLegendFree", NLSErr)
    End If
    Return ""
  End Function

  ''' <summary>
  ''' The first entry is the SE-culture choice, labelled with the SE culture. Each
  ''' AssemblyName_lan_*.txt file adds the text between the prefix and the file name's first dot;
  ''' for example, App_lan_de.txt with prefix length 8 and the dot at 10 gives "de". A file whose
  ''' first dot falls inside the prefix is skipped.
  ''' </summary>
  Private Function GetPossibleLanguages(ByVal Tools As SEAddinTools, ByVal DirName As String) As List(Of KeyValuePair(Of String, String))
    ' Language List
    Dim LangList As New List(Of KeyValuePair(Of String, String))
    Dim d As New System.IO.DirectoryInfo(DirName)
    Dim lng As KeyValuePair(Of String, String)
    Dim LangDesignator As String
    Dim PrefixLength As Integer
    Dim DotIndex As Integer
    Dim LNS As Integer
    ' A separate NLS instance probes each language, so MyNLS keeps its current language.
    Dim LNS2 As New VALRETIA.Framework.Text.NLS

    LNS2.AppName = My.Application.Info.AssemblyName
    LNS2.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"

    lng = New KeyValuePair(Of String, String)(USE_SE_CULTURE_TAG, MyNLS.GetNLString("MainForm.SELanguage", LNS, {Tools.CultureSE}))
    LangList.Add(lng)

    For Each Language As IO.FileInfo In d.EnumerateFiles(My.Application.Info.AssemblyName & "_lan_*.txt")

      PrefixLength = (My.Application.Info.AssemblyName & "_lan_").Length
      DotIndex = Language.Name.IndexOf("."c)
      If PrefixLength > 0 And DotIndex > PrefixLength Then
        LangDesignator = Language.Name.Substring(PrefixLength, DotIndex - PrefixLength)
        ' OK, Select culture and get the General String
        LNS2.Language = LangDesignator
        ' A language is listed only if its file loads without error and its MainForm.Language
        ' lookup succeeds (LNS = 0).
        If LNS2.LastError = "" Then
          lng = New KeyValuePair(Of String, String)(LangDesignator, LNS2.GetNLString("MainForm.Language", LNS))
          If LNS = 0 Then
            ' OK, it is in the list
            LangList.Add(lng)
          End If
        End If
      End If
    Next
    Return LangList
  End Function

End Class
