' Runs one Solid Edge command for a tool. StartCommand stores the command definition, builds a
' BehaviorHandler, creates and starts a Solid Edge command, and registers event handlers through
' AddAllHandlers. After that, the activate, deactivate, idle, key and mouse handlers pass each
' event to the behavior's functions. When a behavior returns anything other than Continue, the
' handler ends the command by setting Done. The handler also owns the dialog forms a behavior
' registers and tracks which one is active. FormSwitchDisplay does nothing while IsDeactivated is
' set, and this fixes the order of steps in the activate and deactivate handlers.
' ToolInterfaceInfo and EnvCommands only hold values: command text and icon data, and a category
' id with its command ids.
Imports System.Windows.Forms

''' <summary>
''' ToString returns CommandText, so list controls and the debugger show an instance by its command
''' text.
''' </summary>
Friend Class ToolInterfaceInfo
    Public Property CommandText() As String
        Get
            Return m_CommandText
        End Get
        Set(value As String)
            m_CommandText = value
        End Set
    End Property
    Private m_CommandText As String
    Public Property CommandToolTip() As String
        Get
            Return m_CommandToolTip
        End Get
        Set(value As String)
            m_CommandToolTip = value
        End Set
    End Property
    Private m_CommandToolTip As String
    Public Property CommandStatusText() As String
        Get
            Return m_CommandStatusText
        End Get
        Set(value As String)
            m_CommandStatusText = value
        End Set
    End Property
    Private m_CommandStatusText As String
    Public Property CommandGroup() As String
        Get
            Return m_CommandGroup
        End Get
        Set(value As String)
            m_CommandGroup = value
        End Set
    End Property
    Private m_CommandGroup As String
    Public Property CommandIcon() As String
        Get
            Return m_CommandIcon
        End Get
        Set(value As String)
            m_CommandIcon = value
        End Set
    End Property
    Private m_CommandIcon As String
    Public Property CommandStyle() As Integer
        Get
            Return m_CommandStyle
        End Get
        Set(value As Integer)
            m_CommandStyle = value
        End Set
    End Property
    Private m_CommandStyle As Integer

    Public Overrides Function ToString() As String
        Return CommandText
    End Function

End Class


''' <summary>
''' Allows to hook to the environment command exec and status events
''' </summary>
Friend Class EnvCommands
    Public Property Catid() As String
        Get
            Return m_Catid
        End Get
        Set(value As String)
            m_Catid = value
        End Set
    End Property
    Private m_Catid As String
    ''' <summary>
    ''' Starts as Nothing, so callers must assign a collection before adding ids.
    ''' </summary>
    Public Property CommandIDs() As Collections.ObjectModel.Collection(Of Integer)
        Get
            Return m_CommandIDs
        End Get
        Set(value As Collections.ObjectModel.Collection(Of Integer))
            m_CommandIDs = value
        End Set
    End Property
    Private m_CommandIDs As Collections.ObjectModel.Collection(Of Integer)
End Class

Partial Friend Class CommandHandler
    ''' <summary>
    ''' Stays 0 until StartCommand copies the definition's id, and is not reset when the command
    ''' terminates.
    ''' </summary>
    Private _CommandID As Integer = 0


