' Stand-in: the document classes of Solid Edge's Draft, Part and Assembly interop. Each part adds the
' members it calls in a file of its own (Partial); constructors stay here.
Namespace SolidEdgeDraft_VALRETIA
    Partial Public Class DraftDocument
        Inherits SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        Public Sub New()
            Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument
            Name = "Draft1.dft"
        End Sub
    End Class
End Namespace

Namespace SolidEdgePart_VALRETIA
    Partial Public Class PartDocument
        Inherits SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        Public Sub New()
            Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument
            Name = "Part1.par"
        End Sub
    End Class

    Partial Public Class SheetMetalDocument
        Inherits SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        Public Sub New()
            Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument
            Name = "SheetMetal1.psm"
        End Sub
    End Class
End Namespace

Namespace SolidEdgeAssembly_VALRETIA
    Partial Public Class AssemblyDocument
        Inherits SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        Public Sub New()
            Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument
            Name = "Assembly1.asm"
        End Sub
    End Class
End Namespace
