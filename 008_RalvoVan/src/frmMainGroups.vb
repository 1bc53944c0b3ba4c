' Hosts a dimension-editing palette that builds eight collapsible button groups at load time, one
' button per editing function, plus a favorites group holding copies of buttons added through a
' context menu. Clicking a button records that function and its group in the shared tool options,
' highlights it, and prepares the tolerance dropdown or the repeat count. A later mouse-down on a
' dimension in the host window then applies the recorded function through SetDim. The tool options
' object is the state read and written throughout, and it is saved on closing together with window
' position, buttons per row and collapsed states. Groups 1 to 7 must be built before the favorites
' group, because favorites are copied from their buttons.
Option Explicit On 

Imports System.Windows.Forms
Imports System.Drawing
Imports RalvoVan.VbCore
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports VALRETIA_Framework.ToolBase

''' <summary>
''' Form for Dimension Editor. All Navigation Groups and Buttons are created dynamically in this file.
''' </summary>
Friend Class frmMainGroups
    ''' <summary>
    ''' State indicator, if change of dimension value is first or not. This indicator is used by the transaction start.
    ''' </summary>
    Private _IsFirstChange As Boolean = True
    ''' <summary>
    ''' Count Of Buttons in a Row. Can be changed by the wider and smaller function
    ''' </summary>
    Private ButtonsInLine As Integer = 4
    ''' <summary>
    ''' Indicator for the form resize event. It is set if form startup is completed.
    ''' </summary>
    Private StartResize As Boolean = False
    ''' <summary>
    ''' Count MAX of Buttons in a Row. 
    ''' </summary>
    Private Const MaxButtonsInLine As Integer = 7
    ''' <summary>
    ''' Count MIN of Buttons in a Row.
    ''' </summary>
    Private Const MinButtonsInLine As Integer = 3
    ''' <summary>
    ''' Constant for ButtonBoarder Size
    ''' </summary>
    Private Const BUTTON_BORDER As Integer = 3
    ''' <summary>
    ''' Constant for ButtonSize
    ''' </summary>
    Private Const BUTTON_SIZE As Integer = 40

    ''' <summary>
    ''' Group Header Exchange
    ''' </summary>
    Private GroupHeader() As String = New String() {"Gruppe 1", "Gruppe 2", "Gruppe 3", "Gruppe 4", "Gruppe 5", _
                                                    "Gruppe 6", "Gruppe 7", "Gruppe 8"}
    ''' <summary>
    ''' ToleranceListTexts for the DropDown (ValueTolerance)
    ''' </summary>
    Private TolListTexts() As String
    ''' <summary>
    ''' ClassListToleranceTexts for the DropDown (ValueTolerance-Class)
    ''' </summary>
    Private ClassListTexts() As String
    ''' <summary>
    ''' Hole and Shaft Texts for the DropDown
    ''' </summary>
    Private HoleShaftListTexts() As String

    ''' <summary>
    ''' Dialog Instance for Repeat Counts
    ''' </summary>
    Private DimCountForm As frmDimCount

    ''' <summary>
    ''' SE Mouse Instance
    ''' </summary>
    Private WithEvents m_Mouse As SolidEdgeFramework_VALRETIA.Mouse
    ''' <summary>
    ''' SE Command Instance
    ''' </summary>
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command

    ''' <summary>
    ''' GetSet SECommand
    ''' </summary>
    Public Property SECmd() As SolidEdgeFramework_VALRETIA.Command
        Get
            Return _SECommand
        End Get
        Set(ByVal value As SolidEdgeFramework_VALRETIA.Command)
            ' Assigning Nothing only drops the command reference; m_Mouse keeps whatever mouse was
            ' hooked before, and FormClosing releases it.
            If value Is Nothing Then
                _SECommand = Nothing
            Else
                _SECommand = value
                ' Taking the mouse from the command connects the WithEvents field, so
                ' Mouse_MouseDown receives this command's mouse events from here on.
                m_Mouse = _SECommand.Mouse
                m_Mouse.WindowTypes = 1
                m_Mouse.LocateMode = 1
                ' The locate filter is cleared before the single filter value is added, so earlier
                ' entries never widen what a click can locate. Mouse_MouseDown still checks the
                ' picked object's type itself.
                m_Mouse.ClearLocateFilter()
                m_Mouse.AddToLocateFilter(34)
            End If
        End Set
    End Property

    ''' <summary>
    ''' If set to true, the form is not brought to front. It is set while the tolerance dropdown is open.
    ''' </summary>
    Friend Property DisableFormToTop() As Boolean = False

    ''' <summary>
    ''' On Form Activate the dropdown is focused. Otherwise the button of the last function is focused.
    ''' </summary>
    Private Sub frmMainGroups_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        ' When a tolerance-type function is active, the dropdown is the focus target. For every
        ' other function InitToleranceDropDown has disabled it, and the last function's button
        ' takes focus instead.
        If DropDwnToleranceDisplay.Enabled Then
            DropDwnToleranceDisplay.Focus()
        Else
            Try
                ' The button is looked up in the group stored as LastGroup, so for a function
                ' picked from favorites the favorite copy is found, not the original. Any failure
                ' while reading options or focusing is swallowed.
                Dim thisButton As Button = GetButton(CInt(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup),
                                                     CInt(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction))
                If Not thisButton Is Nothing Then
                    ' The dropdown is enabled only for these two Focus calls and then disabled
                    ' again. Focus passes through it before landing on the button, and its
                    ' disabled state is left as it was.
                    DropDwnToleranceDisplay.Enabled = True
                    DropDwnToleranceDisplay.Focus()
                    thisButton.Focus()
                    DropDwnToleranceDisplay.Enabled = False
                End If
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' On MouseEnter the Form gets the focus to initiate activated event
    ''' </summary>
    Private Sub frmMain_MouseEnter(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.MouseEnter
        Me.Focus()
    End Sub

    ''' <summary>
    ''' On Load the languages are evaluated for the buttons, ToolTips, Forms elements.
    ''' Form gets the window location and size.
    ''' NaviGroups and Buttons will be created dynamically.
    ''' </summary>
    Private Sub frmMainGroups_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim nlsIdentifier As Integer
        ' GetNLString reports through nlsIdentifier whether the key was found. Here a positive
        ' value makes the code fall back to a built-in caption.
        Me.Text = VALRETIATool.ToolNls.GetNLString("Cmd1.CmdText", nlsIdentifier)
        If nlsIdentifier > 0 Then
            Me.Text = "Dimension Editor"
        End If

        Dim myOptions As ToolPrivateProperties = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
        Dim myApplication As SolidEdgeFramework_VALRETIA.Application = VALRETIATool.SEApplication

        ' The stored row width is read first but validated only below, after the repeat counts.
        ButtonsInLine = myOptions.ButtonInRow
        Try
            ' If a stored repeat count cannot be converted to Integer, the defaults 6 and 8 are
            ' used, so a damaged option entry does not stop the form from loading.
            RepeatCount = CInt(myOptions.DimCountNumber)
        Catch ex As Exception
            RepeatCount = 6
        End Try
        Try
            RepeatCount360 = CInt(myOptions.DimCount360Number)
        Catch ex As Exception
            RepeatCount360 = 8
        End Try
        ' A stored value outside 3 to 7 is reset to 3, the minimum, not to the field's initial
        ' value of 4. For example, a stored 9 gives 3 buttons per row.
        If ButtonsInLine > MaxButtonsInLine Or ButtonsInLine < MinButtonsInLine Then
            ButtonsInLine = 3
        End If

        ' StartResize must be True before CreateNaviGroups runs. Setting each group's height there
        ' raises the group Resize events, and NaviGroup_Resize only fits the form to the groups
        ' when this flag is set.
        StartResize = True

        CreateNaviGroups()
        ' The text lists must exist before InitToleranceDropDown binds one of them as the combo's
        ' data source.
        InitToleranceTextLists()
        InitToleranceDropDown(DropDwnToleranceDisplay, myOptions.LastFunction)
        InitCountStrings(myOptions.LastFunction)
        ' Highlighting needs the saved group as well as the saved function, because the same
        ' function can appear both in its home group and in favorites.
        Dim thisButton As Button = GetButton(myOptions.LastGroup, myOptions.LastFunction)
        If Not thisButton Is Nothing Then
            ButtonAppearance(thisButton, True)
        Else
            ' If the saved pair no longer matches a button, for example after that favorite was
            ' removed, the selection falls back to function 0 in group 1.
            myOptions.LastFunction = 0
            myOptions.LastGroup = 1
            thisButton = GetButton(myOptions.LastGroup, myOptions.LastFunction)
            ButtonAppearance(thisButton, True)
        End If
        WindowFloat.Checked = myOptions.FormFloating
        MenuStrip1.ShowItemToolTips = True

        ' Image index 1 with the bind tooltip marks a floating window; index 0 with the unbind
        ' tooltip marks a docked one. WindowFloat_Click repeats the same mapping.
        If WindowFloat.Checked Then
            WindowFloat.Image = ImagesPin.Images.Item(1)
            WindowFloat.ToolTipText = VALRETIATool.ToolNls.GetNLString("ToolTips.WindowBind", nlsIdentifier)
            WindowFloat.BackColor = Color.White
        Else
            WindowFloat.Image = ImagesPin.Images.Item(0)
            WindowFloat.ToolTipText = VALRETIATool.ToolNls.GetNLString("ToolTips.WindowUnBind", nlsIdentifier)
            WindowFloat.BackColor = Color.White
        End If

        ' The window is placed only after all groups are built and sized, using the floating flag
        ' and position that FormClosing saved.
        SetFormMode(Me, myApplication, False, myOptions.FormFloating, myOptions.FormLeft, myOptions.FormTop)
        Try
            ' Only in the Part and SheetMetal environments are the dimensions of the current
            ' selection made visible. Any failure here, such as no active window, is ignored so
            ' loading still completes.
            Select Case VALRETIATool.SEApplication.ActiveEnvironment
                Case "Part", _
                     "SheetMetal"
                    Show3DDimensions()
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' On form closing the last location, the buttons per row and the group states will be saved.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The closing sequence saves state first and only then releases host objects, so the saved
        ' options do not depend on the mouse or command still being usable.
        Dim myOptions As ToolPrivateProperties = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
        ' GetCurrentLocation writes the current floating flag and position back into the options.
        ' Load passes the same three members to SetFormMode on the next start.
        GetCurrentLocation(Me, VALRETIATool.SEApplication, myOptions.FormFloating, myOptions.FormLeft, myOptions.FormTop)
        myOptions.ButtonInRow = Me.ButtonsInLine
        Dim thisGroup As Object
        ' Collapsed states are stored by each group's Tag, which CreateNaviGroups sets to the
        ' group id 0 to 7, not by control order.
        For Each thisGroup In Me.Controls
            If TypeOf thisGroup Is Guifreaks.Navisuite.NaviGroup Then
                myOptions.GroupCollapsed.Item(CInt(DirectCast(thisGroup, Guifreaks.Navisuite.NaviGroup).Tag)) = Not DirectCast(thisGroup, Guifreaks.Navisuite.NaviGroup).Expanded
            End If
        Next
        VALRETIATool.ToolOptions.SaveUserChanges()
        ' A repeat-count dialog still held at this point is closed and disposed.
        ' Buttons_ButtonClick normally sets this field back to Nothing after each use.
        If Not DimCountForm Is Nothing Then
            DimCountForm.Close()
            DimCountForm.Dispose()
        End If
        ' The mouse COM reference is released before the command is marked done.
        ReleaseCOM(m_Mouse)
        Try
            ' Setting Done ends the host command. It sits in a Try because _SECommand is Nothing
            ' when no command was ever assigned to SECmd.
            _SECommand.Done = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' On Resize the GetHeight from the Buttons and the Groups gets the Height and the Width
    ''' </summary>
    Private Sub NaviGroup_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NaviGroup8.Resize, NaviGroup7.Resize, NaviGroup6.Resize, NaviGroup5.Resize, NaviGroup4.Resize, NaviGroup3.Resize, NaviGroup2.Resize, NaviGroup1.Resize
        ' Resizes that happen before Load sets StartResize, such as during designer
        ' initialisation, are ignored.
        If StartResize Then
            ' The client width is one row of buttons plus 2 pixels, with the window's non-client
            ' width added on top. For example, with 4 buttons per row the client area is 4 * 40 +
            ' 2 = 162 pixels wide.
            Me.Width = (Me.ButtonsInLine * BUTTON_SIZE + 2) + (Me.Width - Me.DisplayRectangle.Width)
            ' The height is the menu strip, the non-client frame and the current height of all
            ' eight groups, so expanding or collapsing any group changes the form height.
            Me.Height = Me.MenuStrip1.Height +
                        (Me.Height - Me.DisplayRectangle.Height) +
                        Me.NaviGroup1.Height + Me.NaviGroup2.Height + Me.NaviGroup3.Height + Me.NaviGroup4.Height +
                        Me.NaviGroup5.Height + Me.NaviGroup6.Height + Me.NaviGroup7.Height + Me.NaviGroup8.Height
            ' The dropdown width follows NaviGroup1 minus 6 pixels, the same 2 * 3 pixel border
            ' used in GetHeightFromToleranceDisplay.
            Me.DropDwnToleranceDisplay.Width = Me.NaviGroup1.Width - 6
        End If
    End Sub

    ''' <summary>
    ''' Expand all Navigation Groups.
    ''' </summary>
    Private Sub TSMExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMExpand.Click
        Dim NaviGroup As Object
        For Each NaviGroup In Me.Controls
            If TypeOf NaviGroup Is Guifreaks.Navisuite.NaviGroup Then
                DirectCast(NaviGroup, Guifreaks.Navisuite.NaviGroup).Expand()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collapse all Navigation Groups, but the group of the last used function stays expanded.
    ''' </summary>
    Private Sub TSMCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMCollapse.Click
        Dim NaviGroup As Object
        For Each NaviGroup In Me.Controls
            SuspendLayout()
            If TypeOf NaviGroup Is Guifreaks.Navisuite.NaviGroup Then
                ' The group of the last used function is expanded even if it was collapsed, so its
                ' highlighted button stays visible.
                If DirectCast(NaviGroup, Guifreaks.Navisuite.NaviGroup).Tag <> VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup Then
                    DirectCast(NaviGroup, Guifreaks.Navisuite.NaviGroup).Collapse()
                Else
                    DirectCast(NaviGroup, Guifreaks.Navisuite.NaviGroup).Expand()
                End If
            End If
            ResumeLayout()
        Next
    End Sub

    ''' <summary>
    ''' makes the form wider, Resets the group heights. Refeshes the Form Layout.
    ''' </summary>
    Private Sub TSMWider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMWider.Click
        ' The menu item is disabled once MaxButtonsInLine is reached.
        If ButtonsInLine < MaxButtonsInLine Then
            ' SetNewExpandedHeight recomputes every group's expanded height from the new row width
            ' before the form is resized.
            ButtonsInLine += 1
            SetNewExpandedHeight()
            ' A width change on NaviGroup1 raises its Resize event. NaviGroup_Resize then
            ' recomputes the form width and height from the updated ButtonsInLine.
            Me.NaviGroup1.Width = 100
            ' Widening always makes narrowing possible again. The Wider item is disabled once the
            ' maximum of 7 is reached.
            TSMSmaller.Enabled = True
            If ButtonsInLine >= MaxButtonsInLine Then
                TSMWider.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' makes the form smaler, Resets the group heights. Refeshes the Form Layout.
    ''' </summary>
    Private Sub TSMSmaller_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSMSmaller.Click
        ' The menu item is disabled once MinButtonsInLine is reached.
        If ButtonsInLine > MinButtonsInLine Then
            ' This mirrors TSMWider_Click: the row width goes down by one, heights are recomputed,
            ' and the form is resized through NaviGroup1's Resize event.
            ButtonsInLine -= 1
            SetNewExpandedHeight()
            Me.NaviGroup1.Width = 100
            TSMWider.Enabled = True
            If ButtonsInLine <= MinButtonsInLine Then
                TSMSmaller.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set New Height of a Group after button resize or form resize. 
    ''' </summary>
    Private Sub SetNewExpandedHeight()
        Dim NaviGroup As Object
        Dim thisFLT As FlowLayoutPanel = Nothing
        Dim thisGroup As Guifreaks.Navisuite.NaviGroup = Nothing
        Dim NewHeight As Integer

        Dim myOptions As ToolPrivateProperties = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)

        ' Each group's buttons live in the first FlowLayoutPanel among its controls, as added by
        ' AddButtons.
        For Each NaviGroup In Me.Controls
            If TypeOf NaviGroup Is Guifreaks.Navisuite.NaviGroup Then
                thisGroup = DirectCast(NaviGroup, Guifreaks.Navisuite.NaviGroup)
                Try
                    Dim obj As Object
                    For Each obj In thisGroup.Controls
                        If TypeOf obj Is FlowLayoutPanel Then
                            thisFLT = CType(obj, FlowLayoutPanel)
                            Exit For
                        End If
                    Next
                    ' The expanded height depends only on the button count and the current
                    ' ButtonsInLine. For example, 10 buttons at 4 per row need 3 rows.
                    NewHeight = GetHeightFromButtons(thisGroup, thisFLT.Controls.Count)
                    ' In the dimension type group the panel is docked to the top. It therefore
                    ' gets an explicit height, and the tolerance dropdown is placed below it,
                    ' adding its own height to the group.
                    If thisGroup.Tag = NavGroups.NGDimType Then
                        thisFLT.Height = NewHeight
                        NewHeight = NewHeight + GetHeightFromToleranceDisplay(NewHeight, thisFLT.Width)
                    End If
                    ' Height is first set to the expanded value; the saved state then collapses
                    ' the group again where needed.
                    thisGroup.ExpandedHeight = NewHeight
                    thisGroup.Height = thisGroup.ExpandedHeight
                    Dim GroupId As Integer = CInt(DirectCast(NaviGroup, Guifreaks.Navisuite.NaviGroup).Tag)
                    ' A group is expanded when its saved state is not collapsed or when it holds
                    ' the last used function, the same rule CreateNaviGroups applies at load.
                    If Not myOptions.GroupCollapsed(GroupId) Or GroupId = myOptions.LastGroup Then
                        NaviGroup.Expand()
                    Else
                        NaviGroup.Collapse()
                    End If
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Common button_click event for each dynamical created button.
    ''' </summary>
    Private Sub Buttons_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        ' Every dynamically created button shares this handler. The button's Tag holds its
        ' function number, set in CreateButton.
        Dim ThisButton As Button = DirectCast(eventSender, Button)
        ' The previously selected button is found by its stored group and function and
        ' unhighlighted before the options are overwritten with the new selection.
        Dim curButton As Button = GetButton(CInt(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup), CInt(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction))
        If Not curButton Is Nothing Then
            ButtonAppearance(curButton, False)
        End If

        Dim myfunction As DimEdFunctions.DimFunctions = CType(CInt(ThisButton.Tag), DimEdFunctions.DimFunctions)
        Dim DimCountButton As Button

        ' LastFunction and LastGroup are the shared selection state read later by Mouse_MouseDown,
        ' the dropdown handlers, the activation focus and FormClosing.
        VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction = myfunction
        ' The group comes from the button's parents, so a favorite copy records group 0, while the
        ' same function clicked in its home group records that group.
        VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup = GetGroupIdFromButton(ThisButton)

        ButtonAppearance(ThisButton, True)

        ' The multiply functions prepare their count strings here. The two variable-count
        ' functions also open the repeat count dialog modally.
        Select Case myfunction
            Case DimEdFunctions.DimFunctions.MultiplyX2
                GenerateCountStrings(2, False)
            Case DimEdFunctions.DimFunctions.MultiplyX4
                GenerateCountStrings(4, False)
            Case DimEdFunctions.DimFunctions.MultiplyXn
                GenerateCountStrings(RepeatCount, (myfunction = DimEdFunctions.DimFunctions.MultiplyXnFullCircle))
                ' The dialog is created on demand, shown modally 50 pixels right of and below the
                ' form's top-left corner, and told which function it edits.
                If DimCountForm Is Nothing Then
                    DimCountForm = New frmDimCount()
                End If
                DimCountForm.XPos = Me.Left + 50
                DimCountForm.YPos = Me.Top + 50
                DimCountForm.Func = myfunction
                DimCountForm.ShowDialog(Me)
                ' After the dialog closes, the original button's tooltip is rebuilt with
                ' GetSpecialToolTip so a changed count shows there. GetButton(CommandID) searches
                ' only groups 1 to 7, so a favorite copy keeps its earlier tooltip.
                DimCountButton = GetButton(DimEdFunctions.DimFunctions.MultiplyXn)
                ToolTip.SetToolTip(DimCountButton, GetSpecialToolTip(DimEdFunctions.DimFunctions.MultiplyXn, VALRETIATool.ToolNls))
                ' The dialog is disposed and the field cleared after each use, so the next click
                ' creates a new instance.
                DimCountForm.Close()
                DimCountForm.Dispose()
                DimCountForm = Nothing
            Case DimEdFunctions.DimFunctions.MultiplyXnFullCircle
                ' This follows the same dialog sequence as MultiplyXn, but uses the full-circle
                ' count and passes True as the full-circle flag to GenerateCountStrings.
                GenerateCountStrings(RepeatCount360, (myfunction = DimEdFunctions.DimFunctions.MultiplyXnFullCircle))
                If DimCountForm Is Nothing Then
                    DimCountForm = New frmDimCount()
                End If
                DimCountForm.XPos = Me.Left + 50
                DimCountForm.YPos = Me.Top + 50
                DimCountForm.Func = myfunction
                DimCountForm.ShowDialog(Me)
                DimCountButton = GetButton(DimEdFunctions.DimFunctions.MultiplyXnFullCircle)
                ToolTip.SetToolTip(DimCountButton, GetSpecialToolTip(DimEdFunctions.DimFunctions.MultiplyXnFullCircle, VALRETIATool.ToolNls))
                DimCountForm.Close()
                DimCountForm.Dispose()
                DimCountForm = Nothing
        End Select

        ' The dropdown is rebound for the new function. It is enabled with its own list for the
        ' three tolerance-type functions, and cleared and disabled for all others.
        InitToleranceDropDown(DropDwnToleranceDisplay, VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction)

        If DropDwnToleranceDisplay.Enabled Then
            DropDwnToleranceDisplay.Focus()
            ' The dropdown sits inside the dimension type group. When a tolerance function is
            ' chosen from favorites, that group is expanded so the dropdown is visible.
            If VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup = DimEdFunctions.NavGroups.NGFavorites Then
                Dim showThisGroup As Object
                For Each showThisGroup In Me.Controls
                    If TypeOf showThisGroup Is Guifreaks.Navisuite.NaviGroup Then
                        If DirectCast(showThisGroup, Guifreaks.Navisuite.NaviGroup).Tag = DimEdFunctions.NavGroups.NGDimType Then
                            DirectCast(showThisGroup, Guifreaks.Navisuite.NaviGroup).Expand()
                            Exit For
                        End If
                    End If
                Next
            End If
        Else
            Try
                ' Focus failures are ignored; they affect only keyboard focus, not the recorded
                ' selection.
                ThisButton.Focus()
            Catch

            End Try
        End If

        ' The status bar text is built from the button's tooltip plus a prompt chosen by function
        ' number.
        SetStatusBar(ThisButton, VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction)

        ' _IsFirstChange becomes False only after Mouse_MouseDown has applied a change
        ' successfully. From then on, every button click opens an undo transaction named after the
        ' form caption.
        If Not _IsFirstChange Then
            VALRETIATool.ToolCommandHandler.ToolSECommand.BeginUndoTransaction(Text)
        End If
    End Sub


    ''' <summary>
    ''' Mouse Down and detect if Dimension is used
    ''' </summary>
    Private Sub Mouse_MouseDown(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object) Handles m_Mouse.MouseDown
        ' The event fires for any click, but only clicks that located a graphic object are
        ' processed.
        If Not pGraphicDispatch Is Nothing Then
            ' The object's Type property is read late-bound through reflection, because
            ' pGraphicDispatch arrives only as Object.
            Dim ObjectType As SolidEdgeFramework_VALRETIA.ObjectType = CType(pGraphicDispatch.GetType().InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, pGraphicDispatch, Nothing), SolidEdgeFramework_VALRETIA.ObjectType)
            Dim ObjDimension As SolidEdgeFrameworkSupport_VALRETIA.Dimension
            Dim stat As Boolean

            Select Case ObjectType
                ' Only objects whose type code equals this one value are handled, and they are
                ' cast to a Dimension. Other located objects are ignored.
                Case CType(488188096, SolidEdgeFramework_VALRETIA.ObjectType)
                    ObjDimension = DirectCast(pGraphicDispatch, SolidEdgeFrameworkSupport_VALRETIA.Dimension)
                    ' The stored function and the dropdown's index are passed to SetDim. For
                    ' functions whose dropdown is disabled, the index is -1, as set by
                    ' InitToleranceDropDown.
                    stat = SetDim(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction, _
                                  DropDwnToleranceDisplay.SelectedIndex, ObjDimension)
                    ' A True result marks that a change has been made, which switches on the undo
                    ' transaction start in Buttons_ButtonClick.
                    If stat Then
                        _IsFirstChange = False
                    End If
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Resets the Form State
    ''' </summary>
    ''' <param name="Sender">Menu item</param>
    ''' <param name="E">EventArgs</param>
    Private Sub WindowFloat_Click(ByVal Sender As Object, ByVal E As EventArgs) Handles WindowFloat.Click
        ' The menu item's new checked state is stored immediately, so the mode chosen here is also
        ' what FormClosing and the next Load use.
        VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormFloating = WindowFloat.Checked
        Dim nlsIdentifier As Integer
        If WindowFloat.Checked Then
            WindowFloat.Image = ImagesPin.Images.Item(1)
            WindowFloat.ToolTipText = VALRETIATool.ToolNls.GetNLString("ToolTips.WindowBind", nlsIdentifier)
            WindowFloat.BackColor = Color.White
        Else
            WindowFloat.Image = ImagesPin.Images.Item(0)
            WindowFloat.ToolTipText = VALRETIATool.ToolNls.GetNLString("ToolTips.WindowUnBind", nlsIdentifier)
            WindowFloat.BackColor = Color.White
        End If
        ' The form is hidden while SetFormMode changes its mode and shown again afterwards. Here
        ' the third argument is True, where Load passes False.
        Me.Hide()
        SetFormMode(Me, VALRETIATool.SEApplication, True,
                    CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormFloating, Boolean),
                    VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormLeft,
                    VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormTop)
        Me.Show()
    End Sub

    ''' <summary>
    ''' Set the tolerance or class fit or other info to the Option Property
    ''' </summary>
    Private Sub DropDwnToleranceDisplay_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles DropDwnToleranceDisplay.SelectionChangeCommitted

        ' Each tolerance-type function keeps its own remembered index, so switching between
        ' functions restores the choice last made for each. SelectionChangeCommitted is raised
        ' only by user selection, so the programmatic index changes in InitToleranceDropDown do
        ' not overwrite these values.
        If VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction = DimEdFunctions.DimFunctions.DimValueTolerance Then
            VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastTolFunction = DropDwnToleranceDisplay.SelectedIndex
        ElseIf VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction = DimEdFunctions.DimFunctions.DimValueTolClass Then
            VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastClassFunction = DropDwnToleranceDisplay.SelectedIndex
        ElseIf VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction = DimEdFunctions.DimFunctions.DimValueHoleShaft Then
            VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastHoleShaftFunction = DropDwnToleranceDisplay.SelectedIndex
        End If
        ' The tooltip shows the full selected text, which the narrow combo may cut off.
        ToolTip.SetToolTip(DropDwnToleranceDisplay, DropDwnToleranceDisplay.SelectedItem.ToString)
    End Sub


    ''' <summary>
    ''' While the dropdown is open the form is not brought to front
    ''' </summary>
    Private Sub DropDwnToleranceDisplay_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDwnToleranceDisplay.DropDown
        Me.DisableFormToTop = True
    End Sub

    ''' <summary>
    ''' After the dropdown is closed the form may be brought to front again
    ''' </summary>
    Private Sub DropDwnToleranceDisplay_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDwnToleranceDisplay.DropDownClosed
        Me.DisableFormToTop = False
    End Sub