#Region "constructors"
    ''' <summary>
    '''Constructor
    ''' Thisone is hidden for code protection
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
        ' Leaves Parent unset; because this constructor is private, code outside the class must
        ' use the overload that takes a ToolCommands parent.
        IsStarted = False
        IsDeactivated = False
    End Sub


    Friend Sub New(ByVal parent As ToolCommands)
        IsStarted = False
        IsDeactivated = False
        _Parent = parent
    End Sub

#End Region

#Region "properties"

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
    Private _Parent As ToolCommands

    Friend ReadOnly Property CmdDefinition() As CommandDefinition
        Get
            Return _CmdDefinition
        End Get
    End Property
    Private _CmdDefinition As CommandDefinition

    Friend ReadOnly Property BehaviorHnd() As BehaviorHandler
        Get
            Return _BehaviorHnd
        End Get
    End Property
    Private _BehaviorHnd As BehaviorHandler

    Friend ReadOnly Property Dialogs() As List(Of Form)
        Get
            Return _Dialogs
        End Get
    End Property

    Friend ReadOnly Property ActiveDialog() As Form
        Get
            ' Returns Nothing while the index is -1; FormSwitchDisplay and FormToTop test the
            ' index themselves before touching the form.
            If _ActiveDialogIndex >= 0 Then
                Return _Dialogs.Item(_ActiveDialogIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property ActiveDialogIndex() As Integer
        Get
            Return _ActiveDialogIndex
        End Get
    End Property

    Friend ReadOnly Property SEMouse() As SolidEdgeFramework_VALRETIA.Mouse
        Get
            Return _SEMouse
        End Get
    End Property
#End Region

    Private _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse
    ''' <summary>
    ''' Behaviors fill this list through Dialogs in their init step (the surface texture behavior
    ''' adds its dialog when DoDialog is set), and RemoveAllDialogs closes and clears it.
    ''' </summary>
    Private _Dialogs As New List(Of Form)
    ''' <summary>
    ''' -1 means no active dialog; only ActivateDialog sets other values, and only indexes inside
    ''' the list.
    ''' </summary>
    Private _ActiveDialogIndex As Integer = -1
    ''' <summary>
    ''' The code below writes the language-provided backing fields _IsStarted and _IsDeactivated
    ''' directly.
    ''' </summary>
    Friend Property IsStarted() As Boolean
    Friend Property IsDeactivated() As Boolean

#Region "public methods"

    ''' <summary>
    ''' Returns False for a null definition or a missing SEApplication; in the second case the id,
    ''' definition and new BehaviorHandler are already stored.
    ''' </summary>
    Public Function StartCommand(ByVal CmdDefinition As CommandDefinition) As Boolean
        If CmdDefinition Is Nothing Then
            Return False
        End If
        _CommandID = CmdDefinition.CommandID
        _CmdDefinition = CmdDefinition


        _BehaviorHnd = New BehaviorHandler(Me)

        ' before starting the command, allow the user to overwrite option settings
        ToolOptions.ReadMyUserChanges()

        If SEApplication Is Nothing Then
            Return False
        End If

        ' start the SEcommand
        _IsDeactivated = False
        _IsStarted = True
        ' Dialog commands and commands without RunAndTerminate get CreateCommand(2), a
        ' RunAndTerminate command without a dialog gets CreateCommand(1), and both branches add
        ' the handlers before Start.
        If _CmdDefinition.DoDialog Then
            _SECommand = SEApplication.CreateCommand(2)
            Me.AddAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
            _SECommand.Start()
        Else
            If _CmdDefinition.RunAndTerminate = True Then
                _SECommand = SEApplication.CreateCommand(1)
            Else
                _SECommand = SEApplication.CreateCommand(2)
            End If
            Me.AddAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
            _SECommand.Start()
        End If

        Return True
    End Function


    ''' <summary>
    ''' StartCommand must have succeeded first, otherwise _CmdDefinition or _SECommand is Nothing
    ''' and this throws; setting Done at the end asks Solid Edge to end the command instead of
    ''' ending it here.
    ''' </summary>
    Public Sub TerminateCommand()
        If _CmdDefinition.DoDialog Then
            Me.RemoveAllDialogs()
        Else
            If _CmdDefinition.RunAndTerminate = True Then
                ' not yet activated
            Else
                ' not yet activated
            End If
        End If
        _IsStarted = False

        ' before leaving the command, save user's option settings
        ToolOptions.SaveMyUserChanges()

        ' initiate termination of the command in SE
        _SECommand.Done = True

    End Sub

    Public Sub FormSwitchDisplay(ByVal Show As Boolean)


        ' While deactivated, both show and hide requests are ignored, so code that must hide the
        ' form on deactivation has to do it before setting the flag.
        If _IsDeactivated = True Then
            Return
        End If

        If _ActiveDialogIndex >= 0 Then
            If Show = True Then
                ' FormHiddenBySteps lets the behavior keep the form hidden; the surface texture
                ' behavior sets it True in InitStep and False on entering STEP_Dialog.
                If _BehaviorHnd.FormHiddenBySteps = False Then
                    Me.ActiveDialog.Show()
                End If
            Else
                Me.ActiveDialog.Hide()
            End If
        End If

    End Sub

    Public Sub FormToTop()
        If _ActiveDialogIndex >= 0 Then
            If _CmdDefinition.DialogFloating = True Then
                If Me.ActiveDialog.Visible = True Then
                    ' Setting TopMost and clearing it at once raises the form above other windows
                    ' a single time without pinning it there.
                    Me.ActiveDialog.TopMost = True
                    Me.ActiveDialog.TopMost = False
                End If
            End If
        End If

    End Sub

#End Region

    Friend Sub ActivateDialog(ByVal DialogIndex As Integer, ByVal Show As Boolean)

        ' With two dialogs, index 1 activates the second one and shows or hides it; index 2 or -1
        ' only sets the index to -1 and leaves the previously active form as it was.
        If DialogIndex >= 0 And DialogIndex < _Dialogs.Count Then
            _ActiveDialogIndex = DialogIndex
            Me.FormSwitchDisplay(Show)
        Else
            _ActiveDialogIndex = -1
        End If

    End Sub

    Friend Sub RemoveAllDialogs()

        Dim CurrentDialog As Form
        ' An exception on one form is swallowed so the loop still reaches the rest; assigning
        ' Nothing only clears the loop variable, and the entries are dropped by Clear after the
        ' loop.
        For Each CurrentDialog In _Dialogs
            If CurrentDialog IsNot Nothing Then
                Try
                    CurrentDialog.Hide()
                    CurrentDialog.Close()
                    CurrentDialog = Nothing
                Catch ex As Exception

                End Try
            End If
        Next
        _Dialogs.Clear()
        _ActiveDialogIndex = -1
    End Sub

