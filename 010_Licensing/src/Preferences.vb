Option Explicit On

Imports VALRETIA.Framework
Imports VALRETIA.mySE_Framework
Imports System.IO
Imports SolidEdgeFramework

''' <summary>
''' Dialog that shows one tool's preference classes on tabs, one property grid each. Set MsgNLS,
''' Tools, ToolKey and EditMode before calling InitForm, and ProgramOptions before the form loads or
''' closes.
''' </summary>
Friend NotInheritable Class Preferences
    Private _ProgramOptions As MyProgramOptions
    Private _Tools As SEAddinTools
    Private _ToolKey As Integer
    Private _EditMode As Boolean
    Private _MsgNLS As Text.NLS
    ' private options
    Private _ToolOptions As Config.ProgramOptions
    Private _IsInitialized As Boolean = False
    Private _EnableSave As Boolean = False
    Private _ValueWasChanged As Boolean = False

    '-----------------------------------------------------------------------------------------
    'Name:        ProgramOptions
    'Description: Contains the reference to a program options object.
    '-----------------------------------------------------------------------------------------
    Friend Property ProgramOptions() As MyProgramOptions
        Get
            Return _ProgramOptions
        End Get
        Set(ByVal value As MyProgramOptions)
            _ProgramOptions = value
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    'Name:        Tools
    'Description: Contains the reference to the preferences object
    '-----------------------------------------------------------------------------------------
    Friend Property Tools() As SEAddinTools
        Get
            Return _Tools
        End Get
        Set(ByVal value As SEAddinTools)
            _Tools = value
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    'Name:        ToolKey
    'Description: Description: index number of the tool. (Only one tool can be pro Add-In)
    '-----------------------------------------------------------------------------------------
    Friend Property ToolKey() As Integer
        Get
            Return _ToolKey
        End Get
        Set(ByVal value As Integer)
            _ToolKey = value
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    'Name:        IsInitialized
    'Description: Contains the read-only property is form is initialized. 
    '             This will be set ath the end of the "init". FALSE means that the form
    '             returns without showing (e.g. if no prefs file is available). So the form
    '             can start with "If isinitialized = false then return"
    '-----------------------------------------------------------------------------------------
    Friend ReadOnly Property IsInitialized() As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property


    '-----------------------------------------------------------------------------------------
    'Name:        EditMode
    'Description: Because the license server can use this form to "READ" the configured 
    '             settings for a tool, there is the pontential to EDIT or JUST SHOW .. this
    '             property sets the edit-mode.
    '-----------------------------------------------------------------------------------------
    Friend Property EditMode() As Boolean
        Get
            Return _EditMode
        End Get
        Set(ByVal value As Boolean)
            _EditMode = value
        End Set
    End Property

    '-----------------------------------------------------------------------------------------
    'Name:        MsgNLS
    'Description: ref to msg text
    '-----------------------------------------------------------------------------------------
    Friend Property MsgNLS() As Text.NLS
        Get
            Return _MsgNLS
        End Get
        Set(ByVal value As Text.NLS)
            _MsgNLS = value
        End Set
    End Property


    '-----------------------------------------------------------------------------------------
    'Name:        InitForm
    'Description: Setup form-surface with info / vars passed to form
    '-----------------------------------------------------------------------------------------
    Friend Sub InitForm()
        DoInitForm()
    End Sub

    '-----------------------------------------------------------------------------------------
    'Name:        Form_Load
    'Description: set window position
    '-----------------------------------------------------------------------------------------
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '-- set form position
        InitFormPosition()
    End Sub

    '-----------------------------------------------------------------------------------------
    'Name:        Preferences_FormClosing
    'Description: save window position
    '-----------------------------------------------------------------------------------------
    Private Sub Preferences_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The position is stored on every close, whether by Save, Abort or the window box.
        With ProgramOptions.PrivateConfig
            .PrefsFormTop = Me.Top
            .PrefsFormLeft = Me.Left
            .PrefsFormWidth = Me.Width
            .PrefsFormHeight = Me.Height
            '-- check if postion allowed
            WindowsForms.CorrectWindowPositions(Me, .PrefsFormTop, .PrefsFormLeft, .PrefsFormWidth, .PrefsFormHeight)
        End With

        '-- write back to file
        ProgramOptions.SaveMyUserChanges()
    End Sub

    '-----------------------------------------------------------------------------------------
    'Name:        BntAbort_Click
    'Description: do nothing (closes the form)
    '-----------------------------------------------------------------------------------------
    Private Sub BntAbort_Click(sender As Object, e As EventArgs) Handles BntAbort.Click
    End Sub

    '-----------------------------------------------------------------------------------------
    'Name:        BtnSave_Click
    'Description: Save the changes to file
    '-----------------------------------------------------------------------------------------
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim doSave As MsgBoxResult
        Dim errNum As Integer

        ' The error number is ignored. If the text lookup fails, the question is still shown.
        doSave = MsgBox(MsgNLS.GetNLString("Preferences.PrefSaveWarning", errNum), MsgBoxStyle.Question + MsgBoxStyle.YesNo)
        If doSave = MsgBoxResult.Yes Then
            Try
                ' The form stays open after saving, because BtnSave sets no DialogResult. A
                ' failure is only reported, and the edits remain in the grid.
                _ToolOptions.SaveUserChanges()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End If
    End Sub

    '-----------------------------------------------------------------------------------------
    'Name:        InitFormPosition
    'Description: Endsures that the form is opened at the saved location. This is important
    '             for the registry. Form is persistant opened in one screen
    '-----------------------------------------------------------------------------------------
    Private Sub InitFormPosition()
        With ProgramOptions.PrivateConfig
            ' The saved values are corrected before they are applied, in case the screen layout
            ' changed since they were stored.
            WindowsForms.CorrectWindowPositions(Me, .PrefsFormTop, .PrefsFormLeft, .PrefsFormWidth, .PrefsFormHeight)
            Me.Top = .PrefsFormTop
            Me.Left = .PrefsFormLeft
            Me.Width = .PrefsFormWidth
            Me.Height = .PrefsFormHeight
        End With
    End Sub

    '-----------------------------------------------------------------------------------------
    'Name:        DoInitForm
    'Description: Set-up form . NLS, Config Options .. this form can be used in 2 ways
    '               1. PLM-Server, Admin tool
    '               2. License-Manager 
    '-----------------------------------------------------------------------------------------
    Private Sub DoInitForm()
        Dim prefsExits As Boolean
        Dim defaultPrefsExits As Boolean
        Dim errNum As Integer
        Dim initError As String = ""
        Dim item As Integer
        Dim PrefOption As Object
        Dim errorInfo As String

        '-- set form text
        BtnSave.Text = MsgNLS.GetNLString("Preferences.ButtonSave", errNum)
        BntAbort.Text = MsgNLS.GetNLString("Preferences.ButtonAbort", errNum)
        NLS_MsgBox_Yes = MsgNLS.GetNLString("Preferences.Msg_BoxYes", errNum)
        NLS_MsgBox_No = MsgNLS.GetNLString("Preferences.Msg_BoxNo", errNum)
        ' Save stays disabled until the path checks below decide whether editing is allowed.
        BtnSave.Enabled = False

        '-- init vars
        _IsInitialized = False

        '-- get shortcuts
        With Tools.Item(ToolKey)
            Me.Text = MsgNLS.GetNLString("Preferences.PrefTitle", errNum, .ToolName)
            LblPrefPath.Text = .ToolGlobalPrefsFile(Tools.GlobalPreferencesPath)
            ' An empty path string means no preferences file was found.
            prefsExits = LblPrefPath.Text <> ""
            ' An empty default path means the add-in default is missing from the registry.
            defaultPrefsExits = .ToolGlobalPrefsFile(Tools.DefaultGlobalPreferencesPath) <> ""
            '-- -------------------------------------------------------------------------------------------------------- --
            '-- check if global pref is allowed or if it just the add-in default that should be shown to the user       --
            '-- --------------------------------------------------------------------------------------------------------- --
            ' New Prefs class object
            _ToolOptions = New Config.ProgramOptions(.ToolShortName)
            ' by default, don't care about existance of user prefs
            _ToolOptions.GlobalOptType = Config.ProgramOptions.OptTypeGlobal.GlobalShowDefaults
            _ToolOptions.PrivateOptType = Config.ProgramOptions.OptTypePrivate.PrivateWriteNew

            ' Saving is allowed only when a preferences path was found and it is not the add-in
            ' default path. Otherwise the defaults are shown read-only, whatever EditMode says.
            If prefsExits And (Tools.GlobalPreferencesPath <> Tools.DefaultGlobalPreferencesPath) Then
                _EnableSave = EditMode
                BtnSave.Enabled = _EnableSave
                LblStatus.Text = MsgNLS.GetNLString("Preferences.PrefFound", errNum, .ToolGlobalPrefsFile)
            Else
                _EnableSave = False
                BtnSave.Enabled = _EnableSave
                If defaultPrefsExits Then
                    LblStatus.Text = MsgNLS.GetNLString("Preferences.PrefNotFound", errNum, .ToolGlobalPrefsFile)
                    LblPrefPath.Text = Tools.DefaultGlobalPreferencesPath
                Else
                    '-- ADD-IN default missing in win-registry
                    MsgBox(MsgNLS.GetNLString("Preferences.PrefDefaultNotFound", errNum, Tools.DefaultGlobalPreferencesPath + "\" + .ToolGlobalPrefsFile), MsgBoxStyle.Exclamation)
                End If
            End If

            '-- set the in-file version
            If _EnableSave Then
                ' In save mode the options are read from and written to the found preferences
                ' path.
                _ToolOptions.PrivatePath = Tools.GlobalPreferencesPath
            Else
                ' In read-only mode the defaults file is the tool's own file in the default path.
                ' Example: short name "Abc" gives "<default path>\Abc.xml".
                _ToolOptions.GlobalFileName = Path.Combine(Tools.DefaultGlobalPreferencesPath, .ToolGlobalPrefsFile)
            End If
            '-- ---------------------------------------------------------------------------------------------------------
            initError = ""
            ' When neither file exists, no tabs are built and the designer tabs stay in place.
            If prefsExits Or defaultPrefsExits Then
                ' The tabs are cleared first so that TabPages(item) lines up with the preference
                ' type of the same index. This needs ToolGlobalPrefNames to hold at least as many
                ' entries as ToolGlobalPrefTypes.
                TabControl1.TabPages.Clear()
                '-- add the options
                For item = 0 To .ToolGlobalPrefTypes.Count - 1
                    ' Each preference type needs a public parameterless constructor. The new
                    ' instance is handed both to the options object and to the grid below.
                    PrefOption = Activator.CreateInstance(.ToolGlobalPrefTypes.Item(item))

                    ' add the option to the prog-options object
                    If _EnableSave Then
                        _ToolOptions.AddPrivateOption(PrefOption)
                    Else
                        _ToolOptions.AddGlobalOption(PrefOption)
                    End If

                    '----- create form elements
                    TabControl1.TabPages.Add(.ToolGlobalPrefNames.Item(item))
                    TabControl1.TabPages(item).Controls.Add(New PropertyGrid)
                    Dim propGrid As PropertyGrid
                    ' Controls(0) is the grid only because the page was just created with no other
                    ' control.
                    propGrid = CType(TabControl1.TabPages(item).Controls(0), PropertyGrid)
                    propGrid.Dock = DockStyle.Fill
                    propGrid.HelpBackColor = Color.LightBlue
                    propGrid.SelectedObject = PrefOption      ' ex: MyPrefClass
                    propGrid.PropertySort = PropertySort.Categorized
                    ' The handler stays attached for the life of the grid. The grid is owned by
                    ' its tab page, so clearing the local variable below does not remove it.
                    AddHandler propGrid.PropertyValueChanged, AddressOf PropValueChanged
                    propGrid = Nothing
                Next item

                '-- init the prefs
                If _EnableSave Then
                    ' This result is replaced below by the version check, so a successful read can
                    ' still end as not initialized.
                    _IsInitialized = _ToolOptions.InitializePrivate()
                    initError = _ToolOptions.PrivateError
                Else
                    _IsInitialized = _ToolOptions.InitializeGlobal(False)
                    initError = _ToolOptions.GlobalError
                End If
            End If

            If _IsInitialized Then
                '-- check that prefs versions are the same
                Dim PrefsObject As Object
                Dim toolHasVersion As Integer
                Dim fileHasVersion As Integer
                errorInfo = ""
                For item = 0 To .ToolGlobalPrefTypes.Count - 1
                    If _EnableSave Then
                        PrefsObject = _ToolOptions.GetPrivateOptionByType(.ToolGlobalPrefTypes.Item(item))
                    Else
                        PrefsObject = _ToolOptions.GetGlobalOptionByType(.ToolGlobalPrefTypes.Item(item))
                    End If

                    Try
                        ' Both version values are read late-bound, so this needs Option Strict
                        ' off. An exception is swallowed so that the loop goes on to the other
                        ' types.
                        toolHasVersion = PrefsObject.ToolPrefsVersion
                    Catch ex As Exception

                    End Try
                    Try
                        fileHasVersion = PrefsObject.FilePrefsVersion
                    Catch ex As Exception

                    End Try
                    ' Every type whose file version differs from the tool version adds one line,
                    ' and all of them are shown in a single message.
                    If Not (fileHasVersion = toolHasVersion) Then
                        errorInfo = errorInfo + MsgNLS.GetNLString("Preferences.PrefWrongVersionInfo", errNum, CType(toolHasVersion, String), CType(fileHasVersion, String))
                    End If
                Next item
                ' Initialization counts only if no type reported a version mismatch.
                If String.IsNullOrEmpty(errorInfo) Then
                    _IsInitialized = True
                Else
                    _IsInitialized = False
                    errorInfo = MsgNLS.GetNLString("Preferences.PrefWrongVersion", errNum, _ToolOptions.GlobalFileName) + vbCrLf + errorInfo
                    MsgBox(errorInfo, MsgBoxStyle.Exclamation)
                End If
            ElseIf prefsExits Or defaultPrefsExits Then
                ' This is reached only when a file existed but could not be read. If neither path
                ' exists, _IsInitialized stays False with no read error shown.
                MsgBox(MsgNLS.GetNLString("Preferences.PrefReadError", errNum, LblPrefPath.Text, initError), MsgBoxStyle.Exclamation)
            End If
        End With
    End Sub

    '-----------------------------------------------------------------------------------------
    'Name:        PropValueChanged
    'Description: Called when an element in the grid changes. A changed file version is reset
    '             to the tool version; any other change marks the prefs as changed.
    '-----------------------------------------------------------------------------------------
    Private Sub PropValueChanged(s As Object, e As PropertyValueChangedEventArgs)
        ' An edit of FilePrefsVersion is put back to the tool version. It is not counted as a
        ' change and does not enable saving.
        If (e.ChangedItem.Label = "FilePrefsVersion") Then
            Try
                CType(s, PropertyGrid).ActiveControl.Text = CType(s, PropertyGrid).SelectedObject.ToolPrefsVersion
            Catch ex As Exception

            End Try
        Else
            '-- mark that the text has changed
            _ValueWasChanged = True
            '-- only enable save if the save mode has been entered correctly
            If _EnableSave = True Then BtnSave.Enabled = True

        End If
    End Sub

End Class
