' Removes the tolerance table from the active draft sheet. On a sheet allowed for the table it
' deletes the table, drops the working attributes and refreshes the window; otherwise it only
' clears the attributes stored on the sheet. TerminateFunction releases the TolTabelle objects
' before the base teardown, as Command1Steps does.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports System.Windows.Forms

Friend Class Command2Steps
	Inherits CommandSteps
	' Löscht die Maßklassentabelle

	Friend Overrides Function InitFunctionSteps(ByVal TCInfo As CommandHandler) As CommandSteps.CommandStepsResult
		Dim MyResult As CommandSteps.CommandStepsResult
		MyResult = MyBase.InitFunctionSteps(TCInfo)

		If MyResult = CommandSteps.CommandStepsResult.ContinueCommand Then
			Dim ActWindow As SolidEdgeDraft_VALRETIA.SheetWindow
			' Non-draft documents are left untouched, and the base result is returned as is.
			If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
				TolTabelle.InitObjects(TCInfo)
				If TolTabelle.IsSheetAllowedForPMTable() Then
					' Toleranztabelle löschen
					TolTabelle.Delete_PasTab(TCInfo)
					' Verlieren des Handles
					TolTabelle.ClearWorkingPassTabAttributes()
					' Anzeige auffrischen, Crasht sonst
					Dim EX2 As Exception
					' A failed window refresh is ignored, so the delete still counts as done.
					Try
						ActWindow = VALRETIATool.SEApplication.ActiveWindow			' Fenster holen
						ActWindow.Update()
					Catch EX2
					End Try
				Else ' Platzhalter der Toleranztabelle löschen
					TolTabelle.ClearSheetPassTabAttributes()
				End If
				_StatusText = ""
				ToolBase.SetStatusBar(VALRETIATool.SEApplication, _StatusText)
			End If
		End If

		Return MyResult
	End Function

	Friend Overrides Sub TerminateFunction()
		_StatusText = ""
		ToolBase.SetStatusBar(VALRETIATool.SEApplication, _StatusText)
		' Standardizierte Terminate Funktion der Steps
		MyBase.DeactivateFunction()

		TolTabelle.ReleaseObjects()

		' Standardizierte Terminate Funktion der übergeordneten Klasse
		MyBase.TerminateFunction()
	End Sub

End Class
