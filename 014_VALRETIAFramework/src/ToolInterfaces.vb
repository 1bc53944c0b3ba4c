Imports System.Collections.ObjectModel

' The contract between the add-in (012) and each tool DLL. 012 tries the info object from the
' highest interface version down; the tool object must implement the IPBUTool of the same version.

Namespace VALRETIATool.VALRETIAToolInterfaces

    ''' <summary>
    ''' The version 1 and 2 info interfaces inherit this one and add no members, so they differ from
    ''' it only as types.
    ''' </summary>
    Public Interface IPBUToolInfo
        Function GetLanguage() As String
        Sub SetLanguage(ByVal Language As String)
        Function GetToolShortName() As String
        Function GetToolName() As String
        Function GetToolDescription() As String
        Function GetToolIndex() As Integer
        Function GetToolKey() As String
        Function GetToolSEVersion() As Integer
    End Interface

    Public Interface IPBUTool
        ''' <summary>
        ''' The application comes in ByRef and typed as Object, so the tool binds to it late and an
        ''' assignment inside the tool reaches the caller's variable.
        ''' </summary>
        Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean
        Function TerminateTool() As Boolean
        Function GetCommandCount() As Integer
        ''' <summary>
        ''' Each per-command member is keyed by a Short index, while GetCommandCount returns an
        ''' Integer.
        ''' </summary>
        Function GetCommandText(ByVal i As Short) As String
        Function GetCommandDescription(ByVal i As Short) As String
        Function GetCommandGroup(ByVal i As Short) As String
        Function GetCommandIconFile(ByVal i As Short) As String
        Function GetCommandStyle(ByVal i As Short) As Integer
        Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object)
        Function GetUpdatedUICommand(ByVal i As Short) As Integer
        Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer)
    End Interface

End Namespace

Namespace VALRETIATool.VALRETIAToolInterfaces1

    Public Interface IPBUToolInfo
        Inherits VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo
    End Interface

    ''' <summary>
    ''' Unlike version 2, this interface does not inherit the version 0 IPBUTool; it declares every
    ''' member again, so a version 1 tool is not a version 0 tool by type unless it implements that
    ''' interface too.
    ''' </summary>
    Public Interface IPBUTool
        Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean
        ''' <summary>
        ''' Takes the same language and application as InitializeTool plus a GlobalPath string.
        ''' </summary>
        Function InitializeToolEx(ByVal Language As String, ByRef SEApplication As Object, ByVal GlobalPath As String) As Boolean
        Function TerminateTool() As Boolean
        Function GetCommandCount() As Integer
        Function GetCommandText(ByVal i As Short) As String
        Function GetCommandDescription(ByVal i As Short) As String
        Function GetCommandStatusBar(ByVal i As Short) As String
        Function GetCommandGroup(ByVal i As Short) As String
        Function GetCommandIconFile(ByVal i As Short) As String
        Function GetCommandStyle(ByVal i As Short) As Integer
        Function GetHelpContext(ByVal i As Short) As Integer
        Function GetHelpFile(ByVal i As Short) As String
        Sub SetHelpFile(ByVal HelpFile As String)
        Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object)
        Function GetUpdatedUICommand(ByVal i As Short) As Integer
        Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer)
    End Interface

End Namespace

Namespace VALRETIATool.VALRETIAToolInterfaces2

    Public Interface IPBUToolInfo
        Inherits VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo
    End Interface

    ''' <summary>
    ''' Inherits version 1, so a version 2 tool carries all version 1 members and InitializeToolEx2.
    ''' </summary>
    Public Interface IPBUTool
        Inherits VALRETIATool.VALRETIAToolInterfaces1.IPBUTool
        ''' <summary>
        ''' Receives the add-in object, ByRef and as Object, where the earlier initializers receive
        ''' the application.
        ''' </summary>
        Function InitializeToolEx2(ByVal Language As String, ByRef SEAddin As Object, ByVal GlobalPath As String) As Boolean
    End Interface

End Namespace
