' Loads one add-in tool assembly by reflection, finds its tool-info and tool types by name, and
' records the tool's metadata, licensing, enabled state and command texts. The constructor first
' calls GetToolObject, which creates the two objects and collects global preference types. It then
' calls ReadToolInfo, which finds out which of three interface versions (0, 1 or 2) the info
' object implements and checks the tool's SE version and ID. The tool object is then cast to the
' matching tool interface. Afterwards CheckLicense and DoInitialize are called: DoInitialize
' initializes the tool and fills seven parallel command lists, one entry per command index. The
' shared settings must be set before instances are built, because ReadToolInfo and the registry
' methods read them.
Imports System.Reflection
Imports SolidEdgeFramework_VALRETIA
Imports System.IO
Imports Microsoft.Win32
Imports System.ComponentModel
Imports VALRETIATool

Friend Class SEAddinToolInfo

#Region " Declarations "

    'loggin
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod.DeclaringType)
    ''' <summary>
    ''' True only when the assembly yielded both a tool-info object and a tool object. The
    ''' constructor reads the info and casts the tool only in that case.
    ''' </summary>
    Private _IsAddinTool As Boolean = False
    ''' <summary>
    ''' Set by ReadToolInfo: true when CurrentSEVersion is 0, when the tool's SE version is 0, or
    ''' when the two versions are equal.
    ''' </summary>
    Private _HasValidVersion As Boolean = False
    Private _HasValidID As Boolean = False
    ''' <summary>
    ''' Becomes 2, 1 or 0 when ReadToolInfo matches an info interface. It stays -1 when none matched
    ''' or UseExactType is off, and the constructor then leaves _Tool as Nothing.
    ''' </summary>
    Private _ToolInterfaceVersion As Integer = -1 'version of the interface (shipped with SE version)
    Private _AsmName As String
    Private _AsmVersion As String
    ''' <summary>
    ''' Filled only when ReadToolInfo can parse the tool key as a braced GUID.
    ''' </summary>
    Private _ToolGUID As Guid = Nothing
    Private _ShortName As String = "" 'must be <= 15 characters
    Private _ToolName As String = ""
    Private _ToolDescription As String = ""
    ''' <summary>
    ''' A value above 0 means the tool needs a license (NeedsLicense). At 0, ReadToolInfo marks the
    ''' tool LicenseOK. A negative value makes HasValidID false.
    ''' </summary>
    Private _ToolIndex As Integer = -1 'tool index for licensing
    ''' <summary>
    ''' Read by ToolKeyIndex only when _ToolIndex is not positive, and writable only while
    ''' _ToolIndex is 0.
    ''' </summary>
    Private _ToolKeyIndex As Integer = 0
    Private _DefaultLanguage As String = ""
    ''' <summary>
    ''' Holds the language the tool reports after SetLanguage. It is passed to tool initialization
    ''' and used for the help file lookup.
    ''' </summary>
    Private _CurrentLanguage As String = ""
    ''' <summary>
    ''' A value of 0 means the tool is not bound to one SE version. Enabled, HasValidVersion and
    ''' GetToolEnabled all treat such a tool as matching any current version.
    ''' </summary>
    Private _ToolSEVersion As Integer 'Solid Edge version
    Private _Initialized As Boolean = False ' true if InitializeTool() was run
    ''' <summary>
    ''' Cached registry flag. GetEnabled and SetEnabled refresh it, and the Enabled property
    ''' combines it with the version and license checks.
    ''' </summary>
    Private _Enabled As Boolean = True
    ''' <summary>
    ''' Starts as LicenseNotFound. ReadToolInfo sets it to LicenseOK for index 0; otherwise only
    ''' CheckLicense changes it.
    ''' </summary>
    Private _LicenseStatus As LicenseStatusEnum = LicenseStatusEnum.LicenseNotFound
    Private _ToolHelpFile As String = ""
    ''' <summary>
    ''' Holds the tool object cast to the interface version that was found. It is Nothing when
    ''' loading or interface detection failed, and DoInitialize checks for that.
    ''' </summary>
    Private _Tool As Object
    ''' <summary>
    ''' Stays Nothing unless GetToolObject found a tool-info type. It is then a list, possibly
    ''' empty, kept parallel to _PrefDisplayNames.
    ''' </summary>
    Private _Prefs As List(Of Type) = Nothing ' list of types containing tool global options
    Private _PrefDisplayNames As List(Of String) = Nothing ' list of display names of pref grid pages
    'registry
    Private Const USER_ROOT As String = "HKEY_CURRENT_USER"
    Private Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"
    ''' <summary>
    ''' Formatted with the SE version to build the per-version registry subkey; for example, 111
    ''' gives "Version 111".
    ''' </summary>
    Private Const REG_KEY_TOOLS_VERSION As String = "Version {0}"
    Private Const REG_KEY_TOOLS As String = "Tools"
    ''' <summary>
    ''' Name of the registry value that holds "True" or "False" text under each tool's short-name
    ''' key.
    ''' </summary>
    Private Const REG_VAL_TOOL_ENABLED As String = "Enabled"
    'Command Info
    Private _CommandCount As Integer = 0

#End Region

#Region " Constants "

    ''' <summary>
    ''' GetToolObject compares these names with a type's simple name only, so a matching type in any
    ''' namespace is picked up.
    ''' </summary>
    Friend Const VALRETIA_TOOL_INFO_INTERFACE_NAME As String = "VALRETIAToolInfo" 'Name of Interface for tool info class
    Friend Const VALRETIA_TOOL_INTERFACE_NAME As String = "VALRETIATool" 'Name for tool interface for version 1.0 interfaces
    ''' <summary>
    ''' Classes whose CategoryAttribute equals this text are collected as global preference pages.
    ''' </summary>
    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences" 'Name of Category value for tool global preferences classes

#End Region

#Region " Class Properties "

