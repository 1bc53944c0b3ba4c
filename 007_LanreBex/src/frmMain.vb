' Edits the working tolerance-table attributes of the current command and applies them to the
' drawing sheet. On the first showing it takes the displayed attributes from the command steps,
' fills the localized texts and binds the attributes as DataContext of UcMain1. Toolbar buttons
' and OK redraw or delete the table through UpdateSheet. The flags NewTableGenerated, TableDeleted
' and TableChanged, shared by all handlers, record what happened to the table during the session,
' so Abort can delete a new table or restore an edited one. OK and Abort both hide the form, drop
' the attributes and terminate the current command.
Imports VALRETIA_SolidEdge.SEModuls
Imports VALRETIA_SolidEdge.SEErrorConstants
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup


Imports SolidEdgeConstants
Imports SolidEdgeDraftConstants
Imports SolidEdgeFramework
Imports SolidEdgeFrameworkSupport

Friend Class frmMain


#Region "Form Property"
    Dim TopDelta As Integer = 0
    Dim LeftDelta As Integer = 0
    ''' <summary>
    ''' Set True only at the end of InitializeForm; while it is False, the first showing loads the
    ''' displayed attributes and initializes the form.
    ''' </summary>
    Dim initialized As Boolean = False
    Dim NewTableGenerated As Boolean = False
    Dim TableDeleted As Boolean = False
    Dim TableChanged As Boolean = False
    ''' <summary>
    ''' Working attribute set bound to UcMain1. It is replaced by the stored set on Abort and by a
    ''' fresh set on restore, and it is set to Nothing when the form closes.
    ''' </summary>
    Dim FormTabAttributes As TolTableProperties = Nothing

#End Region

    Public Sub New()
        InitializeComponent()
        ' The handler is wired in the constructor, so it already receives the first showing after
        ' Load.
        AddHandler Me.VisibleChanged, AddressOf Form1_VisibleChanged
    End Sub

