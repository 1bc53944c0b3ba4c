'''<summary>
''' Interaction logic for UserControl1.xaml
'''</summary>
Partial Public Class UserControl1
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Loads the markup from UserControl1.xaml; without it the control stays empty.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
