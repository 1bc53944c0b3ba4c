' A form that shows either a list of tools or a list of commands in two ObjectListView tables: a
' name/value table on top (GlobalListView) and a detail table below (DataListView). SetupToolList
' or SetupCommandList picks the mode by setting _InfoType to 1 or 2. Every later step branches on
' that value: Load applies saved window bounds, and closing stores bounds and both tables' column
' state in ProgramOptions.PrivateConfig. The setup methods re-apply that saved table state.
' ProgramOptions must be set before the form closes, because saving dereferences its
' PrivateConfig.
Imports System.ComponentModel
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text
Imports SharedVALRETIAClasses
Imports log4net

Public Class ToolInfo

    Friend Property ProgramOptions As MyProgramOptions

    ''' <summary>
    ''' The list is created once and kept for the form's lifetime. Items added through GlobalInfo
    ''' are the same objects the setup methods hand to GlobalListView, so they must be in place
    ''' before a setup method runs.
    ''' </summary>
    Private _GlobalInfo As Object = New List(Of ToolGlobalInfoHelper)
    Friend ReadOnly Property GlobalInfo As List(Of ToolGlobalInfoHelper)
        Get
            ' Assigning to the property's own name sets the value the Get returns; it is the
            ' stored list cast back to its element type.
            GlobalInfo = DirectCast(_GlobalInfo, List(Of ToolGlobalInfoHelper))
        End Get
    End Property

    ''' <summary>
    ''' Mode selector: 0 until a setup method runs, 1 for tools and 2 for commands. It decides which
    ''' InfoForm1 or InfoForm2 config slots are read and written. With 0, InitForm and
    ''' RestoreTableState do nothing, and SaveFormOptionValues only calls SaveMyUserChanges.
    ''' </summary>
    Private _InfoType As Integer

#Region " Code for Tools "

    ''' <summary>
    ''' Each view is cleared and emptied before its columns are rebuilt, so no rows are left bound
    ''' to the previous mode's columns.
    ''' </summary>
    Friend Sub SetupToolList(ByVal tools As List(Of SEAddinToolInfo), ByVal MyNLS As NLS)
        _InfoType = 1
        ' The top table's row is 80 high here against 200 in command mode.
        TableLayoutPanel1.RowStyles(0).Height = 80
        GlobalListView.Clear()
        GlobalListView.SetObjects(Nothing)
        SetupGlobalList(MyNLS, _InfoType)
        GlobalListView.SetObjects(_GlobalInfo)
        ' SetupGlobalList turns hyperlinks off, so they are switched back on only after the
        ' objects are set. This makes the Value column, marked as a hyperlink for mode 1, act as
        ' links.
        GlobalListView.UseHyperlinks = True

        DataListView.Clear()
        DataListView.SetObjects(Nothing)
        SetupToolColumns(MyNLS)
        DataListView.ShowGroups = False

        DataListView.UseExplorerTheme = False
        DataListView.SetObjects(tools)
        DataListView.FullRowSelect = True
        ' This runs after both views have their new columns, so the saved widths and order from
        ' the last close in tool mode apply to the current columns.
        RestoreTableState(_InfoType)
    End Sub

#End Region

#Region " Code for Commands "

    Friend Sub SetupCommandList(ByVal commands As List(Of ToolCommandInfoHelper), ByVal MyNLS As NLS)
        _InfoType = 2
        ' In command mode the saved state is restored twice: once here against whatever columns
        ' the views still hold, and again at the end after the new columns exist.
        RestoreTableState(_InfoType)
        TableLayoutPanel1.RowStyles(0).Height = 200
        GlobalListView.Clear()
        GlobalListView.SetObjects(Nothing)
        SetupGlobalList(MyNLS, _InfoType)
        GlobalListView.SetObjects(_GlobalInfo)

        DataListView.Clear()
        DataListView.SetObjects(Nothing)
        SetupCommandColumns(MyNLS)
        DataListView.ShowGroups = False

        DataListView.UseExplorerTheme = False
        ' The False argument asks ObjectListView not to preserve the previous selection and state
        ' while the new list is loaded.
        DataListView.SetObjects(commands, False)
        DataListView.FullRowSelect = True
        RestoreTableState(_InfoType)
    End Sub

