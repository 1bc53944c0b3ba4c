''' <summary>
''' Code-behind class for the table preview view, adding no logic.
''' </summary>
Public Class TablePreview

End Class
