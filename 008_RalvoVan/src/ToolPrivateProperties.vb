' Holds one user's remembered tool settings (form placement and mode, last chosen functions and
' group, button layout, collapsed groups, favorites and dimension counts) and converts them to XML
' text and back. Save serializes the current instance with XmlSerializer into a string. Load
' parses such a string into a new instance and leaves the instance it is called on untouched, so
' callers must use its return value. Deserialization starts from a freshly constructed object, so
' the property initializers below are the defaults for a new instance, for an empty string, and
' for any element missing from the XML.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.IO

Public Class ToolPrivateProperties

  <CategoryAttribute("Global"), DisplayName("GlobalOptionsFile"), DefaultValue(""), Description("Options file for all users")> _
  Public Property GlobalOptionsFile As String

  <CategoryAttribute("Form1"), DisplayName("FormFloating"), Description("Form floating or bound")> _
  Public Property FormFloating As Boolean = True

  <CategoryAttribute("Form1"), DisplayName("FormType"), Description("Form Type")> _
  Public Property FormType As FormTypes = FormTypes.GroupsForm

  <CategoryAttribute("Form1"), DisplayName("FormTop"), Description("Form top position")> _
  Public Property FormTop As Integer = 0

  <CategoryAttribute("Form1"), DisplayName("FormLeft"), Description("Form left position")> _
  Public Property FormLeft As Integer = 0

  <CategoryAttribute("Form1"), DisplayName("LastFunction"), Description("Last used function")> _
  Public Property LastFunction As Integer = -1

  <CategoryAttribute("Form1"), DisplayName("LastTolFunction"), Description("Last used tolerance function")> _
  Public Property LastTolFunction As Integer = 0

  <CategoryAttribute("Form1"), DisplayName("LastClassFunction"), Description("Last used class function")> _
  Public Property LastClassFunction As Integer = 0

  <CategoryAttribute("Form1"), DisplayName("LastHoleShaftFunction"), Description("Last used hole/shaft function")> _
  Public Property LastHoleShaftFunction As Integer = 0

  <CategoryAttribute("Form1"), DisplayName("LastGroup"), Description("Last used Group")> _
  Public Property LastGroup As Integer = 0

  <CategoryAttribute("Form1"), DisplayName("ButtonsInRow"), Description("Button count in row")> _
  Public Property ButtonInRow As Integer = 4


  <CategoryAttribute("Form1"), DisplayName("GroupCollapsed"), Description("list of collapsed state")> _
  Public Property GroupCollapsed As New List(Of Boolean)

  <CategoryAttribute("Form1"), DisplayName("Favorites"), Description("Favorites content")> _
  Public Property Favorites As New List(Of Integer)

  <CategoryAttribute("Form1"), DisplayName("DimCount"), Description("Last used dim Count")> _
  Public Property DimCountNumber As String = "6"

  <CategoryAttribute("Form1"), DisplayName("ShowSum"), Description("Show the sum (DIN 406)")> _
  Public Property ShowSum As Boolean = True

  <CategoryAttribute("Form1"), DisplayName("DimCount360"), Description("Last used dim 360 deg count")> _
  Public Property DimCount360Number As String = "8"

  ''' <summary>
  ''' XmlSerializer writes enum members by name, so FormType is stored as "ClassicForm" or
  ''' "GroupsForm"; renaming a member stops older saved strings from loading.
  ''' </summary>
  Public Enum FormTypes
    ClassicForm = 0
    GroupsForm = 1
  End Enum

  ''' <summary>
  ''' ShallowCopy
  ''' </summary>
  Public Function ShallowCopy() As ToolPrivateProperties
    ' MemberwiseClone copies field values, so the copy shares the same GroupCollapsed and
    ' Favorites list objects with the original; editing a list through one is visible in the
    ' other, while reassigning a scalar property is not.
    Return CType(Me.MemberwiseClone, ToolPrivateProperties)
  End Function

  ''' <summary>
  ''' Save the properties into a String
  ''' </summary>
  Public Function Save() As String
    ' Every public read/write property is written, including both lists as repeated child
    ' elements.
    Dim writer As New XmlSerializer(GetType(ToolPrivateProperties))
    Dim sw As New StringWriter()
    writer.Serialize(sw, Me)
    sw.Close()
    'Return the Serialized object as a string
    Save = sw.ToString()
  End Function

  ''' <summary>
  ''' Load the serialString to a new properties object
  ''' </summary>
  Public Function Load(ByVal serialString As String) As ToolPrivateProperties
    Dim serialReader As New XmlSerializer(GetType(ToolPrivateProperties))
    ' An empty string yields an instance with all defaults instead of a deserialization error; any
    ' other text must be XML in the shape Save produces, because Deserialize throws on malformed
    ' input.
    If serialString = "" Then
      Load = New ToolPrivateProperties
    Else
      Dim sr As New StringReader(serialString)
      Load = CType(serialReader.Deserialize(sr), ToolPrivateProperties)
      sr.Close()
    End If
  End Function

End Class
