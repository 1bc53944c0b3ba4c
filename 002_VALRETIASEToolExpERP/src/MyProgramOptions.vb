' Loads and checks the tool's preferences from two XML sources: a per-user private file under the
' user's application data folder, and an optional global file in a folder the caller passes in.
' MyProgramOptions builds its ProgramOptions object in the constructor through InitProfiles. It
' registers a ToolPrivateProperties object as the private option and OutputOptions plus
' TransferOptions as global options, then validates the global ones and records a found flag and
' an error text. TransferOptions.InitLists is called afterwards with the allowed element names and
' source types; it builds the ID fields and numbers, trims and checks the element and structure
' fields. SourceFieldSE and SourceFieldConverter let a property grid show a source field as one
' "element.name (type)" text that expands into its parts.
Imports System
Imports log4net
Imports System.Windows.Forms
Imports System.Reflection
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Text
Imports System.Globalization
Imports System.IO

Imports VALRETIA.Framework
Imports VALRETIA.Framework.Interfaces
Imports VALRETIA.Framework.Config

''' <summary>De klasse die de programma instellingen bijhoudt</summary>
''' <remarks>De algemene instellingen worden aan de hand van een XML-bestand ingelezen en geschreven.
''' Deze instellingen kunnen in een configuratie-schermpje aangepast worden.</remarks>
Friend Class MyProgramOptions

#Region " Private variablen "
    ''' <summary>
    ''' Holds both option groups; the file names it computes are exposed through GlobalPrefsFilename
    ''' and PrivatePrefsFilename.
    ''' </summary>
    Private _Options As ProgramOptions = New ProgramOptions(MY_NAME)
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Private _Localization As VALRETIA.Framework.Text.NLS
    Private _PrivateConfig As ToolPrivateProperties
    Private _GlobalOutputConfig As OutputOptions
    Private _GlobalTransferConfig As TransferOptions
    ''' <summary>
    ''' Becomes True only when the global file exists, ProgramOptions reports it initialized and
    ''' ValidateGlobalOptions accepts it.
    ''' </summary>
    Private _GlobalPrefFound As Boolean = False
    ''' <summary>
    ''' An empty string means no error; ValidateGlobalOptions treats any non-empty text here as a
    ''' failure, including text copied from ProgramOptions.GlobalError.
    ''' </summary>
    Private _GlobalPrefsError As String = ""
    ''' <summary>
    ''' An empty value disables the global settings entirely.
    ''' </summary>
    Private _GlobalPath As String

    Private Const MY_NAME As String = "ExpERP"
    Friend Const GLOBAL_CONFIG_FILE_NAME As String = "ExpERP.xml"
    ''' <summary>
    ''' Appended to the user's application data folder in InitProfiles to form the private path.
    ''' </summary>
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"
    Private Const PRIVATE_CONFIG_FILE_NAME As String = "ExpERP.xml"

#End Region

#Region " Properties "

    ''' <summary>
    ''' InitProfiles reads this value only from the constructors, so setting it later does not
    ''' reload the global options.
    ''' </summary>
    Friend Property GlobalPath() As String
        Get
            Return _GlobalPath
        End Get
        Set(ByVal Value As String)
            _GlobalPath = Value
        End Set
    End Property

    ''' <summary>
    ''' The same instance that InitProfiles registered with _Options as its private option.
    ''' </summary>
    Friend ReadOnly Property PrivateConfig() As ToolPrivateProperties
        Get
            Return _PrivateConfig
        End Get
    End Property

    ''' <summary>
    ''' Nothing when there is no global path or no global file; it stays set when validation fails,
    ''' so check HasGlobalPrefs first.
    ''' </summary>
    Friend ReadOnly Property PrefsOutput() As OutputOptions
        Get
            Return _GlobalOutputConfig
        End Get
    End Property

    Friend ReadOnly Property PrefsTransfer() As TransferOptions
        Get
            Return _GlobalTransferConfig
        End Get
    End Property

    ''' <summary>
    ''' True only after the global file was read and passed ValidateGlobalOptions.
    ''' </summary>
    Friend ReadOnly Property HasGlobalPrefs() As Boolean
        Get
            HasGlobalPrefs = _GlobalPrefFound
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsError() As String
        Get
            GlobalPrefsError = _GlobalPrefsError
        End Get
    End Property


    Friend ReadOnly Property GlobalPrefsFilename() As String
        Get
            GlobalPrefsFilename = _Options.GlobalFileName
        End Get
    End Property
    Friend ReadOnly Property PrivatePrefsFilename() As String
        Get
            PrivatePrefsFilename = _Options.PrivateFileName
        End Get
    End Property

#End Region

#Region " Constructors "
    ''' <summary>Basis-constructor voor de klasse</summary>
    ''' <param name="GPath">Pad van de globale settings; als "" worden geen globale settings gebruikt</param>
    Public Sub New(ByVal GPath As String)

        ' GlobalPath must be set before InitProfiles, which decides from it whether global
        ' settings are loaded.
        GlobalPath = GPath
        InitProfiles()
    End Sub

    Public Sub New(ByVal GPath As String, ByVal Loc As VALRETIA.Framework.Text.NLS)

        ' Stored before InitProfiles so that the error texts produced there can be localized.
        _Localization = Loc
        GlobalPath = GPath
        InitProfiles()
    End Sub

#End Region

#Region " Public methods "
    ''' <summary>
    ''' program settings inlezen uit settings file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReadMyUserChanges()

        ' If the private part is still not initialized after reading, the private file is deleted,
        ' the private part is initialized again and the read is repeated once. File.Delete raises
        ' no error when the file is already absent.
        _Options.ReadUserChanges()
        If Not _Options.PrivateInitialized Then
            File.Delete(_Options.PrivateFileName)
            _Options.InitializePrivate()
            _Options.ReadUserChanges()

        End If
    End Sub
    ''' <summary>
    ''' Program  wijzigingen opslaan in settingsfile.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveMyUserChanges()
        _Options.SaveUserChanges()
    End Sub

#End Region

#Region " Private Functions"

    Private Sub InitProfiles()

        ' Both option types are set before any option object is added or initialized.
        _Options.GlobalOptType = ProgramOptions.OptTypeGlobal.GlobalConfig
        _Options.PrivateOptType = ProgramOptions.OptTypePrivate.MedeByGebruiker
        'Init private options
        _PrivateConfig = New ToolPrivateProperties()
        ' Yields the application data folder followed by "\VALRETIA\VALRETIA_Tools".
        _Options.PrivatePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & PRIVATE_CONFIG_FILE_SUB_PATH
        _Options.AddPrivateOption(_PrivateConfig)

        ' Must follow AddPrivateOption so the registered ToolPrivateProperties object takes part
        ' in the initialization.
        _Options.InitializePrivate()

        If GlobalPath = "" Then
            'No Global Options available
        Else
            ' For example, GlobalPath "D:\Cfg" gives "D:\Cfg\ExpERP.xml"; a trailing backslash in
            ' GlobalPath would produce a doubled separator.
            _Options.GlobalFileName = GlobalPath & "\" & GLOBAL_CONFIG_FILE_NAME
            If File.Exists(_Options.GlobalFileName) Then
                Try
                    ' The global option objects are created only on this path, so PrefsOutput and
                    ' PrefsTransfer remain Nothing when the file is missing.
                    _GlobalOutputConfig = New OutputOptions()
                    _GlobalTransferConfig = New TransferOptions()
                    _Options.AddGlobalOption(_GlobalOutputConfig)
                    _Options.AddGlobalOption(_GlobalTransferConfig)
                    _Options.InitializeGlobal(False)
                    _GlobalPrefsError = _Options.GlobalError
                    ' Validation runs only when ProgramOptions reports the global part as
                    ' initialized.
                    _GlobalPrefFound = _Options.GlobalInitialized
                    If _GlobalPrefFound Then
                        _GlobalPrefFound = ValidateGlobalOptions()
                    End If
                Catch ex As Exception
                    ' Any exception leaves _GlobalPrefFound False; the message is logged as fatal
                    ' and not rethrown, so callers learn of it only through GlobalPrefsError.
                    _GlobalPrefsError = LocalText("Preferences.DataError", "Error in data: {0}", ex.Message)
                    logger.Fatal(_GlobalPrefsError)
                End Try
            Else
                ' A missing file is not logged; it only sets the error text and leaves the found
                ' flag False.
                _GlobalPrefsError = LocalText("Preferences.NoPreferenceFile", "Preferences not found")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the global settings in order and stops at the first problem, leaving its text in
    ''' _GlobalPrefsError: the target folder must exist, at least one element field must be defined,
    ''' and structure fields are required unless the output mode is Basic.
    ''' </summary>
    Private Function ValidateGlobalOptions() As Boolean
        With _GlobalOutputConfig
            Try
                If Not Directory.Exists(.TargetPath) Then
                    _GlobalPrefsError = String.Format("Target Path not found: {0}", .TargetPath)
                    Return False
                End If
            Catch ex As Exception
                ' An exception here does not return at once; the non-empty error text makes the
                ' next line return False.
                _GlobalPrefsError = String.Format("Error in Target Path : {0}", .TargetPath)
            End Try
            If _GlobalPrefsError <> "" Then Return False
        End With
        With _GlobalTransferConfig
            If .ElementFields.Count = 0 Then
                _GlobalPrefsError = String.Format("No Element fields defined ")
                Return False
            End If
            ' Basic output mode needs only element fields, so the structure-field check is skipped
            ' for it.
            If _GlobalOutputConfig.OutputGeneralMode <> ITransferOutputOptions.eOutputMode.Basic Then
                If .StructureFields.Count = 0 Then
                    _GlobalPrefsError = String.Format("No Structure fields defined ")
                    Return False
                End If
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' With an NLS object the text comes from it by key and DefaultText is not used; without one
    ''' the default text is returned.
    ''' </summary>
    Private Function LocalText(ByVal MsgKey As String, ByVal DefaultText As String) As String
        Dim rc As Integer
        If _Localization IsNot Nothing Then

            Return _Localization.GetNLString(MsgKey, rc)
        Else
            Return DefaultText
        End If
    End Function
    ''' <summary>
    ''' Same as the two-argument form, but ExText1 fills the {0} placeholder; for example "Error in
    ''' data: {0}" with "bad" gives "Error in data: bad".
    ''' </summary>
    Private Function LocalText(ByVal MsgKey As String, ByVal DefaultText As String, ByVal ExText1 As String) As String
        Dim rc As Integer
        If _Localization IsNot Nothing Then

            Return _Localization.GetNLString(MsgKey, rc, ExText1)
        Else
            Return String.Format(DefaultText, ExText1)
        End If
    End Function
