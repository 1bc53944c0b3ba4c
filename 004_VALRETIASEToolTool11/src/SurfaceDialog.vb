' Collects surface-texture settings from the hosted WPF control into a SurfFinishSymb, writes the
' control's options to the active draft sheet, and then advances the current command's behavior
' state. Form_Load localizes the captions, restores the saved window position and binds a
' LocalWPFOptions for the active sheet as the control's DataContext. OK builds the symbol and then
' saves to the sheet, while Abort only sets its result; both hide the form and switch state. The
' window position is written back to PrivateConfig.Form1Left/Form1Top whenever the form is hidden
' or closing.
Imports VALRETIA
Imports VALRETIATool
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeConstants_VALRETIA

Friend Class SurfaceDialog
    ''' <summary>
    ''' Before any OK this holds the empty instance from the field initializer; after OK it holds
    ''' the object GetStartSymbol built.
    ''' </summary>
    Friend ReadOnly Property Symbol() As SurfFinishSymb
        Get
            Return _Symbol
        End Get
    End Property
    Private _Symbol As New SurfFinishSymb

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim MyDraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument = Nothing
        Dim RC As Integer

        Me.Text = ToolNLS.GetNLString("Cmd3.CmdText", RC)
        ' A positive RC from the lookup selects the fixed English caption.
        If RC > 0 Then
            Me.Text = "Surface Texture Summary"
        End If
        Me.Text = ToolNLS.GetNLString("SurfaceDialog.DlgHeader", RC)
        btnOK.Text = ToolNLS.GetNLString("SurfaceDialog.BtnOK", RC)
        BtnAbort.Text = ToolNLS.GetNLString("SurfaceDialog.BtnAbort", RC)

        With ToolOptions
            SetFormMode(Me, SEApplication, False, MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
                .PrivateConfig.Form1Left, .PrivateConfig.Form1Top)
        End With
        MyDraftDoc = Nothing
        Dim MySheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        ' DataContext is set only when a draft document is active; otherwise it stays unset.
        If SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            MyDraftDoc = SEApplication.ActiveDocument
            MySheet = MyDraftDoc.ActiveSheet
            Dim Optns = New LocalWPFOptions(ToolOptions.GlobalConfig, ToolNls, MySheet)

            UcSurface1.DataContext = Optns
        End If

        ReleaseCOM(MySheet)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim MyWPFOptions As LocalWPFOptions
        Dim MyDraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument
        Dim MySheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing

        ' Set before Hide so that code reading DialogResult after the form hides sees OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        MyWPFOptions = CType(UcSurface1.DataContext, LocalWPFOptions)
        ' Runs before the sheet save, so Symbol is filled even if the save then fails.
        GetStartSymbol()
        ' Any exception while getting the sheet or saving is caught and ignored, so Hide and the
        ' state switch still run.
        Try
            MyDraftDoc = SEApplication.ActiveDocument
            MySheet = MyDraftDoc.ActiveSheet
            MyWPFOptions.SaveDataToSheet(MySheet)
            ReleaseCOM(MySheet)
        Catch ex As System.Exception
        End Try
        Me.Hide()
        ' OK and Abort both take the Next transition; only DialogResult tells them apart.
        MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)

    End Sub

    Private Sub BtnAbort_Click(sender As Object, e As EventArgs) Handles BtnAbort.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Hide()
        MyCommands.CurrentCommand.BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
    End Sub

    Private Sub SurfaceDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        With ToolOptions
            GetCurrentLocation(Me, MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
            .PrivateConfig.Form1Left, .PrivateConfig.Form1Top)
        End With

    End Sub

    ''' <summary>
    ''' The location is stored on hide as well as on closing, so the next Form_Load restores it.
    ''' </summary>
    Private Sub SurfaceDialog_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then
            If MyCommands.CurrentCommand.CmdDefinition.DoMouseEvents Then
            End If
        Else
            With ToolOptions
                GetCurrentLocation(Me, MyCommands.CurrentCommand.CmdDefinition.DialogFloating, _
                    .PrivateConfig.Form1Left, .PrivateConfig.Form1Top)
            End With
        End If

    End Sub


    Private Function GetStartSymbol()
        Dim myWpf As LocalWPFOptions = CType(UcSurface1.DataContext, LocalWPFOptions)

        Dim value As String = ""

        ' A fresh instance each call keeps values from an earlier OK from carrying over.
        _Symbol = New SurfFinishSymb
        'Surface texture
        If UcSurface1.comboSurfaceRoughness.SelectedItem IsNot Nothing Then
            ' Each "/" becomes a carriage return, so "A/B" is stored as "A", CR, "B".
            _Symbol.SamplingLength = UcSurface1.comboSurfaceRoughness.SelectedItem.Replace("/", vbCr)
        End If
        ' Typed combo text is used only when the selected item gave no value.
        If String.IsNullOrEmpty(_Symbol.SamplingLength) And Not String.IsNullOrEmpty(UcSurface1.comboSurfaceRoughness.Text) Then
            _Symbol.SamplingLength = UcSurface1.comboSurfaceRoughness.Text.Replace("/", vbCr)
        End If
        'Manufacturing Method
        If UcSurface1.comboProductionMethod.SelectedItem IsNot Nothing Then
            _Symbol.ProductionMethod = UcSurface1.comboProductionMethod.SelectedItem.Replace("/", vbCr)
        End If
        If String.IsNullOrEmpty(_Symbol.ProductionMethod) And Not String.IsNullOrEmpty(UcSurface1.comboProductionMethod.Text) Then
            _Symbol.ProductionMethod = UcSurface1.comboProductionMethod.Text.Replace("/", vbCr)
        End If
        ' True when the sampling length, the production method or both are non-empty.
        Dim Havemorevalues As Boolean = Not String.IsNullOrEmpty(_Symbol.SamplingLength) Or Not String.IsNullOrEmpty(_Symbol.ProductionMethod)
        ' Index 1 with a production method gives 4, and with both fields empty gives 1; any index
        ' other than 0, 1 or 2 leaves SurfaceFinishSymbol at its default.
        Select Case UcSurface1.comboSymbol.SelectedIndex
            Case 0
                If Havemorevalues Then
                    _Symbol.SurfaceFinishSymbol = CType(6, DimSurfTextureSymTypeConstants)
                Else
                    _Symbol.SurfaceFinishSymbol = CType(3, DimSurfTextureSymTypeConstants)
                End If
            Case 1
                If Havemorevalues Then
                    _Symbol.SurfaceFinishSymbol = CType(4, DimSurfTextureSymTypeConstants)
                Else
                    _Symbol.SurfaceFinishSymbol = CType(1, DimSurfTextureSymTypeConstants)
                End If
            Case 2
                If Havemorevalues Then
                    _Symbol.SurfaceFinishSymbol = CType(5, DimSurfTextureSymTypeConstants)
                Else
                    _Symbol.SurfaceFinishSymbol = CType(2, DimSurfTextureSymTypeConstants)
                End If
        End Select

        ' Returns the same object now stored in _Symbol and exposed by Symbol.
        GetStartSymbol = _Symbol
    End Function


End Class
