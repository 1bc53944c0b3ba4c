#Region "CommandHandler"
Partial Friend Class CommandHandler

    ''' <summary>
    ''' Stays zero until StartCommand copies the ID from a non-null definition.
    ''' </summary>
    Private _CommandID As Integer = 0

    Private _Parent As ToolCommands
    Private _CmdDefinition As CommandDefinition
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse

    Private _Dialog As Form

    Private _SETableObject As SE_Table

#Region "Properties"

    ''' <summary>
    ''' Hidden so that every handler is created with a ToolCommands parent.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Sub New(ByVal parent As ToolCommands)
        _Parent = parent
    End Sub

    Friend ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property

    Friend ReadOnly Property Parent() As ToolCommands
        Get
            Return _Parent
        End Get
    End Property

    Friend ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property

    Friend Property Dialog() As Form
        Get
            Return _Dialog
        End Get
        Set(ByVal value As Form)
            _Dialog = value
        End Set
    End Property

    Friend ReadOnly Property SEMouse() As SolidEdgeFramework_VALRETIA.Mouse
        Get
            Return _SEMouse
        End Get
    End Property

    Friend Property IsStarted() As Boolean = False
    Friend Property IsDeactivated() As Boolean = False
#End Region

#Region "Command Starter"

    'Anfang und Ende
    Public Property SETable() As SE_Table
        Get
            Return _SETableObject
        End Get
        Set(ByVal value As SE_Table)
            _SETableObject = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False and leaves IsStarted False when the definition is Nothing or no
    ''' application is available, so ToolCommands.CurrentCommand then reports no running
    ''' command.
    ''' </summary>
    Public Function StartCommand(ByVal TCInfo As CommandDefinition) As Boolean

        'Starter Ist für alle Comands identisch
        Dim IsSuccess As Boolean = False

        ' Nothing is rejected before any field changes, so the ID and definition of the
        ' handler stay as they were.
        If TCInfo Is Nothing Then
            Return IsSuccess
        Else
            _CommandID = TCInfo.CommandID
            _CmdDefinition = TCInfo
        End If

        'UserOptionen lesen (nicht verpflichtend)
        VALRETIATool.ToolOptions.ReadMyUserChanges()

        If VALRETIATool.SEApplication Is Nothing Then

        Else
            'alles OK, einfügen des commands kann erfolgen
            _IsDeactivated = False
            ' _IsDeactivated is cleared before Start so that the first activation goes through
            ' InitFunctionSteps instead of ReactivateFunction.
            _IsStarted = True

            If _CmdDefinition.DoDialog Then

                ' Dialog commands always use command type 2, whatever RunAndTerminate says.
                _SECommand = VALRETIATool.SEApplication.CreateCommand(2)
                'es müssen transient verwendete commands übergeben werden
                AddAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
                ' Start comes after AddAllHandlers so that no event from the started command
                ' is missed.
                DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Start()

            Else
                'Abarbeitung wird im Start der VB-Anwendung gestartet
                'kein Command möglich
                If _CmdDefinition.RunAndTerminate Then
                    'CommandType is determined by Application
                    _SECommand = VALRETIATool.SEApplication.CreateCommand(1)

                Else
                    _SECommand = VALRETIATool.SEApplication.CreateCommand(2)
                End If

                AddAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)

                DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Start()

            End If

            ' Only the branch with an application reports success.
            IsSuccess = True
        End If


        Return IsSuccess

    End Function

    Public Sub TerminateCommand()

        If _CmdDefinition.DoDialog Then
            If _CmdDefinition.DoDialog Then
                Me.Dialog.Hide()
            End If
        Else
            If _CmdDefinition.RunAndTerminate Then
                'Abarbeitung steht bereits
            Else

            End If
        End If

        ' IsStarted is cleared before Done is set, so ToolCommands.CurrentCommand already
        ' returns Nothing while the command winds down.
        _IsStarted = False
        'gute Gelegenheit um die Optiosn zu sichern
        VALRETIATool.ToolOptions.SaveMyUserChanges()

        DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True

    End Sub

    ''' <summary>
    ''' Acts only when a dialog exists, the definition is floating, the steps have not hidden
    ''' the form and the command is not deactivated; otherwise the dialog keeps its state.
    ''' </summary>
    Public Sub FormToTop(ByVal Hide As Boolean)
        'When a user is intensively working in Solid Edge, the dialogue will always be in the background. A hanlde may be added, 
        'which places the dialogue at the center of a screen in an idle phase.
        'Using the mouse, the dialogue may be placed at a comfortable position for the user

        'sollen alle Formulare in den Vordergrund?
        If Not Me.Dialog Is Nothing And _CmdDefinition.DialogFloating AndAlso Not (_CmdDefinition.ToolSteps.FormHiddenBySteps Or _IsDeactivated) Then

            If Hide Then
                Me.Dialog.Hide()
            Else
                Me.Dialog.Show()
                ' Setting TopMost and clearing it at once lifts the dialog to the front
                ' without keeping it above other windows.
                Me.Dialog.TopMost = True
                Me.Dialog.TopMost = False
            End If

        End If
    End Sub

