' Host-facing entry point of the tool. InitializeToolEx attaches to the host application, checks
' its major version, loads the language texts and options, and fills the per-command arrays and
' the environment table. The host then reads these through the IPBUTool getters. StartCommand
' creates the shared ToolCommands handler on first use and starts its command, and TerminateTool
' saves the options and clears the stored state. Initialization has to come first, because the
' getters index arrays filled there and TerminateTool uses the options object it creates.
Imports System.Collections.ObjectModel
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework.Text
Imports VALRETIA.Framework.Config

''' <summary>
''' Entry class the host calls through IPBUTool. Its application, language and option objects are
''' Shared, so ToolCommands and other classes reach them as VALRETIATool members.
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool

    ''' <summary>
    ''' This class-level constant hides the module's MY_TOOL_COMMAND_COUNT; both are 1. It sizes the
    ''' per-command arrays below, so each array has the single index 0.
    ''' </summary>
    Private Const MY_TOOL_COMMAND_COUNT As Integer = 1

    ''' <summary>
    ''' Set at the end of InitializeToolEx; it is true only when no language error occurred and the
    ''' commands are unlocked.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' Gates StartCommand and GetUpdatedUICommand. It is true when the host major version matches
    ''' MY_SE_VERSION, or when no host object was passed.
    ''' </summary>
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""

    ' Hier werden die Werte für jeden Befehl gespeichert
    Private m_CommandTexts(MY_TOOL_COMMAND_COUNT - 1) As String         ' Name
    ''' <summary>
    ''' GetCommandDescription returns this tooltip array, while GetCommandStatusBar returns
    ''' m_CommandDescriptions.
    ''' </summary>
    Private m_CommandToolTip(MY_TOOL_COMMAND_COUNT - 1) As String       ' Tooltipp
    Private m_CommandDescriptions(MY_TOOL_COMMAND_COUNT - 1) As String  ' Statusleiste
    Private m_CommandGroups(MY_TOOL_COMMAND_COUNT - 1) As String        ' menu group
    Private m_CommandIcons(MY_TOOL_COMMAND_COUNT - 1) As String         ' ICON file
    Private m_CommandStyles(MY_TOOL_COMMAND_COUNT - 1) As Integer       ' Style (toolbar or menu) (not used)
    ''' <summary>
    ''' Starts with one slot and is redimensioned in InitializeToolEx. Each entry maps a lower-case
    ''' environment CATID to the command indexes offered in that environment.
    ''' </summary>
    Private m_Environments(0) As strucEnvCommands                       ' commands for special environment (document)

    Private Structure strucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As Collection(Of Integer)
    End Structure

    ' Commands
    Private Shared m_MyCommand As ToolCommands

    ''' <summary>
    ''' The culture asked for at initialization, set to en-US when the host passes an empty string.
    ''' </summary>
    Private m_culture As String

    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Friend Shared ReadOnly Property SolidEdgeMPack() As Integer
        Get
            Return _SolidEdgeMPack
        End Get
    End Property
    ''' <summary>
    ''' Third version part from GetSEMPVersion, or -1 when it cannot be read. It stays 0 when no
    ''' host object was given.
    ''' </summary>
    Private Shared _SolidEdgeMPack As Integer
    Friend Shared ReadOnly Property ToolNls() As NLS
        Get
            Return _Nls
        End Get
    End Property
    Private Shared _Nls As NLS
    Friend Shared ReadOnly Property ToolOptions() As ProgramOptions
        Get
            Return _ToolOptions
        End Get
    End Property
    Private Shared _ToolOptions As ProgramOptions
    Friend Shared ReadOnly Property ToolCommandHandler() As ToolCommands
        Get
            Return m_MyCommand
        End Get
    End Property
    '-------------------------------------------------------------------------------
    ' implements interface IPBUTool
    Public Function InitializeTool(ByVal Language As String, _
                                   ByRef SEApplication As Object) As Boolean _
        Implements IPBUTool.InitializeTool

        ' An empty GlobalPath is passed; InitializeToolEx does not use it.
        Return InitializeToolEx(Language, SEApplication, "")

    End Function
    Private Const WM_ERASEBKGND As Long = &H14
    Private Const WM_SETFOCUS As Long = &H7
    Public Function InitializeToolEx(ByVal Language As String, _
                                     ByRef SEAppl As Object, _
                                     ByVal GlobalPath As String) As Boolean _
        Implements IPBUTool.InitializeToolEx

        Dim i As Integer
        Dim FoundError As Boolean = False
        Dim RC As Integer

        ' If the cast throws, the exception is ignored and _SEApplication keeps its previous
        ' value, which is Nothing on a first call.
        Try
            _SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try

        If _SEApplication Is Nothing Then
            _CommandsUnlocked = True ' for testing this code
        Else
            ' For example, a host version "109.x" with MY_SE_VERSION 109 unlocks the commands,
            ' while "110.x" leaves them locked.
            _CommandsUnlocked = CheckSEVersion(_SEApplication, MY_SE_VERSION)
            _SolidEdgeMPack = GetSEMPVersion(_SEApplication)
        End If

        ' The NLS object is created once and reused if initialization runs again.
        If _Nls Is Nothing Then
            _Nls = New NLS
        End If

        If Language = "" Then
            m_culture = "en-US"
        Else
            m_culture = Language
        End If

        ' An empty language from SetMyLanguage marks initialization as failed, but the steps below
        ' still run so the arrays are filled.
        If SetMyLanguage(m_culture) = "" Then
            FoundError = True
        End If

        ' A new ProgramOptions replaces any earlier one on every call. InitToolOptions then sets
        ' its private file and registers ToolPrivateProperties.
        _ToolOptions = New ProgramOptions(MY_SHORT_NAME)

        InitToolOptions(_ToolOptions)

        ' Each text is looked up by key, and RC receives the lookup's return code. Any nonzero
        ' code shows a message and sets FoundError, so one missing key blocks initialization while
        ' the remaining keys are still read.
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
        ' The style is read as an integer with GetNLInt; the same error check applies.
        m_CommandStyles(0) = _Nls.GetNLInt("Cmd1.CmdStyle", RC)
        ShowLangFileError(RC, "Cmd1.CmdStyle", FoundError)

        '---------------------------
        ' ##1##
        ReDim m_Environments(11)        ' adjust number of environment groups
        ' The environment array was redimensioned to twelve slots, indexes 0 to 11, and each block
        ' below fills one slot that lists command 0. A new block needs a higher ReDim bound, or it
        ' writes past the end. The counter ends at 12 after the last increment.
        i = 0
        ' CATIDs are stored in lower case because GetEnvironmentCommands lowers the host's value
        ' before comparing.
        m_Environments(i).EnvCatid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{892A1CDA-12AE-4619-BB69-C5156C929832}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)
        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{27B34941-FFCD-4768-9102-0B6698656CEA}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)
        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)
        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        m_Environments(i).EnvCatid = "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}".ToLower
        m_Environments(i).CommandIdxs = New Collection(Of Integer)
        m_Environments(i).CommandIdxs.Add(0)

        ' ##1##
        i = i + 1
        '---------------------------

        _IsInitialized = Not FoundError And _CommandsUnlocked

        ' For example, a matching version with every key found returns True. Any language error or
        ' a version mismatch returns False, even though the arrays have been filled.
        Return _IsInitialized

    End Function
    ''' <summary>
    ''' Options are saved first, while _ToolOptions is still set. The erased arrays then make
    ''' GetCommandCount return 0, and the shared host, NLS and handler references are cleared.
    ''' </summary>
    Public Function TerminateTool() As Boolean _
        Implements IPBUTool.TerminateTool

        Dim i As Integer

        ' Save Prog Options
        _ToolOptions.SaveUserChanges()

        Erase m_CommandTexts
        Erase m_CommandDescriptions
        Erase m_CommandGroups
        Erase m_CommandIcons
        Erase m_CommandStyles
        ' Each environment's index collection is released before the array itself is erased.
        For i = 0 To m_Environments.Length - 1
            m_Environments(i).CommandIdxs = Nothing
        Next
        Erase m_Environments
        _Nls = Nothing
        _SEApplication = Nothing
        m_MyCommand = Nothing
        Return True

    End Function
    ''' <summary>
    ''' Returns 1 after initialization and 0 after TerminateTool has erased the texts.
    ''' </summary>
    Public Function GetCommandCount() As Integer _
        Implements IPBUTool.GetCommandCount

        If m_CommandTexts Is Nothing Then
            Return 0
        Else
            Return m_CommandTexts.Length
        End If

    End Function
    Public Function GetCommandText(ByVal i As Short) As String _
        Implements IPBUTool.GetCommandText

        ' The host's Short index is used directly as an array index, so valid values run from 0 to
        ' the command count minus one.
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

        ' The help context is the command index plus one, so command 0 maps to context 1.
        Return i + 1

    End Function
    Public Function GetHelpFile(ByVal i As Short) As String _
        Implements IPBUTool.GetHelpFile

        Return _HelpFile

    End Function
    Public Sub SetHelpFile(ByVal HelpFile As String) _
        Implements IPBUTool.SetHelpFile

        _HelpFile = HelpFile

    End Sub
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) _
        Implements IPBUTool.StartCommand

        ' A locked tool ignores every start request.
        If Not _CommandsUnlocked Then Exit Sub

        ' Indexes below 1 start the single command; higher indexes do nothing. The document is
        ' only checked for Nothing and is not passed on.
        If CmdIndex < 1 Then
            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Dokument")
            Else
                ' One handler is shared across starts, so a repeated start reuses it and creates a
                ' new host command.
                If m_MyCommand Is Nothing Then
                    m_MyCommand = New ToolCommands
                End If
                m_MyCommand.StartCommand(CmdIndex)
            End If
        End If

    End Sub
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer _
        Implements IPBUTool.GetUpdatedUICommand

        ' Enable (1) or disable (0) a command
        If _CommandsUnlocked Then
            Return 1
        Else
            Return 0
        End If

    End Function
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) _
        Implements IPBUTool.GetEnvironmentCommands

        ' Get all commands affected by an environment (i.e. ToolBar activation over a document environment)
        Dim x As System.Collections.ObjectModel.Collection(Of Integer) = Nothing
        Dim i As Integer

        ' Returns the first entry whose CATID equals the lowered input, or Nothing when no entry
        ' matches. Any upper- or mixed-case form of a stored CATID therefore still matches.
        For i = 0 To m_Environments.Length - 1
            If EnvCatid.ToLower = m_Environments(i).EnvCatid Then
                x = m_Environments(i).CommandIdxs
                Exit For
            End If
        Next

        Return x

    End Function
    ' implements interface IPBUTool
    '-------------------------------------------------------------------------------
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim v() As String
        Dim VersionMatches As Boolean = False

        If TestVersion = 0 Then Return False

        If Application Is Nothing Then
            Return False
        Else
            v = Application.Version.Split(New Char() {"."c})
            VersionMatches = CInt(v(0)) = TestVersion
        End If

        Return VersionMatches

    End Function
    ''' <summary>
    ''' Sets AppName and the Languages folder next to the tool before setting Language. If NLS then
    ''' reports an error, it switches to MY_TOOL_DEFAULT_LANGUAGE without a message. It returns
    ''' whatever language NLS holds afterwards.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        _Nls.LangFilePath = ""          ' iso2
        _Nls.AppName = MY_SHORT_NAME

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

        ' Code 0 means the lookup succeeded. Codes 1 to 3 get specific text, and any other nonzero
        ' code still shows a message and sets FoundError.
        If RC = 0 Then Exit Sub

        Select Case RC
            Case 1
                msg = "Key: " & Tip & " not found"
            Case 2
                msg = "Substitute error: " & Tip
            Case 3
                msg = "Value error: " & Tip
        End Select

        MsgBox(msg, MsgBoxStyle.Exclamation, MY_SHORT_NAME)
        FoundError = True

    End Sub
End Class
