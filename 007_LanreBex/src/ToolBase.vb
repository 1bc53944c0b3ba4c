''' <summary>
''' Constants, window placement helpers and small application helpers shared by all commands.
''' </summary>
Friend Module ToolBase
    'In this file all general properties of a tool may be defined

    'Necessary Values for VALRETIATool-Inimplementation, based on required Solid Edge Version
    Public Const MY_SE_VERSION As Integer = 110
    ''' <summary>
    ''' Kept equal to MY_SE_VERSION as text.
    ''' </summary>
    Public Const MY_SE_VERSION_STR As String = "110"

    Public Const MY_TOOL_INDEX As Integer = 4

    Public Const MY_SHORT_NAME As String = "ClsTab"
    Public Const MY_NAME As String = "Tolerance Table"
    Public Const MY_DESC As String = "Generate table of dimension tolerances on the drawing"

    Public Const MY_TOOL_UID As String = "{E09F1CA6-8902-413e-A2F4-EEC3C46D4392}"

    '--------------------------------------------------
    'User definitions
    '----------------------------------------------------------

    'Global Properties Category
    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"

    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    Public Const LOG_FILE_NAME As String = "ClsTab.log"

    ''' <summary>
    ''' Sizes the definitions array and the fill loop; it must be one more than the highest
    ''' CommandId, here 2 + 1 = 3.
    ''' </summary>
    Public Const MY_TOOL_COMMAND_COUNT As Integer = 3

    'Table identification
    Public Const TABLE_LAYER_NAMES As String = "Passmaß;Passmass"
    Public Const TABLE_GROUP_NAMES As String = "ToleranceTable;Passmass-Tabelle"

    'Tranlstaion
    Public Const TRAN_CATEGORY As String = "ClsTab_HEADERS"
    Public Const TRAN_SECOND_HEADER As String = "TRANSLATE"


    ''' <summary>
    ''' Fallback position used whenever a stored position is rejected as 0,0.
    ''' </summary>
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    ''' <summary>
    ''' Offset between the requested and the applied position of a docked form;
    ''' GetCurrentLocation adds it back. Being module fields, they are shared by every form and
    ''' hold the values of the last docked SetFormMode.
    ''' </summary>
    Private TopDelta As Integer
    Private LeftDelta As Integer

    <Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True, CharSet:=Runtime.InteropServices.CharSet.Auto)> _
    Private Function SetParent(ByVal hWndChild As Int32, ByVal hWndNewParent As Int32) As Int32
        'DLL for changing a windows owner
    End Function

    ''' <summary>
    ''' Returns 0 on failure.
    ''' </summary>
    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer



    ' Rectangle in form.
    Public Structure RECT
        ''' <summary>
        ''' Field order must follow the Win32 RECT layout (left, top, right, bottom) because the
        ''' structure is filled by GetWindowRect.
        ''' </summary>
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    ''' <summary>
    ''' Every DummyLogging method is empty, so log calls have no effect.
    ''' </summary>
    Friend g_logging As New DummyLogging


    ''' <summary>
    ''' Values are indices into the definitions array and must stay below MY_TOOL_COMMAND_COUNT.
    ''' </summary>
    Public Enum CommandId As Integer
        RefreshTable = 0
        TableProperties = 1
        EraseTable = 2
    End Enum

    Friend Class DummyLogging
        Friend LoggingModule As String

        Friend Sub IndentLog()
        End Sub

        Friend Sub UnindentLog()
        End Sub

        Friend Sub WriteLog(ByVal msg As String)
        End Sub

        Friend Sub WriteLog(ByVal m As String, ByVal l As Integer, ByVal msg As String)
        End Sub

        Friend Sub WriteLog(ByVal l As Integer, ByVal msg As String)
        End Sub
    End Class


    ''' <summary>
    ''' TCInfos needs at least MY_TOOL_COMMAND_COUNT slots. Only TableProperties gets a dialog;
    ''' DialogFloating is left at its default of False here.
    ''' </summary>
    Public Sub InitCommandList(ByVal TCInfos As CommandDefinition(), ByVal TCommands As ToolCommands)

        'Array of comands vorbereiten: Anzahl der Comands aus interop abfragen (muss in ToolDefinitions verankert sein)
        'vorausetzung MY_TOOL_COMMAND_COUNT 

        'Vorbelegung der Command_Array (wird auch der Anzahl der vorhandenen commands zugefügt
        For i = 0 To MY_TOOL_COMMAND_COUNT - 1
            ' Every slot gets a definition first, so settings not made below keep the
            ' CommandDefinition defaults.
            TCInfos(i) = New CommandDefinition(i)
        Next

        'die Commands dürfen zu jederZeit aus allen Tabellen aktiviert werden (notnendig für die Abfrage von Activation)
        TCommands.TestActivation = True


        'Definiertes VALRETIA-Command initialisieren
        TCInfos(CommandId.RefreshTable).ToolSteps = New Command0Steps
        TCInfos(CommandId.RefreshTable).RunAndTerminate = True

        TCInfos(CommandId.TableProperties).ToolSteps = New Command1Steps
        TCInfos(CommandId.TableProperties).RunAndTerminate = False
        TCInfos(CommandId.TableProperties).DoDialog = True
        TCInfos(CommandId.TableProperties).DoMouseEvents = False
        TCInfos(CommandId.TableProperties).DialogType = GetType(frmMain)

        TCInfos(CommandId.EraseTable).ToolSteps = New Command2Steps
        TCInfos(CommandId.EraseTable).RunAndTerminate = True


    End Sub

    ''' <summary>
    ''' Change True takes the current form position as the new stored one (move or close); False
    ''' restores the stored position. Floating forms get no parent and use screen coordinates,
    ''' docked forms get the Solid Edge window as parent and use coordinates relative to it.
    ''' </summary>
    Public Sub SetFormMode(ByRef ThisForm As Form, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        'Setzen des Formulars als eigenständiges Fenster bei floating
        'Änderungen übernehmen, falls change als true übergeben wird trift das beim schließen oder verschieben des Fenster zu 
        'Kontrolle wenn z.B. BildschirmA abgesteckt wird und das Fenster dann außerhalb des sichtbaren Bereichs landet

        If FrmFloating Then
            '   bei Freien Formularen die letzten werte übernehmen
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top

            End If

            'changing form to floating (no other parent, left/top are screen oriented
            SetParent(CType(ThisForm.Handle, Int32), 0)

            'check, if the old screen coordinate is still in a visible area
            GetFormScreenPosition(FrmLeft, FrmTop)
            ' 0,0 is the reject marker, so a stored position of exactly 0,0 is also replaced
            ' by the default.
            If FrmLeft = 0 And FrmTop = 0 Then
                'reset the position
                FrmLeft = FORM_DEF_X : FrmTop = FORM_DEF_Y
            End If

            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft

        ElseIf SEAppl IsNot Nothing Then
            'undocked form has a handle to Solid Edge, so the left/top are defined by this window
            'in a docked screen those values have to be correct


            'bei sichtbarn Formularen die letzten werte übernehmen
            If Change Then
                'User may have changed these properties
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If

            'changing form to dialog (this window will be the owner of the form)
            SetParent(CType(ThisForm.Handle, Int32), SEAppl.hWnd)

            ' Only a restored position is checked against the Solid Edge window; a position
            ' the user has just set is applied first and checked below.
            If Not Change Then
                'form is opened and the location is set from the last location. 
                'ThisForm.left/top are the location on the Screen, it has to be set with an offeset to SE (both direction)
                'get position steps (moveing the ul corner)

                GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                If FrmLeft = 0 And FrmTop = 0 Then
                    FrmLeft = FORM_DEF_X : FrmTop = FORM_DEF_Y
                End If
            End If

            'Set the position acc.to our SE session
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft

            '=> Screen position calulation

            'Set the deltas for the form to the program base
            TopDelta = FrmTop - ThisForm.Top
            LeftDelta = FrmLeft - ThisForm.Left

            ' Example: FrmLeft 300 with LeftDelta 0 gives newLeft 300; if GetFormAppPosition
            ' rejects the point, the form goes to 10,120.
            If Change Then
                'since the position on the screen has changed, the form may not be visible any more. Reposition the form at the origin position
                Dim newLeft As Integer = FrmLeft + LeftDelta
                Dim newTop As Integer = FrmTop + TopDelta

                GetFormAppPosition(SEAppl, newLeft, newTop)

                If newLeft = 0 And newTop = 0 Then
                    newLeft = FORM_DEF_X : newTop = FORM_DEF_Y
                End If

                'set new calulated position to form
                ThisForm.Top = newTop
                ThisForm.Left = newLeft

                'and to m variables
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top

            End If

        End If


    End Sub

    ''' <summary>
    ''' Nothing is ignored; a parent handle of 0 makes the form a top-level window again.
    ''' </summary>
    Public Sub RemoveFormFromParent(ByRef ThisForm As Form)
        'If VB...NET creates Solid-links this form handle must be removed
        If Not ThisForm Is Nothing Then
            SetParent(CType(ThisForm.Handle, Int32), 0)
        End If

    End Sub

    ''' <summary>
    ''' The docked result adds the module deltas, so it is only valid after a docked
    ''' SetFormMode.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        'request of coorinates, based on the existing form location

        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If

    End Sub

    ''' <summary>
    ''' Example: RECT 100,50,900,650 gives Rectangle(100,50,800,600). On failure the result is
    ''' an all-zero Rectangle.
    ''' </summary>
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle
        'screen rectangle of a window, empty if the window is not found
        Dim WinRectangle As Rectangle
        Dim WinRect As RECT = Nothing

        If GetWindowRect(WinHandle, WinRect) = 0 Then
            WinRectangle = Nothing
        Else
            WinRectangle = New Rectangle(WinRect.Left, WinRect.Top, WinRect.Right - WinRect.Left, WinRect.Bottom - WinRect.Top)
        End If

        Return WinRectangle
    End Function

    ''' <summary>
    ''' Only the top-left point is tested; a form whose corner is on a screen but whose rest is
    ''' off it still passes. Bounds.Contains includes the left and top edges and excludes the
    ''' right and bottom ones.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)
        'Trys to find the screen, where the develop form is localized

        Dim FormStartPoint As Point = New Point(xPos, yPos)

        Dim FormOnScreen As Boolean = False
        For Each scr As Screen In Screen.AllScreens
            If scr.Bounds.Contains(FormStartPoint) Then _
                FormOnScreen = True

        Next

        'the Initializing coordinates are not in the visible area
        If Not FormOnScreen Then
            xPos = 0 : yPos = 0
        End If

    End Sub

    ''' <summary>
    ''' xPos and yPos are relative to the Solid Edge window. Example: window at 100,50 with size
    ''' 1280x1024 and position 10,120 tests the point 114,235; the area shrinks to 1270x1014 and
    ''' still contains it, so the position is kept.
    ''' </summary>
    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)
        'Checks whether the location is in the Solid Edge Window and avoids an unreachable location
        'If a cordinate is not inside Solid Edge 'no short cut can be released(SetStartScreen = 0,0))

        Dim SEWinRect As Rectangle = GetWindowRectangle(oApp.hWnd)
        Dim FormStartPoint As Point = New Point(xPos + 4 + SEWinRect.Left, yPos + 65 + SEWinRect.Top)

        ' Both sizes must be zero, as after a failed GetWindowRect, for the position to be
        ' rejected here.
        If SEWinRect.Width = 0 And SEWinRect.Height = 0 Then
            'The startup coordinates may not be clear
            xPos = 0 : yPos = 0

        Else
            Dim FrmDeltaColwith As Integer = FORM_DEF_X
            Dim FrmDeltaHight As Integer = FORM_DEF_X
            'Seh magic Values, on may change a little bit the window size, now ist set to minimum supported screen (1280 x ...)

            If SEWinRect.Width > FrmDeltaColwith Then SEWinRect.Width = SEWinRect.Width - FrmDeltaColwith 'the delta is used for Scroll etc.
            ' Only the right and bottom edges are pulled in, by FORM_DEF_X on both sides, and
            ' only when the size exceeds that margin.
            If SEWinRect.Height > FrmDeltaColwith Then SEWinRect.Height = SEWinRect.Height - FrmDeltaColwith

            'launch point not in app
            If Not SEWinRect.Contains(FormStartPoint) Then
                xPos = 0 : yPos = 0
            End If

        End If

        SEWinRect = Nothing
        FormStartPoint = Nothing
    End Sub

    ''' <summary>
    ''' Third dot-separated part of Version as an integer, e.g. "1.2.3" gives 3; -1 when there
    ''' are fewer than three parts or that part is not numeric.
    ''' </summary>
    Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer

        Dim Version As String() = Appl.Version.Split("."c)
        Dim res As Integer

        If Version.Length >= 3 Then
            Try
                res = CInt(Version(2)) 'enum in the moment not used  (LaunchSolidEdge.Language )
            Catch ex As Exception
                res = -1
            End Try
        Else
            Return -1
        End If

        Return res
    End Function

    ''' <summary>
    ''' Failures are swallowed so that status text never stops a command.
    ''' </summary>
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception
            '   the access may be forbidden
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" when the status bar cannot be read.
    ''' </summary>
    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
        Dim CurrentText As String = ""
        Try
            CurrentText = SEAppl.StatusBar
        Catch ex As Exception
            '   the access may be forbidden
        End Try

        Return CurrentText

    End Function

    ''' <summary>
    ''' A start folder named "tools" in any case takes Languages from its parent: C:\X\Tools
    ''' gives C:\X\Languages, C:\X\Bin gives C:\X\Bin\Languages.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        'Check, whether the startpath is the tool basepath -> Dir.tools -> Path gets full dir in reverse

        Dim CurDir As String = ""
        Dim SourceDir As String = ""
        Dim AppPath As New System.IO.DirectoryInfo(Startpath)

        If AppPath.Name.ToLower = "tools" Then
            CurDir = AppPath.Parent.FullName
        Else
            CurDir = AppPath.FullName
        End If
        'Bis Dato die language Directory se folder, muss bei Programm Kennung in eventuell angepasst werden.

        SourceDir = CurDir & "\Languages"

        AppPath = Nothing

        Return SourceDir

    End Function

    Friend Function RegistryPath() As String
        ' With MY_SE_VERSION 110 this gives VALRETIA\SE Tools\Version 110\Tools\ClsTab; the
        ' hive is not chosen here.
        RegistryPath = "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\ClsTab"
    End Function

    ''' <summary>
    ''' Reads the COM "Type" property by late binding; 0 when the property is missing or the
    ''' call fails.
    ''' </summary>
    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
        Dim TypeOfSeObject As Integer
        Try
            TypeOfSeObject = SEObject.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, SEObject, Nothing)
        Catch ex As Exception
            TypeOfSeObject = 0
        End Try

        Return TypeOfSeObject
    End Function

    Friend Sub ReleaseCOM(ByVal this As Object)

        If this Is Nothing = False Then
            If Not System.Runtime.InteropServices.Marshal.IsComObject(this) Then Return
            ' The parameter is ByVal, so clearing it does not clear the caller's variable; the
            ' caller must not use the object afterwards.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