#End Region

#Region "Command Events"

    ''' <summary>
    ''' On an exception the message is shown and _IsDeactivated keeps its old value, because the
    ''' reset sits inside the Try. Run-and-terminate commands rerun InitFunctionSteps on every
    ''' activation, even after a deactivation, and that result is not checked.
    ''' </summary>
    Private Sub Cmd_Activate()
        'Wenn die Funktionen über einen StartCommand aktiv gemacht wurde oder aus einer anderen Funktion

        Try

            If _CmdDefinition.DoDialog Then

                ' True only after Cmd_Deactivate, so the steps are already initialised and
                ' need reactivation only.
                If _IsDeactivated Then
                    'Formular wurde bereits aktiviert
                    _CmdDefinition.ToolSteps.ReactivateFunction()

                Else
                    'Formular Aktivieren
                    If _CmdDefinition.ToolSteps.InitFunctionSteps(Me) = LanreBex.CommandSteps.CommandStepsResult.AbortCommand Then
                        ' An aborting init ends the command before the dialog is ever shown.
                        DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
                    Else
                        If _CmdDefinition.DoDialog And Not Me.Dialog Is Nothing Then
                            Me.Dialog.Show()
                        End If
                    End If
                End If

            Else
                'Kein Dalog
                'eine neue Generation des Kommandos beginnen

                If _CmdDefinition.RunAndTerminate Then
                    'initFuctionTakes
                    _CmdDefinition.ToolSteps.InitFunctionSteps(Me)

                Else
                    'soll im Hintergrund eine Abarbeitung erfolgen (Zeichnungsdurchgang
                    If _IsDeactivated Then

                        _CmdDefinition.ToolSteps.ReactivateFunction()

                    Else
                        If _CmdDefinition.ToolSteps.InitFunctionSteps(Me) = LanreBex.CommandSteps.CommandStepsResult.AbortCommand Then
                            DirectCast(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
                        End If

                    End If
                End If
            End If

            ' Reached after either branch, so the next Cmd_Idle may move the form again.
            _IsDeactivated = False

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' While the flag is True, Cmd_Idle leaves the form alone and the next activation
    ''' reactivates instead of initialising.
    ''' </summary>
    Private Sub Cmd_Deactivate()

        _CmdDefinition.ToolSteps.DeactivateFunction()
        _IsDeactivated = True

    End Sub

    ''' <summary>
    ''' TerminateFunction runs outside the Try, so its errors propagate; failures in the cleanup
    ''' after it are ignored. The flags are reset last so that a new start begins fresh.
    ''' </summary>
    Private Sub Cmd_Terminate()

        _CmdDefinition.ToolSteps.TerminateFunction()

        Try
            If _CmdDefinition.DoDialog Then
                If Not Dialog Is Nothing Then Dialog.Hide()
            End If

            SetStatusBar(VALRETIATool.SEApplication, "")
            'alle handler und Eventes entfernen
            RemoveAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
        Catch ex As Exception

        End Try

        _SECommand = Nothing
        'gute Gelegenheit um die Optiosn zu sichern
        VALRETIATool.ToolOptions.SaveMyUserChanges()

        _IsDeactivated = False
        _IsStarted = False


    End Sub

    ''' <summary>
    ''' Runs on every idle call, so the show and raise in FormToTop repeat for as long as the
    ''' command is active.
    ''' </summary>
    Private Sub Cmd_Idle(ByVal lCount As Integer, ByRef pbMore As Boolean)

        If _IsDeactivated Then
        ElseIf VALRETIATool.SEApplication.WindowState = 1 Then
            'Minimiert, Form unterzeug packen
            FormToTop(True)
        Else
            'Form soll nach Vorne, außer der Workflow hat das Form explizit ausgeblendet

            FormToTop(False)
        End If

    End Sub

    Private Sub Cmd_KeyPress(ByRef KeyAscii As Short)
        Diagnostics.Debug.Print("objCmd_KeyPress")

        ' The result is ignored here, unlike the mouse click, so a key press never ends the
        ' command.
        _CmdDefinition.ToolSteps.DoStepKeyPress(KeyAscii)

    End Sub

    Private Sub Mouse_MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)

        ' An abort from a click goes through TerminateCommand, which hides a dialog, saves the
        ' options and sets Done.
        If _CmdDefinition.ToolSteps.DoStepMouseClick(sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch) = LanreBex.CommandSteps.CommandStepsResult.AbortCommand Then
            'last mouse push has abort for the command
            TerminateCommand()
        End If

    End Sub

#End Region

End Class
#End Region

#Region "CommandStepRoutines"
''' <summary>
''' Base for the per-command steps. InitFunctionSteps sets _CurrentCommand and TerminateFunction
''' clears it; DeactivateFunction and ReactivateFunction dereference it, so they need an earlier
''' init.
''' </summary>
Friend MustInherit Class CommandSteps
    Friend Enum CommandStepStates
        STEP_Idle = 0
    End Enum

    Friend Enum CommandStepsResult
        ''' <summary>
        ''' AbortCommand is the default value of the enum, so an override that returns without a
        ''' value aborts the command.
        ''' </summary>
        AbortCommand = 0
        ContinueCommand = 1
    End Enum

    Private _CurrentStep As Integer = 0
    Private _CurrentCommand As CommandHandler = Nothing

    Protected _StatusText As String = ""

    Private _MaxStep As Integer = 0
    Private _FormHiddenBySteps As Boolean


    Friend ReadOnly Property CommandStep() As Integer
        Get
            Return _CurrentStep
        End Get
    End Property

    Friend ReadOnly Property CurrentCommand() As CommandHandler
        Get
            Return _CurrentCommand
        End Get
    End Property

    Friend Property MaxStep() As Integer
        Get
            Return _MaxStep
        End Get
        Set(ByVal value As Integer)
            _MaxStep = value
        End Set
    End Property

    Friend Property FormHiddenBySteps() As Boolean
        Get
            Return _FormHiddenBySteps
        End Get
        Set(ByVal value As Boolean)
            _FormHiddenBySteps = value
        End Set
    End Property
