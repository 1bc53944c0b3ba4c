' Runs the tool's single host command and keeps its floating form in step with it. StartCommand
' creates and starts a host command object. The host then raises Activate, Deactivate, Terminate
' and Idle, and the handlers below show, hide, close or raise the groups form in response. Each
' handler reads the form type from ToolPrivateProperties in the shared VALRETIATool.ToolOptions,
' so the options must be initialized before any command starts. TerminateCommand marks the command
' as done and releases its COM reference.
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework.Config

Friend Class ToolCommands
    ''' <summary>
    ''' Stays -1 when StartCommand finds no host application; otherwise it holds the index the host
    ''' passed.
    ''' </summary>
    Private _CommandID As Integer = -1

    Private WithEvents m_SECommand As Command

    Private m_GForm As frmMainGroups
    ''' <summary>
    ''' True between the Deactivate event and the next Activate or Terminate; while it is true, Idle
    ''' leaves the form alone.
    ''' </summary>
    Private _IsDeactivated As Boolean = False

    Public Sub New()
        ' nothing
    End Sub
    Friend ReadOnly Property ToolSECommand() As Command
        Get
            Return m_SECommand
        End Get
    End Property
    Public Sub StartCommand(ByVal CmdID As Integer)

        _IsDeactivated = False

        If VALRETIATool.SEApplication Is Nothing Then
            _CommandID = -1
        Else
            _CommandID = CmdID
            ' m_SECommand is declared WithEvents, so this assignment hooks the handlers below
            ' before Start lets the host raise events.
            m_SECommand = VALRETIATool.SEApplication.CreateCommand(2)
            m_SECommand.Start()

        End If

    End Sub
    Public Sub TerminateCommand()

        _IsDeactivated = False

        If Not m_SECommand Is Nothing Then ' Command a Modal Command?
            ' The command is normally terminated when the user chooses another command, deselects 
            ' the DIMainCommands button or uses some other means to cancel command execution. 
            ' “Done” can be used to force other cleanup code to run. 
            m_SECommand.Done = True
        End If

        ReleaseCOM(m_SECommand)

    End Sub
    Public Sub FormToTop(ByVal Hide As Boolean)

        ' Only a floating form is moved. The FormFloating option is read on every call.
        If Not m_GForm Is Nothing And VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormFloating Then
            If Hide Then
                m_GForm.Hide()
            Else
                m_GForm.Show()
                If Not m_GForm.DisableFormToTop Then
                    ' Setting TopMost on and then off again brings the form to the front without
                    ' keeping it above other windows.
                    m_GForm.TopMost = True
                    m_GForm.TopMost = False
                End If
            End If
        End If

    End Sub
    Private Sub Cmd_Activate() Handles m_SECommand.Activate

        Try
            Dim tp As Object
            tp = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormType

            If tp = ToolPrivateProperties.FormTypes.GroupsForm Then
                ' The form is created once and reused across activations. Any form type other than
                ' GroupsForm only shows a message.
                If m_GForm Is Nothing Then m_GForm = New frmMainGroups
                m_GForm.SECmd = m_SECommand
                _IsDeactivated = False
                m_GForm.Show()

            Else
                MsgBox("Not implemented")
            End If

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        _IsDeactivated = False

    End Sub

    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate

        Dim tp As Object

        tp = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormType

        If tp = ToolPrivateProperties.FormTypes.GroupsForm Then
            ' The form is hidden rather than closed, so the next Activate shows the same instance
            ' again.
            m_GForm.Hide()
        End If

        _IsDeactivated = True

    End Sub
    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate

        Dim tp As Object

        tp = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormType

        If tp = ToolPrivateProperties.FormTypes.GroupsForm Then

            ' The form is closed, detached from the command, disposed and cleared, so the next
            ' Activate builds a new one.
            m_GForm.Close()
            m_GForm.SECmd = Nothing
            m_GForm.Dispose()
            m_GForm = Nothing

        End If

        _IsDeactivated = False

    End Sub
    Private Sub Cmd_Idle(lCount As Integer, ByRef pbMore As Boolean) Handles m_SECommand.Idle

        ' When the host WindowState equals 1 the form is hidden. Otherwise it is raised only on
        ' idle calls where lCount is above zero.
        If Not _IsDeactivated Then

            If VALRETIATool.SEApplication.WindowState = 1 Then
                FormToTop(True) ' Hide FloatingForm

            Else
                If lCount > 0 Then FormToTop(False) ' FloatingForm to Front

            End If

        End If
    End Sub

End Class
