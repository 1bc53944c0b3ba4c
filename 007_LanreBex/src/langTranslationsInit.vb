Option Infer On

Imports System.Data
Imports System.IO

' ''' <summary>
' ''' Init- and Save-Class for Tool-Language-Dataset
' ''' </summary>
' ''' <remarks></remarks>
Public Class LangTranslationsInit
    Inherits LangTranslations

    ''' <summary>
    ''' Creates an object for a new translation dataset
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Starts from the base dataset: language EN with ID 1, category INTERN with ID 0, and
        ' its English text.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates an <see cref="LangTranslationsInit">LangTranslationsInit</see> oject based on 
    ''' an existing Dataset file
    ''' </summary>
    ''' <param name="DataSetFile"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DataSetFile As String)
        ' With an empty or missing file the dataset stays Nothing, and every Add method then
        ' throws ArgumentNullException.
        MyBase.New(DataSetFile)
    End Sub
    ''' <summary>
    ''' Save Dataser to a dataset file. If already exists, the file will be overwritten.
    ''' </summary>
    ''' <param name="CreateSchema">Set True, if the dataset schema info should be stored in the XML-file.</param>
    ''' <returns>True if saved successfully.</returns>
    ''' <remarks></remarks>
    Public Function SaveToXMLFile(ByVal CreateSchema As Boolean) As Boolean
        ' Writes back to the file this object was loaded from or last saved to.
        Return SaveToXMLFile(_SourceFile, CreateSchema)
    End Function
    ''' <summary>
    ''' Save Dataser to a dataset file. If already exists, the file will be overwritten.
    ''' </summary>
    ''' <param name="DataSetFile">File to save to.</param>
    ''' <param name="CreateSchema">Set True, if the dataset schema info should be stored in the XML-file.</param>
    ''' <returns>True if saved successfully.</returns>
    ''' <remarks></remarks>
    Public Function SaveToXMLFile(ByVal DataSetFile As String, _
                                  ByVal CreateSchema As Boolean) As Boolean
        Try
            ' An unchanged dataset is not rewritten when the file exists, and the caller then
            ' gets False although nothing failed.
            If DataChanged Or Not File.Exists(DataSetFile) Then
                Dim WriteMax As XmlWriteMode = XmlWriteMode.IgnoreSchema
                If CreateSchema Then
                    ' The inline schema keeps keys, relations and integer column types when
                    ' the file is read again.
                    WriteMax = XmlWriteMode.WriteSchema
                End If
                Dataset.WriteXml(DataSetFile, WriteMax)
                ' The flag and target file change only after a successful write, so a failed
                ' save leaves the data marked as changed.
                Me._DataChanged = False
                Me._SourceFile = DataSetFile
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any I/O or serialization error is reported only as False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Add a new language to Dataset.
    ''' </summary>
    ''' <param name="LangLocal">Language ID e.g. DE, EN, FR</param>
    ''' <param name="LangLong">Long language string e.g. en_US</param>
    ''' <returns>true, if language added, false if not</returns>
    ''' <remarks>If language already defined, no update, only return false</remarks>
    Public Function AddLanguage(ByVal LangLocal As String, _
                                ByVal LangLong As String) As Boolean
        If Dataset Is Nothing Then Throw New ArgumentNullException

        ' already existing
        Dim query = From lang In Dataset.Tables(DT_LAN) _
                    Where CType(lang!LocalName, String) = LangLocal.ToUpper
        ' Names are stored upper case, so the check ignores the caller's case. An existing
        ' language is never updated.
        If query.Count > 0 Then Return False

        ' get highest id
        Dim q = From lang In Dataset.Tables(DT_LAN) Select lang.Field(Of Integer)("LangID")
        ' New IDs are the highest ID plus one. With EN = 1 present, DE becomes 2 and FR 3. Max
        ' throws on an empty table, and the base dataset never starts empty.
        Dim ID As Integer = q.Max

        ' Values go in by position: LangID, LocalName, LongLocalName.
        Dataset.Tables(DT_LAN).Rows.Add(ID + 1, LangLocal.ToUpper, LangLong)
        _DataChanged = True
        Return True
    End Function
    ''' <summary>
    ''' Adds a new customer category to the translation dataset.
    ''' </summary>
    ''' <param name="CatName">Name of the new category.</param>
    ''' <returns>True, if successful, False if category already exists.</returns>
    ''' <remarks></remarks>
    Public Function AddCategory(ByVal CatName As String) As Boolean
        If Dataset Is Nothing Then Throw New ArgumentNullException

        Dim query = From cat In Dataset.Tables(DT_CAT) _
                    Where CType(cat!CategoryName, String) = CatName.ToUpper
        If query.Count > 0 Then Return False

        ' get highest id
        Dim q = From cat In Dataset.Tables(DT_CAT) Select cat.Field(Of Integer)(DF_CAT_ID)
        ' INTERN holds ID 0, so the first added category gets 1 and the next one 2.
        Dim ID As Integer = q.Max

        Dataset.Tables(DT_CAT).Rows.Add(ID + 1, CatName.ToUpper)
        _DataChanged = True
        Return True
    End Function

    ''' <summary>
    ''' Adds a translation for the category itself
    ''' </summary>
    ''' <param name="CatName">Category name</param>
    ''' <param name="LangLocal">Language ID of translation</param>
    ''' <param name="Value">Translation string</param>
    ''' <returns>True if added, False if translation already defined.</returns>
    ''' <remarks></remarks>
    Public Function AddCategoryTranslation(ByVal CatName As String, _
                                        ByVal LangLocal As String, ByVal Value As String) As Boolean
        Return AddCategoryTranslation(CatName, LangLocal, Value, False)
    End Function
    ''' <summary>
    ''' Adds a translation for the category itself
    ''' </summary>
    ''' <param name="CatName">Category name</param>
    ''' <param name="LangLocal">Language ID of translation</param>
    ''' <param name="Value">Translation string</param>
    ''' <param name="Overwrite">Overwrite an existing translation or not</param>
    ''' <returns>True if added, otherwise False.</returns>
    ''' <remarks></remarks>
    Public Function AddCategoryTranslation(ByVal CatName As String, _
                                        ByVal LangLocal As String, ByVal Value As String, _
                                        ByVal Overwrite As Boolean) As Boolean
        If Dataset Is Nothing Then Throw New ArgumentNullException

        Dim CatID As Integer = CategoryIndex(CatName)
        Dim LangID As Integer = LanguageIndex(LangLocal)
        ' Category 0 (INTERN) is accepted here, so INTERN can carry its own text. An unknown
        ' language gives -1 and the result is False.
        If CatID < 0 Or LangID <= 0 Then Return False

        ' Category texts live under category 0, keyed by the upper-case category name. For
        ' example, category "TABLE" in DE becomes the row (0, 2, "TABLE", text).
        Dim Key As String = CatName.ToUpper
        Dim query = From trans In Dataset.Tables(DT_TRAN) _
                    Where CType(trans!CategoryID, Integer) = 0 And _
                        CType(trans!LangID, Integer) = LangID And _
                        CType(trans!Keyword, String) = Key
        If query.Count > 0 Then ' Translation already defined
            If Overwrite Then
                ' Only the text changes and the key columns stay, so the primary key is not
                ' touched.
                query(0).Item(DF_TRAN_TEXT) = Value
                _DataChanged = True
                Return True
            Else
                Return False
            End If
        End If
        ' The relations require category 0 and the language ID to exist, and the checks above
        ' ensure both.
        Dataset.Tables(DT_TRAN).Rows.Add(0, LangID, CatName.ToUpper, Value)
        _DataChanged = True
        Return True
    End Function

    ''' <summary>
    ''' Adds a translation for a given category, language, and it's key.
    ''' </summary>
    ''' <param name="CatName">Name of the Category.</param>
    ''' <param name="LangLocal">Language ID.</param>
    ''' <param name="Key">The key-value within the catefory.</param>
    ''' <param name="Value">The translation itself.</param>
    ''' <returns>True if added, False if translation already defined.</returns>
    ''' <remarks></remarks>
    Public Function AddTranslation(ByVal CatName As String, _
                    ByVal LangLocal As String, ByVal Key As String, _
                    ByVal Value As String) As Boolean
        Return AddTranslation(CatName, LangLocal, Key, Value, False)
    End Function
    ''' <summary>
    ''' Adds a translation for a given category, language, and it's key.
    ''' </summary>
    ''' <param name="CatName">Name of the Category.</param>
    ''' <param name="LangLocal">Language ID.</param>
    ''' <param name="Key">The key-value within the catefory.</param>
    ''' <param name="Value">The translation itself.</param>
    ''' <param name="Overwrite">Overwrite an existing translation or not</param>
    ''' <returns>True if added, otherwise False.</returns>
    ''' <remarks></remarks>
    Public Function AddTranslation(ByVal CatName As String, _
                                        ByVal LangLocal As String, ByVal Key As String, _
                                        ByVal Value As String, _
                                        ByVal Overwrite As Boolean) As Boolean
        If Dataset Is Nothing Then Throw New ArgumentNullException

        Dim CatID As Integer = CategoryIndex(CatName)
        Dim LangID As Integer = LanguageIndex(LangLocal)
        ' Category 0 is refused here, so INTERN texts must go through AddCategoryTranslation.
        ' The category must be added before its texts.
        If CatID <= 0 Or LangID <= 0 Then Return False

        ' The keyword is compared the way the table's key compares it, so letter case counts
        ' only when the table is case-sensitive.
        Dim query = From trans In Dataset.Tables(DT_TRAN) _
                    Where CType(trans!CategoryID, Integer) = CatID And _
                        CType(trans!LangID, Integer) = LangID And _
                        String.Compare(CType(trans!Keyword, String), Key, _
                            Not Dataset.Tables(DT_TRAN).CaseSensitive, _
                            Dataset.Tables(DT_TRAN).Locale) = 0
        ' This check comes before adding because, in a dataset with keys, a second row with
        ' the same (CategoryID, LangID, Keyword) is rejected with a ConstraintException.
        If query.Count > 0 Then ' Translation already defined
            If Overwrite Then
                query(0).Item(DF_TRAN_TEXT) = Value
                _DataChanged = True
                Return True
            Else
                Return False
            End If
        End If
        ' Values go in by position: CategoryID, LangID, Keyword, LocalText.
        Dataset.Tables(DT_TRAN).Rows.Add(CatID, LangID, Key, Value)
        _DataChanged = True
        Return True
    End Function


    ' Translations table for one category with languages and given keywords
    Private Function GetCatTranslationsTable(ByVal Cat As String, _
                                ByVal LangList As List(Of String)) As DataTable
        ' Pivot layout: one row per keyword and one string column per entry of LangList.
        Dim TranTable As New DataTable
        TranTable.TableName = Cat
        TranTable.Columns.Add(New DataColumn(DF_TRAN_KEY, GetType(String)))

        For Each lang As String In LangList
            TranTable.Columns.Add(New DataColumn(lang, GetType(String)))
        Next
        ' The keyword column is the key, so each keyword can appear only once.
        TranTable.PrimaryKey = New DataColumn() {TranTable.Columns(0)}
        TranTable.AcceptChanges()
        Return TranTable
    End Function

End Class
