' Registers the tool with the host's add-in framework: VALRETIAToolInfo supplies name,
' description, key and localized texts, and VALRETIATool supplies the command's texts, icon,
' style, environments and enable state, then starts it. Initialize, reached through any of the
' three InitializeTool variants, loads the language strings, checks the host's major version and
' the state returned by SE_Teamcenter.GetTCState, and subscribes to application events.
' StartCommand runs one reused ToolCommands instance, and the BeforeCommandRun and AfterCommandRun
' handlers use gTempId and gMyId to spot the end of that command and then open every path in
' gDraftsToOpen.
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports VALRETIA.Framework
Imports log4net
Imports VALRETIATool.VALRETIAToolInterfaces2

''' <summary>
''' Name and description start as fixed strings and are replaced by localized ones once
''' SetMyLanguage runs.
''' </summary>
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    Private m_ToolName As String = "TC Drawing Manager"
    Private m_ToolDescription As String = "List of all drafts of this Assembly or Part in Teamcenter"
    Private m_Nls As New VALRETIA.Framework.Text.NLS()

    Private m_culture As String
    ''' <summary>
    ''' Loads the default language only when no NLS object exists; otherwise returns m_culture as
    ''' last stored by SetLanguage.
    ''' </summary>
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        If (m_Nls Is Nothing) Then
            m_Nls = New VALRETIA.Framework.Text.NLS()
            m_culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)
        End If
        Return m_culture
    End Function

    Public Sub SetLanguage(ByVal Language As String) Implements IPBUToolInfo.SetLanguage
        If (m_Nls Is Nothing) Then
            m_Nls = New VALRETIA.Framework.Text.NLS()
        End If
        m_culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return MY_SHORT_NAME
    End Function

    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return m_ToolName
    End Function
    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return m_ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return MY_TOOL_INDEX
    End Function

    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return MY_TOOL_UID
    End Function

    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return MY_SE_VERSION
    End Function

    ''' <summary>
    ''' Points the NLS object at the Languages folder of the installation and selects Culture. On
    ''' error, and if Culture is not the default, the default language is tried; the result is the
    ''' culture in use, or an empty string when that fallback fails too. Name and description then
    ''' come from the language file, falling back to MY_NAME and MY_DESC when a lookup returns a
    ''' positive code.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String
        Dim MyCulture As String = ""

        m_Nls.LangFilePath = ""
        m_Nls.AppName = MY_SHORT_NAME
        m_Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        m_Nls.Language = Culture

        Dim rc As Integer
        Dim FoundError As Boolean = False

        MyCulture = m_Nls.Language
        If Not (m_Nls.LastError = "") Then
            MsgBox("Language file error: " & m_Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
            If (Culture <> MY_TOOL_DEFAULT_LANGUAGE) Then
                'try english as fall back language
                m_Nls.Language = MY_TOOL_DEFAULT_LANGUAGE
                If Not (m_Nls.LastError = "") Then
                    MsgBox("Language file error: " & m_Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
                    MyCulture = ""
                Else
                    MyCulture = MY_TOOL_DEFAULT_LANGUAGE
                End If
            End If
        End If
        m_ToolName = m_Nls.GetNLString("VALRETIATool.ToolName", rc)
        If rc > 0 Then m_ToolName = MY_NAME
        m_ToolDescription = m_Nls.GetNLString("VALRETIATool.ToolDesc", rc)
        If rc > 0 Then m_ToolDescription = MY_DESC

        Return MyCulture
    End Function

    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim s As String = ""

        If Not RC = Text.NLS.NLERR_NO_ERROR Then
            If RC = Text.NLS.NLERR_NO_STRING Then
                s = "Key: " + Tip + " not found"
            ElseIf RC = Text.NLS.NLERR_NO_INSERT_VALUE Then
                s = "Substitute error: " + Tip
            ElseIf RC = Text.NLS.NLERR_NO_VALID_NUMBER Then
                s = "Value error: " + Tip
            End If
            MsgBox(s, MsgBoxStyle.Exclamation, MY_NAME)
            FoundError = True
        End If
    End Sub

End Class

''' <summary>
''' Per-command data lives in parallel arrays indexed by command number; with MY_TOOL_COMMAND_COUNT
''' at 1 only index 0 exists, so every Get method expects i to be 0.
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool
    ''' <summary>
    ''' Maps an environment's lowercase category id to the command indexes offered in that
    ''' environment.
    ''' </summary>
    Private Structure strucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As Collection(Of Integer)
    End Structure


    Private Const MY_TOOL_COMMAND_COUNT As Integer = 1
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' _CommandsUnlocked decides whether StartCommand does anything; a non-empty _UnlockMessage is
    ''' put in front of the status-bar text.
    ''' </summary>
    Private _CommandsUnlocked As Boolean = False
    Private _UnlockMessage As String = ""
    Private _HelpFile As String = ""
    Private logger As log4net.ILog = Nothing

    Private m_CommandTexts(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandToolTips(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandDescriptions(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandGroups(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandIcons(MY_TOOL_COMMAND_COUNT - 1) As String
    Private m_CommandStyles(MY_TOOL_COMMAND_COUNT - 1) As Integer
    Private m_Environments(MY_TOOL_COMMAND_COUNT - 1) As strucEnvCommands

    Private m_MyCommand As ToolCommands
    Private WithEvents m_EdgeAppEvents As SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event

    Private m_Nls As VALRETIA.Framework.Text.NLS
    Private m_culture As String
    Friend LanguagesPath As String

    Private m_SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private m_TCConnection As SE_Teamcenter.TCMode

    ''' <summary>
    ''' All three entry points lead into Initialize; a missing host object skips the version and
    ''' state checks and leaves commands unlocked.
    ''' </summary>
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        If SEApplication Is Nothing Then
            Return Initialize(Language, Nothing, Nothing, "")
        Else
            Return Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), "")
        End If

    End Function

    Public Function InitializeToolEx(ByVal Language As String, ByRef SEApplication As Object, ByVal GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        If SEApplication Is Nothing Then
            Return Initialize(Language, Nothing, Nothing, "")
        Else
            Return Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), GlobalPath)
        End If
    End Function

    Public Function InitializeToolEx2(ByVal Language As String, ByRef SEAddin As Object, ByVal GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx2
        If SEAddin Is Nothing Then
            Return Initialize(Language, Nothing, Nothing, "")
        Else
            Dim SEAddin2 As SolidEdgeFramework_VALRETIA.AddIn = TryCast(SEAddin, SolidEdgeFramework_VALRETIA.AddIn)
            ' The application is read from the AddIn object; TryCast gives Nothing if it has
            ' another type, which Initialize handles like a missing host.
            Return Initialize(Language, SEAddin2, TryCast(SEAddin2.Application, SolidEdgeFramework_VALRETIA.Application), GlobalPath)
        End If
    End Function

    Private Function Initialize(ByVal Language As String, SEAddin As SolidEdgeFramework_VALRETIA.AddIn, ByVal SEAppl As Object, ByVal GlobalPath As String) As Boolean
        'return true to indicate successfully initialized

        Dim FoundError As Boolean = False
        logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
        Dim rc As Integer
        '==========================================================
        'prepare command status
        Try
            ' A failed conversion is swallowed, leaving m_SEApplication Nothing and the commands
            ' unlocked below.
            m_SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try

        If m_SEApplication Is Nothing Then
            _CommandsUnlocked = True
        Else
            ' Commands unlock only when the host's major version equals MY_SE_VERSION, and only
            ' then are application events subscribed, so the handlers at the end of this class
            ' receive nothing on other versions.
            _CommandsUnlocked = CheckSEVersion(m_SEApplication, MY_SE_VERSION)

            If _CommandsUnlocked Then
                m_EdgeAppEvents = m_SEApplication.ApplicationEvents
            End If
        End If

        '===========================================================
        'prepare language dependent strings
        If m_Nls Is Nothing Then
            m_Nls = New VALRETIA.Framework.Text.NLS()
        End If
        If Language = "" Then
            m_culture = MY_TOOL_DEFAULT_LANGUAGE
        Else
            m_culture = Language
        End If

        ' SetMyLanguage returns the active culture; an empty result counts as an initialization
        ' error.
        If SetMyLanguage(m_culture) = "" Then
            FoundError = True
        End If
        ' Each key is read and checked in turn; a failed lookup shows a message and sets
        ' FoundError, which makes Initialize return False although the remaining keys are still
        ' read.
        m_CommandTexts(0) = m_Nls.GetNLString("Cmd1.CmdText", rc)
        ShowLangFileError(rc, "Cmd1.CmdText", FoundError)
        m_CommandToolTips(0) = m_Nls.GetNLString("Cmd1.CmdToolTip", rc)
        ShowLangFileError(rc, "Cmd1.CmdToolTip", FoundError)
        m_CommandGroups(0) = m_Nls.GetNLString("Cmd1.CmdGroup", rc)
        ShowLangFileError(rc, "Cmd1.CmdGroup", FoundError)
        m_CommandIcons(0) = m_Nls.GetNLString("Cmd1.CmdIcon", rc)
        ShowLangFileError(rc, "Cmd1.CmdIcon", FoundError)
        m_CommandStyles(0) = m_Nls.GetNLInt("Cmd1.CmdStyle", rc)
        ShowLangFileError(rc, "Cmd1.CmdStyle", FoundError)
        m_CommandDescriptions(0) = m_Nls.GetNLString("Cmd1.CmdDescription", rc)
        ShowLangFileError(rc, "Cmd1.CmdDescription", FoundError)


        ' ReDim gives five entries, indexes 0 to 4. Ids are stored in lower case because
        ' GetEnvironmentCommands lowers the incoming id before comparing, and each environment
        ' offers command index 0.
        ReDim m_Environments(4)  '0=Direct Modeling Part
        ' 1=Structural Steel Part
        ' 2=Sheet Metal Part
        ' 3=Weldment Part
        ' 4=Assembly

        'Direct Modeling Part
        m_Environments(0).EnvCatid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower
        m_Environments(0).CommandIdxs = New Collection(Of Integer)
        m_Environments(0).CommandIdxs.Add(0)

        'Structural Steel Part
        m_Environments(1).EnvCatid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower
        m_Environments(1).CommandIdxs = New Collection(Of Integer)
        m_Environments(1).CommandIdxs.Add(0)

        'Sheet Metal Part
        m_Environments(2).EnvCatid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower
        m_Environments(2).CommandIdxs = New Collection(Of Integer)
        m_Environments(2).CommandIdxs.Add(0)

        'Weldment Part
        m_Environments(3).EnvCatid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower
        m_Environments(3).CommandIdxs = New Collection(Of Integer)
        m_Environments(3).CommandIdxs.Add(0)

        'Assembly
        m_Environments(4).EnvCatid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower
        m_Environments(4).CommandIdxs = New Collection(Of Integer)
        m_Environments(4).CommandIdxs.Add(0)

        ' Relies on TCMode ordering: a state below NoUserLoggedIn locks the commands; at or below
        ' NoTeamcenter one message is chosen, otherwise at or below NoUserLoggedIn the login
        ' message. At exactly NoUserLoggedIn the commands stay unlocked but the message is set.
        If _CommandsUnlocked AndAlso m_SEApplication IsNot Nothing Then
            SE_Teamcenter.SEVersion = MY_SE_VERSION
            m_TCConnection = SE_Teamcenter.GetTCState(m_SEApplication)
            If m_TCConnection < SE_Teamcenter.TCMode.NoUserLoggedIn Then _CommandsUnlocked = False
            If m_TCConnection <= SE_Teamcenter.TCMode.NoTeamcenter Then
                _UnlockMessage = m_Nls.GetNLString("Cmd1.MessageNoTeamcenter", rc)
            ElseIf m_TCConnection <= SE_Teamcenter.TCMode.NoUserLoggedIn Then
                _UnlockMessage = m_Nls.GetNLString("Cmd1.MessageUserNotLoggedIn", rc)
            End If
            logger.Debug("TC State: " + m_TCConnection.ToString)
        End If


        ' Success needs both an error-free language load and unlocked commands, so a version
        ' mismatch returns False even when every string loaded.
        _IsInitialized = Not FoundError And _CommandsUnlocked
        Return _IsInitialized

    End Function

    ''' <summary>
    ''' Saves user options and drops the arrays, after which GetCommandCount returns 0.
    ''' </summary>
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        MyOptions.SaveMyUserChanges()
        m_CommandTexts = Nothing
        m_CommandDescriptions = Nothing
        m_CommandGroups = Nothing
        m_CommandIcons = Nothing
        m_CommandStyles = Nothing
        For i As Integer = 0 To m_Environments.Length - 1
            m_Environments(i).CommandIdxs = Nothing
        Next
        m_Environments = Nothing
        m_Nls = Nothing
        ReleaseCOM(m_EdgeAppEvents)
        m_SEApplication = Nothing
        m_MyCommand = Nothing
        Return True
    End Function

    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        If m_CommandTexts Is Nothing Then
            Return 0
        Else
            Return m_CommandTexts.Length
        End If
    End Function

    Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText
        Return m_CommandTexts(i)
    End Function

    ''' <summary>
    ''' The host's description slot gets the tooltip string; the Cmd1.CmdDescription text goes to
    ''' the status bar instead.
    ''' </summary>
    Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription
        Return m_CommandToolTips(i)
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements IPBUTool.GetCommandStatusBar
        If _UnlockMessage = "" Then
            Return m_CommandDescriptions(i)
        Else
            ' A pending unlock message comes first, separated from the description by two carriage
            ' returns.
            Return _UnlockMessage + vbCr + vbCr + m_CommandDescriptions(i)
        End If
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup
        Return m_CommandGroups(i)
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile
        Return m_CommandIcons(i)
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle
        Return m_CommandStyles(i)
    End Function

    Public Function GetHelpContext(ByVal i As Short) As Integer Implements IPBUTool.GetHelpContext
        ' Help contexts are one-based: command index 0 maps to context 1.
        Return (i + 1)
    End Function

    Public Function GetHelpFile(ByVal i As Short) As String Implements IPBUTool.GetHelpFile
        Return _HelpFile
    End Function

    Public Sub SetHelpFile(ByVal HelpFile As String) Implements IPBUTool.SetHelpFile
        _HelpFile = HelpFile
    End Sub

    ''' <summary>
    ''' Refreshes the cached state, then runs only command index 0, only when commands are unlocked
    ''' and only with a document; without one a message box appears and nothing starts.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        m_TCConnection = SE_Teamcenter.GetTCState(m_SEApplication)
        If _CommandsUnlocked Then

            If CmdIndex > 0 Then
                Return
            End If

            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Document")
                Exit Sub
            End If
            'start own command
            If m_MyCommand Is Nothing Then
                ' One ToolCommands instance is reused across runs and receives the current
                ' application and NLS object each time.
                m_MyCommand = New ToolCommands
            End If

            m_MyCommand.SEApplication = m_SEApplication
            m_MyCommand.NLS = m_Nls
            ' Resetting gMyId and clearing the queue keeps drafts queued by an earlier run from
            ' being opened when this run ends.
            gMyId = 0
            If Not gDraftsToOpen Is Nothing Then
                gDraftsToOpen.Clear()
            End If
            m_MyCommand.StartCommand(CmdIndex)
        End If

    End Sub

    ''' <summary>
    ''' Hides the floating form when the application's WindowState is 1 and raises it otherwise,
    ''' then returns 1 when the state is at least TeamcenterComponent (clearing the unlock message)
    ''' and 0 otherwise.
    ''' </summary>
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        If m_MyCommand IsNot Nothing Then
            If (m_SEApplication.WindowState = 1) Then
                m_MyCommand.FormToTop(True)
            Else
                m_MyCommand.FormToTop(False)
            End If
        End If

        m_TCConnection = SE_Teamcenter.GetTCState(m_SEApplication)

        If m_TCConnection >= SE_Teamcenter.TCMode.TeamcenterComponent Then
            _UnlockMessage = ""
            Return 1
        End If

        Dim rc As Integer = 0
        ' Same thresholds as in Initialize; a state above NoUserLoggedIn but below
        ' TeamcenterComponent returns 0 and leaves the previous message unchanged.
        If m_TCConnection <= SE_Teamcenter.TCMode.NoTeamcenter Then
            _UnlockMessage = m_Nls.GetNLString("Cmd1.MessageNoTeamcenter", rc)
        ElseIf m_TCConnection <= SE_Teamcenter.TCMode.NoUserLoggedIn Then
            _UnlockMessage = m_Nls.GetNLString("Cmd1.MessageUserNotLoggedIn", rc)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Lower-cases the incoming id and returns the first matching entry's command indexes, or
    ''' Nothing when no environment matches.
    ''' </summary>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        GetEnvironmentCommands = Nothing

        For k As Integer = 0 To m_Environments.Length - 1
            If (EnvCatid.ToLower = m_Environments(k).EnvCatid) Then
                Return m_Environments(k).CommandIdxs
            End If
        Next k
    End Function

    ''' <summary>
    ''' Compares only the part before the first dot of the host's version string: with TestVersion
    ''' 109 a version beginning "109." passes and one beginning "110." fails. A TestVersion of 0
    ''' returns False.
    ''' </summary>
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim VersionStrings() As String

        CheckSEVersion = False
        If TestVersion = 0 Then Exit Function
        If Application Is Nothing Then Return False
        VersionStrings = Application.Version.Split(CType(".", Char))
        CheckSEVersion = CInt(VersionStrings(0)) = TestVersion

    End Function
    Private Function SetMyLanguage(ByVal Culture As String) As String
        m_Nls.LangFilePath = ""
        m_Nls.AppName = MY_SHORT_NAME
        m_Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        m_Nls.Language = Culture

        ' Unlike VALRETIAToolInfo, a failing culture switches to the default without any message.
        If Not m_Nls.LastError = "" Then m_Nls.Language = MY_TOOL_DEFAULT_LANGUAGE
        Return m_Nls.Language
    End Function

    ''' <summary>
    ''' Turns a non-zero NLS return code into a message box and sets FoundError; codes other than
    ''' the three named ones still set it but show an empty message.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim s As String = ""

        If Not RC = Text.NLS.NLERR_NO_ERROR Then
            If RC = Text.NLS.NLERR_NO_STRING Then
                s = "Key: " + Tip + " not found"
            ElseIf RC = Text.NLS.NLERR_NO_INSERT_VALUE Then
                s = "Substitute error: " + Tip
            ElseIf RC = Text.NLS.NLERR_NO_VALID_NUMBER Then
                s = "Value error: " + Tip
            End If
            MsgBox(s, MsgBoxStyle.Exclamation, MY_SHORT_NAME)
            FoundError = True
        End If
    End Sub

    Private Sub SubAppEvents_AfterActiveDocumentChange(ByVal theDocument As Object)
        m_TCConnection = SE_Teamcenter.GetTCState(m_SEApplication)
    End Sub
    ''' <summary>
    ''' Refreshes the cached state whenever a document opens.
    ''' </summary>
    Private Sub m_EdgeAppEvents_AfterDocumentOpen(ByVal theDocument As Object) Handles m_EdgeAppEvents.AfterDocumentOpen
        m_TCConnection = SE_Teamcenter.GetTCState(m_SEApplication)

    End Sub
    ''' <summary>
    ''' Remembers the id of each command about to run; Cmd_Activate copies it into gMyId, marking
    ''' the id that belongs to this tool.
    ''' </summary>
    Private Sub m_EdgeAppEvents_BeforeCommandRun(ByVal theCommandID As Integer) Handles m_EdgeAppEvents.BeforeCommandRun
        gTempId = theCommandID
    End Sub


    ''' <summary>
    ''' Acts only when the finished command is this tool's, identified by a non-zero gMyId. Every
    ''' queued path is opened with host alerts off; the Finally block releases the Documents
    ''' wrapper, turns alerts back on and clears gMyId even if an Open call throws.
    ''' </summary>
    Private Sub m_EdgeAppEvents_AfterCommandRun(ByVal theCommandID As Integer) Handles m_EdgeAppEvents.AfterCommandRun
        Dim myDoc As Object = Nothing
        If gMyId <> 0 And gMyId = theCommandID Then
            If Not m_MyCommand Is Nothing Then
                myDoc = m_MyCommand.SEApplication.Documents
                m_MyCommand.SEApplication.DisplayAlerts = False
                Try
                    For Each s As String In gDraftsToOpen
                        myDoc.Open(s)
                    Next
                Finally
                    ReleaseCOM(myDoc)
                    m_MyCommand.SEApplication.DisplayAlerts = True
                    gMyId = 0
                End Try
            End If
            gMyId = 0
        End If
    End Sub

End Class