#End Region
End Class
''' <summary>
''' Klasse met alleen settings die in de private file worden bewaard.
''' </summary>
''' <remarks></remarks>
Public Class ToolPrivateProperties
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

#Region "tool form1 nieuw"
    Private _ToolForm1Floating As Boolean
    ''' <summary>
    ''' The DisplayName, Description and Category attributes control how this property appears in a
    ''' property grid under "Form1".
    ''' </summary>
    <DisplayName("FormFloating"), Description("Form floating or bound"), Category("Form1")> _
 Public Property ToolForm1Floating() As Boolean
        Get
            Return _ToolForm1Floating
        End Get
        Set(ByVal value As Boolean)
            _ToolForm1Floating = value
        End Set
    End Property


    Private _ToolForm1Top As Integer
    <DisplayName("FormTop"), Description("Form top position"), Category("Form1")> _
 Public Property ToolForm1Top() As Integer
        Get
            Return _ToolForm1Top
        End Get
        Set(ByVal value As Integer)
            _ToolForm1Top = value
        End Set
    End Property

    Private _ToolForm1Left As Integer
    <DisplayName("FormLeft"), Description("Form left position"), Category("Form1")> _
 Public Property ToolForm1Left() As Integer
        Get
            Return _ToolForm1Left
        End Get
        Set(ByVal value As Integer)
            _ToolForm1Left = value
        End Set
    End Property

