' Holds the state of one command: its ID, its parent ToolCommands, its step controller, flags for
' mouse, keyboard and run-and-terminate handling, and a list of dialog forms, one of which can be
' active. ActivateDialog picks a form from Dialogs by index, DialogToTop shows or hides that form,
' and RemoveDialog hides it and drops the selection. DialogToTop reads ToolSteps.ShowDialog, so
' ToolSteps must be assigned before a dialog is shown. ToolInterfaceInfo supplies the texts and
' icon, and EnvCommands groups command IDs under a category string.
Imports System.Collections.ObjectModel

''' <summary>
''' Information of one command of the toolset
''' </summary>
''' <remarks></remarks>
Friend Class CommandInfo
    Inherits ToolInterfaceInfo

    Private _CommandID As Integer = 0
    ''' <summary>
    ''' At most one form from _Dialogs. It is Nothing until ActivateDialog picks a valid index, and
    ''' again after RemoveDialog.
    ''' </summary>
    Private _ActiveDialog As Form = Nothing
    Private _Parent As ToolCommands
    Private _ToolSteps As CmdStepController
    ''' <summary>
    ''' Defaults to True. In CmdStepController, Error and Abort step results end the command through
    ''' Parent only when this is False.
    ''' </summary>
    Private _RunAndTerminate As Boolean = True
    Private _DoMouseEvents As Boolean = False
    Private _DoKeyboardEvents As Boolean = False
    Private _Dialogs As List(Of Form)
    ''' <summary>
    ''' When True, DialogToTop raises the dialog above other windows each time it shows it.
    ''' </summary>
    Private _DialogFloating As Boolean = False

    Friend Sub New(id As Integer, parentCommands As ToolCommands)
        _CommandID = id
        _Parent = parentCommands
        ' Created empty, so HasDialog is False until forms are added.
        _Dialogs = New List(Of Form)()
    End Sub

    Friend ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property

    Friend ReadOnly Property Parent() As ToolCommands
        Get
            Return _Parent
        End Get
    End Property

    Friend Property ToolSteps() As CmdStepController
        Get
            Return _ToolSteps
        End Get
        Set(ByVal value As CmdStepController)
            _ToolSteps = value
        End Set
    End Property

    Friend Property RunAndTerminate() As Boolean
        Get
            Return _RunAndTerminate
        End Get
        Set(ByVal value As Boolean)
            _RunAndTerminate = value
        End Set
    End Property

    Friend Property DoMouseEvents() As Boolean
        Get
            Return _DoMouseEvents
        End Get
        Set(ByVal value As Boolean)
            _DoMouseEvents = value
        End Set
    End Property

    Friend Property DoKeyboardEvents() As Boolean
        Get
            Return _DoKeyboardEvents
        End Get
        Set(ByVal value As Boolean)
            _DoKeyboardEvents = value
        End Set
    End Property

    Friend Property Dialogs() As List(Of Form)
        Get
            Return _Dialogs
        End Get
        Set(ByVal value As List(Of Form))
            _Dialogs = value
        End Set
    End Property

    Friend ReadOnly Property HasDialog() As Boolean
        Get
            ' True as soon as the list holds any form, even when none has been activated.
            Return _Dialogs.Count > 0
        End Get
    End Property

    Friend ReadOnly Property ActiveDialog() As Object
        Get
            Return _ActiveDialog
        End Get
    End Property

    Friend Property DialogFloating() As Boolean
        Get
            Return _DialogFloating
        End Get
        Set(ByVal value As Boolean)
            _DialogFloating = value
        End Set
    End Property

    Friend Sub ActivateDialog(DialogIndex As Integer)
        ' Out-of-range indexes clear the selection instead of throwing. With two forms, -1 or 2
        ' both leave ActiveDialog as Nothing.
        If DialogIndex >= 0 And DialogIndex < _Dialogs.Count Then
            _ActiveDialog = _Dialogs(DialogIndex)
        Else
            _ActiveDialog = Nothing
        End If
    End Sub

    Friend Sub RemoveDialog()
        ' The form is hidden before the reference is dropped. It stays in Dialogs, so
        ' ActivateDialog can select it again.
        If _ActiveDialog IsNot Nothing Then
            _ActiveDialog.Hide()
        End If
        _ActiveDialog = Nothing
    End Sub

    ''' <summary>
    ''' Shows or hides the active dialog
    ''' </summary>
    ''' <param name="Hide"></param>
    ''' <remarks></remarks>
    Public Sub DialogToTop(Hide As Boolean)
        If _ActiveDialog IsNot Nothing Then
            ' A hide request always hides. A show request shows the form only while the step
            ' controller's ShowDialog is True and otherwise hides it.
            If Hide Then
                _ActiveDialog.Hide()
            ElseIf ToolSteps.ShowDialog Then
                _ActiveDialog.Show()
                If _DialogFloating Then
                    ' Setting TopMost to True and straight back to False brings the form to the
                    ' front once without keeping it above other windows.
                    _ActiveDialog.TopMost = True
                    _ActiveDialog.TopMost = False
                End If
            Else
                _ActiveDialog.Hide()
            End If
        End If
    End Sub

End Class

''' <summary>
''' Texts and icon of a command for the user interface
''' </summary>
''' <remarks></remarks>
Friend Class ToolInterfaceInfo

    ''' <summary>
    ''' These texts are plain storage and stay Nothing until assigned.
    ''' </summary>
    Private _CommandText As String
    Private _CommandToolTip As String
    Private _CommandStatusText As String
    Private _CommandGroup As String
    Private _CommandIcon As String
    Private _CommandStyle As Integer

    Public Property CommandText() As String
        Get
            Return _CommandText
        End Get
        Set(ByVal value As String)
            _CommandText = value
        End Set
    End Property

    Public Property CommandToolTip() As String
        Get
            Return _CommandToolTip
        End Get
        Set(ByVal value As String)
            _CommandToolTip = value
        End Set
    End Property

    Public Property CommandStatusText() As String
        Get
            Return _CommandStatusText
        End Get
        Set(ByVal value As String)
            _CommandStatusText = value
        End Set
    End Property

    Public Property CommandGroup() As String
        Get
            Return _CommandGroup
        End Get
        Set(ByVal value As String)
            _CommandGroup = value
        End Set
    End Property

    Public Property CommandIcon() As String
        Get
            Return _CommandIcon
        End Get
        Set(ByVal value As String)
            _CommandIcon = value
        End Set
    End Property

    Public Property CommandStyle() As Integer
        Get
            Return _CommandStyle
        End Get
        Set(ByVal value As Integer)
            _CommandStyle = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Lists and combo boxes that display these objects show the command text. The result is
        ' Nothing while CommandText is unset.
        Return CommandText
    End Function

End Class

''' <summary>
''' Commands of one environment category
''' </summary>
''' <remarks></remarks>
Friend Class EnvCommands

    Private _Catid As String
    ''' <summary>
    ''' The class never creates this collection, so it is Nothing until a caller assigns one.
    ''' </summary>
    Private _CommandIDs As Collection(Of Integer)

    Public Property Catid() As String
        Get
            Return _Catid
        End Get
        Set(ByVal value As String)
            _Catid = value
        End Set
    End Property

    Public Property CommandIDs() As Collection(Of Integer)
        Get
            Return _CommandIDs
        End Get
        Set(ByVal value As Collection(Of Integer))
            _CommandIDs = value
        End Set
    End Property

End Class
