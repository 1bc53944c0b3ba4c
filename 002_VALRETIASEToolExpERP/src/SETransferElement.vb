' Wraps the document of one Solid Edge occurrence as a transfer element and turns configured
' transfer fields into output strings for an export. The constructor sorts the document into part,
' sheet metal or assembly. It then computes ID and revision from the configured ID fields, using
' the same GetElementValue dispatch that later serves ordinary fields. Element fields are routed
' by source element to node, file, property, custom property, material or constant readers, which
' fill FieldData.InValue and then OutValue through FormatValue. Structure fields for a BOM line
' gather values over every child occurrence with a matching ID in the nested TransferFieldDataEx
' accumulator. Readers signal unknown fields by throwing NotImplementedException, which the two
' public entry points catch and store in ErrorText.
Imports System.IO
Imports System.Globalization
Imports VALRETIA.SolidEdge.Basic
Imports VALRETIA.Framework.Interfaces
Imports VALRETIA.Framework.Text
Imports log4net
Imports System.Reflection

Public Class SETransferElement
  Inherits VALRETIA.Framework.Interfaces.ITransferOptions.TransferElement

#Region "Declarations"
  ''' <summary>
  ''' Undefined covers unsupported document types and file-family assemblies; for those the
  ''' constructor skips the ID calculation entirely.
  ''' </summary>
  Public Enum eSEModelType
    Undefined
    Part
    Sheet
    Assembly
  End Enum
  Private _ModelType As eSEModelType
  ''' <summary>
  ''' Document of the wrapped occurrence; every property, custom property and material read goes
  ''' through it.
  ''' </summary>
  Private _ModelDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = Nothing
  Private _OccIElement As OccElementInfo = Nothing
  ''' <summary>
  ''' Full path is captured at construction only for recognised types and is empty otherwise, so
  ''' Filename and FileNameOnly then return empty strings.
  ''' </summary>
  Private _Fullname As String
  Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
#End Region

#Region "Constructor"
  ''' <summary>
  ''' Order matters here: the document and model type must be set before GetElementID, because ID
  ''' fields are read through the same readers that use _ModelDoc and ModelType. A Nothing
  ''' occurrence returns early and leaves the element undefined with no ID computed.
  ''' </summary>
  Public Sub New(ByVal OccElement As OccElementInfo, ByVal TOptions As VALRETIA.Framework.Interfaces.ITransferOptions, ByVal FormatProvider As System.Globalization.CultureInfo)
    MyBase.New()

    If OccElement Is Nothing Then Return
    _OccIElement = OccElement
    _ModelDoc = _OccIElement.NodeDocument
    _ModelType = eSEModelType.Undefined
    _Fullname = ""
    ' Only parts, sheet metal and non-family assemblies are recognised; anything else, including
    ' an assembly that fails the cast or is a file family, stays Undefined with an empty Fullname.
    Select Case _ModelDoc.Type
      Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument
        _ModelType = eSEModelType.Part
        _Fullname = _ModelDoc.FullName
      Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument
        _ModelType = eSEModelType.Sheet
        _Fullname = _ModelDoc.FullName
      Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument
        Dim asmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument = TryCast(_ModelDoc, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
        If asmDoc IsNot Nothing Then
          If Not asmDoc.IsFileFamilyByDocument Then
            _ModelType = eSEModelType.Assembly
            _Fullname = _ModelDoc.FullName

            ' Only a recognised assembly is flagged as having a bill of materials.
            HasBom = True
          End If
        End If
      Case Else
        _ModelType = eSEModelType.Undefined
        _Fullname = ""
    End Select
    If _ModelType <> eSEModelType.Undefined Then
      Try
        ' Get ID Elements
        GetElementID(TOptions, FormatProvider)

      Catch ex As Exception
        ' GetElementValue already catches reading errors itself, so this mainly reports the
        ' missing-ID-field exception from GetElementID; construction still completes.
        MsgBox(ex.Message, MsgBoxStyle.Critical)
      End Try
    End If
  End Sub
#End Region

  ''' <summary>
  ''' Shared by all instances; when set, every message goes through its localisation lookup and the
  ''' built-in default text is ignored.
  ''' </summary>
  Friend Shared Property Local As NLS
  ''' <summary>
  ''' Builds a message from a key and two placeholder arguments. Without Local, MessageDefault is
  ''' formatted directly: "Unknown field in {0}: {1}" with "FILE" and "size" gives "Unknown field in
  ''' FILE: size". A malformed default, such as one with an unclosed brace, falls back to the raw
  ''' text plus "???".
  ''' </summary>
  Friend Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String, ByVal P1 As String, ByVal p2 As String)
    If Local IsNot Nothing Then
      Return Local.GetNLString(MessageKey, 0, _
                               P1, p2)
    End If
    Dim Text As String
    Try
      Text = String.Format(MessageDefault, P1, p2)
    Catch ex As Exception
      Text = MessageDefault & "???"
    End Try
    Return Text
  End Function

#Region "Properties"
  Public ReadOnly Property ModelType() As eSEModelType
    Get
      Return _ModelType
    End Get
  End Property
  Public ReadOnly Property SEModelDoc() As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
    Get
      Return _ModelDoc
    End Get
  End Property
  Public ReadOnly Property Fullname() As String
    Get
      Return _Fullname
    End Get
  End Property
  ''' <summary>
  ''' For a Fullname of work\bracket.par this yields bracket.par, and FileNameOnly yields bracket.
  ''' </summary>
  Public ReadOnly Property Filename() As String
    Get
      Return IO.Path.GetFileName(_Fullname)
    End Get
  End Property
  Public ReadOnly Property FileNameOnly() As String
    Get
      Return IO.Path.GetFileNameWithoutExtension(_Fullname)
    End Get
  End Property
  Public ReadOnly Property ElementInfo() As OccElementInfo
    Get
      Return _OccIElement
    End Get
  End Property
  Private _ErrorText As String
  ''' <summary>
  ''' Holds the last reading error from GetElementValue or GetStructureValue; it is assigned only on
  ''' failure, so a later successful read leaves the previous message in place.
  ''' </summary>
  Public Property ErrorText() As String
    Get
      Return _ErrorText
    End Get
    Set(ByVal value As String)
      _ErrorText = value
    End Set
  End Property


