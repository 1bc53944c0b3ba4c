''' <summary>
''' Runs a command as a small state machine over the names of an enum supplied by its
''' CommandBehavior, where index 0 is idle and higher indexes are active steps. DoInit picks the
''' behavior, falling back to StandardCommandBehavior, loads the step names and calls the behavior's
''' InitStep, which normally drives the first transition through SwitchState. SwitchState turns a
''' relative or absolute transition into a target index. DoTransition then calls the behavior's
''' SwitchFunction, records the new step, and shows, hides or terminates the parent command's forms
''' based on the result and the CommandDefinition flags. Reaching idle clears the active and
''' initialized flags, so the next DoInit starts over.
''' </summary>
Friend Class BehaviorHandler
    ''' <summary>
    ''' Index into the step-name list. 0 means idle in both the default enum and the standard
    ''' behavior, and DoTransition treats any value above 0 as an active step.
    ''' </summary>
    Private _CurrentState As Integer = DefaultCommandStepStates.STEP_Idle
    Private _StepType As Type
    Private _Parent As CommandHandler = Nothing
    Private _CmdDefinition As CommandDefinition = Nothing
    Private _ToolCmdBehavior As CommandBehavior = Nothing
    Private _StepStates As String()
    ''' <summary>
    ''' Set only when InitStep continues and leaves the state above idle. While false, each DoInit
    ''' call repeats the full init instead of just reactivating.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    Private _IsActive As Boolean = False
    Private _UserPrompt As String = ""
    ''' <summary>
    ''' When true, DoTransition hides forms after a successful step and ActivateDialog asks the
    ''' parent not to show the dialog. It is reset to false on init and whenever the command drops
    ''' to idle with dialogs enabled.
    ''' </summary>
    Private _FormHiddenBySteps As Boolean
    Private Sub New()
    End Sub
    ''' <summary>
    ''' The definition captured here is kept for the flag checks in DoTransition. DoInit may later
    ''' replace _Parent, but it takes the behavior from the new command's definition.
    ''' </summary>
    Friend Sub New(parent As VALRETIA.SETool.Tool11.CommandHandler)
        _Parent = parent
        _CmdDefinition = parent.CmdDefinition
    End Sub

    Friend Enum StateResult
        [Continue]
        Abort
        [Error]
        NotImplemented
    End Enum

    Friend Enum SwitchTransition
        Stay ' No change
        [Abort]      ' Exit command and reset to idle state
        [Next]       ' Next state in sequence
        Previous   ' Previous state in sequence
        Jump       ' Jump to given state
    End Enum

    Private Enum DefaultCommandStepStates
        STEP_Idle
        STEP_Active
    End Enum

    Friend ReadOnly Property Parent As CommandHandler
        Get
            Return _Parent
        End Get
    End Property

    Friend ReadOnly Property CmdDefinition As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property

    Friend ReadOnly Property ToolCommandBehavior As CommandBehavior
        Get
            Return _ToolCmdBehavior
        End Get
    End Property

    Friend ReadOnly Property IsActive As Boolean
        Get
            Return _IsActive
        End Get
    End Property

    Friend ReadOnly Property CurrentStep As Integer
        Get
            Return _CurrentState
        End Get
    End Property

    Friend ReadOnly Property CurrentStepName As String
        Get
            ' Valid only after DoInit has set the step type. Looks up the enum name for the
            ' current numeric value, e.g. 1 with the standard behavior gives "STEP_Active".
            Return [Enum].GetName(_StepType, _CurrentState)
        End Get
    End Property

    Friend ReadOnly Property StepName(StepIndex As Integer) As String
        Get
            ' Out-of-range indexes, including negatives, give "" instead of throwing. The list
            ' itself must already have been filled by DoInit.
            If StepIndex >= 0 And StepIndex < _StepStates.Count Then
                Return _StepStates(StepIndex)
            Else
                Return ""
            End If

        End Get
    End Property

    Friend Property UserPrompt As String
        Get
            ' e.g. ExtraPrompt "Step 2:" and prompt "Pick a face" give "Step 2: Pick a face".
            If ExtraPrompt = "" Then
                Return _UserPrompt
            Else
                Return ExtraPrompt + " " + _UserPrompt
            End If
        End Get
        Set(value As String)
            _UserPrompt = value
        End Set
    End Property
    Friend Property ExtraPrompt As String = ""

    ''' <summary>
    ''' This is the count of step names, one more than the highest index. With the standard two-step
    ''' enum it is 2.
    ''' </summary>
    Friend ReadOnly Property MaxStep As Integer
        Get
            Return _StepStates.Count
        End Get
    End Property

    Friend Property FormHiddenBySteps As Boolean
        Get
            Return _FormHiddenBySteps
        End Get
        Set(value As Boolean)
            _FormHiddenBySteps = value
        End Set
    End Property

    Friend Sub DoInit(CurrentCommand As CommandHandler)
        ' Do one-time init
        If Not _IsInitialized Then
            _Parent = CurrentCommand
            _ToolCmdBehavior = CurrentCommand.CmdDefinition.Behavior

            If _ToolCmdBehavior Is Nothing Then
                _ToolCmdBehavior = New StandardCommandBehavior
            End If

            _StepType = _ToolCmdBehavior.StepStatesType
            FillStepList(_StepType)

            ' Forms
            FormHiddenBySteps = False

            ' Activate State
            _IsActive = True

            ' _IsActive was set just before this call because DoTransition ignores transitions
            ' while inactive. InitStep usually calls SwitchState itself, so _CurrentState already
            ' reflects the first step when it returns. A Continue result that leaves the state
            ' idle keeps the handler uninitialized.
            If _ToolCmdBehavior.InitStep(Me) = StateResult.Continue Then
                ' New command started
                If _CurrentState > DefaultCommandStepStates.STEP_Idle Then
                    _IsActive = True ' Mark as reactivated
                    _IsInitialized = True
                End If
            Else
                ' Abort command
                _CurrentState = DefaultCommandStepStates.STEP_Idle
                _IsInitialized = False
                _IsActive = False
            End If
        Else
            ' Reactivate command
            _IsActive = True
        End If
    End Sub

    ''' <summary>
    ''' Previous from step 1 reaches 0 and aborts the command. Previous from idle gives -1, which
    ''' DoTransition ignores, returning Continue. NewState is used only by Jump.
    ''' </summary>
    Friend Function SwitchState(Transition As SwitchTransition, Optional NewState As Integer = 0) As StateResult
        ' Switch to given state
        ' Returns result of new state's init function
        Select Case Transition
            Case SwitchTransition.Stay
                Return DoTransition(_CurrentState)
            Case SwitchTransition.Abort
                Return DoTransition(DefaultCommandStepStates.STEP_Idle)
            Case SwitchTransition.Next
                ' Next past the last step becomes idle in DoTransition. e.g. Next from step 1 of a
                ' two-step enum targets 2, which is mapped to 0 and ends the command.
                Return DoTransition(_CurrentState + 1)
            Case SwitchTransition.Previous
                Return DoTransition(_CurrentState - 1)
            Case SwitchTransition.Jump
                Return DoTransition(NewState)
            Case Else
                ' error
                Return StateResult.Error
        End Select
    End Function

    Friend Sub ActivateDialog(DialogIndex As Integer)
        ' The parent is told to show the dialog unless the steps have hidden the forms.
        _Parent.ActivateDialog(DialogIndex, Not FormHiddenBySteps)
    End Sub
    Private Sub FillStepList(EnumType As Type)
        _StepStates = System.Enum.GetNames(EnumType)
    End Sub

    Private Function DoTransition(NewState As Integer) As StateResult
        ' Do state transition, if current state is not idle
        Dim Result As StateResult = StateResult.Continue

        ' Change to idle to abort command
        If NewState >= _StepStates.Count Then NewState = DefaultCommandStepStates.STEP_Idle

        ' While inactive nothing happens: the result stays Continue and the state is unchanged.
        ' Negative targets also fall through both branches.
        If _IsActive AndAlso NewState > DefaultCommandStepStates.STEP_Idle Then
            ' State transition
            Dim SkipState As Integer = 0
            ' SwitchFunction runs before _CurrentState changes, so the behavior can still read the
            ' old step through CurrentStep while preparing the new one.
            Result = _ToolCmdBehavior.SwitchFunction(Me, NewState, SkipState) ' Call switch function for new state
            _CurrentState = NewState ' Set new state

            ' Check for skip
            If Result = StateResult.Continue And SkipState > 0 Then
                ' Do another transition of new state
                NewState = SkipState
                ' Only one skip is followed. The SkipState written by this second call is not
                ' acted on, and this call's result replaces the first.
                Result = _ToolCmdBehavior.SwitchFunction(Me, NewState, SkipState)
                _CurrentState = NewState
            End If

            ' Forms are shown or hidden after every successful transition, including Stay.
            If Result = StateResult.Continue Then
                ' Activate command forms
                If _CmdDefinition.DoDialog Then
                    If FormHiddenBySteps Then
                        ' currently hidden
                        _Parent.FormSwitchDisplay(False)
                    Else
                        ' currently shown
                        _Parent.FormSwitchDisplay(True)
                    End If
                End If

            ElseIf Result = StateResult.Error Then
                ' Error during transition
                ' Deactivate command forms and reset state
                If _CmdDefinition.DoDialog Then
                    _Parent.FormSwitchDisplay(False)
                    FormHiddenBySteps = False
                End If

                ' With RunAndTerminate set, the parent's TerminateCommand is not called here on
                ' error or abort.
                If Not _CmdDefinition.RunAndTerminate Then
                    ' Terminate tool command
                    _Parent.TerminateCommand()
                End If

            ElseIf Result = StateResult.Abort Then
                ' Tool command aborted with transition
                ' Reset state
                If Not _CmdDefinition.RunAndTerminate Then
                    ' Terminate tool command
                    _Parent.TerminateCommand()
                End If
            End If

        ElseIf _IsActive AndAlso NewState = DefaultCommandStepStates.STEP_Idle Then
            ' Abort transition, error reported by init function
            If _CmdDefinition.DoDialog Then
                _Parent.FormSwitchDisplay(False)
                FormHiddenBySteps = False
            End If

            ' SwitchFunction for idle is called only if a step was active, so a behavior is not
            ' told to leave a step it never entered. Its result becomes the return value.
            If _CurrentState > DefaultCommandStepStates.STEP_Idle Then
                Dim IgnoreSkipStepHelper As Integer = 0
                ' Call switch function to abort transition after initialization
                ' Evaluate results?
                Result = _ToolCmdBehavior.SwitchFunction(Me, NewState, IgnoreSkipStepHelper)
                _CurrentState = DefaultCommandStepStates.STEP_Idle
            End If

            ' Clearing both flags makes the next DoInit a full restart rather than a reactivation.
            _IsActive = False
            _IsInitialized = False

        End If
        Return Result
    End Function

End Class
