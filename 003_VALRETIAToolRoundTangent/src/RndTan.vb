Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA

''' <summary>
''' The command "Intersection Point 2D": a Solid Edge command whose mouse clicks pick the two lines.
''' SE_Draw keeps the picks and draws the tangents; this class runs its steps in their order.
''' </summary>
Public Class RndTan

    Public Enum CommandStep
        STEP_START = 0
        STEP_FIRST_LINE = 1
        STEP_SECOND_LINE = 2
    End Enum

    ' Texte und Titel für die Meldungen in SE_Draw
    Public Shared gCmdNLS As VALRETIA.Framework.Text.NLS
    Public Shared gsLocalToolName As String = MY_NAME

    Private WithEvents m_SECommand As Command
    Private WithEvents m_Mouse As Mouse
    Private m_Application As Application
    Private m_Document As DraftDocument
    Private m_Step As CommandStep = CommandStep.STEP_START

    ''' <summary>
    ''' Resets the state of a former run before the environment is read and the highlight set is
    ''' made, because the reset releases both.
    ''' </summary>
    Public Sub StartCommand(ByVal SEApplication As Application, ByVal Document As DraftDocument)
        m_Application = SEApplication
        m_Document = Document

        Call GetSelectedObject(Nothing, CommandStep.STEP_START)
        Call InitEnvironment(m_Application)
        Call StartHighlight(m_Application, lHighlightColor)
        m_Step = CommandStep.STEP_FIRST_LINE

        m_SECommand = m_Application.CreateCommand(2)
        m_Mouse = m_SECommand.Mouse
        m_Mouse.WindowTypes = 1
        m_Mouse.LocateMode = 1
        SetStatusBar(m_Application, gCmdNLS.GetNLString("Cmd1.PromptLine1", 0))
        m_SECommand.Start()
    End Sub

    ''' <summary>
    ''' A pick that is refused keeps the step. The second pick draws and ends the command.
    ''' </summary>
    Private Sub Mouse_MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles m_Mouse.MouseClick
        If pGraphicDispatch Is Nothing Then Exit Sub
        If Not GetSelectedObject(pGraphicDispatch, m_Step) Then Exit Sub

        If m_Step = CommandStep.STEP_FIRST_LINE Then
            m_Step = CommandStep.STEP_SECOND_LINE
            SetStatusBar(m_Application, gCmdNLS.GetNLString("Cmd1.PromptLine2", 0))
        Else
            ' Linien in einer Ansicht liegen auf dem Blatt der Ansicht
            If SelectedLineMode = LineMode.LineOnSheet Then
                DrawTangents(m_Document, oDrawingSheet)
            Else
                DrawTangents(m_Document, oSelectedView.Sheet)
            End If
            m_SECommand.Done = True
        End If
    End Sub

    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate
        Call RestoreEnvironment(m_Application)
        Call ReleaseSEObjects()
        SetStatusBar(m_Application, "")
        m_Step = CommandStep.STEP_START
        m_Mouse = Nothing
        m_SECommand = Nothing
    End Sub

End Class
