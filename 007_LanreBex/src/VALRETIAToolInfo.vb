' Gives the host the tool's name, description, key, index and required major version, and manages
' the language used for the name and description. SetLanguage, or the first GetLanguage call,
' creates the shared NLS object and loads a culture through SetMyLanguage. Loading a culture also
' replaces the English default name and description with translated texts. GetNLS exposes the same
' NLS object to other code.
Imports VALRETIATool.VALRETIAToolInterfaces1

Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    ''' <summary>
    ''' English defaults, used until a language is loaded and whenever a translated key is missing.
    ''' </summary>
    Private _ToolName As String = "Tolerance Table"
    Private _ToolDescription As String = "Generate table of dimension tolerances on the drawing"

    ''' <summary>
    ''' Shared, so every instance and GetNLS see the same language state.
    ''' </summary>
    Private Shared _Nls As VALRETIA.Framework.Text.NLS
    Friend Shared Function GetNLS() As VALRETIA.Framework.Text.NLS
        Return _Nls
    End Function

    Private _culture As String
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        ' Without a prior SetLanguage, en-US is loaded on the first call; later calls return the
        ' stored culture without reloading.
        If (_Nls Is Nothing) Then
            _Nls = New VALRETIA.Framework.Text.NLS
            _culture = SetMyLanguage("en-US")
        End If
        Return _culture
    End Function

    Public Sub SetLanguage(ByVal Language As String) Implements IPBUToolInfo.SetLanguage
        If (_Nls Is Nothing) Then _Nls = New VALRETIA.Framework.Text.NLS
        _culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return "ClsTab"
    End Function


    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return _ToolName
    End Function

    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function


    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return 4
    End Function

    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return "{E09F1CA6-8902-413e-A2F4-EEC3C46D4392}"
    End Function

    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        ' Same major version that VALRETIATool.CheckSEVersion requires to unlock the commands.
        Return 110
    End Function

#Region "My own private methods and functions"

    ''' <summary>
    ''' A failing culture is reported and replaced by en-US, and if en-US fails too the result is
    ''' empty. When en-US itself was requested and failed, no second attempt is made and the
    ''' language NLS reports is returned.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        _Nls.LangFilePath = ""      ' Reset first to directory of APPL/SEWE
        _Nls.AppName = "ClsTab"
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        Dim RC As Integer, SuccessfullyLoadedLang As String
        SuccessfullyLoadedLang = _Nls.Language
        If (_Nls.LastError <> "") Then
            MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, "Tolerance Table")
            If (Culture <> "en-US") Then
                _Nls.Language = "en-US"
                If (_Nls.LastError <> "") Then
                    MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, "Tolerance Table")
                    SuccessfullyLoadedLang = ""
                Else
                    SuccessfullyLoadedLang = "en-US"
                End If
            End If
        End If

        ' A positive RC from a lookup restores the built-in English text for that field.
        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then _ToolName = "Tolerance Table"
        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then _ToolDescription = "Generate table of dimension tolerances on the drawing"

        Return SuccessfullyLoadedLang
    End Function

    ''' <summary>
    ''' Maps codes 1, 2 and 3 to key, substitution and value messages; any other nonzero code shows
    ''' an empty message but still sets FoundError.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim ErrMsg As String = ""
        If (RC <> 0) Then
            If (RC = 1) Then
                ErrMsg = "Key: " & Tip & " not found"
            ElseIf (RC = 2) Then
                ErrMsg = "Substitute error: " & Tip
            ElseIf (RC = 3) Then
                ErrMsg = "Value error: " & Tip
            End If
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Tolerance Table")
            FoundError = True
        End If
    End Sub

#End Region
End Class
