Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports System.Runtime.InteropServices

''' <summary>
''' Klasse, welche für die Verwaltung der im Tool vorhandenen Kommandos verantwortlich ist.
''' </summary>
''' <remarks>
''' Die enthaltenen Kommandos in der Klasse "ToolCommands" werden über einen Index identifiziert und abgerufen.
''' CmdIDs können in der Tool_Lap.laps erfasst werden (für Menüpunkte) oder aber extra generiert werden, sodass 
''' etwa unterschiedliche Kontextmenus je nach Dokumenttyp erzielt werden können
''' </remarks>
Friend Class ToolCommands

    ''' <summary>
    ''' The list index is the CmdID the host passes to StartCommand and the Get* methods.
    ''' </summary>
    Private _CommandDefinitions As List(Of CommandDefinition)
    Private _Environments As List(Of EnvCommands)
    ''' <summary>
    ''' The handler of the command that is currently running. _PreviousCommand holds a handler
    ''' only while it is being terminated.
    ''' </summary>
    Private _RunningCommand As CommandHandler = Nothing
    Private _PreviousCommand As CommandHandler = Nothing
    Private _HelpFile As String

    Private _TestActivation As Boolean

    ''' <summary>
    ''' Builds one definition per index from the language file. Keys are "Cmd{Idx+1}.{name}",
    ''' for example Idx 0 gives "Cmd1.CmdToolTip".
    ''' </summary>
    Private Function InitCommandList() As List(Of CommandDefinition)
        Dim ToolCommand As CommandDefinition
        Dim FoundError As Boolean = False
        Dim Ret As New List(Of CommandDefinition)

        ' Makes GetUpdatedUICommand consult GetActivation instead of always reporting enabled.
        TestActivation = True

        For Idx As Integer = 0 To 0
            ToolCommand = New CommandDefinition(Idx)
            With ToolCommand
                .CommandText = GetLangText(Idx, "cmdText", FoundError)
                .CommandToolTip = GetLangText(Idx, "CmdToolTip", FoundError)
                .CommandGroup = GetLangText(Idx, "CmdGroup", FoundError)
                .CommandIcon = GetLangText(Idx, "CmdIcon", FoundError)
                .CommandStyle = GetLangInt(Idx, "CmdStyle", FoundError)
                .CommandStatusText = GetLangText(Idx, "CmdStatusText", FoundError)
            End With

            Ret.Add(ToolCommand)
        Next Idx

        ' Behaviour is set per index after the loop. A wider loop range needs matching
        ' settings here for each new index.
        Ret(0).RunAndTerminate = False
        Ret(0).Behavior = New ToolBehavior_GenSymbList
        Ret(0).DoDialog = True
        Ret(0).DialogTypes.Add(GetType(SurfaceDialog))

        Return Ret
    End Function

    ''' <summary>
    ''' Command 0 is offered only in the environment whose catid appears as Part in the list
    ''' above. Catids are lowercased to match GetEnvironmentCommands.
    ''' </summary>
    Private Function InitEnvironmentList() As List(Of EnvCommands)
        Dim Ret As New List(Of EnvCommands)

        'Catids of Environments
        'Drawing: "{08244191-B78D-11D2-9216-00C04F79BE98}"
        'Assembly: "{08244192-B78D-11D2-9216-00C04F79BE98}"
        'Part: "{08244193-B78D-11D2-9216-00C04F79BE98}"
        'Sheetmetal: "{08244194-B78D-11D2-9216-00C04F79BE98}"
        'Model (inkl. Dr, Pa, Sm) - i.e. for Paint Environment: "{08244195-B78D-11D2-9216-00C04F79BE98}"

        Ret.Add(New EnvCommands With {.Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower,
                                            .CommandIDs = New Collections.ObjectModel.Collection(Of Integer) From {0}})

        Return Ret
    End Function

    Private Function GetLangText(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As String
        Dim Ret As String
        Dim Tip As String
        Dim RC As Integer

        ' Keys are 1-based: index 0 with "cmdText" gives "Cmd1.cmdText".
        Tip = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Ret = VALRETIATool.ToolNls.GetNLString(Tip, RC)
        ' Or accumulates the flag, so once an error is found it stays True for the whole list.
        FoundError = FoundError Or ShowLangFileError(RC, Tip)
        Return Ret
    End Function

    ''' <summary>
    ''' Returns a boxed Boolean: False for RC 0, True for any other code.
    ''' </summary>
    Private Function ShowLangFileError(ByVal RC As Integer, ByVal Tip As String) As Object
        Dim Tmp As String

        Tmp = ""
        ShowLangFileError = False
        If RC Then
            Select Case RC
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_STRING
                    Tmp = "Key: " & Tip & " not found"
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_INSERT_VALUE
                    Tmp = "Substitute error: " & Tip
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_VALID_NUMBER
                    Tmp = "Value error: " & Tip
            End Select
            MsgBox(Tmp, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "SymCol")
            ShowLangFileError = True
        End If
    End Function

    Private Function GetLangInt(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As Integer
        Dim Ret As Integer
        Dim Tip As String
        Dim RC As Integer

        Tip = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Ret = VALRETIATool.ToolNls.GetNLInt(Tip, RC)
        FoundError = FoundError Or ShowLangFileError(RC, Tip)
        Return Ret
    End Function

    ''' <summary>
    ''' Both lists are built once per instance. InitCommandList needs VALRETIATool.ToolNls to be
    ''' set before construction.
    ''' </summary>
    Public Sub New()
        _CommandDefinitions = InitCommandList()
        _Environments = InitEnvironmentList()
    End Sub

    Friend ReadOnly Property CommandDefinitions() As List(Of CommandDefinition)
        Get
            Return _CommandDefinitions
        End Get
    End Property

    Friend ReadOnly Property Environments() As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property

    ''' <summary>
    ''' A handler that exists but has not started yet, or has already stopped, counts as no
    ''' current command.
    ''' </summary>
    Friend ReadOnly Property CurrentCommand() As CommandHandler
        Get
            If _RunningCommand IsNot Nothing Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property SolidEdgeVersion() As Integer
        Get
            Return ToolBase.GetSEVersion(VALRETIATool.SEApplication)
        End Get
    End Property
    Public ReadOnly Property SolidEdgeMaintenancePack() As Integer
        Get
            Return ToolBase.GetSEMPVersion(VALRETIATool.SEApplication)
        End Get
    End Property

    Public Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(ByVal value As String)
            _HelpFile = value
        End Set
    End Property

    Public Property TestActivation() As Boolean
        Get
            Return _TestActivation
        End Get
        Set(ByVal value As Boolean)
            _TestActivation = value
        End Set
    End Property

    Public Sub StartCommand(ByVal CmdID As Integer)

        'check for correct index
        If (CmdID < 0) Or (CmdID > _CommandDefinitions.Count - 1) Then
            MsgBox("command not implemented " & CmdID.ToString)
            Exit Sub
        End If

        'if another command is running then terminate it now
        If (_RunningCommand IsNot Nothing) Then
            ' Only a started command is terminated. A handler that never started is simply
            ' replaced.
            If _RunningCommand.IsStarted Then
                If _RunningCommand.CmdDefinition.DoDialog Then
                    Try
                        ' Exceptions are ignored, since there may be no dialog to close.
                        _RunningCommand.RemoveAllDialogs()
                    Catch ex As Exception 'not relevant if there are no dialog to close
                    End Try
                End If
                ' _RunningCommand is cleared before TerminateCommand runs. During termination
                ' CurrentCommand therefore returns Nothing, and the handler stays reachable
                ' through _PreviousCommand.
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
            End If
        End If

        'starting a new command
        _RunningCommand = New CommandHandler(Me)
        _RunningCommand.StartCommand(_CommandDefinitions(CmdID))

    End Sub

    Public Sub TerminateCommand()
        If (_RunningCommand IsNot Nothing) Then
            If _RunningCommand.IsStarted Then
                If (_PreviousCommand IsNot Nothing) Then
                    ' The warning does not stop the termination below.
                    If _PreviousCommand.IsStarted Then
                        'already terminating command is still running
                        MsgBox("Error command is still running")
                    End If
                End If
                'Terminate command
                _PreviousCommand = _RunningCommand
                _RunningCommand.TerminateCommand()
                _RunningCommand = Nothing
                _PreviousCommand = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Diese Funktion (comsolete) ist implementiert um die Aktivierung der Commands in der Toolbar zu steuern und wird nur verwendet wenn in der  _CommandDefinitions eine IsEnabled Funktion angegeben wurde.
    ''' </summary>
    ''' <param name="CmdId">Index (CmdID) des Kommandos (von 0 bis Anzahl Kommandos).</param>
    ''' <param name="SEAppl">solid edge application objekt. wird benötigt um die aktivierung vom Zustand des Solid Edge dokumentes oder einer markierung abhängig zu machen.</param>
    ''' <returns>1 = command wird aktiviert, 0 = command wird deaktiviert</returns>
    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer

        'Tool activation can be dynamically done
        'This function is only processed if in the _CommandDefinitions collection the property .IsEnabled has been assigned with a function
        'else _CommandDefinitions[i].IsEnabled overrules this function

        Dim Ret As Integer

        ' With TestActivation off, every command is enabled.
        If Not TestActivation Then Return 1

        Select Case CmdId
            Case 0
                ' Command 0 is always enabled. Any other id falls through and returns 0,
                ' disabled.
                Return 1
        End Select

        Return Ret
    End Function

End Class
