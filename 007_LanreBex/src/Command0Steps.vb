''' <summary>
''' Steps of the RefreshTable command.
''' </summary>
Friend Class Command0Steps
    Inherits CommandSteps
    'namespace /steps: Each command may take a list of different steps to 
    'complete the application: Eachg step of the command in the FunctionRefresh may be reached via initFunctionSteps and depending on the result of a test 
    'either set the step for the next mouse click or update the display, data in the register based on this data

#Region "Overrides"

    ''' <summary>
    ''' The base call comes first so that _CurrentCommand is set. Non-draft documents are left
    ''' untouched but still continue.
    ''' </summary>
    Friend Overrides Function InitFunctionSteps(ByVal TCInfo As CommandHandler) As CommandSteps.CommandStepsResult

        'command based  initialisations are done in main class, the _CurrentCommand is set to the current command
        Dim PreferenceSource As TolTabelle.PasTabSaveLocation
        Dim Res As CommandSteps.CommandStepsResult = MyBase.InitFunctionSteps(TCInfo)
        If Res = CommandStepsResult.ContinueCommand Then
            If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then

                'Funktionen zum Einfügen und Löschen von Tabellen im Zeichnungsblatt
                TolTabelle.InitObjects(TCInfo)

                ' Sheets not allowed for a table get no table, but the status bar is still
                ' cleared.
                If TolTabelle.IsSheetAllowedForPMTable Then
                    'In einer neuen gedit-Fläche: an der letzten Stelle einfügen  It is allowed to insert a Table: add all tables before the current position
                    'Es wird als Cache das Passmaßobjekt ermittelt. Falls dieses noch nicht gesetzt ist, werden auch die dopltstuen Objekte, welche 
                    'noch nicht gescannt sind, eingefügt

                    'In der Dezugstabelle liegen objekte auf dem Sheet. Wenn dort bereits eine Tabelle im Blatt liegt wird diese übernommen 

                    'Calculation and iitializing of table objects depending on attributes
                    'Get saved Attributes for local ob global use
                    Dim TabPref As TolTablePreferences

                    TabPref = TolTabelle.GetSavedPassTabAttributes(PreferenceSource)

                    Dim TabProps As TolTableProperties
                    ' With no saved attributes, global or default preferences are used and the
                    ' column widths and row height are recalculated from the header texts;
                    ' saved attributes are used as stored, without correction.
                    If PreferenceSource = TolTabelle.PasTabSaveLocation.NotFound Then
                        'the standard ptoperty settings are taken from the global 

                        If VALRETIATool.ToolOptions.HasGlobalPrefs Then
                            TabProps = New TolTableProperties(VALRETIATool.ToolOptions.GlobalConfig)
                        Else
                            TabProps = New TolTableProperties(New TolTablePreferences)
                        End If
                        TolTabelle.CorrectColWiths(TabProps, TCInfo.SETable.HeaderTexts)
                        TolTabelle.CorrectRowHeight(TabProps)

                    Else
                        TabProps = New TolTableProperties(TabPref)
                    End If


                    'PasmassTabelle in Cache einfügen
                    'Pasmass Tabelle zeichnen
                    TolTabelle.PositionOption = TolTableProperties.TablePositionOption.FindExistingTablePosition
                    ' The position option is set before drawing so that an existing table
                    ' position is reused.
                    TolTabelle.PasTab_Zeichnen(TCInfo, TabProps, Nothing)

                    'Pasmass nur ganz am Start aus den globalen Optionen DB abholen und am Sheet abspeicheren
                    'muss nach Einfügen der Tabelle geschehen, da erst dann die Blätter ermittelt sind
                    TolTabelle.SavePassTabAttributes(TabProps.TablePreferences, False)
                End If

                _StatusText = ""
                SetStatusBar(VALRETIATool.SEApplication, _StatusText)
            End If
            Return CommandStepsResult.ContinueCommand
        Else
            Return Res
        End If

    End Function

    ''' <summary>
    ''' _CurrentCommand is cleared last, since DeactivateFunction still reads it.
    ''' </summary>
    Friend Overrides Sub TerminateFunction()

        'das Command wurde explizit oder durch weiterschalten abgebrochen (nur relevant bei Blockin,gCommands)

        _StatusText = ""

        'alle Funktionen löschen
        SetStatusBar(VALRETIATool.SEApplication, _StatusText)


        ' RefreshTable has no dialog, so this hides nothing for this command.
        MyBase.DeactivateFunction()


        TolTabelle.ReleaseObjects()

        'alle commands entleeren
        MyBase.TerminateFunction()

    End Sub


#End Region

#Region "FunctionStepsPlease"

#End Region

#Region "Events"

#End Region

End Class
