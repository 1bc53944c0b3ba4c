' Exposes a Solid Edge draft sheet's drawing views as a typed IEnumerable, so callers can use For
' Each or LINQ over them without casting each item.
#Region "Imports directives"
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA

Imports System.Runtime.InteropServices
Imports LanreBex.methods


#End Region

Namespace SolidEge.Extensions
Partial Friend Module SheetExtensions

    ''' <summary>
    ''' Enumerate DrawingView objects on this sheet.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Iterator Public Function DrawingViews(ByVal this As SolidEdgeDraft_VALRETIA.Sheet) As IEnumerable(Of SolidEdgeDraft_VALRETIA.DrawingView)
        ' The collection is only walked when the caller enumerates the result, not when the
        ' function is called.
        For Each drawingView As SolidEdgeDraft_VALRETIA.DrawingView In this.DrawingViews()
            Yield drawingView
        Next
    End Function



End Module
End Namespace
