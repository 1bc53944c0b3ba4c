' Shared constants, global state and window helpers for the tool. The add-in classes read the
' identity constants, and the command classes exchange the current command id and the queued draft
' paths through module fields. SetFormMode places a form either floating on the desktop or docked
' into the host window, and records the docked offset that GetCurrentLocation later adds back, so
' it must run before positions are read in docked mode. Positions are checked against screen or
' window bounds, with (0,0) marking an invalid position that is replaced by FORM_DEF_X and
' FORM_DEF_Y.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Runtime.InteropServices


Module ToolBase
    Public Const MY_SE_VERSION As Integer = 109
    Public Const MY_SE_VERSION_STR As String = "109"              'Solid Edge version
    Public Const MY_TOOL_INDEX As Integer = 10                 '1 for first tool, increment for each additional tool

    Public Const MY_SHORT_NAME As String = "DftMgr"

    'to be displayed in dialogs
    Public Const MY_NAME As String = "TC Drawing Manager"
    Public Const MY_DESC As String = "List of all drafts of this Assembly or Part in Teamcenter"

    Public Const MY_TOOL_UID As String = "{956D0F7F-2A1F-4709-B44D-F27BD21DBDFD}"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    ''' <summary>
    ''' Current Command ID (Key)
    ''' </summary>
    ''' <remarks></remarks>
    Public gTempId As Integer
    ''' <summary>
    ''' Store of own Command (to recognise this Command by raising Events by Solid Edge
    ''' </summary>
    ''' <remarks></remarks>
    Public gMyId As Integer

    ''' <summary>
    ''' Default Position of Form
    ''' </summary>
    ''' <remarks></remarks>
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    ''' <summary>
    ''' Difference between the requested docked position and the position the form actually took,
    ''' set by SetFormMode and added back by GetCurrentLocation.
    ''' </summary>
    Private TopDelta As Integer
    Private LeftDelta As Integer

    ''' <summary>
    ''' own Options
    ''' </summary>
    ''' <remarks></remarks>
    Friend MyOptions As New CustomOptions

    ''' <summary>
    ''' Paths of documents to open once this tool's command finishes; StartCommand clears it and the
    ''' AfterCommandRun handler opens each entry in order.
    ''' </summary>
    Public gDraftsToOpen As New List(Of String)

    ''' <summary>
    ''' A parent handle of 0 detaches the form to the desktop (floating); the host's hWnd embeds it
    ''' in the host window (docked).
    ''' </summary>
    Private Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    ''' <summary>
    ''' Logging Object
    ''' </summary>
    ''' <remarks></remarks>
    Friend g_logging As New DummyLogging

    ''' <summary>
    ''' Every member has an empty body, so calls through g_logging record nothing.
    ''' </summary>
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
    ''' With Change True the form's current position is the starting point (a mode switch); with
    ''' Change False the stored FrmLeft and FrmTop are used. The final position is written back
    ''' through both ByRef arguments. When docking with SEAppl Nothing, nothing happens.
    ''' </summary>
    Public Sub SetFormMode(ByRef ThisForm As System.Windows.Forms.Form, ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If
            SetParent(ThisForm.Handle, 0)

            ' A floating position is kept only if some monitor contains it; otherwise it becomes
            ' (0,0) and the defaults are used.
            GetFormScreenPosition(FrmLeft, FrmTop)
            If FrmLeft = 0 And FrmTop = 0 Then
                FrmLeft = FORM_DEF_X
                FrmTop = FORM_DEF_Y
            End If
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft
        Else
            If SEAppl IsNot Nothing Then
                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                SetParent(ThisForm.Handle, SEAppl.hWnd)
                ' Only initial placement checks the stored position against the host window; a
                ' mode switch checks the corrected trial position further down instead.
                If Not Change Then
                    'check if Position is valid with current screen area
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = FORM_DEF_X
                        FrmTop = FORM_DEF_Y
                    End If
                End If
                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft

                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left

                If Change Then
                    Dim trialLeft As Integer, trialTop As Integer
                    trialTop = FrmTop + TopDelta
                    trialLeft = FrmLeft + LeftDelta

                    GetFormAppPosition(SEAppl, trialLeft, trialTop)
                    If trialLeft = 0 And trialTop = 0 Then
                        trialLeft = FORM_DEF_X
                        trialTop = FORM_DEF_Y
                    End If
                    ThisForm.Top = trialTop
                    ThisForm.Left = trialLeft

                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reports the position in the terms SetFormMode accepts: raw Top and Left when floating,
    ''' corrected by the stored deltas when docked.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As System.Windows.Forms.Form, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If
    End Sub

    ''' <summary>
    ''' Get Delta of active Window
    ''' </summary>
    ''' <param name="WinHandle"></param>
    ''' <returns>
    ''' Returns Rectangle with width and Height
    ''' </returns>
    ''' <remarks></remarks>
    Public Function GetWindowRectangle(WinHandle As Integer) As Rectangle
        Dim rct As New RECT
        If GetWindowRect(WinHandle, rct) = 0 Then Return New Rectangle
        ' Left 100, Top 50, Right 1300, Bottom 850 gives a rectangle at (100,50) of 1200 by 800.
        Return New Rectangle(rct.Left, rct.Top, rct.Right - rct.Left, rct.Bottom - rct.Top)
    End Function

    ''' <summary>
    ''' Resets both coordinates to 0, the callers' invalid marker, unless at least one screen
    ''' contains the point.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)
        Dim pos As New Point(xPos, yPos)
        Dim ok As Boolean
        ok = False
        For Each scr As Screen In Screen.AllScreens()
            If scr.Bounds.Contains(pos) Then
                ok = True
            End If
        Next
        If Not ok Then
            xPos = 0
            yPos = 0
        End If
    End Sub

    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)
        'active Pos
        Dim frmPos As Point
        Dim AppDelta As Rectangle = GetWindowRectangle(oApp.hWnd)
        ' Window at (100,50) with xPos 20 and yPos 30 gives the tested point (124,145).
        frmPos = New Point(xPos + 4 + AppDelta.Left, yPos + 65 + AppDelta.Top)
        If AppDelta.Width = 0 And AppDelta.Height = 0 Then
            xPos = 0
            yPos = 0
        Else
            ' A 1200 by 800 window at (100,50) then accepts points with x below 1290 and y below
            ' 840.
            If AppDelta.Width > 10 Then AppDelta.Width -= 10
            If AppDelta.Height > 10 Then AppDelta.Height -= 10
            If Not AppDelta.Contains(frmPos) Then
                xPos = 0
                yPos = 0
            End If
        End If
        AppDelta = New Rectangle
        frmPos = New Point
    End Sub

    'the language files are placed in the Languages folder of the installation path
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        GetLanguageSource = ""
        Dim DirInfo As New IO.DirectoryInfo(Startpath)
        Dim p As String
        ' The check ignores case, so ...\App\Tools gives ...\App\Languages, while ...\App\bin
        ' gives ...\App\bin\Languages.
        If DirInfo.Name.ToLower = "tools" Then
            p = DirInfo.Parent.FullName
        Else
            p = DirInfo.FullName
        End If
        p &= "\Languages"
        GetLanguageSource = p
        DirInfo = Nothing
    End Function

    Friend Function RegistryPath() As String
        ' With the constants above this yields VALRETIA\SE Tools\Version 109\Tools\DftMgr.
        Return "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\" & MY_SHORT_NAME
    End Function

    ''' <summary>
    ''' Nothing and non-COM objects are ignored.
    ''' </summary>
    Friend Sub ReleaseCOM(ByVal this As Object)
        If Not this Is Nothing Then
            If Not Marshal.IsComObject(this) Then Return
            Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

End Module
