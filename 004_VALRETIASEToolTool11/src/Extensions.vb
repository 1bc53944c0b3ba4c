Imports System.Runtime.CompilerServices

Friend Module Extensions

    ''' <summary>
    ''' The first start position of the list for the paper size, Nothing when the size is not in the list.
    ''' </summary>
    <Extension()>
    Friend Function LookupByPaperSize(ByVal StartPositions As List(Of ToolGlobalPreferences.PaperSizeStartPoint), ByVal Size As ToolGlobalPreferences.PaperSize) As ToolGlobalPreferences.PaperSizeStartPoint
        Return StartPositions.FirstOrDefault(Function(sp) sp.SizeName = Size)
    End Function

End Module
