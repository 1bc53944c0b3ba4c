''' <summary>
''' Holds per-command configuration read by BehaviorHandler. A Behavior of Nothing makes DoInit fall
''' back to StandardCommandBehavior, DoDialog controls whether forms are shown or hidden on
''' transitions, and RunAndTerminate keeps DoTransition from calling TerminateCommand on abort or
''' error. The mouse and keyboard flags, dialog type list and floating flag are plain stored values
''' here.
''' </summary>
Class CommandDefinition
    Inherits ToolInterfaceInfo
    Private _CommandID As Integer = 0
    Private _Behavior As CommandBehavior
    ''' <summary>
    ''' Defaults to True, so unless a caller clears it, failed or aborted transitions leave
    ''' termination of the command to other code.
    ''' </summary>
    Private _RunAndTerminate As Boolean = True
    Private _DoMouseEvents As Boolean = False
    Private _DoKeyboardEvents As Boolean = False
    Private _DoDialog As Boolean = False
    ''' <summary>
    ''' Created at construction, so DialogTypes is not Nothing unless a caller assigns Nothing
    ''' through the setter.
    ''' </summary>
    Private _DialogTypes As New List(Of Type)
    Private _DialogFloating As Boolean = False

    ''' <summary>
    ''' The ID is fixed here and has no setter.
    ''' </summary>
    Friend Sub New(id As Integer)
        _CommandID = id
    End Sub

    Friend ReadOnly Property CommandID As Integer
        Get
            Return _CommandID
        End Get
    End Property

    Friend Property Behavior As CommandBehavior
        Get
            Return _Behavior
        End Get
        Set(value As CommandBehavior)
            _Behavior = value
        End Set
    End Property

    Friend Property RunAndTerminate As Boolean
        Get
            Return _RunAndTerminate
        End Get
        Set(value As Boolean)
            _RunAndTerminate = value
        End Set
    End Property

    Friend Property DoMouseEvents As Boolean
        Get
            Return _DoMouseEvents
        End Get
        Set(value As Boolean)
            _DoMouseEvents = value
        End Set
    End Property

    Friend Property DoKeyboardEvents As Boolean
        Get
            Return _DoKeyboardEvents
        End Get
        Set(value As Boolean)
            _DoKeyboardEvents = value
        End Set
    End Property

    Friend Property DoDialog As Boolean
        Get
            Return _DoDialog
        End Get
        Set(value As Boolean)
            _DoDialog = value
        End Set
    End Property

    Friend Property DialogTypes As List(Of Type)
        Get
            Return _DialogTypes
        End Get
        Set(value As List(Of Type))
            _DialogTypes = value
        End Set
    End Property

    Friend Property DialogFloating As Boolean
        Get
            Return _DialogFloating
        End Get
        Set(value As Boolean)
            _DialogFloating = value
        End Set
    End Property

End Class
