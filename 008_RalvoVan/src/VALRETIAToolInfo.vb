' Answers the host's descriptive queries about the tool. Fixed identity values come from the
' ToolBase constants. The display name and description are read from the language file once a
' language is set. GetLanguage and SetLanguage create the NLS on first use and call SetMyLanguage,
' which loads the language, falls back to MY_TOOL_DEFAULT_LANGUAGE on error, and refreshes the
' name and description.
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework.Text

''' <summary>
''' Describes the tool to the host through its own NLS instance, separate from the one in VALRETIATool.
''' </summary>
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    ''' <summary>
    ''' These defaults are returned until a language is loaded, and again whenever the matching key
    ''' lookup fails.
    ''' </summary>
    Private _ToolName As String = MY_NAME
    Private _ToolDescription As String = MY_DESC

    Private _Nls As NLS

    Private _culture As String

    '-------------------------------------------------------------------------------
    '3.0.2 implements interface IPBUToolInfo
    Public Function GetLanguage() As String _
        Implements IPBUToolInfo.GetLanguage

        ' Loads en-US only when no NLS exists yet, that is, before any SetLanguage call;
        ' afterwards it returns the culture last set.
        If _Nls Is Nothing Then
            _Nls = New NLS()
            _culture = SetMyLanguage("en-US")
        End If

        Return _culture

    End Function
    Public Sub SetLanguage(ByVal Language As String) _
        Implements IPBUToolInfo.SetLanguage

        If _Nls Is Nothing Then
            _Nls = New NLS
        End If

        ' The stored culture is whatever SetMyLanguage returns, which can be the default language
        ' or an empty string instead of the requested one.
        _culture = SetMyLanguage(Language)

    End Sub
    Public Function GetToolShortName() As String _
        Implements IPBUToolInfo.GetToolShortName

        Return Global.RalvoVan.MY_SHORT_NAME

    End Function
    Public Function GetToolName() As String _
        Implements IPBUToolInfo.GetToolName

        Return _ToolName

    End Function
    Public Function GetToolDescription() As String _
        Implements IPBUToolInfo.GetToolDescription

        Return _ToolDescription

    End Function
    Public Function GetToolIndex() As Integer _
        Implements IPBUToolInfo.GetToolIndex

        Return Global.RalvoVan.MY_TOOL_INDEX

    End Function
    Public Function GetToolKey() As String _
        Implements IPBUToolInfo.GetToolKey

        Return Global.RalvoVan.MY_TOOL_UID

    End Function
    Public Function GetToolSEVersion() As Integer _
        Implements IPBUToolInfo.GetToolSEVersion

        Return Global.RalvoVan.MY_SE_VERSION

    End Function
    '-------------------------------------------------------------------------------
    ' implements interface IPBUToolInfo
    Private Function SetMyLanguage(ByVal Culture As String) As String

        Dim RC As Integer

        _Nls.LangFilePath = ""          ' iso2
        _Nls.AppName = MY_SHORT_NAME

        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture    ' iso2, NLS.LanguageCodeWindows
        ' For example, a bad culture shows one message and then en-US is tried: the result is
        ' en-US if that loads, or empty if it fails too. If en-US itself was requested and fails,
        ' one message appears and the result is the language NLS reports.
        SetMyLanguage = _Nls.Language
        If Not _Nls.LastError = "" Then
            MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
            If Not Culture = MY_TOOL_DEFAULT_LANGUAGE Then
                _Nls.Language = MY_TOOL_DEFAULT_LANGUAGE
                If Not _Nls.LastError = "" Then
                    MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
                    SetMyLanguage = ""
                Else
                    SetMyLanguage = MY_TOOL_DEFAULT_LANGUAGE
                End If
            End If
        End If

        ' An RC above zero means the key was not read, so the constant default is kept. This runs
        ' even after a language error.
        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then _ToolName = MY_NAME

        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then _ToolDescription = MY_DESC

    End Function
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)

        Dim msg As String = ""

        If RC = 0 Then Exit Sub

        Select Case RC
            Case 1
                msg = "Key: " & Tip & " not found"
            Case 2
                msg = "Substitute error: " & Tip
            Case 3
                msg = "Value error: " & Tip
        End Select

        MsgBox(msg, MsgBoxStyle.Exclamation, MY_NAME)
        FoundError = True

    End Sub
End Class
