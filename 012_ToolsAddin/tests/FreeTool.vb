Imports System.Collections.ObjectModel
Imports VALRETIATool.VALRETIAToolInterfaces1

' A free tool (index 0, needs no licence) that the tests put into the add-in's Tools folder, so that the
' add-in's ribbon, command and UI-update paths run end to end. It records what the add-in asks of it.
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo
    ''' <summary>
    ''' Starts as de-DE, the language the connect test expects in the init record.
    ''' </summary>
    Private _lang As String = "de-DE"
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        Return _lang
    End Function
    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        _lang = Language
    End Sub
    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return "FreeTl"
    End Function
    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return "Free test tool"
    End Function
    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return "Free test tool"
    End Function
    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        ' Index 0 together with GetToolSEVersion returning 0 describes the free test tool to the
        ' add-in.
        Return 0
    End Function
    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return "{6B1E2C4D-0000-4000-8000-000000000001}"
    End Function
    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return 0
    End Function
End Class

''' <summary>
''' The tool implementation the add-in loads from the copied assembly; its shared state is what the
''' tests read.
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool
    ''' <summary>
    ''' Shared, so the tests can read it without holding the instance the add-in creates. It is
    ''' cleared in each test constructor.
    ''' </summary>
    Public Shared ReadOnly Calls As New List(Of String)
    ''' <summary>
    ''' Returned by GetCommandText. Changing it between UI polls is how a test provokes a
    ''' changed-text report.
    ''' </summary>
    Public Shared Caption As String = "Run"

    Public Function InitializeTool(Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        ' Records nothing and returns False; the tests expect the init record from
        ' InitializeToolEx, which also receives the global path.
        Return False
    End Function
    Public Function InitializeToolEx(Language As String, ByRef SEApplication As Object, GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        ' TypeName gives the run-time type name of the application object, for example
        ' "Application".
        Calls.Add("init " & Language & " " & TypeName(SEApplication))
        Return True
    End Function
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        Calls.Add("terminate")
        Return True
    End Function
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        Return 1
    End Function
    Public Function GetCommandText(i As Short) As String Implements IPBUTool.GetCommandText
        Return Caption
    End Function
    Public Function GetCommandDescription(i As Short) As String Implements IPBUTool.GetCommandDescription
        Return "Runs the test"
    End Function
    Public Function GetCommandStatusBar(i As Short) As String Implements IPBUTool.GetCommandStatusBar
        Return "Runs the test now"
    End Function
    Public Function GetCommandGroup(i As Short) As String Implements IPBUTool.GetCommandGroup
        Return "Tests"
    End Function
    Public Function GetCommandIconFile(i As Short) As String Implements IPBUTool.GetCommandIconFile
        Return ""
    End Function
    Public Function GetCommandStyle(i As Short) As Integer Implements IPBUTool.GetCommandStyle
        Return 3
    End Function
    Public Function GetHelpContext(i As Short) As Integer Implements IPBUTool.GetHelpContext
        Return 0
    End Function
    Public Function GetHelpFile(i As Short) As String Implements IPBUTool.GetHelpFile
        Return ""
    End Function
    Public Sub SetHelpFile(HelpFile As String) Implements IPBUTool.SetHelpFile
    End Sub
    Public Sub StartCommand(CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        ' Casts the document to SolidEdgeDocument to read its name; any other object makes the
        ' cast throw.
        Calls.Add("start " & CmdIndex & " " & CType(SEDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument).Name)
    End Sub
    Public Function GetUpdatedUICommand(i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        ' Always 1, the enabled flags the UI-update test expects before the caption changes.
        Return 1
    End Function
    Public Function GetEnvironmentCommands(EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        ' Command 0 is offered only to the environment with this CATID, which the tests see in
        ' Part; Nothing is returned for every other environment.
        Return If(EnvCatid = "{26618396-09d6-11d1-ba07-080036230602}", New Collection(Of Integer) From {0}, Nothing)
    End Function
End Class
