' A tool window lists models and their drafts, taken from the host application and Teamcenter, and
' acts on the rows the user checks. On load, Init sets the localized texts and reads the
' Teamcenter mode and cache path. The list is filled through ModelDraftList only when a user is
' logged in. The toolbar handlers disable the buttons and call ModelDraftList to open, cache or
' show the checked files, or to refill the list with the filter or the chosen assembly depth. They
' then re-enable the buttons from the result. On closing, the window geometry and column widths go
' back into ToolBase.MyOptions and the command is marked done.
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.Framework.Text
Public Class ModelsAndDrafts

    Public Property SEAppl() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEAppl
        End Get
        Set(ByVal Value As SolidEdgeFramework_VALRETIA.Application)
            _SEAppl = Value
        End Set
    End Property

    ''' <summary>
    ''' Both setter branches store the value, so assigning Nothing simply clears the command.
    ''' </summary>
    Public Property SECmd() As SolidEdgeFramework_VALRETIA.Command
        Get
            Return _SECommand
        End Get
        Set(ByVal value As SolidEdgeFramework_VALRETIA.Command)
            If value Is Nothing Then
                _SECommand = Nothing
            Else
                _SECommand = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the form loads, because Init and GetFilterText call GetNLString on it
    ''' without a null check.
    ''' </summary>
    Friend Property MainNLS() As VALRETIA.Framework.Text.NLS
        Get
            Return _MainNLS
        End Get
        Set(ByVal value As VALRETIA.Framework.Text.NLS)
            _MainNLS = value
        End Set
    End Property
#Region "Strings"
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Filled in Init from the application; it stays Nothing if that query throws.
    ''' </summary>
    Private _oTc As SolidEdgeTCE
    Private _SEAppl As SolidEdgeFramework_VALRETIA.Application
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _IsTcOn As Boolean
    ''' <summary>
    ''' True only when Teamcenter is on and GetPDMCachePath returns a non-empty path; it gates the
    ''' first list fill on load.
    ''' </summary>
    Private _IsUserLoggedIn As Boolean
    ''' <summary>
    ''' Passed to every FillListView call; Init and TSBReread_Click reset it to False.
    ''' </summary>
    Private _FilterOn As Boolean = False
    Private _MainNLS As NLS
#End Region

#Region "Methods"
    ''' <summary>
    ''' Init must run before the list is read, because it sets _oTc, the login state and the cache
    ''' path that ReadAllInfosAndList uses.
    ''' </summary>
    Private Sub Form_ModelsAndDrafts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ToolBase.MyOptions.ReadMyUserChanges()

        Init()

        Dim EnableFunctions As Boolean
        If _IsUserLoggedIn Then
            ' EnableFunctions starts False; the value it holds after this call decides whether the
            ' action buttons are enabled.
            Dim FileCount As Integer = ModelDraftList.ReadAllInfosAndList(_SEAppl, _oTc, Me.ListView1, Me.ProcessProgress, EnableFunctions)
            ' With no files, the buttons stay disabled from Init and the filter drop-down is not
            ' built or wired.
            If FileCount > 0 Then
                ButtonsEnable(EnableFunctions, ModelDraftList.TopIsAssembly)

                ModelDraftList.InitFilterDropDown(TSBFilter, Me.MainNLS)

                InitDropDownEvents()
            End If
        End If

        ' Placement and size are applied after the list is filled, and DoResizeForm then fits the
        ' status label to the final width.
        ToolBase.SetFormMode(Me, _SEAppl, False, ToolBase.MyOptions.Config.FormFloating, _
                   ToolBase.MyOptions.Config.FormLeft, ToolBase.MyOptions.Config.FormTop)
        Me.Width = ToolBase.MyOptions.Config.FormWidth
        Me.Height = ToolBase.MyOptions.Config.FormHeight
        DoResizeForm()
    End Sub

    Private Sub Form_ModelsAndDrafts_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ToolBase.GetCurrentLocation(Me, ToolBase.MyOptions.Config.FormFloating, _
                          ToolBase.MyOptions.Config.FormLeft, ToolBase.MyOptions.Config.FormTop)
        ToolBase.MyOptions.Config.FormWidth = Me.Width
        ToolBase.MyOptions.Config.FormHeight = Me.Height
        ' The cast requires every column to be a ModelDraftList.ColHeader. The widths come out in
        ' column index order.
        Dim qColWidth = From ColWidth As ModelDraftList.ColHeader In Me.ListView1.Columns _
                              Select ColWidth.Width
        ' Clearing first and inserting at 0 replaces the stored widths instead of appending to
        ' them.
        ToolBase.MyOptions.Config.ListColWidth.Clear()
        ToolBase.MyOptions.Config.ListColWidth.InsertRange(0, qColWidth.ToArray)
        ToolBase.MyOptions.SaveMyUserChanges()

        MainNLS = Nothing
        ' Setting Done ends the host command. Errors are swallowed so closing still finishes, for
        ' example when _SECommand is Nothing.
        Try
            CType(Me._SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
        Catch ex As System.Exception

        End Try

        _SEAppl = Nothing
    End Sub

    Private Sub ModelsAndDrafts_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        DoResizeForm()
    End Sub

    ''' <summary>
    ''' The clicked header's ascending flag is flipped before sorting, so repeated clicks on one
    ''' column alternate the order. The first click sorts by the negation of the flag's starting
    ''' value.
    ''' </summary>
    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        Dim clickedCol As ModelDraftList.ColHeader = CType(ListView1.Columns(e.Column), ModelDraftList.ColHeader)
        clickedCol.ascending = Not clickedCol.ascending

        Dim numItems As Integer = ListView1.Items.Count

        ' BeginUpdate/EndUpdate suppress repainting while every item is removed and re-added in
        ' sorted order.
        ListView1.BeginUpdate()

        Dim SortArray As New ArrayList
        Dim i As Integer
        For i = 0 To numItems - 1
            SortArray.Add(New ModelDraftList.SortWrapper(ListView1.Items(i), e.Column))
        Next

        SortArray.Sort(0, SortArray.Count, New ModelDraftList.SortWrapper.SortComparer(clickedCol.ascending))

        ListView1.Items.Clear()

        Dim j As Integer
        For j = 0 To numItems - 1
            ListView1.Items.Add(CType(SortArray(j), ModelDraftList.SortWrapper).sortItem)
        Next
        ListView1.EndUpdate()
    End Sub

    Private Sub ListMenuAllOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListMenuAllOn.Click
        Dim i As Integer
        For i = 0 To ListView1.Items.Count - 1
            ListView1.Items(i).Checked = True
        Next
    End Sub

    Private Sub ListMenuAllDftOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListMenuAllDftOn.Click
        Dim i As Integer
        For i = 0 To ListView1.Items.Count - 1
            ' A row is checked only when its draft-filename cell is non-empty. The cell is located
            ' through ListColIndex rather than a fixed position.
            If ListView1.Items(i).SubItems(ModelDraftList.ListColIndex(ModelDraftList.LIST_COL_DRAFT_FILENAME)).Text <> "" Then
                ListView1.Items(i).Checked = True
            Else
                ListView1.Items(i).Checked = False
            End If
        Next
    End Sub

    Private Sub ListMenuAllOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListMenuAllOff.Click
        Dim i As Integer
        For i = 0 To ListView1.Items.Count - 1
            ListView1.Items(i).Checked = False
        Next
    End Sub

    Private Sub ListMenuToggle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListMenuToggle.Click
        Dim i As Integer
        For i = 0 To ListView1.Items.Count - 1
            ListView1.Items(i).Checked = Not ListView1.Items(i).Checked
        Next
    End Sub

    ''' <summary>
    ''' The buttons are not re-enabled here. The list is refilled and the command is marked done,
    ''' which ends the tool.
    ''' </summary>
    Private Sub TSBOpenDraft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSBOpenDraft.Click
        ButtonsEnable(False, False)

        ModelDraftList.OpenAllCheckedDrafts(Me.ListView1, Me.ProcessProgress, _oTc)
        ModelDraftList.FillListView(Me.ListView1, Me.ProcessProgress, _FilterOn)
        Try
            CType(Me._SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub TSBLoadDraft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSBLoadDraft.Click

        ButtonsEnable(False, False)
        ' After caching, the full info read runs again so the list and button states reflect the
        ' new cache state. The filter drop-down is not rebuilt here.
        ModelDraftList.LoadAllCheckedFilesToCache(Me.ListView1, Me.ProcessProgress, _oTc)

        Dim EnableFunctions As Boolean
        Dim FileCount As Integer = ModelDraftList.ReadAllInfosAndList(_SEAppl, _oTc, Me.ListView1, Me.ProcessProgress, EnableFunctions)
        ButtonsEnable(EnableFunctions, ModelDraftList.TopIsAssembly)
    End Sub

    Private Sub TSBShowMarked_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSBShowMarked.Click
        ButtonsEnable(False, False)
        ' Screen updating is off while parts are shown or hidden, which avoids a redraw per part.
        _SEAppl.ScreenUpdating = False
        ModelDraftList.ShowAllMarkedParts(_SEAppl, Me.ListView1, Me.ProcessProgress)
        _SEAppl.ScreenUpdating = True
        ' Passes True regardless of the earlier read result. The assembly-only controls follow
        ' TopIsAssembly.
        ButtonsEnable(True, ModelDraftList.TopIsAssembly)
    End Sub

    Private Sub TSSBFilter_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSBFilter.ButtonClick
        _FilterOn = Not _FilterOn
        ' The button text names the next action, so while the filter is on it shows the
        ' "FilterOff" text.
        TSBFilter.Text = GetFilterText(_FilterOn)
        ModelDraftList.FillListView(Me.ListView1, Me.ProcessProgress, _FilterOn)
    End Sub

    ''' <summary>
    ''' Not bound with Handles; InitDropDownEvents attaches it to the filter menu items. A True
    ''' result from ToggleFilter shows the Uncheck image, otherwise the Check image. Any exception
    ''' is swallowed.
    ''' </summary>
    Private Sub FilterDropDown_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim ClickedMenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
            If ModelDraftList.ToggleFilter(ClickedMenuItem.Text) Then
                ClickedMenuItem.Image = My.Resources.Uncheck
            Else
                ClickedMenuItem.Image = My.Resources.Check
            End If

            ModelDraftList.FillListView(Me.ListView1, Me.ProcessProgress, _FilterOn)
            TSBFilter.Text = GetFilterText(_FilterOn)

        Catch ex As System.Exception

        End Try
    End Sub

    Private Sub TSComboLevels_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSComboLevels.SelectedIndexChanged
        ' Indexes 0 to 2 map to 1 to 3 levels, and 3 maps to 0, which stands for all levels. Typed
        ' text (index -1) is parsed, so "5" gives 5, while "abc" fails CInt and falls back to 1.
        Select Case TSComboLevels.SelectedIndex
            Case -1 'Manuell eingetragen
                Try
                    ModelDraftList.ReadAsmLevels = CInt(TSComboLevels.Text)
                Catch ex As System.Exception
                    ModelDraftList.ReadAsmLevels = 1
                End Try
            Case 0
                ModelDraftList.ReadAsmLevels = 1
            Case 1
                ModelDraftList.ReadAsmLevels = 2
            Case 2
                ModelDraftList.ReadAsmLevels = 3
            Case 3 'alle Ebenen
                ModelDraftList.ReadAsmLevels = 0
        End Select
        ' Reread is offered only when the requested depth differs from the one currently
        ' displayed.
        If ModelDraftList.ReadAsmLevels <> ModelDraftList.CurrentDisplayedAsmLevels Then
            TSBReread.Enabled = True
        Else
            TSBReread.Enabled = False
        End If
    End Sub

    Private Sub TSComboLevels_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSComboLevels.Leave
        ' Typed text is parsed again on leaving. A failed parse selects index 0, which raises
        ' SelectedIndexChanged and sets the depth to 1. This path can enable Reread but never
        ' disables it.
        If TSComboLevels.SelectedIndex < 0 Then
            Try
                ModelDraftList.ReadAsmLevels = CInt(TSComboLevels.Text)
                If ModelDraftList.ReadAsmLevels <> ModelDraftList.CurrentDisplayedAsmLevels Then
                    TSBReread.Enabled = True
                End If
            Catch ex As System.Exception
                TSComboLevels.SelectedIndex = 0
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads with the current ReadAsmLevels, then resets the filter to off, since the rebuilt list
    ''' starts unfiltered.
    ''' </summary>
    Private Sub TSBReread_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSBReread.Click
        Dim EnableFunctions As Boolean
        Dim FileCount As Integer = ModelDraftList.ReadAllInfosAndList(_SEAppl, _oTc, Me.ListView1, Me.ProcessProgress, EnableFunctions)
        If FileCount > 0 Then
            ButtonsEnable(EnableFunctions, ModelDraftList.TopIsAssembly)

            ModelDraftList.InitFilterDropDown(TSBFilter, Me.MainNLS)

            InitDropDownEvents()
        End If
        TSBReread.Enabled = False
        _FilterOn = False
        TSBFilter.Text = GetFilterText(_FilterOn)
    End Sub


#End Region

#Region "Subs and Functions"
    Private Sub Init()
        StatusInfo.Text = ""
        Dim rc As Integer
        ' rc receives GetNLString's return code, which nothing here checks.
        Me.Text = MainNLS.GetNLString("Cmd1.FormTitle", rc)

        ModelDraftList.InitListView(ListView1, Me.MainNLS)
        ButtonsEnable(False, False)

        TSLabelLevels.Text = MainNLS.GetNLString("Cmd1.Levels", rc)
        TSComboLevels.Items.AddRange(New Object() {"1", "2", "3", MainNLS.GetNLString("Cmd1.AllLevels", rc)})
        ' Selecting index 0 raises SelectedIndexChanged, which sets ReadAsmLevels to 1 and may
        ' enable Reread. The next line disables it again.
        TSComboLevels.SelectedIndex = 0
        TSBReread.Enabled = False
        ModelDraftList.CurrentDisplayedAsmLevels = 0

        Me.ContextMenuStrip1.Items("ListMenuAllOn").Text = Me.MainNLS.GetNLString("Cmd1.CtxMenuListSelectAll", rc)
        Me.ContextMenuStrip1.Items("ListMenuAllDftOn").Text = Me.MainNLS.GetNLString("Cmd1.CtxMenuListSelectDft", rc)
        Me.ContextMenuStrip1.Items("ListMenuAllOff").Text = Me.MainNLS.GetNLString("Cmd1.CtxMenuListUnselectAll", rc)
        Me.ContextMenuStrip1.Items("ListMenuToggle").Text = Me.MainNLS.GetNLString("Cmd1.CtxMenuListSelectToggle", rc)

        TSBOpenDraft.ToolTipText = MainNLS.GetNLString("Cmd1.TTipOpen", rc)
        TSBLoadDraft.ToolTipText = MainNLS.GetNLString("Cmd1.TTipLoad", rc)
        TSBShowMarked.ToolTipText = MainNLS.GetNLString("Cmd1.TTipShowOnly", rc)
        TSBFilter.ToolTipText = MainNLS.GetNLString("Cmd1.TTipFilter", rc)
        TSBReread.ToolTipText = MainNLS.GetNLString("Cmd1.TTipRefresh", rc)

        _FilterOn = False
        TSBFilter.Text = GetFilterText(_FilterOn)

        _IsTcOn = False
        _IsUserLoggedIn = False
        ' A failure here leaves _IsTcOn False, so the status shows OFF and Init returns before the
        ' login check.
        Try
            _oTc = _SEAppl.SolidEdgeTCE
            _oTc.GetTeamCenterMode(_IsTcOn)
        Catch ex As System.Exception
        End Try
        StatusInfo.Text = "Teamcenter " & IIf(_IsTcOn = True, "ON", "OFF")
        If _IsTcOn = False Then
            Exit Sub
        End If

        Try
            ' The cache path goes straight into ModelDraftList. An empty path is treated as not
            ' logged in, and the status shows that text.
            _oTc.GetPDMCachePath(ModelDraftList.sCachePath)
            If ModelDraftList.sCachePath = "" Then
                _IsUserLoggedIn = False
                StatusInfo.Text = "nicht angemeldet"
                Exit Sub
            Else
                _IsUserLoggedIn = True
            End If

            ' The Teamcenter type dictionary loads only for a logged-in user. If this throws, the
            ' exception is swallowed and the previous dictionary stays.
            ModelDraftList.TCTypeDictionary = SE_Teamcenter.GetTCTypeDictionary(_oTc)

        Catch ex As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' When enabling a non-assembly, only Open and Load change, and the assembly-only controls keep
    ''' their earlier state. Disabling never touches TSBReread.
    ''' </summary>
    Private Sub ButtonsEnable(ByVal DoEnable As Boolean, ByVal IsAsm As Boolean)
        If DoEnable = True Then
            TSBOpenDraft.Enabled = True
            TSBLoadDraft.Enabled = True
            If IsAsm = True Then
                TSBShowMarked.Enabled = True
                TSBFilter.Enabled = True
                TSComboLevels.Enabled = True
                If ModelDraftList.CurrentDisplayedAsmLevels = ModelDraftList.ReadAsmLevels Then
                    TSBReread.Enabled = False
                Else
                    TSBReread.Enabled = True
                End If
            End If
        Else
            TSBOpenDraft.Enabled = False
            TSBLoadDraft.Enabled = False
            TSBShowMarked.Enabled = False
            TSBFilter.Enabled = False
            TSComboLevels.Enabled = False
        End If
    End Sub

    Private Sub DoResizeForm()
        ' The status label takes 60 % of the strip width, so a 500 px strip gives it 300 px.
        StatusInfo.Width = CInt(StatusStrip1.Width * 0.6)
    End Sub

    ''' <summary>
    ''' Returns the label of the action the button will perform: "FilterOff" while filtering,
    ''' otherwise "FilterOn".
    ''' </summary>
    Private Function GetFilterText(ByVal FilterOn As Boolean) As String
        Dim rc As Integer
        If FilterOn = True Then
            Return MainNLS.GetNLString("Cmd1.FilterOff", rc)
        Else
            Return MainNLS.GetNLString("Cmd1.FilterOn", rc)
        End If
    End Function

    Private Sub InitDropDownEvents()
        ' ddItem is typed Object, so Tag is read late-bound. Only items whose Tag starts with "TF"
        ' get the click handler, and items without a Tag are skipped.
        For Each ddItem In TSBFilter.DropDownItems
            If Not ddItem.tag Is Nothing Then
                If ddItem.Tag.ToString().StartsWith("TF") Then
                    AddHandler CType(ddItem, ToolStripDropDownItem).Click, AddressOf FilterDropDown_Click
                End If
            End If
        Next
    End Sub

#End Region

End Class
