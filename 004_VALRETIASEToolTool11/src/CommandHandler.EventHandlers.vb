Partial Friend Class CommandHandler

    ''' <summary>
    ''' Hooks the handlers of this class to the events of the Solid Edge command (and its mouse).
    ''' </summary>
    Private Sub AddAllHandlers(ByVal doDialog As Boolean, ByVal doMouse As Boolean, ByVal doKeyboard As Boolean)
        ' Activate, Deactivate, Terminate and Idle are always hooked. KeyPress is hooked only with
        ' doKeyboard, and MouseClick only with doMouse.
        AddHandler _SECommand.Activate, AddressOf CmdActivateHandler
        AddHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        AddHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        AddHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If doKeyboard Then
            AddHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        End If
        If doMouse Then
            ' The mouse is kept so RemoveAllHandlers can unhook the same object.
            _SEMouse = _SECommand.Mouse
            AddHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
        End If
    End Sub

    ''' <summary>
    ''' Needs the same flags as AddAllHandlers, so that exactly the hooked handlers are removed.
    ''' </summary>
    Private Sub RemoveAllHandlers(ByVal doDialog As Boolean, ByVal doMouse As Boolean, ByVal doKeyboard As Boolean)
        RemoveHandler _SECommand.Activate, AddressOf CmdActivateHandler
        RemoveHandler _SECommand.Deactivate, AddressOf CmdDeactivateHandler
        RemoveHandler _SECommand.Terminate, AddressOf CmdTerminateHandler
        RemoveHandler _SECommand.Idle, AddressOf CmdIdleHandler
        If doKeyboard Then
            RemoveHandler _SECommand.KeyPress, AddressOf CmdKeyPressHandler
        End If
        ' Unhooks only a mouse that was stored, then clears it, so a second call skips the mouse.
        If doMouse And _SEMouse IsNot Nothing Then
            RemoveHandler _SEMouse.MouseClick, AddressOf MouseClickHandler
            _SEMouse = Nothing
        End If
    End Sub

End Class
