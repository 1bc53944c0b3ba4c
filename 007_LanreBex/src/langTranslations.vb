' Wraps a DataSet of three tables: languages, categories and translations keyed by category ID,
' language ID and keyword. Names are resolved to IDs by upper-casing the input and matching stored
' names, then the ID pair plus the keyword selects a text. The dataset is either built in memory
' with one base row per table or loaded from an XML file. The protected constructor, the constant
' names and the _SourceFile and _DataChanged fields serve derived classes that add rows and save
' the file.
Imports System.Data
Imports System.IO

''' <summary>
''' Read-Class for Tool-Language-Dataset
''' </summary>
''' <remarks></remarks>
Public Class LangTranslations

    ''' <summary>
    ''' Table and column names; they must match the names inside any XML file that is loaded.
    ''' </summary>
    Protected Const DT_LAN As String = "P_Languages"
    Protected Const DF_LAN_ID As String = "LangID"
    Protected Const DF_LAN_LOC As String = "LocalName"
    Protected Const DF_LAN_LOC_NAME As String = "LongLocalName"

    Protected Const DT_CAT As String = "P_Categories"
    Protected Const DF_CAT_ID As String = "CatID"
    Protected Const DF_CAT_NAME As String = "CategoryName"

    Protected Const DT_TRAN As String = "P_Translations"
    Protected Const DF_TRAN_CAT_ID As String = "CategoryID"
    Protected Const DF_TRAN_LAN_ID As String = "LangID"
    Protected Const DF_TRAN_KEY As String = "Keyword"
    Protected Const DF_TRAN_TEXT As String = "LocalText"

    ''' <summary>
    ''' Stays Nothing when the file constructor gets an empty path or a missing file.
    ''' </summary>
    Private _DS As System.Data.DataSet
    Protected _SourceFile As String = ""
    ''' <summary>
    ''' Only derived classes set this flag, and a derived save uses it to decide whether to write.
    ''' </summary>
    Protected _DataChanged As Boolean = False

    ''' <summary>
    ''' Creates a new translation dataset with base data.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()
        ' The base dataset holds category INTERN with ID 0, language EN with ID 1 and one
        ' translation linking them.
        _DS = CreateBaseDataset()
    End Sub

    ''' <summary>
    ''' Creates a translation object based on an existing Dataset file.
    ''' </summary>
    ''' <param name="DataSetFile">Dataset file in XML format.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DataSetFile As String)
        ' With an empty or missing file no dataset exists, so the count properties and lookups
        ' fail and GetTranslation throws ArgumentNullException.
        If String.IsNullOrEmpty(DataSetFile) Then Exit Sub
        If File.Exists(DataSetFile) Then
            _DS = New System.Data.DataSet
            ' Column types come from the schema stored in the file; the Field(Of Integer) lookups
            ' below rely on the ID columns being integers.
            _DS.ReadXml(DataSetFile)
            _SourceFile = DataSetFile
        End If
    End Sub

    Public ReadOnly Property Dataset() As System.Data.DataSet
        Get
            Return _DS
        End Get
    End Property

    Public ReadOnly Property SourceFile() As String
        Get
            Return _SourceFile
        End Get
    End Property

    Public ReadOnly Property DataChanged() As Boolean
        Get
            Return _DataChanged
        End Get
    End Property

    Public ReadOnly Property CategoryCount() As Integer
        Get
            Return _DS.Tables(DT_CAT).Rows.Count
        End Get
    End Property

    Public ReadOnly Property LanguageCount() As Integer
        Get
            Return _DS.Tables(DT_LAN).Rows.Count
        End Get
    End Property

    Public ReadOnly Property TranslationCount() As Integer
        Get
            Return _DS.Tables(DT_TRAN).Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' True, if the category is defined.
    ''' </summary>
    Default Public ReadOnly Property HasCategory(ByVal CatName As String) As Boolean
        Get
            ' As the default property, obj("CLSTAB") returns this flag; INTERN has ID 0, so the
            ' test uses >= 0.
            Return CategoryIndex(CatName) >= 0
        End Get
    End Property

    ''' <summary>
    ''' True, if the language is defined.
    ''' </summary>
    Public ReadOnly Property HasLanguage(ByVal LangName As String) As Boolean
        Get
            ' Language IDs start at 1 in the base data, so the not-found result of -1 gives False.
            Return LanguageIndex(LangName) > 0
        End Get
    End Property

    ''' <summary>
    ''' Local name of the language with the given ID.
    ''' </summary>
    Public ReadOnly Property Language(ByVal index As Integer) As String
        Get
            Dim LangView As DataView
            ' Example filter: "LangID = '2'", which the view converts to the integer column type.
            Dim Filter As String = String.Format("{0} = '{1}'", DF_LAN_ID, index.ToString)
            LangView = New DataView(_DS.Tables(DT_LAN), Filter, DF_LAN_ID, DataViewRowState.CurrentRows)
            ' Throws when no language has that ID, since the view is then empty.
            Return LangView(0)(DF_LAN_LOC).ToString
        End Get
    End Property

    ''' <summary>
    ''' Name of the category with the given ID.
    ''' </summary>
    Public ReadOnly Property Category(ByVal index As Integer) As String
        Get
            Dim CatView As DataView
            Dim Filter As String = String.Format("{0} = '{1}'", DF_CAT_ID, index.ToString)
            CatView = New DataView(_DS.Tables(DT_CAT), Filter, DF_CAT_ID, DataViewRowState.CurrentRows)
            Return CatView(0)(DF_CAT_NAME).ToString
        End Get
    End Property

    ''' <summary>
    ''' ID of the category, -1 if not defined.
    ''' </summary>
    Public Function CategoryIndex(ByVal CatName As String) As Integer
        ' The input is upper-cased before comparison, so "clsTab" finds a stored "CLSTAB", while a
        ' stored name with lower-case letters is never found.
        Dim query As EnumerableRowCollection(Of DataRow) = From cat In _DS.Tables(DT_CAT) _
                    Where cat.Field(Of String)(DF_CAT_NAME) = CatName.ToUpper
        If query.Count > 0 Then
            ' With duplicate names the first row's ID wins.
            Return query.First.Field(Of Integer)(DF_CAT_ID)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' ID of the language, -1 if not defined.
    ''' </summary>
    Public Function LanguageIndex(ByVal LangName As String) As Integer
        ' Example: in a file built with EN, DE and FR, "de" becomes "DE" and returns 2.
        Dim query As EnumerableRowCollection(Of DataRow) = From lang In _DS.Tables(DT_LAN) _
                    Where lang.Field(Of String)(DF_LAN_LOC) = LangName.ToUpper
        If query.Count > 0 Then
            Return query.First.Field(Of Integer)(DF_LAN_ID)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Returns the translation for a category, language and key.
    ''' </summary>
    Public Function DoTranslation(ByVal CatName As String, ByVal LangLocal As String, _
                                  ByVal Key As String) As String
        Return GetTranslation(CatName, LangLocal, Key)
    End Function

    ''' <summary>
    ''' Returns the translation for a category, language and key. Empty, if not defined.
    ''' </summary>
    Public Function GetTranslation(ByVal CatName As String, ByVal LangLocal As String, _
                                   ByVal Key As String) As String
        ' The missing dataset is reported as ArgumentNullException even though no argument is
        ' null.
        If _DS Is Nothing Then Throw New ArgumentNullException

        Dim CatID As Integer = CategoryIndex(CatName)
        Dim LangID As Integer = LanguageIndex(LangLocal)
        ' An unknown category or language gives an empty string rather than an exception.
        If CatID < 0 Or LangID < 0 Then Return ""

        ' The keyword is matched as given, without upper-casing, unlike the category and language
        ' names.
        Dim query As EnumerableRowCollection(Of DataRow) = From trans In _DS.Tables(DT_TRAN) _
                    Where trans.Field(Of Integer)(DF_TRAN_CAT_ID) = CatID And _
                        trans.Field(Of Integer)(DF_TRAN_LAN_ID) = LangID And _
                        trans.Field(Of String)(DF_TRAN_KEY) = Key
        If query.Count > 0 Then
            Return query.First.Field(Of String)(DF_TRAN_TEXT)
        End If
        Return ""
    End Function

    ' Creates the dataset with its tables and relations
    Private Function CreateBaseDataset() As System.Data.DataSet
        Dim CatTable As DataTable
        Dim NewDS As New System.Data.DataSet
        Dim LangTable As DataTable = GetLanguagesTable()
        CatTable = GetCategoriesTable()
        Dim TranTable As DataTable = GetTranslationsTable()
        ' The tables must be in the dataset before the relations, since each relation needs both
        ' of its tables there.
        NewDS.Tables.Add(CatTable)
        NewDS.Tables.Add(LangTable)
        NewDS.Tables.Add(TranTable)

        ' The final True creates constraints, so a translation row whose CategoryID or LangID has
        ' no parent row is rejected; the columns are picked by position, so the column order in
        ' the table builders must stay.
        NewDS.Relations.Add("CategoryTranslations", _
                            New DataColumn() {CatTable.Columns(0)}, _
                            New DataColumn() {TranTable.Columns(0)}, True)
        NewDS.Relations.Add("LanguageTranslations", _
                            New DataColumn() {LangTable.Columns(0)}, _
                            New DataColumn() {TranTable.Columns(1)}, True)
        Return NewDS
    End Function

    ' Languages table with the default language
    Private Function GetLanguagesTable() As DataTable
        Dim LangTable As New DataTable
        LangTable.TableName = DT_LAN
        LangTable.Columns.Add(New DataColumn(DF_LAN_ID, GetType(Integer)))
        LangTable.Columns.Add(New DataColumn(DF_LAN_LOC, GetType(String)))
        LangTable.Columns.Add(New DataColumn(DF_LAN_LOC_NAME, GetType(String)))
        ' The primary key rejects a second row with the same LangID.
        LangTable.PrimaryKey = New DataColumn() {LangTable.Columns(0)}
        ' EN gets ID 1, the value that the base translation row refers to.
        LangTable.Rows.Add(1, "EN", "en_US")
        ' Accepting changes marks the seed rows as unchanged, so they are not reported as pending
        ' edits.
        LangTable.AcceptChanges()
        Return LangTable
    End Function

    ' Categories table with the internal category
    Private Function GetCategoriesTable() As DataTable
        Dim CatTable As New DataTable
        CatTable.TableName = DT_CAT
        CatTable.Columns.Add(New DataColumn(DF_CAT_ID, GetType(Integer)))
        CatTable.Columns.Add(New DataColumn(DF_CAT_NAME, GetType(String)))
        CatTable.PrimaryKey = New DataColumn() {CatTable.Columns(0)}
        ' INTERN gets ID 0, which the name-based lookups above still treat as found.
        CatTable.Rows.Add(0, "INTERN")
        CatTable.AcceptChanges()
        Return CatTable
    End Function

    ' Translations table with the translation of the internal category
    Private Function GetTranslationsTable() As DataTable
        Dim TranTable As New DataTable
        TranTable.TableName = DT_TRAN
        TranTable.Columns.Add(New DataColumn(DF_TRAN_CAT_ID, GetType(Integer)))
        TranTable.Columns.Add(New DataColumn(DF_TRAN_LAN_ID, GetType(Integer)))
        TranTable.Columns.Add(New DataColumn(DF_TRAN_KEY, GetType(String)))
        TranTable.Columns.Add(New DataColumn(DF_TRAN_TEXT, GetType(String)))
        ' The composite key allows one text per category, language and keyword.
        TranTable.PrimaryKey = New DataColumn() {TranTable.Columns(0), TranTable.Columns(1), TranTable.Columns(2)}
        TranTable.Rows.Add(0, 1, "INTERN", "Intern")
        TranTable.AcceptChanges()
        Return TranTable
    End Function

End Class
