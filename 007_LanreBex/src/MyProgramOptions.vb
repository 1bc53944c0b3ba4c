Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Settings of the tool: the global preferences GlobalPath\ClsTab.xml (TolTablePreferences, an old
''' TolTablePreferences0 file is upgraded on read) and the private options of the user (form position),
''' kept with the per-user copy of the preferences under %APPDATA%\VALRETIA\VALRETIA_Tools.
''' </summary>
Friend Class MyProgramOptions

    Friend Const GLOBAL_CONFIG_FILE_NAME As String = "ClsTab.xml"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private Const PRIVATE_CONFIG_FILE_NAME As String = "ClsTab_Private.xml"

    Private _GlobalPath As String
    Private _GlobalConfig As New TolTablePreferences
    Private _PrivateConfig As New ToolPrivateOptions
    Private _GlobalPrefFound As Boolean = False
    Private _GlobalPrefsError As String = ""

    Public Sub New(ByVal GlobalPath As String)
        _GlobalPath = GlobalPath
        Dim FileName As String = Path.Combine(GlobalPath, GLOBAL_CONFIG_FILE_NAME)
        If Not File.Exists(FileName) Then
            _GlobalPrefsError = FileName
            Return
        End If
        Dim Xml As String = File.ReadAllText(FileName)
        Try
            _GlobalConfig = TolTablePreferences.FromXmlString(Xml)
            _GlobalPrefFound = True
        Catch ex As Exception
            Try
                _GlobalConfig = New TolTablePreferences
                _GlobalConfig.UpgradeFromPreviousVersion(TolTablePreferences0.FromXmlString(Xml))
                _GlobalPrefFound = True
            Catch ex2 As Exception
                _GlobalConfig = New TolTablePreferences
                _GlobalPrefsError = FileName & ": " & ex.Message
            End Try
        End Try
    End Sub

    Friend ReadOnly Property GlobalPath As String
        Get
            Return _GlobalPath
        End Get
    End Property

    Friend ReadOnly Property HasGlobalPrefs As Boolean
        Get
            Return _GlobalPrefFound
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsError As String
        Get
            Return _GlobalPrefsError
        End Get
    End Property

    ''' <summary>
    ''' The global preferences; the defaults when the file is missing or unreadable.
    ''' </summary>
    Friend ReadOnly Property GlobalConfig As TolTablePreferences
        Get
            Return _GlobalConfig
        End Get
    End Property

    Friend ReadOnly Property PrivateConfig As ToolPrivateOptions
        Get
            Return _PrivateConfig
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsUserPath As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), PRIVATE_CONFIG_FILE_SUB_PATH)
        End Get
    End Property

    Friend ReadOnly Property GlobalConfigFilename As String
        Get
            Return GLOBAL_CONFIG_FILE_NAME
        End Get
    End Property

    Public Sub ReadMyUserChanges()
        Dim FileName As String = Path.Combine(GlobalPrefsUserPath, PRIVATE_CONFIG_FILE_NAME)
        Try
            If File.Exists(FileName) Then _PrivateConfig = _PrivateConfig.Load(File.ReadAllText(FileName))
        Catch ex As Exception
            _PrivateConfig = New ToolPrivateOptions
        End Try
    End Sub

    Public Sub SaveMyUserChanges()
        Directory.CreateDirectory(GlobalPrefsUserPath)
        File.WriteAllText(Path.Combine(GlobalPrefsUserPath, PRIVATE_CONFIG_FILE_NAME), _PrivateConfig.Save())
    End Sub

    ''' <summary>
    ''' Writes the preferences as the user's own copy of the global preferences file.
    ''' </summary>
    Public Sub SaveToUserUpgradePath(ByVal Prefs As TolTablePreferences, ByVal Version As Integer)
        Dim Copy As TolTablePreferences = Prefs.ShallowCopy()
        Copy.FilePrefsVersion = Version
        Directory.CreateDirectory(GlobalPrefsUserPath)
        Using writer As New StreamWriter(Path.Combine(GlobalPrefsUserPath, GLOBAL_CONFIG_FILE_NAME))
            Dim serializer As New XmlSerializer(GetType(TolTablePreferences))
            serializer.Serialize(writer, Copy)
        End Using
    End Sub

End Class
