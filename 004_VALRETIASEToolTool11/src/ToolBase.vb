Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Friend Module ToolBase

#Region "tool definitions"

    Public Const MY_SE_VERSION As Integer = 109
    Public Const MY_SE_VERSION_STR As String = "109"
    Public Const MY_TOOL_INDEX As Integer = 11
    Public Const MY_SHORT_NAME As String = "SymCol"
    Public Const MY_NAME As String = "Surface Texture Summary"
    Public Const MY_DESC As String = "Generates a summary of surface texture symbols on the drawing"
    Public Const MY_TOOL_UID As String = "{14B64356-B85F-475F-AE9E-7BE8FDFF6E1B}"
    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"
    Public Const MY_TOOL_NEEDS_GLOBAL_PREFS As Boolean = False
    Public Const MY_TOOL_COMMAND_COUNT As Integer = 1
    ''' <summary>
    ''' RegistryPath builds the same location without the "Software\" prefix, for example
    ''' "VALRETIA\SE Tools\Version 109\Tools\SymCol".
    ''' </summary>
    Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Version 109\Tools"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

#End Region

#Region "management of the dummy logging function as long as the logging class is not available"
    ''' <summary>
    ''' provisory class until the real logging class is implemented
    ''' </summary>
    ''' <remarks></remarks>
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
    Friend g_logging As New DummyLogging
#End Region

