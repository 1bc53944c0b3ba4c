Imports System.IO
Imports System.Xml.Linq
Imports VALRETIA.Framework.Config

''' <summary>
''' Settings of the tool: the global preferences GlobalPath\ClsTab.xml (TolTablePreferences in the program's
''' ProgramOptions file, which the licence manager edits; an old TolTablePreferences0 is upgraded on read) and
''' the private options of the user (form position),
''' kept with the per-user copy of the preferences under %APPDATA%\VALRETIA\VALRETIA_Tools.
''' </summary>
Friend Class MyProgramOptions

    Private Const MY_NAME As String = "ClsTab"
    Friend Const GLOBAL_CONFIG_FILE_NAME As String = "ClsTab.xml"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private Const PRIVATE_CONFIG_FILE_NAME As String = "ClsTab_Private.xml"

    Private _GlobalPath As String
    Private _Options As New ProgramOptions(MY_NAME)
    Private _GlobalConfig As New TolTablePreferences
    Private _PrivateConfig As New ToolPrivateOptions
    Private _GlobalPrefFound As Boolean = False
    Private _GlobalPrefsError As String = ""

    Public Sub New(ByVal GlobalPath As String)
        _GlobalPath = GlobalPath
        _Options.GlobalFileName = Path.Combine(GlobalPath, GLOBAL_CONFIG_FILE_NAME)
        _Options.AddGlobalOption(_GlobalConfig)
        _GlobalPrefFound = _Options.InitializeGlobal(False)
        _GlobalPrefsError = _Options.GlobalError
        Dim Root As XElement = If(_GlobalPrefFound, XDocument.Load(_Options.GlobalFileName).Root, Nothing)
        If Root IsNot Nothing AndAlso Root.Element(GetType(TolTablePreferences).Name) Is Nothing AndAlso Root.Element(GetType(TolTablePreferences0).Name) IsNot Nothing Then
            ' a file of the previous version: read it as such and take its values over
            Dim OldOptions As New ProgramOptions(MY_NAME) With {.GlobalFileName = _Options.GlobalFileName}
            Dim OldCon As New TolTablePreferences0
            OldOptions.AddGlobalOption(OldCon)
            _GlobalPrefFound = OldOptions.InitializeGlobal(False)
            _GlobalPrefsError = OldOptions.GlobalError
            If _GlobalPrefFound Then _GlobalConfig.UpgradeFromPreviousVersion(OldCon)
        End If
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
        ' in the format of the global file: GlobalPrefsUserPath\ClsTab.xml
        Dim UserOptions As New ProgramOptions(MY_NAME) With {.PrivatePath = GlobalPrefsUserPath}
        UserOptions.AddPrivateOption(Copy)
        UserOptions.SaveUserChanges()
    End Sub

End Class