#Region " shared "

    Shared _ToolsRegistryBase As String
    ''' <summary>
    ''' Must hold a non-empty value before ToolsRegistryPath is called, which throws
    ''' ArgumentException otherwise.
    ''' </summary>
    Public Shared Property ToolsRegistryBase() As String
        Get
            Return _ToolsRegistryBase
        End Get
        Set(ByVal Value As String)
            _ToolsRegistryBase = Value
        End Set
    End Property

    Shared _CurrentSEVersion As Integer
    ''' <summary>
    ''' Shared by all instances. A value of 0 turns off the version check in ReadToolInfo, and
    ''' GetEnabled then reports the tool as disabled without reading the registry.
    ''' </summary>
    Public Shared Property CurrentSEVersion() As Integer
        Get
            Return _CurrentSEVersion
        End Get
        Set(ByVal Value As Integer)
            _CurrentSEVersion = Value
        End Set
    End Property

    Shared _UseExactType As Boolean = True
    ''' <summary>
    ''' When True, ReadToolInfo finds the interface version with TryCast. When False, it reads only
    ''' the index, short name, SE version and key by late binding, and the interface version stays
    ''' -1.
    ''' </summary>
    Public Shared Property UseExactType() As Boolean
        Get
            Return _UseExactType
        End Get
        Set(ByVal Value As Boolean)
            _UseExactType = Value
        End Set
    End Property

#End Region

    Public ReadOnly Property IsAddinTool() As Boolean
        Get
            Return _IsAddinTool
        End Get
    End Property

    Public ReadOnly Property ToolInterfaceVersion() As Integer
        Get
            Return _ToolInterfaceVersion
        End Get
    End Property

    Public ReadOnly Property AsmName() As String
        Get
            Return _AsmName
        End Get
    End Property

    Public ReadOnly Property AsmVersion() As String
        Get
            Return _AsmVersion
        End Get
    End Property

    Public ReadOnly Property AsmVersionNumber() As String
        Get
            Try
                Dim s As String() = _AsmVersion.Split(",")
                Return s(1).Split("=")(1)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    Public ReadOnly Property ToolIndex() As Integer
        Get
            Return _ToolIndex
        End Get
    End Property

    ''' <summary>
    ''' For a tool that needs a license (index &gt; 0), the key index is the tool index itself and
    ''' the setter is ignored. For index 0, an outside value can be stored and is returned. For a
    ''' negative index the setter is ignored and the getter returns the stored value, 0 by default.
    ''' </summary>
    Public Property ToolKeyIndex() As Integer
        Get
            If _ToolIndex > 0 Then
                Return _ToolIndex
            Else
                Return _ToolKeyIndex
            End If
        End Get
        Set(ByVal Value As Integer)
            If (_ToolIndex = 0) Then
                _ToolKeyIndex = Value
            End If
        End Set
    End Property

    Public ReadOnly Property HasValidVersion() As Boolean
        Get
            Return _HasValidVersion
        End Get
    End Property

    Public ReadOnly Property HasValidID() As Boolean
        Get
            Return _HasValidID
        End Get
    End Property

    Public ReadOnly Property Enabled() As Boolean
        Get
            ' Three checks must all pass: the tool's SE version is 0 or equals the current one,
            ' the tool is licensed, and the registry flag is set. For example, a tool version of
            ' 110 with a current version of 111 gives False whatever the license or flag.
            Return (((_ToolSEVersion = 0) Or (_CurrentSEVersion = _ToolSEVersion)) And Me.IsLicensed) AndAlso _Enabled
        End Get
    End Property

    Public ReadOnly Property NeedsLicense() As Boolean
        Get
            ' Only a positive index asks for a license, so tools with index 0 or a negative index
            ' skip CheckLicense.
            Return (Me.ToolIndex > 0)
        End Get
    End Property

    Public ReadOnly Property LicenseStatus() As LicenseStatusEnum
        Get
            Return _LicenseStatus
        End Get
    End Property

    Public ReadOnly Property IsLicensed() As Boolean
        Get
            ' A tool that needs no license counts as licensed whatever _LicenseStatus holds.
            Return (Not Me.NeedsLicense OrElse (_LicenseStatus = LicenseStatusEnum.LicenseOK))
        End Get
    End Property

    Public ReadOnly Property IsInitalised() As Boolean
        Get
            Return _Initialized
        End Get
    End Property

    Public ReadOnly Property ToolKey() As String
        Get
            ' Format "B" gives the braced form, the same format ReadToolInfo requires when it
            ' parses the key.
            Return _ToolGUID.ToString("B")
        End Get
    End Property

    Public ReadOnly Property ToolShortName() As String
        Get
            Return _ShortName
        End Get
    End Property

    Public ReadOnly Property ToolName() As String
        Get
            Return _ToolName
        End Get
    End Property

    Public ReadOnly Property ToolDescription() As String
        Get
            Return _ToolDescription
        End Get
    End Property

    Public ReadOnly Property ToolSEVersion() As Integer
        Get
            Return _ToolSEVersion
        End Get
    End Property

    Public ReadOnly Property DefaultLanguage() As String
        Get
            Return _DefaultLanguage
        End Get
    End Property

    Public ReadOnly Property Language() As String
        Get
            Return _CurrentLanguage
        End Get
    End Property

    Public ReadOnly Property ToolHelpFile() As String
        Get
            Return _ToolHelpFile
        End Get
    End Property

    Public ReadOnly Property ToolGlobalPrefsFile() As String
        Get
            ' Gives only the file name built from the short name, without any folder.
            Return GetGlobalPrefsFileName()
        End Get
    End Property

    Public ReadOnly Property ToolGlobalPrefsFile(ByVal PrefsPath As String) As String
        Get
            ' Gives the full path only if that file exists under PrefsPath; otherwise it gives "".
            Return GetGlobalPrefFilePath(PrefsPath)
        End Get
    End Property

