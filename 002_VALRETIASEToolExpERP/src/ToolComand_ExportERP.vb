' Runs the export-to-ERP command step. When the step controller switches to a positive step, it
' checks that global preferences loaded, shows a status prompt and hands the active document to
' the model transfer. Assembly, part and sheet-metal documents go straight to TransferSEModel.
' Draft documents go through TransferSEDraft, which follows the model link of the first drawing
' view on the active sheet and transfers that model instead. TransferSEModel builds a parser from
' the transfer preferences, wraps the document as the top element and lets a TransferHandler write
' the output, reporting the outcome in message boxes.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports VALRETIA.Framework.Text
Imports VALRETIA.SETool.SEModelParse
Imports VALRETIA.SETool.Common

Friend Class ToolComand_ExportERP

    ''' <summary>
    ''' Gives the controller SwitchToStep as its switch callback, so each step change runs the
    ''' export logic below.
    ''' </summary>
    Public Shared Sub InitStepDelegates(StepController As CmdStepController)
        StepController.DelSwitchFunction = AddressOf SwitchToStep
    End Sub

    ''' <summary>
    ''' Returns Continue for step zero or below and Abort after any positive step, so one activation
    ''' performs one transfer and then ends. Document types not listed get the prompt text set but
    ''' no transfer.
    ''' </summary>
    Public Shared Function SwitchToStep(StepController As CmdStepController, NewStep As Integer, AddStatusMessage As String) As CmdStepController.StateResult
        Dim rc As Integer
        Dim RetVal As CmdStepController.StateResult
        RetVal = CmdStepController.StateResult.Continue
        If NewStep > 0 Then
            'user has pressed mouse-button or start with reg key
            If Not MyOptions.HasGlobalPrefs Then
                MsgBox(MyNls.GetNLString("Preferences.NoPreferenceFile", rc) & vbCrLf & MyOptions.GlobalPrefsError)
            Else
                StepController.UserPrompt = AddStatusMessage & MyNls.GetNLString("Parse.DoParse", rc)
                If SEApplication.ActiveDocumentType = DocumentTypeConstants.igAssemblyDocument Then
                    ToolBase.SetStatusBar(SEApplication, StepController.UserPrompt)
                    TransferSEModel(SEApplication.ActiveDocument)
                ElseIf SEApplication.ActiveDocumentType = DocumentTypeConstants.igPartDocument Then
                    ToolBase.SetStatusBar(SEApplication, StepController.UserPrompt)
                    TransferSEModel(SEApplication.ActiveDocument)
                ElseIf SEApplication.ActiveDocumentType = DocumentTypeConstants.igSheetMetalDocument Then
                    ToolBase.SetStatusBar(SEApplication, StepController.UserPrompt)
                    TransferSEModel(SEApplication.ActiveDocument)
                ElseIf SEApplication.ActiveDocumentType = DocumentTypeConstants.igDraftDocument Then
                    ToolBase.SetStatusBar(SEApplication, StepController.UserPrompt)
                    TransferSEDraft(SEApplication.ActiveDocument)
                End If
            End If

            ' Abort is returned even when preferences are missing or the transfer failed, because
            ' those errors were already shown to the user.
            RetVal = CmdStepController.StateResult.Abort
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Nothing is transferred when the parser rejects the transfer configuration; its error text is
    ''' then shown together with the global preferences file name.
    ''' </summary>
    Private Shared Sub TransferSEModel(Doc As SolidEdgeDocument)
        ' Locals is a shared member, so this assignment applies to every SEModelParser instance,
        ' not only the one created below.
        SEModelParser.Locals = MyNls
        Dim rc As Integer
        Dim TP As New SEModelParser(MyOptions.PrefsTransfer)
        TP.SkipNotToBOMElements = MyOptions.PrefsOutput.SkipElementsWithBOMExclude
        ' An empty ErrText means the parser accepted the transfer configuration.
        If TP.ErrText = "" Then
            'data object for output
            Dim Formatter As New OutputFormatter
            Dim TH As TransferHandler
            ' GetOccDocuments is shared on OccElementInfo, so it stays True for later uses as
            ' well.
            OccElementInfo.GetOccDocuments = True
            Dim ElInfo As OccElementInfo = Nothing
            Select Case Doc.Type
                Case DocumentTypeConstants.igAssemblyDocument
                    ElInfo = New OccElementInfo(CType(Doc, AssemblyDocument))
                Case DocumentTypeConstants.igPartDocument
                    ElInfo = New OccElementInfo(CType(Doc, PartDocument))
                Case DocumentTypeConstants.igSheetMetalDocument
                    ElInfo = New OccElementInfo(CType(Doc, SheetMetalDocument))
                ' Any other document type gets an empty info object; the resulting top element is
                ' checked for an Undefined model type below.
                Case Else
                    ElInfo = New OccElementInfo
            End Select
            TP.TopElement = New SETransferElement(ElInfo, TP.TConfig, TP.FormatProvider)
            ' An Undefined model type means the document could not be interpreted, so no handler
            ' runs and the parser's ErrText is shown instead.
            If CType(TP.TopElement, SETransferElement).ModelType <> SETransferElement.eSEModelType.Undefined Then
                TH = New TransferHandler
                If TH.DoTransfer(TP, MyOptions.PrefsOutput, Formatter) Then
                    If MyOptions.PrefsOutput.ShowReadyMessage Then
                        ' The ready message reports the top element ID, the total element count
                        ' and the number of unique assembly elements.
                        MsgBox(MyNls.GetNLString("Output.TransferOK", rc, TP.TopElement.ID, TP.ElementList.Count.ToString, TP.UniqueAsmElementList.Count.ToString))
                    End If
                Else
                    MsgBox(MyNls.GetNLString("Output.TransferError", rc, TH.ErrorText))
                End If
            Else
                MsgBox(MyNls.GetNLString("Output.ParserUndefinedTopElement", rc, TP.ErrText))
            End If
        Else
            MsgBox(MyNls.GetNLString("Preferences.Configuration", rc, MyOptions.GlobalPrefsFilename) & vbCrLf & TP.ErrText)
        End If
    End Sub

    ''' <summary>
    ''' Only the first drawing view on the active sheet is used; its model link supplies the
    ''' document that is transferred. The COM releases follow the Try block, so they also run after
    ''' a caught exception.
    ''' </summary>
    Private Shared Sub TransferSEDraft(Doc As DraftDocument)
        Dim rc As Integer
        Dim ds As Sheet = Nothing
        Dim dv As DrawingView
        Dim dvs As DrawingViews = Nothing
        Dim lk As ModelLink
        dv = Nothing
        lk = Nothing
        Try
            ds = Doc.ActiveSheet
            dvs = ds.DrawingViews
            If dvs.Count > 0 Then
                dv = dvs.Item(1)
                ' Reading ModelLink may throw for a view without a model; the exception is
                ' swallowed so lk stays Nothing and the no-model message appears.
                Try
                    lk = dv.ModelLink
                Catch ex As Exception
                End Try
                If Not (lk Is Nothing) Then
                    TransferSEModel(lk.ModelDocument)
                Else
                    MsgBox(MyNls.GetNLString("Parse.ErrNoModelInDraft", rc), vbExclamation + vbOKOnly, MyNls.GetNLString("VALRETIATool.ToolName", rc))
                End If
            Else
                MsgBox(MyNls.GetNLString("Parse.ErrNoViewInDraft", rc), vbExclamation + vbOKOnly, MyNls.GetNLString("VALRETIATool.ToolName", rc))
            End If
        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation + vbOKOnly, MyNls.GetNLString("VALRETIATool.ToolName", rc))
        End Try

        ' Released in reverse order of acquisition; any of these may still be Nothing if an
        ' earlier step failed.
        ToolBase.ReleaseCOM(lk)
        ToolBase.ReleaseCOM(dv)
        ToolBase.ReleaseCOM(dvs)
        ToolBase.ReleaseCOM(ds)
    End Sub
End Class
