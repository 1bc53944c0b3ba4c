Imports SolidEdgeFramework_VALRETIA

Partial Friend Class SECommand

    ''' <summary>
    ''' Hooks the events of the running Solid Edge command to the handlers: Activate, Deactivate and
    ''' Terminate always, Idle for a dialog command, KeyPress and the mouse click when the command asks
    ''' for them.
    ''' </summary>
    Private Sub AddAllHandlers(HasDialog As Boolean, DoMouseEvents As Boolean, DoKeyboardEvents As Boolean)
        AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
        AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        If HasDialog Then AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboardEvents Then AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        If DoMouseEvents Then
            _SEMouse = _SECommand.Mouse
            AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
        End If
    End Sub

    Private Sub RemoveAllHandlers(HasDialog As Boolean, DoMouseEvents As Boolean, DoKeyboardEvents As Boolean)
        RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
        RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        If HasDialog Then RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If DoKeyboardEvents Then RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        If DoMouseEvents AndAlso _SEMouse IsNot Nothing Then
            RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
            _SEMouse = Nothing
        End If
    End Sub

End Class