#Region "Subs"

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim LeerCode As Integer

        ' A positive LeerCode is treated as a failed text lookup, and the English fallback title
        ' is used instead.
        Me.Text = VALRETIATool.ToolNls.GetNLString("Cmd2.CmdToolTip", LeerCode)
        If LeerCode > 0 Then Me.Text = "Tolerance Table"

        'WindowFloat
        VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating = VALRETIATool.ToolOptions.PrivateConfig.SettingsFormFloating
        ' The saved floating flag is copied into the command definition before the menu item shows
        ' it, so the item and the form mode agree.
        WindowFloat.Checked = VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating
        MenuStrip1.ShowItemToolTips = True
        ' Image 1 with the WindowBind tip marks a floating dialog; image 0 with the WindowUnBind
        ' tip marks a docked one.
        If (WindowFloat.Checked) Then
            WindowFloat.Image = ImagesPin.Images.Item(1)
            WindowFloat.ToolTipText = VALRETIATool.ToolNls.GetNLString("ToolTips.WindowBind", LeerCode)
            WindowFloat.BackColor = Color.White
        Else
            WindowFloat.Image = ImagesPin.Images.Item(0)
            WindowFloat.ToolTipText = VALRETIATool.ToolNls.GetNLString("ToolTips.WindowUnBind", LeerCode)
            WindowFloat.BackColor = Color.White
        End If

        With VALRETIATool.ToolOptions
            ' Passes the saved left and top values, so the form reopens where it was last hidden.
            ToolBase.SetFormMode(Me, VALRETIATool.SEApplication, False, VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating, .PrivateConfig.SettingsFormLeft, .PrivateConfig.SettingsFormTop)
        End With



    End Sub

    ''' <summary>
    ''' Shown: takes the displayed settings of the command and fills the form. Hidden: keeps the form
    ''' position in the private options.
    ''' </summary>
    Private Sub Form1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.Visible Then
            If Not initialized Then
                FormTabAttributes = CType(VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.ToolSteps, Command1Steps).DisplayedTabAttributes
                InitializeForm(VALRETIATool.MyCommands.CurrentCommand)
            End If
        Else
            With VALRETIATool.ToolOptions.PrivateConfig
                ToolBase.GetCurrentLocation(Me, .SettingsFormFloating, .SettingsFormLeft, .SettingsFormTop)
            End With
        End If
    End Sub

    Private Sub WindowFloat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WindowFloat.Click
        Dim LeerCode As Integer

        With VALRETIATool.ToolOptions.PrivateConfig
            ' The new state goes to both the command definition and the private config, so the
            ' next Load and the hide handler both see it.
            VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating = Me.WindowFloat.Checked
            If (WindowFloat.Checked) Then
                WindowFloat.Image = ImagesPin.Images.Item(1)
                WindowFloat.ToolTipText = VALRETIATool.ToolNls.GetNLString("ToolTips.WindowBind", LeerCode)
                WindowFloat.BackColor = Color.White
            Else
                WindowFloat.Image = ImagesPin.Images.Item(0)
                WindowFloat.ToolTipText = VALRETIATool.ToolNls.GetNLString("ToolTips.WindowUnBind", LeerCode)
                WindowFloat.BackColor = Color.White
            End If
            .SettingsFormFloating = VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating
            ToolBase.SetFormMode(Me, VALRETIATool.SEApplication, True, VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.DialogFloating, .SettingsFormLeft, .SettingsFormTop)

        End With
    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        ' The button Tag picks the action: 1 refresh, 2 delete, 3 save to background, 4 save to
        ' user path, 5 restore preferences. Any other Tag does nothing.
        Select Case e.Button.Tag
            Case 1 '"Aktualisieren"
                TolTabelle.CorrectColWidthAndHeight(FormTabAttributes, VALRETIATool.MyCommands.CurrentCommand.SETable.HeaderTexts)
                Me.Visible = True
                TableDeleted = False
                ' A changed position selection forces a calculated position. Otherwise the
                ' existing table position is looked up, so the redraw keeps the table in place.
                If FormTabAttributes.SelectPosChanged Then
                    UpdateSheet(False, TolTableProperties.TablePositionOption.CalculatedPosition)
                Else
                    UpdateSheet(False, TolTableProperties.TablePositionOption.FindExistingTablePosition)
                End If
                ' Tells Abort that the sheet no longer matches the stored attributes.
                TableChanged = True

            Case 2 'Tabelle Löschen
                Me.Visible = True
                UpdateSheet(True, TolTableProperties.TablePositionOption.CalculatedPosition)
                TableDeleted = True
                TableChanged = True
            Case 3
                'Save Tolerance Table to Background 
                TolTabelle.SavePassTabAttributes(FormTabAttributes.TablePreferences, True)
                UpdadeSheetInfoLables()


            Case 4
                VALRETIATool.ToolOptions.SaveToUserUpgradePath(FormTabAttributes.TablePreferences, FormTabAttributes.TablePreferences.FilePrefsVersion)
            Case 5
                If VALRETIATool.ToolOptions.HasGlobalPrefs Then
                    ' Restore uses the global preferences when they exist, otherwise a default
                    ' preference set. InitializeForm then rebinds the new set.
                    FormTabAttributes = New TolTableProperties(VALRETIATool.ToolOptions.GlobalConfig)
                Else
                    FormTabAttributes = New TolTableProperties(New TolTablePreferences)
                End If
                InitializeForm(VALRETIATool.MyCommands.CurrentCommand)
                ' Set after InitializeForm, so the next refresh or OK places the restored table at
                ' a calculated position.
                FormTabAttributes.SelectPosChanged = True

        End Select
    End Sub

#End Region

#Region "Buttons"
    Private Sub Abort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAbort.Click
        ' A table created in this session is removed. An existing table that was changed is
        ' redrawn from StoredTabAttributes at its previous position.
        If NewTableGenerated Then
            UpdateSheet(True, TolTableProperties.TablePositionOption.CalculatedPosition)
        Else
            If IsTableOnSheet AndAlso TableChanged Then
                FormTabAttributes = CType(VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.ToolSteps, Command1Steps).StoredTabAttributes
                UpdateSheet(False, TolTableProperties.TablePositionOption.RestorePreviousPosition)


            End If
        End If
        Me.Hide()
        FormTabAttributes = Nothing
        VALRETIATool.MyCommands.CurrentCommand.TerminateCommand()


    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' Skipped only when the table was deleted and none is on the sheet. In that case neither
        ' drawing nor saving of the attributes happens.
        If IsTableOnSheet Or Not TableDeleted Then
            TolTabelle.CorrectColWidthAndHeight(FormTabAttributes, VALRETIATool.MyCommands.CurrentCommand.SETable.HeaderTexts)
            If FormTabAttributes.SelectPosChanged Then
                UpdateSheet(False, TolTableProperties.TablePositionOption.CalculatedPosition)
            Else
                UpdateSheet(False, TolTableProperties.TablePositionOption.FindExistingTablePosition)
            End If

            TolTabelle.SavePassTabAttributes(FormTabAttributes.TablePreferences, False)
        End If

        Me.Hide()
        FormTabAttributes = Nothing
        VALRETIATool.MyCommands.CurrentCommand.TerminateCommand()
    End Sub
