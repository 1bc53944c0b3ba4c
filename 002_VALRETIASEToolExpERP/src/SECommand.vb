Imports SolidEdgeFramework_VALRETIA

Partial Friend Class SECommand


    Private _TCommandInfo As ExpERP.CommandInfo 'our own command infornation
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command ' The running Command
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse 'our Mouse replacement

    Private _IsStarted As Boolean = False ' stays true, if Command is started and not terminated
    Private _IsDeactivated As Boolean = False

    ''' <summary>
    ''' Access to the own command information
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property TCommandInfo() As CommandInfo
        Get
            Return _TCommandInfo
        End Get
    End Property


    Friend ReadOnly Property SEMouse() As Mouse
        Get
            Return _SEMouse
        End Get
    End Property

    Friend Property IsStarted() As Boolean
        Get
            Return _IsStarted
        End Get
        Set(ByVal value As Boolean)
            _IsStarted = value
        End Set
    End Property

    Friend Property IsDeactivated() As Boolean
        Get
            Return _IsDeactivated
        End Get
        Set(ByVal value As Boolean)
            _IsDeactivated = value
        End Set
    End Property

    ''' <summary>
    ''' StartCommand, create new Command in Solid Edge, prepare event handler
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function StartCommand(TCInfo As CommandInfo) As Boolean

        ' Returns before anything is stored, so the info of any earlier command stays in
        ' place.
        If TCInfo Is Nothing Then
            Return False ' Something went completely wrong
        End If

        ' Stored before the application check, so a False return for a missing application
        ' still leaves this info as the current one.
        _TCommandInfo = TCInfo

        MyOptions.ReadMyUserChanges() ' reload settings

        If SEApplication Is Nothing Then
            Return False ' don't start dialog
        End If

        ' Reset before the command is created, so its first activate event runs a fresh DoInit
        ' rather than the reactivate path.
        _IsDeactivated = False
        _IsStarted = True

        If _TCommandInfo.HasDialog Then ' we have a dialogbox command
            ' Dialog commands use the same creation mode as direct commands that do not run
            ' and terminate; only run-and-terminate without a dialog uses the other mode.
            _SECommand = SEApplication.CreateCommand(2)
            ' Handlers are attached before Start, so events raised while the command starts
            ' already reach this class.
            AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)

            _SECommand.Start()
        Else
            ' start direct command
            If _TCommandInfo.RunAndTerminate Then
                _SECommand = SEApplication.CreateCommand(1)
            Else
                _SECommand = SEApplication.CreateCommand(2)
            End If

            AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
            _SECommand.Start()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Clean up, if command is terminated, done when Terminatehandler is called
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TerminateCommand()

        ' Only call while a command is started: both the command info and the Solid Edge
        ' command are used without checks.
        If _TCommandInfo.HasDialog Then
            If Not _TCommandInfo.Dialogs(0) Is Nothing Then
                _TCommandInfo.Dialogs(0).Hide()
            End If
        Else
            If _TCommandInfo.RunAndTerminate Then
                'nothing
            End If
        End If

        _IsStarted = False
        ' Setting Done hands the end over to Solid Edge; the remaining cleanup lives in
        ' CmdTerminateHandler.
        _SECommand.Done = True

    End Sub


    'Dialog handlers
    Private Sub CmdActivateHandler()

        'what to do, when command gets focus 
        Try
            ' Run-and-terminate commands reinitialise on every activation; the others only on
            ' the first one, and after a deactivation they resume through
            ' DoReactivateFunction.
            If _TCommandInfo.RunAndTerminate Then
                ' run and terminate
                _TCommandInfo.ToolSteps.DoInit(_TCommandInfo)
            Else
                ' non-run and terminate
                If Not _IsDeactivated Then
                    _TCommandInfo.ToolSteps.DoInit(_TCommandInfo)
                    ' If the init left the controller inactive (still at step 0 or a result
                    ' other than Continue), the command is ended at once.
                    If Not _TCommandInfo.ToolSteps.IsActive Then
                        ' no State init out of something went wrong, so show dialog and finish Command
                        _SECommand.Done = True
                    End If
                Else
                    _TCommandInfo.ToolSteps.DoReactivateFunction()
                End If
            End If

            ' Cleared only after the steps above succeed, so an exception leaves the flag as
            ' it was.
            _IsDeactivated = False
        Catch ex As Exception
            ' Exceptions are shown to the user instead of being passed back into the Solid
            ' Edge event call.
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub CmdDeactivateHandler()
        'what to do, when command looses focus (Switch to other document or app
        _TCommandInfo.ToolSteps.DoDeactivateFunction()

        ' Read by the next activation and by the idle handler, which leaves the dialog alone
        ' while this is set.
        _IsDeactivated = True

    End Sub

    Private Sub CmdTerminateHandler()

        ' Aborting first lets the switch delegate see the last running step before handlers
        ' and references are dropped.
        _TCommandInfo.ToolSteps.SwitchState(CmdStepController.SwitchTransition.Abort)

        Try
            SetStatusBar(SEApplication, "")

            ' Errors here are swallowed so the settings below are still saved and the flags
            ' reset.
            RemoveAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
        Catch ex As Exception
        End Try

        'to have even less problems at restart...
        _SECommand = Nothing

        MyOptions.SaveMyUserChanges() ' save settings
        _IsDeactivated = False
        _IsStarted = False

    End Sub

    Private Sub CmdIdleHandler(lCount As Int32, ByRef pbMore As Boolean)
        If Not (_IsDeactivated) Then
            ' While the command is active, every idle call hides or shows the dialog depending
            ' on the application window state.
            If SEApplication.WindowState = 1 Then
                ' no dialog
                _TCommandInfo.DialogToTop(True)
            Else
                _TCommandInfo.DialogToTop(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any result other than Continue ends the command.
    ''' </summary>
    Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
        ' what to do, when Keypress, needs to be activated if DoKeyboardEvents in comminfo is active
        If _TCommandInfo.ToolSteps.DoStepKeyPress(KeyAscii) <> CmdStepController.StateResult.Continue Then
            'make sure, command is terminated
            _SECommand.Done = True
        End If

    End Sub

    Private Sub MouseClickHandler(sButton As Short, sShift As Short, dX As Double, dY As Double, dZ As Double, pWindowDispatch As Object, lKeyPointType As Integer, pGraphicDispatch As Object)

        ' A click handled with Abort or Error by the step delegate ends the command here.
        If _TCommandInfo.ToolSteps.DoStepMouseClick(sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch) <> CmdStepController.StateResult.Continue Then
            'make sure, command is terminated
            _SECommand.Done = True
        End If

    End Sub

End Class