#End Region

#Region "Constructor"
    Sub New()

    End Sub
#End Region
#Region " Methods "

    ''' <summary>
    ''' MemberwiseClone copies the three fields; all of them are value types, so the copy is fully
    ''' independent of the original.
    ''' </summary>
    Public Function ShallowCopy() As ToolPrivateProperties
        Return CType(MemberwiseClone(), ToolPrivateProperties)
    End Function

    ''' <summary>
    ''' Serializes the public read/write properties of this object to an XML string with
    ''' XmlSerializer.
    ''' </summary>
    Public Function Save() As String
        'Create a new XmlSerializer instance
        Dim ser As XmlSerializer = _
          New XmlSerializer(GetType(ToolPrivateProperties))

        'Serializing requires a TextWriter
        Dim writer As StringWriter = New StringWriter()

        'Serialize the object and close the TextWriter
        ser.Serialize(writer, Me)
        ' Closing the StringWriter does not clear its buffer, so ToString still returns the
        ' serialized text.
        writer.Close()
        Return writer.ToString()

    End Function

    ''' <summary>
    ''' Does not change Me; it returns a new instance. An empty string gives a default instance with
    ''' False and zero values, while malformed XML makes XmlSerializer throw.
    ''' </summary>
    Public Shadows Function Load(ByVal serialString As String) As ToolPrivateProperties
        Dim ser As XmlSerializer = New XmlSerializer(GetType(ToolPrivateProperties))
        If serialString = "" Then
            Return New ToolPrivateProperties
        Else
            Dim tempSerial As StringReader = New StringReader(serialString)
            Dim instance As ToolPrivateProperties = CType(ser.Deserialize(tempSerial), ToolPrivateProperties)
            tempSerial.Close()
            Return instance
        End If

    End Function