#Region "GeneralFunctionSettings"

    ''' <summary>
    ''' Overrides must call this first, since the other base members use _CurrentCommand.
    ''' </summary>
    Friend Overridable Function InitFunctionSteps(ByVal CurrentCommand As CommandHandler) As CommandStepsResult
        'basic initialisation for the current form 
        _CurrentCommand = CurrentCommand

        Return CommandStepsResult.ContinueCommand

    End Function

    ''' <summary>
    ''' Errors from Hide are swallowed, including a Dialog that is Nothing.
    ''' </summary>
    Friend Overridable Sub DeactivateFunction()
        'The Idle process within the Idle section does a reactivation and deactivation
        If _CurrentCommand.CmdDefinition.DoDialog Then
            Try
                _CurrentCommand.Dialog.Hide()
            Catch ex As Exception

            End Try
        End If
    End Sub

    Friend Overridable Sub ReactivateFunction()

        If _CurrentCommand.CmdDefinition.DoDialog Then
            Try
                _CurrentCommand.Dialog.Show()
            Catch ex As Exception

            End Try
        End If

    End Sub

    Friend Overridable Sub TerminateFunction()

        _CurrentCommand = Nothing

    End Sub


#End Region

#Region "FunctionStepAdaption"

    ''' <summary>
    ''' Steps outside 0..MaxStep fall back to 0 (STEP_Idle). Example: with MaxStep 3, SetStep(3)
    ''' gives 3 and SetStep(5) gives 0.
    ''' </summary>
    Friend Overridable Function SetStep(ByVal NewStep As Integer, ByVal AddStatusMessage As String) As CommandStepsResult
        'Nimm den Steps auf, der nächstliegende aus der Liste
        If NewStep >= 0 And NewStep <= _MaxStep Then
            _CurrentStep = NewStep
        Else
            _CurrentStep = CommandStepStates.STEP_Idle
        End If

        Return CommandStepsResult.ContinueCommand
    End Function

#End Region

#Region "Events"
    ''' <summary>
    ''' The defaults continue, so a command without overrides never aborts on input.
    ''' </summary>
    Friend Overridable Function DoStepMouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As CommandStepsResult
        'no events are expected by main class. Can be overwritten
        Return CommandStepsResult.ContinueCommand
    End Function

    Friend Overridable Function DoStepKeyPress(ByVal KeyAscii As Short) As CommandStepsResult
        'no events are expected by main class. Can be overwritten
        Return CommandStepsResult.ContinueCommand
    End Function


#End Region

End Class


#End Region