End Module

#Region "Command List"

Friend Class ToolCommands


    ''' <summary>
    ''' Upper bound MY_TOOL_COMMAND_COUNT - 1 gives three elements.
    ''' </summary>
    Private _ToolCmdDefinitionsArr As CommandDefinition() = New CommandDefinition(MY_TOOL_COMMAND_COUNT - 1) {}

    Private _RunningCommand As CommandHandler = Nothing
    Private _PreviousCommand As CommandHandler = Nothing

    ''' <summary>
    ''' Nothing both when no command exists and when the last one never started.
    ''' </summary>
    Friend ReadOnly Property CurrentCommand() As CommandHandler
        Get
            If _RunningCommand Is Nothing = False Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Sub New()
        InitCommandList(_ToolCmdDefinitionsArr, Me)

    End Sub

    Private _SolidEdgeMaintenacePack As Integer
    Public Property SolidEdgeMaintenacePack As Integer
        Get
            Return _SolidEdgeMaintenacePack
        End Get
        Set(value As Integer)
            _SolidEdgeMaintenacePack = value
        End Set
    End Property

    Private _HelpFile As String
    Public Property HelpFile As String
        Get
            Return _HelpFile
        End Get
        Set(value As String)
            _HelpFile = value
        End Set
    End Property


    Private _TestActivation As Boolean
    Public Property TestActivation() As Boolean
        Get
            Return _TestActivation
        End Get
        Set(ByVal value As Boolean)
            _TestActivation = value
        End Set
    End Property

    ''' <summary>
    ''' A started running command gets its dialog hidden and is terminated before the new
    ''' handler is created; an unstarted one is just replaced. Each start gets a new handler and
    ''' a new table, and the result of StartCommand is not checked.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdID As Integer)
        'Controll procedure addressed by eclispse if a command is addressed

        SolidEdgeMaintenacePack = GetSEMPVersion(VALRETIATool.SEApplication)

        If CmdID < 0 Or CmdID > (_ToolCmdDefinitionsArr.Count - 1) Then
            MsgBox("command not implemented " & CmdID.ToString)

        Else
            If Not _RunningCommand Is Nothing Then
                'check if the last started Command of The Command was finished
                'special keys pressed.. but it is only possible to get 1 or 2 Events 

                If _RunningCommand.IsStarted Then

                    If _RunningCommand.CmdDefinition.DoDialog And Not _RunningCommand.Dialog Is Nothing Then
                        'Haben wir ein Form welches ausgeblendet werden muss -> verursacht sonst Fehler bei der Tool bar 
                        _RunningCommand.Dialog.Hide()

                    End If

                    _PreviousCommand = _RunningCommand
                    ' Cleared before TerminateCommand so that CurrentCommand returns Nothing
                    ' during the termination.
                    _RunningCommand = Nothing

                    _PreviousCommand.TerminateCommand()

                End If

            End If

            _RunningCommand = New CommandHandler(Me)

            'jeder neu startende Command zeigt auf eine Tabelle
            _RunningCommand.SETable = New SE_Table
            _RunningCommand.SETable.ColumnCount = 5

            _RunningCommand.StartCommand(_ToolCmdDefinitionsArr(CmdID))

        End If

    End Sub

    ''' <summary>
    ''' Only a started command is terminated; a previous command still marked as started raises
    ''' a message, but termination goes on.
    ''' </summary>
    Public Sub TerminateCommand()

        If Not _RunningCommand Is Nothing Then
            If _RunningCommand.IsStarted Then
                If Not _PreviousCommand Is Nothing Then
                    'it must be a previous command, that is terminated, 
                    If _PreviousCommand.IsStarted Then MsgBox("Error command is still running")
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing

                _PreviousCommand.TerminateCommand()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns 1 for enabled, 0 for disabled and -1 when the document query fails. Non-draft
    ''' documents always give 0.
    ''' </summary>
    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer

        If SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then

            Try
                ' EraseTable is enabled on any draft document; the others need
                ' the working section.
                If CmdId = CommandId.EraseTable Then


                    Return 1
                Else

                    Dim objDraft As SolidEdgeDraft_VALRETIA.DraftDocument = DirectCast(SEAppl.ActiveDocument, SolidEdgeDraft_VALRETIA.DraftDocument)


                    If objDraft.ActiveSectionType = SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection Then

                        Return 1
                    Else
                        objDraft = Nothing
                        Return 0
                    End If
                End If
            Catch ex As Exception
                Return -1
            End Try
        Else
            Return 0
        End If
    End Function

