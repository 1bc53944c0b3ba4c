Imports System.Text.RegularExpressions
Imports SolidEdgeFrameworkSupport_VALRETIA

''' <summary>
''' Draws the collective surface texture indication on the active sheet: the general symbol, followed by
''' the other symbols of the sheet in parentheses, as one group.
''' </summary>
Friend Module ModuleDrawSymbols

    ''' <summary>
    ''' Reads every surface texture symbol of the active sheet, drops those of the exclude lists, puts
    ''' the definitions in place of placeholder symbols, drops duplicates and sorts them; then draws
    ''' DefaultSymbol and "( ... )" at the start position of the sheet's paper size.
    ''' </summary>
    ''' <param name="Placeholders">Definitions of the placeholder symbols, e.g. "(x)Ra 6,3"</param>
    Friend Sub DrawSymbolsOnActiveSheet(ByVal DraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument, ByVal DefaultSymbol As SurfFinishSymb, ByVal Placeholders As List(Of String))
        Dim Prefs As ToolGlobalPreferences = ToolOptions.GlobalConfig
        Dim MySheet As SolidEdgeDraft_VALRETIA.Sheet = DraftDoc.ActiveSheet
        Dim RC As Integer

        Dim StartPoint As ToolGlobalPreferences.PaperSizeStartPoint = Prefs.StartPos.LookupByPaperSize(CType(MySheet.SheetSetup.SheetSizeOption, ToolGlobalPreferences.PaperSize))
        If StartPoint Is Nothing Then
            MsgBox(ToolNls.GetNLString("MessageText.NoStartPosition", RC, [Enum].GetName(GetType(SolidEdgeConstants_VALRETIA.PaperSizeConstants), MySheet.SheetSetup.SheetSizeOption)), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "SymCol")
            Exit Sub
        End If

        Dim Symbols As List(Of SurfFinishSymb) = GetSheetSymbols(MySheet, Prefs, Placeholders)

        ' draw from left to right
        Dim Drawn As New List(Of Object)
        Dim X As Double = StartPoint.StartX
        Dim Y As Double = StartPoint.StartY
        Drawn.Add(AddSymbol(MySheet, DefaultSymbol, Prefs, X, Y))
        X += Prefs.Gap1
        If Symbols.Count > 0 Then
            Drawn.Add(AddText(MySheet, "(", Prefs, X, Y))
            X += Prefs.Gap2
            For i As Integer = 0 To Symbols.Count - 1
                Drawn.Add(AddSymbol(MySheet, Symbols(i), Prefs, X, Y))
                If Prefs.DoCommas And i < Symbols.Count - 1 Then
                    Drawn.Add(AddText(MySheet, ",", Prefs, X, Y))
                End If
                X += Prefs.Gap2
            Next
            Drawn.Add(AddText(MySheet, ")", Prefs, X, Y))
        End If

        Dim SymbolGroup As SolidEdgeFrameworkSupport_VALRETIA.Group = MySheet.Groups.Add(Prefs.GroupName)
        SymbolGroup.AddToGroup(Drawn.Count, Drawn.ToArray)
    End Sub

    ''' <summary>
    ''' The symbols of the sheet to list in the parentheses, without excluded ones and duplicates,
    ''' placeholders replaced by their definitions, sorted (Ra, Rz, others).
    ''' </summary>
    Private Function GetSheetSymbols(ByVal MySheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal Prefs As ToolGlobalPreferences, ByVal Placeholders As List(Of String)) As List(Of SurfFinishSymb)
        Dim Ret As New List(Of SurfFinishSymb)
        Dim Keys As New List(Of String)
        Dim Definitions As List(Of SurfFinishSymb) = SurfFinishSymb.GetSymbolsForPlaceholders(Placeholders)
        If Definitions Is Nothing Then Definitions = New List(Of SurfFinishSymb)

        For Each SESymbol As SurfaceFinishSymbol In MySheet.SurfaceFinishSymbols
            Dim Symb As New SurfFinishSymb
            Symb.ReadValues(SESymbol)
            If IsExcluded(Symb.SamplingLength, Prefs.ListSurfaceRoughnessExcludes) Then Continue For
            If IsExcluded(Symb.ProductionMethod, Prefs.ListProductionMethodExcludes) Then Continue For

            Dim Key As String = Symb.Key
            If Symb.IsPlaceholder Then
                ' a placeholder stands for its definition; one without definition is left out
                Key = "(" & Symb.PlaceholderKey & ")"
                Symb = Definitions.FirstOrDefault(Function(d) d.PlaceholderKey = Symb.PlaceholderKey)
                If Symb Is Nothing Then Continue For
            End If
            If Not Keys.Contains(Key) Then
                Keys.Add(Key)
                Ret.Add(Symb)
            End If
        Next
        Ret.Sort()
        Return Ret
    End Function

    Private Function IsExcluded(ByVal Text As String, ByVal Patterns As List(Of String)) As Boolean
        If String.IsNullOrEmpty(Text) Or Patterns Is Nothing Then Return False
        Return Patterns.Any(Function(p) Not String.IsNullOrEmpty(p) AndAlso Regex.IsMatch(Text, p))
    End Function

    ''' <summary>
    ''' Places the symbol with its origin at (X, Y) and moves X to its right end.
    ''' </summary>
    Private Function AddSymbol(ByVal MySheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal Symb As SurfFinishSymb, ByVal Prefs As ToolGlobalPreferences, ByRef X As Double, ByVal Y As Double) As SurfaceFinishSymbol
        Dim XMin, YMin, XMax, YMax As Double
        Dim SESymbol As SurfaceFinishSymbol = MySheet.SurfaceFinishSymbols.Add(Symb.SurfaceFinishSymbol, X, Y)
        With SESymbol
            .SurfaceLaySymbol = Symb.SurfaceLaySymbol
            .SamplingLength = Symb.SamplingLength
            .RoughnessWidthCutOff = Symb.RoughnessWidthCutOff
            .ProductionMethod = Symb.ProductionMethod
            .MaximumRoughnessValue = Symb.MaximumRoughnessValue
            .MinimumRoughnessValue = Symb.MinimumRoughnessValue
            .MachiningAllowance = Symb.MachiningAllowance
            .CompressSymbolSize = Symb.IsCompact
            .Style.Font = Prefs.Font
            .Style.TextSize = Prefs.TextSize
            .Range(XMin, YMin, XMax, YMax)
        End With
        X = XMax
        Return SESymbol
    End Function

    ''' <summary>
    ''' Places the text with its lower left corner at (X, Y) and moves X to its right end.
    ''' </summary>
    Private Function AddText(ByVal MySheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal Text As String, ByVal Prefs As ToolGlobalPreferences, ByRef X As Double, ByVal Y As Double) As TextBox
        Dim XMin, YMin, XMax, YMax As Double
        Dim MyText As TextBox = MySheet.TextBoxes.Add(X, Y, 0)
        MyText.Edit.Font = Prefs.Font
        MyText.Edit.TextSize = Prefs.TextSize
        MyText.Text = Text
        MyText.Range(XMin, YMin, XMax, YMax)
        X = XMax
        Return MyText
    End Function

End Module
