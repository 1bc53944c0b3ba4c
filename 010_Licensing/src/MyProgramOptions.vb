''' <summary>
''' Holds the program's settings by wrapping a framework ProgramOptions object named by MY_NAME. The
''' constructor sets profile-file private storage and user-file global storage, stores the given
''' path, then calls InitProfiles. InitProfiles replaces the private storage type with the registry,
''' registers a new ToolPrivateProperties under the fixed registry subpath and initializes it. When
''' the path is not empty, the global file name becomes that path, a backslash and LicManager.xml,
''' so "C:\Cfg" gives "C:\Cfg\LicManager.xml". PrivateConfig exposes the same instance passed to
''' AddPrivateOption, and the read and save methods forward to the options object.
''' </summary>
Friend Class MyProgramOptions
    Private _progOptions As New VALRETIA.Framework.Config.ProgramOptions(MY_NAME)

    Private _privateConfig As ToolPrivateProperties
    Private _ProgramConfig As Object
    Private _GlobalPrefFound As Boolean = False
    Private _GlobalPrefsError As String = ""
    Friend Property GlobalPath As String
    Private Const MY_NAME As String = "LicManager"
    Friend Const GLOBAL_CONFIG_FILE_Name As String = "LicManager.xml"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private Const PRIVATE_CONFIG_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools"

    Friend ReadOnly Property PrivateConfig() As ToolPrivateProperties
        Get
            Return _privateConfig
        End Get
    End Property

    Friend ReadOnly Property PrivatePrefsFilename() As String
        Get
            Return _progOptions.PrivateFileName
        End Get
    End Property

    Sub New(ByVal GPath As String)
        _progOptions.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.otpProfileFile
        _progOptions.GlobalOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypeGlobal.otgUserFile
        GlobalPath = GPath
        InitProfiles()
    End Sub


    Public Sub ReadMyUserChanges()
        _progOptions.ReadUserChanges()
    End Sub

    Public Sub SaveMyUserChanges()
    _progOptions.SaveUserChanges()
    End Sub


    ' Initialize MyProfiles
    Private Sub InitProfiles()
        _privateConfig = New ToolPrivateProperties
        _progOptions.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.otpProfileRegistry
        _progOptions.PrivatePath = PRIVATE_CONFIG_REG_SUB_PATH
        _progOptions.AddPrivateOption(_privateConfig)
        _progOptions.InitializePrivate()

        If GlobalPath <> "" Then
            _progOptions.GlobalFileName = GlobalPath & "\" & GLOBAL_CONFIG_FILE_Name
            System.IO.File.Exists(_progOptions.GlobalFileName)
        End If

    End Sub

End Class
