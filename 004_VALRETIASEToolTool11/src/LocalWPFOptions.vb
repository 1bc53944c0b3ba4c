Imports VALRETIA.SolidEdge.Model

''' <summary>
''' Data of the surface dialog (DataContext of UCSurface): the symbol types and the value lists of the
''' preferences, and the choices last made on the sheet, which are kept in attributes of the sheet.
''' </summary>
Public Class LocalWPFOptions

    Private Const ATTR_LIST_NAME As String = "SymCol"
    Private Const ATTR_SYMBOL_INDEX As String = "SymbolIndex"
    Private Const ATTR_PRODUCTION_METHOD As String = "ProductionMethod"
    Private Const ATTR_SURFACE_ROUGHNESS As String = "SurfaceRoughness"

    ''' <summary>Texts of the symbol types in the order of comboSymbol (see SurfaceDialog.GetStartSymbol).</summary>
    Public ReadOnly Property SymbolTypes As New List(Of String)
    Public ReadOnly Property ProductionMethods As List(Of String)
    Public ReadOnly Property SurfaceRoughnesses As List(Of String)
    Public ReadOnly Property Nls As VALRETIA.Framework.Text.NLS

    Public Property SymbolIndex As Integer = 0
    Public Property ProductionMethod As String = ""
    Public Property SurfaceRoughness As String = ""

    Public Sub New(ByVal Prefs As ToolGlobalPreferences, ByVal Nls As VALRETIA.Framework.Text.NLS, ByVal MySheet As SolidEdgeDraft_VALRETIA.Sheet)
        Dim RC As Integer
        Me.Nls = Nls
        For i As Integer = 1 To 3
            SymbolTypes.Add(Nls.GetNLString("SurfaceDialog.SymbolType" & i, RC))
        Next
        ProductionMethods = Prefs.ListProductionMethod
        SurfaceRoughnesses = Prefs.ListSurfaceRoughness

        ' the choices stored on the sheet
        Dim SeAttr As New SEAttributes With {.AttributeListName = ATTR_LIST_NAME}
        If SeAttr.AttributesCount(MySheet) > 0 Then
            Integer.TryParse(SeAttr.GetAttributeByName(MySheet, ATTR_SYMBOL_INDEX), SymbolIndex)
            ProductionMethod = SeAttr.GetAttributeByName(MySheet, ATTR_PRODUCTION_METHOD)
            SurfaceRoughness = SeAttr.GetAttributeByName(MySheet, ATTR_SURFACE_ROUGHNESS)
        End If
    End Sub

    ''' <summary>
    ''' Stores the choices on the sheet; the next dialog on this sheet starts with them.
    ''' </summary>
    Public Sub SaveDataToSheet(ByVal MySheet As SolidEdgeDraft_VALRETIA.Sheet)
        Dim SeAttr As New SEAttributes With {.AttributeListName = ATTR_LIST_NAME}
        SeAttr.SetAttributeByName(MySheet, ATTR_SYMBOL_INDEX, SymbolIndex.ToString)
        SeAttr.SetAttributeByName(MySheet, ATTR_PRODUCTION_METHOD, ProductionMethod)
        SeAttr.SetAttributeByName(MySheet, ATTR_SURFACE_ROUGHNESS, SurfaceRoughness)
    End Sub

End Class
