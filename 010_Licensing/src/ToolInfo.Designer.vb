<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToolInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.DataListView = New BrightIdeasSoftware.ObjectListView()
        Me.GlobalListView = New BrightIdeasSoftware.ObjectListView()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.DataListView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GlobalListView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.Location = New System.Drawing.Point(483, 308)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Button1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.DataListView, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.GlobalListView, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(561, 335)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'DataListView
        '
        Me.DataListView.CellEditUseWholeCell = False
        Me.DataListView.Cursor = System.Windows.Forms.Cursors.Default
        Me.DataListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataListView.HighlightBackgroundColor = System.Drawing.Color.Empty
        Me.DataListView.HighlightForegroundColor = System.Drawing.Color.Empty
        Me.DataListView.Location = New System.Drawing.Point(3, 103)
        Me.DataListView.Name = "DataListView"
        Me.DataListView.Size = New System.Drawing.Size(555, 199)
        Me.DataListView.TabIndex = 3
        Me.DataListView.UseCompatibleStateImageBehavior = False
        Me.DataListView.View = System.Windows.Forms.View.Details
        '
        'GlobalListView
        '
        Me.GlobalListView.CellEditUseWholeCell = False
        Me.GlobalListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GlobalListView.HighlightBackgroundColor = System.Drawing.Color.Empty
        Me.GlobalListView.HighlightForegroundColor = System.Drawing.Color.Empty
        Me.GlobalListView.Location = New System.Drawing.Point(3, 3)
        Me.GlobalListView.Name = "GlobalListView"
        Me.GlobalListView.Size = New System.Drawing.Size(555, 94)
        Me.GlobalListView.TabIndex = 4
        Me.GlobalListView.UseCompatibleStateImageBehavior = False
        Me.GlobalListView.View = System.Windows.Forms.View.Details
        '
        'ToolInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button1
        Me.ClientSize = New System.Drawing.Size(561, 335)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ToolInfo"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "ToolInfo"
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.DataListView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GlobalListView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DataListView As BrightIdeasSoftware.ObjectListView
    Friend WithEvents GlobalListView As BrightIdeasSoftware.ObjectListView
End Class