#Region "private methods"

    Private Sub CmdActivateHandler()

        Try
            ' RunAndTerminate commands initialise on every activation; other commands initialise
            ' only on a first activation and otherwise resume after a deactivation.
            If _CmdDefinition.RunAndTerminate = True Then
                _BehaviorHnd.DoInit(Me)

            Else
                If _IsDeactivated = False Then
                    _BehaviorHnd.DoInit(Me)
                    ' If the behavior is not active after init, the command is ended straight
                    ' away.
                    If _BehaviorHnd.IsActive = False Then
                        _SECommand.Done = True
                    End If
                Else
                    ' The flag must be cleared before FormSwitchDisplay(True), which returns at
                    ' once while it is set.
                    _IsDeactivated = False
                    Me.FormSwitchDisplay(True)
                    _BehaviorHnd.ToolCommandBehavior.ReactivateEventFunction(_BehaviorHnd)
                End If
            End If
            ' in any case unset deactivation
            _IsDeactivated = False

        Catch ex As Exception
            ' Any exception from init or reactivation is shown in a message box instead of
            ' propagating out of the event call.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub CmdDeactivateHandler()
        ' The form is hidden before _IsDeactivated is set, because FormSwitchDisplay ignores calls
        ' once the flag is set.
        Me.FormSwitchDisplay(False)
        _BehaviorHnd.ToolCommandBehavior.DeactivateEventFunction(_BehaviorHnd)
        _IsDeactivated = True
    End Sub

    Private Sub CmdTerminateHandler()
        ' The behavior is switched with Abort before cleanup; errors while closing dialogs,
        ' clearing the status bar or removing handlers are swallowed so options are still saved
        ' and both flags reset.
        _BehaviorHnd.SwitchState(BehaviorHandler.SwitchTransition.Abort, 0)

        Try
            If _CmdDefinition.DoDialog Then
                Me.RemoveAllDialogs()
            End If
            ToolBase.SetStatusBar(SEApplication, "")
            Me.RemoveAllHandlers(_CmdDefinition.DoDialog, _CmdDefinition.DoMouseEvents, _CmdDefinition.DoKeyboardEvents)
        Catch ex As Exception
        End Try

        ' before leaving the command, save user's option settings
        ToolOptions.SaveMyUserChanges()

        _IsDeactivated = False
        _IsStarted = False
    End Sub

    ''' <summary>
    ''' Skipped while deactivated. It only acts for floating forms of commands with DoDialog.
    ''' </summary>
    Private Sub CmdIdleHandler(ByVal lCount As Integer, ByRef pbMore As Boolean)

        If _IsDeactivated = True Then
            Return
        End If

        ' Runs on every idle callback, so a floating form follows the main window: hidden while it
        ' is minimized, shown and raised otherwise, yet still kept hidden while FormHiddenBySteps
        ' is set.
        If _CmdDefinition.DoDialog = True And _CmdDefinition.DialogFloating = True Then
            If SEApplication.WindowState = 1 Then
                ' the main window is minimized
                ' make the form invisible
                Me.FormSwitchDisplay(False)
            Else
                Me.FormSwitchDisplay(True)
                Me.FormToTop()
            End If
        End If
    End Sub

    Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
        Dim Res As BehaviorHandler.StateResult
        Res = _BehaviorHnd.ToolCommandBehavior.KeyPressFunction(_BehaviorHnd, KeyAscii)
        ' Continue keeps the command running, NotImplemented only shows a message, and any other
        ' result, such as Abort or Error, ends the command through Done.
        If Res <> BehaviorHandler.StateResult.Continue Then
            If Res = BehaviorHandler.StateResult.NotImplemented Then
                MsgBox("this key press is no implemented")
            Else
                _SECommand.Done = True
            End If
        End If
    End Sub

    Private Sub MouseClickHandler(ByVal sButton As Short, _
                                  ByVal sShift As Short, _
                                  ByVal dX As Double, _
                                  ByVal dY As Double, _
                                  ByVal dZ As Double, _
                                  ByVal pWindowDispatch As Object, _
                                  ByVal lKeyPointType As Integer, _
                                  ByVal pGraphicDispatch As Object)
        Dim Res As BehaviorHandler.StateResult
        ' Uses the same result handling as key presses; the window dispatch argument is not passed
        ' on to the behavior.
        Res = _BehaviorHnd.ToolCommandBehavior.MouseClickFunction(_BehaviorHnd, sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch)
        If Res <> BehaviorHandler.StateResult.Continue Then
            If Res = BehaviorHandler.StateResult.NotImplemented Then
                MsgBox("this mouse click is no implemented")
            Else
                _SECommand.Done = True
            End If
        End If
    End Sub
#End Region

End Class
