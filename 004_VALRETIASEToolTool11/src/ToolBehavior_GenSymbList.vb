Imports System.Windows
Imports System.Windows.Forms


''' <summary>
''' Steps run from TestCondition to Dialog or straight to GenSymbList. GenSymbList always returns
''' Abort, which ends the command after one pass.
''' </summary>
Friend Class ToolBehavior_GenSymbList
    Inherits StandardCommandBehavior

#Region "step definitions"

    Friend Enum CommandStepStates
        STEP_Idle
        STEP_TestCondition
        STEP_Dialog
        STEP_GenSymbList
    End Enum

    Public Overrides ReadOnly Property StepStatesType() As System.Type
        Get
            Return GetType(CommandStepStates)
        End Get
    End Property

#End Region

    Private _SEDraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument
    Private Property NameUngekennzOberflaechen() As String

    ''' <summary>
    ''' Empty until filled, either by the placeholder definitions when the user is asked or through
    ''' getPartInfos on the model path.
    ''' </summary>
    Private _Placeholders = New List(Of String)
    Private _DefaultSymbol = New SurfFinishSymb
    ''' <summary>
    ''' When True, drawing in GenSymbList happens only after the dialog is confirmed with OK.
    ''' </summary>
    Private _AskUser As Boolean = False

#Region "mandatory behaviour Methods"
    ''' <summary>
    ''' Only draft documents are accepted, and any other type returns Error. The form is flagged
    ''' hidden before ActivateDialog so it stays invisible until the Dialog step clears the flag.
    ''' </summary>
    Friend Overrides Function InitStep(ByVal SController As BehaviorHandler) As BehaviorHandler.StateResult


        SController.UserPrompt = ""
        ' add forms onto the dialog list in the controller
        If SController.CmdDefinition.DoDialog Then
            SController.Parent.Dialogs.Add(New SurfaceDialog())
        End If

        ' test if the conditions for this command are given
        If SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            _SEDraftDoc = SEApplication.ActiveDocument
            ' prevent display of the forms by the controller
            SController.FormHiddenBySteps = True
            SController.ActivateDialog(0)
            Return SController.SwitchState(BehaviorHandler.SwitchTransition.Next, 0)
        Else
            Return BehaviorHandler.StateResult.Error
        End If

    End Function

    Friend Overrides Function SwitchFunction(ByVal SController As BehaviorHandler, ByVal NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.StateResult

        Dim Res As BehaviorHandler.StateResult = BehaviorHandler.StateResult.Continue


        Select Case NewStep
            Case CommandStepStates.STEP_TestCondition
                'new code to replace the general symbol in case of model
                Dim errText As String = ""
                Dim UseModelBasedSymbolText As Boolean
                ' For a data source other than Model or Interactive, this step returns Continue
                ' without choosing a next step.
                If (ToolOptions.GlobalConfig.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model) Then

                    ' This command uses general data section
                    If ModulePart.IsModelLinkOK(CType(SEApplication.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument), ToolOptions.GlobalConfig, ToolNls, False, UseModelBasedSymbolText, errText) = False Then
                        ' model data could not be used as default specified
                        If ToolOptions.GlobalConfig.DataSourceStopAtModelError() = True Then
                            MsgBox(errText)
                            Return BehaviorHandler.StateResult.Abort
                        Else
                            ' Ask User
                            ' yet the dialog box is fed with the stuff which comes from useer input and place holders
                            _AskUser = True
                            _Placeholders = ToolOptions.GlobalConfig.ListPlaceholderDefinitions()
                            SwitchToStep = CommandStepStates.STEP_Dialog
                            Return BehaviorHandler.StateResult.Continue

                        End If
                    Else

                        ' model info could be used. get the symbol text
                        Dim symbolText As String = ""
                        If UseModelBasedSymbolText = False Then
                            If ModulePart.getPartInfos(_SEDraftDoc, ToolOptions.GlobalConfig, ToolNls, symbolText, _Placeholders, errText) = True Then
                                ' if something is found, try to convert to symbol
                                _DefaultSymbol.GetSymbolFromString(symbolText)
                                SwitchToStep = CommandStepStates.STEP_GenSymbList
                                Return BehaviorHandler.StateResult.Continue
                            Else
                                ' something went wrong
                                MsgBox(errText)
                                Return BehaviorHandler.StateResult.Abort
                            End If
                        Else
                            ' Ask User
                            ' yet the dialog box is fed with the stuff which comes from useer input and place holders
                            _AskUser = True
                            _Placeholders = ToolOptions.GlobalConfig.ListPlaceholderDefinitions()
                            SwitchToStep = CommandStepStates.STEP_Dialog
                            Return BehaviorHandler.StateResult.Continue

                        End If
                    End If

                Else
                    If ToolOptions.GlobalConfig.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Interactive Then
                        ' Ask User
                        ' yet the dialog box is fed with the stuff which comes from useer input and place holders
                        _AskUser = True
                        _Placeholders = ToolOptions.GlobalConfig.ListPlaceholderDefinitions()
                        SwitchToStep = CommandStepStates.STEP_Dialog
                        Return BehaviorHandler.StateResult.Continue

                    End If
                End If

            Case CommandStepStates.STEP_Dialog
                ' prepare next step, reactivate the dialog here
                SController.FormHiddenBySteps = False

            Case CommandStepStates.STEP_GenSymbList
                If _SEDraftDoc IsNot Nothing Then
                    If _AskUser Then
                        ' Relies on dialog 0 being the SurfaceDialog added in InitStep. A dialog
                        ' not closed with OK draws nothing.
                        If SController.Parent.ActiveDialog.DialogResult = DialogResult.OK Then
                            _DefaultSymbol = DirectCast(SController.Parent.ActiveDialog, SurfaceDialog).Symbol
                            'Draw Symbole Code
                            ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_SEDraftDoc, _DefaultSymbol, _Placeholders)
                        End If
                    Else
                        'Draw Symbole Code
                        ModuleDrawSymbols.DrawSymbolsOnActiveSheet(_SEDraftDoc, _DefaultSymbol, _Placeholders)
                    End If

                End If
                Return BehaviorHandler.StateResult.Abort


            Case CommandStepStates.STEP_Idle
                SController.UserPrompt = ""
        End Select

        Return Res
    End Function

    Friend Overrides Sub DeactivateEventFunction(ByVal SController As BehaviorHandler)

    End Sub

    ''' <summary>
    ''' Restores the prompt on the status bar after the command was deactivated.
    ''' </summary>
    Friend Overrides Sub ReactivateEventFunction(ByVal SController As BehaviorHandler)
        SetStatusBar(SEApplication, SController.UserPrompt)
    End Sub

    Friend Overrides Function MouseClickFunction(ByVal SController As BehaviorHandler, ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As BehaviorHandler.StateResult

        ' Clicks are ignored, and Continue keeps the command running.
        Return BehaviorHandler.StateResult.Continue

    End Function

#End Region

End Class
