Public Class ToolPrivatePreferences

#Region " Local Variables "

    Private _SettingsFormFloating As Boolean
    Private _SettingsFormTop As Integer
    Private _SettingsFormLeft As Integer

#End Region


#Region " Properties "

    <System.ComponentModel.Description("Form floating or bound"), _
           System.ComponentModel.Category("Form1"), _
           System.ComponentModel.DisplayName("FormFloating")> _
    Public Property SettingsFormFloating() As Boolean
        Get
            Return _SettingsFormFloating
        End Get
        Set(ByVal Value As Boolean)
            _SettingsFormFloating = Value
        End Set
    End Property

    <System.ComponentModel.Description("Form top position"), _
           System.ComponentModel.Category("Form1"), _
           System.ComponentModel.DisplayName("FormTop")> _
    Public Property SettingsFormTop() As Integer
        Get
            Return _SettingsFormTop
        End Get
        Set(ByVal Value As Integer)
            _SettingsFormTop = Value
        End Set
    End Property

    <System.ComponentModel.Description("Form left position"), _
           System.ComponentModel.Category("Form1"), _
           System.ComponentModel.DisplayName("FormLeft")> _
    Public Property SettingsFormLeft() As Integer
        Get
            Return _SettingsFormLeft
        End Get
        Set(ByVal Value As Integer)
            _SettingsFormLeft = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        Me.SettingsFormFloating = True
        Me.SettingsFormTop = 1
        Me.SettingsFormLeft = 1
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Makes a Shallow Copy of the Settings
    ''' </summary>

    Public Function ShallowCopy() As ToolPrivatePreferences
        Return DirectCast(MemberwiseClone, ToolPrivatePreferences)
    End Function

    ''' <summary>
    ''' Save the settings
    ''' </summary>

    Function Save() As String
        Dim xmlSerial As New System.Xml.Serialization.XmlSerializer(GetType(ToolPrivatePreferences))
        Dim settingsWriter As New System.IO.StringWriter

        xmlSerial.Serialize(settingsWriter, Me)
        settingsWriter.Close()

        Return settingsWriter.ToString
    End Function

    ''' <summary>
    ''' Load the settings
    ''' </summary>

    Function Load(ByVal serialString As String) As ToolPrivatePreferences
        Dim xmlSerial As New System.Xml.Serialization.XmlSerializer(GetType(ToolPrivatePreferences))
        Dim settingsReader As System.IO.StringReader

        If serialString = "" Then
            Load = New ToolPrivatePreferences
        Else
            settingsReader = New System.IO.StringReader(serialString)

            Load = DirectCast(xmlSerial.Deserialize(settingsReader), ToolPrivatePreferences)
            settingsReader.Close()
        End If
    End Function

#End Region

End Class
