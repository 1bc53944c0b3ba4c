Imports System.IO
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text
Imports VALRETIA.Application

'''' <summary>
'''' The languages supported by this tool. English is default.
'''' </summary>
'''' <remarks></remarks>
Friend Class ToolTranslations

    Public Const TRAN_FILE_NAME As String = "Translations.xml"

    ''' <summary>
    ''' If not exists, generate the BASE local language file.
    ''' Then read/load it and check, if tool requirements are ok.
    ''' </summary>
    ''' <param name="GlobalPath">Path for language files.</param>
    ''' <param name="CategoryName">Name of this tool.</param>
    ''' <returns>LangTranslations object.</returns>
    ''' <remarks>Needs to be called at first start after tool update.</remarks>
    Public Shared Function InitTranslationFile(ByVal GlobalPath As String, _
                                               ByVal CategoryName As String) _
                                               As LangTranslations
        Dim LangFileName As String = Path.Combine(GlobalPath, TRAN_FILE_NAME)
        ' does it already exist
        If Not File.Exists(LangFileName) Then
            ' create and fill with base data
            GenerateBaseLangDictionary(LangFileName)
        End If
        Dim LangTrans As LangTranslations = New LangTranslations(LangFileName)
        Dim LangTools As LangTranslationsInit = Nothing

        ' Texts are added only when the category is missing. Once it exists, later changes in
        ' the resources are not picked up.
        If Not LangTrans Is Nothing And Not LangTrans.HasCategory(CategoryName) Then

            ' missing category
            LangTools = New LangTranslationsInit(LangFileName)
            ' The category must exist before its texts, because AddTranslation refuses unknown
            ' categories.
            LangTools.AddCategory(CategoryName)

            ' german language setup
            Dim lang_DE As NLS = GetLanguageNLS("DE")
            ' A language with no resources is skipped inside GenerateToolDictionary.
            GenerateToolDictionary(LangTools, CategoryName, "DE", lang_DE)

            ' english language setup
            Dim lang_EN As NLS = GetLanguageNLS("EN")
            GenerateToolDictionary(LangTools, CategoryName, "EN", lang_EN)

            ' french language setup
            Dim lang_FR As NLS = GetLanguageNLS("FR")
            GenerateToolDictionary(LangTools, CategoryName, "FR", lang_FR)

            ' Saved with schema so the reload keeps integer IDs, keys and relations.
            LangTools.SaveToXMLFile(LangFileName, True)
            ' The caller gets a freshly loaded reading object, not the editing one.
            Return New LangTranslations(LangFileName)
        End If
        Return LangTrans
    End Function


    ''' <summary>
    ''' Generates a base local copy of the core languages (EN-US, DE, FR)
    ''' </summary>
    ''' <param name="Filename">Target file in XML format.</param>
    ''' <returns>LangTranslations object</returns>
    ''' <remarks></remarks>
    Private Shared Function GenerateBaseLangDictionary(ByVal Filename As String) As LangTranslationsInit
        Dim LangTrans As New LangTranslationsInit
        ' EN already exists in the base dataset with ID 1, so this returns False. DE gets 2
        ' and FR gets 3.
        LangTrans.AddLanguage("EN", "en_US")
        LangTrans.AddLanguage("DE", "de_DE")
        LangTrans.AddLanguage("FR", "fr_FR")

        ' The base dataset already holds the EN text for INTERN, and without overwrite it
        ' stays unchanged.
        LangTrans.AddCategoryTranslation("INTERN", "EN", "Internal")
        LangTrans.AddCategoryTranslation("INTERN", "DE", "Intern")
        LangTrans.AddCategoryTranslation("INTERN", "FR", "Interne")

        LangTrans.SaveToXMLFile(Filename, True)
        Return LangTrans
    End Function


    ' Generates the core language dictionary for this tool.
    Private Shared Sub GenerateToolDictionary(ByRef Trans As LangTranslationsInit, _
                                              ByVal CategoryName As String, _
                                              ByVal LangName As String, _
                                              ByVal ThisNLS As NLS)
        ' Missing resources leave this language without texts instead of failing.
        If ThisNLS Is Nothing Then Exit Sub
        Dim Err As Integer
        Dim langNLS As NLS = ToolTranslations.GetLanguageNLS(LangName)

        ' Add tool name
        Trans.AddCategoryTranslation(CategoryName, LangName, _
                                     ThisNLS.GetNLString("VALRETIATool.ToolName", Err))


        ' Add header texts
        For i As Integer = 1 To 5 Step 1
            ' Resource keys Table.Header1 to Table.Header5 are stored as Header1 to Header5,
            ' and existing entries are kept.
            Trans.AddTranslation(CategoryName, LangName, "Header" & i.ToString, _
                                     ThisNLS.GetNLString("Table.Header" & i.ToString, Err))
        Next

    End Sub

    ' Check for NLS class to get language resources
    Private Shared Function GetLanguageNLS(ByVal lang As String) As NLS
        If String.IsNullOrEmpty(lang) Then Return Nothing

        Dim LangResNLS As NLS
        Dim MySource As String = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        LangResNLS = New NLS("ClsTab", lang, ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath))

        ' A non-empty LastError means the resources could not be loaded. Returning Nothing
        ' tells callers to skip the language.
        If LangResNLS.LastError <> "" Then Return Nothing
        Return LangResNLS
    End Function

End Class