#Region "form positioning handling"

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RECT
        Public Left As Int32
        Public Top As Int32
        Public Right As Int32
        Public Bottom As Int32
    End Structure

    ''' <summary>
    ''' Shared by all forms in this module. Docked SetFormMode sets them and GetCurrentLocation
    ''' reads them.
    ''' </summary>
    Private TopDelta As Integer
    Private LeftDelta As Integer

    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function

    ''' <summary>
    ''' FrmLeft and FrmTop are passed in and out. A floating form is unparented and uses screen
    ''' coordinates. A docked form becomes a child of the main window and uses coordinates relative
    ''' to it. When Change is True, the form's current position is read back first. A result of
    ''' (0,0) from the position checks means out of range and is replaced by (10,120), so a real
    ''' position of exactly (0,0) also moves to the default.
    ''' </summary>
    Public Sub SetFormMode(ByRef ThisForm As Form, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)


        If FrmFloating = True Then
            If Change = True Then
                ' recover the new floating screen position of the form
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If
            ' unparent the form to floating
            SetParent(CInt(ThisForm.Handle), 0)
            ' the form needs its own coordinates in the screen rectangle relative to the left upper screen corner
            GetFormScreenPosition(FrmLeft, FrmTop)
            If FrmLeft = 0 And FrmTop = 0 Then
                FrmLeft = FORM_DEF_X
                FrmTop = FORM_DEF_Y
            End If
            ' stack and left are relative to the upper left screen corner
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft
        Else
            If Not SEAppl Is Nothing Then
                If Change = True Then
                    ' recover the new floating screen position of the form
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                ' make the form child of the application
                SetParent(CInt(ThisForm.Handle), SEAppl.hWnd)
                ' the form needs its own coordinates in the screen rectangle relative to the left upper screen corner
                If Change = False Then
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = FORM_DEF_X
                        FrmTop = FORM_DEF_Y
                    End If
                End If
                ' stack and left are relative to the application client area
                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft
                ' These are nonzero only when the form did not take the requested position.
                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left
                If Change = True Then
                    ' Validates the adjusted position against the main window again and returns
                    ' the position the form actually took.
                    Dim FrmTop1 As Integer = FrmTop + TopDelta
                    Dim FrmLeft1 As Integer = FrmLeft + LeftDelta
                    GetFormAppPosition(SEAppl, FrmLeft1, FrmTop1)
                    If FrmLeft1 = 0 And FrmTop1 = 0 Then
                        FrmLeft1 = FORM_DEF_X
                        FrmTop1 = FORM_DEF_Y
                    End If
                    ThisForm.Top = FrmTop1
                    ThisForm.Left = FrmLeft1
                    ' recover the new floating screen position of the form
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If

    End Sub

    Public Sub RemoveFormFromParent(ByRef ThisForm As Form)
        If Not ThisForm Is Nothing Then
            ' make the dialog floating
            SetParent(CInt(ThisForm.Handle), 0)
        End If
    End Sub

    ''' <summary>
    ''' Docked positions include the deltas, so the values match what SetFormMode was given.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)

        If FrmFloating = True Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If

    End Sub

    ' return the maximum client area rectangle
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As System.Drawing.Rectangle
        Dim WinRect As RECT

        ' get rectangle of the designated window
        If GetWindowRect(WinHandle, WinRect) = 0 Then Return New System.Drawing.Rectangle
        ' Converts corners to a size, for example Left 100 and Right 900 give a width of 800.
        Return New System.Drawing.Rectangle(WinRect.Left, WinRect.Top, WinRect.Right - WinRect.Left, WinRect.Bottom - WinRect.Top)
    End Function
    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As System.Int32, ByRef lpRect As RECT) As System.Int32

    ''' <summary>
    ''' Tests against full screen bounds, not working areas. A point on any screen is kept, and
    ''' otherwise (0,0) tells the caller to use the default.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)

        Dim FormPoint As New System.Drawing.Point(xPos, yPos)
        Dim Screens() As System.Windows.Forms.Screen
        Dim I As Integer
        Dim ScreenBounds As System.Drawing.Rectangle
        Dim PointIsInWorkingArea As Boolean = False

        Screens = System.Windows.Forms.Screen.AllScreens
        For I = 0 To Screens.Length - 1
            ScreenBounds = Screens(I).Bounds
            If ScreenBounds.Contains(FormPoint) = True Then
                PointIsInWorkingArea = True
            End If
        Next
        If PointIsInWorkingArea = False Then
            ' the left upper position of the form is outside any screen
            ' get a default position
            xPos = 0
            yPos = 0
        End If
    End Sub

    ''' <summary>
    ''' Example: with the window at (100,50) and a form at (20,30), the tested point is (124,145).
    ''' </summary>
    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)

        Dim FormPoint As System.Drawing.Point

        ' SE app position and the form position are relative to the upper left screen corner
        ' get the rectangle of the SE main window
        Dim AppRect As System.Drawing.Rectangle = GetWindowRectangle(oApp.hWnd)
        ' to translate the left upper position of the form with respect to the screen
        ' into coordinates with respect to the left upper corner of the SE main window
        FormPoint = New System.Drawing.Point(xPos + 4 + AppRect.Left, yPos + 65 + AppRect.Top)
        If AppRect.Width = 0 And AppRect.Height = 0 Then
            xPos = 0
            yPos = 0
        Else
            ' Width and height both shrink by 10, for example 800x600 becomes 790x590, so a corner
            ' at the right or bottom edge is rejected.
            If AppRect.Width > FORM_DEF_X Then AppRect.Width -= FORM_DEF_X
            If AppRect.Height > FORM_DEF_X Then AppRect.Height -= FORM_DEF_X
            If AppRect.Contains(FormPoint) = False Then
                ' the left upper point of the form is not within the SE main window
                ' get a default position
                xPos = 0
                yPos = 0
            End If
        End If

        AppRect = Nothing
        FormPoint = Nothing
    End Sub

#End Region

    ' returns the application version as integer
    Friend Function GetSEVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer

        Dim Vers As String = Appl.Version

        Dim VersionAct() As String = Vers.Split(New Char() {"."c})
        Dim Value As Integer
        Dim Err As Exception
        If VersionAct.Length >= 0 Then
            Try
                Value = CType(VersionAct(0), Integer)
            Catch Err
                Value = -1
            End Try
        Else
            Return -1
        End If
        Return Value

    End Function

    ' returns the Maintenance Pack version as integer
    Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer

        Dim Vers As String = Appl.Version

        Dim VersionAct() As String = Vers.Split(New Char() {"."c})
        Dim Value As Integer
        Dim ex As Exception

        If VersionAct.Length >= 3 Then
            Try
                Value = CType(VersionAct(2), Integer)
            Catch ex
                Value = -1
            End Try
        Else
            Return -1
        End If
        Return Value

    End Function

    ''' <summary>
    ''' Errors are swallowed. GetStatusBar likewise returns "" when reading fails.
    ''' </summary>
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)

        Try
            SEAppl.StatusBar = text
        Catch ex As Exception
        End Try

    End Sub

    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
        Dim MyTxt As String = ""

        Try
            MyTxt = SEAppl.StatusBar
        Catch ex As Exception
        End Try

        Return MyTxt
    End Function


    ''' <summary>
    ''' A start folder named "tools" in any case resolves to "Languages" in its parent, so "X\Tools"
    ''' gives "X\Languages" and "X\Bin" gives "X\Bin\Languages".
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String

        Dim dirStartpath As New DirectoryInfo(Startpath)
        Dim LaunguageSource As String
        If dirStartpath.Name.ToLower = "tools" Then
            LaunguageSource = dirStartpath.Parent.FullName
        Else
            LaunguageSource = dirStartpath.FullName
        End If
        LaunguageSource &= "\Languages"
        dirStartpath = Nothing

        Return LaunguageSource
    End Function

#Region "registry access"

    Friend Function RegistryPath() As String
        Return "VALRETIA\SE Tools\Version " & CType(MY_SE_VERSION, String) & "\Tools\" & MY_SHORT_NAME
    End Function

#End Region

#Region "common structures"

    Public Enum CommandId
        CmdGenList
    End Enum

    ''' <summary>
    ''' Reads the late-bound Type property. 0 means the call failed or the object has no such
    ''' property.
    ''' </summary>
    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer

        Try
            Return SEObject.GetType().InvokeMember(
                        "Type",
                        System.Reflection.BindingFlags.GetProperty,
                        Nothing,
                        SEObject,
                        Nothing)

        Catch ex As Exception
            ' ignore the exception
            Return 0
        End Try

    End Function

    ' realease the com interface resource
    Friend Sub ReleaseCOM(ByVal this As Object)
        If this IsNot Nothing Then
            If Not Marshal.IsComObject(this) Then Exit Sub
            Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

#End Region

End Module
