' Turns a model document into transfer elements keyed by ID and supplies the field values that the
' transfer framework asks for. The constructor sorts the configured element and structure fields
' into groups by their source element name. ReadInputItems registers the top element; for an
' assembly it also walks the occurrence tree with SEAsmTree and makes one SETransferElement per
' parsed file. ReadInputNodeValuesForItem and ReadInputBomValuesForItem then read values for one
' element, or one row per child occurrence. The BOM read uses the tree parser created in
' ReadInputItems, so it must run after it. Errors collect in ErrText, and in most places the first
' message is kept.
Imports log4net
Imports VALRETIA.Framework.Interfaces

Public Class SEModelParser
    Implements ITransferInputParser


    ''' <summary>
    ''' Set in InitClass by casting the constructor argument to TransferOptions; its ElementFields
    ''' and StructureFields drive every value read.
    ''' </summary>
    Private _TrOptions As TransferOptions = Nothing
    'Topmost element to start with
    Private _TopElement As SETransferElement

    'Map of SE file name to SETransferElement, duplicate will be excluded!
    Private _NodeElements As Dictionary(Of String, ITransferOptions.TransferElement)
    'List of invalid SETransferElements for node values
    Private _FailedNodeElements As List(Of SETransferElement)

    'Assembly tree parser to read all values from component documents
    Private _AsmParser As SEAsmTree
    ''' <summary>
    ''' Holds the member names of ValidPropertyIDs as strings, such as "Category" and "Manager".
    ''' </summary>
    Private _AllowedProperties As String() = [Enum].GetNames(GetType(ValidPropertyIDs))
    ''' <summary>
    ''' The field groups are filled once in InitClass by source element name; the Do* properties
    ''' only test whether a group is non-empty.
    ''' </summary>
    Private _PropertyFields As List(Of ITransferOptions.TransferField)
    Private _MaterialFields As List(Of ITransferOptions.TransferField)
    Private _FileFields As List(Of ITransferOptions.TransferField)
    Private _BOMLineFields As List(Of ITransferOptions.TransferField)
    Private _BOMLineExtraFields As List(Of ITransferOptions.TransferField)
    Private _BOMParentFields As List(Of ITransferOptions.TransferField)
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    'Mapping the associated Source element names
    Private _SrcNodeElements As String() = New String() {"FILE", "PROP", "CPROP", "MAT", "NODE", "CONSTANT", "CONST"}
    ''' <summary>
    ''' InitClass picks these entries by index, so changing their order changes how fields are
    ''' grouped: index 5 "BL.OCC" and index 6 "BL.USER" become extra BOM fields, while 7 to 9 become
    ''' parent fields.
    ''' </summary>
    Private _SrcBOMElements As String() = New String() {"BL", "PARENT", "BL.FILE", "BL.PROP", "BL.CPROP",
                                                        "BL.OCC", "BL.USER",
                                                        "PARENT.FILE", "PARENT.PROP", "PARENT.CPROP", "CONSTANT", "CONST"}
    ''' <summary>
    ''' Passed to TransferOptions.InitLists as the allowed type names.
    ''' </summary>
    Private _SrcTypes As String() = New String() {"STRING", "DOUBLE", "DATE", "UOM", "TRANSLATE", "BOOL"}

    'Collection of uniquely used Assemblies including toplevel-Element, each available ones in AsmStruct parser
    Private _UniqueAsmElementList As List(Of ITransferOptions.TransferElement)

    ''' <summary>
    ''' The numbers are not contiguous and not in declaration order: Status = 4 comes after 8, and
    ''' 3, 6 and 18 have no member.
    ''' </summary>
    Public Enum ValidPropertyIDs
        'SummaryInformation/ExtendedSummaryInfo
        Category = 0
        Manager = 1
        Company = 2
        UserName = 5
        DocumentID = 7
        Hardware = 8
        Status = 4
        Material = 9
        DocumentNumber = 10
        Revision = 11
        ProjectName = 12
        Title = 13
        Subject = 14
        Author = 15
        Keywords = 16
        Comments = 17
        LastAutor = 19
        CreationDate = 20
    End Enum

    'Max level for SqlCommand "REPLACE"
    Private _BomLevelMax As Integer
    ''' <summary>
    ''' InitClass sets this to the invariant culture unless a caller replaces it; it is passed to
    ''' every value read.
    ''' </summary>
    Private _FormatProvider As Globalization.CultureInfo

    'Indicate an error during processing
    Private _ErrText As String

    ''' <summary>
    ''' Handed to the tree parser as SkipBomExclusions before traversal, so it must be set before
    ''' ReadInputItems.
    ''' </summary>
    Private _SkipNotToBOMElements As Boolean = False
    Public Property SkipNotToBOMElements() As Boolean
        Get
            Return _SkipNotToBOMElements
        End Get
        Set(ByVal value As Boolean)
            _SkipNotToBOMElements = value
        End Set
    End Property

    ''' <summary>
    ''' A shared property backed by SETransferElement.Local, so setting it changes localization for
    ''' every parser and element in the process.
    ''' </summary>
    Friend Shared Property Locals() As VALRETIA.Framework.Text.NLS
        Get
            Return SETransferElement.Local
        End Get
        Set(ByVal value As VALRETIA.Framework.Text.NLS)
            SETransferElement.Local = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the localized text when a language object is set, otherwise the default; the message
    ''' number output is discarded.
    ''' </summary>
    Friend Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String) As Object
        Dim sMsgNo As Integer
        If Not SETransferElement.Local Is Nothing Then
            Return Locals.GetNLString(MessageKey, sMsgNo)
        End If
        Return MessageDefault
    End Function

    ''' <summary>
    ''' Without localization, P1 and P2 are formatted into the default. If the default has a
    ''' placeholder above {1}, the FormatException is caught and the raw default gets "???"
    ''' appended, e.g. "ID {0} in {1} is already used in {2}" given two values.
    ''' </summary>
    Friend Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String,
                                   ByVal P1 As String, ByVal P2 As String) As Object
        Dim sMsgNo As Integer
        If Not SETransferElement.Local Is Nothing Then
            Return Locals.GetNLString(MessageKey, sMsgNo, P1, P2)
        End If
        Try
            GetLocalString = String.Format(MessageDefault, P1, P2)
        Catch ex As Exception
            GetLocalString = MessageDefault & "???"
        End Try
    End Function

    ''' <summary>
    ''' Same as the two-value overload with a third placeholder value.
    ''' </summary>
    Friend Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String,
                                   ByVal P1 As String, ByVal P2 As String, ByVal P3 As String) As Object
        Dim sMsgNo As Integer
        If Not SETransferElement.Local Is Nothing Then
            Return Locals.GetNLString(MessageKey, sMsgNo, P1, P2, P3)
        End If
        Try
            GetLocalString = String.Format(MessageDefault, P1, P2, P3)
        Catch ex As Exception
            GetLocalString = MessageDefault & "???"
        End Try
    End Function

#Region "Interface ITransferInputParser"
    Public ReadOnly Property TConfig() As ITransferOptions Implements ITransferInputParser.TConfig
        Get
            Return _TrOptions
        End Get
    End Property

    ''' <summary>
    ''' The setter casts to SETransferElement, so another TransferElement implementation throws
    ''' InvalidCastException.
    ''' </summary>
    Public Property TopElement() As ITransferOptions.TransferElement Implements ITransferInputParser.TopElement
        Get
            Return _TopElement
        End Get
        Set(ByVal value As ITransferOptions.TransferElement)
            _TopElement = CType(value, SETransferElement)
        End Set
    End Property

    ''' <summary>
    ''' Each get returns a new list copied from the dictionary values, so changes to it do not reach
    ''' the parser; setting it always throws.
    ''' </summary>
    Public Property ElementList() As List(Of ITransferOptions.TransferElement) Implements ITransferInputParser.ElementList
        Get
            Return New List(Of ITransferOptions.TransferElement) _
                (_NodeElements.Values)
        End Get
        Set(ByVal value As List(Of ITransferOptions.TransferElement))
            Throw New NotImplementedException("no write to Element list")
        End Set
    End Property

    Public Property UniqueAsmElementList() As List(Of ITransferOptions.TransferElement) Implements ITransferInputParser.UniqueAsmElementList
        Get
            Return _UniqueAsmElementList
        End Get
        Set(ByVal value As List(Of ITransferOptions.TransferElement))
            _UniqueAsmElementList = value
        End Set
    End Property

    ''' <summary>
    ''' Read only in practice: the setter ignores the value.
    ''' </summary>
    Public Property NodeCount() As Integer Implements ITransferInputParser.NodeCount
        Get
            Return _NodeElements.Count
        End Get
        Set(ByVal value As Integer)
            'Read only
        End Set
    End Property

    ''' <summary>
    ''' InitClass starts this at -1.
    ''' </summary>
    Public Property BomLevelMax() As Integer Implements ITransferInputParser.BomLevelMax
        Get
            Return _BomLevelMax
        End Get
        Set(ByVal value As Integer)
            _BomLevelMax = value
        End Set
    End Property

    Public Property FormatProvider() As Globalization.CultureInfo Implements ITransferInputParser.FormatProvider
        Get
            Return _FormatProvider
        End Get
        Set(ByVal value As Globalization.CultureInfo)
            _FormatProvider = value
        End Set
    End Property

    Public Property ErrText() As String Implements ITransferInputParser.ErrText
        Get
            Return _ErrText
        End Get
        Set(ByVal value As String)
            _ErrText = value
        End Set
    End Property

    Public ReadOnly Property DoPropertyValues() As Boolean Implements ITransferInputParser.DoPropertyValues
        Get
            Return _PropertyFields.Count > 0
        End Get
    End Property

    Public ReadOnly Property DoMaterialValues() As Boolean Implements ITransferInputParser.DoMaterialValues
        Get
            Return _MaterialFields.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Counts only BL line fields; parent-only structure fields leave this False.
    ''' </summary>
    Public ReadOnly Property DoBomValues() As Boolean Implements ITransferInputParser.DoBomValues
        Get
            Return _BOMLineFields.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Also decides whether occurrence user properties are collected during assembly traversal.
    ''' </summary>
    Public ReadOnly Property DoBomExtraValues() As Boolean Implements ITransferInputParser.DoBomExtraValues
        Get
            Return _BOMLineExtraFields.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Init this SE parser class with Preferences and Attribute definitions
    ''' </summary>
    ''' <param name="TOptions"></param>
    ''' <remarks></remarks>
    Sub New(ByVal TOptions As ITransferOptions)
        ' All state is reset and fields are classified here, so the Do* properties are valid
        ' straight after construction.
        InitClass(TOptions)
    End Sub

    ''' <summary>
    ''' Read values from SE Part documents using FileInfo Class
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Uses FileInfo with parent FileInfos to get data for parent child properties</remarks>
    Public Function ReadInputItems() As Boolean Implements ITransferInputParser.ReadInputItems
        ' Errors set this flag instead of stopping, so later steps still run and the method
        ' returns False at the end.
        Dim IError As Boolean = False

        Try
            'The top node is already read in this Class, but must be added to the list
            If Not _TopElement Is Nothing Then
                ' The top element goes in first, so files found later in the tree are checked for
                ' duplicates against it.
                If CheckElement(_TopElement) = True Then
                    _NodeElements.Add(TopElement.ID, TopElement)
                Else
                    ErrText = CType(TopElement, SETransferElement).ErrorText
                    IError = True
                End If
            Else
                ErrText = CStr(GetLocalString("Parse.ParserNoTopElement", "No top occurrence found"))
                IError = True
            End If

            ' If no top element was set, this line throws; the catch keeps the "No top occurrence
            ' found" text set just above because ErrText is no longer empty.
            If _TopElement.ModelType = SETransferElement.eSEModelType.Assembly Then
                'Use an assembly structure tree file parser instead of simple GetLoadedDocuments
                _AsmParser = New SEAsmTree
                ' These settings must be made before TraverseOccurrenceTree; two of them are set
                ' on the OccElementInfo and OccInfo types, not on this parser instance.
                _AsmParser.SEVersion = New Version(VALRETIATool.SEApplication.Version)
                OccElementInfo.GetOccDocuments = True
                OccInfo.DoOccUserProperties = DoBomExtraValues
                _AsmParser.UniqueAssembliesTopDown = True
                _AsmParser.FollowOccurrences = True
                _AsmParser.VisitEachNode = True
                If SkipNotToBOMElements = True Then
                    'Log Info message
                    logger.Info("Preference: Skip elements with ""Reports/Parts List"" = No")
                End If
                _AsmParser.SkipBomExclusions = SkipNotToBOMElements

                'Travers the tree of all occurrences at all levels
                'the topmost is already defined
                _AsmParser.TraverseOccurrenceTree(CType(_TopElement.SEModelDoc, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
                'Only check the parsed files
                For Each sFileInfo As OccElementInfo In _AsmParser.FileInfos.Values
                    ' Each invalid file overwrites ErrText, so only the last one is reported
                    ' there, while all of them are logged.
                    If sFileInfo.IsValid = False Then
                        IError = True
                        ErrText = sFileInfo.OccFullFileName & vbNewLine & sFileInfo.OccError
                        'this is bound to the SEAsmtree, count toplevel 
                        logger.ErrorFormat("Level: {0} : {1}, Error: {2} ", sFileInfo.AsmLevelFirstFound.ToString, sFileInfo.OccFullFileName, sFileInfo.OccError)
                    End If
                Next

                For Each sOccInfo As OccInfo In _AsmParser.UniqueAsmNodes
                    For Each sOccChild As OccInfo In sOccInfo.AllChildren.Values
                        Dim ChildHeader As String = CStr(IIf(sOccChild.IncludeInBom, ", BOM", ""))
                        If sOccChild.QuantityDescription = "" Then
                        End If
                    Next
                Next

                'traverse the structure to build a TransferElement based on the sub-assembly documents
                Dim IAsmError As Boolean = False
                ' One SETransferElement is built per parsed file. Files whose element has an empty
                ' or duplicate ID mark the assembly as failed but do not stop the loop.
                For Each sFileInfo As OccElementInfo In _AsmParser.FileInfos.Values
                    'For nested Assemblies the TransferElement is available, no need to check for all entries
                    'use them as assembly transferElement also
                    Dim sNode As New SETransferElement(sFileInfo, TConfig, FormatProvider)
                    If CheckElement(sNode) = True Then
                        'SE Part documents must have a unique UID
                        If Not IsDuplicateElement(sNode, _NodeElements) Then
                            ' A file whose ID and full name are already stored, such as the top
                            ' assembly, is not added again. Its FileInfo is then linked to the
                            ' stored element, so matching files share one element.
                            If _NodeElements.ContainsKey(sNode.ID) = False Then
                                'For this TransferOption instance collect everything including toplevel Asm
                                _NodeElements.Add(sNode.ID, sNode)
                            End If
                            'Any unit  SETransferElement can be used as info holder for shared parent-child data
                            sFileInfo.TransferElement = CType(_NodeElements(sNode.ID), SETransferElement)
                        Else
                            IAsmError = True
                        End If
                    Else
                        IAsmError = True
                    End If
                Next
                ' Replaces any earlier ErrText with a header followed by every failed node's text,
                ' including a top element rejected by CheckElement.
                If IAsmError = True Then
                    ErrText = CStr(GetLocalString("Parse.InvalidElementsFound", "Found documents with invalid ID."))
                    For Each sNode As SETransferElement In _FailedNodeElements
                        ErrText = ErrText & vbNewLine & " * " & sNode.ErrorText
                    Next
                    IError = True
                Else
                    'Find a unique identifier for the occurrences compare the two fields with the ID of each occurrence and
                    'find the transferelement to which it belongs. 
                    'Select the first occurrence for a transfer element
                    'This can be used for the SQL command
                    For Each sOccInfo As OccInfo In _AsmParser.UniqueAsmNodes
                        ' Elements are matched to unique assembly nodes by full file name, and
                        ' only the first match per node is added.
                        For Each sNode As SETransferElement In _NodeElements.Values
                            If sOccInfo.OccElement.OccFullFileName = sNode.Fullname Then
                                UniqueAsmElementList.Add(sNode)
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If
        Catch ex As Exception
            ' An earlier, more specific message is kept; the exception message is used only when
            ' nothing was recorded.
            IError = True
            If ErrText = "" Then
                ErrText = ex.Message
            End If
            logger.Error(ex.Message, ex)
        End Try
        Return Not IError
    End Function

    ''' <summary>
    ''' For the given transfer element get all required field values
    ''' </summary>
    ''' <param name="Item">Current transfer element</param>
    ''' <returns>Array with input values</returns>
    ''' <remarks></remarks>
    Function ReadInputNodeValuesForItem(ByVal Item As ITransferOptions.TransferElement) As List(Of ITransferOptions.TransferFieldData) _
                        Implements ITransferInputParser.ReadInputNodeValuesForItem
        ' Builds one value per ElementFields entry in the same order, so index i of the result
        ' belongs to ElementFields(i); the debug line below relies on this.
        Dim sFieldValues As New List(Of ITransferOptions.TransferFieldData)

        logger.Debug(String.Format("Read data from {0}, {1} fields",
                                  Item.ID, _TrOptions.ElementFields.Count))

        For Each sField As ITransferOptions.TransferField In _TrOptions.ElementFields
            'For each defined field read all data values
            Dim sFieldValue As ITransferOptions.TransferFieldData = _
                    New ITransferOptions.TransferFieldData With _
                             {.FieldID = sField.FieldID}

            ' The element fills sFieldValue with its in and out values for this field.
            CType(Item, SETransferElement).GetElementValue(sField, FormatProvider, sFieldValue)
            ' Only the first element error stays in ErrText; an InitLists message set in InitClass
            ' also stops later ones from being recorded.
            If ErrText = "" Then
                ErrText = CType(Item, SETransferElement).ErrorText
            End If
            sFieldValues.Add(sFieldValue)
        Next
        Dim sf As New System.Text.StringBuilder
        For i As Integer = 0 To _TrOptions.ElementFields.Count - 1
            sf.AppendFormat("{0}=""{1}""-->""{2}"",", _TrOptions.ElementFields(i).Name, _
                                                      sFieldValues(i).InValue, _
                                                      sFieldValues(i).OutValue)
        Next

        logger.Debug(sf.ToString())

        Return sFieldValues
    End Function

    ''' <summary>
    ''' Returns one inner list per child occurrence of the matching assembly node, each ordered like
    ''' StructureFields; if no unique assembly node has the item's full name, the result is empty.
    ''' </summary>
    Function ReadInputBomValuesForItem(ByVal Item As ITransferOptions.TransferElement) As List(Of List(Of ITransferOptions.TransferFieldData)) _
                        Implements ITransferInputParser.ReadInputBomValuesForItem
        'a list for each subcomponent of the current Asm
        'each list of the list has a value
        Dim sFieldValues As New List(Of List(Of ITransferOptions.TransferFieldData))

        'The OccInfo for the given transfer element
        Dim AsmOccInfo As OccInfo = Nothing
        'find the Occurence for which the bom is read
        For Each sUAsmNode As OccInfo In _AsmParser.UniqueAsmNodes
            ' Uses the tree parser created in ReadInputItems, which exists only for an assembly
            ' top element, so this needs that call first.
            If sUAsmNode.OccElement.OccFullFileName = CType(Item, SETransferElement).Fullname Then
                AsmOccInfo = sUAsmNode
                Exit For
            End If
        Next
        If Not AsmOccInfo Is Nothing Then
            logger.Debug(String.Format("Read data from {0}, {1} fields",
                           Item.ID, _TrOptions.StructureFields.Count))
            Dim sFieldStructValues As List(Of ITransferOptions.TransferFieldData) = Nothing
            ' The inner list is replaced for every child, so each row is a separate list.
            For i = 0 To AsmOccInfo.Children.Count - 1
                sFieldStructValues = Nothing
                'For each child get the values for each defined field
                GetStructureValues(AsmOccInfo, AsmOccInfo.Children.Values(i).OccElement.TransferElement.ID, FormatProvider, sFieldStructValues)
                'Add each child occurrences values
                sFieldValues.Add(sFieldStructValues)
            Next
        End If

        Dim sf As New System.Text.StringBuilder
        sf.AppendLine()
        ' Assumes every inner list has one value per StructureFields entry, as GetStructureValues
        ' builds it.
        For iSub As Integer = 0 To sFieldValues.Count - 1
            For i As Integer = 0 To _TrOptions.StructureFields.Count - 1
                sf.AppendFormat("{0}='{1}'-->'{2}', ", _TrOptions.StructureFields(i).Name, _
                                                          sFieldValues(iSub)(i).InValue, _
                                                          sFieldValues(iSub)(i).OutValue)

            Next
            sf.AppendLine()
        Next

        logger.Debug(sf.ToString())
        Return sFieldValues
    End Function

#End Region
    ''' <summary>
    ''' The order matters: state is reset first, InitLists checks the configured names, and only
    ''' then are the fields sorted into groups.
    ''' </summary>
    Private Sub InitClass(ByVal TOptions As ITransferOptions)
        Dim sText As System.Text.StringBuilder

        _TrOptions = CType(TOptions, TransferOptions)
        _TopElement = Nothing
        _BomLevelMax = -1
        _ErrText = ""
        _FormatProvider = Globalization.CultureInfo.InvariantCulture

        _NodeElements = New Dictionary(Of String, ITransferOptions.TransferElement)
        _FailedNodeElements = New List(Of SETransferElement)
        UniqueAsmElementList = New List(Of ITransferOptions.TransferElement)
        _FileFields = New List(Of ITransferOptions.TransferField)
        _PropertyFields = New List(Of ITransferOptions.TransferField)
        _MaterialFields = New List(Of ITransferOptions.TransferField)
        _BOMLineFields = New List(Of ITransferOptions.TransferField)
        _BOMLineExtraFields = New List(Of ITransferOptions.TransferField)
        _BOMParentFields = New List(Of ITransferOptions.TransferField)

        With _TrOptions
            'Check allowed listvalues
            _ErrText = .InitLists((New List(Of String)(_SrcNodeElements)),
                                   (New List(Of String)(_SrcBOMElements)),
                                   (New List(Of String)(_SrcTypes)))

            sText = New Text.StringBuilder
            sText.AppendLine()
            For Each sA As ITransferOptions.TransferField In _TrOptions.ElementFields
                ' Matching is on the upper-cased source name, e.g. "cprop" becomes "CPROP" and
                ' goes to the property group; NODE, CONSTANT and CONST fields join no group but
                ' are still logged.
                Select Case sA.SourceElement.ToUpper
                    Case _SrcNodeElements(0) 'File
                        _FileFields.Add(sA)
                    Case _SrcNodeElements(1), _SrcNodeElements(2) 'File.Property 'File.CustomProperty
                        _PropertyFields.Add(sA)
                    Case _SrcNodeElements(3) 'Material
                        _MaterialFields.Add(sA)
                    Case Else
                        ' add info text to Node field
                End Select
                sText.AppendLine(sA.ToString)
            Next
            logger.InfoFormat("Element fields: {0}", sText.ToString)


            sText = New Text.StringBuilder
            sText.AppendLine()
            For Each sA As ITransferOptions.TransferField In _TrOptions.StructureFields
                Select Case sA.SourceElement.ToUpper
                    ' BL, BL.FILE, BL.PROP and BL.CPROP are line fields. For example, "bl.user"
                    ' becomes "BL.USER", lands in the extra group and turns on DoBomExtraValues;
                    ' CONSTANT and CONST join no group.
                    Case _SrcBOMElements(0), _SrcBOMElements(2), _SrcBOMElements(3), _SrcBOMElements(4) 'Bom
                        _BOMLineFields.Add(sA)
                    Case _SrcBOMElements(5), _SrcBOMElements(6)
                        _BOMLineExtraFields.Add(sA)
                    Case _SrcBOMElements(1), _SrcBOMElements(7), _SrcBOMElements(8), _SrcBOMElements(9) 'Parent
                        _BOMParentFields.Add(sA)
                    Case Else
                        ' add info text to one of the Bom fields
                End Select
                sText.AppendLine(sA.ToString)
            Next
            logger.InfoFormat("BOM fields: {0}", sText.ToString)
        End With

    End Sub

    ''' <summary>
    ''' FieldValues is replaced by a new list on every call. Any exception is logged and rethrown,
    ''' so a failing field aborts the whole BOM read.
    ''' </summary>
    Private Sub GetStructureValues(ByVal AsmOccInfo As OccInfo,
                                   ByVal SubOccID As String,
                                   ByVal FormatProvider As Globalization.CultureInfo,
                                   ByRef FieldValues As List(Of ITransferOptions.TransferFieldData))
        FieldValues = New List(Of ITransferOptions.TransferFieldData)

        logger.Debug(String.Format("Read data from {0}, {1} fields",
                                  AsmOccInfo.OccElement.TransferElement.ID,
                                  _TrOptions.StructureFields.Count))

        Try
            For Each sField As ITransferOptions.TransferField In _TrOptions.StructureFields
                'For each defined field read all data values
                Dim sFieldValue As ITransferOptions.TransferFieldData =
                    New ITransferOptions.TransferFieldData With {.FieldID = sField.FieldID}
                ' The parent assembly's element computes each value for the child given by
                ' SubOccID.
                AsmOccInfo.OccElement.TransferElement.GetStructureValue(AsmOccInfo, SubOccID, sField, FormatProvider, sFieldValue)
                If ErrText = "" Then
                    ErrText = AsmOccInfo.OccElement.TransferElement.ErrorText
                End If
                FieldValues.Add(sFieldValue)
            Next
        Catch ex As Exception
            logger.Error(ex.Message, ex)
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Check given NodeElement
    ''' </summary>
    ''' <param name="NodeElement"></param>
    ''' <returns></returns>
    ''' <remarks>Check ID and Fullname</remarks>
    Private Function CheckElement(ByVal NodeElement As SETransferElement) As Boolean
        ' Only an empty ID is rejected, so the {1} in the message is always empty. The element is
        ' recorded as failed with its error text for the summary in ReadInputItems.
        If NodeElement.ID = "" Then
            Dim sError As String
            sError = CStr(GetLocalString("Parse.MissingID", "File {0} has no unique ID {1}",
                                         NodeElement.Filename, NodeElement.ID))
            logger.Error(sError)
            _FailedNodeElements.Add(NodeElement)
            NodeElement.ErrorText = sError
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Check for duplicate
    ''' </summary>
    ''' <param name="NodeElement"></param>
    ''' <param name="NodesList"></param>
    ''' <returns>true if the entry is already in the NodeList</returns>
    ''' <remarks>This could be expressed as an error</remarks>
    Private Function IsDuplicateElement(ByVal NodeElement As SETransferElement,
                                        ByVal NodesList As Dictionary(Of String, ITransferOptions.TransferElement))
        ' A duplicate is an ID already stored for a different full name. The same ID with the same
        ' full name, i.e. the same file reached again, returns False and is simply not added
        ' twice.
        Dim sResult As Boolean = False

        If NodesList.ContainsKey(NodeElement.ID) = True Then
            'Are they different files?
            If CType(NodesList(NodeElement.ID), SETransferElement).Fullname <> NodeElement.Fullname Then
                'same UID with another fullname
                Dim sError As String
                sError = CStr(GetLocalString("Parse.DuplicateID", "ID {0} in {1} is already used in {2}",
                                             NodeElement.ID, NodeElement.Filename, CType(NodesList(NodeElement.ID), SETransferElement).Filename))
                logger.Error(sError)
                _FailedNodeElements.Add(NodeElement)
                NodeElement.ErrorText = sError

                sResult = True
            End If
        End If
        Return sResult
    End Function
End Class
