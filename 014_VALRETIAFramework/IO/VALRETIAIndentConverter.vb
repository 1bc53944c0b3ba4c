Namespace VALRETIA.Framework.IO

    ''' <summary>The indent (in characters) that log lines get while a caller raises it.</summary>
    Public Class VALRETIAIndentConverter
        Public Shared Property Indent As Integer
    End Class

End Namespace
