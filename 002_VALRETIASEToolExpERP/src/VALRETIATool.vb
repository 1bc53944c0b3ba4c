' Implements the host tool interface that exposes commands to a Solid Edge add-in host or to a
' non-Solid Edge client. InitializeTool or InitializeToolEx must run first: it captures the
' application object, checks its major version, loads language strings and program options, and
' decides whether commands are unlocked. The command query methods then delegate to a ToolCommands
' instance indexed by command number. Application, NLS and options live in shared fields reached
' through Friend Shared properties, while the lock and initialisation flags belong to each
' instance. TerminateTool saves user changes and releases the shared objects.
Imports log4net
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA
Imports VALRETIA.SETool.Base
Imports VALRETIA.Framework.Text
Imports System.Reflection

Public Class VALRETIATool
   Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool
   Public Const VALRETIA_TOOL_INTERFACE = 1
   Private logger As ILog = Nothing
   Private SE_Teamcenter As Object

   ''' <summary>
   ''' Shared so other classes can reach the values set by InitializeToolEx without an instance;
   ''' they are Nothing before initialisation and after TerminateTool.
   ''' </summary>
   Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
      Get
         Return _SEApplication
      End Get
   End Property
   Friend Shared ReadOnly Property MyNls() As VALRETIA.Framework.Text.NLS
      Get
         Return _Nls
      End Get
   End Property
   Friend Shared ReadOnly Property MyOptions() As MyProgramOptions
      Get
         Return _Options
      End Get
   End Property

   Public Sub New()
   End Sub


   Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeTool
      Return InitializeToolEx(Language, SEApplication, "")
   End Function

   Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeToolEx
      Dim MyCulture As String
      Dim DoBreak As Boolean = False

      ' The logger is only created here, so it stays Nothing until initialisation runs.
      logger = LogManager.GetLogger((MethodBase.GetCurrentMethod.DeclaringType))

      ' A failed cast leaves _SEApplication unchanged, and the next check treats a still-Nothing
      ' value as a non-Solid Edge client.
      Try
         _SEApplication = DirectCast(SEAppl, SolidEdgeFramework_VALRETIA.Application)
      Catch ex As Exception
         ' not a Solid Edge addin call
      End Try

      If _SEApplication Is Nothing Then
         ' non SE client
         _CommandsUnlocked = True
      Else
         ' SE client -> check version of core application
         '------------------------------------------------------------
         _CommandsUnlocked = CheckSEVersion(_SEApplication, 110) ' SE Version is a requirement for this VALRETIA Tool
      End If

      If _Nls Is Nothing Then
         _Nls = New NLS
      End If
      ' in case there is no language info given, use "en-US"
      '------------------------------------
      If Language = "" Then
         MyCulture = "en-US"
      Else
         MyCulture = Language
      End If
      ' SetMyLanguage already falls back to en-US, so an empty language after that fallback marks
      ' initialisation as broken.
      If SetMyLanguage(MyCulture) = "" Then
         ' Language is uinit and not initialized ("en")
         DoBreak = True
      End If

      _Options = New MyProgramOptions(GlobalPath, _Nls)

      ' Missing global preferences are reported twice: the text is kept in _InitErrorText so
      ' GetCommandStatusBar can show it later, and a message box with the preferences file name
      ' shows it now.
      If Not _Options.HasGlobalPrefs Then
         Dim ErrNo As Integer
         _InitErrorText = _Options.GlobalPrefsError + "." + vbCr + vbCr + _Nls.GetNLString("Preferences.GetHelp", ErrNo)
         MsgBox(_Nls.GetNLString("Preferences.Configuration", ErrNo, New String() {_Options.GlobalPrefsFilename + vbCrLf + vbCrLf + _Options.GlobalPrefsError + vbCrLf + vbCrLf + _Nls.GetNLString("Preferences.GetHelp", ErrNo)}), MsgBoxStyle.Exclamation, _
                _Nls.GetNLString("VALRETIATool.ToolName", ErrNo))
         DoBreak = True
      End If

      ' ToolCommands is only built for an unlocked tool; a help file stored by an earlier
      ' SetHelpFile call is handed over here.
      If _CommandsUnlocked Then
         _Commands = New ToolCommands
         _Commands.HelpFile = _HelpFile
      End If

      ' The indent is raised to 2 only around the three startup log lines and reset to 0
      ' afterwards.
      VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 2
      logger.Info("Start VALRETIA Tool")
      logger.Info("global options : " & _Options.GlobalPrefsFilename)
      logger.Info("private options: " & _Options.PrivatePrefsFilename)
      VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 0

      ' Example: a version 110 host with missing global preferences gives _CommandsUnlocked True
      ' and DoBreak True, so the result is False and commands are locked afterwards, although
      ' _Commands already exists.
      _IsInitialized = Not (DoBreak) And _CommandsUnlocked 'init done, but maybe is break requested
      If DoBreak Then _CommandsUnlocked = False ' block command
      InitializeToolEx = _IsInitialized
   End Function
   Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
   Private Shared _Nls As NLS
   Private Shared _Options As MyProgramOptions
   Private _IsInitialized As Boolean = False
   Private _CommandsUnlocked As Boolean = False
   Private _InitErrorText As String = ""
   Private _HelpFile As String = ""

   ''' <summary>
   ''' Freigabe aller Komponenten.
   ''' </summary>
   Public Function TerminateTool() As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.TerminateTool
      ' Needs a prior InitializeToolEx, since _Options is only assigned there.
      _Options.SaveMyUserChanges()
      _Nls = Nothing ' release NLS
      _SEApplication = Nothing
      _Commands = Nothing
      _IsInitialized = False
      TerminateTool = True
   End Function
   Private _Commands As ToolCommands ' my commands

   Public Function GetCommandCount() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandCount
      If _Commands Is Nothing Then
         ' The host still sees all commands when no ToolCommands exist.
         GetCommandCount = MY_TOOL_COMMAND_COUNT
      Else
         GetCommandCount = _Commands.CommandInfos.Count
      End If
   End Function

   Public Function GetCommandText(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandText
      If _Commands Is Nothing Then
         Dim ErrNo As Integer
         ' Without commands the tool name is returned, or an empty string once TerminateTool has
         ' released the language strings.
         If _Nls Is Nothing Then Return ""
         Return _Nls.GetNLString("VALRETIATool.ToolName", ErrNo)
      End If
      ' i is used directly as a position in CommandInfos, so it must lie between 0 and
      ' GetCommandCount minus 1.
      GetCommandText = _Commands.CommandInfos(i).CommandText
   End Function

   Public Function GetCommandDescription(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandDescription
      If _Commands Is Nothing Then Return ""
      GetCommandDescription = _Commands.CommandInfos(i).CommandToolTip
   End Function

   Public Function GetCommandStatusBar(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStatusBar
      ' If initialisation failed before commands existed, only the stored error text is shown;
      ' otherwise that text is prefixed to the command's status text, separated by a carriage
      ' return.
      If _Commands Is Nothing Then Return _InitErrorText
      If _InitErrorText = "" Then
         GetCommandStatusBar = _Commands.CommandInfos(i).CommandStatusText
      Else
         GetCommandStatusBar = _InitErrorText + ControlChars.Cr + _Commands.CommandInfos(i).CommandStatusText
      End If
   End Function

   Public Function GetCommandGroup(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandGroup
      If _Commands Is Nothing Then Return ""
      GetCommandGroup = _Commands.CommandInfos(i).CommandGroup
   End Function

   Public Function GetCommandIconFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandIconFile
      If _Commands Is Nothing Then Return ""
      GetCommandIconFile = _Commands.CommandInfos(i).CommandIcon
   End Function

   Public Function GetCommandStyle(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStyle ' image,caption,text
      If _Commands Is Nothing Then Return 0
      GetCommandStyle = _Commands.CommandInfos(i).CommandStyle
   End Function

   Public Function GetHelpContext(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpContext
      ' Help contexts are one-based: command index 0 maps to context 1.
      GetHelpContext = i + 1
   End Function

   Public Function GetHelpFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpFile
      GetHelpFile = _HelpFile
   End Function

   Public Sub SetHelpFile(ByVal HelpFile As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.SetHelpFile
      _HelpFile = HelpFile
      ' _IsInitialized is only True when _Commands was created; before that the value is just
      ' stored and copied over during InitializeToolEx.
      If _IsInitialized Then ' set inmidiate, no wait for start command
         _Commands.HelpFile = _HelpFile
      End If
   End Sub

   Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.StartCommand
      If Not _CommandsUnlocked Then Exit Sub
      ' Only command index 0 runs, and only while commands are unlocked and a document reference
      ' is passed.
      If CmdIndex >= 1 Then Exit Sub ' only first command allowed
      If SEDocument Is Nothing Then
         MsgBox("Keine Referenz auf SE Dokument", MsgBoxStyle.OkOnly, Nothing)
         Exit Sub
      End If
      ' A ToolCommands released by TerminateTool is recreated on demand here.
      If _Commands Is Nothing Then _Commands = New ToolCommands
      _Commands.StartCommand(CmdIndex)
   End Sub

   Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetUpdatedUICommand
      If _CommandsUnlocked Then
         ' While commands are locked every index reports 0; otherwise ToolCommands decides the
         ' activation from the shared application.
         GetUpdatedUICommand = _Commands.GetActivation(i, _SEApplication)
      Else
         GetUpdatedUICommand = 0
      End If
   End Function

   Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetEnvironmentCommands
      If _Commands Is Nothing Then Return Nothing
      For Each E As EnvCommands In _Commands.Environments
         ' Only the requested id is lowercased, so an entry matches only when its Catid is stored
         ' in lowercase; no match or no commands yields Nothing.
         If EnvCatid.ToLower = E.Catid Then
            Return E.CommandIDs
         End If
      Next E
      Return Nothing
   End Function

#Region "Private Methods"

   Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
      Dim Parts() As String
      CheckSEVersion = False
      If TestVersion = 0 Then Return True ' check disabled
      If Application Is Nothing Then Exit Function
      ' Only the part before the first dot is compared, e.g. "110.2.0" gives 110 and passes a test
      ' for 110.
      Parts = Application.Version.Split(".")
      CheckSEVersion = (CType(Parts(0), Integer) = TestVersion)
   End Function

   Private Function SetMyLanguage(ByVal Culture As String) As String
      _Nls.LangFilePath = "" 'Delete filename setup
      _Nls.AppName = "ExpERP"
      _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
      _Nls.Language = Culture
      ' If applying the requested culture reports an error, en-US is applied instead; the caller
      ' receives whatever language NLS holds afterwards.
      If _Nls.LastError <> "" Then
         _Nls.Language = "en-US"
      End If

      Return _Nls.Language
   End Function

#End Region

End Class
