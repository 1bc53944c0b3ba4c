' Builds and manages the tool's command set inside the host application. The constructor reads
' each command's texts, icon and style from the language file, wires the export command to its
' step controller, and lists the environments, by category ID, in which command 0 is offered.
' StartCommand and TerminateRunningCommand keep at most one running SECommand. Before terminating
' the old one, they move it to _PreviousCommand. GetActivation tells the host whether the export
' command is enabled for the active document. The form helpers reparent a dialog either to the
' desktop or to the application window, keep it on a screen or inside the application area, and
' remember the offset between requested and actual positions.
Imports System.Collections.ObjectModel
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.Framework.Text
Imports VALRETIA.SETool.Common

Friend Class ToolCommands
    Dim _ToolCommands As List(Of CommandInfo)
    Dim _Environments As List(Of EnvCommands)
    ''' <summary>
    ''' The command currently running; CurrentCommand exposes it only while its IsStarted is true.
    ''' </summary>
    Dim _RunningCommand As SECommand = Nothing
    ''' <summary>
    ''' Holds a command while it is being terminated, so _RunningCommand is already cleared during
    ''' TerminateCommand.
    ''' </summary>
    Dim _PreviousCommand As SECommand = Nothing
    Dim _HelpFile As String
    Dim _TestActivation As Boolean
    ''' <summary>
    ''' TopDelta and LeftDelta hold the difference between the position assigned to a docked form
    ''' and the position it reports afterwards; GetCurrentLocation adds them back.
    ''' </summary>
    Dim TopDelta As Integer
    Dim LeftDelta As Integer
    ''' <summary>
    ''' With a zero parent handle the window is detached and floats on the desktop; with the
    ''' application's hWnd it becomes a child of that window.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Private Shared Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function

    ''' <summary>
    ''' Fills RECT with the window's bounds in screen coordinates and returns zero on failure.
    ''' </summary>
    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    ''' <summary>
    ''' Sequential layout matches the four-integer Win32 RECT that GetWindowRect writes into.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    ''' <summary>
    ''' The loop covers only index 0, so exactly one command is built, with its texts taken from the
    ''' Cmd1.* keys. Any failed lookup is reported in a message box at the moment it happens.
    ''' </summary>
    Private Function InitCommandList() As List(Of CommandInfo)
        Dim SomethingMissing As Boolean
        Dim i As Integer
        Dim CmdInfo As CommandInfo
        SomethingMissing = False
        Dim CommandInfos As New List(Of CommandInfo)
        ' With TestActivation on, GetActivation inspects the active document instead of enabling
        ' every command.
        TestActivation = True
        For i = 0 To 0
            CmdInfo = New CommandInfo(i, Me)
            With CmdInfo
                .CommandText = GetLangText(i, "cmdText", SomethingMissing)
                .CommandToolTip = GetLangText(i, "CmdToolTip", SomethingMissing)
                .CommandGroup = GetLangText(i, "CmdGroup", SomethingMissing)
                .CommandIcon = GetLangText(i, "CmdIcon", SomethingMissing)
                .CommandStyle = GetLangInt(i, "CmdStyle", SomethingMissing)
                .CommandStatusText = GetLangText(i, "CmdStatusText", SomethingMissing)
            End With
            CommandInfos.Add(CmdInfo)
        Next i
        ' The list is indexed by CommandId.ExpToFiles, so that ID must fall within the entries
        ' built above. This entry runs once and terminates, driven by a step controller whose
        ' callback InitStepDelegates sets.
        CommandInfos(CommandId.ExpToFiles).RunAndTerminate = True
        CommandInfos(CommandId.ExpToFiles).ToolSteps = New CmdStepController
        ToolComand_ExportERP.InitStepDelegates(CommandInfos(CommandId.ExpToFiles).ToolSteps)
        Return CommandInfos
    End Function

    ''' <summary>
    ''' Each entry offers command 0 in one host environment, identified by its category ID. The
    ''' literals mix upper- and lower-case hex digits, so they are lowercased to share one casing.
    ''' </summary>
    Private Function InitEnvironmentList() As List(Of EnvCommands)
        Dim EnvList As New List(Of EnvCommands)
        EnvList.Add(New EnvCommands With {.Catid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower, .CommandIDs = New Collection(Of Integer) From {0}})
        EnvList.Add(New EnvCommands With {.Catid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower, .CommandIDs = New Collection(Of Integer) From {0}})
        EnvList.Add(New EnvCommands With {.Catid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower, .CommandIDs = New Collection(Of Integer) From {0}})
        EnvList.Add(New EnvCommands With {.Catid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower, .CommandIDs = New Collection(Of Integer) From {0}})
        EnvList.Add(New EnvCommands With {.Catid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower, .CommandIDs = New Collection(Of Integer) From {0}})
        EnvList.Add(New EnvCommands With {.Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower, .CommandIDs = New Collection(Of Integer) From {0}})
        Return EnvList
    End Function
    ''' <summary>
    ''' Builds the key as Cmd{index+1}.{name}; for example, index 0 with CmdIcon gives Cmd1.CmdIcon.
    ''' FoundError is only ever set, never cleared, so it accumulates across calls.
    ''' </summary>
    Private Function GetLangText(index As Integer, name As String, ByRef FoundError As Boolean) As String
        Dim RetVal As String
        Dim FullName As String = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Dim rc As Integer
        RetVal = MyNls.GetNLString(FullName, rc)
        FoundError = FoundError Or ShowLangFileError(rc, FullName)
        Return RetVal
    End Function
    ''' <summary>
    ''' Same key scheme and error accumulation as GetLangText, but for integer values.
    ''' </summary>
    Private Function GetLangInt(index As Integer, name As String, ByRef FoundError As Boolean) As Integer
        Dim RetVal As Integer
        Dim FullName As String = String.Format("Cmd{0}.{1}", (index + 1).ToString, name)
        Dim rc As Integer
        RetVal = MyNls.GetNLInt(FullName, rc)
        FoundError = FoundError Or ShowLangFileError(rc, FullName)
        Return RetVal
    End Function
    ''' <summary>
    ''' Shows a message for any nonzero return code and returns True. Codes other than the three
    ''' named NLS errors produce a message with empty text.
    ''' </summary>
    Private Function ShowLangFileError(ByVal RC As Integer, ByVal Tip As String)
        Dim ErrText As String
        Dim FoundError As Boolean = False
        ErrText = ""
        If RC <> 0 Then
            If RC = NLS.NLERR_NO_STRING Then
                ErrText = "Key: " & Tip & " not found"
            ElseIf RC = NLS.NLERR_NO_INSERT_VALUE Then
                ErrText = "Substitute error: " & Tip
            ElseIf RC = NLS.NLERR_NO_VALID_NUMBER Then
                ErrText = "Value error: " & Tip
            End If
            MsgBox(ErrText, vbExclamation + vbOKOnly, "ExpERP")
            FoundError = True
        End If
        Return FoundError
    End Function

    ''' <summary>
    ''' Both lists are built once, when the object is created; MyNls must already hold the language
    ''' texts, since InitCommandList reads from it.
    ''' </summary>
    Public Sub New()
        _ToolCommands = InitCommandList()
        _Environments = InitEnvironmentList()
    End Sub
    Friend ReadOnly Property CommandInfos() As List(Of CommandInfo)
        Get
            Return _ToolCommands
        End Get
    End Property
    Friend ReadOnly Property Environments() As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing both when no command exists and when the last one has not started or has
    ''' already stopped.
    ''' </summary>
    Friend ReadOnly Property CurrentCommand() As SECommand
        Get
            If Not (_RunningCommand Is Nothing) Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                Else : Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property SolidEdgeMaintenancePack() As Integer
        Get
            Return ToolBase.GetSEMPVersion(SEApplication)
        End Get
    End Property
    Public Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(value As String)
            _HelpFile = value
        End Set
    End Property
    Public Property TestActivation() As Boolean
        Get
            Return _TestActivation
        End Get
        Set(value As Boolean)
            _TestActivation = value
        End Set
    End Property
    ''' <summary>
    ''' IDs outside 0..Count-1 are rejected with a message. A started command first has its first
    ''' dialog hidden and is then ended, so only one command runs at a time. A new SECommand is
    ''' always created, even when the same ID is started again.
    ''' </summary>
    Public Sub StartCommand(CmdID As Integer)
        If CmdID < 0 Or CmdID > _ToolCommands.Count - 1 Then
            MsgBox("command not implemented " + CmdID.ToString)
            Exit Sub
        End If
        If Not (_RunningCommand Is Nothing) Then
            If _RunningCommand.IsStarted Then
                If _RunningCommand.TCommandInfo.HasDialog Then _
                    _RunningCommand.TCommandInfo.Dialogs(0).Hide()
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                ' _RunningCommand is cleared before TerminateCommand, so CurrentCommand already
                ' returns Nothing while termination runs.
                _PreviousCommand.TerminateCommand()
            End If
        End If
        _RunningCommand = New SECommand
        _RunningCommand.StartCommand(_ToolCommands.Item(CmdID))
    End Sub
    ''' <summary>
    ''' Acts only on a started command. If _PreviousCommand is still started, an earlier termination
    ''' did not finish; this is reported, but termination still proceeds.
    ''' </summary>
    Public Sub TerminateRunningCommand()
        If Not (_RunningCommand Is Nothing) Then
            If _RunningCommand.IsStarted Then
                If Not (_PreviousCommand Is Nothing) Then
                    If _PreviousCommand.IsStarted Then
                        MsgBox("Error command is still running")
                    End If
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
                _PreviousCommand = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns 1 to enable and 0 to disable. With TestActivation off, every command is enabled. For
    ''' the export command, model documents enable it directly, and draft documents enable it only
    ''' with at least one model link. An exception while reading the links, or any other command ID,
    ''' leaves the result 0.
    ''' </summary>
    Public Function GetActivation(CmdId As Integer, SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        Dim RetVal As Integer
        Dim lks As ModelLinks
        Dim exGen As Exception

        If Not TestActivation Then Return 1
        Select Case CmdId
            Case CommandId.ExpToFiles
                If SEAppl.ActiveDocumentType = DocumentTypeConstants.igAssemblyDocument _
                    Or SEAppl.ActiveDocumentType = DocumentTypeConstants.igPartDocument _
                    Or SEAppl.ActiveDocumentType = DocumentTypeConstants.igSheetMetalDocument _
                 Then
                    Return 1
                ElseIf SEAppl.ActiveDocumentType = DocumentTypeConstants.igDraftDocument Then
                    lks = Nothing
                    Try
                        lks = (CType(SEAppl.ActiveDocument, DraftDocument)).ModelLinks
                        If lks.Count > 0 Then
                            RetVal = 1
                        Else : RetVal = 0
                        End If
                    Catch ex As Exception
                        exGen = ex
                    Finally
                        ' Releasing in Finally frees the links collection even when reading Count
                        ' throws.
                        ToolBase.ReleaseCOM(lks)
                    End Try
                Else
                    Return 0
                End If
        End Select
        Return RetVal
    End Function
    ''' <summary>
    ''' Floating forms are detached and placed in screen coordinates; docked forms become children
    ''' of the application window. With Change True, the form's current position is first copied
    ''' into FrmLeft/FrmTop; otherwise the stored values are used. A position off every screen, or
    ''' outside the application window, falls back to FORM_DEF_X/FORM_DEF_Y.
    ''' </summary>
    Public Sub SetFormMode(ByRef ThisForm As Form, ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, Change As Boolean, FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If
            SetParent(CInt(ThisForm.Handle), 0)
            GetFormScreenPosition(FrmLeft, FrmTop)
            If FrmLeft = 0 And FrmTop = 0 Then
                FrmLeft = ToolPrivateProperties.FORM_DEF_X
                FrmTop = ToolPrivateProperties.FORM_DEF_Y
            End If
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft
        Else
            If Not (SEAppl Is Nothing) Then
                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                SetParent(CInt(ThisForm.Handle), SEAppl.hWnd)
                If Not Change Then
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = ToolPrivateProperties.FORM_DEF_X
                        FrmTop = ToolPrivateProperties.FORM_DEF_Y
                    End If
                End If
                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft
                ' After reparenting, the form can report a position different from the one
                ' assigned. For example, assigning Top 100 and reading back 90 gives TopDelta 10.
                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left
                ' When switching mode, the copied position is shifted by the deltas and checked
                ' against the application window; the final form position is then read back into
                ' FrmLeft/FrmTop.
                If Change Then
                    Dim NewFrmTop As Integer = FrmTop + TopDelta
                    Dim NewFrmLeft As Integer = FrmLeft + LeftDelta
                    GetFormAppPosition(SEAppl, NewFrmLeft, NewFrmTop)
                    If NewFrmLeft = 0 And NewFrmTop = 0 Then
                        NewFrmLeft = ToolPrivateProperties.FORM_DEF_X
                        NewFrmTop = ToolPrivateProperties.FORM_DEF_Y
                    End If
                    ThisForm.Top = NewFrmTop
                    ThisForm.Left = NewFrmLeft
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If
    End Sub
    'Determine window location
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            ' Docked forms add the deltas recorded by SetFormMode, which gives back the values
            ' that were requested there.
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If
    End Sub

    ''' <summary>
    ''' Converts the Win32 edges to a Rectangle with width Right-Left and height Bottom-Top. On
    ''' failure it returns an empty Rectangle, which GetFormAppPosition treats as having no window.
    ''' </summary>
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle
        Dim MyRect As RECT
        If GetWindowRect(WinHandle, MyRect) = False Then
            Return Nothing
        Else
            Return New Rectangle(MyRect.Left, MyRect.Top, MyRect.Right - MyRect.Left, MyRect.Bottom - MyRect.Top)
        End If
    End Function
    ''' <summary>
    ''' Keeps the point only if it lies within the bounds of an attached screen. Otherwise both
    ''' values are set to 0, which callers treat as a request for the default position.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)
        Dim FrmLocation As New Drawing.Point(xPos, yPos)
        Dim FrmOnScreen As Boolean = False
        For Each scrn As Screen In Screen.AllScreens
            If scrn.Bounds.Contains(FrmLocation) Then
                FrmOnScreen = True
            End If
        Next
        If FrmOnScreen = False Then
            xPos = 0 : yPos = 0
        End If
    End Sub
    ''' <summary>
    ''' The stored position is relative to the application window. It is checked at an offset of 4
    ''' and 65 from the window's top-left, against the window shrunk by 10 in width and height. For
    ''' example, a window at (100,50) sized 800x600 with stored (20,30) checks point (124,145)
    ''' inside (100,50,790,590), so the position is kept.
    ''' </summary>
    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)
        Dim FrmLocation As Drawing.Point
        Dim nuWinRect As Rectangle = GetWindowRectangle(oApp.hWnd) '2013 hoogte 65 ,2011 124
        FrmLocation = New Drawing.Point(xPos + 4 + nuWinRect.Left, yPos + 65 + nuWinRect.Top)
        ' A zero-size rectangle means GetWindowRect failed, so the position is reset.
        If nuWinRect.Width = 0 And nuWinRect.Height = 0 Then
            xPos = 0 : yPos = 0
        Else
            If nuWinRect.Width > 10 Then nuWinRect.Width -= 10
            If nuWinRect.Height > 10 Then nuWinRect.Height -= 10
            If nuWinRect.Contains(FrmLocation) = False Then
                xPos = 0 : yPos = 0
            End If
        End If
        nuWinRect = Nothing
        FrmLocation = Nothing
    End Sub
End Class
