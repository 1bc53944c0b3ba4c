''' <summary>
''' Attaches the command handler to the events of its Solid Edge command and detaches it again.
''' </summary>
Partial Friend Class CommandHandler

    ''' <summary>
    ''' Activate, Deactivate and Terminate always; Idle for a dialog, KeyPress for keyboard events and the
    ''' command's mouse for mouse events.
    ''' </summary>
    Friend Sub AddAllHandlers(ByVal DoDialog As Boolean, ByVal DoMouseEvents As Boolean, ByVal DoKeyboardEvents As Boolean)
        AddHandler _SECommand.Activate, AddressOf Cmd_Activate
        AddHandler _SECommand.Deactivate, AddressOf Cmd_Deactivate
        AddHandler _SECommand.Terminate, AddressOf Cmd_Terminate
        If DoDialog Then AddHandler _SECommand.Idle, AddressOf Cmd_Idle
        If DoKeyboardEvents Then AddHandler _SECommand.KeyPress, AddressOf Cmd_KeyPress
        If DoMouseEvents Then
            _SEMouse = _SECommand.Mouse
            AddHandler _SEMouse.MouseClick, AddressOf Mouse_MouseClick
        End If
    End Sub

    Friend Sub RemoveAllHandlers(ByVal DoDialog As Boolean, ByVal DoMouseEvents As Boolean, ByVal DoKeyboardEvents As Boolean)
        RemoveHandler _SECommand.Activate, AddressOf Cmd_Activate
        RemoveHandler _SECommand.Deactivate, AddressOf Cmd_Deactivate
        RemoveHandler _SECommand.Terminate, AddressOf Cmd_Terminate
        If DoDialog Then RemoveHandler _SECommand.Idle, AddressOf Cmd_Idle
        If DoKeyboardEvents Then RemoveHandler _SECommand.KeyPress, AddressOf Cmd_KeyPress
        If DoMouseEvents AndAlso _SEMouse IsNot Nothing Then
            RemoveHandler _SEMouse.MouseClick, AddressOf Mouse_MouseClick
            _SEMouse = Nothing
        End If
    End Sub

End Class
