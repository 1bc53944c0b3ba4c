''' <summary>
''' Base for per-command step behaviors. Subclasses supply the enum whose names become the step
''' list, and an InitStep that BehaviorHandler.DoInit calls once per start. The overridable hooks
''' default to a message box. SwitchFunction's default returns Continue so transitions still
''' proceed, while the mouse and key defaults return NotImplemented.
''' </summary>
MustInherit Class CommandBehavior
    Public MustOverride ReadOnly Property StepStatesType As System.Type
    Friend MustOverride Function InitStep(SController As BehaviorHandler) As BehaviorHandler.StateResult

    Protected Sub New()
    End Sub

    ' OPTIONAL FUNCTIONS
    Friend Overridable Sub ReactivateEventFunction(SController As BehaviorHandler)
        MsgBox("Reactivate function not implemented", MsgBoxStyle.OkOnly, "Surface Texture Summary")
    End Sub

    Friend Overridable Sub DeactivateEventFunction(SController As BehaviorHandler)
        MsgBox("Deactivate function not implemented", MsgBoxStyle.OkOnly, "Surface Texture Summary")
    End Sub

    Friend Overridable Function MouseClickFunction(SController As BehaviorHandler, sButton As Short, sShift As Short, dX As Double, dY As Double, dZ As Double, lKeyPointType As Integer, pGraphicDispatch As Object) As BehaviorHandler.StateResult
        MsgBox("Mouse click not implemented", MsgBoxStyle.OkOnly, "Surface Texture Summary")
        Return BehaviorHandler.StateResult.NotImplemented
    End Function

    Friend Overridable Function KeyPressFunction(SController As BehaviorHandler, ByRef KeyAscii As Short) As BehaviorHandler.StateResult
        MsgBox("Key press not implemented", MsgBoxStyle.OkOnly, "Surface Texture Summary")
        Return BehaviorHandler.StateResult.NotImplemented
    End Function

    ''' <summary>
    ''' SwitchToStep is ByRef: setting it above zero makes DoTransition run one extra switch to that
    ''' step, and leaving it at zero means no skip.
    ''' </summary>
    Friend Overridable Function SwitchFunction(SController As BehaviorHandler, NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult
        MsgBox("Switched to step " & NewStep & ", not implemented", MsgBoxStyle.OkOnly, "Surface Texture Summary")
        Return BehaviorHandler.StateResult.Continue
    End Function
End Class