#End Region

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Hiding keeps the instance alive for reuse. Hide does not raise FormClosing, so bounds
        ' and table state are not saved by this button.
        Me.Hide()
    End Sub

    '-----------------------------------------------------------------------
    ' Form
    '-----------------------------------------------------------------------

    Private Sub ToolInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load reads _InfoType, so a setup method must run before the form is first shown for the
        ' saved bounds to apply. Otherwise the form keeps its designer bounds.
        InitForm(_InfoType)
    End Sub

    Private Sub ToolInfo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'save the current forms size/position/visibility and other stuff
        SaveFormOptionValues(_InfoType)
    End Sub

#Region " Shared functions "

    ''' <summary>
    ''' Builds the two-column name/value table bound to the Name and Value properties of
    ''' ToolGlobalInfoHelper. Names are right-aligned against left-aligned values, and sorting is
    ''' off. Only FormType 1 makes the value column a hyperlink.
    ''' </summary>
    Private Sub SetupGlobalList(ByVal MyNLS As NLS, ByVal FormType As Integer)

        GlobalListView.ShowGroups = False
        GlobalListView.ShowSortIndicators = False
        GlobalListView.FullRowSelect = True
        GlobalListView.UseHyperlinks = False

        GlobalListView.AllColumns.Clear()
        Dim col As BrightIdeasSoftware.OLVColumn
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.GlobalInfoName", 0), "Name")
        col.CheckBoxes = False : col.MinimumWidth = 10 : col.Width = 90 : col.Sortable = False
        col.TextAlign = HorizontalAlignment.Right
        GlobalListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.GlobalInfoValue", 0), "Value")
        col.CheckBoxes = False : col.MinimumWidth = 10 : col.Width = 60 : col.Sortable = False
        col.TextAlign = HorizontalAlignment.Left
        GlobalListView.AllColumns.Add(col)

        If FormType = 1 Then
            GlobalListView.AllColumns(1).Hyperlink = True
        Else
            GlobalListView.AllColumns(1).Hyperlink = False
        End If

        ' Changes to AllColumns do not show until RebuildColumns is called.
        GlobalListView.RebuildColumns()

    End Sub


    ''' <summary>
    ''' Builds eleven columns bound by aspect name to properties of the tool objects. Only Enabled
    ''' and ToolHasGlobalPrefs show as checkboxes, which relies on UseSubItemCheckBoxes being set
    ''' first.
    ''' </summary>
    Private Sub SetupToolColumns(ByVal MyNLS As NLS)
        DataListView.AllColumns.Clear()
        DataListView.UseSubItemCheckBoxes = True
        'NOTE: In order for the 'UseSubItemCheckBoxes' property to take effect, the RebuildColumns must be called
        DataListView.RebuildColumns()

        Dim col As BrightIdeasSoftware.OLVColumn
        ' The row-number header is a literal "#" and is not looked up through NLS like the others.
        col = New BrightIdeasSoftware.OLVColumn("#", "ToolKeyIndex")
        col.CheckBoxes = False : col.MinimumWidth = 10 : col.Width = 30
        col.TextAlign = HorizontalAlignment.Right
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolName", 0), "ToolName")
        col.CheckBoxes = False : col.MinimumWidth = 50 : col.Width = 110
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolID", 0), "ToolIndex")
        col.CheckBoxes = False : col.MinimumWidth = 20
        col.TextAlign = HorizontalAlignment.Right
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolInternalName", 0), "ToolShortName")
        col.CheckBoxes = False : col.MinimumWidth = 80
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolFile", 0), "AsmName")
        col.CheckBoxes = False : col.MinimumWidth = 50
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolSEVersion", 0), "ToolSEVersion")
        col.CheckBoxes = False : col.MinimumWidth = 50
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolEnabled", 0), "Enabled")
        col.CheckBoxes = True : col.MinimumWidth = 20 : col.Width = 40
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolHasGlobalPrefs", 0), "ToolHasGlobalPrefs")
        col.CheckBoxes = True : col.MinimumWidth = 20
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolInterface", 0), "ToolInterfaceVersion")
        col.CheckBoxes = False : col.MinimumWidth = 10 : col.Width = 15
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolLicense", 0), "LicenseStatus")
        col.CheckBoxes = False : col.MinimumWidth = 80
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolVersion", 0), "AsmVersionNumber")
        col.CheckBoxes = False : col.MinimumWidth = 60
        DataListView.AllColumns.Add(col)

        DataListView.RebuildColumns()
    End Sub

