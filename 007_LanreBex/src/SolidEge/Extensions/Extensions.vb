#Region "Imports"

Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA

#End Region

Namespace SolidEge.Extensions

#Region "SheetExtensions"

    Module SheetExtensions

        ''' <summary>
        ''' The body runs lazily, so DrawingViews is read only once enumeration starts, not at the
        ''' call.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()> _
            <System.Diagnostics.DebuggerStepThrough()> _
        Public Iterator Function EnumerateDrawingViews(ByVal thisSheet As SolidEdgeDraft_VALRETIA.Sheet) As IEnumerable(Of SolidEdgeDraft_VALRETIA.DrawingView)
            For Each View As DrawingView In thisSheet.DrawingViews
                Yield View
            Next
        End Function

    End Module

#End Region

#Region "LayerExtensions"

    Module LayerExtensions

        ''' <summary>
        ''' Searches the Layerscollection for the layer named "Name".
        ''' </summary>
        ''' <param name="Name"></param>
        ''' <returns>If a matching Layer exists it is returned, otherwise "nothing" is returned.</returns>
        <System.Runtime.CompilerServices.Extension()> _
        Public Function LookupByName(ByVal ThisLayers As SolidEdgeFramework_VALRETIA.Layers, Name As String) As SolidEdgeFramework_VALRETIA.Layer

            If ThisLayers Is Nothing Then Return Nothing

            ' Items are indexed from 1 through Count; an empty collection skips the loop and
            ' returns Nothing.
            For i = 1 To ThisLayers.Count
                ' Case is ignored, so "dims" finds a layer named "DIMS". The first match wins, and
                ' a Nothing name never matches.
                If ThisLayers.Item(i).Name.Equals(Name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return ThisLayers.Item(i)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Checks if a Layer named "Name" exists in "ThisLayers".
        ''' </summary>
        ''' <param name="Name"></param>
        ''' <returns>True when a Layer named "Name" is found, false otherwise.</returns>
        <System.Runtime.CompilerServices.Extension()> _
        Public Function ContainsName(ByVal ThisLayers As SolidEdgeFramework_VALRETIA.Layers, Name As String) As Boolean

            If ThisLayers Is Nothing Then Return False

            ' Same case-insensitive scan from 1 as LookupByName.
            For i = 1 To ThisLayers.Count
                If ThisLayers.Item(i).Name.Equals(Name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function

    End Module

#End Region

End Namespace
