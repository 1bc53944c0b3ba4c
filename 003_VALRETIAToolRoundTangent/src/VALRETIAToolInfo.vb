Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework.Text

''' <summary>
''' Describes the tool to the host through its own NLS instance, separate from the one in VALRETIATool.
''' </summary>
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    ''' <summary>
    ''' Start as the built-in name and description. SetMyLanguage replaces them with texts from the
    ''' language file, and a failed lookup puts these constants back.
    ''' </summary>
    Private _ToolName As String = MY_NAME
    Private _ToolDescription As String = MY_DESC

    ''' <summary>
    ''' Created by the first call to GetLanguage or SetLanguage, and Nothing before that.
    ''' SetMyLanguage uses it without a check, so it can only run after one of them.
    ''' </summary>
    Private _Nls As NLS

    ''' <summary>
    ''' The culture that SetMyLanguage reports as applied. This can be the default language or empty
    ''' instead of the requested one.
    ''' </summary>
    Private _culture As String

    '-------------------------------------------------------------------------------
    ' implements interface IPBUToolInfo
    Public Function GetLanguage() As String _
        Implements IPBUToolInfo.GetLanguage

        ' A GetLanguage call before any SetLanguage loads "en-US". Later calls only return the
        ' stored culture.
        If _Nls Is Nothing Then
            _Nls = New NLS()
            _culture = SetMyLanguage("en-US")
        End If

        Return _culture

    End Function
    Public Sub SetLanguage(ByVal Language As String) _
        Implements IPBUToolInfo.SetLanguage

        ' Every call reloads the language, even when the NLS instance already exists.
        If _Nls Is Nothing Then
            _Nls = New NLS
        End If

        _culture = SetMyLanguage(Language)

    End Sub
    Public Function GetToolShortName() As String _
        Implements IPBUToolInfo.GetToolShortName

        Return Global.VALRETIA_Tool_RoundTangent.MY_SHORT_NAME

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

        Return Global.VALRETIA_Tool_RoundTangent.MY_TOOL_INDEX

    End Function
    Public Function GetToolKey() As String _
        Implements IPBUToolInfo.GetToolKey

        Return Global.VALRETIA_Tool_RoundTangent.MY_TOOL_UID

    End Function
    Public Function GetToolSEVersion() As Integer _
        Implements IPBUToolInfo.GetToolSEVersion

        Return Global.VALRETIA_Tool_RoundTangent.MY_SE_VERSION

    End Function
    '-------------------------------------------------------------------------------
    ' implements interface IPBUToolInfo
    Private Function SetMyLanguage(ByVal Culture As String) As String

        ' Receives the result code of each GetNLString lookup. A value above 0 counts as a failed
        ' lookup.
        Dim RC As Integer

        _Nls.LangFilePath = ""          ' iso2
        _Nls.AppName = MY_SHORT_NAME

        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture    ' iso2, NLS.LanguageCodeWindows
        ' The result is the language the NLS reports, not the argument. It is replaced below only
        ' when LastError is set.
        SetMyLanguage = _Nls.Language
        ' Example: "de-DE" fails, giving one message and a switch to MY_TOOL_DEFAULT_LANGUAGE. If
        ' that loads, the default is returned; if not, a second message follows and the result
        ' becomes empty. A failed request for the default itself gives a single message.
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

        ' The texts are read even after a language error. RC > 0 restores MY_NAME or MY_DESC.
        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then _ToolName = MY_NAME

        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then _ToolDescription = MY_DESC

    End Function
End Class