End Class

#End Region


#Region "CommandHandlers"

''' <summary>
''' Defaults: RunAndTerminate True, all other switches False and no dialog type.
''' </summary>
Friend Class CommandDefinition
    'for eacht tool handle the defintions of a command are elementary to start oder init the tool

    Private _CommandID As Integer = 0
    Private _ToolSteps As CommandSteps
    Private _RunAndTerminate As Boolean = True
    Private _DoMouseEvents As Boolean = False
    Private _DoKeyboardEvents As Boolean = False
    Private _DoDialog As Boolean = False
    Private _DialogType As Type = Nothing
    Private _DialogFloating As Boolean = False

    Friend Sub New(ByVal id As Integer)

        _CommandID = id

    End Sub

    Friend ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property

    Friend Property ToolSteps() As CommandSteps
        Get

            Return _ToolSteps
        End Get
        Set(ByVal value As CommandSteps)
            _ToolSteps = value
        End Set
    End Property

    'Prinzipieller Ansatz und Abgrenzung der Commands für geometrische Veränderungen
    'es werden drei Gruppen von grundsätzlichen Commands unterschieden
    'es werden Drei verschiedene Formulare unterschieden
    '     Abarbeitung mit aktiver Zeichnung
    '     Dialoge

    'die Abarbeitung erfolgt tlw. als Transaction, Als Undokomplex oder als Form im Freibetrieb (Abarbeitung unabhängig von einer Zeichnung)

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

    Friend Property DoDialog() As Boolean
        Get
            Return _DoDialog
        End Get
        Set(ByVal value As Boolean)
            _DoDialog = value
        End Set
    End Property

    Friend Property DialogType() As System.Type
        Get
            Return _DialogType
        End Get
        Set(ByVal value As System.Type)
            _DialogType = value
        End Set
    End Property

    Friend Property DialogFloating() As Boolean
        Get
            Return _DialogFloating
        End Get
        Set(ByVal value As Boolean)
            _DialogFloating = value
        End Set
    End Property

End Class

#End Region
