''' <summary>
''' Runs the tool's command inside the host. StartCommand, which needs SEApplication set first,
''' creates and starts a host command whose Activate, Deactivate and Terminate events show, hide and
''' dispose the ModelsAndDrafts form. Cmd_Activate copies gTempId into gMyId so the tool recognises
''' its own run when the command finishes, and hands the command, application and NLS object to the
''' form, which is created once and reused until Terminate.
''' </summary>
Class ToolCommands

    Private m_SEAppl As SolidEdgeFramework_VALRETIA.Application
    Private m_NLS As VALRETIA.Framework.Text.NLS
    Private m_CommandID As Integer = -1
    Private WithEvents m_SECommand As SolidEdgeFramework_VALRETIA.Command
    Private m_Form As ModelsAndDrafts


    Public Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return m_SEAppl
        End Get
        Set(ByVal value As SolidEdgeFramework_VALRETIA.Application)
            m_SEAppl = value
        End Set
    End Property

    Public Property NLS() As VALRETIA.Framework.Text.NLS
        Get
            Return m_NLS
        End Get
        Set(ByVal value As VALRETIA.Framework.Text.NLS)
            m_NLS = value
        End Set
    End Property

    Public Sub StartCommand(ByVal CmdID As Integer)

        ' Without an application no command is created and m_CommandID becomes -1.
        If m_SEAppl Is Nothing Then
            'Assume we have been called incorrectly
            m_CommandID = -1
        Else
            'Create the command
            m_CommandID = CmdID
            m_SECommand = m_SEAppl.CreateCommand(2)
            m_SECommand.Start()

        End If
    End Sub
    Public Sub TerminateCommand()
        MyOptions.SaveMyUserChanges()
        If (m_SECommand IsNot Nothing) Then
            m_SECommand.Done = True
        End If
        ReleaseCOM(m_SECommand)
    End Sub

    Public Sub FormToTop(Hide As Boolean)
        If Not m_Form Is Nothing And MyOptions.Config.FormFloating Then
            If Hide Then
                m_Form.Hide()
            Else
                m_Form.Show()
                ' Switching TopMost on and off raises the form above other windows without keeping
                ' it pinned; this happens only for a floating form.
                m_Form.TopMost = True
                m_Form.TopMost = False
            End If
        End If
    End Sub
    Private Sub Cmd_Activate() Handles m_SECommand.Activate
        Try
            gMyId = gTempId
            If (m_Form Is Nothing) Then
                m_Form = New ModelsAndDrafts
            End If

            m_Form.SECmd = m_SECommand
            m_Form.SEAppl = m_SEAppl
            m_Form.MainNLS = m_NLS
            'now run the form
            m_Form.Show()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate
        m_Form.Hide()
    End Sub
    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate
        m_Form.Close()
        m_Form.MainNLS = Nothing
        m_Form.SECmd = Nothing
        m_Form.SEAppl = Nothing
        m_Form.Dispose()
        m_Form = Nothing
    End Sub

End Class
