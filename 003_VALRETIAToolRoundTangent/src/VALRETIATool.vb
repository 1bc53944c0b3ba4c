Imports System.Collections.ObjectModel
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework.Text

''' <summary>
''' Entry class the host calls through IPBUTool. One command (index 0) in the Draft environment.
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool

    ''' <summary>
    ''' Size of every per-command array; StartCommand only acts on indexes below it, so only index 0
    ''' exists.
    ''' </summary>
    Private Const MY_TOOL_COMMAND_COUNT As Integer = 1

    ''' <summary>
    ''' Result of the last InitializeToolEx: True only when no language key failed and the commands
    ''' are unlocked.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' Gates StartCommand and GetUpdatedUICommand; set by the Solid Edge major version check, or
    ''' True when no application object was passed.
    ''' </summary>
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""

    ' Hier werden die Werte für jeden Befehl gespeichert
    Private m_CommandTexts(MY_TOOL_COMMAND_COUNT - 1) As String         ' Name
    ''' <summary>
    ''' GetCommandDescription returns this tooltip array, while GetCommandStatusBar returns
    ''' m_CommandDescriptions; all these arrays are filled from the "Cmd1.*" language keys and
    ''' erased by TerminateTool.
    ''' </summary>
    Private m_CommandToolTip(MY_TOOL_COMMAND_COUNT - 1) As String       ' Tooltipp
    Private m_CommandDescriptions(MY_TOOL_COMMAND_COUNT - 1) As String  ' Statusleiste
    Private m_CommandGroups(MY_TOOL_COMMAND_COUNT - 1) As String        ' menu group
    Private m_CommandIcons(MY_TOOL_COMMAND_COUNT - 1) As String         ' ICON file
    Private m_CommandStyles(MY_TOOL_COMMAND_COUNT - 1) As Integer       ' Style (toolbar or menu) (not used)
    ''' <summary>
    ''' One environment entry, filled by InitializeToolEx with the Draft catid and command 0.
    ''' </summary>
    Private m_Environments(0) As strucEnvCommands                       ' commands for special environment (document)

    ''' <summary>
    ''' EnvCatid is stored in lower case and GetEnvironmentCommands lowers the queried catid, so the
    ''' match ignores case.
    ''' </summary>
    Private Structure strucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As Collection(Of Integer)
    End Structure

    ' Commands
    Private Shared m_MyCommand As RndTan

    ''' <summary>
    ''' Culture handed to the language file; "en-US" when the host gives no language.
    ''' </summary>
    Private m_culture As String

    ''' <summary>
    ''' Shared, so every instance and the single RndTan see the same application, and TerminateTool
    ''' on any instance clears it.
    ''' </summary>
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    ''' <summary>
    ''' Created on the first InitializeToolEx and reused until TerminateTool sets it to Nothing.
    ''' </summary>
    Private Shared _Nls As NLS
    '-------------------------------------------------------------------------------
    ' implements interface IPBUTool
    Public Function InitializeTool(ByVal Language As String, _
                                   ByRef SEApplication As Object) As Boolean _
        Implements IPBUTool.InitializeTool

        ' Same as InitializeToolEx with an empty global path.
        Return InitializeToolEx(Language, SEApplication, "")

    End Function
    Public Function InitializeToolEx(ByVal Language As String, _
                                     ByRef SEAppl As Object, _
                                     ByVal GlobalPath As String) As Boolean _
        Implements IPBUTool.InitializeToolEx

        Dim FoundError As Boolean = False
        Dim RC As Integer

        ' A failed cast is ignored and leaves the shared field as it was, which is Nothing on
        ' first use or after TerminateTool.
        Try
            _SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try

        ' Without an application the commands are unlocked; otherwise only a matching major
        ' version unlocks them.
        If _SEApplication Is Nothing Then
            _CommandsUnlocked = True ' for testing this code
        Else
            _CommandsUnlocked = CheckSEVersion(_SEApplication, MY_SE_VERSION)
        End If

        If _Nls Is Nothing Then
            _Nls = New NLS
        End If

        If Language = "" Then
            m_culture = "en-US"
        Else
            m_culture = Language
        End If

        ' SetMyLanguage returns "" when no language could be set, which counts as an error but
        ' does not stop the key reads below.
        If SetMyLanguage(m_culture) = "" Then
            FoundError = True
        End If

        RndTan.gCmdNLS = _Nls
        ' The localized tool name goes into RndTan's shared field; when GetNLString reports a code
        ' above zero, the built-in MY_NAME is kept.
        RndTan.gsLocalToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then RndTan.gsLocalToolName = MY_NAME

        ' Each key is read and its return code checked at once; a failing key shows a box and
        ' marks the error, but reading goes on, so all bad keys are reported in one init.
        m_CommandTexts(0) = _Nls.GetNLString("Cmd1.CmdText", RC)
        ShowLangFileError(RC, "Cmd1.CmdText", FoundError)
        m_CommandToolTip(0) = _Nls.GetNLString("Cmd1.CmdToolTip", RC)
        ShowLangFileError(RC, "Cmd1.CmdToolTip", FoundError)
        m_CommandDescriptions(0) = _Nls.GetNLString("Cmd1.CmdDesc", RC)
        ShowLangFileError(RC, "Cmd1.CmdDesc", FoundError)
        m_CommandGroups(0) = _Nls.GetNLString("Cmd1.CmdGroup", RC)
        ShowLangFileError(RC, "Cmd1.CmdGroup", FoundError)
        m_CommandIcons(0) = _Nls.GetNLString("Cmd1.CmdIcon", RC)
        ShowLangFileError(RC, "Cmd1.CmdIcon", FoundError)
        m_CommandStyles(0) = _Nls.GetNLInt("Cmd1.CmdStyle", RC)
        ShowLangFileError(RC, "Cmd1.CmdStyle", FoundError)

        '---------------------------
        ' ##1## Draft
        m_Environments(0).EnvCatid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower
        m_Environments(0).CommandIdxs = New Collection(Of Integer)
        m_Environments(0).CommandIdxs.Add(0)
        '---------------------------

        _IsInitialized = Not FoundError And _CommandsUnlocked

        ' True only when no language error occurred and the commands are unlocked; a version
        ' mismatch returns False even with every text loaded.
        Return _IsInitialized

    End Function
    Public Function TerminateTool() As Boolean _
        Implements IPBUTool.TerminateTool

        Dim i As Integer

        ' Erase sets each array to Nothing, so GetCommandCount reports 0 afterwards.
        Erase m_CommandTexts
        Erase m_CommandToolTip
        Erase m_CommandDescriptions
        Erase m_CommandGroups
        Erase m_CommandIcons
        Erase m_CommandStyles
        For i = 0 To m_Environments.Length - 1
            m_Environments(i).CommandIdxs = Nothing
        Next
        Erase m_Environments
        ' The shared fields are cleared too, so the next InitializeToolEx creates a new NLS and
        ' the next start builds a new RndTan.
        _Nls = Nothing
        _SEApplication = Nothing
        m_MyCommand = Nothing

        Return True

    End Function
    Public Function GetCommandCount() As Integer _
        Implements IPBUTool.GetCommandCount

        ' Nothing after TerminateTool gives 0; otherwise the array length, which is 1.
        If m_CommandTexts Is Nothing Then
            Return 0
        Else
            Return m_CommandTexts.Length
        End If

    End Function
    Public Function GetCommandText(ByVal i As Short) As String _
        Implements IPBUTool.GetCommandText

        ' The Short index goes straight into the array; any index but 0 throws
        ' IndexOutOfRangeException.
        Return m_CommandTexts(CInt(i))

    End Function
    Public Function GetCommandDescription(ByVal i As Short) As String _
        Implements IPBUTool.GetCommandDescription

        Return m_CommandToolTip(CInt(i))

    End Function
    Public Function GetCommandStatusBar(ByVal i As Short) As String _
        Implements IPBUTool.GetCommandStatusBar

        Return m_CommandDescriptions(CInt(i))

    End Function
    Public Function GetCommandGroup(ByVal i As Short) As String _
        Implements IPBUTool.GetCommandGroup

        Return m_CommandGroups(CInt(i))

    End Function
    Public Function GetCommandIconFile(ByVal i As Short) As String _
        Implements IPBUTool.GetCommandIconFile

        Return m_CommandIcons(CInt(i))

    End Function
    Public Function GetCommandStyle(ByVal i As Short) As Integer _
        Implements IPBUTool.GetCommandStyle

        Return m_CommandStyles(CInt(i))

    End Function
    Public Function GetHelpContext(ByVal i As Short) As Integer _
        Implements IPBUTool.GetHelpContext

        ' Help contexts are one-based: command 0 returns 1.
        Return i + 1

    End Function
    Public Function GetHelpFile(ByVal i As Short) As String _
        Implements IPBUTool.GetHelpFile

        ' Empty until the host calls SetHelpFile.
        Return _HelpFile

    End Function
    Public Sub SetHelpFile(ByVal HelpFile As String) _
        Implements IPBUTool.SetHelpFile

        _HelpFile = HelpFile

    End Sub
    ''' <summary>
    ''' Index 0 starts the command on a draft; one RndTan instance is reused for every start.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) _
        Implements IPBUTool.StartCommand

        ' Locked commands return silently, with no message and no command.
        If Not _CommandsUnlocked Then Exit Sub

        If CmdIndex < MY_TOOL_COMMAND_COUNT Then
            ' Only a draft document starts RndTan; anything else, including Nothing, gets the
            ' message box.
            If Not TypeOf SEDocument Is DraftDocument Then
                MsgBox("Keine Referenz auf SE Dokument")
            Else
                ' One RndTan is shared by all starts; it is made on first use and given the shared
                ' application each time.
                If m_MyCommand Is Nothing Then
                    m_MyCommand = New RndTan
                End If
                m_MyCommand.StartCommand(_SEApplication, SEDocument)
            End If
        End If

    End Sub
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer _
        Implements IPBUTool.GetUpdatedUICommand

        ' Enable (1) or disable (0) a command
        If _CommandsUnlocked Then
            ' Depends only on the unlock state, not on the type of the active document.
            Return 1
        Else
            Return 0
        End If

    End Function
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) _
        Implements IPBUTool.GetEnvironmentCommands

        ' Get all commands affected by an environment (i.e. ToolBar activation over a document environment)
        Dim Commands As System.Collections.ObjectModel.Collection(Of Integer) = Nothing
        Dim i As Integer

        ' Linear search over the entries; an unknown catid returns Nothing rather than an empty
        ' collection.
        For i = 0 To m_Environments.Length - 1
            If EnvCatid.ToLower = m_Environments(i).EnvCatid Then
                Commands = m_Environments(i).CommandIdxs
                Exit For
            End If
        Next

        Return Commands

    End Function
    ' implements interface IPBUTool
    '-------------------------------------------------------------------------------
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim v() As String
        Dim VersionMatches As Boolean = False

        ' A test version of 0 never matches.
        If TestVersion = 0 Then Return False

        If Application Is Nothing Then
            Return False
        Else
            ' Only the part before the first dot is compared: a version string "7.2" gives 7 and
            ' matches TestVersion 7.
            v = Application.Version.Split(New Char() {"."c})
            VersionMatches = CInt(v(0)) = TestVersion
        End If

        Return VersionMatches

    End Function
    Private Function SetMyLanguage(ByVal Culture As String) As String

        _Nls.LangFilePath = ""          ' iso2
        _Nls.AppName = MY_SHORT_NAME

        ' The language path comes from GetLanguageSource for the assembly's own folder and is set
        ' after AppName.
        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture    ' iso2, NLS.LanguageCodeWindows
        ' or work with culture
        If Not _Nls.LastError = "" Then
            _Nls.Language = MY_TOOL_DEFAULT_LANGUAGE
        End If
        Return _Nls.Language

    End Function
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)

        Dim msg As String = ""

        ' Success returns before anything is shown or FoundError is touched.
        If RC = NLS.NLERR_NO_ERROR Then Exit Sub

        ' A code not listed here leaves the message empty, yet the box still appears and the error
        ' is still marked.
        Select Case RC
            Case NLS.NLERR_NO_STRING
                msg = "Key: " & Tip & " not found"
            Case NLS.NLERR_NO_INSERT_VALUE
                msg = "Substitute error: " & Tip
            Case NLS.NLERR_NO_VALID_NUMBER
                msg = "Value error: " & Tip
        End Select

        MsgBox(msg, MsgBoxStyle.Exclamation, MY_SHORT_NAME)
        ' FoundError is ByRef, so the caller's flag stays True for the rest of InitializeToolEx.
        FoundError = True

    End Sub
End Class
