' Prepares and tears down the tolerance table command on a draft sheet. InitFunctionSteps runs the
' base setup and optionally creates the dialog. It then fills StoredTabAttributes and
' DisplayedTabAttributes either from attributes already saved for the table or from defaults.
' TerminateFunction clears both, closes the dialog and releases the TolTabelle objects, so
' TolTabelle.InitObjects in the init step is paired with ReleaseObjects here.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports System.Windows.Forms

Friend Class Command1Steps
	Inherits CommandSteps

	''' <summary>
	''' Holds the attributes as last saved or as chosen from defaults; DisplayedTabAttributes is a
	''' separate instance built from the same preferences.
	''' </summary>
	Private _StoredTabAttributes As TolTableProperties
	Private _DisplayedTabAttributes As TolTableProperties

	Friend Property StoredTabAttributes() As TolTableProperties
		Get
			Return _StoredTabAttributes
		End Get
		Set(ByVal value As TolTableProperties)
			_StoredTabAttributes = value
		End Set
	End Property

	Friend Property DisplayedTabAttributes() As TolTableProperties
		Get
			Return _DisplayedTabAttributes
		End Get
		Set(ByVal value As TolTableProperties)
			_DisplayedTabAttributes = value
		End Set
	End Property

	Friend Overrides Function InitFunctionSteps(ByVal TCInfo As CommandHandler) As CommandSteps.CommandStepsResult
		Dim SaveLocation As TolTabelle.PasTabSaveLocation
		Dim MyResult As CommandSteps.CommandStepsResult
		Dim SavedPreferences As TolTablePreferences

		MyResult = MyBase.InitFunctionSteps(TCInfo)

		' A failed form construction is swallowed, so Dialog keeps whatever value it had before.
		If TCInfo.CmdDefinition.DoDialog Then
			Try
				TCInfo.Dialog = New frmMain()
			Catch EX As Exception
			End Try
		End If

		If MyResult = CommandSteps.CommandStepsResult.ContinueCommand Then
			' Documents that are not drafts skip all table setup but still return ContinueCommand.
			If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
				TolTabelle.InitObjects(TCInfo)
				If TolTabelle.IsSheetAllowedForPMTable() Then
					SavedPreferences = TolTabelle.GetSavedPassTabAttributes(SaveLocation)
					' With no saved table, defaults come from the global config when one was
					' loaded and otherwise from a new TolTablePreferences; only this path corrects
					' the column widths against the header texts and the row height.
					If SaveLocation = TolTabelle.PasTabSaveLocation.NotFound Then
						If VALRETIATool.ToolOptions.HasGlobalPrefs Then
							StoredTabAttributes = New TolTableProperties(VALRETIATool.ToolOptions.GlobalConfig)
						Else
							StoredTabAttributes = New TolTableProperties(New TolTablePreferences())
						End If
						DisplayedTabAttributes = New TolTableProperties(StoredTabAttributes.TablePreferences)
						TolTabelle.CorrectColWiths(DisplayedTabAttributes, TCInfo.SETable.HeaderTexts)
						TolTabelle.CorrectRowHeight(DisplayedTabAttributes)
					Else
						' When saved attributes are found, both instances start from them and the
						' area of the table already on the active sheet is read; any failure there
						' is ignored, and the sheet handle is released in Finally.
						StoredTabAttributes = New TolTableProperties(SavedPreferences)
						DisplayedTabAttributes = New TolTableProperties(SavedPreferences)
						Dim ActDocument As SolidEdgeDraft_VALRETIA.DraftDocument = Nothing
						Dim ActSheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing
						Try
							ActDocument = VALRETIATool.SEApplication.ActiveDocument
							ActSheet = ActDocument.ActiveSheet
							TCInfo.SETable.GetExistingTableArea(ActSheet)
						Catch EX As Exception
						Finally
							ToolBase.ReleaseCOM(ActSheet)
						End Try
					End If
				Else
					MsgBox("BG Sheet not allowed")
					Return CommandSteps.CommandStepsResult.AbortCommand
				End If
			End If
			Return CommandSteps.CommandStepsResult.ContinueCommand
		End If

		Return MyResult
	End Function

	Friend Overrides Sub TerminateFunction()
		_StatusText = ""
		ToolBase.SetStatusBar(VALRETIATool.SEApplication, _StatusText)
		StoredTabAttributes = Nothing
		DisplayedTabAttributes = Nothing
		MyBase.DeactivateFunction()

		' The dialog is detached from its parent and two idle cycles run before it is closed and
		' disposed; TolTabelle objects are released after that, and the base TerminateFunction
		' runs last.
		If CurrentCommand.CmdDefinition.DoDialog Then
			ToolBase.RemoveFormFromParent(CurrentCommand.Dialog)
			VALRETIATool.SEApplication.DoIdle()
			VALRETIATool.SEApplication.DoIdle()
			CType(CurrentCommand.Dialog, frmMain).Close()
			CType(CurrentCommand.Dialog, frmMain).Dispose()
			CurrentCommand.Dialog = Nothing
		End If

		TolTabelle.ReleaseObjects()

		MyBase.TerminateFunction()
	End Sub

End Class
