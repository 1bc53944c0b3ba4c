' Implements the COM add-in that the host CAD application loads, registering ribbon commands per
' environment and routing command, UI-update and help callbacks to the shared tools library. On
' connection it parses the host's major version, sets up logging, initializes commands, adds the
' startup-page home link and subscribes to application events and to the add-in's command events
' through a COM connection point. Connecting to an environment creates buttons the first time and
' otherwise flags OnCommandUpdateUI to restyle the existing ones. Disconnection terminates
' commands and unadvises every stored connection. Shared register and unregister functions write
' and remove the CLSID registry entries that make the host load the add-in automatically.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports log4net
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports System.Timers
<ComVisible(True)> _
<Guid("535F00BD-BC62-472e-9ED2-0F8D397947EF")> _
<ProgId("VALRETIATools.Addin")> _
Public Class VALRETIAAddin
    Inherits SolidEdgeAddin
    Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx
    ''' <summary>
    ''' Module handle of this assembly obtained through LoadLibrary, passed to SetAddInInfo when
    ''' commands are registered for an environment.
    ''' </summary>
    Private ResourceHandle As Integer
    ''' <summary>
    ''' Set when an environment is reconnected rather than created; OnCommandUpdateUI then reapplies
    ''' icons, styles and help IDs and clears it once a button is found.
    ''' </summary>
    Private _DoInitButtons As Boolean
    ''' <summary>
    ''' Makes the online version check in OnCommand run only on the first command of a session.
    ''' </summary>
    Private _VersionUpdateShown As Boolean = False
    Private _application As SolidEdgeFramework_VALRETIA.Application
    Private _addinEx As SolidEdgeFramework_VALRETIA.ISEAddInEx

    ''' <summary>
    ''' Maps each advised connection point to the cookie that Advise returned, which Unadvise needs
    ''' on disconnection.
    ''' </summary>
    Private _connectionPointDictionary As Dictionary(Of ComTypes.IConnectionPoint, Integer) = New Dictionary(Of ComTypes.IConnectionPoint, Integer)

    ''' <summary>
    ''' Stays Nothing until InitLogging runs in AddinOnConnection, so the other handlers depend on
    ''' connection having happened first.
    ''' </summary>
    Private logger As log4net.ILog = Nothing

    Private LicTimer As System.Timers.Timer

    ''' <summary>
    ''' Declared WithEvents, so assigning it in AddinOnConnection is what attaches the Handles
    ''' method below.
    ''' </summary>
    Private WithEvents EdgeAppEvents As SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event


    ''' <summary>
    ''' Any environment other than the one named "Application" triggers the license notice;
    ''' ShowLicenseTimeLeft itself limits how often a message appears.
    ''' </summary>
    Private Sub EdgeAppEvents_AfterEnvironmentActivate(ByVal theEnvironment As Object) Handles EdgeAppEvents.AfterEnvironmentActivate
        Dim TheEnv As SolidEdgeFramework_VALRETIA.Environment = TryCast(theEnvironment, SolidEdgeFramework_VALRETIA.Environment)
        If TheEnv IsNot Nothing Then
            If TheEnv.Name <> "Application" Then
                ShowLicenseTimeLeft()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters here: logging must be set up before the first logger call, and InitCommands
    ''' must run before the ribbon tab name is read.
    ''' </summary>
    Public Overrides Sub AddinOnConnection(ByVal application As SolidEdgeFramework_VALRETIA.Application, ByVal ConnectMode As SolidEdgeFramework_VALRETIA.SeConnectMode, ByVal AddInInstance As SolidEdgeFramework_VALRETIA.AddIn)
        MyBase.AddinOnConnection(application, ConnectMode, AddInInstance)

        ' First set the variables for our application, so we can use them from within our class.
        _application = application
        _addinEx = CType(AddInInstance, SolidEdgeFramework_VALRETIA.ISEAddInEx)

        Dim VersionRaw As String = _application.Version
        Dim SEMajorVersion As Integer
        ' Only the part before the first dot is used: "110.00.00" gives SEMajorVersion = 110. If
        ' that part is not numeric, the exception is swallowed and SEMajorVersion stays 0.
        Dim VersionParts As String() = VersionRaw.Split(New Char() {"."c})
        Try
            SEMajorVersion = CInt(VersionParts(0))
        Catch ex As Exception

        End Try
        VersionParts = Nothing

        ' The namespace is used to locate the embedded log config resource when no config file
        ' applies.
        InitLogging(Me.GetType.Namespace)
        logger.Info("-------------------------------------------------------")
        logger.Info("--- OnConnection: VALRETIA SE TOOLS Addin for Solid Edge")
        logger.Info("-------------------------------------------------------")
        logger.Info("Solid Edge Version: " + _application.Version)

        ' The tab name written to the description below is the one in effect after this call.
        InitCommands(SEMajorVersion, _application, _addinEx)

#Region "initialize the addin"
        '----------------------------------------------------------------------------
        ' initialize the addin ide
        AddInInstance.Description = vbLf + m_AddinTools.RibbonTabName
        If m_AddinTools.TestMode Then
            logger.Debug("After InitCommands, Addin Tab: " + AddInInstance.Description)
        End If

        If m_AddinTools.TestMode Then
            logger.Debug("Start add links to StartupPage")
        End If

        ' The Integer SEMajorVersion becomes the registry path's version string, e.g. "Version 110".
        SEHomeLinks.AddVALRETIAUserLink(SEMajorVersion)

        If m_AddinTools.TestMode Then
            logger.Debug("End add links to StartupPage")
        End If

        AddInInstance.GuiVersion = m_AddinTools.GetToolsHashCode
        logger.Debug("The addin GUI Version is " & AddInInstance.GuiVersion)
        logger.Debug("The addin assigned GUID is " + AddInInstance.GUID)

        ' Assigning the WithEvents field attaches the AfterEnvironmentActivate handler.
        EdgeAppEvents = _application.ApplicationEvents

        If m_AddinTools.TestMode Then
            logger.Debug("Hook to events")
        End If

        ' Subscribes this object to the add-in's command events; without this call OnCommand and
        ' the UI-update and help callbacks are never invoked.
        Me.HookEvents(_addinEx, GetType(SolidEdgeFramework_VALRETIA.ISEAddInEventsEx).GUID)
        logger.Info("Finish AddinOnConnection")

#End Region
    End Sub

    ''' <summary>
    ''' Uses the logger created in AddinOnConnection; commands are terminated before the connection
    ''' points are released.
    ''' </summary>
    Public Overrides Sub AddinOnDisconnection(ByVal DisconnectMode As SolidEdgeFramework_VALRETIA.SeDisconnectMode)
        MyBase.AddinOnDisconnection(DisconnectMode)
        logger.Info("-------------------------------------------------------")
        logger.Info("--- OnDisconnection")
        logger.Info("-------------------------------------------------------")
        logger.Info("terminate command")
        TerminateCommands()
        Me.UnhookAllEvents()

#Region "uninitialize the addin"
        '----------------------------------------------------------------------------
        ' uninitialize the addin ide
        logger.Info("After terminate")

#End Region
    End Sub

    Public Overrides Sub AddinOnConnectToEnvironment(ByVal environment As SolidEdgeFramework_VALRETIA.Environment, ByVal firstTime As Boolean)
        MyBase.AddinOnConnectToEnvironment(environment, firstTime)

#Region "initialize the environment"

        If m_AddinTools.TestMode Then
            logger.Debug("OnConnectToEnvironment for " + environment.CATID)
        End If

        ' Only environments for which GenerateEnvironmentCommands returns True get commands; the
        ' CATID lookups in m_Environments below rely on that.
        If GenerateEnvironmentCommands(environment.CATID) Then
            logger.Info("SetAddinInfo for " + m_Environments.Item(environment.CATID).Name + " (" + environment.CATID + ")")

            Dim strAsmFilepath As String = Assembly.GetExecutingAssembly.Location
            Dim AddInInstallPath As String = My.Application.Info.DirectoryPath
            ' Loading the add-in's own file yields the module handle that is passed to
            ' SetAddInInfo.
            ResourceHandle = Win32.api_LoadLibrary(strAsmFilepath)
            Dim m_Environment As cEnvironmentInfo = m_Environments.Item(environment.CATID)

            ' SetAddInInfo is skipped for an environment without commands; if it fails, the error
            ' is logged and button creation still proceeds.
            If m_Environment.CommandCount > 0 Then
                Try
                    _addinEx.SetAddInInfo(ResourceHandle, environment.CATID, m_AddinTools.RibbonTabName, -1, -1, -1, -1, m_Environment.CommandCount, m_CommandText, m_Environment.SECommandIds)
                Catch ex As Exception
                    logger.Error("Failed to set SetAddInInfo")
                End Try
            End If

            '-----------------------------------
            'On first creation of environment, create the command bar buttons. If environment
            'already exists, just get to existing buttons.
            If firstTime Then
                logger.InfoFormat("Create {0} command bar buttons for environment. ", m_Environment.CommandCount)
                Dim i As Integer
                ' Each button is built inside its own Try, so one failing command does not stop
                ' the remaining ones.
                For i = 0 To m_Environment.CommandCount - 1
                    Try
                        ' The caption joins the tab name and the command's group name with a line
                        ' feed between them.
                        Dim strTabCaption As String = String.Format("{0}" + vbLf + "{1}", m_AddinTools.RibbonTabName, m_Environment.GroupNames(i))
                        m_Environment.Buttons(i) = _addinEx.AddCommandBarButton(environment.CATID, strTabCaption, m_Environment.CommandIds(i))
                        m_Environment.Buttons(i).LoadFace(m_Environment.CommandIcons(i))
                        m_Environment.Buttons(i).Style = m_Environment.CommandStyles(i)
                        ' With no help file the help context is the command ID rounded down to a
                        ' hundred, e.g. 1234 \ 100 = 12, times 100 = 1200; otherwise the command's
                        ' own help index is used.
                        If m_Environment.CommandHelpFiles(i) = "" Then
                            m_Environment.Buttons(i).HelpContextId = (m_Environment.CommandIds(i) \ 100) * 100
                        Else
                            m_Environment.Buttons(i).HelpContextId = m_Environment.CommandHelpIndexes(i)
                        End If
                    Catch ex As Exception
                        logger.Error("Failed to set CommandBarButton")
                    End Try
                Next
            Else
                logger.InfoFormat("Environment has {0} command bar buttons. ", m_Environment.CommandCount)
                ' The buttons already exist, so their faces and styles are reapplied later in
                ' OnCommandUpdateUI.
                _DoInitButtons = True
            End If
            m_Environment = Nothing
        End If

#End Region
    End Sub

#Region "command handler"

    Public Sub OnCommand(ByVal CommandID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommand
        ' The check runs only while _VersionUpdateShown is False; when SetupVersion is Nothing it
        ' is skipped on every command.
        If Not _VersionUpdateShown AndAlso Not m_AddinTools.SetupVersion Is Nothing Then

            '-----------------------------------------------
            'Check for version update on setup
            If Not m_AddinTools.HideNewVersionMessage Then
                Dim NewVersion As String = ""
                ' NewVersion is filled by reference and stays "" when no version information was
                ' obtained, which the log lines below tell apart.
                If InternetHelper.NewVersionAvailable(m_AddinTools.SetupVersion, NewVersion) Then
                    logger.Info("New version available!")

                    _VersionUpdateShown = True

                    Dim VersionDialog As New VersionDialog
                    VersionDialog.NewVersion = NewVersion
                    VersionDialog.ShowDialog()
                End If
                If NewVersion = "" Then
                    logger.Info("No Version info from WEB")
                Else
                    logger.Info("Version from WEB: " + NewVersion)
                End If
            End If

            ' Set even when no update was found or the message is hidden, so the check happens at
            ' most once per session.
            _VersionUpdateShown = True
        End If

        '-----------------------------------------------
        If m_AddinTools.TestMode Then
            logger.Debug("OnCommand:  " & CommandID)
        End If
        ' The command ID and the active document are handed to the tools library, which carries
        ' out the command.
        Call CallToolCommand(CommandID, _application.ActiveDocument)
    End Sub

    Public Sub OnCommand1(CommandID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommand1

    End Sub

    ''' <summary>
    ''' Called by the host to refresh each command's state; it also finishes the deferred button
    ''' setup after an environment reconnect.
    ''' </summary>
    Public Sub OnCommandUpdateUI(ByVal CommandID As Integer, ByRef nCmdFlags As Integer, ByRef MenuItemText As String, ByRef nIDBitmap As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandUpdateUI
        Dim env As SolidEdgeFramework_VALRETIA.Environment = _application.Environments.Item(_application.ActiveEnvironment)
        Dim ToolCmdText As String

        'On first rendering the parent command bar controls are not available until
        'active connect to environment was run. Its crazy, but we have to set the
        'styles again.
        If _DoInitButtons Then
            Dim mButton As SolidEdgeFramework_VALRETIA.CommandBarButton = Nothing
            Dim mBars As SolidEdgeFramework_VALRETIA.CommandBars = Nothing

            mBars = env.CommandBars
            Dim m_Environment As cEnvironmentInfo = m_Environments.Item(env.CATID)
            Dim i As Integer
            ' Buttons are looked up by host command ID; the flag is cleared as soon as one is
            ' found, so if none exist yet the loop repeats on the next update.
            For i = 0 To m_Environment.CommandIds.Count - 1
                mButton = mBars.FindControl(CType(2, SolidEdgeFramework_VALRETIA.SeControlType), m_Environment.SECommandIds(i), Nothing, Nothing)
                If Not mButton Is Nothing Then
                    _DoInitButtons = False
                    mButton.LoadFace(m_Environment.CommandIcons(i))
                    mButton.Style = m_Environment.CommandStyles(i)
                    If m_Environment.CommandHelpFiles(i) = "" Then
                        mButton.HelpContextId = (m_Environment.CommandIds(i) \ 100) * 100
                    Else
                        mButton.HelpContextId = m_Environment.CommandHelpIndexes(i)
                    End If

                End If
            Next
            m_Environment = Nothing
            ' Releases the command bars, the last button found and the environment object.
            ReleaseCOM(mBars)
            ReleaseCOM(mButton)
            ReleaseCOM(env)
        End If

        ' Takes the state from the tools library. The text flag is added below when the command
        ' supplies its own text.
        nCmdFlags = UpdateToolCommand(CommandID)

        ' you also can set the text of the command:
        ToolCmdText = GetCommandUpdateText(CommandID)
        If Not String.IsNullOrEmpty(ToolCmdText) Then
            logger.DebugFormat("Command active={0}, {1}={2}", nCmdFlags <> 0, CommandID, ToolCmdText)
            ' When the command supplies its own text, 1024 is ORed into the flags, e.g. flags 1
            ' become 1025, and that text replaces the menu item text.
            nCmdFlags = nCmdFlags Or 1024
            MenuItemText = ToolCmdText
        End If
    End Sub

    Public Sub OnCommandUpdateUI1(ByVal CommandID As Integer, ByRef CommandFlags As Integer, ByRef MenuItemText As String, ByRef BitmapID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandUpdateUI1

    End Sub

    Public Sub OnCommandHelp(ByVal hFrameWindow As Integer, ByVal nHelpCmdID As Integer, ByVal nCmdID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandHelp
        ' Only shows the window handle, help ID and command ID in a message box.
        MsgBox("Command Help: Window: " & hFrameWindow & ", HelpID: " & nHelpCmdID & ", CommandID: " & nCmdID)
    End Sub

    Public Sub OnCommandHelp1(ByVal hFrameWnd As Integer, ByVal HelpCommandID As Integer, ByVal CommandID As Integer) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandHelp1

    End Sub

    ''' <summary>
    ''' HelpURL keeps the value the host passed in when the tools library has no URL for the
    ''' command.
    ''' </summary>
    Public Sub OnCommandOnLineHelp(ByVal HelpCmdID As Integer, ByVal CmdID As Integer, ByRef HelpURL As String) Implements SolidEdgeFramework_VALRETIA.ISEAddInEventsEx.OnCommandOnLineHelp
        Dim _HelpURL As String = GetHelpURL(CmdID)
        If _HelpURL <> "" Then
            HelpURL = _HelpURL
        End If
    End Sub

#End Region

#Region "Log4net log setup"
    ''' <summary>
    ''' A config file next to the assembly takes precedence; the embedded resource is used when the
    ''' file is absent or leaves the repository unconfigured.
    ''' </summary>
    Private Sub InitLogging(ByVal configEmbeddedNamespace As String)
        Dim asm As Assembly = Assembly.GetExecutingAssembly

        Dim asmDirectory As String = System.IO.Path.GetDirectoryName(asm.Location)
        Dim asmLogConfigFile As String = System.IO.Path.Combine(asmDirectory, "SEToolsAddinLogConfig.xml")

        If System.IO.File.Exists(asmLogConfigFile) Then
            Dim addinFileInfo = New System.IO.FileInfo(asmLogConfigFile)
            log4net.Config.XmlConfigurator.Configure(addinFileInfo)

            'make sure certain components log at the desired level if no config was in the log4net config file
            If Not log4net.LogManager.GetRepository.Configured Then
                'loggers configured as configuration came from our embedded default configuration
                LoadEmbeddedConfig(configEmbeddedNamespace, "log4netConfig.xml", asm)
            End If

            logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
            logger.Info("Start logging. Use log config from : " + asmLogConfigFile)
        Else
            LoadEmbeddedConfig(configEmbeddedNamespace, "log4netConfig.xml", asm)
            logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
            logger.Info("Start logging. Use log config embedded")
        End If
    End Sub
#End Region


#Region "show general info"

    ''' <summary>
    ''' Shows at most one license message per session, tracked by LicenseWarningShown in the tools
    ''' library.
    ''' </summary>
    Private Sub ShowLicenseTimeLeft()
        If m_AddinTools.LicenseWarningShown Then Exit Sub
        Select Case m_AddinTools.ToolLicenseMode
            Case VALRETIATools_Licenses.eLicenseForm.Demo, VALRETIATools_Licenses.eLicenseForm.Subscription
                ' With a warning threshold of 14, 0 days gives the expiry message, 10 days the
                ' countdown and 20 days nothing; the flag is set in all three cases.
                If m_AddinTools.LicenseDaysLeft <= 0 Then
                    MsgBox(m_AddinTools.GetNlsWithDefault(m_NLS, "VALRETIAToolsAddin.LicensePeriod", "License period expired"), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                ElseIf m_AddinTools.LicenseDaysLeft <= m_AddinTools.LicenseWarnThreshold Then
                    MsgBox(m_AddinTools.GetNlsWithDefault(m_NLS, "VALRETIAToolsAddin.LicensePeriodDaysLeft", "License period will end in \(0) days!\nLicense count = \(1)", m_AddinTools.LicenseDaysLeft.ToString, m_AddinTools.LicenseCount.ToString), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                End If
                m_AddinTools.LicenseWarningShown = True
            ' Normal licenses never set the flag, so this check simply repeats on each environment
            ' activation.
            Case VALRETIATools_Licenses.eLicenseForm.Normal
                'No need to check
            Case Else
                ' Other modes warn only when some tool needs a license, and only then is the flag
                ' set.
                If m_AddinTools.NeedsAnyLicense Then
                    MsgBox(m_AddinTools.GetNlsWithDefault(m_NLS, "VALRETIAToolsAddin.LicenseInvalid", "Invalid License", m_AddinTools.LicenseErrorText), MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                    m_AddinTools.LicenseWarningShown = True
                End If
        End Select
    End Sub
#End Region

#Region "Log4net config extended"
    Private Sub LoadEmbeddedConfig(ByVal assemblyNamespace As String, ByVal configFileName As String, ByVal asm As Assembly)
        ' The resource name is the namespace, a dot and the file name, e.g. namespace "Tools"
        ' gives "Tools.log4netConfig.xml".
        Dim str As IO.Stream = asm.GetManifestResourceStream(assemblyNamespace + "." + configFileName)
        log4net.Config.XmlConfigurator.Configure(str)
        str.Close()
    End Sub
#End Region

#Region "Helper functions"
    Private Sub ReleaseCOM(ByVal ThisObject As Object)
        ' Nothing and managed objects are ignored; only COM wrappers are released.
        If Not ThisObject Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(ThisObject) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(ThisObject)
    End Sub
#End Region

#Region "Heartbeat Timer"
    Private Sub StartHeartBeat()
        ' The interval is in milliseconds, so once started the timer fires every 10 seconds.
        LicTimer = New System.Timers.Timer(10000)
        LicTimer.Enabled = True

        AddHandler LicTimer.Elapsed, New ElapsedEventHandler(AddressOf OnTimedEvent)

    End Sub

    Private Shared Sub OnTimedEvent(ByVal [source] As Object, ByVal e As ElapsedEventArgs)

    End Sub

#End Region

#Region "Subscribe to events"
    ''' <summary>
    ''' Hooks up the event delegates for the event that is passed in.
    ''' </summary>
    ''' <param name="eventSource"></param>
    ''' <param name="eventGuid"></param>
    Private Sub HookEvents(ByVal eventSource As Object, ByVal eventGuid As Guid)
        ' The event source must implement IConnectionPointContainer or the cast throws; if no
        ' connection point matches the GUID, nothing is advised or stored.
        Dim connectionPointContainer As ComTypes.IConnectionPointContainer = Nothing
        Dim connectionPoint As ComTypes.IConnectionPoint = Nothing
        Dim cookie As Integer = 0

        connectionPointContainer = CType(eventSource, ComTypes.IConnectionPointContainer)
        connectionPointContainer.FindConnectionPoint(eventGuid, connectionPoint)

        If connectionPoint IsNot Nothing Then
            ' Attempt to hook up the object's event handler to the event source.
            connectionPoint.Advise(Me, cookie)
            _connectionPointDictionary.Add(connectionPoint, cookie)
        End If
    End Sub

    ''' <summary>
    ''' Unhooks the attached event delegates for all active connection points.
    ''' </summary>
    Private Sub UnhookAllEvents()
        ' Each stored cookie is unadvised before the dictionary is cleared, so a later HookEvents
        ' call starts from an empty map.
        For Each kvp As KeyValuePair(Of ComTypes.IConnectionPoint, Integer) In _connectionPointDictionary
            kvp.Key.Unadvise(kvp.Value)
        Next

        _connectionPointDictionary.Clear()
    End Sub

#End Region
#Region "COM Registration"


    ''' <summary>
    ''' Registers the Add-In entry for Solid Edge AddIn
    ''' </summary>
    ''' <param name="t">Registration Type</param>
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As Type)
        ' Runs during COM registration and writes everything under HKEY_CLASSES_ROOT\CLSID\{class
        ' GUID}.
        Dim ReleaseNotesEN As String
        Dim ReleaseNotesDE As String
        Dim pbubase As Microsoft.Win32.RegistryKey = Nothing
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Dim helpKey As Microsoft.Win32.RegistryKey = Nothing

        Dim Environments As cEnvironmentInfos = Nothing
        ' Each environment returned here becomes an "Environment Categories" subkey further down.
        GetMyEnvironments(Environments)

        Try
            Dim i As Integer

            'Assign an assembly attribute with your GUID as mentined and
            '         assign the same with the registry path key
            pbubase = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("CLSID\{" + t.GUID.ToString + "}")

            ' Add registration key entries to register Add-In to automatically connect
            ' when SolidEdge.exe is launched
            pbubase.SetValue("AutoConnect", 1)

            'Define the addin name
            If t.Assembly.IsDefined(GetType(System.Reflection.AssemblyTitleAttribute), True) Then
                'Get the assembly title and set as register value
                Dim title As System.Reflection.AssemblyTitleAttribute = _
                    CType(Attribute.GetCustomAttribute(t.Assembly, GetType(System.Reflection.AssemblyTitleAttribute)), System.Reflection.AssemblyTitleAttribute)
                ' Title and description are written under 409 and 407, the English and German
                ' LCIDs; when the assembly attribute is absent, those values are not written.
                pbubase.SetValue("409", title.Title)
                pbubase.SetValue("407", title.Title)
            End If

            ' You need to write the description key also to show in COM Add-In
            If t.Assembly.IsDefined(GetType(System.Reflection.AssemblyDescriptionAttribute), True) Then
                'Get the assembly description and set as register value
                Dim desc As System.Reflection.AssemblyDescriptionAttribute = _
                    CType(Attribute.GetCustomAttribute(t.Assembly, GetType(System.Reflection.AssemblyDescriptionAttribute)), System.Reflection.AssemblyDescriptionAttribute)

                ' Another example of locailization settings
                ' Below /409 means add-in description is Client specific to US English (LCID=409)
                ' Below /407 means add-in description is Client specific to German (LCID=407)
                key = pbubase.CreateSubKey("Summary")
                key.SetValue("", "description of this Solid Edge AddIn")
                key.SetValue("409", desc.Description)
                key.SetValue("407", desc.Description)

                key.Close()
            End If
            'Category ID for Solid Edge Add-In defined at "Open SolidEdgeFramework.Application\Catid\SolidEdge.Addin" 
            pbubase.CreateSubKey("Implemented Categories\{26B1D2D1-2B03-11d2-B589-080036E8B802}")

            'Category IDs for the environments of the addin
            For i = 0 To Environments.Count - 1
                Console.WriteLine("Register for environment " + Environments.Values(i).ID + "(" + Environments.Values(i).Name + ")")
                ' Environment IDs are used directly as subkey names.
                pbubase.CreateSubKey("Environment Categories\" + Environments.Values(i).ID)
            Next

            Console.WriteLine("Assembly location " + System.IO.Path.GetDirectoryName(t.Assembly.Location))

            ReleaseNotesEN = ""
            ReleaseNotesDE = ""
            Dim SetupVersion As Version = GetSetupVersion()
            ' If GetSetupVersion returned Nothing, this line throws, and the Catch reports the
            ' error and ends registration here. No Help key is written in that case.
            Console.WriteLine("VALRETIA SE Tools Setup Version : " + SetupVersion.ToString)
            ReleaseNotesEN = GetReleaseNotesHelp(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(t.Assembly.Location), "Docs"), SetupVersion, "en")
            ReleaseNotesDE = GetReleaseNotesHelp(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(t.Assembly.Location), "Docs"), SetupVersion, "de")
            Console.WriteLine("EN: " + ReleaseNotesEN)
            Console.WriteLine("DE: " + ReleaseNotesDE)


            ' The Help key is written when at least one language has notes; both values are still
            ' set, so one of them may be empty.
            If (ReleaseNotesEN <> "" Or ReleaseNotesDE <> "") Then
                helpKey = Nothing
                helpKey = pbubase.CreateSubKey("Help")
                helpKey.SetValue("409", ReleaseNotesEN)
                helpKey.SetValue("407", ReleaseNotesDE)
                helpKey.Close()
            End If

        Catch ex As Exception
            ' An error ends registration at that point and is only printed to the console; keys
            ' written before it remain.
            Console.WriteLine("Registration error: " + ex.Message)
        Finally
            ' Close markers but 'DO NOT DELETE' the registry ex: SubKeys
            If Not key Is Nothing Then
                key.Close()
            End If
            If Not pbubase Is Nothing Then
                pbubase.Close()
            End If
        End Try
    End Sub

    Private Shared Function GetSetupVersion() As Version
        Dim strHistory As String = ""
        Try
            ' Registry.GetValue returns Nothing when the uninstall key is missing, so ToString
            ' throws and the function returns Nothing; a missing value gives the "" default
            ' instead.
            strHistory = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Microsoft\Windows\CurrentVersion\Uninstall\VALRETIA_SE Tools", "DisplayVersion", "").ToString
            If strHistory <> "" Then
                ' A string such as "2.3.1" becomes Version 2.3.1; a malformed string throws and
                ' also yields Nothing.
                Return New Version(strHistory)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unregisters the Add-In entry for Solid Edge AddIn
    ''' </summary>
    ''' <param name="t">Unregistration Type</param>
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Try
            ' Deletes the whole CLSID subtree, including Summary, the category keys and Help;
            ' failures such as an absent key are ignored.
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("CLSID\{" + t.GUID.ToString + "}")
        Catch ex As Exception
        End Try
    End Sub

  
#End Region

End Class