#End Region

End Class

''' <summary>
''' Global transfer settings: the source fields for the element identifier and revision, plus the
''' lists of element and structure fields that InitLists prepares for use.
''' </summary>
<Category("VALRETIAToolGlobalPreferences")> _
Public Class TransferOptions
    Implements ITransferOptions

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    'Hardcoded sections for IML
    Private Const TRANS_SECT As String = "Transfer"

    'Definitions for IML-tab
    '*************************
    <Category("Transfer"), Description("Use this field for a unique Identifier"), TypeConverter(GetType(SourceFieldConverter))> _
                Public Property IdentifierSource As ITransferOptions.SourceField = New SourceFieldSE Implements ITransferOptions.IdentifierSource
    <Description("Use this field for Revision information"), Category("Transfer"), TypeConverter(GetType(SourceFieldConverter))> _
                Public Property RevisionSource As ITransferOptions.SourceField = New SourceFieldSE Implements ITransferOptions.RevisionSource
    <Category("Transfer")> _
    Public Property ElementFields() As New List(Of ITransferOptions.TransferField) Implements ITransferOptions.ElementFields
    <Category("Transfer")> _
    Public Property StructureFields() As New List(Of ITransferOptions.TransferField) Implements ITransferOptions.StructureFields
    ''' <summary>
    ''' Not shown in a property grid; it stays Nothing until InitLists fills it, and each InitLists
    ''' call replaces the list.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property IDFields As List(Of ITransferOptions.TransferField) Implements ITransferOptions.IDFields


    ''' <summary>
    ''' Builds IDFields with the identifier at index 0 and, when named, the revision at index 1. An
    ''' error on either ID field is returned at once. Element fields are checked against the node
    ''' list and structure fields against the BOM list. Errors there do not stop the loop, and only
    ''' the last one is returned. An empty result means every field passed.
    ''' </summary>
    Public Function InitLists(ByVal ValidNodeElements As List(Of String), ByVal ValidBOMElements As List(Of String), ByVal ValidSourceTypes As List(Of String)) As String Implements ITransferOptions.InitLists
        Dim FieldID As Integer
        Dim ErrorText As String = ""
        Dim StructureErrorText As String = ""
        Dim LocalError As String = ""

        _IDFields = New List(Of ITransferOptions.TransferField)
        _IDFields.Add(New ITransferOptions.TransferField(IdentifierSource))
        ' The name is set after the field is added so that it appears in any error text from
        ' InitTransferField.
        _IDFields(0).Name = "Global Element ID"
        ErrorText = InitTransferField(_IDFields(0), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
        If ErrorText <> "" Then
            logger.Error(ErrorText)
            Return ErrorText
        End If
        ' The revision is optional; an empty source name leaves IDFields with only the identifier
        ' entry.
        If RevisionSource.SourceName <> "" Then
            _IDFields.Add(New ITransferOptions.TransferField(RevisionSource))
            _IDFields(1).Name = "Global Element Revision ID"
            ErrorText = InitTransferField(_IDFields(1), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
            If ErrorText <> "" Then
                logger.Error(ErrorText)
                Return ErrorText
            End If
        End If
        With Me
            logger.DebugFormat("Init {0} element fields", .ElementFields.Count)
            For FieldID = 0 To .ElementFields.Count - 1
                ' FieldID is the position in its list, so the third element field gets 2; this
                ' number appears in the error texts.
                .ElementFields(FieldID).FieldID = FieldID
                ErrorText = InitTransferField(.ElementFields(FieldID), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
                If ErrorText <> "" Then
                    logger.Error(ErrorText)
                    ' Element-field errors are also kept in StructureErrorText; a later failing
                    ' field overwrites an earlier message.
                    StructureErrorText = ErrorText
                End If
            Next
            logger.DebugFormat("Init {0} structure fields", .StructureFields.Count)
            For FieldID = 0 To .StructureFields.Count - 1
                .StructureFields(FieldID).FieldID = FieldID
                ErrorText = InitTransferField(.StructureFields(FieldID), True, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
                If ErrorText <> "" Then
                    logger.Error(ErrorText)
                    StructureErrorText = ErrorText
                End If
            Next
        End With
        Return StructureErrorText
    End Function
    ''' <summary>
    ''' Trims the source element, name and type in place, then checks them. The element and type are
    ''' compared in upper case, so the valid lists must hold upper-case entries; for example "part"
    ''' matches "PART". When several checks fail, the last message wins.
    ''' </summary>
    Private Function InitTransferField(ByRef transferField As ITransferOptions.TransferField, ByVal FromBom As Boolean, ByVal ValidNodeElements As List(Of String), ByVal ValidBOMElements As List(Of String), ByVal ValidSourceTypes As List(Of String)) As String
        Dim ErrorText As String = ""
        With transferField
            .SourceElement = .SourceElement.Trim
            .SourceName = .SourceName.Trim
            .SourceType = .SourceType.Trim
            If FromBom Then
                If Not ValidBOMElements.Contains(.SourceElement.ToUpper) Then
                    ErrorText = String.Format("BOM source element ""{0}"" not valid for field ""{1}""({2})", .SourceElement, transferField.Name, transferField.FieldID.ToString)
                    ErrorText = ReportValidValidStrings(ErrorText, ValidBOMElements)
                End If
            Else
                If Not ValidNodeElements.Contains(.SourceElement.ToUpper) Then
                    ErrorText = String.Format("Element source element ""{0}"" not valid for field ""{1}"" ({2})", .SourceElement, transferField.Name, transferField.FieldID.ToString)
                    ErrorText = ReportValidValidStrings(ErrorText, ValidNodeElements)
                End If
            End If

            If .SourceType = "" Then
                ' An empty source type takes the first valid type, so ValidSourceTypes must not be
                ' empty.
                .SourceType = ValidSourceTypes(0)
            Else
                If Not ValidSourceTypes.Contains(.SourceType.ToUpper) Then
                    ErrorText = String.Format("Element source type ""{0}"" not valid for field ""{1}"" ({2})", .SourceType, transferField.Name, transferField.FieldID.ToString)
                    ErrorText = ReportValidValidStrings(ErrorText, ValidSourceTypes)
                End If
            End If


            ' For TRANSLATE fields, TargetFormat "A=1;B=2" yields the translator pairs A→1 and
            ' B→2. Pairs are not trimmed. A segment without "=" or with two "=" signs sets an
            ' error but the other pairs are still added. A trailing ";" creates an empty segment
            ' and an error, and a repeated key makes Dictionary.Add throw.
            If .SourceType.ToUpper = "TRANSLATE" Then
                Dim TString As String()
                Dim s As String
                Dim a() As String

                transferField.Translator = New Dictionary(Of String, String)
                TString = .TargetFormat.Split(";"c)
                For Each s In TString
                    If s.Contains("=") Then
                        a = s.Split("="c)
                        If a.Length = 2 Then
                            transferField.Translator.Add(a(0), a(1))
                        Else
                            ErrorText = String.Format("No valid translate string {0}", s)
                        End If
                    Else
                        ErrorText = String.Format("No valid translate string {0}", s)
                    End If
                Next

            End If
            Return ErrorText
        End With
    End Function
    ''' <summary>
    ''' Appends the valid values to the message. For example, the list {"PART","DOC"} adds a line
    ''' "Possible values:" and then ` "PART", "DOC"` after the trailing comma is removed.
    ''' </summary>
    Private Function ReportValidValidStrings(ByVal ErrorText As String, ByVal ValidList As List(Of String))
        Dim sb As New StringBuilder
        Dim s As String

        sb.Append(ErrorText)
        sb.AppendLine()
        sb.AppendLine("Possible values:")
        For Each s In ValidList
            sb.AppendFormat(" ""{0}"",", s)
        Next
        ' With an empty list, the character removed here is the last character of the line break
        ' after "Possible values:".
        sb.Remove(sb.Length - 1, 1)
        Return sb.ToString
    End Function