#Region " Command Info "

    ''' <summary>
    ''' Set by DoInitialize from the tool. After DoInitialize, each command list below has one entry
    ''' for every index from 0 to CommandCount - 1.
    ''' </summary>
    Public ReadOnly Property CommandCount() As Integer
        Get
            Return _CommandCount
        End Get
    End Property

    Private _Groups As List(Of String)
    ''' <summary>
    ''' The seven command lists are parallel: the entry at index c in each one describes command c,
    ''' appended in order by the GetToolCommands methods.
    ''' </summary>
    Public Property Groups() As List(Of String)
        Get
            Return _Groups
        End Get
        Set(ByVal value As List(Of String))
            _Groups = value
        End Set
    End Property


    Private _Commands As List(Of String)
    Public Property Commands() As List(Of String)
        Get
            Return _Commands
        End Get
        Set(ByVal value As List(Of String))
            _Commands = value
        End Set
    End Property


    Private _ToolTipTexts As List(Of String)
    Public Property ToolTipTexts() As List(Of String)
        Get
            Return _ToolTipTexts
        End Get
        Set(ByVal value As List(Of String))
            _ToolTipTexts = value
        End Set
    End Property

    Private _StatusBarTexts As List(Of String)
    Public Property StatusBarTexts() As List(Of String)
        Get
            Return _StatusBarTexts
        End Get
        Set(ByVal value As List(Of String))
            _StatusBarTexts = value
        End Set
    End Property


    Private _Icons As List(Of String)
    Public Property Icons() As List(Of String)
        Get
            Return _Icons
        End Get
        Set(ByVal value As List(Of String))
            _Icons = value
        End Set
    End Property

    Private _CommandStyles As List(Of Integer)
    Public Property CommandStyles() As List(Of Integer)
        Get
            Return _CommandStyles
        End Get
        Set(ByVal value As List(Of Integer))
            _CommandStyles = value
        End Set
    End Property


    Private _HelpContexts As List(Of Integer)
    Public Property HelpContexts() As List(Of Integer)
        Get
            Return _HelpContexts
        End Get
        Set(ByVal value As List(Of Integer))
            _HelpContexts = value
        End Set
    End Property

#End Region

    Public ReadOnly Property Tool() As Object
        Get
            Return _Tool
        End Get
    End Property

    Public ReadOnly Property ToolGlobalPrefTypes() As List(Of Type)
        Get
            Return _Prefs
        End Get
    End Property
    Public ReadOnly Property ToolGlobalPrefNames() As List(Of String)
        Get
            Return _PrefDisplayNames
        End Get
    End Property


    Public ReadOnly Property ToolHasGlobalPrefs() As Boolean
        Get
            ' _Prefs is Nothing unless GetToolObject found a tool-info type, so call this only for
            ' such tools.
            Return (_Prefs.Count > 0)
        End Get
    End Property

#End Region