#End Region
  ''' <summary>
  ''' Entry point for fields of the element itself, chosen by SourceElement without regard to case.
  ''' Any exception from the readers, including NotImplementedException for unknown field names, is
  ''' caught here and recorded in ErrorText rather than propagated. An unknown source element is
  ''' only logged and leaves FieldData untouched.
  ''' </summary>
  Public Sub GetElementValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByVal FieldData As ITransferOptions.TransferFieldData)
    Try
      Select Case Field.SourceElement.ToUpper
        Case "NODE"
          GetElementNodeValue(Field, FormatProvider, FieldData)
          Return
        Case "FILE"
          GetElementFileValue(Field, FormatProvider, FieldData)
          Return
        Case "PROP"
          GetElementPropValue(Field, FormatProvider, FieldData)
          Return
        Case "CPROP"
          GetElementCustomPropValue(Field, FormatProvider, FieldData)
          Return
        Case "MAT"
          ' Material data is read only for part and sheet-metal documents, so assemblies get an
          ' empty output instead of an error.
          If Me.ModelType = eSEModelType.Part Or Me.ModelType = eSEModelType.Sheet Then
            GetElementMaterialValue(Field, FormatProvider, FieldData)
          Else
            FieldData.OutValue = ""
          End If
          Return
        Case "CONSTANT", "CONST"
          ' For constants the target format string itself is the output value, with no formatting
          ' applied.
          FieldData.OutValue = Field.TargetFormat
          Return
        Case Else
          logger.Warn("Unknown source element: " & Field.SourceElement)

      End Select


    Catch ex As Exception
      ErrorText = GetLocalString("Parse.ReadingError", "Error reading {0}: {1}", Field.ToString, ex.Message)
      logger.Error(ErrorText)
    End Try
  End Sub

  ''' <summary>
  ''' Entry point for BOM-line fields of the child with ID SubOccID inside the assembly AsmOccInfo.
  ''' Plain BL aggregates over matching occurrences, and PARENT reads the assembly's own ID or
  ''' revision. The dotted forms BL.x and PARENT.x send an element reader to the child or parent
  ''' element.
  ''' </summary>
  Public Sub GetStructureValue(ByVal AsmOccInfo As OccInfo, ByVal SubOccID As String, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByVal FieldData As ITransferOptions.TransferFieldData)
    Try
      Select Case Field.SourceElement.ToUpper
        Case "BL"
          GetBomLineValueExpanded(AsmOccInfo, SubOccID, "BL", Field, FormatProvider, FieldData, Nothing)
          Return
        Case "PARENT"
          GetNodeInfoValue(AsmOccInfo, Field, FormatProvider, FieldData)
          Return
        Case "CONSTANT", "CONST"
          FieldData.OutValue = Field.TargetFormat
          Return
        Case Else
          If Field.SourceElement.ToUpper.StartsWith("BL.") Or Field.SourceElement.ToUpper.StartsWith("PARENT.") Then
            Dim myNode As SETransferElement = Nothing
            ' Takes the part after the first dot, so BL.PROP becomes PROP; the copied field
            ' carries this shorter source element so the reused element readers see a plain
            ' element field.
            Dim mySeNode As String = Field.SourceElement.Substring(Field.SourceElement.IndexOf("."c) + 1).ToUpper
            Dim myField As New ITransferOptions.TransferField(Field)
            myField.SourceElement = mySeNode
            Try
              If Field.SourceElement.ToUpper.StartsWith("BL") Then
                ' USER and OCC are occurrence-level values that are aggregated later, so they need
                ' no single child element. For the other forms the first direct child with a
                ' matching ID is used, while plain BL searches AllChildren instead.
                If Not mySeNode = "USER" And Not mySeNode = "OCC" Then
                  For Each soccInfo As OccInfo In AsmOccInfo.Children.Values
                    If soccInfo.OccElement.TransferElement.ID = SubOccID Then
                      myNode = soccInfo.OccElement.TransferElement
                      Exit For
                    End If
                  Next
                End If
              ElseIf Field.SourceElement.ToUpper.StartsWith("PARENT") Then
                myNode = AsmOccInfo.OccElement.TransferElement

              End If
            Catch ex As Exception
            End Try
            ' A failed lookup is swallowed and leaves myNode Nothing; PROP, CPROP and FILE then
            ' write nothing, and FieldData keeps whatever it held.
            Select Case mySeNode
              Case "PROP"
                If myNode IsNot Nothing Then myNode.GetElementPropValue(myField, FormatProvider, FieldData)
              Case "CPROP"
                If myNode IsNot Nothing Then myNode.GetElementCustomPropValue(myField, FormatProvider, FieldData)
              Case "FILE"
                If myNode IsNot Nothing Then myNode.GetElementFileValue(myField, FormatProvider, FieldData)
              Case "USER"
                GetBomLineValueExpanded(AsmOccInfo, SubOccID, "USER", Field, FormatProvider, FieldData, Nothing)
              Case "OCC"
                GetBomLineValueExpanded(AsmOccInfo, SubOccID, "OCC", myField, FormatProvider, FieldData, Nothing)
              Case Else
                logger.Warn("Unknown source element: " & Field.SourceElement)
            End Select
          Else
            logger.Warn("Unknown source element: " & Field.SourceElement)
          End If

      End Select
    Catch ex As Exception
      ErrorText = GetLocalString("Parse.ReadingError", "Error reading {0}: {1}", Field.ToString, ex.Message)
      logger.Error(ErrorText)
    End Try
  End Sub


  ''' <summary>
  ''' Reads identity values already computed for this element, while ishardware comes from the
  ''' occurrence info. Unknown names set OutValue to the source default and then throw, so the
  ''' caller's catch decides what is reported.
  ''' </summary>
  Friend Sub GetElementNodeValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
    Select Case Field.SourceNameString.ToLower
      Case "id", "elementid"
        FieldData.InValue = Me.ID
        FormatValue(FieldData, Field, FormatProvider)
      Case "revid", "rev"
        FieldData.InValue = Me.Rev
        FormatValue(FieldData, Field, FormatProvider)
      Case "ishardware"
        FieldData.InValue = ElementInfo.IsHardwarePart.ToString
        FormatValue(FieldData, Field, FormatProvider)
      Case Else
        logger.Warn("Unknown field in Element: " & Field.SourceNameString)
        FieldData.InValue = ""
        FieldData.OutValue = Field.SourceDefault
        Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "Element", Field.SourceNameString))
    End Select
  End Sub

  ''' <summary>
  ''' File values come from the path captured in the constructor, so they are empty for undefined
  ''' elements.
  ''' </summary>
  Friend Sub GetElementFileValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
    Select Case Field.SourceNameString.ToLower
      Case "name"
        FieldData.InValue = Filename
        FormatValue(FieldData, Field, FormatProvider)
      Case "fullname"
        FieldData.InValue = Fullname
        FormatValue(FieldData, Field, FormatProvider)
      Case "namewithoutextension"
        FieldData.InValue = Me.FileNameOnly
        FormatValue(FieldData, Field, FormatProvider)
      Case Else
        logger.Warn("Unknown field in FILE: " & Field.SourceNameString)
        FieldData.InValue = ""
        FieldData.OutValue = Field.SourceDefault
        Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "FILE", Field.SourceNameString))
    End Select
  End Sub

  Friend Sub GetElementPropValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
    Dim propId As SEModelParser.ValidPropertyIDs
    Dim myValue As String = ""
    Try
      ' The field name must match a ValidPropertyIDs member exactly, because Enum.Parse is called
      ' without ignoring case; a name that does not match lands in the catch and is reported as an
      ' unknown PROP field.
      propId = System.Enum.Parse(GetType(SEModelParser.ValidPropertyIDs), Field.SourceNameString)
      FieldData.InValue = SEProperties.GetDocPropertyByID(Me.SEModelDoc, propId, myValue)
      ' An empty or missing property falls back to the source default before formatting, so the
      ' default also passes through FormatValue.
      If String.IsNullOrEmpty(FieldData.InValue) Then
        FieldData.InValue = Field.SourceDefault
      End If
    Catch ex As Exception
      logger.Warn("Unknown field in PROP: " & Field.SourceNameString)
      FieldData.InValue = ""
      Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "PROP", Field.SourceNameString))
    End Try
    FormatValue(FieldData, Field, FormatProvider)
  End Sub

  ''' <summary>
  ''' Uses the first configured ID field for ID and the optional second one for Rev. With no ID
  ''' fields at all it throws, and the constructor catches and shows that exception. The same
  ''' FieldData object is reused for both reads.
  ''' </summary>
  Private Sub GetElementID(ByVal TrOptions As TransferOptions, ByVal FormatProvider As CultureInfo)

    Dim FieldData As ITransferOptions.TransferFieldData = Nothing
    FieldData = New ITransferOptions.TransferFieldData
    If TrOptions.IDFields.Count > 0 Then
      GetElementValue(TrOptions.IDFields(0), FormatProvider, FieldData)
      Me.ID = FieldData.OutValue
    Else
      Throw New NotImplementedException(GetLocalString("Parse.IdUndefined", "No ID value found", "", ""))
    End If
    If TrOptions.IDFields.Count > 1 Then
      GetElementValue(TrOptions.IDFields(1), FormatProvider, FieldData)
      Me.Rev = FieldData.OutValue
    Else
      Me.Rev = ""
    End If
  End Sub

  Private Sub GetElementCustomPropValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
    Try
      FieldData.InValue = SEProperties.GetDocCustomProperty(Me.SEModelDoc, Field.SourceNameString)

      ' An empty value is replaced by the default only when the property is absent, so a custom
      ' property that exists but is empty stays empty.
      If FieldData.InValue = "" AndAlso Not SEProperties.TestDocCustomPropertyExists(Me.SEModelDoc, Field.SourceNameString) Then
        logger.DebugFormat("Property {0} in Custom properties not defined", Field.SourceNameString)
        FieldData.InValue = Field.SourceDefault
      End If
    Catch ex As Exception
      ' Errors here are logged but not rethrown, unlike in the other readers, so the formatting
      ' below still runs.
      logger.Warn("Unknown field in CPROP: " & Field.SourceNameString)
      FieldData.InValue = ""
      FieldData.OutValue = Field.SourceDefault
    End Try
    FormatValue(FieldData, Field, FormatProvider)
  End Sub

  Private Sub GetElementMaterialValue(ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
    Dim myMatTable As SolidEdgeFramework_VALRETIA.MatTable = Nothing
    Dim myGage As String = ""
    ' Both values start empty, so any case that does not assign them, such as thickness on a
    ' non-sheet document, outputs an empty string.
    FieldData.InValue = ""
    FieldData.OutValue = ""

    Select Case Field.SourceNameString.ToLower
      Case "name"
        Dim myRtn As Object = Nothing
        ' The material name is read as a global parameter of the document, and the returned object
        ' is converted with ToString.
        Me._ModelDoc.GetGlobalParameter(SolidEdgePart_VALRETIA.PartGlobalConstants.igMaterialName, myRtn)

        FieldData.InValue = myRtn.ToString
        FormatValue(FieldData, Field, FormatProvider)

      Case "smplate"
        If Me._ModelType = eSEModelType.Sheet Then
          Try
            ' The gage name comes from the material table reached through the document's parent.
            myMatTable = Me._ModelDoc.Parent.GetMaterialTable()
            myMatTable.GetCurrentGageName(Me._ModelDoc, myGage)
            FieldData.InValue = myGage
          Catch ex As Exception
            ToolBase.ReleaseCOM(myMatTable)
          End Try
        End If
        FormatValue(FieldData, Field, FormatProvider)
      Case "thickness"
        If Me._ModelType = eSEModelType.Sheet Then
          Dim myRtn As Object = Nothing
          Me._ModelDoc.GetGlobalParameter(SolidEdgePart_VALRETIA.SheetMetalGlobalConstants.igSheetThickness, myRtn)
          ' Only a Double result is written, and any other return leaves the output empty. A
          ' thickness of 0.0015 becomes 1.5 and, with no target format, prints as "1.5" under the
          ' #.# pattern.
          If TypeOf myRtn Is Double Then
            ' SolidEdge Wert in m, Ausgabe in mm
            FormatValue(myRtn * 1000, FieldData, Field, FormatProvider)
          End If
        End If
      Case Else
        logger.Warn("Unknown field in MAT: " & Field.SourceNameString)
        FieldData.InValue = ""
        FieldData.OutValue = Field.SourceDefault

        Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "MAT", Field.SourceNameString))

    End Select
  End Sub

  ''' <summary>
  ''' Accumulates values from several BOM-line occurrences into one result according to the value
  ''' type: strings are collected uniquely, doubles are summed and booleans are combined starting
  ''' from a default. DefaultValue and ValueType must be set before values are added, because the
  ''' type decides how AddValue reads its input.
  ''' </summary>
  Friend Class TransferFieldDataEx

    Public Sub New()
      Me.Delimiter = ","
    End Sub

    Private _ValueType As String = "string"

    ''' <summary>
    ''' Numeric overload used for quantities; it adds to the sum whatever ValueType is, starting
    ''' from zero when nothing has been added yet.
    ''' </summary>
    Friend Sub AddValue(ByVal value As Double)
      _Sum = _Sum.GetValueOrDefault + value
    End Sub

    Friend Sub AddValue(ByVal value As String)
      Dim myDoubleValue As Double

      Select Case ValueType.ToLower
        Case "string"
          ' Each string is kept once in a sorted list, so adding B, A, B gives A,B with the
          ' default comma delimiter.
          If Not _UniqueValueList.ContainsKey(value) Then _UniqueValueList.Add(value, value)
        Case "double"
          ' Text that does not parse with FormatProvider is skipped rather than counted as zero.
          If (Double.TryParse(value, NumberStyles.Float, FormatProvider, myDoubleValue)) Then
            _Sum = _Sum.GetValueOrDefault + myDoubleValue
          End If
        Case "bool"
          ' The first boolean value seeds the result from DefaultValue, which is converted by the
          ' usual Boolean string rules.
          If Not _Logical.HasValue Then
            _Logical = DefaultValue
          End If
          ' With a default of true the values combine like AND, so any false occurrence gives
          ' False. With a default of false they combine like OR, so any true occurrence gives
          ' True; for example, a false default with inputs False, True, False ends as True.
          If (DefaultValue.ToLower = "true") Then
            _Logical = If(CBool(value), _Logical, False)
          Else
            _Logical = If(CBool(value), True, _Logical)
          End If
        Case Else
      End Select
    End Sub

    ''' <summary>
    ''' Restores the defaults. _Sum is set to the double default, so ResultValue afterwards reports
    ''' that default through the HasValue branch.
    ''' </summary>
    Friend Sub ResetValue()
      _UniqueValueList.Clear()
      _Logical = _LogicalDefault
      _Sum = _DoubleDefault
    End Sub

    Friend Property Delimiter As String
    Friend Property NumberFormat As String = ""
    Friend Property FormatProvider As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>
    ''' Setting the type reapplies the current default under the new type, and setting the default
    ''' checks it again under the current type. A default of "5" therefore ends as 5 for a double
    ''' field in either order.
    ''' </summary>
    Friend Property ValueType As String
      Get
        Return _ValueType
      End Get
      Set(ByVal value As String)
        DefaultValueAndType(value, _DefaultValue)
      End Set
    End Property
    Private _DefaultValue As String = ""
    Friend Property DefaultValue As String
      Get
        Return _DefaultValue
      End Get
      Set(ByVal value As String)
        DefaultValueAndType(_ValueType, value)
      End Set
    End Property
    Private _UniqueValueList As New SortedList(Of String, String)
    Private _Sum As Double?
    Private _DoubleDefault As Double = 0
    Private _Logical As Boolean?
    Private _LogicalDefault As Boolean = False

    ''' <summary>
    ''' Builds the final text: the joined unique strings, or the default when none were added; the
    ''' sum formatted with NumberFormat and FormatProvider; or the combined boolean as True or
    ''' False.
    ''' </summary>
    Friend ReadOnly Property ResultValue() As String
      Get
        Dim myDelimiter As String = ""
        Select Case ValueType.ToLower
          Case "string"
            Dim myResult As String = ""
            Dim myValue As String

            For Each myValue In _UniqueValueList.Values
              myResult &= myDelimiter & myValue
              myDelimiter = Delimiter
            Next
            If _UniqueValueList.Count <= 0 Then
              myResult = _DefaultValue
            End If

            Return myResult
          Case "double"
            If _Sum.HasValue Then
              ' Quantities 2 and 3 sum to 5; with NumberFormat "0.00" and the invariant culture
              ' this returns "5.00", and an empty NumberFormat gives the general form "5".
              Return _Sum.Value.ToString(NumberFormat, FormatProvider)
            Else
              Return _DoubleDefault.ToString(NumberFormat, FormatProvider)
            End If
          Case "bool"
            If _Logical.HasValue Then
              Return _Logical.ToString
            Else
              Return _LogicalDefault
            End If
          Case Else
        End Select
        Return ""
      End Get
    End Property

    ''' <summary>
    ''' Checks a default against a type. Double defaults are parsed with the current culture and
    ''' fall back to 0, bool defaults fall back to false, and an unknown type is treated as String.
    ''' </summary>
    Private Sub DefaultValueAndType(ByVal VType As String, ByVal DefaultV As String)
      Select Case VType.ToLower
        Case "string"
          _ValueType = VType
          _DefaultValue = If(DefaultV, "")
        Case "double"
          Dim myDoubleValue As Double = 0.0
          _ValueType = VType
          If (Double.TryParse(DefaultV, myDoubleValue)) Then
            _DoubleDefault = myDoubleValue
            _DefaultValue = _DoubleDefault.ToString
          Else
            _DoubleDefault = 0.0
            _DefaultValue = "0"
          End If
        Case "bool"
          Dim myBool As Boolean = False
          _ValueType = VType
          If (System.Boolean.TryParse(DefaultV, myBool)) Then
            _LogicalDefault = myBool
            _DefaultValue = _LogicalDefault.ToString
          Else
            _LogicalDefault = False
            _DefaultValue = "false"
          End If
        Case Else
          _ValueType = "String"
          _DefaultValue = If(DefaultV, "")
      End Select
    End Sub
  End Class

  ''' <summary>
  ''' Collects the requested value from every occurrence in the whole subtree whose element ID
  ''' equals BLOccID, so a component used several times contributes once per occurrence; for
  ''' example, occurrences with quantities 1 and 2 produce 3. The accumulated result replaces
  ''' FieldData.OutValue, and when nothing matches, the accumulator's default is written.
  ''' </summary>
  Private Sub GetBomLineValueExpanded(ByVal AsmInfo As OccInfo, ByVal BLOccID As String, ByVal SourceElement As String, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByVal FieldData As ITransferOptions.TransferFieldData, ByVal Filter As List(Of ITransferOptions.TransferField))
    Dim MyFieldData As New TransferFieldDataEx

    MyFieldData.DefaultValue = Field.SourceDefault
    ' The target format also serves as the numeric format for summed values.
    MyFieldData.NumberFormat = Field.TargetFormat
    MyFieldData.FormatProvider = FormatProvider

    For Each ChildOccInfo As OccInfo In AsmInfo.AllChildren.Values
      If ChildOccInfo.OccElement.TransferElement.ID = BLOccID Then
        Select Case SourceElement
          Case "BL"
            GetBomLineBomValue(ChildOccInfo, Field, FormatProvider, MyFieldData)
          Case "OCC"
            GetBomLineOccValue(ChildOccInfo, Field, FormatProvider, MyFieldData)
          Case "USER"
            GetBomLineUserValue(ChildOccInfo, Field, FormatProvider, MyFieldData)
          Case Else
            logger.Warn("Unknown source element: " & Field.SourceElement)
        End Select
      End If
    Next

    FieldData.OutValue = MyFieldData.ResultValue

  End Sub

  ''' <summary>
  ''' Adds the contribution of one occurrence. Quantity switches the accumulator to double, while
  ''' unit, ID and revision are formatted first and then collected as unique strings.
  ''' </summary>
  Private Sub GetBomLineBomValue(ByVal o As OccInfo, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByVal MyFieldData As TransferFieldDataEx)
    Select Case Field.SourceNameString.ToLower
      Case "quantity"
        MyFieldData.ValueType = "double"
        MyFieldData.AddValue(o.QuantityValue)

      Case "unitofmeasure", "unit", "uom"
        MyFieldData.AddValue(FormatValue(o.QuantityDescription.Trim, Field, FormatProvider))

      Case "id", "elementid"
        Dim myNode As SETransferElement = o.OccElement.TransferElement
        MyFieldData.AddValue(FormatValue(myNode.ID, Field, FormatProvider))
      Case "revid", "rev"
        Dim myNode As SETransferElement = o.OccElement.TransferElement
        MyFieldData.AddValue(FormatValue(myNode.Rev, Field, FormatProvider))
      Case "elementtype"
        MyFieldData.ValueType = "string"
        MyFieldData.DefaultValue = Field.SourceDefault
        ' A non-welded assembly, or an element with none of these flags, adds nothing, so the
        ' field falls back to its default.
        If o.OccElement.IsAssembly Then
          If o.OccElement.IsWeldAssembly Then
            MyFieldData.AddValue("Weldment")
          End If
        Else
          If o.OccElement.IsPipeFittingElement Then
            MyFieldData.AddValue("PipeFitting")
          ElseIf o.OccElement.IsPipeSegmentElement Then
            MyFieldData.AddValue("PipeElement")
          ElseIf o.OccElement.IsStructuralFrameElement Then
            MyFieldData.AddValue("FrameElement")

          ElseIf o.OccElement.IsTubeElement Then
            MyFieldData.AddValue("Tube")
          End If
        End If
      Case "ishardware"
        MyFieldData.ValueType = "bool"
        MyFieldData.DefaultValue = Field.SourceDefault
        MyFieldData.AddValue(o.OccElement.IsHardwarePart.ToString)

      Case Else
        logger.Warn("Unknown field in BL: " & Field.SourceNameString)
        ' The accumulator is reset before the throw; the exception passes through
        ' GetBomLineValueExpanded to GetStructureValue, which records it, and FieldData.OutValue
        ' is not written in that case.
        MyFieldData.ResetValue()
        Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "BL", Field.SourceNameString))
    End Select
  End Sub

  Private Sub GetBomLineOccValue(ByVal o As OccInfo, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByVal MyFieldData As TransferFieldDataEx)
    ' Occurrence flags are combined as booleans, and the field's source default chooses AND or OR
    ' behaviour across occurrences.
    MyFieldData.ValueType = "bool"
    MyFieldData.DefaultValue = Field.SourceDefault
    Select Case Field.SourceNameString.ToLower
      Case "includeinbom"
        MyFieldData.AddValue(o.IncludeInBom.ToString)

      Case "showhigherlevel"
        MyFieldData.AddValue(o.ShowHigherLevel.ToString)

      Case "draftshowasreference"
        MyFieldData.AddValue(o.DraftShowAsReference.ToString)

      Case "draftshowinviews"
        MyFieldData.AddValue(o.DraftShowInViews.ToString)

      Case "includeinphysical"
        MyFieldData.AddValue(o.IncludeInPhysical.ToString)

      Case "includeininterference"
        MyFieldData.AddValue(o.IncludeInInterference.ToString)

      Case "isselectable"
        MyFieldData.AddValue(o.IsSelectable.ToString)

      Case Else
        logger.Warn("Unknown field in BL.OCC: " & Field.SourceNameString)
        MyFieldData.ResetValue()
        Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "BL.OCC", Field.SourceNameString))
    End Select
  End Sub

  Private Sub GetBomLineUserValue(ByVal o As OccInfo, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByVal MyFieldData As TransferFieldDataEx)
    ' The value type comes from the field definition, and occurrences without the named user value
    ' contribute nothing.
    MyFieldData.ValueType = Field.SourceType
    If o.UserOccValues.ContainsKey(Field.SourceNameString) Then
      MyFieldData.AddValue(o.UserOccValues(Field.SourceNameString))
    End If
  End Sub

  ''' <summary>
  ''' Reads the ID or revision of the parent assembly element; unknown names clear both values and
  ''' throw.
  ''' </summary>
  Private Sub GetNodeInfoValue(ByVal NodeInfo As OccInfo, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo, ByRef FieldData As ITransferOptions.TransferFieldData)
    Dim myNode As SETransferElement = NodeInfo.OccElement.TransferElement
    Select Case Field.SourceNameString.ToLower
      Case "id", "elementid"
        FieldData.InValue = myNode.ID
        FormatValue(FieldData, Field, FormatProvider)
      Case "revid", "rev"
        FieldData.InValue = myNode.Rev
        FormatValue(FieldData, Field, FormatProvider)
      Case Else
        logger.Warn("Unknown field in Element: " & Field.SourceNameString)
        FieldData.InValue = ""
        FieldData.OutValue = ""
        Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "Element", Field.SourceNameString))
    End Select
  End Sub

  ''' <summary>
  ''' Converts a raw value to output text according to the field's source type, using TargetFormat
  ''' as a pattern where it applies; Nothing is treated as empty. A failed double or date conversion
  ''' returns the source default instead of throwing, while an unknown source type throws.
  ''' </summary>
  Private Function FormatValue(ByVal InValue As String, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo) As String
    Dim Result As String
    Dim DoubleValue As Double
    Dim DateValue As DateTime
    Dim myBoolString As String
    If InValue Is Nothing Then InValue = ""
    Select Case Field.SourceType.ToLower
      Case "", "string"
        If InValue IsNot Nothing Then
          If Field.TargetFormat = "" Then
            Return InValue
          Else
            ' TargetFormat is a composite format here, so "X-{0}" with "42" gives "X-42".
            Return String.Format(Field.TargetFormat, InValue)
          End If
        Else
          Return Field.SourceDefault
        End If
      Case "double"
        Try
          DoubleValue = Double.Parse(InValue, FormatProvider)
          If Field.TargetFormat = "" Then
            ' Without a target format, "#.#" keeps at most one decimal, so 2.345 gives "2.3", 4
            ' gives "4" and 0 gives an empty string.
            Result = DoubleValue.ToString("#.#", FormatProvider)
          Else
            Result = DoubleValue.ToString(Field.TargetFormat, FormatProvider)
          End If
        Catch ex As Exception
          Result = Field.SourceDefault
        End Try
      Case "date"
        Try
          ' Parsing uses the current culture while output uses FormatProvider; the default pattern
          ' yields eight digits of year, month and day.
          DateValue = DateTime.Parse(InValue)
          If Field.TargetFormat = "" Then
            Result = DateValue.ToString("yyyyMMdd", FormatProvider)
          Else
            Result = DateValue.ToString(Field.TargetFormat, FormatProvider)
          End If
        Catch ex As Exception
          Result = Field.SourceDefault
        End Try
      Case "uom"
        ' For units of measure an empty value falls back to TargetFormat, which acts as the
        ' default unit.
        If InValue = "" Then
          Return Field.TargetFormat
        Else
          Return InValue
        End If
      Case "translate"
        ' Without a translation table the result is empty; a value missing from the table passes
        ' through unchanged.
        If Field.Translator Is Nothing Then Return ""
        If Field.Translator.ContainsKey(InValue) Then
          Return Field.Translator.Item(InValue)
        Else
          Return InValue
        End If
      Case "bool", "boolean"
        myBoolString = InValue.ToLower
        ' Recognises English and German yes/no words as well as 0 and 1, ignoring case; anything
        ' else returns the source default.
        If myBoolString = "0" Or myBoolString = "false" Or myBoolString = "nein" Or myBoolString = "no" Then
          Return "False"
        ElseIf myBoolString = "1" Or myBoolString = "true" Or myBoolString = "ja" Or myBoolString = "yes" Then
          Return "True"
        Else
          Return Field.SourceDefault
        End If
      Case Else
        logger.Warn("Unknown value type: " & Field.SourceType)
        Throw New NotImplementedException(GetLocalString("Parse.UnkownFormat", "Unknown Format in {0}: {1}", Field.Name, Field.SourceType))
    End Select
    Return Result
  End Function

  ''' <summary>
  ''' Writes the formatted InValue into OutValue; the readers call this after setting InValue.
  ''' </summary>
  Private Sub FormatValue(ByVal FieldData As ITransferOptions.TransferFieldData, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo)
    With FieldData
      .OutValue = FormatValue(.InValue, Field, FormatProvider)
    End With
  End Sub
  ''' <summary>
  ''' Numeric overload that skips parsing and formats the Double directly, with the same #.#
  ''' fallback as the double source type.
  ''' </summary>
  Private Sub FormatValue(ByVal Value As Double, ByVal FieldData As ITransferOptions.TransferFieldData, ByVal Field As ITransferOptions.TransferField, ByVal FormatProvider As CultureInfo)
    With FieldData
      If Field.TargetFormat = "" Then
        .OutValue = Value.ToString("#.#", FormatProvider)
      Else
        .OutValue = Value.ToString(Field.TargetFormat, FormatProvider)
      End If
    End With
  End Sub
End Class
