' Stand-in: what the Surface Texture Summary tool (004) calls on Solid Edge beyond the members of 009's files:
' the application's status bar, window and active document type, the command's key press, the active sheet
' of a drawing with its surface texture symbols, text boxes, groups and paper size, and the model links of a
' drawing. Not Solid Edge: objects are kept in memory; the extent of a symbol or a text follows from its text
' size and its texts (0.6 x text size a character).
Namespace SolidEdgeConstants_VALRETIA

    Public Enum DimSurfTextureSymTypeConstants
        igSurfTextureMaterialRemovalProhibited = 1
        igSurfTextureBasic = 2
        igSurfTextureMaterialRemovalRequired = 3
        igSurfTextureMaterialRemovalProhibitedExtended = 4
        igSurfTextureBasicExtended = 5
        igSurfTextureMaterialRemovalRequiredExtended = 6
    End Enum

    Public Enum DimSurfTextureLaySymTypeConstants
        igSurfTextureLayNone = 1
    End Enum

    Public Enum PaperSizeConstants
        igIsoA5Tall = 26
        igIsoA5Wide = 27
        igIsoA4Tall = 28
        igIsoA4Wide = 29
        igIsoA3Tall = 30
        igIsoA3Wide = 31
        igIsoA2Tall = 32
        igIsoA2Wide = 33
        igIsoA1Tall = 34
        igIsoA1Wide = 35
        igIsoA0Tall = 36
        igIsoA0Wide = 37
        igIsoB5Tall = 38
        igIsoB5Wide = 39
        igIsoB4Tall = 40
        igIsoB4Wide = 41
        igIsoC5Tall = 42
        igIsoC5Wide = 43
        igIsoDLTall = 44
        igIsoDLWide = 45
        igIsoQuatroTall = 46
        igIsoQuatroWide = 47
    End Enum

End Namespace

Namespace SolidEdgeFramework_VALRETIA


End Namespace

Namespace SolidEdgeDraft_VALRETIA

    Partial Public Class DraftDocument
        ''' <summary>The models the drawing's views show; the host adds them with ModelLinks.Add.</summary>
        Public ReadOnly Property ModelLinks As New ModelLinks
    End Class

    Partial Public Class Sheet
        Public ReadOnly Property SurfaceFinishSymbols As New SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbols
    End Class

    Partial Public Class SheetSetup
        ''' <summary>A SolidEdgeConstants_VALRETIA.PaperSizeConstants value.</summary>
        Public Property SheetSizeOption As Integer = SolidEdgeConstants_VALRETIA.PaperSizeConstants.igIsoA3Wide
    End Class

    Public Class ModelLinks
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of ModelLink)

        ''' <summary>Host side: links a model document to the drawing.</summary>
        Public Overloads Function Add(ByVal ModelDocument As SolidEdgeFramework_VALRETIA.SolidEdgeDocument) As ModelLink
            Dim link As New ModelLink With {.ModelDocument = ModelDocument, .FileName = ModelDocument.FullName}
            MyBase.Add(link)
            Return link
        End Function
    End Class

    Public Class ModelLink
        Public Property ModelDocument As Object
        Public Property FileName As String
    End Class

End Namespace

Namespace SolidEdgeFrameworkSupport_VALRETIA

    Partial Public Class Group
        Public ReadOnly Property SurfaceFinishSymbols As New ItemList(Of SurfaceFinishSymbol)
    End Class

    Partial Public Class TextBox
        Public Sub Range(ByRef XMin As Double, ByRef YMin As Double, ByRef XMax As Double, ByRef YMax As Double)
            XMin = X
            YMin = Y
            XMax = X + Text.Length * Edit.TextSize * 0.6
            YMax = Y + Edit.TextSize
        End Sub
    End Class

    ''' <summary>Font and text size of a surface texture symbol.</summary>
    Public Class SymbolStyle
        Public Property Font As String = "Arial"
        Public Property TextSize As Double = 0.0035
    End Class

    Public Class SurfaceFinishSymbol
        Public Property SurfaceFinishSymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants
        Public Property SurfaceLaySymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants = SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants.igSurfTextureLayNone
        Public Property SamplingLength As String
        Public Property RoughnessWidthCutOff As String
        Public Property ProductionMethod As String
        Public Property MaximumRoughnessValue As String
        Public Property MinimumRoughnessValue As String
        Public Property Requirements As String
        Public Property MachiningAllowance As String
        Public Property CompressSymbolSize As Boolean
        Public ReadOnly Property Style As New SymbolStyle
        ''' <summary>Origin: the lower left corner of the symbol.</summary>
        Public Property X As Double
        Public Property Y As Double

        ''' <summary>The symbol is two text sizes wide plus its longest text, three text sizes high.</summary>
        Public Sub Range(ByRef XMin As Double, ByRef YMin As Double, ByRef XMax As Double, ByRef YMax As Double)
            Dim chars As Integer = 0
            For Each s As String In {SamplingLength, ProductionMethod, MaximumRoughnessValue, MinimumRoughnessValue, RoughnessWidthCutOff, MachiningAllowance}
                If s IsNot Nothing Then chars = Math.Max(chars, s.Length)
            Next
            XMin = X
            YMin = Y
            XMax = X + Style.TextSize * (2 + 0.6 * chars)
            YMax = Y + Style.TextSize * 3
        End Sub
    End Class

    Public Class SurfaceFinishSymbols
        Inherits ItemList(Of SurfaceFinishSymbol)

        ''' <summary>Places a new symbol of the given type with its origin at (x, y).</summary>
        Public Overloads Function Add(ByVal SymbolType As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants, ByVal x As Double, ByVal y As Double) As SurfaceFinishSymbol
            Dim s As New SurfaceFinishSymbol With {.SurfaceFinishSymbol = SymbolType, .X = x, .Y = y}
            MyBase.Add(s)
            Return s
        End Function
    End Class

End Namespace
