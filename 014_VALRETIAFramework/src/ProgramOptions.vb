Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports Microsoft.Win32

Namespace VALRETIA.Framework.Config

    ''' <summary>
    ''' Keeps the settings objects of a program: global ones (shared, read from GlobalFileName) and
    ''' private ones (per user, in a file or registry value under PrivatePath). The public read/write
    ''' properties of each registered object are stored as XML, one element per object type, and read
    ''' back into the registered objects themselves.
    ''' </summary>
    Public Class ProgramOptions

        ''' <summary>Kind of the global settings; all of them are read from GlobalFileName.</summary>
        Public Enum OptTypeGlobal
            GlobalConfig
            otgUserFile
            GlobalShowDefaults
            [Default]
        End Enum

        ''' <summary>Kind of the private settings: a file in PrivatePath (named after the program, with
        ''' the user name for WithUserName) or, for REG_USER and otpProfileRegistry, a value under
        ''' HKEY_CURRENT_USER\PrivatePath.</summary>
        Public Enum OptTypePrivate
            MedeByGebruiker
            FILE_USER
            REG_USER
            otpProfileFile
            otpProfileRegistry
            PrivateWriteNew
            WithUserName
        End Enum

        Private _Name As String
        Private _GlobalOptions As New List(Of Object)
        Private _PrivateOptions As New List(Of Object)

        Public Sub New(ByVal Name As String)
            _Name = Name
        End Sub

        Public Property GlobalOptType As OptTypeGlobal = OptTypeGlobal.GlobalConfig
        Public Property PrivateOptType As OptTypePrivate = OptTypePrivate.FILE_USER
        Public Property PrivatePath As String = ""
        Public Property GlobalFileName As String = ""
        Public Property GlobalError As String = ""
        Public Property PrivateError As String = ""
        Public Property GlobalInitialized As Boolean
        Public Property PrivateInitialized As Boolean

        Public ReadOnly Property PrivateFileName As String
            Get
                If PrivateOptType = OptTypePrivate.WithUserName Then
                    Return PrivatePath & "\" & _Name & "_" & Environment.UserName & ".xml"
                End If
                Return PrivatePath & "\" & _Name & ".xml"
            End Get
        End Property

        Private ReadOnly Property PrivateInRegistry As Boolean
            Get
                Return PrivateOptType = OptTypePrivate.REG_USER OrElse PrivateOptType = OptTypePrivate.otpProfileRegistry
            End Get
        End Property

        Public Sub AddGlobalOption(ByVal Options As Object)
            _GlobalOptions.Add(Options)
        End Sub

        Public Sub AddPrivateOption(ByVal Options As Object)
            _PrivateOptions.Add(Options)
        End Sub

        Public Sub RemovePrivateOption(ByVal Options As Object)
            _PrivateOptions.Remove(Options)
        End Sub

        Public Function GetGlobalOptionByType(ByVal OptionType As Type) As Object
            Return _GlobalOptions.FirstOrDefault(Function(o) o.GetType() Is OptionType)
        End Function

        Public Function GetPrivateOptionByType(ByVal OptionType As Type) As Object
            Return _PrivateOptions.FirstOrDefault(Function(o) o.GetType() Is OptionType)
        End Function

        ''' <summary>Reads the global settings file into the global objects.</summary>
        ''' <param name="CreateNew">Writes the current values when the file does not exist.</param>
        Public Function InitializeGlobal(ByVal CreateNew As Boolean) As Boolean
            GlobalError = ""
            Try
                If File.Exists(GlobalFileName) Then
                    ReadInto(XDocument.Load(GlobalFileName, LoadOptions.PreserveWhitespace), _GlobalOptions)
                ElseIf CreateNew Then
                    WriteFile(GlobalFileName, _GlobalOptions)
                Else
                    GlobalError = "File not found: " & GlobalFileName
                End If
            Catch ex As Exception
                GlobalError = ex.Message
            End Try
            GlobalInitialized = GlobalError = ""
            Return GlobalInitialized
        End Function

        ''' <summary>Reads the private settings into the private objects; writes them first when none are stored.</summary>
        Public Function InitializePrivate() As Boolean
            PrivateError = ""
            Try
                If ReadPrivate() = False Then SavePrivate()
            Catch ex As Exception
                PrivateError = ex.Message
            End Try
            PrivateInitialized = PrivateError = ""
            Return PrivateInitialized
        End Function

        ''' <summary>Reads the stored private settings again, e.g. after another program changed them.</summary>
        Public Sub ReadUserChanges()
            PrivateError = ""
            Try
                ReadPrivate()
            Catch ex As Exception
                PrivateError = ex.Message
            End Try
            PrivateInitialized = PrivateError = ""
        End Sub

        ''' <summary>Stores the private settings.</summary>
        Public Sub SaveUserChanges()
            SavePrivate()
        End Sub

        Private Function ReadPrivate() As Boolean
            If PrivateInRegistry Then
                Using Key As RegistryKey = Registry.CurrentUser.OpenSubKey(PrivatePath)
                    Dim Text As String = If(Key Is Nothing, Nothing, CStr(Key.GetValue(_Name)))
                    If String.IsNullOrEmpty(Text) Then Return False
                    ReadInto(XDocument.Parse(Text, LoadOptions.PreserveWhitespace), _PrivateOptions)
                End Using
            Else
                If Not File.Exists(PrivateFileName) Then Return False
                ReadInto(XDocument.Load(PrivateFileName, LoadOptions.PreserveWhitespace), _PrivateOptions)
            End If
            Return True
        End Function

        Private Sub SavePrivate()
            If PrivateInRegistry Then
                Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(PrivatePath)
                    Key.SetValue(_Name, ToXml(_PrivateOptions).ToString())
                End Using
            Else
                WriteFile(PrivateFileName, _PrivateOptions)
            End If
        End Sub

        Private Sub WriteFile(ByVal FileName As String, ByVal Options As List(Of Object))
            Dim Folder As String = Path.GetDirectoryName(FileName)
            If Folder <> "" Then Directory.CreateDirectory(Folder)
            ToXml(Options).Save(FileName)
        End Sub

#Region "XML"

        Private Function ToXml(ByVal Options As List(Of Object)) As XDocument
            Dim Root As New XElement("ProgramOptions", New XAttribute("Name", _Name))
            For Each Opt As Object In Options
                Root.Add(ToElement(Opt.GetType().Name, Opt))
            Next
            Return New XDocument(Root)
        End Function

        ''' <summary>A simple value as text, a list as one child per item, an object as one child per property.</summary>
        Private Shared Function ToElement(ByVal Name As String, ByVal Value As Object) As XElement
            Dim Element As New XElement(Name)
            If IsSimple(Value.GetType()) Then
                Element.Value = ComponentModel.TypeDescriptor.GetConverter(Value.GetType()).ConvertToInvariantString(Value)
            ElseIf TypeOf Value Is IList Then
                For Each Item As Object In CType(Value, IList)
                    If Item IsNot Nothing Then Element.Add(ToElement(Item.GetType().Name, Item))
                Next
            Else
                For Each Prop As PropertyInfo In StoredProperties(Value.GetType())
                    Dim PropValue As Object = Prop.GetValue(Value, Nothing)
                    If PropValue IsNot Nothing Then Element.Add(ToElement(Prop.Name, PropValue))
                Next
            End If
            Return Element
        End Function

        ''' <summary>Sets the stored values into the objects; a value not stored keeps the object's own.</summary>
        Private Sub ReadInto(ByVal Doc As XDocument, ByVal Options As List(Of Object))
            For Each Opt As Object In Options
                Dim OptElement As XElement = Doc.Root.Element(Opt.GetType().Name)
                If OptElement IsNot Nothing Then FromElement(OptElement, Opt.GetType(), Opt)
            Next
        End Sub

        ''' <summary>Reads a value of the given type; an object is filled into Current when there is one.</summary>
        Private Shared Function FromElement(ByVal Element As XElement, ByVal ValueType As Type, ByVal Current As Object) As Object
            If IsSimple(ValueType) Then
                Return ComponentModel.TypeDescriptor.GetConverter(ValueType).ConvertFromInvariantString(Element.Value)
            End If
            If GetType(IList).IsAssignableFrom(ValueType) Then
                Dim List As IList = CType(Activator.CreateInstance(ValueType), IList)
                Dim ItemType As Type = ValueType.GetGenericArguments().First()
                For Each ItemElement As XElement In Element.Elements()
                    List.Add(FromElement(ItemElement, ItemType, Nothing))
                Next
                Return List
            End If
            Dim Value As Object = If(Current, Activator.CreateInstance(ValueType))
            For Each Prop As PropertyInfo In StoredProperties(Value.GetType())
                Dim PropElement As XElement = Element.Element(Prop.Name)
                If PropElement IsNot Nothing Then
                    Dim PropValue As Object = If(IsSimple(Prop.PropertyType), Nothing, Prop.GetValue(Value, Nothing))
                    Prop.SetValue(Value, FromElement(PropElement, Prop.PropertyType, PropValue), Nothing)
                End If
            Next
            Return Value
        End Function

        Private Shared Function StoredProperties(ByVal OptType As Type) As IEnumerable(Of PropertyInfo)
            Return OptType.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(
                Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso
                            p.GetSetMethod() IsNot Nothing AndAlso Not p.IsDefined(GetType(XmlIgnoreAttribute), True))
        End Function

        Private Shared Function IsSimple(ByVal T As Type) As Boolean
            Return T Is GetType(String) OrElse T.IsPrimitive OrElse T.IsEnum OrElse T Is GetType(Decimal) OrElse T Is GetType(DateTime)
        End Function

#End Region

    End Class

End Namespace
