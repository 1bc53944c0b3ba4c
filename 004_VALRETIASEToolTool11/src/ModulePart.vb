Imports VALRETIA.SolidEdge.Basic

''' <summary>
''' The model behind a drawing (the document of its first model link) and the symbol texts its file
''' properties hold.
''' </summary>
Friend Module ModulePart

    ''' <summary>
    ''' True when the drawing shows a model the preferences allow (a part, or an assembly with
    ''' AllowAssemblyDrawings). UseModelBasedSymbolText comes back True when the model names no general
    ''' symbol (property PropertyNameForDefaultSymbol empty): then the user is asked for it.
    ''' </summary>
    ''' <param name="ShowMessage">True: an error is shown here as well as returned in errText</param>
    Friend Function IsModelLinkOK(ByVal DraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument, ByVal Prefs As ToolGlobalPreferences, ByVal Nls As VALRETIA.Framework.Text.NLS,
                                  ByVal ShowMessage As Boolean, ByRef UseModelBasedSymbolText As Boolean, ByRef errText As String) As Boolean
        Dim RC As Integer
        Dim ModelDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = GetModelDocument(DraftDoc)

        UseModelBasedSymbolText = False
        errText = ""
        If ModelDoc Is Nothing Then
            errText = Nls.GetNLString("MessageText.NoModelLink", RC)
        ElseIf ModelDoc.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument And Not Prefs.AllowAssemblyDrawings Then
            errText = Nls.GetNLString("MessageText.AssemblyDrawing", RC, ModelDoc.Name)
        Else
            UseModelBasedSymbolText = (SEProperties.GetDocCustomProperty(ModelDoc, Prefs.PropertyNameForDefaultSymbol) = "")
            Return True
        End If
        If ShowMessage Then MsgBox(errText, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "SymCol")
        Return False
    End Function

    ''' <summary>
    ''' Reads the general symbol (property PropertyNameForDefaultSymbol) and the placeholder
    ''' definitions (property PropertyNameForPlaceholders, several separated by "|") of the model.
    ''' </summary>
    Friend Function getPartInfos(ByVal DraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument, ByVal Prefs As ToolGlobalPreferences, ByVal Nls As VALRETIA.Framework.Text.NLS,
                                 ByRef symbolText As String, ByRef placeholders As List(Of String), ByRef errText As String) As Boolean
        Dim RC As Integer
        Dim ModelDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = GetModelDocument(DraftDoc)

        errText = ""
        If ModelDoc Is Nothing Then
            errText = Nls.GetNLString("MessageText.NoModelLink", RC)
            Return False
        End If
        symbolText = SEProperties.GetDocCustomProperty(ModelDoc, Prefs.PropertyNameForDefaultSymbol).Trim
        If symbolText = "" Then
            errText = Nls.GetNLString("MessageText.NoModelProperty", RC, Prefs.PropertyNameForDefaultSymbol, ModelDoc.Name)
            Return False
        End If
        placeholders = SEProperties.GetDocCustomProperty(ModelDoc, Prefs.PropertyNameForPlaceholders).Split("|"c).ToList
        Return True
    End Function

    Private Function GetModelDocument(ByVal DraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument) As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        If DraftDoc Is Nothing OrElse DraftDoc.ModelLinks.Count = 0 Then Return Nothing
        Return TryCast(DraftDoc.ModelLinks.Item(1).ModelDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
    End Function

End Module
