<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDimCount
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents LabelResult As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents CommandAbort As System.Windows.Forms.Button
	Public WithEvents CommandOK As System.Windows.Forms.Button
	Public WithEvents Text1 As System.Windows.Forms.TextBox
	Public WithEvents LabelText As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.LabelResult = New System.Windows.Forms.Label()
        Me.CommandAbort = New System.Windows.Forms.Button()
        Me.CommandOK = New System.Windows.Forms.Button()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.LabelText = New System.Windows.Forms.Label()
        Me.cbxSum = New System.Windows.Forms.CheckBox()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.LabelResult)
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(3, 12)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(138, 45)
        Me.Frame1.TabIndex = 4
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        'LabelResult
        '
        Me.LabelResult.BackColor = System.Drawing.SystemColors.Control
        Me.LabelResult.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelResult.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelResult.Location = New System.Drawing.Point(9, 13)
        Me.LabelResult.Name = "LabelResult"
        Me.LabelResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelResult.Size = New System.Drawing.Size(111, 23)
        Me.LabelResult.TabIndex = 5
        Me.LabelResult.Text = "Label2"
        Me.LabelResult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CommandAbort
        '
        Me.CommandAbort.BackColor = System.Drawing.SystemColors.Control
        Me.CommandAbort.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CommandAbort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandAbort.Location = New System.Drawing.Point(84, 110)
        Me.CommandAbort.Name = "CommandAbort"
        Me.CommandAbort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandAbort.Size = New System.Drawing.Size(67, 25)
        Me.CommandAbort.TabIndex = 3
        Me.CommandAbort.Text = "Command2"
        Me.CommandAbort.UseVisualStyleBackColor = False
        '
        'CommandOK
        '
        Me.CommandOK.BackColor = System.Drawing.SystemColors.Control
        Me.CommandOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommandOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommandOK.Location = New System.Drawing.Point(3, 110)
        Me.CommandOK.Name = "CommandOK"
        Me.CommandOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommandOK.Size = New System.Drawing.Size(75, 25)
        Me.CommandOK.TabIndex = 2
        Me.CommandOK.Text = "Command1"
        Me.CommandOK.UseVisualStyleBackColor = False
        '
        'Text1
        '
        Me.Text1.AcceptsReturn = True
        Me.Text1.BackColor = System.Drawing.SystemColors.Window
        Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text1.Location = New System.Drawing.Point(99, 82)
        Me.Text1.MaxLength = 0
        Me.Text1.Name = "Text1"
        Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text1.Size = New System.Drawing.Size(40, 20)
        Me.Text1.TabIndex = 1
        Me.Text1.Text = "Text1"
        '
        'LabelText
        '
        Me.LabelText.BackColor = System.Drawing.SystemColors.Control
        Me.LabelText.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelText.Location = New System.Drawing.Point(12, 82)
        Me.LabelText.Name = "LabelText"
        Me.LabelText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelText.Size = New System.Drawing.Size(66, 20)
        Me.LabelText.TabIndex = 0
        Me.LabelText.Text = "Label1"
        Me.LabelText.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxSum
        '
        Me.cbxSum.AutoSize = True
        Me.cbxSum.Location = New System.Drawing.Point(12, 63)
        Me.cbxSum.Name = "cbxSum"
        Me.cbxSum.Size = New System.Drawing.Size(81, 17)
        Me.cbxSum.TabIndex = 5
        Me.cbxSum.Text = "CheckBox1"
        Me.cbxSum.UseVisualStyleBackColor = True
        '
        'frmDimCount
        '
        Me.AcceptButton = Me.CommandOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.CommandAbort
        Me.ClientSize = New System.Drawing.Size(153, 138)
        Me.Controls.Add(Me.cbxSum)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.CommandAbort)
        Me.Controls.Add(Me.CommandOK)
        Me.Controls.Add(Me.Text1)
        Me.Controls.Add(Me.LabelText)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(10, 56)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDimCount"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.Text = "FormCount"
        Me.Frame1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbxSum As System.Windows.Forms.CheckBox
#End Region
End Class