End Class

''' <summary>
''' Has no members of its own; it exists so that the source-field properties carry
''' SourceFieldConverter for grid display.
''' </summary>
<TypeConverter(GetType(SourceFieldConverter))> _
Public Class SourceFieldSE
    Inherits ITransferOptions.SourceField

    Public Sub New()
    End Sub

End Class

''' <summary>
''' As an ExpandableObjectConverter, it lets a property grid expand a source field into its
''' sub-properties while showing a one-line summary.
''' </summary>
Class SourceFieldConverter
    Inherits ExpandableObjectConverter

    Public Sub New()
    End Sub

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        ' A field with element "PART", name "Number" and type "TEXT" is shown as "PART.Number
        ' (TEXT)"; other values and target types are passed to the base converter.
        If destinationType Is GetType(String) AndAlso TypeOf value Is SourceFieldSE Then
            Dim fld As SourceFieldSE = CType(value, SourceFieldSE)
            Return String.Format("{0}.{1} ({2})", fld.SourceElement, fld.SourceName, fld.SourceType)
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        ' Reports conversion to SourceFieldSE as possible; conversion to string is left to the
        ' base class answer.
        If destinationType Is GetType(SourceFieldSE) Then
            Return True
        End If

        Return MyBase.CanConvertTo(context, destinationType)
    End Function

End Class
