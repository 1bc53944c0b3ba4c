' Positions a Windows Forms form in one of two modes: as a floating top-level window in screen
' coordinates, or as a child window attached with SetParent to the host window SEAppl.hWnd. It can
' also read back the form's position for storage. SetFormMode switches or restores the mode and
' records shared state (LeftDelta/TopDelta, ParentLeft/ParentTop, xOff/yOff, ParentFullScreen),
' and GetCurrentLocation relies on that state. For bound mode, SetFormMode must therefore run
' before GetCurrentLocation. GetFormScreenPosition and GetFormAppPosition keep positions visible
' by clamping through MoveBackToWorkingArea. All of this state is Shared, so two forms positioned
' through this class would overwrite each other's values.
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework_VALRETIA

''' <summary>
''' WindowsFormHelper
''' </summary>
Friend NotInheritable Class WindowsFormHelper

  ''' <summary>
  ''' Sequential layout makes these structures match the memory layout of the Win32 RECT and
  ''' WINDOWINFO that the user32 calls fill in.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential)> _
  Private Structure RECT
    Public Left, Top, Right, Bottom As Integer
  End Structure

  <StructLayout(LayoutKind.Sequential)> _
  Private Structure WINDOWINFO
    Public cbSize As Integer
    Public rcWindow As RECT
    Public rcClient As RECT
    Public dwStyle As Integer
    Public dwExStyle As Integer
    Public dwWindowStatus As UInteger
    Public cxWindowBorders As UInteger
    Public cyWindowBorders As UInteger
    Public atomWindowType As UShort
    Public wCreatorVersion As Short
  End Structure

  Private Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
  Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

  <DllImport("user32.dll", SetLastError:=True)> _
  Private Shared Function GetWindowInfo(hwnd As IntPtr, ByRef pwi As WINDOWINFO) As Boolean
  End Function

  <DllImport("user32.dll", SetLastError:=True)> _
  Private Shared Function GetForegroundWindow() As IntPtr
  End Function

  Friend Shared UseScreenCoordinates As Boolean

  ''' <summary>
  ''' Added to the form's reported Left/Top to get the position stored in FrmLeft/FrmTop; floating
  ''' mode resets both to zero.
  ''' </summary>
  Friend Shared TopDelta As Integer = 0
  Friend Shared LeftDelta As Integer = 0
  ''' <summary>
  ''' Host window's screen top-left as last recorded; GetCurrentLocation compares against it to
  ''' detect that the host has moved.
  ''' </summary>
  Friend Shared ParentTop As Integer = 0
  Friend Shared ParentLeft As Integer = 0
  ''' <summary>
  ''' Position used in bound mode when the position to apply would be exactly (0,0).
  ''' </summary>
  Friend Shared DefaultTopOffset As Integer = 0
  Friend Shared DefaultLeftOffset As Integer = 0
  ''' <summary>
  ''' Set in bound SetFormMode to -LeftDelta minus the host's left (likewise for top);
  ''' GetCurrentLocation uses them to rebuild the deltas when the host's maximize state changes.
  ''' </summary>
  Private Shared xOff As Integer
  Private Shared yOff As Integer
  ''' <summary>
  ''' Whether the host was maximized when its position was last recorded.
  ''' </summary>
  Private Shared ParentFullScreen As Boolean

  Shared Function IsActiveWindow(SEAppl As Application) As Boolean
    ' True only when the foreground window is exactly the host's handle; any other foreground
    ' window, including a separate top-level form, gives False.
    Dim active_window_handle As IntPtr = GetForegroundWindow()

    Return SEAppl.hWnd = active_window_handle
  End Function

  ''' <summary>
  ''' SetFormMode
  ''' </summary>
  ''' <param name="ThisForm"></param>
  ''' <param name="SEAppl"></param>
  ''' <param name="Change"></param>
  ''' <param name="FrmFloating"></param>
  ''' <param name="FrmLeft"></param>
  ''' <param name="FrmTop"></param>
  Public Shared Sub SetFormMode(ByRef ThisForm As Form, SEAppl As Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
    Dim FormRectangle As Drawing.Rectangle
    Dim xPosApp, yPosApp As Integer
    Dim xPos, yPos As Integer


    ' In floating mode the form is top-level and FrmLeft/FrmTop are plain screen coordinates.
    If FrmFloating = True Then

      ' When switching modes, the form's current position becomes the starting point before it is
      ' detached; otherwise the saved FrmLeft/FrmTop passed in are used.
      If Change = True Then
        FrmLeft = ThisForm.Left
        FrmTop = ThisForm.Top

        SetParent(ThisForm.Handle, Nothing)
      End If

      UseScreenCoordinates = True

      FormRectangle = GetWindowRectangle(ThisForm.Handle)

      ' Pulls the position onto a screen and zeroes LeftDelta/TopDelta, so GetCurrentLocation
      ' later returns Left/Top unchanged.
      GetFormScreenPosition(FrmLeft, FrmTop, FormRectangle)

      ThisForm.Location = New Drawing.Point(FrmLeft, FrmTop)

      xOff = 0
      yOff = 0

    Else

      ' With no host, bound mode does nothing: the form and the ByRef values stay as they were.
      If Not SEAppl Is Nothing Then

        GetAppPosition(SEAppl, xPosApp, yPosApp)
        ParentFullScreen = (SEAppl.WindowState = SolidEdgeFramework_VALRETIA.SolidEdgeFramework.SeWindowState.seWindowStateMaximize)

        If Change = True Then
          FrmLeft = ThisForm.Left
          FrmTop = ThisForm.Top
        End If

        UseScreenCoordinates = False

        SetParent(ThisForm.Handle, SEAppl.hWnd)

        FormRectangle = GetWindowRectangle(ThisForm.Handle)

        ' When restoring a saved position, it is first kept inside the host window, and (0,0) is
        ' treated as no saved position. For example, with DefaultLeftOffset 20 and
        ' DefaultTopOffset 40, a saved (0,0) places the form at (20,40).
        If Change = False Then
          If GetFormAppPosition(SEAppl, FormRectangle, FrmLeft, FrmTop) Then
          End If

          If FrmLeft = 0 And FrmTop = 0 Then
            FrmLeft = DefaultLeftOffset
            FrmTop = DefaultTopOffset
          End If
        End If

        ThisForm.Location = New Drawing.Point(FrmLeft, FrmTop)

        ' Records the difference between the requested coordinates and what Left/Top report after
        ' the assignment, so Left + LeftDelta maps a reported position back. For example, a
        ' request of 100 that reads back as 108 gives LeftDelta -8.
        LeftDelta = -1 * (ThisForm.Left - FrmLeft)
        TopDelta = -1 * (ThisForm.Top - FrmTop)

        ' For example, with LeftDelta -8 and the host at screen x=50, xOff = 8 - 50 = -42.
        xOff = -LeftDelta - xPosApp
        yOff = -TopDelta - yPosApp

        ParentLeft = xPosApp
        ParentTop = yPosApp

        ' When switching from floating, the previous position is re-expressed with the new deltas
        ' and clamped into the host window, and the outputs are refreshed from where the form
        ' actually ended up.
        If Change = True Then

          yPos = FrmTop + TopDelta
          xPos = FrmLeft + LeftDelta

          GetFormAppPosition(SEAppl, FormRectangle, xPos, yPos)

          If xPos = 0 And yPos = 0 Then
            xPos = DefaultLeftOffset
            yPos = DefaultTopOffset
          End If

          ThisForm.Location = New Drawing.Point(xPos, yPos)

          FrmLeft = ThisForm.Left
          FrmTop = ThisForm.Top

        End If

      End If

    End If

  End Sub

  ''' <summary>
  ''' RemoveFormFromParent
  ''' </summary>
  Public Shared Sub RemoveFormFromParent(ByRef ThisForm As Form)

    ' Forms that are Nothing are ignored; otherwise the form becomes top-level again without any
    ' position adjustment.
    If Not ThisForm Is Nothing Then
      SetParent(ThisForm.Handle, Nothing)
    End If

  End Sub

  ''' <summary>
  ''' GetCurrentLocation
  ''' </summary>
  Public Shared Sub GetCurrentLocation(ThisForm As Form, SEAppl As Application, FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
    ' Floating forms report plain Left/Top; bound forms report Left/Top plus the deltas, after
    ' first compensating for any host movement since ParentLeft/ParentTop were recorded.
    If FrmFloating Then
      FrmLeft = ThisForm.Left
      FrmTop = ThisForm.Top
    Else
      Dim ParentRect As Rectangle = GetWindowRectangle(SEAppl.hWnd)
      Dim DeltaParentLeft As Integer = ParentRect.X - ParentLeft
      Dim DeltaParentTop As Integer = ParentRect.Y - ParentTop
      Dim DiffLeft As Integer = 0
      Dim DiffTop As Integer = 0

      If DeltaParentLeft <> 0 Or DeltaParentTop <> 0 Then
        ' In the same maximize state, the host has simply moved, so the deltas shift by that
        ' movement. Example: the host moves from X=100 to X=130, so DeltaParentLeft is 30 and
        ' LeftDelta goes from 0 to -30. The form is set to Left+1, then back to Left, and FrmLeft
        ' = Left - 30.
        If ParentFullScreen = (SEAppl.WindowState = SolidEdgeFramework_VALRETIA.SolidEdgeFramework.SeWindowState.seWindowStateMaximize) Then
          'Same state
          LeftDelta = LeftDelta - DeltaParentLeft
          TopDelta = TopDelta - DeltaParentTop
        Else
          ' The maximize state has changed, so the deltas are rebuilt from the host's new position
          ' and the xOff/yOff saved by SetFormMode, and ParentFullScreen is updated to match.
          If SEAppl.WindowState = SolidEdgeFramework_VALRETIA.SolidEdgeFramework.SeWindowState.seWindowStateMaximize Then
            DiffLeft = xOff
            DiffTop = yOff
            LeftDelta = -(ParentRect.X + 2 * DiffLeft)
            TopDelta = -(ParentRect.Y + 2 * DiffTop)
            ParentFullScreen = True
          Else
            DiffLeft = -xOff
            DiffTop = -yOff
            LeftDelta = -(ParentRect.X + xOff)
            TopDelta = -(ParentRect.Y + yOff)
            ParentFullScreen = False
          End If
        End If

        ' Stores the new host position so the next call reacts only to further movement.
        ParentLeft = ParentRect.X
        ParentTop = ParentRect.Y

        Dim newlocation As New Point(ThisForm.Left + LeftDelta + DeltaParentLeft + DiffLeft + 1, ThisForm.Top + TopDelta + _
                                     DeltaParentTop + DiffTop)
        ThisForm.Location = newlocation
        'Force a WindowPosChanged event (MFC)
        newlocation.X -= 1
        ThisForm.Location = newlocation

        FrmLeft = ThisForm.Left + LeftDelta
        FrmTop = ThisForm.Top + TopDelta
      Else
        ' The host has not moved, so only the stored deltas are applied.
        FrmLeft = ThisForm.Left + LeftDelta
        FrmTop = ThisForm.Top + TopDelta
      End If
    End If
  End Sub

  ''' <summary>
  ''' GetWindowRectangle
  ''' </summary>
  Public Shared Function GetWindowRectangle(WinHandle As Integer) As Drawing.Rectangle
    Dim WinRect As RECT
    Dim hwnd As IntPtr
    Dim win_info As New WINDOWINFO()
    GetWindowInfo(WinHandle, win_info)
    hwnd = GetForegroundWindow()
    ' On failure this returns Nothing, an empty Rectangle at (0,0) with zero size. Otherwise the
    ' edges are converted to a size; for example, Left 10 and Right 110 give Width 100.
    If GetWindowRect(WinHandle, WinRect) = 0 Then
      Return Nothing
    Else
      Return New Rectangle(WinRect.Left, WinRect.Top, WinRect.Right - WinRect.Left, WinRect.Bottom - WinRect.Top)
    End If
  End Function

  ''' <summary>
  ''' GetFormScreenPosition
  ''' </summary>
  Private Shared Function GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer, FormRect As Drawing.Rectangle) As Boolean
    ' Only the top-left point is tested, so the rest of the form may still extend past a screen
    ' edge.
    Dim PosInScreen As Drawing.Point = New Drawing.Point(xPos, yPos)

    TopDelta = 0
    LeftDelta = 0

    Dim result As Boolean = False

    For Each Screen As System.Windows.Forms.Screen In System.Windows.Forms.Screen.AllScreens
      If Screen.WorkingArea.Contains(PosInScreen) Then
        result = True
      End If
    Next

    ' If the point lies on no screen, it is clamped against the primary screen's working area; the
    ' Boolean tells whether the point was already visible.
    If Not result Then
      MoveBackToWorkingArea(xPos, yPos, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea, FormRect.Width, FormRect.Height)

      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' GetAppPosition
  ''' </summary>
  Private Shared Sub GetAppPosition(oApp As Application, ByRef xPosScreen As Integer, ByRef yPosScreen As Integer)
    Dim WinRect As Rectangle = GetWindowRectangle(oApp.hWnd)

    ' Host window's top-left in screen coordinates, or (0,0) when the rectangle lookup fails.
    xPosScreen = WinRect.Left
    yPosScreen = WinRect.Top
  End Sub

  ''' <summary>
  ''' GetFormAppPosition
  ''' </summary>
  Private Shared Function GetFormAppPosition(ByRef oApp As Application, FormRect As Rectangle, ByRef xInAppWindow As Integer, ByRef yInAppwindow As Integer) As Boolean
    'Make sure the Location is inside the current App window. Otherwise put it inside...
    Dim AppWindowRect As Drawing.Rectangle
    Dim PosInWindow As Drawing.Point
    Dim ParentScreenRectangle As Drawing.Rectangle
    Dim xPosScreen, yPosScreen As Integer
    Dim Result As Boolean = False


    ' A minimized host returns False and leaves the position unchanged; so does any state other
    ' than normal or maximized.
    If oApp.WindowState = SolidEdgeFramework.SeWindowState.seWindowStateMinimize Then
      Return Result
    End If

    AppWindowRect = GetWindowRectangle(oApp.hWnd)

    If oApp.WindowState = SolidEdgeFramework.SeWindowState.seWindowStateNormal Then
      Result = True

      ' Converts the host-relative position to screen coordinates, clamps it, and converts back.
      ' Example: host at (200,100) with width 800 and a 300-wide form; x=900 becomes screen 1100,
      ' which is past the right edge 1000, so it moves to 700, giving a relative x of 500.
      PosInWindow = New Drawing.Point(xInAppWindow + AppWindowRect.Left, yInAppwindow + AppWindowRect.Top)

      If Not AppWindowRect.Contains(PosInWindow) Then
        MoveBackToWorkingArea(PosInWindow.X, PosInWindow.Y, AppWindowRect, FormRect.Width, FormRect.Height)

      End If

      xInAppWindow = PosInWindow.X - AppWindowRect.Left
      yInAppwindow = PosInWindow.Y - AppWindowRect.Top

    ElseIf oApp.WindowState = SolidEdgeFramework.SeWindowState.seWindowStateMaximize Then
      'Format the position in window to the "virtual screen" position...

      Result = True
      ' For a maximized host, the monitor is found from the host window's centre, and clamping
      ' uses that monitor's working area instead of the window rectangle.
      Dim TmpPoint As Drawing.Point = New Drawing.Point(AppWindowRect.Left + AppWindowRect.Width \ 2, AppWindowRect.Y + AppWindowRect.Height \ 2)

      'GetScreenRectangle
      ParentScreenRectangle = GetScreenRectangleFromPoint(TmpPoint)

      xPosScreen = AppWindowRect.Top - ParentScreenRectangle.Top
      yPosScreen = AppWindowRect.Left - ParentScreenRectangle.Left

      PosInWindow = New Drawing.Point(xInAppWindow + AppWindowRect.Left, yInAppwindow + AppWindowRect.Top)

      If Not ParentScreenRectangle.Contains(PosInWindow) Then
        MoveBackToWorkingArea(PosInWindow.X, PosInWindow.Y, ParentScreenRectangle, FormRect.Width, FormRect.Height)

      End If

      xInAppWindow = PosInWindow.X - AppWindowRect.Left
      yInAppwindow = PosInWindow.Y - AppWindowRect.Top

    End If

    Return Result
  End Function

  Private Shared Sub MoveBackToWorkingArea(ByRef xPos As Integer, ByRef yPos As Integer, workingArea As Drawing.Rectangle, formWidth As Integer, formHeight As Integer)
    ' A coordinate is pulled back by the form size only when the top-left lies beyond the far
    ' edge; a form overhanging from inside the area is left alone. The left and top checks run
    ' last, so they win for a form wider than the area. Example: an area with Left 0 and Width
    ' 1920, a form 300 wide, and x=2000 gives x=1620.
    If xPos > workingArea.Left + workingArea.Width Then
      xPos = workingArea.Left + workingArea.Width - formWidth
    End If

    If xPos < workingArea.Left Then
      xPos = workingArea.Left
    End If

    If yPos > workingArea.Top + workingArea.Height Then
      yPos = workingArea.Top + workingArea.Height - formHeight
    End If

    If yPos < workingArea.Top Then
      yPos = workingArea.Top
    End If
  End Sub

  Private Shared Function GetScreenRectangleFromPoint(pt As Drawing.Point) As Drawing.Rectangle
    ' Returns the first screen whose working area contains the point, and the primary screen's
    ' working area when the point lies on no screen.
    For Each Screen As System.Windows.Forms.Screen In System.Windows.Forms.Screen.AllScreens
      If Screen.WorkingArea.Contains(pt) Then
        Return Screen.WorkingArea
      End If
    Next
    Return System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
  End Function

End Class
