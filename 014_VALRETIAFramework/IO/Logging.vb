Namespace VALRETIA.Framework.IO

    ''' <summary>A log the helper classes can be handed (SEVariables.Logging); they log through log4net.</summary>
    Public Class Logging
    End Class

End Namespace
