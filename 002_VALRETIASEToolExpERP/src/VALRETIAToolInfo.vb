' Describes the tool to the host through IPBUToolInfo. The short name, index, key and version are
' fixed, while the name and description are reloaded from the language file each time a language
' is set. GetLanguage creates the language object on first use with en-US. SetLanguage applies the
' requested culture, falls back to en-US when the language file reports an error, and stores the
' culture actually loaded.
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework.Text


Public Class VALRETIAToolInfo
    Implements IPBUToolInfo
    Dim _ToolName As String = "Export ERP"
    Dim _ToolDescription As String = "Exports metadata to files for ERP import"
    Dim _NLS As NLS
    Dim _culture As String
    ''' <summary>
    ''' Only the first call loads en-US; later calls return the culture stored by that call or by
    ''' SetLanguage.
    ''' </summary>
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        If _NLS Is Nothing Then
            _NLS = New NLS
            _culture = SetMyLanguage("en-US")
        End If
        Return _culture
    End Function

    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        If _NLS Is Nothing Then _NLS = New NLS
        _culture = SetMyLanguage(Language)
    End Sub
    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return "ExpERP"
    End Function
    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return _ToolName
    End Function
    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function
    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return 12
    End Function
    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return "{74DE1C5B-B42A-4EB0-81FE-496BB8003600}"
    End Function
    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return 110
    End Function

    ''' <summary>
    ''' Returns the culture in effect: the requested one, en-US after a failed request for another
    ''' culture, or an empty string when en-US also fails. If the requested culture was en-US and it
    ''' failed, the value read from NLS.Language is kept. The name and description fall back to the
    ''' built-in English texts when their keys return a positive code.
    ''' </summary>
    Private Function SetMyLanguage(Culture As String) As String
        Dim rc As Integer
        Dim CActusCult As String
        _NLS.LangFilePath = ""
        _NLS.AppName = "ExpERP"
        _NLS.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _NLS.Language = Culture
        CActusCult = _NLS.Language
        If Not _NLS.LastError = "" Then
            MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation, "Export ERP")
            If Not Culture = "en-US" Then
                _NLS.Language = "en-US"
                If Not _NLS.LastError = "" Then
                    MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation, "Export ERP")
                    CActusCult = ""
                Else : CActusCult = "en-US" : End If
            End If
        End If
        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", rc)
        If rc > 0 Then _ToolName = "Export ERP"
        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", rc)
        If rc > 0 Then _ToolDescription = "Exports metadata to files for ERP import"
        Return CActusCult
    End Function
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim ErrText As String
        ErrText = ""
        If RC <> 0 Then
            If RC = 1 Then
                ErrText = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                ErrText = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                ErrText = "Value error: " & Tip
            End If
            MsgBox(ErrText, MsgBoxStyle.Exclamation, "Export ERP")
            FoundError = True
        End If

    End Sub
End Class
