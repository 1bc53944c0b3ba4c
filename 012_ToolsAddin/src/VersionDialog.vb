''' <summary>
''' Tells the user about a newer version whose text is held in NewVersion. Set NewVersion before the
''' form loads, because Load formats it into the localized message. The checkbox writes the hide
''' preference to m_AddinTools. The link label opens the same localized string that it displays.
''' </summary>
Friend Class VersionDialog
    Private _NewVersion As String

    Public Property NewVersion() As String
        Get
            Return Me._NewVersion
        End Get
        Set(value As String)
            _NewVersion = value
        End Set
    End Property


    Private Sub VersionDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim RC As Integer
        ' RC receives a return code that is ignored here.
        LblVALRETIALink.Text = m_NLS.GetNLString("VALRETIAToolsAddin.DownLoadLink", RC)
        ChkHideThisDialog.Text = m_NLS.GetNLString("VALRETIAToolsAddin.HideVersionDialog", RC)
        TxtVersionInfo.Text = m_NLS.GetNLString("VALRETIAToolsAddin.NewerVersionDetected", RC, NewVersion)
    End Sub


    Private Sub ChkHideThisDialog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkHideThisDialog.CheckedChanged
        ' The preference is written on every toggle, not only when the dialog closes with OK.
        m_AddinTools.HideNewVersionMessage = ChkHideThisDialog.Checked
    End Sub

    Private Sub LblVALRETIALink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LblVALRETIALink.LinkClicked
        Dim RC As Integer
        ' This key is the same one used for the label text, so the URL opened is the shown text.
        System.Diagnostics.Process.Start(m_NLS.GetNLString("VALRETIAToolsAddin.DownLoadLink", RC))
    End Sub

    Private Sub VersionDialog_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Clicking the form background dismisses it as OK, the same as the button does.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
