''' <summary>
''' Controls the steps (states) of a running command
''' </summary>
''' <remarks></remarks>
Friend Class CmdStepController

    ''' <summary>
    ''' Index of the running step. 0 is the idle step and any value above 0 is a working step. The
    ''' same number indexes _StepStates and is passed to Enum.GetName in CurrentStepName.
    ''' </summary>
    Private _CurrentState As Integer = 0
    Private _StepType As System.Type
    Private _parent As CommandInfo = Nothing
    ''' <summary>
    ''' Names of the step enum, filled by FillStepList. StepName and MaxStep treat a position in
    ''' this array as a step number. That agrees with CurrentStepName only while the enum values run
    ''' 0, 1, 2 … without gaps.
    ''' </summary>
    Private _StepStates() As String
    ''' <summary>
    ''' Set once DoInit has started the command. Cleared whenever a transition reaches step 0, so
    ''' the next DoInit runs the full initialization again instead of only reactivating.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' DoTransition changes nothing while this is False. Every SwitchState call then returns
    ''' Continue with the step unchanged.
    ''' </summary>
    Private _IsActive As Boolean = False
    Private _UserPrompt As String = ""
    ''' <summary>
    ''' Prefixed to UserPrompt and passed to the switch delegate. DoStepMouseClick and
    ''' DoStepKeyPress clear it before each input event.
    ''' </summary>
    Private _ExtraPrompt As String = ""
    ''' <summary>
    ''' Read by CommandInfo.DialogToTop. When False, a request to show the active dialog hides it
    ''' instead.
    ''' </summary>
    Private _ShowDialog As Boolean = False
    Private _InitFunction As InitStepDelegate
    Private _DelReactivateFunction As CommandEventDelegate
    Private _DelDeactivateFunction As CommandEventDelegate
    Private _DelMouseClickFunction As MouseClickDelegate
    Private _DelKeyPressFunction As KeyPressDelegate
    Private _DelSwitchFunction As SwitchStateDelegate

    Public Delegate Sub CommandEventDelegate(SController As CmdStepController)
    Public Delegate Function InitStepDelegate(SController As CmdStepController) As StateResult
    Public Delegate Function KeyPressDelegate(SController As CmdStepController, ByRef KeyAscii As Short) As StateResult
    Public Delegate Function MouseClickDelegate(SController As CmdStepController, sButton As Short, sShift As Short, dX As Double, dY As Double, dZ As Double, lKeyPointType As Integer, pGraphicDispatch As Object) As StateResult
    Public Delegate Function SwitchStateDelegate(SController As CmdStepController, NewStep As Integer, AddStatusMessage As String) As StateResult

    Private Enum DefaultCommandStepStates As Integer
        STEP_Idle = 0
        STEP_Active = 1
    End Enum

    Friend Enum StateResult As Integer
        [Continue] = 0
        Abort = 1
        [Error] = 2
    End Enum

    Friend Enum SwitchTransition As Integer
        Stay = 0
        Abort = 1
        [Next] = 2
        Previous = 3
        Jump = 4
    End Enum

    ''' <summary>
    ''' The default enum has two names, idle and active. One Next from DoInit reaches step 1, and a
    ''' further Next wraps to 0 and ends the command.
    ''' </summary>
    Public Sub New()
        _StepType = GetType(DefaultCommandStepStates)
        FillStepList(_StepType)
    End Sub

    Public Sub New(StepEnumType As System.Type)
        _StepType = StepEnumType
        FillStepList(StepEnumType)
    End Sub

    Friend ReadOnly Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
    End Property

    Friend ReadOnly Property CurrentStep() As Integer
        Get
            Return _CurrentState
        End Get
    End Property

    Friend ReadOnly Property CurrentStepName() As String
        Get
            Return [Enum].GetName(_StepType, _CurrentState)
        End Get
    End Property

    Default Friend ReadOnly Property StepName(StepIndex As Integer) As String
        Get
            ' Any index outside 0 to MaxStep - 1 gives an empty string instead of an exception.
            ' For example, -1 or 2 with the default enum both give "".
            If StepIndex >= 0 And StepIndex < _StepStates.Count() Then
                Return _StepStates(StepIndex)
            End If
            Return ""
        End Get
    End Property

    Friend ReadOnly Property Parent() As CommandInfo
        Get
            Return _parent
        End Get
    End Property

    Friend Property UserPrompt() As String
        Get
            ' With ExtraPrompt "Error" and a stored prompt "Pick point", the result is "Error Pick
            ' point". An empty ExtraPrompt returns the stored prompt alone.
            If ExtraPrompt = "" Then
                Return _UserPrompt
            End If
            Return ExtraPrompt & " " & _UserPrompt
        End Get
        Set(ByVal value As String)
            _UserPrompt = value
        End Set
    End Property

    Friend Property ExtraPrompt() As String
        Get
            Return _ExtraPrompt
        End Get
        Set(ByVal value As String)
            _ExtraPrompt = value
        End Set
    End Property

    Friend ReadOnly Property MaxStep() As Integer
        Get
            ' The count of enum names, one above the highest step index. For the default enum this
            ' is 2, so valid steps are 0 and 1.
            Return _StepStates.Count()
        End Get
    End Property

    Friend Property ShowDialog() As Boolean
        Get
            Return _ShowDialog
        End Get
        Set(ByVal value As Boolean)
            _ShowDialog = value
        End Set
    End Property

    Friend Property InitFunction() As InitStepDelegate
        Get
            Return _InitFunction
        End Get
        Set(ByVal value As InitStepDelegate)
            _InitFunction = value
        End Set
    End Property

    Friend Property DelReactivateFunction() As CommandEventDelegate
        Get
            Return _DelReactivateFunction
        End Get
        Set(ByVal value As CommandEventDelegate)
            _DelReactivateFunction = value
        End Set
    End Property

    Friend Property DelDeactivateFunction() As CommandEventDelegate
        Get
            Return _DelDeactivateFunction
        End Get
        Set(ByVal value As CommandEventDelegate)
            _DelDeactivateFunction = value
        End Set
    End Property

    Friend Property DelMouseClickFunction() As MouseClickDelegate
        Get
            Return _DelMouseClickFunction
        End Get
        Set(ByVal value As MouseClickDelegate)
            _DelMouseClickFunction = value
        End Set
    End Property

    Friend Property DelKeyPressFunction() As KeyPressDelegate
        Get
            Return _DelKeyPressFunction
        End Get
        Set(ByVal value As KeyPressDelegate)
            _DelKeyPressFunction = value
        End Set
    End Property

    Friend Property DelSwitchFunction() As SwitchStateDelegate
        Get
            Return _DelSwitchFunction
        End Get
        Set(ByVal value As SwitchStateDelegate)
            _DelSwitchFunction = value
        End Set
    End Property

    ''' <summary>
    ''' Initializes the steps, when the command gets active
    ''' </summary>
    ''' <param name="parentInfo"></param>
    ''' <remarks></remarks>
    Friend Sub DoInit(parentInfo As CommandInfo)
        ' Only the first call stores the parent. Every later dereference of _parent by
        ' transitions, deactivation and reactivation relies on this call having run.
        If Not _IsInitialized Then
            _parent = parentInfo
            ShowDialog = True
            If InitFunction IsNot Nothing Then
                ' Set before invoking the init delegate because DoTransition ignores transitions
                ' while inactive. A SwitchState call made inside the delegate must take effect.
                _IsActive = True
                _IsInitialized = InitFunction.Invoke(Me) = StateResult.Continue
                ' Initialization counts as started only if the delegate returned Continue and
                ' moved off step 0. Returning Continue while still on step 0 leaves the command
                ' inactive and uninitialized.
                If _CurrentState > 0 Then
                    _IsActive = _IsInitialized
                Else
                    _IsActive = False
                    _IsInitialized = False
                End If
                If Not _IsActive Then
                    _CurrentState = 0
                End If
            Else
                ' Without an init delegate the controller starts itself: from 0, Next moves to
                ' step 1. If the enum has a single name, 1 wraps to 0 and the command ends at
                ' once.
                _CurrentState = 0
                _IsInitialized = True
                _IsActive = True
                SwitchState(SwitchTransition.Next)
            End If
        Else
            ' A repeat call after a successful start only reactivates and keeps the current step.
            _IsActive = True
        End If
    End Sub

    Friend Function SwitchState(Transition As SwitchTransition, Optional NewState As Integer = 0) As StateResult
        ' Previous from step 0 yields -1, and a negative Jump target is passed on unchanged.
        ' DoTransition matches neither of its branches for negative numbers and returns Continue
        ' without changing anything.
        Select Case Transition
            Case SwitchTransition.Stay
                Return DoTransition(_CurrentState)
            Case SwitchTransition.Abort
                Return DoTransition(0)
            Case SwitchTransition.Next
                Return DoTransition(_CurrentState + 1)
            Case SwitchTransition.Previous
                Return DoTransition(_CurrentState - 1)
            Case SwitchTransition.Jump
                Return DoTransition(NewState)
        End Select
        Return StateResult.Continue
    End Function

    Private Function DoTransition(NewState As Integer) As StateResult
        Dim Result As StateResult = StateResult.Continue

        ' Targets past the last step wrap to 0, so Next from the final step takes the ending
        ' branch below.
        If NewState >= _StepStates.Count() Then
            NewState = 0
        End If

        If _IsActive AndAlso NewState > 0 Then
            If DelSwitchFunction IsNot Nothing Then
                ' The delegate gets the target step before _CurrentState changes, so CurrentStep
                ' still shows the old step during the call. The step is then updated whatever the
                ' delegate returns.
                Result = DelSwitchFunction.Invoke(Me, NewState, ExtraPrompt)
                _CurrentState = NewState
                ' Continue brings the dialog up, Error hides it, and Abort leaves it as it is.
                ' Error and Abort end the command through the parent objects only when
                ' RunAndTerminate is False.
                If Result = StateResult.Continue Then
                    If _parent.ActiveDialog IsNot Nothing Then
                        _parent.DialogToTop(False)
                    End If
                ElseIf Result = StateResult.Error Then
                    If _parent.ActiveDialog IsNot Nothing Then
                        _parent.DialogToTop(True)
                    End If
                    If Not _parent.RunAndTerminate Then
                        _parent.Parent.TerminateRunningCommand()
                    End If
                ElseIf Result = StateResult.Abort Then
                    If Not _parent.RunAndTerminate Then
                        _parent.Parent.CurrentCommand.TerminateCommand()
                    End If
                End If
            Else
                ' Without a switch delegate the transition only moves the index, and the dialog
                ' stays as it is.
                _CurrentState = NewState
            End If
        ElseIf _IsActive AndAlso NewState = 0 Then
            ' Reaching step 0 while active hides the dialog and re-arms ShowDialog so a later
            ' start shows it again.
            If _parent.ActiveDialog IsNot Nothing Then
                _parent.DialogToTop(True)
                ShowDialog = True
            End If
            ' The delegate gets a final call with step 0 only when leaving a working step, which
            ' gives it a chance to clean up. An already idle controller skips it.
            If _CurrentState > 0 Then
                If DelSwitchFunction IsNot Nothing Then
                    Result = DelSwitchFunction.Invoke(Me, NewState, ExtraPrompt)
                End If
                _CurrentState = 0
            End If
            _IsActive = False
            _IsInitialized = False
        End If

        ' Continue unless the delegate returned otherwise. An inactive controller always returns
        ' Continue here.
        Return Result
    End Function

    Friend Sub DoDeactivateFunction()
        ' Deactivation keeps the current step and _IsInitialized, so a following DoInit or
        ' DoReactivateFunction resumes where the command stopped.
        If _parent.ActiveDialog IsNot Nothing Then
            _parent.DialogToTop(True)
        End If
        If DelDeactivateFunction IsNot Nothing Then
            DelDeactivateFunction.Invoke(Me)
        End If
        _IsActive = False
    End Sub

    Friend Sub DoReactivateFunction()
        If _parent.ActiveDialog IsNot Nothing Then
            ' Shows the dialog again only when ShowDialog is True; otherwise DialogToTop hides it.
            _parent.DialogToTop(False)
        End If
        If DelReactivateFunction IsNot Nothing Then
            DelReactivateFunction.Invoke(Me)
        End If
        _IsActive = True
    End Sub

    Friend Function DoStepMouseClick(sButton As Short, sShift As Short, dX As Double, dY As Double, dZ As Double, lKeyPointType As Integer, pGraphicDispatch As Object) As StateResult
        ' Clearing first means an ExtraPrompt survives only until the next input event, unless the
        ' delegate sets it again.
        ExtraPrompt = ""
        If DelMouseClickFunction IsNot Nothing Then
            Return DelMouseClickFunction.Invoke(Me, sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch)
        End If
        Return StateResult.Continue
    End Function

    Friend Function DoStepKeyPress(ByRef KeyAscii As Short) As StateResult
        ExtraPrompt = ""
        If DelKeyPressFunction IsNot Nothing Then
            ' KeyAscii is passed on by reference, so the delegate can change or replace the key
            ' seen by the caller.
            Return DelKeyPressFunction.Invoke(Me, KeyAscii)
        End If
        Return StateResult.Continue
    End Function

    Private Sub FillStepList(EnumType As System.Type)
        ' Enum.GetNames orders names by value, so position i holds the name of value i when values
        ' are contiguous from 0.
        _StepStates = [Enum].GetNames(EnumType)
    End Sub

End Class