#Region " Class Methods "

    ''' <summary>
    ''' Creates the empty command lists so that the GetToolCommands methods can append to them.
    ''' </summary>
    Public Sub New()
        Me.Groups = New List(Of String)
        Me.Commands = New List(Of String)
        Me.ToolTipTexts = New List(Of String)
        Me.StatusBarTexts = New List(Of String)
        Me.Icons = New List(Of String)
        Me.CommandStyles = New List(Of Integer)
        Me.HelpContexts = New List(Of Integer)
    End Sub

    Public Sub New(ByVal ToolFileName As String, ByVal Culture As String)
        Me.New()
        Dim ToolInfoObject As Object = Nothing
        Dim ToolObject As Object = Nothing
        ' Fills both objects and sets _IsAddinTool. When the assembly cannot be loaded, both
        ' objects stay Nothing and nothing below runs.
        GetToolObject(ToolFileName, ToolInfoObject, ToolObject)
        If (_IsAddinTool) Then
            ReadToolInfo(ToolInfoObject, Culture)
            ' The tool object must implement the tool interface of the same version as its info
            ' object; otherwise CType throws InvalidCastException out of the constructor. For
            ' version -1 no branch runs and _Tool stays Nothing.
            If (_ToolInterfaceVersion = 2) Then
                _Tool = CType(ToolObject, VALRETIATool.VALRETIAToolInterfaces2.IPBUTool)
            ElseIf (_ToolInterfaceVersion = 1) Then
                _Tool = CType(ToolObject, VALRETIATool.VALRETIAToolInterfaces1.IPBUTool)
            ElseIf (_ToolInterfaceVersion = 0) Then
                _Tool = CType(ToolObject, VALRETIATool.VALRETIAToolInterfaces.IPBUTool)
            End If
        End If
    End Sub

    Public Overrides Function ToString() As String
        ' For example, short name "ABC", name "Abc Tool" and version 111 give "ABC(Abc Tool),
        ' V111".
        Return ToolShortName & "(" & ToolName & "), V" & ToolSEVersion
    End Function

    ''' <summary>
    ''' Only tools with an index above 0 are tested. A Nothing license collection marks them
    ''' LicenseNotFound; otherwise TestLicense1 decides, using the index, SE version, braced GUID
    ''' key and the current time.
    ''' </summary>
    Friend Sub CheckLicense(ByVal Lics As VALRETIATools_Licenses)
        If (Me.NeedsLicense) Then
            If (Lics Is Nothing) Then
                _LicenseStatus = LicenseStatusEnum.LicenseNotFound
            Else
                _LicenseStatus = Lics.TestLicense1(Me.ToolIndex, Me.ToolSEVersion, Me.ToolKey, Now)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Initializes the tool through its interface version and then reads its commands. Version 0
    ''' receives the application object, version 1 receives the application plus the global path,
    ''' and version 2 receives the add-in object plus the global path.
    ''' </summary>
    Friend Sub DoInitialize(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal SEAddin As SolidEdgeFramework_VALRETIA.ISEAddInEx, ByVal GlobPath As String, ByVal HelpPath As String)

        ' The guard means a tool is initialized only once. A failed or exception-raising init
        ' leaves _Initialized False, so a later call tries again.
        If Not _Initialized AndAlso _Tool IsNot Nothing Then
            'must cast tool for properties/methods
            'try the call in case of an exception in the tool
            If _ToolInterfaceVersion = 0 Then
                Try
                    _Initialized = CType(_Tool, VALRETIAToolInterfaces.IPBUTool).InitializeTool(_CurrentLanguage, SEAppl)
                    If _Initialized Then
                        ' Interface 0 has no way to report its own help file, so the file is
                        ' always searched for by name.
                        _ToolHelpFile = GetHelpFile(HelpPath, _CurrentLanguage, _ShortName, _CurrentSEVersion)
                    End If
                Catch ex As Exception
                    logger.ErrorFormat("Init failed for {0}:{1}", _ShortName, ex.Message)
                End Try
            ElseIf _ToolInterfaceVersion = 1 Then
                Dim t As VALRETIATool.VALRETIAToolInterfaces1.IPBUTool = _Tool
                Try
                    _Initialized = t.InitializeToolEx(_CurrentLanguage, SEAppl, GlobPath)
                    If _Initialized Then
                        ' Versions 1 and 2 are asked for their own help file first. Only when the
                        ' tool returns "" is a file searched for and handed back through
                        ' SetHelpFile.
                        _ToolHelpFile = t.GetHelpFile(0)
                        If (_ToolHelpFile = "") Then
                            _ToolHelpFile = GetHelpFile(HelpPath, _CurrentLanguage, Me.ToolShortName, _CurrentSEVersion)
                            t.SetHelpFile(_ToolHelpFile)
                        End If
                    End If
                Catch ex As Exception
                    logger.ErrorFormat("Init failed for {0}:{1}", _ShortName, ex.Message)
                End Try
                t = Nothing
            ElseIf _ToolInterfaceVersion = 2 Then
                Dim t As VALRETIATool.VALRETIAToolInterfaces2.IPBUTool = _Tool
                Try
                    _Initialized = t.InitializeToolEx2(_CurrentLanguage, SEAddin, GlobPath)
                    If _Initialized Then
                        _ToolHelpFile = t.GetHelpFile(0)
                        If (_ToolHelpFile = "") Then
                            _ToolHelpFile = GetHelpFile(HelpPath, _CurrentLanguage, Me.ToolShortName, _CurrentSEVersion)
                            t.SetHelpFile(_ToolHelpFile)
                        End If
                    End If
                Catch ex As Exception
                    logger.ErrorFormat("Init failed for {0}:{1}", _ShortName, ex.Message)
                End Try
                t = Nothing
            End If
        End If

        'command settings
        Try
            ' Late-bound call. When _Tool is Nothing or the call fails, the count becomes 0 and no
            ' command lists are filled. This part runs on every DoInitialize call and appends to
            ' the lists without clearing them.
            _CommandCount = CInt(_Tool.GetCommandCount())
        Catch ex As Exception
            _CommandCount = 0
        End Try
        If _CommandCount > 0 Then
            ' The loop variable is a Short because the tool methods take a Short command index.
            For c As Short = 0 To _CommandCount - 1

                ' Version 2 and version 1 have their own readers, and every other version goes to
                ' V10. Version -1 leaves _Tool as Nothing, so it reaches this point with a count
                ' of 0.
                If ToolInterfaceVersion = 2 Then
                    GetToolCommandsV12(_Tool, c)
                ElseIf ToolInterfaceVersion = 1 Then
                    GetToolCommandsV11(_Tool, c)
                Else
                    GetToolCommandsV10(_Tool, c)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads from the machine-wide per-version Tools key. For example, base "B" and version 111
    ''' give "HKEY_LOCAL_MACHINE\B\Version 111\Tools". With version 0 the tool is reported as
    ''' disabled.
    ''' </summary>
    Public Function GetEnabled() As Boolean
        If _CurrentSEVersion > 0 Then
            _Enabled = GetToolEnabled(CurrentSEVersion, ToolsRegistryPath(False, _CurrentSEVersion) & "\Tools")
        Else
            _Enabled = False
        End If
        Return _Enabled
    End Function
    ''' <summary>
    ''' Writes to the same machine key that GetEnabled reads, and changes the cached flag only if
    ''' the write succeeded. With CurrentSEVersion 0 only the cached flag changes, and the result is
    ''' False because Set_Success keeps its default.
    ''' </summary>
    Friend Function SetEnabled(ByVal Enabled As Boolean) As Boolean
        Dim Set_Success As Boolean
        If _CurrentSEVersion > 0 Then
            Set_Success = SetToolEnabled(Enabled, CurrentSEVersion, ToolsRegistryPath(False, _CurrentSEVersion) & "\" & REG_KEY_TOOLS)
            If Set_Success Then
                _Enabled = Enabled
            End If
        Else
            _Enabled = Enabled
        End If
        Return Set_Success
    End Function

    ''' <summary>
    ''' FromUser chooses the current-user or local-machine root. A version of 0 gives root\base; any
    ''' other version appends "\Version n". The String parameter is compared with 0 through VB
    ''' conversion.
    ''' </summary>
    Friend Shared Function ToolsRegistryPath(ByVal FromUser As Boolean, ByVal CurrentSEVersion As String) As String
        If (ToolsRegistryBase = "") Then Throw New System.ArgumentException()
        Dim root As String
        If (FromUser) Then
            root = USER_ROOT
        Else
            root = MACHINE_ROOT
        End If
        If CurrentSEVersion = 0 Then
            Return root & "\" & ToolsRegistryBase
        Else
            Return root & "\" & ToolsRegistryBase & "\" & String.Format(REG_KEY_TOOLS_VERSION, CurrentSEVersion)
        End If
    End Function

    ''' <summary>
    ''' Reads the texts live from the tool instead of from the cached lists. The mapping differs by
    ''' version: interface 0 uses the command text as the tooltip and GetCommandDescription as the
    ''' description. Later interfaces use GetCommandDescription as the tooltip and the status-bar
    ''' text as the description. ImageFile is not reset, so when the function returns False it keeps
    ''' the caller's value.
    ''' </summary>
    Friend Function GetCurrentToolTexts(ByVal c As Short, ByRef Caption As String, ByRef ToolTip As String, ByRef Description As String, ByRef ImageFile As String) As Boolean
        Caption = ""
        ToolTip = ""
        Description = ""
        If _ToolInterfaceVersion = 0 Then
            Dim t As VALRETIATool.VALRETIAToolInterfaces.IPBUTool = TryCast(_Tool, VALRETIATool.VALRETIAToolInterfaces.IPBUTool)
            If (t IsNot Nothing) Then
                Caption = t.GetCommandText(c)
                ToolTip = Caption
                Description = t.GetCommandDescription(c)
                ImageFile = t.GetCommandIconFile(c)
                Return True
            Else
                Return False
            End If
        ElseIf _ToolInterfaceVersion = 1 Then
            Dim t As VALRETIATool.VALRETIAToolInterfaces1.IPBUTool = TryCast(_Tool, VALRETIATool.VALRETIAToolInterfaces1.IPBUTool)
            If (t IsNot Nothing) Then
                Caption = t.GetCommandText(c)
                ToolTip = t.GetCommandDescription(c)
                Description = t.GetCommandStatusBar(c)
                ImageFile = t.GetCommandIconFile(c)
                Return True
            Else
                Return False
            End If
        ElseIf _ToolInterfaceVersion >= 2 Then
            Dim t As VALRETIATool.VALRETIAToolInterfaces2.IPBUTool = TryCast(_Tool, VALRETIATool.VALRETIAToolInterfaces2.IPBUTool)
            If (t IsNot Nothing) Then
                Caption = t.GetCommandText(c)
                ToolTip = t.GetCommandDescription(c)
                Description = t.GetCommandStatusBar(c)
                ImageFile = t.GetCommandIconFile(c)
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Appends exactly one entry to each of the seven lists for command c, so the lists stay
    ''' aligned by index.
    ''' </summary>
    Private Sub GetToolCommandsV10(ByVal Tool As Object, ByVal c As Short)
        Dim txt As String = ""
        Try
            Dim _ToolVersion As VALRETIATool.VALRETIAToolInterfaces.IPBUTool = CType(Tool, VALRETIATool.VALRETIAToolInterfaces.IPBUTool)

            '-- (tool must supply unique "plain language" name for each Solid Edge command)
            Dim cmdStyle As Integer
            Dim Cmd As String
            Try
                ' Each accessor call has its own Try, so a failing call gets a default value and
                ' the row is still complete.
                Cmd = _ToolVersion.GetCommandGroup(c)
            Catch ex As Exception
                Cmd = "?"
            End Try
            ' IIf evaluates both branches, which matters little here because both are plain
            ' values.
            Me._Groups.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                txt = _ToolVersion.GetCommandText(c)
            Catch ex As Exception
                txt = "?"
            End Try
            txt = CStr(IIf(txt Is Nothing, "?", txt))
            Me._Commands.Add(txt)

            Try
                Cmd = _ToolVersion.GetCommandIconFile(c)
            Catch ex As Exception
                Cmd = ""
            End Try
            Me._Icons.Add(CStr(IIf(Cmd Is Nothing, "", Cmd)))

            '-- (tool must return style of command. Solid Edge UI currently ignores this value.)  
            Try
                cmdStyle = _ToolVersion.GetCommandStyle(c)
            Catch ex As Exception
                cmdStyle = 5 ' enabled push
            End Try
            Me._CommandStyles.Add(cmdStyle)

            Try
                Cmd = _ToolVersion.GetCommandDescription(c)
            Catch ex As Exception
                Cmd = "Error"
            End Try
            ' For interface 0, the command description goes to the status-bar list, and the
            ' tooltip list gets the command text.
            Me._StatusBarTexts.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Me._ToolTipTexts.Add(txt) 'in V11 the tooltip text is the same as the command text
            Me._HelpContexts.Add(1) ' not supported
        Catch ex As Exception
            Me._Groups.Add("?")
            Me._Commands.Add("?")
            Me._Icons.Add("")
            Me._CommandStyles.Add(5)
            Me._ToolTipTexts.Add("Error cannot read Command " & c.ToString)
            Me._StatusBarTexts.Add("?")
            Me._HelpContexts.Add(1) ' not supported
        End Try
    End Sub
    ''' <summary>
    ''' Differs from V10 in three ways: the tooltip comes from GetCommandDescription, the status bar
    ''' from GetCommandStatusBar, and the help context from the tool, with 1 as the fallback.
    ''' </summary>
    Private Sub GetToolCommandsV11(ByVal Tool As Object, ByVal c As Short)
        Try
            Dim _ToolVersion As VALRETIATool.VALRETIAToolInterfaces1.IPBUTool = CType(Tool, VALRETIATool.VALRETIAToolInterfaces1.IPBUTool)

            '-- (tool must supply unique "plain language" name for each Solid Edge command)
            Dim cmdStyle As Integer
            Dim Cmd As String
            Try
                Cmd = _ToolVersion.GetCommandGroup(c)
            Catch ex As Exception
                Cmd = "?"
            End Try
            Me._Groups.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                Cmd = _ToolVersion.GetCommandText(c)
            Catch ex As Exception
                Cmd = "?"
            End Try
            Me._Commands.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                Cmd = _ToolVersion.GetCommandIconFile(c)
            Catch ex As Exception
                Cmd = ""
            End Try
            Me._Icons.Add(CStr(IIf(Cmd Is Nothing, "", Cmd)))

            '-- (tool must return style of command. Solid Edge UI currently ignores this value.)  
            Try
                cmdStyle = _ToolVersion.GetCommandStyle(c)
            Catch ex As Exception
                cmdStyle = 5 ' enabled push
            End Try
            Me._CommandStyles.Add(cmdStyle)

            Try
                Cmd = _ToolVersion.GetCommandDescription(c)
            Catch ex As Exception
                Cmd = "Error"
            End Try
            Me._ToolTipTexts.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                Cmd = _ToolVersion.GetCommandStatusBar(c)
            Catch ex As Exception
                Cmd = "Error"
            End Try
            Me._StatusBarTexts.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                ' cmdStyle is reused here to hold the help context rather than a style.
                cmdStyle = _ToolVersion.GetHelpContext(c)
            Catch ex As Exception
                cmdStyle = 1 ' not supported
            End Try
            Me._HelpContexts.Add(cmdStyle)

        Catch ex As Exception
            Me._Groups.Add("?")
            Me._Commands.Add("?")
            Me._Icons.Add("")
            Me._CommandStyles.Add(5)
            Me._ToolTipTexts.Add("Error cannot read Command " & c.ToString)
            Me._StatusBarTexts.Add("?")
            Me._HelpContexts.Add(1) ' not supported
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as V11 against the version 2 interface, and appends one entry per
    ''' list.
    ''' </summary>
    Private Sub GetToolCommandsV12(ByVal Tool As Object, ByVal c As Short)
        Try
            Dim _ToolVersion As VALRETIATool.VALRETIAToolInterfaces2.IPBUTool = CType(Tool, VALRETIATool.VALRETIAToolInterfaces2.IPBUTool)

            '-- (tool must supply unique "plain language" name for each Solid Edge command)
            Dim cmdStyle As Integer
            Dim Cmd As String
            Try
                Cmd = _ToolVersion.GetCommandGroup(c)
            Catch ex As Exception
                Cmd = "?"
            End Try
            Me._Groups.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                Cmd = _ToolVersion.GetCommandText(c)
            Catch ex As Exception
                Cmd = "?"
            End Try
            Me._Commands.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                Cmd = _ToolVersion.GetCommandIconFile(c)
            Catch ex As Exception
                Cmd = ""
            End Try
            Me._Icons.Add(CStr(IIf(Cmd Is Nothing, "", Cmd)))

            '-- (tool must return style of command. Solid Edge UI currently ignores this value.)  
            Try
                cmdStyle = _ToolVersion.GetCommandStyle(c)
            Catch ex As Exception
                cmdStyle = 5 ' enabled push
            End Try
            Me._CommandStyles.Add(cmdStyle)

            Try
                Cmd = _ToolVersion.GetCommandDescription(c)
            Catch ex As Exception
                Cmd = "Error"
            End Try
            Me._ToolTipTexts.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                Cmd = _ToolVersion.GetCommandStatusBar(c)
            Catch ex As Exception
                Cmd = "Error"
            End Try
            Me._StatusBarTexts.Add(CStr(IIf(Cmd Is Nothing, "?", Cmd)))

            Try
                cmdStyle = _ToolVersion.GetHelpContext(c)
            Catch ex As Exception
                cmdStyle = 1 ' not supported
            End Try
            Me._HelpContexts.Add(cmdStyle)

        Catch ex As Exception
            Me._Groups.Add("?")
            Me._Commands.Add("?")
            Me._Icons.Add("")
            Me._CommandStyles.Add(5)
            Me._ToolTipTexts.Add("Error cannot read Command " & c.ToString)
            Me._StatusBarTexts.Add("?")
            Me._HelpContexts.Add(1) ' not supported
        End Try
    End Sub

    ''' <summary>
    ''' Finds the tool-info type, the tool type and any global preference classes among the
    ''' assembly's exported types. It creates the first two, and records the others only if an info
    ''' type exists.
    ''' </summary>
    Private Sub GetToolObject(ByVal thisFile As String, ByRef ToolInfoObject As Object, ByRef ToolObject As Object)
        'loops through types found in managed assembly and creates tool and toolinfo objects
        '  if toolinfo object found
        Dim thisAsm As Reflection.Assembly
        Dim Prefs As New List(Of Type)
        Dim PrefDisplayNames As New List(Of String) ' List of display names of tool Prefs objects

        logger.Debug(MethodBase.GetCurrentMethod.Name)

        'get assembly name
        ' this will throw an exception if it is not a managed dll (.NET assembly)
        Try
            ' If LoadFrom fails, the method logs, shows a message box and returns, leaving both
            ' objects as Nothing.
            thisAsm = Reflection.Assembly.LoadFrom(thisFile)
        Catch ex As Exception
            logger.Fatal("Can not load managed assembly: " & ex.Message)
            MsgBox(ex.Message)
            Exit Sub
        End Try

        'Try to get public interfaces
        Dim types() As Type
        Try
            ' A ReflectionTypeLoadException still carries the types that did load. The Nothing
            ' entries are dropped so the loop below can run over the rest.
            types = thisAsm.GetExportedTypes
        Catch ex As ReflectionTypeLoadException
            ' Types that need an assembly this system lacks (WPF under Mono) are left out.
            types = ex.Types.Where(Function(ty) ty IsNot Nothing).ToArray()
        Catch ex As Exception
            logger.Fatal(ex.Message)
            MsgBox("Error loading DLL:" & vbCrLf & thisFile & vbCrLf & ex.Message)
            Exit Sub
        End Try
        For t As Integer = 0 To types.Length - 1
            'does the file contain the tools info interface? if so, load the _AddinToolInfo object
            'check the type because the managed assembly may contain assemblies of other types
            Dim thisType As Type = thisAsm.GetType(types(t).FullName)
            ' Only the simple name is compared. If several exported types share it, each one is
            ' created in turn and the last success is kept.
            If types(t).Name = VALRETIA_TOOL_INFO_INTERFACE_NAME Then
                Try
                    ToolInfoObject = Activator.CreateInstance(thisType)
                    ' ManifestModule.Name is the module's file name, such as "MyTool.dll".
                    ' FullName is the display name that AsmVersionNumber parses.
                    _AsmName = thisAsm.ManifestModule.Name
                    _AsmVersion = thisAsm.FullName
                Catch ex As Exception
                    logger.Error("Error loading ToolInfo:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                    MsgBox("Error loading ToolInfo:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                End Try
            ElseIf types(t).Name = VALRETIA_TOOL_INTERFACE_NAME Then
                'make an instance of the type to add to the tools list
                Try
                    ToolObject = Activator.CreateInstance(thisType)
                Catch ex As Exception
                    logger.Error("Error loading Tool:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                    MsgBox("Error loading Tool:" & vbCrLf & thisFile & vbCrLf & ex.Message)
                End Try
            ElseIf IsToolGlobalOptClass(types(t)) Then
                'is this a global options type
                'make note to assign the types to tool pref classes
                Prefs.Add(types(t)) ' override any found in the info class
                PrefDisplayNames.Add(GetDisplayName(types(t)))
            End If
        Next

        ' Without an info type the tool is not an add-in tool, and _Prefs and _PrefDisplayNames
        ' stay Nothing.
        If ToolInfoObject Is Nothing Then
            logger.Debug(MethodBase.GetCurrentMethod.Name & " (No VALRETIATool): " & CType(types.Length, String) & " types in " & thisAsm.FullName)
            ToolObject = Nothing
            types = Nothing
            thisAsm = Nothing
        Else
            ' Both objects are required; an info type alone is not enough.
            _IsAddinTool = ((Not ToolInfoObject Is Nothing) And (Not ToolObject Is Nothing))
            logger.Debug(MethodBase.GetCurrentMethod.Name & " (VALRETIATool): " & CType(types.Length, String) & " types in " & thisAsm.FullName)
            'get only one Prefs list of types and display names - first file
            _Prefs = Prefs
            _PrefDisplayNames = PrefDisplayNames
        End If

    End Sub
    ''' <summary>
    ''' Finds the info interface version, reads the tool's metadata, and then sets the license,
    ''' version and ID flags together with the name fallbacks.
    ''' </summary>
    Private Sub ReadToolInfo(ByVal ToolInfoObject As Object, ByVal Culture As String)

        Dim t As Object = Nothing
        Dim toolKey As String = ""
        If UseExactType Then
            'check each IPBUToolInfo interface, looking for a match
            'first check version 1.2 interface, then the 1.1 interface, then the 1.0 interface
            t = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo)
            If (t IsNot Nothing) Then
                _ToolInterfaceVersion = 2
                toolKey = GetToolInformation(CType(t, VALRETIAToolInterfaces2.IPBUToolInfo), Culture)
            Else
                'check 1.1 interface
                t = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo)
                If (t IsNot Nothing) Then
                    _ToolInterfaceVersion = 1
                    toolKey = GetToolInformation(CType(t, VALRETIAToolInterfaces1.IPBUToolInfo), Culture)
                Else
                    'check 1.0 interface
                    t = TryCast(ToolInfoObject, VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo)
                    If (t IsNot Nothing) Then
                        _ToolInterfaceVersion = 0
                        toolKey = GetToolInformation(CType(t, VALRETIAToolInterfaces.IPBUToolInfo), Culture)
                    Else
                        _ToolInterfaceVersion = -1
                    End If
                End If
            End If

            ' Fallback when the typed read produced no short name. The late-bound calls fill the
            ' four key fields but leave the interface version as it was set above.
            If _ShortName = "" Then
                '  problem with type comaparison? useexact = false
                Try
                    _ToolIndex = ToolInfoObject.GetToolIndex()
                    _ShortName = ToolInfoObject.GetToolShortName()
                    _ToolSEVersion = ToolInfoObject.GetToolSEVersion()
                    toolKey = ToolInfoObject.GetToolKey()
                Catch ex As Exception
                End Try
            End If
        Else
            'using GetType instead of comparing type to type of interface
            Try
                _ToolIndex = ToolInfoObject.GetToolIndex()
                _ShortName = ToolInfoObject.GetToolShortName()
                _ToolSEVersion = ToolInfoObject.GetToolSEVersion()
                toolKey = ToolInfoObject.GetToolKey()
            Catch ex As Exception
            End Try
        End If

        ' Index 0 tools need no license, so they are marked OK without CheckLicense.
        If _ToolIndex = 0 Then
            _LicenseStatus = LicenseStatusEnum.LicenseOK
        End If

        'is the version number valid?
        If _CurrentSEVersion = 0 Then
            _HasValidVersion = True
        Else
            ' For example, with current version 111, a tool version of 0 or 111 is valid and 110
            ' is not.
            _HasValidVersion = ((_ToolSEVersion = 0) Or (_ToolSEVersion = _CurrentSEVersion))
        End If

        'is the ID valid?
        If Guid.TryParseExact(toolKey, "B", _ToolGUID) Then
            'its a GUID 
            If _ToolIndex >= 0 Then
                ' When the key is a braced GUID, the ID is valid only if the index is 0 or above
                ' and the tool gave a short name; a negative index is always invalid.
                _HasValidID = (_ShortName <> String.Empty)
            Else
                _HasValidID = False
            End If
        Else
            'most bad cases -> Index < 0
            'a shared tool can have an empty GUID
            If _ToolIndex = 0 Then
                ' Without a GUID, only index-0 tools can be valid, and they still need a short
                ' name.
                _HasValidID = (_ShortName <> String.Empty)
            Else
                _HasValidID = False
            End If
        End If

        If (_ToolName = "") Then
            ' When the tool gave no name, the short name is used instead; the description below
            ' follows the same rule.
            _ToolName = _ShortName
        End If

        If (_ToolDescription = "") Then
            _ToolDescription = _ShortName
        End If

    End Sub
    ''' <summary>
    ''' The three overloads differ only in the interface they take; ReadToolInfo picks one through
    ''' its CType. The language is read before SetLanguage so DefaultLanguage keeps the tool's own
    ''' default. It is read again after, because the tool may not accept the requested culture. An
    ''' exception stops the reads, keeps the fields read so far, and returns "", so the ID check
    ''' treats the key as not a GUID.
    ''' </summary>
    Private Function GetToolInformation(ByVal ToolInfo As VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo, ByVal culture As String) As String
        With ToolInfo
            'get the default language first before setting the new language
            Try
                _DefaultLanguage = .GetLanguage()
                .SetLanguage(culture)
                'obtain Info
                _ToolIndex = .GetToolIndex()
                _ShortName = .GetToolShortName()
                _ToolSEVersion = .GetToolSEVersion()
                _ToolName = .GetToolName()
                _ToolDescription = .GetToolDescription()
                _CurrentLanguage = .GetLanguage()
                Return .GetToolKey
            Catch ex As Exception
                Return ""
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same reads as the version 0 overload, against the version 1 info interface.
    ''' </summary>
    Private Function GetToolInformation(ByVal ToolInfo As VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo, ByVal culture As String) As String
        With ToolInfo
            'get the default language first before setting the new language
            Try
                _DefaultLanguage = .GetLanguage()
                .SetLanguage(culture)
                'obtain Info
                _ToolIndex = .GetToolIndex()
                _ShortName = .GetToolShortName()
                _ToolSEVersion = .GetToolSEVersion()
                _ToolName = .GetToolName()
                _ToolDescription = .GetToolDescription()
                _CurrentLanguage = .GetLanguage()
                Return .GetToolKey
            Catch ex As Exception
                Return ""
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same reads as the version 0 overload, against the version 2 info interface.
    ''' </summary>
    Private Function GetToolInformation(ByVal ToolInfo As VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo, ByVal culture As String) As String
        With ToolInfo
            'get the default language first before setting the new language
            Try
                _DefaultLanguage = .GetLanguage()
                .SetLanguage(culture)
                'obtain Info
                _ToolIndex = .GetToolIndex()
                _ShortName = .GetToolShortName()
                _ToolSEVersion = .GetToolSEVersion()
                _ToolName = .GetToolName()
                _ToolDescription = .GetToolDescription()
                _CurrentLanguage = .GetLanguage()
                Return .GetToolKey
            Catch ex As Exception
                Return ""
            End Try
        End With
    End Function

    ''' <summary>
    ''' Tries four names under HelpPath in order and returns the full path of the first one that
    ''' exists, or "" if none does. For example, ShortName "ABC", version 111 and "de-DE" give
    ''' "ABC111_de-DE.chm", then "ABC111_de.chm", then "ABC111_EN.chm", then "ABC111.chm". A
    ''' language shorter than two characters makes Substring throw, and DoInitialize's Try logs this
    ''' as an init failure.
    ''' </summary>
    Private Function GetHelpFile(ByVal HelpPath As String, ByVal Language As String, ByVal ShortName As String, ByVal SEVersion As Integer) As String
        Dim helpFile As String

        logger.Debug(MethodBase.GetCurrentMethod.Name)

        helpFile = ShortName + SEVersion.ToString + "_" + Language + ".chm"
        If (Not System.IO.File.Exists(Path.Combine(HelpPath, helpFile))) Then
            'try two letter language
            ' strip off any culture information changes, (en-us for example to "en")
            ' will not handle any thing other than 4 character cultures!
            helpFile = ShortName + SEVersion.ToString + "_" + Language.Substring(0, 2) + ".chm"
            If (Not System.IO.File.Exists(Path.Combine(HelpPath, helpFile))) Then
                'try _en
                helpFile = ShortName + SEVersion.ToString + "_EN" + ".chm"
                If (Not System.IO.File.Exists(Path.Combine(HelpPath, helpFile))) Then
                    'try without
                    helpFile = ShortName + SEVersion.ToString + ".chm"
                    If (Not System.IO.File.Exists(Path.Combine(HelpPath, helpFile))) Then
                        'no helpfile found
                        Return ""
                    End If
                End If
            End If
        End If
        logger.Info("User Help: " & helpFile)
        Return Path.Combine(HelpPath, helpFile)
    End Function

    Private Function GetGlobalPrefFilePath(ByVal GlobalPath As String) As String
        Dim PrefFile As String
        ' The file is looked for directly inside GlobalPath, with no version or language
        ' subfolder.
        PrefFile = IO.Path.Combine(GlobalPath, GetGlobalPrefsFileName())
        If IO.File.Exists(PrefFile) Then
            Return PrefFile
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The name comes only from the short name, so "ABC" gives "ABC.xml" for every SE version.
    ''' </summary>
    Private Function GetGlobalPrefsFileName() As String
        'return the user tool pref file name
        Return _ShortName & ".xml"

    End Function

    ''' <summary>
    ''' The CategoryAttribute is fetched from the collection by its type, not by position. When a
    ''' class has none, AttributeCollection returns that attribute type's default, which does not
    ''' equal the preference category. Non-class types always return False.
    ''' </summary>
    Private Function IsToolGlobalOptClass(ByVal t As Type) As Boolean
        'return true is the first attribute is of TypeDescriptor class and matches a description value
        If (t.IsClass) Then
            Dim tc As AttributeCollection = TypeDescriptor.GetAttributes(t)
            'return the first attribute
            If (tc.Count > 0) Then
                Dim cat As CategoryAttribute = CType(tc(GetType(CategoryAttribute)), CategoryAttribute)
                Return (cat.Category = GLOBAL_PREF_CLASS_CAT)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Starts from the type's own name and replaces it with the DisplayNameAttribute text only when
    ''' that text is non-empty. A failure while reading the attribute keeps the type name. Non-class
    ''' types give "".
    ''' </summary>
    Private Function GetDisplayName(ByVal t As Type) As String
        'return the displayname attribute or an empty string if no Display name
        Dim dispname As String = ""
        If (t.IsClass) Then
            Dim tc As AttributeCollection = TypeDescriptor.GetAttributes(t)
            dispname = t.Name
            If (tc.Count > 0) Then
                Try
                    Dim cat As DisplayNameAttribute = CType(tc(GetType(DisplayNameAttribute)), DisplayNameAttribute)
                    If (cat.DisplayName <> "") Then
                        dispname = cat.DisplayName
                    End If
                Catch ex As Exception
                End Try
            End If
        End If
        Return dispname
    End Function

    Private Function GetToolEnabled(ByVal CurrentSEVersion As Integer, ByVal RegistryPath As String) As Boolean
        'return result from registry

        Dim VersionCompare As Integer
        Dim EnabledValueText As String
        Dim EnableValue As Boolean

        ' Mapping a version-free tool to the current version makes the comparison below always
        ' pass for that tool.
        If _ToolSEVersion <= 0 Then
            'this is a exact version Tool (sEVersion=0)
            VersionCompare = CurrentSEVersion
        Else
            VersionCompare = _ToolSEVersion
        End If

        If (VersionCompare = CurrentSEVersion) Then
            'exact version, thus read the enabled registry value
            Dim ToolRegistryPath As String
            ToolRegistryPath = RegistryPath & "\" & ToolShortName
            'Does the Enable/Disable key exist
            Try
                ' Registry.GetValue returns Nothing when the key is missing; ToString then throws
                ' the NullReferenceException caught below, so a missing key means enabled. A
                ' missing value inside an existing key gives the default "true". CBool reads the
                ' "True" or "False" text that SetToolEnabled writes.
                EnabledValueText = Registry.GetValue(ToolRegistryPath, REG_VAL_TOOL_ENABLED, "true").ToString
                If EnabledValueText Is Nothing Then
                    EnableValue = True
                Else
                    EnableValue = CBool(EnabledValueText)
                End If
            Catch ex As System.NullReferenceException
                EnableValue = True
            End Try
        Else
            ' A tool bound to another SE version is reported as disabled without reading the
            ' registry; for example, tool version 110 with current version 111.
            Return False
        End If
        Return EnableValue

    End Function
    ''' <summary>
    ''' Writes Enable.ToString ("True" or "False") under RegistryPath\ShortName; Registry.SetValue
    ''' creates the key if it is missing. Any exception, such as lacking write access to the machine
    ''' hive, makes it return False.
    ''' </summary>
    Private Function SetToolEnabled(ByVal Enable As Boolean, ByVal CurrentSEVersion As Integer, ByVal RegistryPath As String) As Boolean

        Dim VersionCompare As Integer
        Dim ToolRegistryPath As String

        If _ToolSEVersion <= 0 Then
            'this is a exact version Tool (sEVersion=0)
            VersionCompare = CurrentSEVersion
        Else
            VersionCompare = _ToolSEVersion
        End If

        ToolRegistryPath = RegistryPath & "\" & ToolShortName
        Try
            Registry.SetValue(ToolRegistryPath, REG_VAL_TOOL_ENABLED, Enable.ToString)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region " Class Enums "

    ''' <summary>
    ''' Only LicenseOK lets a tool that needs a license count as licensed in IsLicensed. The other
    ''' values come from TestLicense1, or from the initial state when no license collection is
    ''' given.
    ''' </summary>
    Friend Enum LicenseStatusEnum
        LicenseInvalid = -1 'something is wrong - such as wrong machine
        LicenseOK = 0 ' all tests for validity were successful
        LicenseNotFound = 1 ' no license object passed
        LicenseVersionFail = 2 ' SE version is > than version in license
        LicenseDateFail = 3 ' license is expired
        LicenseNoTool = 4 'this version of this tool is not licensed
    End Enum

#End Region

End Class
