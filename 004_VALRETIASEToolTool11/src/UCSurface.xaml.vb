Imports System.Windows

Partial Public Class UCSurface
    ''' <summary>
    ''' The item order in comboSymbol must match the index mapping in GetStartSymbol.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