#Region "XML-ButtonsAndGroups"
    ''' <summary>
    ''' Create Navi Groups and Buttons dynamically.
    ''' </summary>
    Private Sub CreateNaviGroups()
        Dim GroupName As String
        Dim thisGroup As Guifreaks.Navisuite.NaviGroup
        Dim group As Integer
        Dim findname As String
        Dim myOptions As ToolPrivateProperties = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
        Dim nlsResult As Integer
        With myOptions
            ' Favorites are compacted and cleared of duplicates before any buttons are built, so
            ' RestoreFavorites sees valid ids first and empty -1 slots after them.
            ValidateFavorites(.Favorites)
            ' GroupCollapsed is padded so that index 0 exists before the loop. Each pass then adds
            ' at most one entry, so by group g at least g + 1 entries exist. For example, an empty
            ' list grows to 8 entries, one per group id 0 to 7.
            If .GroupCollapsed.Count = 0 Then
                .GroupCollapsed.Add(False)
            End If
            ' Groups 1 to 7 are built before the favorites group, because RestoreFavorites copies
            ' buttons found by GetButton(CommandID), which searches only groups 1 to 7.
            For group = 1 To 7    'Gruppe 1....7
                If group >= .GroupCollapsed.Count Then
                    .GroupCollapsed.Add(False)
                End If
                ' Group id g lives in the designer control named NaviGroup plus g + 1. Group 1 is
                ' NaviGroup2, group 7 is NaviGroup8, and group 0 is NaviGroup1.
                findname = "NaviGroup" + (group + 1).ToString
                thisGroup = DirectCast(Me.Controls.Item(Me.Controls.IndexOfKey(findname)), Guifreaks.Navisuite.NaviGroup)
                ' The Tag set here is the group id that every group lookup, the AddButtons switch
                ' and the saved collapsed states rely on.
                thisGroup.Tag = group
                GroupName = VALRETIATool.ToolNls.GetNLString("GroupNames.Group" + group.ToString, nlsResult)
                ' A localised group name replaces the built-in header only when the text key was
                ' found (result 0). Otherwise the default from GroupHeader stays.
                If nlsResult = 0 Then
                    GroupHeader(group) = GroupName
                End If
                thisGroup.Caption = GroupHeader(group)
                ' Tab order follows the group id, offset by 10.
                thisGroup.TabIndex = group + 10
                AddButtons(thisGroup)
                ' A group saved as collapsed is still expanded if it contains the last used
                ' function.
                If Not .GroupCollapsed(group) Or group = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup Then
                    thisGroup.Expand()
                Else
                    thisGroup.Collapse()
                End If
            Next

            ' The favorites group, id 0, is built last, once all buttons it may copy exist.
            group = 0              'Favoriten
            findname = "NaviGroup" + (group + 1).ToString
            thisGroup = DirectCast(Me.Controls.Item(Me.Controls.IndexOfKey(findname)), Guifreaks.Navisuite.NaviGroup)
            thisGroup.Tag = group
            GroupName = VALRETIATool.ToolNls.GetNLString("GroupNames.Group" + group.ToString, nlsResult)
            If nlsResult = 0 Then
                GroupHeader(group) = GroupName
            End If
            thisGroup.Caption = GroupHeader(group)
            thisGroup.TabIndex = group + 10
            AddButtons(thisGroup)
            If Not .GroupCollapsed(group) Or group = .LastGroup Then
                thisGroup.Expand()
            Else
                thisGroup.Collapse()
            End If
        End With

        ' Menu texts are localised after the groups are built. These calls ignore the found flag
        ' and take whatever GetNLString returns.
        TSMExpand.Text = VALRETIATool.ToolNls.GetNLString("ContextMenu.GroupsExpand", nlsResult)       'MultiLanguageText
        TSMCollapse.Text = VALRETIATool.ToolNls.GetNLString("ContextMenu.GroupsCollapse", nlsResult)       'MultiLanguageText
        TSMWider.Text = VALRETIATool.ToolNls.GetNLString("ContextMenu.FormWidthExpand", nlsResult)       'MultiLanguageText
        TSMSmaller.Text = VALRETIATool.ToolNls.GetNLString("ContextMenu.FormWidthShrink", nlsResult)       'MultiLanguageText
        AddToolStripMenuItem.Text = VALRETIATool.ToolNls.GetNLString("ContextMenu.AddToFavorites", nlsResult)       'MultiLanguageText
        RemoveToolStripMenuItem.Text = VALRETIATool.ToolNls.GetNLString("ContextMenu.RemoveFromFavorites", nlsResult)       'MultiLanguageText
    End Sub

    ''' <summary>
    ''' Each group gets its buttons.
    ''' </summary>
    Private Sub AddButtons(ByVal thisGroup As Guifreaks.Navisuite.NaviGroup)
        Dim NewHeight As Integer
        ' Each group gets a new FlowLayoutPanel that fills it, so its buttons wrap into rows by
        ' the panel's width.
        Dim thisFlowLayout As New FlowLayoutPanel
        With thisFlowLayout
            .Padding = New Padding(0)
            .Dock = DockStyle.Fill
        End With
        ' The panel is added before any buttons. The favorites menu handlers later take
        ' Controls.Item(0) of the favorites group as this panel.
        thisGroup.Controls.Add(thisFlowLayout)
        With thisGroup
            ' The Tag compared here is the group id set by CreateNaviGroups. Each case adds
            ' buttons as pairs of image index and function number, so the image shown and the
            ' function applied are set independently.
            Select Case .Tag
                Case NavGroups.NGLinesAndSymbols
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 0, DimEdFunctions.DimFunctions.LineArrowLeft))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 1, DimEdFunctions.DimFunctions.LineArrowRight))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 2, DimEdFunctions.DimFunctions.LineArrowBoth))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 3, DimEdFunctions.DimFunctions.LineArrowNone))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 7, DimEdFunctions.DimFunctions.PointRight))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 6, DimEdFunctions.DimFunctions.PointLeft))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 8, DimEdFunctions.DimFunctions.PointBoth))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 9, DimEdFunctions.DimFunctions.DiameterBent))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 10, DimEdFunctions.DimFunctions.DiameterNotBent))
                    NewHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
                Case NavGroups.NGArrows
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 4, DimEdFunctions.DimFunctions.LineArrowsInside))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 5, DimEdFunctions.DimFunctions.LineArrowsOutside))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 11, DimEdFunctions.DimFunctions.RadiusLineNotConnect))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 12, DimEdFunctions.DimFunctions.RadiusLineConnect))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 13, DimEdFunctions.DimFunctions.RadiusLineConnInside))
                    NewHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
                Case NavGroups.NGPosition
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 16, DimEdFunctions.DimFunctions.ValueLeft))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 14, DimEdFunctions.DimFunctions.ValueCenter))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 15, DimEdFunctions.DimFunctions.ValueRight))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 56, DimEdFunctions.DimFunctions.ValueBackground))
                    NewHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
                Case NavGroups.NGPrefix
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 17, DimEdFunctions.DimFunctions.PrefixDiameter))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 19, DimEdFunctions.DimFunctions.PrefixSquare))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 20, DimEdFunctions.DimFunctions.PrefixWidthFlats))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 21, DimEdFunctions.DimFunctions.PrefixTilde))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 22, DimEdFunctions.DimFunctions.PrefixSystem))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 23, DimEdFunctions.DimFunctions.PrefixSphereDiameter))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 24, DimEdFunctions.DimFunctions.PrefixSphereRadius))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 25, DimEdFunctions.DimFunctions.PrefixArcLength))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 26, DimEdFunctions.DimFunctions.PrefixDevelopedLength))
                    NewHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
                Case NavGroups.NGSpecial
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 54, DimEdFunctions.DimFunctions.HoleCallout))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 30, DimEdFunctions.DimFunctions.Equal))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 31, DimEdFunctions.DimFunctions.ReferenceEqual))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 50, DimEdFunctions.DimFunctions.X45Deg))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 36, DimEdFunctions.DimFunctions.MinDim))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 37, DimEdFunctions.DimFunctions.MaxDim))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 52, DimEdFunctions.DimFunctions.MultiplyX2))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 53, DimEdFunctions.DimFunctions.MultiplyX4))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 51, DimEdFunctions.DimFunctions.MultiplyXn))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 57, DimEdFunctions.DimFunctions.MultiplyXnFullCircle))
                    NewHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
                Case NavGroups.NGReset
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 38, DimEdFunctions.DimFunctions.ResetPrefix))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 39, DimEdFunctions.DimFunctions.ResetDim))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 40, DimEdFunctions.DimFunctions.ResetPostfix))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 41, DimEdFunctions.DimFunctions.ResetAll))
                    NewHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
                ' In the dimension type group the panel is docked to the top instead of filling,
                ' so the tolerance dropdown can sit under it. Its height is fixed to the button
                ' rows, and the dropdown height is added to the group.
                Case NavGroups.NGDimType
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 27, DimEdFunctions.DimFunctions.ReferenceDim))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 28, DimEdFunctions.DimFunctions.BaseSizeDim))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 29, DimEdFunctions.DimFunctions.InspectionDim))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 47, DimEdFunctions.DimFunctions.BaseDim))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 42, DimEdFunctions.DimFunctions.DimValueNominal))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 43, DimEdFunctions.DimFunctions.DimValueTolerance))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 44, DimEdFunctions.DimFunctions.DimValueTolClass))
                    thisFlowLayout.Controls.Add(CreateButton("", ImageListButtons, 55, DimEdFunctions.DimFunctions.DimValueHoleShaft))
                    thisFlowLayout.Dock = DockStyle.Top
                    NewHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
                    thisFlowLayout.Height = NewHeight
                    NewHeight = NewHeight + GetHeightFromToleranceDisplay(NewHeight, thisFlowLayout.Width)
                ' The favorites group is filled from the saved favorite ids. An empty list still
                ' gets one row of height.
                Case NavGroups.NGFavorites          'Favoriten
                    RestoreFavorites(thisFlowLayout)
                    NewHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
            End Select
        End With
        ' Setting Height raises the group's Resize event, which refits the form once Load has set
        ' StartResize.
        thisGroup.ExpandedHeight = NewHeight
        thisGroup.Height = thisGroup.ExpandedHeight
    End Sub

    ''' <summary>
    ''' Get the Height of the Group for the Top of the ToleranceComboBox
    ''' </summary>
    ''' <param name="grp">Group</param>
    ''' <param name="Buttons">Button Count as Integer</param>
    ''' <returns>return Integer Height without the Dropdown Height</returns>
    Private Function GetHeightFromButtons(ByVal grp As Guifreaks.Navisuite.NaviGroup, ByVal Buttons As Integer) As Integer
        Dim lines As Integer
        ' Rows are rounded up by integer division. For example, 9 buttons at 4 per row give (9 +
        ' 3) \ 4 = 3 rows, and a height of HeaderHeight + 3 * 40 + 3.
        lines = (Buttons + ButtonsInLine - 1) \ ButtonsInLine
        ' A group without buttons, such as an empty favorites group, still keeps one row of space.
        If lines = 0 Then
            lines = 1
        End If
        Return grp.HeaderHeight + lines * BUTTON_SIZE + BUTTON_BORDER
    End Function

    ''' <summary>
    ''' Get the Height of the ToleranceComboBox
    ''' </summary>
    ''' <param name="NewTop">Integer Value of the top</param>
    ''' <param name="NewWidth">Integer Value of the width</param>
    ''' <returns>Height of the ToleranceComboBox</returns>
    Private Function GetHeightFromToleranceDisplay(ByVal NewTop As Integer, ByVal NewWidth As Integer) As Integer
        Dim newHeight As Integer
        ' The returned extra height is the dropdown height plus 6 pixels, three above and three
        ' below it.
        newHeight = DropDwnToleranceDisplay.Height + 6
        ' Besides returning the height, this positions the dropdown 3 pixels below the button
        ' panel and narrows it by 3 pixels on each side.
        DropDwnToleranceDisplay.Top = NewTop + BUTTON_BORDER
        DropDwnToleranceDisplay.Left = BUTTON_BORDER
        DropDwnToleranceDisplay.Width = NewWidth - 2 * BUTTON_BORDER
        Return newHeight
    End Function

    ''' <summary>
    ''' Favorite Button
    ''' </summary>
    ''' <param name="BtnText">Text of the Button</param>
    ''' <param name="imageList">ImageList from Toolbar</param>
    ''' <param name="ImageIndex">Image index in the toolbar imagelist</param>
    ''' <param name="BtnFunction">The function which will be called by click</param>
    ''' <returns>a prepared button</returns>
    ''' <remarks>has additional the context Menu for remove operation </remarks>
    Private Function CreateFavoriteButton(ByVal BtnText As String, _
                                          ByVal imageList As ImageList, _
                                          ByVal ImageIndex As Integer, _
                                          ByVal BtnFunction As DimEdFunctions.DimFunctions) As Button
        ' A favorite button is an ordinary button except for its context menu, which offers
        ' removal instead of adding.
        Dim myBtn As Button = CreateButton(BtnText, imageList, ImageIndex, BtnFunction)
        myBtn.ContextMenuStrip = ContextMenuRemoveFavorites
        Return myBtn
    End Function

    ''' <summary>
    ''' Create a Button with specified attributes
    ''' </summary>
    ''' <param name="BtnText">Text of the Button</param>
    ''' <param name="imageList">ImageList from Toolbar</param>
    ''' <param name="ImageIndex">Image index in the toolbar imagelist</param>
    ''' <param name="BtnFunction">The function which will be called by click</param>
    ''' <returns>a prepared button</returns>
    Private Function CreateButton(ByVal BtnText As String, _
                                  ByVal imageList As ImageList, _
                                  ByVal ImageIndex As Integer, _
                                  ByVal BtnFunction As DimEdFunctions.DimFunctions) As Button
        Dim myBtn As New Button
        Dim nlsIdentifier As Integer
        With myBtn
            .Text = BtnText
            ' The function number in Tag is what the click handler, the button lookups and the
            ' favorites use to identify the button.
            .Tag = BtnFunction
            .ImageList = imageList
            .ImageIndex = ImageIndex
            .Width = BUTTON_SIZE
            .Height = BUTTON_SIZE
            ' The border width is fixed here; ButtonAppearance changes only its colour to mark the
            ' selection.
            .FlatAppearance.BorderSize = BUTTON_BORDER
            ' Zero margin places the buttons exactly 40 pixels apart, which the form width and
            ' group height calculations assume.
            .Margin = New Padding(0)
            .FlatStyle = FlatStyle.Flat
            .UseVisualStyleBackColor = False
            ' Buttons are created at runtime, so the shared click handler is attached explicitly.
            AddHandler .Click, AddressOf Buttons_ButtonClick
            ' The variable-count multiply buttons get a tooltip built by GetSpecialToolTip. All
            ' others read a text key made from the four-digit function number; for example,
            ' function 5 gives ToolTips.Button0005.
            If .Tag = DimEdFunctions.DimFunctions.MultiplyXn _
                      Or .Tag = DimEdFunctions.DimFunctions.MultiplyXnFullCircle Then
                ToolTip.SetToolTip(myBtn, GetSpecialToolTip(BtnFunction, VALRETIATool.ToolNls))
            Else
                ToolTip.SetToolTip(myBtn, VALRETIATool.ToolNls.GetNLString("ToolTips.Button" + Format(CInt(BtnFunction), "0000"), nlsIdentifier))
            End If

            ' Every new button offers adding to favorites. CreateFavoriteButton swaps this menu
            ' afterwards for favorite copies.
            .ContextMenuStrip = ContextMenuAddFavorites
            ' New buttons start unhighlighted; Load and the click handler highlight the selected
            ' one.
            ButtonAppearance(myBtn, False)
        End With
        Return myBtn
    End Function

    ''' <summary>
    ''' return GroupID as Integer of Button
    ''' </summary>
    ''' <returns>GroupId Integer of Button</returns>
    Private Function GetGroupIdFromButton(ByVal Button As Button) As Integer
        Dim thisGroup As Guifreaks.Navisuite.NaviGroup
        Dim GroupID As Integer = -1
        Try
            ' A button's parent is its FlowLayoutPanel, and that panel's parent is the group. A
            ' button outside that structure raises an exception here, and the function then
            ' returns -1.
            thisGroup = DirectCast(Button.Parent.Parent, Guifreaks.Navisuite.NaviGroup)
            If Not thisGroup Is Nothing Then
                GroupID = CInt(thisGroup.Tag)
                Exit Try
            End If
        Catch ex As Exception

        End Try
        Return GroupID
    End Function

    ''' <summary>
    ''' Get the Button from the Form via Group + CommandID
    ''' </summary>
    ''' <returns>button or nothing if not found</returns>
    Private Function GetButton(ByVal GroupID As Integer, ByVal CommandID As Integer) As Button
        Dim thisGroup As Guifreaks.Navisuite.NaviGroup = Nothing
        Dim foundButton As Button = Nothing

        ' Negative ids, such as the -1 used for empty favorite slots, never match a button.
        If CommandID < 0 Then
            Return Nothing
        End If

        ' Only the group with the given id is searched, so the result is the copy belonging to
        ' that group.
        thisGroup = GetNaviGroupFromForm(Me, GroupID)
        Try
            If Not thisGroup Is Nothing Then
                Dim thisObject As Object
                Dim thisFLT As FlowLayoutPanel
                For Each thisObject In thisGroup.Controls
                    If TypeOf thisObject Is FlowLayoutPanel Then
                        thisFLT = DirectCast(thisObject, FlowLayoutPanel)
                        Dim SearchObject As Object
                        For Each SearchObject In thisFLT.Controls
                            If TypeOf SearchObject Is Button Then
                                Dim thisButton As Button = DirectCast(SearchObject, Button)
                                ' The Tag is compared late-bound with the id, and the first match
                                ' in panel order is returned.
                                If thisButton.Tag = CommandID Then
                                    foundButton = thisButton
                                    Return foundButton
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Get the Button from the Form via all Groups
    ''' </summary>
    ''' <returns>button or nothing if not found</returns>
    Private Function GetButton(ByVal CommandID As Integer) As Button
        Dim thisGroup As Guifreaks.Navisuite.NaviGroup = Nothing
        Dim foundButton As Button = Nothing

        ' Only groups 1 to 7 are searched, skipping favorites group 0. This overload therefore
        ' yields the original button of a function, never a favorite copy.
        For groupID As Integer = 1 To 7
            thisGroup = GetNaviGroupFromForm(Me, groupID)
            Try
                If Not thisGroup Is Nothing Then
                    Dim thisObject As Object
                    Dim thisFLT As FlowLayoutPanel
                    For Each thisObject In thisGroup.Controls
                        If TypeOf thisObject Is FlowLayoutPanel Then
                            thisFLT = DirectCast(thisObject, FlowLayoutPanel)
                            Dim SearchObject As Object
                            For Each SearchObject In thisFLT.Controls
                                If TypeOf SearchObject Is Button Then
                                    Dim thisButton As Button = DirectCast(SearchObject, Button)
                                    If thisButton.Tag = CommandID Then
                                        foundButton = thisButton
                                        Return foundButton
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' GetGroup from Form or return Nothing
    ''' </summary>
    ''' <param name="ThisForm">Dimension Editor Form</param>
    ''' <param name="GroupID">GetGroup with this Tag</param>
    ''' <returns>NaviGroup</returns>
    Private Function GetNaviGroupFromForm(ByVal ThisForm As Form,
                                          ByVal GroupID As Integer) As Guifreaks.Navisuite.NaviGroup
        Dim foundGroup As Guifreaks.Navisuite.NaviGroup = Nothing
        Try
            Dim thisItem As Object
            For Each thisItem In ThisForm.Controls
                If TypeOf thisItem Is Guifreaks.Navisuite.NaviGroup Then
                    ' The group is identified by its Tag, the id set in CreateNaviGroups. Exit Try
                    ' ends the search at the first match, and Nothing is returned when no group
                    ' matches.
                    If DirectCast(thisItem, Guifreaks.Navisuite.NaviGroup).Tag = GroupID Then
                        foundGroup = DirectCast(thisItem, Guifreaks.Navisuite.NaviGroup)
                        Exit Try
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return foundGroup
    End Function

    ''' <summary>
    ''' ButtonAppearance. If not hightlihted then the FrameColor of the Button would be over the whole Button.BorderSiz and BorderColor
    ''' </summary>
    ''' <param name="thisBtn">Button to be shows as highlighted or not</param>
    ''' <param name="Highlight">True means Highlighted</param>
    Private Sub ButtonAppearance(ByVal thisBtn As Button, ByVal Highlight As Boolean)
        If Highlight Then
            thisBtn.FlatAppearance.BorderColor = Color.OrangeRed
        Else
            thisBtn.FlatAppearance.BorderColor = SystemColors.ControlLightLight
        End If
    End Sub
    ''' <summary>
    ''' Show the Status Bar Text
    ''' </summary>
    ''' <param name="ThisButton">Button for the ToolTip</param>
    ''' <param name="ButtonNumber">Button Number</param>
    Private Sub SetStatusBar(ByVal ThisButton As Button, ByVal ButtonNumber As Integer)
        ' The prompt is appended to the button's current tooltip text, so the status bar repeats
        ' what the tooltip shows.
        Dim ThisToolTip As String = ToolTip.GetToolTip(ThisButton)
        Dim nlsIdentifier As Integer

        ' Function numbers in these ranges get prompts from their own message keys; every other
        ' function gets the general dimension prompt.
        Select Case ButtonNumber
            Case 300 To 301
                VALRETIATool.SEApplication.StatusBar = ThisToolTip + ", " + VALRETIATool.ToolNls.GetNLString("MessageText.SelectRadiusOrDiameterDim", nlsIdentifier)
            Case 400 To 402, 703
                VALRETIATool.SEApplication.StatusBar = ThisToolTip + ", " + VALRETIATool.ToolNls.GetNLString("MessageText.SelectRadiusDim", nlsIdentifier)
            Case 800
                VALRETIATool.SEApplication.StatusBar = ThisToolTip + ", " + VALRETIATool.ToolNls.GetNLString("MessageText.SelectArclenDim", nlsIdentifier)
            Case Else
                VALRETIATool.SEApplication.StatusBar = ThisToolTip + ", " + VALRETIATool.ToolNls.GetNLString("MessageText.SelectDim", nlsIdentifier)
        End Select
    End Sub

    ''' <summary>
    ''' only for Visualisation of Dimensions
    ''' </summary>
    Public Sub Show3DDimensions()
        ' The host's selection set is indexed from 1 up to its Count.
        If VALRETIATool.SEApplication.ActiveWindow.SelectSet.Count > 0 Then
            For i As Integer = 1 To VALRETIATool.SEApplication.ActiveWindow.SelectSet.Count
                ' Each item is handled in its own Try, so an item without ShowDimensions is
                ' skipped without stopping the loop.
                Try
                    VALRETIATool.SEApplication.ActiveWindow.SelectSet.Item(i).ShowDimensions = True
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Initialise Lists for Tolerance and Class Tolerance
    ''' </summary>
    Private Sub InitToleranceTextLists()

        ' ReDim sets the upper bound, so this list has 3 entries at indices 0 to 2, the class list
        ' has 4, and the hole and shaft list has 3. These indices are the values stored in the
        ' options as the last selection.
        ReDim TolListTexts(2)
        Dim nlsIdentifier As Integer
        TolListTexts(0) = VALRETIATool.ToolNls.GetNLString("ToleranceType.TolAlpha", nlsIdentifier)
        TolListTexts(1) = VALRETIATool.ToolNls.GetNLString("ToleranceType.TolUnits", nlsIdentifier)
        TolListTexts(2) = VALRETIATool.ToolNls.GetNLString("ToleranceType.TolLimits", nlsIdentifier)
        ReDim ClassListTexts(3)
        ClassListTexts(0) = VALRETIATool.ToolNls.GetNLString("ClassFit.ClassFit", nlsIdentifier)
        ClassListTexts(1) = VALRETIATool.ToolNls.GetNLString("ClassFit.ClassFitToleranceOnly", nlsIdentifier)
        ClassListTexts(2) = VALRETIATool.ToolNls.GetNLString("ClassFit.ClassFitAndTolerance", nlsIdentifier)
        ClassListTexts(3) = VALRETIATool.ToolNls.GetNLString("ClassFit.ClassFitAndLimits", nlsIdentifier)
        ReDim HoleShaftListTexts(2)
        HoleShaftListTexts(0) = VALRETIATool.ToolNls.GetNLString("HoleShaft.ClassFitHoleShaft", nlsIdentifier)
        HoleShaftListTexts(1) = VALRETIATool.ToolNls.GetNLString("HoleShaft.ClassFitHoleShaftTol", nlsIdentifier)
        HoleShaftListTexts(2) = VALRETIATool.ToolNls.GetNLString("HoleShaft.ClassFitHoleShaftWithTol", nlsIdentifier)
    End Sub

    ''' <summary>
    ''' Initialise the Dropdown selection
    ''' </summary>
    ''' <param name="ThisCombo">ThisCombo Object custom property indicates, if the combobox is needed by the selected dimension</param>
    ''' <param name="CurrentFunction">the current dimension function</param>
    Private Sub InitToleranceDropDown(ByVal ThisCombo As ComboBox, ByVal CurrentFunction As Integer)
        ' Each tolerance-type function binds its own list, restores its saved index and enables
        ' the combo. Its open list is 50 pixels wider than the closed combo.
        Select Case CurrentFunction
            Case DimEdFunctions.DimFunctions.DimValueTolerance
                ThisCombo.DataSource = TolListTexts
                ThisCombo.DropDownWidth = DropDwnToleranceDisplay.Width + 50
                ' An out-of-range saved index is reset to 0 before use. For example, a stored 5
                ' against the 3 tolerance entries becomes 0.
                If VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastTolFunction < 0 Or VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastTolFunction > TolListTexts.Length - 1 Then
                    VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastTolFunction = 0
                End If
                ThisCombo.SelectedIndex = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastTolFunction
                ThisCombo.Enabled = True
                ToolTip.SetToolTip(ThisCombo, DropDwnToleranceDisplay.SelectedItem.ToString)
            Case DimEdFunctions.DimFunctions.DimValueTolClass
                ThisCombo.DataSource = ClassListTexts
                ThisCombo.DropDownWidth = DropDwnToleranceDisplay.Width + 50
                If VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastClassFunction < 0 Or VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastClassFunction > ClassListTexts.Length - 1 Then
                    VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastClassFunction = 0
                End If
                ThisCombo.SelectedIndex = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastClassFunction
                ThisCombo.Enabled = True
                ToolTip.SetToolTip(ThisCombo, DropDwnToleranceDisplay.SelectedItem.ToString)
            Case DimEdFunctions.DimFunctions.DimValueHoleShaft
                ThisCombo.DataSource = HoleShaftListTexts
                ThisCombo.DropDownWidth = DropDwnToleranceDisplay.Width + 50
                If VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastHoleShaftFunction < 0 Or VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastHoleShaftFunction > HoleShaftListTexts.Length - 1 Then
                    VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastHoleShaftFunction = 0
                End If
                ThisCombo.SelectedIndex = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastHoleShaftFunction
                ThisCombo.Enabled = True
                ToolTip.SetToolTip(ThisCombo, DropDwnToleranceDisplay.SelectedItem.ToString)
            ' For every other function the combo is cleared and disabled. Its SelectedIndex of -1
            ' is what Mouse_MouseDown then passes to SetDim.
            Case Else
                ThisCombo.SelectedIndex = -1
                ThisCombo.Text = ""
                ThisCombo.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Prepares the count strings for the saved function at load the same way Buttons_ButtonClick
    ''' does, but without opening the count dialog.
    ''' </summary>
    Private Sub InitCountStrings(ByVal CurrentFunction As Integer)
        Select Case CurrentFunction
            Case DimEdFunctions.DimFunctions.MultiplyX2
                GenerateCountStrings(2, False)
            Case DimEdFunctions.DimFunctions.MultiplyX4
                GenerateCountStrings(4, False)
            Case DimEdFunctions.DimFunctions.MultiplyXn
                GenerateCountStrings(RepeatCount, False)
            Case DimEdFunctions.DimFunctions.MultiplyXnFullCircle
                GenerateCountStrings(RepeatCount360, CurrentFunction = DimEdFunctions.DimFunctions.MultiplyXnFullCircle)
        End Select
    End Sub

    ''' <summary>
    ''' Restore Favorites
    ''' </summary>
    Private Sub RestoreFavorites(ByVal ThisFlowLayout As FlowLayoutPanel)
        Dim foundbutton As Button
        Dim myOptions As ToolPrivateProperties = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)

        ' Favorites are rebuilt in their saved order. Negative entries are empty slots and are
        ' skipped.
        For i As Integer = 0 To myOptions.Favorites.Count - 1
            If myOptions.Favorites(i) >= 0 Then
                ' The original button is looked up in groups 1 to 7, and the favorite copy takes
                ' its text, image and function.
                foundbutton = GetButton(myOptions.Favorites(i))
                If Not foundbutton Is Nothing Then
                    ThisFlowLayout.Controls.Add(CreateFavoriteButton(foundbutton.Text, ImageListButtons, foundbutton.ImageIndex, CType(CInt(foundbutton.Tag), DimEdFunctions.DimFunctions)))
                Else
                    ' An id with no matching button is marked empty. ValidateFavorites moves such
                    ' slots to the end on the next load or removal.
                    myOptions.Favorites(i) = -1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Validate the list, that all positive integers will be in the first section, all elements after them will be nevitive.
    ''' </summary>
    ''' <param name="list">Function List for validation</param>
    Private Sub ValidateFavorites(ByRef list As List(Of Integer))
        ' The list is rebuilt: valid ids keep their first position, negatives and repeats are
        ' dropped, and -1 pads it back to the original length. For example, {5, -1, 5, 7} becomes
        ' {5, 7, -1, -1}.
        Dim newlist As New List(Of Integer)
        For i As Integer = 0 To list.Count - 1
            If list(i) >= 0 And Not newlist.Contains(list(i)) Then
                newlist.Add(list(i))
            End If
        Next
        Dim startIndex As Integer = newlist.Count
        For i As Integer = startIndex To list.Count - 1
            newlist.Add(-1)
        Next
        ' The parameter is ByRef, so the caller's list reference is replaced by the new list
        ' rather than the old list being edited.
        list = newlist
    End Sub
#End Region

#Region "Popups"
    ''' <summary>
    ''' Add Favorites 
    ''' </summary>
    ''' <param name="sender">Additem of context menu</param>
    ''' <param name="e">EventArgs</param>
    Private Sub AddToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddToolStripMenuItem.Click
        ' The menu item's owner is the context menu, and its SourceControl is the button that was
        ' right-clicked.
        Dim tsc As ContextMenuStrip = DirectCast(DirectCast(sender, ToolStripMenuItem).Owner, ContextMenuStrip)
        Dim FunctionId As Integer = -1
        Dim thisButton As Button = DirectCast(tsc.SourceControl, Button)
        Dim thisGroup As Guifreaks.Navisuite.NaviGroup = Nothing
        Dim thisFlowLayout As FlowLayoutPanel = Nothing

        FunctionId = CInt(thisButton.Tag)

        If FunctionId >= 0 Then
            With CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
                ' A function already in favorites is not added again. FunctionId is set to -1, so
                ' no button is created below.
                If .Favorites.Contains(FunctionId) Then
                    FunctionId = -1  'Not possible
                Else
                    With .Favorites
                        Dim index As Integer = 0
                        ' The first empty (-1) slot is reused; if there is none, the id is
                        ' appended. For example, {12, -1, -1} with 30 added becomes {12, 30, -1}.
                        For index = 0 To .Count - 1
                            If .Item(index) < 0 Then
                                Exit For
                            End If
                        Next
                        ' When the loop ran to its end without Exit For, index equals Count, which
                        ' means no empty slot was found.
                        If index >= .Count Then
                            .Add(FunctionId)
                        Else
                            .Item(index) = FunctionId
                        End If
                    End With
                End If
            End With
        End If
        If FunctionId >= 0 Then
            thisGroup = GetNaviGroupFromForm(Me, NavGroups.NGFavorites)
            Try
                ' The favorites panel is taken as the group's first control, the panel added by
                ' AddButtons. The new copy is appended at the end, matching its slot order.
                thisFlowLayout = DirectCast(thisGroup.Controls.Item(0), FlowLayoutPanel)
                thisFlowLayout.Controls.Add(CreateFavoriteButton(thisButton.Text, ImageListButtons, thisButton.ImageIndex, CType(thisButton.Tag, DimEdFunctions.DimFunctions)))
                ' The group height is recomputed for the new button count. Exceptions in this step
                ' are ignored.
                thisGroup.ExpandedHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
                thisGroup.Height = thisGroup.ExpandedHeight
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Remove Favorites
    ''' </summary>
    ''' <param name="sender">Removeitem of context menu</param>
    ''' <param name="e">EventArgs</param>
    Private Sub RemoveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveToolStripMenuItem.Click
        Dim ThisPopup As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        Dim tsc As ContextMenuStrip = DirectCast(ThisPopup.Owner, ContextMenuStrip)
        Dim FunctionId As Integer = -1
        Dim thisGroup As Guifreaks.Navisuite.NaviGroup = Nothing
        Dim thisFlowLayout As FlowLayoutPanel = Nothing
        Dim myOptions As ToolPrivateProperties = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties)
        ' The right-clicked favorite's Tag gives the function id to remove.
        FunctionId = CInt(DirectCast(tsc.SourceControl, Button).Tag)

        Try
            With myOptions
                ' The id's slot is cleared and the list compacted again. An id not in the list
                ' makes IndexOf return -1; the indexer then throws, and both steps are skipped.
                .Favorites.Item(.Favorites.IndexOf(FunctionId)) = -1
                ValidateFavorites(.Favorites)
            End With
        Catch ex As Exception
        End Try
        ' When the removed favorite was the current function, the selection moves to the original
        ' button in its home group.
        If FunctionId = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction Then
            Dim thisButton As Button = GetButton(FunctionId)
            ' GetGroupIdFromButton returns -1 for a missing button, and the branch below
            ' overwrites that value.
            VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup = GetGroupIdFromButton(thisButton)
            If Not thisButton Is Nothing Then
                ButtonAppearance(thisButton, True)
            Else
                ' Without an original button, the selection falls back to LineArrowLeft in the
                ' lines and symbols group.
                VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction = DimEdFunctions.DimFunctions.LineArrowLeft
                VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup = DimEdFunctions.NavGroups.NGLinesAndSymbols
                thisButton = GetButton(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup, VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastFunction)
                ButtonAppearance(thisButton, True)
            End If
            Dim showThisGroup As Object
            ' The group holding the new selection is expanded so the highlight is visible.
            For Each showThisGroup In Me.Controls
                If TypeOf showThisGroup Is Guifreaks.Navisuite.NaviGroup Then
                    If DirectCast(showThisGroup, Guifreaks.Navisuite.NaviGroup).Tag = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).LastGroup Then
                        DirectCast(showThisGroup, Guifreaks.Navisuite.NaviGroup).Expand()
                    End If
                End If
            Next
        End If


        thisGroup = GetNaviGroupFromForm(Me, NavGroups.NGFavorites)
        Try
            thisFlowLayout = DirectCast(thisGroup.Controls.Item(0), FlowLayoutPanel)
            Dim thisObj As Object
            ' Only the first favorite button with this function is removed and disposed; adding
            ' keeps each function in favorites at most once.
            For Each thisObj In thisFlowLayout.Controls
                If DirectCast(thisObj, Button).Tag = FunctionId Then
                    thisFlowLayout.Controls.Remove(DirectCast(thisObj, Button))
                    DirectCast(thisObj, Button).Dispose()
                    Exit For
                End If
            Next
            ' The group height is recomputed after the removal. Any exception here is ignored.
            thisGroup.ExpandedHeight = GetHeightFromButtons(thisGroup, thisFlowLayout.Controls.Count)
            thisGroup.Height = thisGroup.ExpandedHeight
        Catch ex As Exception

        End Try
    End Sub


#End Region
End Class
