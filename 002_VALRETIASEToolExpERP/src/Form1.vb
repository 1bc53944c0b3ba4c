' Runs as a small floating dialog for a command: on load it sets localized captions, lets the
' command's parent place the form, and copies the active draft document's name into the text box.
' OK and Cancel behave identically: each hands the form and the stored Left/Top configuration
' entries to the parent's GetCurrentLocation, hides the form and ends the running command. The
' form is hidden rather than closed, so a flag is cleared on each button and checked on the next
' show, which makes the document data be read again.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA

Partial Public Class Form1

    ''' <summary>
    ''' Must be set before the form loads, because Load, both buttons and FormClosing dereference it
    ''' and its Parent without a check.
    ''' </summary>
    Friend Property MyTCommandInfo As CommandInfo

    ''' <summary>
    ''' False means the text box may be stale; OK and Cancel clear it, and Load or VisibleChanged
    ''' set it after refilling.
    ''' </summary>
    Dim _FormDataLoaded As Boolean = False
    'Define the object for the wrapper of the document
    Dim DftDoc As DraftDocument

    Public Sub New()
        InitializeComponent()
        ' The handler is attached in code, once per instance, so every later show of the same
        ' hidden form passes through Form1_VisibleChanged.
        AddHandler Me.VisibleChanged, AddressOf Form1_VisibleChanged
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        _FormDataLoaded = False

        ' Called before Hide, while the form is still shown; the same call appears in Cancel and
        ' FormClosing.
        MyTCommandInfo.Parent.GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top)
        Me.Hide()
        MyTCommandInfo.Parent.TerminateRunningCommand()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        _FormDataLoaded = False

        MyTCommandInfo.Parent.GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top)
        Me.Hide()
        MyTCommandInfo.Parent.TerminateRunningCommand()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim nls As Integer
        Me.Text = VALRETIATool.MyNls.GetNLString("Cmd1.CmdText", nls)
        ' When GetNLString reports a positive nls, the looked-up caption is replaced by this fixed
        ' English text.
        If nls > 0 Then Me.Text = "Export ERP"

        Call InitForm()

        MyTCommandInfo.Parent.SetFormMode(Me, VALRETIATool.SEApplication, False, MyTCommandInfo.DialogFloating, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top)
        Call FillFormInfo()

        ' Set after the first fill, so a visibility change that follows Load does not read the
        ' document a second time.
        _FormDataLoaded = True
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        MyTCommandInfo.Parent.GetCurrentLocation(Me, MyTCommandInfo.DialogFloating, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Left, VALRETIATool.MyOptions.PrivateConfig.ToolForm1Top)
    End Sub


    Private Sub InitForm()
        Dim Nls As Integer

        BtnOK.Text = VALRETIATool.MyNls.GetNLString("Form1.ButtonOK", nls)
        BtnCancel.Text = VALRETIATool.MyNls.GetNLString("Form1.ButtonAbort", nls)
    End Sub

    Private Sub FillFormInfo()

        'Fill in data from DFT file

        If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            ' Reached only for draft documents; for any other document type DftDoc and the text
            ' box keep whatever the previous fill left in them.
            DftDoc = VALRETIATool.SEApplication.ActiveDocument
            TextBox.Text = DftDoc.Name
        End If

    End Sub

    ''' <summary>
    ''' Shown again after OK or Cancel: the active document may have changed, so its data is read again.
    ''' </summary>
    Private Sub Form1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.Visible And Not _FormDataLoaded Then
            Call FillFormInfo()
            _FormDataLoaded = True
        End If
    End Sub

    Private Sub Mouse_MouseClick(ByVal sButton As Short, _
            ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, _
            ByVal dZ As Double, ByVal pWindowDispatch As Object, _
            ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)

    End Sub
End Class
