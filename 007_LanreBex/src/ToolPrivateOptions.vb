' Holds where the settings form sits and whether it floats, and round-trips those values through
' XML text. Save turns the current instance into a string, and Load builds a new instance from
' such a string. An empty string gives the constructor defaults. The attributes supply names,
' categories and descriptions for property-grid display.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class ToolPrivateOptions
    Private _SettingsFormFloating As Boolean
    Private _SettingsFormTop As Integer
    Private _SettingsFormLeft As Integer

    ''' <summary>
    ''' XmlSerializer also runs this constructor, so any element missing from the XML keeps these
    ''' defaults.
    ''' </summary>
    Public Sub New()
        Me.SettingsFormFloating = True
        Me.SettingsFormTop = 1
        Me.SettingsFormLeft = 1
    End Sub

    <DisplayName("FormFloating")>
    <Category("Form1")>
    <Description("Form floating or bound")>
    Public Property SettingsFormFloating As Boolean
        Get
            Return _SettingsFormFloating
        End Get
        Set(value As Boolean)
            _SettingsFormFloating = value
        End Set
    End Property

    <Description("Form top position")>
    <Category("Form1")>
    <DisplayName("FormTop")>
    Public Property SettingsFormTop As Integer
        Get
            Return _SettingsFormTop
        End Get
        Set(value As Integer)
            _SettingsFormTop = value
        End Set
    End Property

    <DisplayName("FormLeft")>
    <Category("Form1")>
    <Description("Form left position")>
    Public Property SettingsFormLeft As Integer
        Get
            Return _SettingsFormLeft
        End Get
        Set(value As Integer)
            _SettingsFormLeft = value
        End Set
    End Property

    ''' <summary>
    ''' All three fields are value types, so the copy shares no state with the original.
    ''' </summary>
    Public Function ShallowCopy() As ToolPrivateOptions
        Return DirectCast(MemberwiseClone(), ToolPrivateOptions)
    End Function

    Public Function Save() As String
        Dim serializer As New XmlSerializer(GetType(ToolPrivateOptions))
        Dim writer As New StringWriter()
        serializer.Serialize(writer, Me)
        writer.Close()
        Return writer.ToString()
    End Function

    ''' <summary>
    ''' Me is left unchanged; callers must use the returned instance.
    ''' </summary>
    Public Function Load(serialString As String) As ToolPrivateOptions
        Dim reader As StringReader
        Dim options As ToolPrivateOptions
        Dim serializer As New XmlSerializer(GetType(ToolPrivateOptions))
        ' In VB, Nothing compares equal to "", so it also takes the default path.
        If serialString = "" Then
            options = New ToolPrivateOptions()
        Else
            reader = New StringReader(serialString)
            Dim settings As New XmlReaderSettings()
            ' The reader rejects document type declarations and fetches no external resources.
            settings.DtdProcessing = DtdProcessing.Prohibit
            settings.XmlResolver = Nothing
            Using xmlReader As XmlReader = XmlReader.Create(reader, settings)
                ' Malformed text or an unexpected root element makes Deserialize throw
                ' InvalidOperationException, and the exception reaches the caller.
                options = DirectCast(serializer.Deserialize(xmlReader), ToolPrivateOptions)
            End Using
            reader.Close()
        End If
        Return options
    End Function
End Class