#End Region

#Region "Functions"

    Private Sub InitializeForm(ByVal TCInfo As CommandHandler)
        Dim LeerCode As Integer
        With VALRETIATool.ToolNls
            TBBDelete.ToolTipText = .GetNLString("FormMain.ToolBarBtnDeleteTT", LeerCode)
            TBBRefresh.ToolTipText = .GetNLString("FormMain.ToolBarBtnRefreshTT", LeerCode)
            TBBSaveBackground.ToolTipText = .GetNLString("FormMain.ToolBarBtnToBkgTT", LeerCode)
            TBBSaveUser.ToolTipText = .GetNLString("FormMain.ToolBarBtnToUserTT", LeerCode, IO.Path.Combine(VALRETIATool.ToolOptions.GlobalPrefsUserPath, VALRETIATool.ToolOptions.GlobalConfigFilename))
            TBBRestorePrefs.ToolTipText = .GetNLString("FormMain.ToolBarBtnRestoreTT", LeerCode)
            TBBSaveUser.Enabled = True
            TBBSaveUser.Visible = True
            UpdadeSheetInfoLables()

            ButtonOK.Text = .GetNLString("FormMain.ButtonOK", LeerCode)
            ButtonAbort.Text = .GetNLString("FormMain.ButtonAbort", LeerCode)
        End With

        ' SheetInfoWPF is filled before the DataContext is set, so the first binding pass already
        ' sees it.
        FormTabAttributes.SheetInfoWPF = GetDraftInfo(VALRETIATool.MyCommands.CurrentCommand)
        TBBDelete.Enabled = IsTableOnSheet
        UcMain1.DataContext = FormTabAttributes
        initialized = True

    End Sub

    Private Sub UpdadeSheetInfoLables()
        TSStatusLabelSheet.Text = SheetName
        TSStatusLabelBackgroudSheet.Text = BackgroudSheetName
        ' Green marks a sheet whose options were found; gray marks one without.
        If FoundSheetOptions Then
            TSStatusLabelSheet.ForeColor = Color.Green
        Else
            TSStatusLabelSheet.ForeColor = Color.Gray
        End If
        If FoundBackgroundSheetOptions Then
            TSStatusLabelBackgroudSheet.ForeColor = Color.Green
        Else
            TSStatusLabelBackgroudSheet.ForeColor = Color.Gray

        End If

    End Sub

    Public Sub UpdateSheet(ByVal DeleteTable As Boolean, ByVal PositionOption As TolTableProperties.TablePositionOption)
        ' The toolbar and OK stay disabled while the sheet is changed, so no second click can
        ' start another update in between.
        ToolBar1.Enabled = False
        ButtonOK.Enabled = False
        If DeleteTable Then
            Delete_PasTab(VALRETIATool.MyCommands.CurrentCommand)
            ' Deleting also clears the working attributes and resets NewTableGenerated, so a later
            ' Abort has nothing to remove.
            ClearWorkingPassTabAttributes()
            NewTableGenerated = False
            TableDeleted = True
            TBBDelete.Enabled = False
        Else
            ' Checked before drawing, so NewTableGenerated is set only when this draw creates the
            ' table rather than replacing one.
            If Not IsTableOnSheet Then
                NewTableGenerated = True
            End If
            TolTabelle.PositionOption = PositionOption
            PasTab_Zeichnen(VALRETIATool.MyCommands.CurrentCommand, FormTabAttributes, ProgressBar1)
            TBBDelete.Enabled = True
        End If
        ' Refreshes the active window so the changed table shows at once, and the status labels
        ' are then updated from the new sheet state.
        VALRETIATool.SEApplication.ActiveWindow.update()
        UpdadeSheetInfoLables()
        ToolBar1.Enabled = True
        ButtonOK.Enabled = True

    End Sub

    Private Sub Mouse_MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        ' The click is forwarded to the command steps; an AbortCommand result ends the current
        ' command.
        If VALRETIATool.MyCommands.CurrentCommand.CmdDefinition.ToolSteps.DoStepMouseClick(sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch) = CommandSteps.CommandStepsResult.AbortCommand Then
            VALRETIATool.MyCommands.CurrentCommand.TerminateCommand()
        End If
    End Sub
  
#End Region

End Class
