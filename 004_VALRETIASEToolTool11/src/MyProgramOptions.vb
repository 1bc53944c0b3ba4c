Imports System.IO
Imports System.Xml.Linq
Imports VALRETIA.Framework.Config

''' <summary>
''' The settings of the tool: the global preferences (SymCol.xml in the global preferences path, edited
''' by the licence manager) and the private settings of the user (dialog position) in the user's
''' application data folder.
''' </summary>
Friend Class MyProgramOptions

    Private Const MY_NAME As String = "SymCol"
    Friend Const GLOBAL_CONFIG_FILE_NAME As String = "SymCol.xml"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

    Private _Options As New ProgramOptions(MY_NAME)
    Private _GlobalConfig As New ToolGlobalPreferences
    Private _PrivateConfig As New ToolPrivateProperties
    Private _GlobalPrefFound As Boolean = False
    Private _GlobalPrefsError As String = ""
    Private _GlobalPath As String

    ''' <param name="GPath">Path of the global preferences; "" = none, the defaults are used</param>
    Public Sub New(ByVal GPath As String)
        _GlobalPath = GPath
        InitProfiles()
    End Sub

    ''' <summary>
    ''' Never Nothing: without a readable global file the defaults are used (the tool needs no
    ''' global preferences).
    ''' </summary>
    Friend ReadOnly Property GlobalConfig() As ToolGlobalPreferences
        Get
            Return _GlobalConfig
        End Get
    End Property

    Friend ReadOnly Property PrivateConfig() As ToolPrivateProperties
        Get
            Return _PrivateConfig
        End Get
    End Property

    Friend ReadOnly Property HasGlobalPrefs() As Boolean
        Get
            Return _GlobalPrefFound
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsError() As String
        Get
            Return _GlobalPrefsError
        End Get
    End Property

    Public Sub ReadMyUserChanges()
        _Options.ReadUserChanges()
    End Sub

    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub

    Private Sub InitProfiles()
        _Options.PrivateOptType = ProgramOptions.OptTypePrivate.MedeByGebruiker
        _Options.PrivatePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
        _Options.AddPrivateOption(_PrivateConfig)
        _Options.InitializePrivate()

        If String.IsNullOrEmpty(_GlobalPath) Then Exit Sub
        _Options.GlobalOptType = ProgramOptions.OptTypeGlobal.GlobalConfig
        _Options.GlobalFileName = _GlobalPath & "\" & GLOBAL_CONFIG_FILE_NAME
        _Options.AddGlobalOption(_GlobalConfig)
        _GlobalPrefFound = _Options.InitializeGlobal(False)
        _GlobalPrefsError = _Options.GlobalError
        If _GlobalPrefFound AndAlso IsPreviousVersionFile() Then
            ' a file of the previous version: read it as such and take its values over
            Dim OldOptions As New ProgramOptions(MY_NAME)
            Dim OldCon As New ToolGlobalPreferences0
            OldOptions.GlobalFileName = _Options.GlobalFileName
            OldOptions.AddGlobalOption(OldCon)
            _GlobalPrefFound = OldOptions.InitializeGlobal(False)
            _GlobalPrefsError = OldOptions.GlobalError
            If _GlobalPrefFound Then _GlobalConfig.UpgradeFromPreviousVersion(OldCon)
        End If
    End Sub

    ''' <summary>
    ''' True when the global file holds the preferences of the previous version only.
    ''' </summary>
    Private Function IsPreviousVersionFile() As Boolean
        Dim Root As XElement = XDocument.Load(_Options.GlobalFileName).Root
        Return Root.Element(GetType(ToolGlobalPreferences).Name) Is Nothing AndAlso Root.Element(GetType(ToolGlobalPreferences0).Name) IsNot Nothing
    End Function

End Class

''' <summary>
''' Settings kept in the private file of the user.
''' </summary>
Friend Class ToolPrivateProperties
    Public Property Form1Left As Integer = ToolBase.FORM_DEF_X
    Public Property Form1Top As Integer = ToolBase.FORM_DEF_Y
End Class
