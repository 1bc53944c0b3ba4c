''' <summary>
''' Fallback two-step behavior, idle and active. InitStep moves Next from idle to active, so a
''' command starts active, and a further Next wraps to idle and ends it.
''' </summary>
Class StandardCommandBehavior
    Inherits CommandBehavior

    Public Overrides ReadOnly Property StepStatesType As Type
        Get
            Return GetType(CommandStepStates)
        End Get
    End Property

    Friend Overrides Function InitStep(SController As BehaviorHandler) As BehaviorHandler.StateResult
        ' Init. default behavior
        Return SController.SwitchState(BehaviorHandler.SwitchTransition.Next, CommandStepStates.STEP_Idle)
    End Function

    Private Enum CommandStepStates
        STEP_Idle
        STEP_Active
    End Enum

End Class
