Imports VALRETIA.Framework.Config

''' <summary>
''' Own options of this tool: the per-user state of the form, kept by ProgramOptions in
''' %APPDATA%\VALRETIA\VALRETIA_Tools.
''' </summary>
Friend Class CustomOptions
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private progOptions As New ProgramOptions(MY_SHORT_NAME)

    Friend ReadOnly Property Config As New UserFormOptions

    Sub New()
        progOptions.PrivateOptType = ProgramOptions.OptTypePrivate.otpProfileFile
        progOptions.PrivatePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
        progOptions.AddPrivateOption(Config)
        progOptions.InitializePrivate()
    End Sub

    Public Sub ReadMyUserChanges()
        progOptions.ReadUserChanges()
    End Sub

    Public Sub SaveMyUserChanges()
        progOptions.SaveUserChanges()
    End Sub
End Class

''' <summary>
''' Form position, size, floating or docked, and the widths of the list columns in display order.
''' </summary>
Public Class UserFormOptions
    Public Property FormFloating As Boolean = True
    Public Property FormLeft As Integer = FORM_DEF_X
    Public Property FormTop As Integer = FORM_DEF_Y
    Public Property FormWidth As Integer = 507
    Public Property FormHeight As Integer = 362
    Public Property ListColWidth As New List(Of Integer)
End Class
