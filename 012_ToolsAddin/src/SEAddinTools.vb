' Builds and holds the list of Solid Edge add-in tools found as DLLs under a tool directory, with
' the language, help locations, global preference folder and license state they are loaded with.
' The constructor reads the Solid Edge version, the setup version and the UI language. Assigning
' ToolPath derives the help and preference paths, and LoadPBUSETools then reads, licenses and
' initializes the tools. Tools are kept twice: in a sorted list by numeric key, which fixes their
' order, and in a dictionary by short name. A global preference folder on a network share is
' mirrored to a per-user offline copy, which is used when the share cannot be reached.
Option Explicit On

Imports System.IO
Imports Microsoft.Win32
Imports log4net


''' <summary>
''' ToolPath must be assigned before LoadPBUSETools, because loading returns at once while the tool
''' path is empty, and the help URLs it builds use the culture found by the constructor.
''' </summary>
Class SEAddinTools
    ' VALRETIA Tools List 
    Private _SEAddinTools As SortedList(Of Integer, SEAddinToolInfo) = New SortedList(Of Integer, SEAddinToolInfo)() ' sorted list of Tools
    ''' <summary>
    ''' Can also hold tools that ReadTools did not put into the sorted list, because a name is
    ''' registered before its index is checked.
    ''' </summary>
    Private _SEAddinToolNames As Dictionary(Of String, SEAddinToolInfo) = New Dictionary(Of String, SEAddinToolInfo)() ' tools list
    ''' <summary>
    ''' Also set by LoadPBUSETools when an add-in object is passed; selects per-user rather than
    ''' all-users handling of the new-version message.
    ''' </summary>
    Private _AddinActive As Boolean = False ' addin was initiated from Solid Edge, not by clicking the Exe.
    Private _SEMainVersion As Integer  ' Solid Edge major version, i.e. 106, 107, 110 ...
    Private _SEVersion As Version
    ''' <summary>
    ''' Stays an empty Version (0.0) when the uninstall entry has no display version, so Minor is 0
    ''' in release-info names.
    ''' </summary>
    Private _SetupVersion As Version  ' i.e. 1.0.{SE Version}.{Setup Version}
    Private _Culture As String ' Language in which tools are loaded, default is Culture in which SE is running
    Private _CultureSE As String ' Language in which SE is running
    Private _CultureSource As String ' Source registry key for language settings
    Private ReadOnly _DefaultCulture As String = "de-DE" ' default language, UICulture to use if Culture not found
    Private _ToolErrors As String = "" ' errors (if any) from last tool read process
    Private _RibbonTabName As String = MENU_NAME ' Ribbon Tab Name
    Private _ToolPath As String ' Tool path directory, parent diretory contains other resources like docs, preferences 
    ''' <summary>
    ''' Typed Object but only assigned strings, and read back through CStr.
    ''' </summary>
    Private _GlobalPrefsPathDefault As Object = ""
    Private _GlobalPrefPath As String = "" ' global preference path for SE data 
    ''' <summary>
    ''' Raw registry value last read by GetGlobalPath, before any fallback to the default folder.
    ''' </summary>
    Private _GlobalPrefPathSaved As String = ""
    Private _GlobalPathExists As Boolean ' global path from registry exists
    Private _GlobalPathFallbackToDefault As Boolean ' global path from registry does not exist, SE installation path used
    Private _GlobalPathOnNetwork As Boolean ' global path from registry on UNC Host 
    Private _GlobalOfflinePath As String ' local copy for global files from UNC Host 
    Private _GlobalIsOffline As Boolean ' currently using local copy?
    ''' <summary>
    ''' Set by ManageOnlineStatus only when the offline copy is read; 0 when no sync date is stored.
    ''' </summary>
    Private _OfflineHours As Integer ' currently using local copy for this time
    Private _HelpPath As String ' HTML Help directory
    Private _HelpURLBase As String ' HTML Help URL Base path
    Private _HelpURLDefaultBase As String ' Dfeault HTML Help URL Base path
    Private _HelpURLReleaseInfo As String ' HTML Help URL Release Info
    Private _ToolLicenses As VALRETIATools_Licenses

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Private Const MENU_NAME As String = "VALRETIA Tools"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private Const PRIVATE_CONFIG_OFFLINE_SUB_PATH As String = "Offline"
    Private Const REG_KEY_TOOLS_BASE As String = "Software\VALRETIA\SE Tools"
    Private Const REG_VAL_STD_CULTURE As String = "DefaultCulture"
    Private Const REG_VAL_HELP_URL As String = "HelpURL"
    ''' <summary>
    ''' The {0} placeholder is filled with the Solid Edge major version when no HelpURL value is
    ''' stored.
    ''' </summary>
    Private Const REG_VAL_HELP_URL_DEFAULT As String = "https://www.helpdocs.example/setools/SETOOLS{0}"
    Private Const REG_VAL_TEST_MODE As String = "AddinTest"
    Private Const REG_VAL_GLOB_PREF_PATH As String = "GlobalPreferencesPath"
    Private Const REG_VAL_GLOB_OFFLINE As String = "GlobalsOffline"
    Private Const REG_VAL_GLOB_SYNC_Date As String = "GlobalsLastSyncDate"
    Private Const REG_VAL_NO_VERS_MESSAGE As String = "HideNewVersionMessage"
    Friend Const REG_VALRETIA_UNINST As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools"
    Friend Const REG_VALRETIA_VERS As String = "DisplayVersion"

    Private _UseSECulture As Boolean
    Private _ToolLicenseMode As VALRETIATools_Licenses.eLicenseForm
    Private _NeedsAnyLicense As Boolean
    Private _LicenseCount As Integer
    Private _LicenseDaysLeft As Integer
    Private _LicenseWarnThreshold As Integer
    Private _LicenseWarningShown As Boolean
    Private _LicenseErrorText As String

    Public Sub New()
        _SEAddinTools = New SortedList(Of Integer, SEAddinToolInfo)()
        SEAddinToolInfo.ToolsRegistryBase = REG_KEY_TOOLS_BASE

        Try
            _SEVersion = GetCurrentSEVersion()
            _SEMainVersion = _SEVersion.Major

            _SetupVersion = GetSetupVersion()
            ' A missing or unparsable setup version becomes 0.0, so SetupVersion.Minor can still
            ' be read when help URLs are built.
            If _SetupVersion Is Nothing Then
                _SetupVersion = New Version()
            End If
        Catch ex As Exception
            _SEMainVersion = 0
        End Try

        ' Get language form registry
        GetLanguage(_SEMainVersion)
    End Sub

    ''' <summary>
    ''' Records whether the object was created inside the running add-in; this picks the registry
    ''' scope used by HideNewVersionMessage.
    ''' </summary>
    Public Sub New(InAddin As Boolean)
        Me.New()
        _AddinActive = InAddin
    End Sub

    ' List of Tools
    Public ReadOnly Property Tools As List(Of SEAddinToolInfo)
        Get
            ' ToList returns a new list ordered by tool key; changing it does not change the
            ' loaded tools.
            Return _SEAddinTools.Values.ToList()
        End Get
    End Property

    ' number of tools 
    Public ReadOnly Property Count() As Integer
        Get
            Return _SEAddinTools.Count
        End Get
    End Property

    ' language used 
    Public ReadOnly Property Culture() As String
        Get
            Return _Culture
        End Get
    End Property

    ' language SE is running 
    Public ReadOnly Property CultureSE() As String
        Get
            Return _CultureSE
        End Get
    End Property

    ' language source 
    Public ReadOnly Property UseCultureFromSolidEdge As Boolean
        Get
            Return _UseSECulture
        End Get
    End Property

    ''' <summary>
    ''' Diagnostic text built by GetLanguage that lists the candidate cultures, e.g. "OS: en-US,
    ''' HKEY_CURRENT_USER: fr-FR, SE Runtime: de-DE".
    ''' </summary>
    Public ReadOnly Property CultureResult() As String
        Get
            Return _CultureSource
        End Get
    End Property

    ' toolbar name 
    Public ReadOnly Property RibbonTabName() As String
        Get
            Return _RibbonTabName
        End Get
    End Property

    ' set Tool path, directory of tool assemblies 
    Public Property ToolPath() As String
        Get
            Return _ToolPath
        End Get

        Set(tvalue As String)
            ' Any assignment first discards loaded tools, errors, licenses and global path state,
            ' so LoadPBUSETools has to run again afterwards.
            Dim ParentPath As String

            ' clear all
            _SEAddinTools.Clear()
            _SEAddinToolNames.Clear()
            _ToolErrors = ""
            _ToolLicenses = Nothing

            ' Reset global path
            _GlobalPrefPath = ""
            _GlobalPrefPathSaved = ""
            _GlobalPrefsPathDefault = ""
            _GlobalPathExists = False
            _GlobalIsOffline = False
            _GlobalOfflinePath = ""

            If My.Computer.FileSystem.DirectoryExists(tvalue) Then
                ' A folder named tools, in any letter case, is the tool folder and its parent is
                ' the resource root. Any other folder is the root and gets a Tools subfolder
                ' appended, whether or not that subfolder exists. E.g. both C:\X\Tools and C:\X
                ' give tool path C:\X\Tools, help C:\X\Docs and default preferences
                ' C:\X\Preferences.
                If My.Computer.FileSystem.GetName(tvalue).ToLower() = "tools" Then
                    ParentPath = Directory.GetParent(tvalue).FullName
                    _ToolPath = tvalue
                Else
                    ParentPath = tvalue
                    _ToolPath = My.Computer.FileSystem.CombinePath(tvalue, "Tools")
                End If

                _HelpPath = Path.Combine(ParentPath, "Docs")

                ' get Help URL
                GetWebHelpURL(_Culture, _HelpURLBase, _HelpURLDefaultBase, _HelpURLReleaseInfo)

                ' get global preference path 
                _GlobalPrefsPathDefault = Path.Combine(ParentPath, "Preferences")
                ' GetGlobalPath also refreshes the exists, network, fallback and offline flags as
                ' a side effect.
                _GlobalPrefPath = CStr(GetGlobalPath(Me.SEVersion, CStr(_GlobalPrefsPathDefault)))
            Else
                ' For a missing directory the error text is the path itself, and LoadPBUSETools
                ' then returns early because the tool path is empty.
                _ToolErrors = tvalue
                _ToolPath = ""
                _HelpPath = ""
                _GlobalPrefPath = ""
            End If
        End Set
    End Property

    ' current global preferences path 
    Public ReadOnly Property GlobalPreferencesPath() As String
        Get
            Return _GlobalPrefPath
        End Get
    End Property

    Public ReadOnly Property DefaultGlobalPreferencesPath() As String
        Get
            Return CStr(_GlobalPrefsPathDefault)
        End Get
    End Property

    ' global preferences path as saved in registry 
    Public ReadOnly Property SavedGlobalPreferencesPath() As String
        Get
            Return _GlobalPrefPathSaved
        End Get
    End Property

    Public ReadOnly Property GlobalPathExists() As Boolean
        Get
            Return _GlobalPathExists
        End Get
    End Property

    ' global path from registry not usable, default path used 
    Public ReadOnly Property GlobalPathFallbackToDefault() As Boolean
        Get
            Return _GlobalPathFallbackToDefault
        End Get
    End Property

    Public ReadOnly Property GlobalPathIsOnNetwork() As Boolean
        Get
            Return _GlobalPathOnNetwork
        End Get
    End Property

    ' global preferences offline path 
    Public ReadOnly Property GlobalPathOffline() As String
        Get
            Return _GlobalOfflinePath
        End Get
    End Property

    ' global preferences offline? 
    Public ReadOnly Property GlobalPathIsOffline() As Boolean
        Get
            Return _GlobalIsOffline
        End Get
    End Property

    ' number of hours offline 
    Public ReadOnly Property OfflineHours() As Integer
        Get
            Return _OfflineHours
        End Get
    End Property

    Friend Property ToolLicenseMode() As VALRETIATools_Licenses.eLicenseForm
        Get
            Return _ToolLicenseMode
        End Get
        Set(value As VALRETIATools_Licenses.eLicenseForm)
            _ToolLicenseMode = value
        End Set
    End Property

    Friend Property NeedsAnyLicense() As Boolean
        Get
            Return _NeedsAnyLicense
        End Get
        Set(value As Boolean)
            _NeedsAnyLicense = value
        End Set
    End Property

    Friend Property LicenseCount() As Integer
        Get
            Return _LicenseCount
        End Get
        Set(value As Integer)
            _LicenseCount = value
        End Set
    End Property

    Friend Property LicenseDaysLeft() As Integer
        Get
            Return _LicenseDaysLeft
        End Get
        Set(value As Integer)
            _LicenseDaysLeft = value
        End Set
    End Property

    Friend Property LicenseWarnThreshold() As Integer
        Get
            Return _LicenseWarnThreshold
        End Get
        Set(value As Integer)
            _LicenseWarnThreshold = value
        End Set
    End Property

    Friend Property LicenseWarningShown() As Boolean
        Get
            Return _LicenseWarningShown
        End Get
        Set(value As Boolean)
            _LicenseWarningShown = value
        End Set
    End Property

    Friend Property LicenseErrorText() As String
        Get
            Return _LicenseErrorText
        End Get
        Set(value As String)
            _LicenseErrorText = value
        End Set
    End Property

    ' HTML Help directory 
    Public ReadOnly Property HelpPath() As String
        Get
            Return _HelpPath
        End Get
    End Property

    Public ReadOnly Property HelpURLBase() As String
        Get
            Return _HelpURLBase
        End Get
    End Property

    Public ReadOnly Property HelpURLDefaultBase() As String
        Get
            Return _HelpURLDefaultBase
        End Get
    End Property

    Public ReadOnly Property HelpURLReleaseInfo() As String
        Get
            Return _HelpURLReleaseInfo
        End Get
    End Property

    ' Solid Edge major version 
    Public ReadOnly Property SEVersion() As Integer
        Get
            Return _SEMainVersion
        End Get
    End Property

    Public ReadOnly Property SetupVersion() As Version
        Get
            Return _SetupVersion
        End Get
    End Property

    Public Property HideNewVersionMessage() As Boolean
        Get
            Dim IsHidden As Boolean = False

            IsHidden = IsAllUsersVersionMessageHidden()
            If _AddinActive Then
                If Not IsHidden Then
                    IsHidden = IsMyVersionMessageHidden()
                End If
            End If
            Return IsHidden
        End Get
        Set(value As Boolean)
            ' Writes the per-user value inside the add-in and the all-users value otherwise. Write
            ' errors are swallowed, so a later read can still return the old state.
            Try
                If _AddinActive Then
                    SetShowMyVersionMessage(Not value)
                Else
                    SetShowAllUsersVersionMessage(Not value)
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ' errors from last tool read process 
    Public ReadOnly Property ToolErrors() As String
        Get
            Return _ToolErrors
        End Get
    End Property

    Public ReadOnly Property TestMode() As Boolean
        Get
            ' Reads the registry on every access, and only the string "1" turns test mode on. When
            ' the key is missing, GetValue returns Nothing, ToString throws and the result is
            ' False.
            Dim RegPath As String
            Dim ThisValue As String = "0"

            RegPath = SEAddinToolInfo.ToolsRegistryPath(True, 0)
            Try
                ThisValue = Registry.GetValue(RegPath, REG_VAL_TEST_MODE, "0").ToString()
            Catch ex As Exception
                Return False
            End Try
            Return (ThisValue = "1")
        End Get
    End Property

    ''' <summary>
    ''' A non-empty path is stored in the form returned by VALRETIANetwork.GetUNCPath, and an empty
    ''' one restores the default folder. The path is then resolved again; on any error the old value
    ''' stays.
    ''' </summary>
    Friend Sub SetGlobalPath(NewPath As String)
        ' Written under the same version-specific key that GetGlobalPath reads back.
        Dim dataRegistryPath As String = SEAddinToolInfo.ToolsRegistryPath(False, SEVersion)

        Try
            If NewPath = "" Then
                Registry.SetValue(dataRegistryPath, REG_VAL_GLOB_PREF_PATH, NewPath)
            Else
                NewPath = VALRETIANetwork.GetUNCPath(NewPath)
                Registry.SetValue(dataRegistryPath, REG_VAL_GLOB_PREF_PATH, NewPath)
            End If
            ' Resolving again also updates the exists, network and offline flags, so callers can
            ' read them right after the change.
            _GlobalPrefPath = CStr(GetGlobalPath(_SEMainVersion, CStr(_GlobalPrefsPathDefault)))
        Catch ex As Exception
        End Try

    End Sub
    '
    ' Language preference setzen
    Friend Sub SetLanguagePreference(NewLang As String)
        ' An empty value means the Solid Edge language is followed. The empty string is stored,
        ' which GetLanguage reads the same way on the next start. Tools already loaded and the
        ' help bases keep the language they were built with.
        Dim user_reg_key As String

        If NewLang = "" Then
            _Culture = _CultureSE
            _UseSECulture = True
        Else
            _Culture = NewLang
            _UseSECulture = False
        End If

        ' Sprache in HKCU schreiben
        user_reg_key = SEAddinToolInfo.ToolsRegistryPath(True, 0)
        Try
            Registry.SetValue(user_reg_key, REG_VAL_STD_CULTURE, NewLang)
        Catch ex As Exception
        End Try
    End Sub
    '
    ' get Path to HTML Help 
    Friend Function GetCommandHelpURL(ToolName As String, CommandName As String) As String
        ' Tries, in order, the culture base, the default-culture base and the release-info page.
        ' File URLs are checked on disk and others with InternetHelper.URLExists; an empty result
        ' means no page was found.
        Dim HelpURL As String
        Dim UriHead As String = "file:///"
        Dim HeadLen As Integer = UriHead.Length

        If _HelpURLBase.ToLower().StartsWith(UriHead) Then
            HelpURL = _HelpURLBase & "\" & ToolName & "\index.html"
            If Not File.Exists(HelpURL.Substring(HeadLen)) Then
                HelpURL = _HelpURLDefaultBase & "\" & ToolName & "\index.html"
                If Not File.Exists(HelpURL.Substring(HeadLen)) Then
                    ' Deutsch oder Englisch holen
                    HelpURL = _HelpURLReleaseInfo & "\" & ToolName & ".html"
                    If Not File.Exists(HelpURL.Substring(HeadLen)) Then
                        HelpURL = ""
                    End If
                End If
            End If

            If CommandName = "" Then
                Return HelpURL
            Else
                ' A command page sits next to index.html: Foo\index.html becomes Foo\Bar.html for
                ' command Bar. An empty URL stays empty.
                Return HelpURL.Replace("index.html", CommandName & ".html")
            End If
        Else
            HelpURL = _HelpURLBase & "/" & ToolName & "/index.html"
            If Not InternetHelper.URLExists(HelpURL) Then
                HelpURL = _HelpURLDefaultBase & "/" & ToolName & "/index.html"
                If Not InternetHelper.URLExists(HelpURL) Then
                    ' Deutsch oder Englisch holen
                    HelpURL = _HelpURLBase & "/" & _HelpURLReleaseInfo & "/" & ToolName & ".html"
                    If Not InternetHelper.URLExists(HelpURL) Then
                        HelpURL = _HelpURLDefaultBase & "/" & _HelpURLReleaseInfo & "/" & ToolName & ".html"
                        If Not InternetHelper.URLExists(HelpURL) Then
                            HelpURL = ""
                        End If
                    End If
                End If
            End If

            If HelpURL = "" Then
                Return HelpURL
            Else
                If CommandName = "" Then
                    Return HelpURL
                Else
                    ' Web help puts the command in the query: base/Foo/index.html with command Bar
                    ' gives base/Foo/index.html?Bar.html.
                    Return HelpURL & "?" & CommandName & ".html"
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Runs the full load: ribbon tab text, test-mode logging, reading tools in the current
    ''' culture, license evaluation and, when Initialize is set, initialization of each enabled tool
    ''' with the global preference and help paths.
    ''' </summary>
    Friend Sub LoadPBUSETools(SEAppl As SolidEdgeFramework_VALRETIA.Application, SEAddin As SolidEdgeFramework_VALRETIA.ISEAddInEx, ThisLicenses As VALRETIATools_Licenses, Initialize As Boolean, MyNLS As VALRETIA.Framework.Text.NLS)
        If Not SEAddin Is Nothing Then
            _AddinActive = True
        End If
        If _ToolPath = "" Then
            Return
        End If

        ' Without an NLS object the constant tab name is used; with one, a missing key yields the
        ' key text itself.
        _RibbonTabName = GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.RibbonTabName", MENU_NAME)

        logger.Info("Test mode = " & TestMode.ToString())
        If TestMode Then
            ' Raises this class's log4net logger to Debug. The DirectCast chain requires the
            ' logger to come from a log4net hierarchy repository and throws otherwise.
            Dim hier As log4net.Repository.Hierarchy.Logger = DirectCast(DirectCast(logger, log4net.Core.ILoggerWrapper).Logger, log4net.Repository.Hierarchy.Logger)
            hier.Level = log4net.Core.Level.Debug
        End If

        ' Tools suchen
        logger.Info("Read tools...")
        If TestMode Then
            logger.Debug("Look for Tools in: " & ToolPath)
        End If
        If Me.Count <> 0 Then
            Me.Clear()
        End If
        _ToolErrors = Me.ReadTools(Me._Culture, True)
        logger.Info(Me.Count.ToString() & " Tools found.")
        If _ToolErrors <> "" Then
            logger.Warn("Errors: " & _ToolErrors)
        End If

        ' Lizensierung
        Me.NeedsAnyLicense = Me.SetAllToolLicenses(ThisLicenses)
        ' Defaults for a missing license object: the warning counts as shown, there is no error
        ' text and the count is 0.
        LicenseWarningShown = True
        LicenseErrorText = ""
        LicenseCount = 0
        If ThisLicenses IsNot Nothing Then
            ToolLicenseMode = ThisLicenses.LicenseForm
            LicenseWarningShown = False

            ' Valid licenses of a form other than Normal record days left and count. The warning
            ' threshold is 5 days for Demo and 14 for Subscription, and it is left unchanged once
            ' the period has ended (days ≤ 0).
            If ThisLicenses.ValidLicenses And Not (ThisLicenses.LicenseForm = VALRETIATools_Licenses.eLicenseForm.Normal) Then
                Me.LicenseDaysLeft = ThisLicenses.DaysToLicenseEnd(Now())
                Me.LicenseCount = ThisLicenses.LicenseCount
                If LicenseDaysLeft <= 0 Then
                    logger.Warn("License period expired")
                Else
                    If ThisLicenses.LicenseForm = VALRETIATools_Licenses.eLicenseForm.Demo Then
                        LicenseWarnThreshold = 5
                    ElseIf ThisLicenses.LicenseForm = VALRETIATools_Licenses.eLicenseForm.Subscription Then
                        LicenseWarnThreshold = 14
                    End If
                End If
            ElseIf Not ThisLicenses.ValidLicenses Then
                LicenseDaysLeft = 0
                ToolLicenseMode = VALRETIATools_Licenses.eLicenseForm.Undefined
                If NeedsAnyLicense Then
                    LicenseErrorText = ThisLicenses.LicenseErrorText
                    logger.Warn($"Invalid License: {ThisLicenses.LicenseErrorText}")
                End If
            Else
                ' Valid Normal licenses fix the count at 1 and leave days left unchanged.
                LicenseCount = 1   ' Normal Mode
            End If
        End If

        ' initialization 
        logger.Info("InitTools...")

        Dim Tool As SEAddinToolInfo

        For Each Tool In _SEAddinTools.Values
            ' Disabled tools are not initialized. A failed initialization shows one message box
            ' per tool, and the loop then goes on with the next tool.
            If (Initialize And Tool.Enabled) Then
                Tool.DoInitialize(SEAppl, SEAddin, _GlobalPrefPath, _HelpPath)
                If Not Tool.IsInitalised Then
                    logger.Warn(GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.ToolInitFail", "Init failed: ", Tool.ToolName))
                    MsgBox(GetNlsWithDefault(MyNLS, "VALRETIAToolsAddin.ToolInitFail", "Init failed: ", Tool.ToolName), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                End If
            End If
            ' logging
            logger.Info("Tool (" & Tool.ToolIndex.ToString() & ") " &
                        Tool.ToolName &
                        vbTab & "Key: " & Tool.ToolKeyIndex.ToString() &
                        vbTab & "Enabled: " & Tool.Enabled.ToString &
                        vbTab & "AssemblyName: " & Tool.AsmName &
                        vbTab & "Version:" & Tool.AsmVersion &
                        vbTab & "UID:" & Tool.ToolKey &
                        vbTab & "License: " & Tool.LicenseStatus.ToString() &
                        vbTab & "initialized: " & Tool.IsInitalised.ToString())
            If Tool.Enabled Then
                logger.Debug(Tool.ToolShortName & " has " & Tool.CommandCount & " commands, Init " & IIf(Tool.IsInitalised, "OK", "failed"))
                If Tool.ToolGlobalPrefTypes.Count > 0 Then
                    logger.Debug(" -- Global Preference Types: ")
                    For Each GlobalPrefType As Type In Tool.ToolGlobalPrefTypes
                        logger.Debug(" --> " & GlobalPrefType.Name)
                    Next
                End If
            Else
                logger.Debug(Tool.ToolShortName & " is disabled")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown key, unlike Item, which throws.
    ''' </summary>
    Friend Function GetToolInfoByIndex(Index As Integer) As SEAddinToolInfo

        If _SEAddinTools.ContainsKey(Index) Then
            Return _SEAddinTools(Index)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The default dictionary comparer makes this lookup case-sensitive. It can return a tool that
    ''' is not in Tools.
    ''' </summary>
    Friend Function GetToolInfoByShortName(Name As String) As SEAddinToolInfo

        If _SEAddinToolNames.ContainsKey(Name) Then
            Return _SEAddinToolNames(Name)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Re-reads the enabled state of each tool in the sorted list; tools held only in the name
    ''' dictionary are not refreshed.
    ''' </summary>
    Friend Sub RefreshAllEnabled(ThisVersion As Integer)
        Dim i As Integer

        For i = 0 To _SEAddinTools.Count - 1
            _SEAddinTools.Values(i).GetEnabled()
        Next
    End Sub

    ''' <summary>
    ''' Builds one string from the ribbon tab name, each tool key in key order and, for enabled
    ''' tools, every command's name, group, icon, style, status text and tooltip, then hashes it. A
    ''' change in tools, order, enabled state or command data changes the input string. The parallel
    ''' command lists must each have an entry for every index below Commands.Count.
    ''' </summary>
    Friend Function GetToolsHashCode() As Integer
        Dim iCom As Integer, iTool As Integer
        Dim hashString As New Text.StringBuilder

        hashString.Append(_RibbonTabName)

        For iTool = 0 To _SEAddinTools.Count - 1
            With _SEAddinTools.Values(iTool)
                hashString.Append(.ToolKey)
                If .Enabled Then
                    For iCom = 0 To .Commands.Count - 1
                        hashString.Append(.Commands(iCom))
                        hashString.Append(.Groups(iCom))
                        hashString.Append(.Icons(iCom))
                        hashString.Append(.CommandStyles(iCom).ToString())
                        hashString.Append(.StatusBarTexts(iCom).ToString())
                        hashString.Append(.ToolTipTexts(iCom).ToString())
                    Next
                End If
            End With
        Next

        Return hashString.ToString().GetHashCode()
    End Function

    ''' <summary>
    ''' Stores the license object and lets each tool that needs a license check it. Returns True if
    ''' at least one tool needs a license, whether or not ThisLicenses is Nothing.
    ''' </summary>
    Friend Function SetAllToolLicenses(ThisLicenses As VALRETIATools_Licenses) As Boolean
        Dim i As Integer
        Dim NeedsAnyLicense As Boolean = False

        _ToolLicenses = ThisLicenses

        For i = 0 To _SEAddinTools.Count - 1
            If _SEAddinTools.Values(i).NeedsLicense Then
                NeedsAnyLicense = True
                _SEAddinTools.Values(i).CheckLicense(ThisLicenses)
            End If
        Next

        Return NeedsAnyLicense
    End Function

    ''' <summary>
    ''' Unlike assigning ToolPath, this leaves errors, licenses and paths as they are.
    ''' </summary>
    Friend Sub Clear()

        _SEAddinTools.Clear()
        _SEAddinToolNames.Clear()
        Return
    End Sub

    ''' <summary>
    ''' With an NLS object, a lookup error (ErrorNumber &gt; 0) returns the key itself, not
    ''' DefaultText. DefaultText is used only when no NLS object is given, and then without the
    ''' parameters inserted.
    ''' </summary>
    Friend Function GetNlsWithDefault(NlsIn As VALRETIA.Framework.Text.NLS, NlsKey As String, DefaultText As String, PString1 As String, PString2 As String) As String
        Dim ErrorNumber As Integer
        Dim ReturnString As String

        If NlsIn IsNot Nothing Then
            ReturnString = NlsIn.GetNLString(NlsKey, ErrorNumber, PString1, PString2)
            If ErrorNumber > 0 Then
                Return NlsKey
            Else
                Return ReturnString
            End If
        Else
            Return DefaultText
        End If
    End Function

    Friend Function GetNlsWithDefault(NlsIn As VALRETIA.Framework.Text.NLS, NlsKey As String, DefaultText As String, PString As String) As String
        ' Passes an empty second parameter.
        Return GetNlsWithDefault(NlsIn, NlsKey, DefaultText, PString, "")
    End Function

    Friend Function GetNlsWithDefault(NlsIn As VALRETIA.Framework.Text.NLS, NlsKey As String, DefaultText As String) As String
        ' Passes empty parameters.
        Return GetNlsWithDefault(NlsIn, NlsKey, DefaultText, "")
    End Function

    ''' <summary>
    ''' A missing key or value counts as shown; only the string "1" hides the message.
    ''' </summary>
    Friend Function IsAllUsersVersionMessageHidden() As Boolean
        Dim ThisValue As String = "0"
        Dim RegPath As String = ""

        Try
            RegPath = SEAddinToolInfo.ToolsRegistryPath(False, 0)
            ThisValue = Registry.GetValue(RegPath, REG_VAL_NO_VERS_MESSAGE, "0").ToString()
        Catch ex As Exception
        End Try
        Return (ThisValue = "1")
    End Function

    ''' <summary>
    ''' The per-user value holds the setup version that was current when the user chose to hide the
    ''' message. Empty or unparsable text makes Version.Parse throw, and the message is then shown.
    ''' </summary>
    Friend Function IsMyVersionMessageHidden() As Boolean
        Dim ThisValue As String = "0"
        Dim RegPath As String = ""

        Try
            RegPath = SEAddinToolInfo.ToolsRegistryPath(True, 0)
            ThisValue = Registry.GetValue(RegPath, REG_VAL_NO_VERS_MESSAGE, "0").ToString()
            Dim MessageVersion As Version = Version.Parse(ThisValue)
            Return (MessageVersion.CompareTo(SetupVersion) = 0)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Sub SetShowAllUsersVersionMessage(MessageOn As Boolean)
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(False, 0)
        ' "0" means shown and "1" hidden, matching IsAllUsersVersionMessageHidden.
        Dim ValueString As String = IIf(MessageOn, "0", "1")

        Try
            Registry.SetValue(RegPath, REG_VAL_NO_VERS_MESSAGE, ValueString)
        Catch ex As Exception
        End Try
    End Sub

    Friend Sub SetShowMyVersionMessage(MessageOn As Boolean)
        Dim RegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, 0)

        Try
            ' Showing stores an empty string; hiding stores the current setup version, which
            ' IsMyVersionMessageHidden compares against.
            If MessageOn Then
                Registry.SetValue(RegPath, REG_VAL_NO_VERS_MESSAGE, "")
            Else
                Registry.SetValue(RegPath, REG_VAL_NO_VERS_MESSAGE, Me.SetupVersion.ToString)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Text after the first space is dropped, e.g. "108.00 Update 1" becomes "108.00", which gives
    ''' major 108. Any failure, including a string with no dot, yields 0.0.0.0.
    ''' </summary>
    Private Function GetCurrentSEVersion() As Version
        Dim SEInst As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing
        Dim SEVer As Version = Nothing
        Dim SEVersionString As String
        Try
            SEInst = New SolidEdgeInstallData_VALRETIA.SEInstallData()
            SEVersionString = SEInst.GetVersion()

            ' Im String kann eine Zusatzbezeichnung zu finden sein, wie z.B. "110.00" oder "108.00 Update 1"
            ' Wenn vorhanden, diese entfernen
            If SEVersionString.Contains(" ") Then
                SEVersionString = SEVersionString.Substring(0, SEVersionString.IndexOf(" "c))
            End If
            SEVer = New Version(SEVersionString)
        Catch ex As Exception
            SEVer = New Version("0.0.0.0")
        Finally
            ' The install-data COM object is released in Finally, so it is freed on both success
            ' and failure.
            If SEInst IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(SEInst) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(SEInst)
                SEInst = Nothing
            End If
        End Try
        Return SEVer
    End Function

    Private Function GetSetupVersion() As Version
        Dim ThisValue As String = ""

        Try
            ' A missing uninstall key makes GetValue return Nothing; ToString then throws and
            ' Nothing is returned, as for an empty or malformed value.
            ThisValue = Registry.GetValue(REG_VALRETIA_UNINST, REG_VALRETIA_VERS, "").ToString()
            If ThisValue <> "" Then
                Return New Version(ThisValue)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Priority is the culture stored per user, then the Solid Edge language (the runtime language
    ''' from version 110 on), then the OS UI culture. E.g. with no stored value and Solid Edge
    ''' runtime de-DE, _Culture becomes de-DE, _UseSECulture becomes True and an empty value is
    ''' written, so the key exists.
    ''' </summary>
    Private Sub GetLanguage(SEMainVer As Integer)
        Dim SEInst As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing
        Dim OSValue As String = ""
        Dim RegValue As String = ""
        Dim RegPath As String

        _CultureSE = ""
        _UseSECulture = False
        _Culture = ""
        _CultureSource = ""

        RegPath = SEAddinToolInfo.ToolsRegistryPath(True, 0)
        Try
            ' When the key is absent, GetValue returns Nothing and ToString throws. RegValue then
            ' stays empty and _UseSECulture stays False until the Solid Edge branch below sets it.
            RegValue = Registry.GetValue(RegPath, REG_VAL_STD_CULTURE, "").ToString()
            If RegValue = "" Then
                _UseSECulture = True
                RegValue = ""
            End If
        Catch ex As Exception
        End Try


        ' get OS language
        OSValue = System.Globalization.CultureInfo.CurrentUICulture.Name
        _CultureSource = "OS: " & OSValue

        ' language in HKCU
        If RegValue <> "" Then
            _CultureSource += ", HKEY_CURRENT_USER: " & RegValue
        End If

        ' language of SE
        Try
            SEInst = New SolidEdgeInstallData_VALRETIA.SEInstallData()
            ' An unknown language ID makes GetCultureInfo throw. _CultureSE then stays empty, or
            ' at the installed language when only the runtime ID fails.
            _CultureSE = System.Globalization.CultureInfo.GetCultureInfo(SEInst.GetLanguageID()).Name
            If SEMainVer >= 110 Then
                _CultureSE = System.Globalization.CultureInfo.GetCultureInfo(SEInst.GetRuntimeLanguageID()).Name
                _CultureSource += ", SE Runtime: " & _CultureSE
            Else
                _CultureSource += ", SE: " & _CultureSE
            End If
            If SEInst IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(SEInst) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(SEInst)
            End If
        Catch ex As Exception
        End Try

        ' When neither a stored culture nor a Solid Edge culture is known, the OS culture is
        ' copied into RegValue, so the Else branch below assigns it.
        If RegValue = "" And _CultureSE = "" Then
            _Culture = OSValue
            RegValue = OSValue
        End If

        If RegValue = "" And _CultureSE <> "" Then
            ' no language set in HKCU
            ' language from SE
            ' and language from SE not in RegKey
            Try
                Registry.SetValue(RegPath, REG_VAL_STD_CULTURE, "")
                _Culture = _CultureSE
            Catch ex As Exception
            End Try
            _UseSECulture = True
        Else
            _Culture = RegValue
        End If

    End Sub

    ''' <summary>
    ''' Returns a string inside an Object. A reachable folder is used directly and is mirrored
    ''' offline if it is a network path. An unreachable network folder with an offline copy and a
    ''' readable sync date uses the copy. Otherwise, and on any exception, the default folder is
    ''' used and the fallback flag is set.
    ''' </summary>
    Private Function GetGlobalPath(SEVersion As Integer, DefaultPath As String) As Object
        Dim ConfigFilePath As String = ""
        Dim dataRegistryPath As String = SEAddinToolInfo.ToolsRegistryPath(False, SEVersion)

        _GlobalPathExists = False
        _GlobalPrefPathSaved = ""

        Try
            ' DefaultPath is returned by GetValue only when the value is missing, so
            ' _GlobalPrefPathSaved can hold the default folder rather than an empty string.
            ConfigFilePath = Registry.GetValue(dataRegistryPath, REG_VAL_GLOB_PREF_PATH, DefaultPath).ToString()
            _GlobalPrefPathSaved = ConfigFilePath

            If ConfigFilePath = "" Then
                ' use default path 
                ConfigFilePath = DefaultPath
                _GlobalPathExists = Directory.Exists(ConfigFilePath)
            Else
                _GlobalPathOnNetwork = VALRETIANetwork.IsNetworkPath(ConfigFilePath)
                If _GlobalPathOnNetwork Then
                    ' get path for offline files 
                    _GlobalOfflinePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    _GlobalOfflinePath = Path.Combine(_GlobalOfflinePath, PRIVATE_CONFIG_FILE_SUB_PATH)
                    _GlobalOfflinePath = Path.Combine(_GlobalOfflinePath, PRIVATE_CONFIG_OFFLINE_SUB_PATH)
                End If

                If Not Directory.Exists(ConfigFilePath) Then
                    ' The offline copy is considered only for a network path whose copy folder
                    ' already exists.
                    If _GlobalPathOnNetwork And Directory.Exists(_GlobalOfflinePath) Then
                        ' Called before ConfigFilePath is switched, because ManageOnlineStatus may
                        ' blank _GlobalOfflinePath when no readable sync date is stored. Then the
                        ' default folder is used, as for an unreachable folder without a copy.
                        ManageOnlineStatus(False, ConfigFilePath)
                        _GlobalIsOffline = (_GlobalOfflinePath <> "")
                        ConfigFilePath = If(_GlobalIsOffline, _GlobalOfflinePath, DefaultPath)
                        If Not _GlobalIsOffline Then _GlobalPathFallbackToDefault = True
                        _GlobalPathExists = _GlobalIsOffline
                    Else
                        ConfigFilePath = DefaultPath
                        _GlobalPathFallbackToDefault = True
                        _GlobalPathExists = False
                    End If
                Else
                    _GlobalPathExists = True
                    If _GlobalPathOnNetwork Then
                        ' Created on the first access that reaches the share, so
                        ' ManageOnlineStatus has a target to copy into.
                        If Not Directory.Exists(_GlobalOfflinePath) Then
                            Directory.CreateDirectory(_GlobalOfflinePath)
                        End If
                        ManageOnlineStatus(True, ConfigFilePath)
                    Else
                        ' A local folder needs no mirror, so any stored sync date is cleared and a
                        ' later network path starts without a stale date.
                        ClearOnlineStatus()
                    End If
                    _GlobalIsOffline = False
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a missing registry key, falls back to the default folder.
            ConfigFilePath = DefaultPath
            _GlobalPathFallbackToDefault = True
            _GlobalPathExists = Directory.Exists(ConfigFilePath)
        End Try

        Return ConfigFilePath
    End Function

    ''' <summary>
    ''' Online, the share's top-level files and its Languages files are copied into the offline
    ''' copy, overwriting older copies. The sync date and an offline flag of False are stored only
    ''' when every copy succeeds; otherwise the date is cleared, so the copy is not used offline
    ''' later. Offline, the stored sync date is turned into _OfflineHours, and without a date
    ''' _GlobalOfflinePath is blanked.
    ''' </summary>
    Private Sub ManageOnlineStatus(Online As Boolean, GlobalSourcePath As String)
        Dim ToolRegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, _SEMainVersion)

        If Online Then
            ' copy files to offline directory
            logger.Info("Global preferences Online")
            If Directory.Exists(_GlobalOfflinePath) Then
                Dim FilesCopied As Boolean = True
                Dim FileCount As Integer = 0
                Dim SourceDirectory As IO.DirectoryInfo
                Dim GlobalFileInfo As IO.FileInfo

                ' copy files in Pref Root directory
                SourceDirectory = New IO.DirectoryInfo(GlobalSourcePath)
                Dim SourceFiles() = SourceDirectory.GetFiles()
                For Each GlobalFileInfo In SourceFiles
                    Try
                        logger.DebugFormat("Copy {0} to {1}", GlobalFileInfo.Name, _GlobalOfflinePath)
                        GlobalFileInfo.CopyTo(Path.Combine(_GlobalOfflinePath, GlobalFileInfo.Name), True)
                        ' The read-only flag is cleared because CopyTo with overwrite fails on a
                        ' read-only target, which would block the next sync.
                        RemoveReadOnlyAttribute(Path.Combine(_GlobalOfflinePath, GlobalFileInfo.Name))
                        FileCount += 1
                    Catch ex As Exception
                        logger.ErrorFormat("Global preferences Copy Error: {0}", ex.Message)
                        FilesCopied = False
                    End Try
                Next

                ' copy files in Language directory 
                Dim GlobalLangDir As String = Path.Combine(GlobalSourcePath, "Languages")
                Dim OfflineLangDir As String = Path.Combine(_GlobalOfflinePath, "Languages")
                If Directory.Exists(GlobalLangDir) Then
                    If Not Directory.Exists(OfflineLangDir) Then
                        Directory.CreateDirectory(OfflineLangDir)
                    End If
                    SourceDirectory = New IO.DirectoryInfo(GlobalLangDir)
                    SourceFiles = SourceDirectory.GetFiles()
                    For Each GlobalFileInfo In SourceFiles
                        Try
                            logger.DebugFormat("Copy {0} to {1}", GlobalFileInfo.Name, OfflineLangDir)
                            GlobalFileInfo.CopyTo(Path.Combine(OfflineLangDir, GlobalFileInfo.Name), True)
                            RemoveReadOnlyAttribute(Path.Combine(OfflineLangDir, GlobalFileInfo.Name))
                            FileCount += 1
                        Catch ex As Exception
                            logger.ErrorFormat("Global preferences Copy Error: {0}", ex.Message)
                            FilesCopied = False
                        End Try
                    Next
                End If

                If FilesCopied Then
                    Try
                        ' Now is stored in its string form in the current culture; the offline
                        ' branch reads it back with CDate.
                        Registry.SetValue(ToolRegPath, REG_VAL_GLOB_SYNC_Date, Now)
                        Registry.SetValue(ToolRegPath, REG_VAL_GLOB_OFFLINE, Not Online)
                    Catch ex As Exception
                    End Try
                    logger.InfoFormat("{0} global preference files copied", FileCount.ToString)
                Else
                    ClearOnlineStatus()
                End If
            End If
        Else
            ' offline handling 
            Dim DateValue As String = ""
            Dim SyncDate As DateTime
            Dim LastOnline As TimeSpan

            Try
                DateValue = CStr(Registry.GetValue(ToolRegPath, REG_VAL_GLOB_SYNC_Date, ""))
            Catch ex As Exception
            End Try

            If DateValue <> "" Then
                Try
                    SyncDate = CDate(DateValue)
                Catch ex As Exception
                    _GlobalOfflinePath = ""
                    _OfflineHours = 0
                    Exit Sub
                Finally
                    Try
                        Registry.SetValue(ToolRegPath, REG_VAL_GLOB_OFFLINE, Not Online)
                        ' Hours are measured in UTC between now and the sync stamp; e.g. a stamp
                        ' 50 hours back gives 50, logged as 2 days. A negative value, from a stamp
                        ' in the future, resets the stamp to now.
                        LastOnline = Now.ToUniversalTime().Subtract(SyncDate.ToUniversalTime())
                        _OfflineHours = CInt(LastOnline.TotalHours)
                        If _OfflineHours < 0 Then
                            Registry.SetValue(ToolRegPath, REG_VAL_GLOB_SYNC_Date, Now)
                        End If
                    Catch ex As Exception
                    End Try
                    logger.InfoFormat("Global preferences Offline for {0} days (total {1} hours)", LastOnline.Days, LastOnline.TotalHours)
                End Try
            Else
                _GlobalOfflinePath = ""
                _OfflineHours = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears only the ReadOnly bit and keeps all other attributes. Errors return False, which the
    ''' callers ignore.
    ''' </summary>
    Private Function RemoveReadOnlyAttribute(path As String) As Boolean
        Try
            Dim attribute As IO.FileAttributes = IO.File.GetAttributes(path)
            attribute = attribute And Not IO.FileAttributes.ReadOnly
            IO.File.SetAttributes(path, attribute)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The offline copy then stays unused until a full sync succeeds again.
    ''' </summary>
    Private Sub ClearOnlineStatus()
        Dim ToolRegPath As String = SEAddinToolInfo.ToolsRegistryPath(True, _SEMainVersion)

        Try
            Registry.SetValue(ToolRegPath, REG_VAL_GLOB_SYNC_Date, "")
            Registry.SetValue(ToolRegPath, REG_VAL_GLOB_OFFLINE, False)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Lists every DLL below StartDir, subfolders included. Any path containing "interop" in any
    ''' letter case is skipped, folder names included. On an error such as a missing folder, a
    ''' message box is shown and nothing is added.
    ''' </summary>
    Private Sub GetToolFiles(StartDir As String, ByRef FileList As ObjectModel.Collection(Of String))
        If TestMode Then
            logger.Debug(System.Reflection.MethodBase.GetCurrentMethod().Name)
        End If

        Try
            For Each ToolAssembly As String In My.Computer.FileSystem.GetFiles(StartDir, FileIO.SearchOption.SearchAllSubDirectories, "*.dll")

                If (ToolAssembly.ToLower().Contains("interop")) Then
                    ' Interops nicht laden
                Else
                    FileList.Add(ToolAssembly)
                End If
            Next
        Catch ex As Exception
            logger.Error("Tools directory?")
            MsgBox("Tools directory? " & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Each DLL becomes a SEAddinToolInfo, and assemblies that are not tools are skipped without a
    ''' message. Other tool indexes below 100 serve as their own key. On a key clash with the same
    ''' short name, the higher ToolSEVersion is kept, an equal one is reported and a lower one is
    ''' dropped silently; a different name is reported. Index 100 and above is reported. Returns the
    ''' collected messages, each starting with a newline.
    ''' </summary>
    Private Function ReadTools(Culture As String, UseExactType As Boolean) As String
        Dim Tool As SEAddinToolInfo
        Dim NewToolKey As Integer = 99
        Dim ToolNameExists As Boolean
        Dim ReturnErr As String = ""

        If TestMode Then
            logger.Debug(System.Reflection.MethodBase.GetCurrentMethod().Name)
        End If

        ' Liste der ToolDateien
        Dim ToolAssemblies As New ObjectModel.Collection(Of String)

        ' get the Files 
        If _ToolPath = "" Then
            ReturnErr = "Directory not set"
        Else
            GetToolFiles(_ToolPath, ToolAssemblies)
            Dim ErrString As String = ""

            ' Set on the shared SEAddinToolInfo members before the loop, so every tool in this
            ' pass sees the same values.
            SEAddinToolInfo.UseExactType = UseExactType
            SEAddinToolInfo.CurrentSEVersion = _SEMainVersion

            For Each toolAssembly As String In ToolAssemblies
                Tool = New SEAddinToolInfo(toolAssembly, Culture)
                If Tool.IsAddinTool Then
                    If Tool.ToolShortName <> "" Then
                        ' Check for doublettes
                        ToolNameExists = _SEAddinToolNames.ContainsKey(Tool.ToolShortName)
                        ' The first tool with a given name keeps the dictionary slot; later
                        ' duplicates are reported in the branches below.
                        If Not ToolNameExists Then
                            _SEAddinToolNames.Add(Tool.ToolShortName, Tool)
                        End If
                        Tool.GetEnabled()
                        If Tool.ToolIndex = 0 Then
                            If ToolNameExists Then
                                ErrString = ErrString & vbNewLine & """" & Tool.ToolShortName & """ double tool name, file: " & toolAssembly & "(" & _SEAddinToolNames(Tool.ToolShortName).AsmName & ")"
                            Else
                                ' Incremented from 99 before use, so the first index-0 tool gets
                                ' key 100 and the next 101. Keys stop at 199, and later index-0
                                ' tools are dropped without a message.
                                NewToolKey += 1
                                If NewToolKey < 200 Then
                                    Tool.ToolKeyIndex = NewToolKey
                                    _SEAddinTools.Add(NewToolKey, Tool)
                                End If
                            End If
                        ElseIf Tool.ToolIndex < 100 Then
                            Dim ToolIndex As Integer = Tool.ToolIndex
                            If Not _SEAddinTools.ContainsKey(ToolIndex) Then
                                If ToolNameExists Then
                                    ErrString = ErrString & vbNewLine & """" & Tool.ToolShortName & """ double tool name, file: " & toolAssembly & "(" & _SEAddinToolNames(Tool.ToolShortName).AsmName & ")"
                                Else
                                    _SEAddinTools.Add(ToolIndex, Tool)
                                End If
                            Else
                                If Tool.ToolShortName = _SEAddinTools(ToolIndex).ToolShortName Then
                                    If Tool.ToolSEVersion > _SEAddinTools(ToolIndex).ToolSEVersion Then
                                        _SEAddinTools.Remove(ToolIndex)
                                        ' Replacing the tool in both collections keeps name lookup
                                        ' pointing at the newer one.
                                        _SEAddinTools.Add(ToolIndex, Tool)
                                        _SEAddinToolNames(Tool.ToolShortName) = Tool
                                    ElseIf Tool.ToolSEVersion = _SEAddinTools(ToolIndex).ToolSEVersion Then
                                        ErrString = ErrString & vbNewLine & String.Format("Tool {0} already loaded with same name and version = {1}, file {2} ", Tool.AsmName, _SEAddinTools(ToolIndex).AsmName, toolAssembly)
                                    End If
                                Else
                                    ErrString = ErrString & vbNewLine & String.Format("Tool {0} already loaded with same index, found tool = {1}, file = {2} ", Tool.AsmName, _SEAddinTools(ToolIndex).AsmName, toolAssembly)
                                End If
                            End If
                        Else
                            ErrString = ErrString & vbNewLine & String.Format("Tool {0} wrong tool index = {1}, file = {2} ", Tool.AsmName, Tool.ToolIndex, toolAssembly)
                        End If
                    Else
                        ErrString = ErrString & vbNewLine & String.Format("Tool {0}, Index {1} no tool name found, file = {2} ", Tool.AsmName, Tool.ToolIndex, toolAssembly)
                    End If
                End If
            Next
            ReturnErr = ErrString
        End If
        Return ReturnErr
    End Function

    ''' <summary>
    ''' The registry HelpURL wins, and the default template with the major version applies when the
    ''' key exists but has no HelpURL value. A file: URL is resolved against local folders; any
    ''' other URL gets culture and default-culture suffixes. E.g. base B, culture fr-FR and setup
    ''' version 2.3.x.x give B/fr-FR, B/de-DE and ReleaseInfo_3.
    ''' </summary>
    Private Sub GetWebHelpURL(Culture As String, ByRef retURLBase As String, ByRef retURLDefaultBase As String, ByRef retReleaseURL As String)
        Dim HelpURL As String = ""
        Dim WebRegKey As String = ""

        Try
            WebRegKey = SEAddinToolInfo.ToolsRegistryPath(False, SEVersion)
            HelpURL = Registry.GetValue(WebRegKey, REG_VAL_HELP_URL, String.Format(REG_VAL_HELP_URL_DEFAULT, SEVersion)).ToString()
        Catch ex As Exception
        End Try

        If HelpURL.ToLower().StartsWith("file:") Then
            ' Lokales HTML Hilfeverzeichnis
            GetLocalHTMLHelpPath(HelpURL, Culture, retURLBase, retURLDefaultBase, retReleaseURL)
        Else
            retURLBase = HelpURL & "/" & Culture
            retURLDefaultBase = HelpURL & "/" & _DefaultCulture
            retReleaseURL = "ReleaseInfo_" & SetupVersion.Minor.ToString()
        End If
    End Sub

    Private Sub GetLocalHTMLHelpPath(StartURL As String, Culture As String, ByRef retURLBase As String, ByRef retURLDefaultBase As String, ByRef retReleaseURL As String)
        Dim TestPath As String

        retURLBase = ""
        retURLDefaultBase = ""
        retReleaseURL = ""

        ' Unterstuetzte Netzwerkpfade:
        '  file:///\\...
        '  file:///I:\...
        ' Sind im Redmond Mode er etwas langsam
        ' Besser vielleicht standard Netzwerkpfade "\\..." und Mapped Drives "I:\...", da diese schneller zugaenglich sind.

        TestPath = StartURL
        If StartURL.StartsWith("file:///") Then
            TestPath = StartURL.Substring("file:///".Length)
        End If

        If Not Directory.Exists(TestPath) Then
            Return
        Else
            retURLBase = TestPath

            TestPath = Path.Combine(retURLBase, _DefaultCulture)
            If Directory.Exists(TestPath) Then
                retURLDefaultBase = "file:///" & TestPath
                If Directory.Exists(TestPath & "\ReleaseInfo_" & SetupVersion.Minor.ToString()) Then
                    retReleaseURL = HelpURLDefaultBase & "\ReleaseInfo_" & SetupVersion.Minor.ToString()
                End If
            End If

            TestPath = Path.Combine(retURLBase, Culture)
            If Directory.Exists(TestPath) Then
                retURLBase = "file:///" & TestPath
                If Directory.Exists(TestPath & "\ReleaseInfo_" & SetupVersion.Minor.ToString()) Then
                    retReleaseURL = retURLBase & "\ReleaseInfo_" & SetupVersion.Minor.ToString()
                End If
            Else
                retURLBase = retURLDefaultBase
            End If
        End If
    End Sub

    Public Function ContainsKey(ToolKey As Integer) As Boolean
        Return _SEAddinTools.ContainsKey(ToolKey)
    End Function

    Public Function IndexOfKey(ToolKey As Integer) As Integer
        ' Returns -1 when the key is absent, as SortedList does.
        Return _SEAddinTools.IndexOfKey(ToolKey)
    End Function

    Public Function Item(ToolKey As Integer) As SEAddinToolInfo
        ' Throws KeyNotFoundException for an unknown key; GetToolInfoByIndex returns Nothing
        ' instead.
        Return _SEAddinTools(ToolKey)
    End Function

    Public Function Keys(index As Integer) As Integer
        ' Positional: index 0 is the smallest key, and an index outside 0 to Count-1 throws.
        Return _SEAddinTools.Keys(index)
    End Function

    Public Function Values(index As Integer) As SEAddinToolInfo
        ' Positional, in the same key order as Keys.
        Return _SEAddinTools.Values(index)
    End Function
End Class