#End Region

#Region " Code for Commands "

    ''' <summary>
    ''' Builds seven columns bound by aspect name to ToolCommandInfoHelper properties. Description
    ''' is placed before Message, whatever order the properties are declared in.
    ''' </summary>
    Private Sub SetupCommandColumns(ByVal MyNLS As NLS)
        DataListView.AllColumns.Clear()
        DataListView.UseSubItemCheckBoxes = True
        Dim col As BrightIdeasSoftware.OLVColumn
        col = New BrightIdeasSoftware.OLVColumn("#", "ID")
        col.CheckBoxes = False : col.MinimumWidth = 10 : col.Width = 20
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandName", 0), "Command")
        col.CheckBoxes = False : col.MinimumWidth = 50
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandDesc", 0), "Description")
        col.CheckBoxes = False : col.MinimumWidth = 100 : col.Width = 110
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandStatusBar", 0), "Message")
        col.CheckBoxes = False : col.MinimumWidth = 200
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandGroup", 0), "Group")
        col.CheckBoxes = False : col.MinimumWidth = 80
        DataListView.AllColumns.Add(col)
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandIcon", 0), "Icon")
        col.CheckBoxes = False : col.MinimumWidth = 40
        DataListView.AllColumns.Add(col)
        ' The column gets the name "ButtonStyle" and shows the integer Style through
        ' GetButtonStyleText instead of as a number.
        col = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("ToolsInfo.ToolCommandStyle", 0), "Style") : col.Name = "ButtonStyle"
        col.CheckBoxes = False : col.MinimumWidth = 15 : col.Width = 50
        col.AspectToStringConverter = AddressOf GetButtonStyleText
        DataListView.AllColumns.Add(col)

        DataListView.RebuildColumns()
    End Sub

    ''' <summary>
    ''' Maps the codes 1 to 8 to fixed English names, and any other number to "Invalid!". For
    ''' example, Style 4 shows "IconAndCaption" and 0 shows "Invalid!". A Nothing aspect converts to
    ''' 0, while a non-numeric value makes CInt throw.
    ''' </summary>
    Private Shared Function GetButtonStyleText(ByVal x As Object) As String

        Select Case CInt(x)
            Case 1
                Return "Automatic"
            Case 2
                Return "Caption"
            Case 3
                Return "Icon"
            Case 4
                Return "IconAndCaption"
            Case 5
                Return "IconAndTextBelow"
            Case 6
                Return "Check"
            Case 7
                Return "CheckAndIcon"
            Case 8
                Return "RadioButton"
            Case Else
                Return "Invalid!"

        End Select

    End Function

#End Region

#Region " Shared form functions "

    ''' <summary>
    ''' Copies the form's bounds and both tables' SaveState bytes, as hex strings, into the slots
    ''' for the current mode. It then saves the user options whatever the mode, including 0.
    ''' </summary>
    Private Sub SaveFormOptionValues(ByVal FormType As Integer)
        'NOTE: please keep this method in sync with the OptionsProcessor RestoreControl method!
        With ProgramOptions.PrivateConfig
            If FormType = 1 Then
                .InfoForm1Top = Me.Top
                .InfoForm1Left = Me.Left
                .InfoForm1Width = Me.Width
                .InfoForm1Height = Me.Height
                ' The hex text written here is what RestoreTableState later decodes with
                ' HexStringToByteArray, so both sides must keep the same encoding.
                .InfoForm1Table1 = GlobalListView.SaveState().ToHexString()
                .InfoForm1Table2 = DataListView.SaveState().ToHexString()
                WindowsForms.CorrectWindowPositions(Me, .InfoForm1Top, .InfoForm1Left, .InfoForm1Width, .InfoForm1Height)
            ElseIf FormType = 2 Then
                .InfoForm2Top = Me.Top
                .InfoForm2Left = Me.Left
                .InfoForm2Width = Me.Width
                .InfoForm2Height = Me.Height
                .InfoForm2Table1 = GlobalListView.SaveState().ToHexString()
                .InfoForm2Table2 = DataListView.SaveState().ToHexString()
                WindowsForms.CorrectWindowPositions(Me, .InfoForm2Top, .InfoForm2Left, .InfoForm2Width, .InfoForm2Height)
            End If
        End With
        ' save private options
        ProgramOptions.SaveMyUserChanges()
    End Sub


    ''' <summary>
    ''' For each mode, the stored bounds are passed to CorrectWindowPositions first and then
    ''' assigned to Top, Left, Width and Height.
    ''' </summary>
    Private Sub InitForm(ByVal FormType As Integer)
        With ProgramOptions.PrivateConfig
            If FormType = 1 Then
                WindowsForms.CorrectWindowPositions(Me, .InfoForm1Top, .InfoForm1Left, .InfoForm1Width, .InfoForm1Height)
                Me.Top = .InfoForm1Top
                Me.Left = .InfoForm1Left
                Me.Width = .InfoForm1Width
                Me.Height = .InfoForm1Height
            ElseIf FormType = 2 Then
                WindowsForms.CorrectWindowPositions(Me, .InfoForm2Top, .InfoForm2Left, .InfoForm2Width, .InfoForm2Height)
                Me.Top = .InfoForm2Top
                Me.Left = .InfoForm2Left
                Me.Width = .InfoForm2Width
                Me.Height = .InfoForm2Height
            End If
        End With
    End Sub

    ''' <summary>
    ''' An empty string means nothing was saved for that table yet. Those tables are skipped, so
    ''' RestoreState only gets bytes decoded from text that SaveFormOptionValues wrote.
    ''' </summary>
    Private Sub RestoreTableState(ByVal FormType As Integer)
        Dim State() As Byte
        With ProgramOptions.PrivateConfig
            If FormType = 1 Then
                If .InfoForm1Table1 <> "" Then
                    State = .InfoForm1Table1.HexStringToByteArray()
                    GlobalListView.RestoreState(State)
                End If
                If .InfoForm1Table2 <> "" Then
                    State = .InfoForm1Table2.HexStringToByteArray()
                    DataListView.RestoreState(State)
                End If
            ElseIf FormType = 2 Then
                If .InfoForm2Table1 <> "" Then
                    State = .InfoForm2Table1.HexStringToByteArray()
                    GlobalListView.RestoreState(State)
                End If
                If .InfoForm2Table2 <> "" Then
                    State = .InfoForm2Table2.HexStringToByteArray()
                    DataListView.RestoreState(State)
                End If
            End If
        End With
    End Sub

#End Region

End Class

''' <summary>
''' One name/value row of the top table. The property names must stay "Name" and "Value" to match
''' the aspect names used in SetupGlobalList.
''' </summary>
Public Class ToolGlobalInfoHelper
    Public Sub New(ByVal name As String, ByVal value As String)
        Me.Name = name
        Me.Value = value
    End Sub

    Public Property Name As String
    Public Property Value As String
End Class

''' <summary>
''' One command row of the lower table. Each property name is an aspect name in SetupCommandColumns,
''' so renaming one breaks that column's binding.
''' </summary>
Public Class ToolCommandInfoHelper

    Public Property ID As Integer
    Public Property Command As String
    Public Property Message As String
    Public Property Description As String
    Public Property Group As String
    Public Property Icon As String
    ''' <summary>
    ''' A button style code, shown as text through GetButtonStyleText; 1 to 8 have names.
    ''' </summary>
    Public Property Style As Integer

End Class
