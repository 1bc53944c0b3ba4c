Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Resources
Imports System.Xml.Serialization

''' <summary>
''' Plain settings object holding window positions and sizes, two table strings per info form and a
''' last-used path, which round-trips through XmlSerializer via Save and Load. XmlSerializer writes
''' each public property that has both accessors as an element, and it needs the implicit
''' parameterless constructor. Any property added here must stay public with a getter and setter to
''' be persisted.
''' </summary>
Public Class ToolPrivateProperties

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so a fresh instance still writes this
    ''' element, empty, instead of omitting it.
    ''' </summary>
    Private _LastUsedLicPath As String = ""
    ''' <summary>
    ''' These constants are not instance data, so XmlSerializer never writes them. Changing them
    ''' alters only new instances, and values missing from loaded XML.
    ''' </summary>
    Friend Const FORM_DEF_X As Integer = 10
    Friend Const FORM_DEF_Y As Integer = 120
    Friend Const FORM_DEF_WIDTH As Integer = 550
    Friend Const FORM_DEF_HEIGHT As Integer = 500

    ''' <summary>
    ''' Category only groups this value under Global in a property grid; it has no effect on the XML
    ''' output.
    ''' </summary>
    <CategoryAttribute("Global")> _
    Public Property LastUsedLicPath() As String
        Get
            Return _LastUsedLicPath
        End Get
        Set(ByVal value As String)
            _LastUsedLicPath = value
        End Set
    End Property

    ''' <summary>
    ''' The main form starts at left 10 and top 120, 550 wide by 500 high, taken from the constants
    ''' above.
    ''' </summary>
    Private _MainFormTop As Integer = FORM_DEF_Y
    Private _MainFormLeft As Integer = FORM_DEF_X
    Private _MainFormWidth As Integer = FORM_DEF_WIDTH
    Private _MainFormHeight As Integer = FORM_DEF_HEIGHT

    ''' <summary>
    ''' DisplayName and Description only label the value in a property grid, while the XML element
    ''' name comes from the property name. Several properties can therefore share a display name
    ''' such as FormTop without clashing, as long as their categories differ.
    ''' </summary>
    <CategoryAttribute("MainForm"), _
    DisplayNameAttribute("FormTop"), _
    DescriptionAttribute("Form top position")> _
    Public Property MainFormTop() As Integer
        Get
            Return _MainFormTop
        End Get
        Set(ByVal value As Integer)
            _MainFormTop = value
        End Set
    End Property

    <CategoryAttribute("MainForm"), _
    DisplayNameAttribute("FormLeft"), _
    DescriptionAttribute("Form left position")> _
    Public Property MainFormLeft() As Integer
        Get
            Return _MainFormLeft
        End Get
        Set(ByVal value As Integer)
            _MainFormLeft = value
        End Set
    End Property

    <CategoryAttribute("MainForm"), _
    DisplayNameAttribute("FormWidth"), _
    DescriptionAttribute("Form width")> _
    Public Property MainFormWidth() As Integer
        Get
            Return _MainFormWidth
        End Get
        Set(ByVal value As Integer)
            _MainFormWidth = value
        End Set
    End Property

    <CategoryAttribute("MainForm"), _
        DisplayNameAttribute("FormHeight"), _
        DescriptionAttribute("Form height")> _
    Public Property MainFormHeight() As Integer
        Get
            Return _MainFormHeight
        End Get
        Set(ByVal value As Integer)
            _MainFormHeight = value
        End Set
    End Property

    ''' <summary>
    ''' The preferences form defaults are literals, not constants: left 220, top 110, 500 wide and
    ''' 600 high. Both info forms below repeat the same numbers.
    ''' </summary>
    Private _PrefsFormTop As Integer = 110
    Private _PrefsFormLeft As Integer = 220
    Private _PrefsFormWidth As Integer = 500
    Private _PrefsFormHeight As Integer = 600

    <CategoryAttribute("PrefsForm"), _
    DisplayNameAttribute("FormTop"), _
    DescriptionAttribute("Form top position")> _
    Public Property PrefsFormTop() As Integer
        Get
            Return _PrefsFormTop
        End Get
        Set(ByVal value As Integer)
            _PrefsFormTop = value
        End Set
    End Property

    <CategoryAttribute("PrefsForm"), _
    DisplayNameAttribute("FormLeft"), _
    DescriptionAttribute("Form left position")> _
    Public Property PrefsFormLeft() As Integer
        Get
            Return _PrefsFormLeft
        End Get
        Set(ByVal value As Integer)
            _PrefsFormLeft = value
        End Set
    End Property

    <CategoryAttribute("PrefsForm"), _
    DisplayNameAttribute("FormWidth"), _
    DescriptionAttribute("Form width")> _
    Public Property PrefsFormWidth() As Integer
        Get
            Return _PrefsFormWidth
        End Get
        Set(ByVal value As Integer)
            _PrefsFormWidth = value
        End Set
    End Property

    <CategoryAttribute("PrefsForm"), _
            DisplayNameAttribute("FormHeight"), _
            DescriptionAttribute("Form height")> _
        Public Property PrefsFormHeight() As Integer
        Get
            Return _PrefsFormHeight
        End Get
        Set(ByVal value As Integer)
            _PrefsFormHeight = value
        End Set
    End Property

    ''' <summary>
    ''' These have the same defaults as the preferences form, but they are separate fields, so this
    ''' window's position is stored independently of the others.
    ''' </summary>
    Private _InfoForm1Top As Integer = 110
    Private _InfoForm1Left As Integer = 220
    Private _InfoForm1Width As Integer = 500
    Private _InfoForm1Height As Integer = 600

    <CategoryAttribute("InfoForm1"), _
        DisplayNameAttribute("FormTop"), _
        DescriptionAttribute("Form top position")> _
    Public Property InfoForm1Top() As Integer
        Get
            Return _InfoForm1Top
        End Get
        Set(ByVal value As Integer)
            _InfoForm1Top = value
        End Set
    End Property

    <CategoryAttribute("InfoForm1"), _
        DisplayNameAttribute("FormLeft"), _
        DescriptionAttribute("Form left position")> _
    Public Property InfoForm1Left() As Integer
        Get
            Return _InfoForm1Left
        End Get
        Set(ByVal value As Integer)
            _InfoForm1Left = value
        End Set
    End Property

    <CategoryAttribute("InfoForm1"), _
    DisplayNameAttribute("FormWidth"), _
    DescriptionAttribute("Form width")> _
    Public Property InfoForm1Width() As Integer
        Get
            Return _InfoForm1Width
        End Get
        Set(ByVal value As Integer)
            _InfoForm1Width = value
        End Set
    End Property

    <CategoryAttribute("InfoForm1"), _
        DisplayNameAttribute("FormHeight"), _
        DescriptionAttribute("Form height")> _
    Public Property InfoForm1Height() As Integer
        Get
            Return _InfoForm1Height
        End Get
        Set(ByVal value As Integer)
            _InfoForm1Height = value
        End Set
    End Property

    ''' <summary>
    ''' Free-form strings stored as given; this class never interprets their content, and an empty
    ''' string is the unset state.
    ''' </summary>
    Private _InfoForm1Table1 As String = ""
    Private _InfoForm1Table2 As String = ""

    <CategoryAttribute("InfoForm1"), _
    DisplayNameAttribute("Table1"), _
    DescriptionAttribute("Form Table 1")> _
    Public Property InfoForm1Table1() As String
        Get
            Return _InfoForm1Table1
        End Get
        Set(ByVal value As String)
            _InfoForm1Table1 = value
        End Set
    End Property

    <CategoryAttribute("InfoForm1"), _
    DisplayNameAttribute("Table2"), _
    DescriptionAttribute("Form Table 2")> _
    Public Property InfoForm1Table2() As String
        Get
            Return _InfoForm1Table2
        End Get
        Set(ByVal value As String)
            _InfoForm1Table2 = value
        End Set
    End Property

    ''' <summary>
    ''' Second info form, with the same defaults and the same layout of six values as InfoForm1.
    ''' </summary>
    Private _InfoForm2Top As Integer = 110
    Private _InfoForm2Left As Integer = 220
    Private _InfoForm2Width As Integer = 500
    Private _InfoForm2Height As Integer = 600

    <CategoryAttribute("InfoForm2"), _
        DisplayNameAttribute("FormTop"), _
        DescriptionAttribute("Form top position")> _
    Public Property InfoForm2Top() As Integer
        Get
            Return _InfoForm2Top
        End Get
        Set(ByVal value As Integer)
            _InfoForm2Top = value
        End Set
    End Property

    <CategoryAttribute("InfoForm2"), _
        DisplayNameAttribute("FormLeft"), _
        DescriptionAttribute("Form left position")> _
    Public Property InfoForm2Left() As Integer
        Get
            Return _InfoForm2Left
        End Get
        Set(ByVal value As Integer)
            _InfoForm2Left = value
        End Set
    End Property

    <CategoryAttribute("InfoForm2"), _
    DisplayNameAttribute("FormWidth"), _
    DescriptionAttribute("Form width")> _
    Public Property InfoForm2Width() As Integer
        Get
            Return _InfoForm2Width
        End Get
        Set(ByVal value As Integer)
            _InfoForm2Width = value
        End Set
    End Property

    <CategoryAttribute("InfoForm2"), _
        DisplayNameAttribute("FormHeight"), _
        DescriptionAttribute("Form height")> _
    Public Property InfoForm2Height() As Integer
        Get
            Return _InfoForm2Height
        End Get
        Set(ByVal value As Integer)
            _InfoForm2Height = value
        End Set
    End Property

    ''' <summary>
    ''' As with InfoForm1, these strings are opaque to this class and start empty.
    ''' </summary>
    Private _InfoForm2Table1 As String = ""
    Private _InfoForm2Table2 As String = ""

    <CategoryAttribute("InfoForm2"), _
    DisplayNameAttribute("Table1"), _
    DescriptionAttribute("Form Table 1")> _
    Public Property InfoForm2Table1() As String
        Get
            Return _InfoForm2Table1
        End Get
        Set(ByVal value As String)
            _InfoForm2Table1 = value
        End Set
    End Property

    <CategoryAttribute("InfoForm2"), _
    DisplayNameAttribute("Table2"), _
    DescriptionAttribute("Form Table 2")> _
    Public Property InfoForm2Table2() As String

        Get
            Return _InfoForm2Table2
        End Get
        Set(ByVal value As String)
            _InfoForm2Table2 = value
        End Set
    End Property


    ''' <summary>
    ''' Copies every field into a new instance. All fields are Integers or immutable Strings, so the
    ''' copy can be edited without affecting the original.
    ''' </summary>
    Public Function ShallowCopy() As ToolPrivateProperties
        Return DirectCast(Me.MemberwiseClone(), ToolPrivateProperties)
    End Function


    ''' <summary>
    ''' Produces XML with root element ToolPrivateProperties and one element per public property;
    ''' passing the result to Load rebuilds an instance with equal values.
    ''' </summary>
    Public Function Save() As String
        Dim serial As New XmlSerializer(GetType(ToolPrivateProperties))
        Dim writer As New StringWriter()
        serial.Serialize(writer, Me)
        writer.Close()
        ' The writer is already closed here, but StringWriter keeps its buffer after Close, so
        ' ToString still returns the full text. Its declaration names UTF-16, because that is the
        ' StringWriter's encoding.
        Save = writer.ToString()
    End Function

    ''' <summary>
    ''' Does not change Me; it returns a new instance, and callers must use that returned object.
    ''' Elements missing from the XML keep the field defaults, because the serializer creates the
    ''' object with the parameterless constructor before assigning the elements it finds.
    ''' </summary>
    Public Function Load(serialString As String) As ToolPrivateProperties
        Dim serial As New XmlSerializer(GetType(ToolPrivateProperties))

        ' In VB a Nothing string compares equal to "". Both null and empty input therefore yield
        ' an all-defaults instance without reaching Deserialize.
        If serialString = "" Then
            Return New ToolPrivateProperties
        End If

        Dim reader As New StringReader(serialString)
        ' Malformed XML, or a root element other than ToolPrivateProperties, makes Deserialize
        ' throw InvalidOperationException, which propagates to the caller.
        Load = DirectCast(serial.Deserialize(reader), ToolPrivateProperties)
        reader.Close()
    End Function

End Class
