<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainGroups
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents ImageListButtons As System.Windows.Forms.ImageList
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainGroups))
Me.ImageListButtons = New System.Windows.Forms.ImageList(Me.components)
Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
Me.WindowFloat = New System.Windows.Forms.ToolStripMenuItem()
Me.ContextMenuGroups = New System.Windows.Forms.ContextMenuStrip(Me.components)
Me.TSMExpand = New System.Windows.Forms.ToolStripMenuItem()
Me.TSMCollapse = New System.Windows.Forms.ToolStripMenuItem()
Me.TSMWider = New System.Windows.Forms.ToolStripMenuItem()
Me.TSMSmaller = New System.Windows.Forms.ToolStripMenuItem()
Me.ImagesPin = New System.Windows.Forms.ImageList(Me.components)
Me.NaviGroup1 = New Guifreaks.Navisuite.NaviGroup(Me.components)
Me.NaviGroup2 = New Guifreaks.Navisuite.NaviGroup(Me.components)
Me.NaviGroup3 = New Guifreaks.Navisuite.NaviGroup(Me.components)
Me.NaviGroup4 = New Guifreaks.Navisuite.NaviGroup(Me.components)
Me.NaviGroup5 = New Guifreaks.Navisuite.NaviGroup(Me.components)
Me.NaviGroup6 = New Guifreaks.Navisuite.NaviGroup(Me.components)
Me.NaviGroup7 = New Guifreaks.Navisuite.NaviGroup(Me.components)
Me.NaviGroup8 = New Guifreaks.Navisuite.NaviGroup(Me.components)
Me.DropDwnToleranceDisplay = New System.Windows.Forms.ComboBox()
Me.ContextMenuAddFavorites = New System.Windows.Forms.ContextMenuStrip(Me.components)
Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
Me.ContextMenuRemoveFavorites = New System.Windows.Forms.ContextMenuStrip(Me.components)
Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
Me.MenuStrip1.SuspendLayout
Me.ContextMenuGroups.SuspendLayout
CType(Me.NaviGroup1,System.ComponentModel.ISupportInitialize).BeginInit
CType(Me.NaviGroup2,System.ComponentModel.ISupportInitialize).BeginInit
CType(Me.NaviGroup3,System.ComponentModel.ISupportInitialize).BeginInit
CType(Me.NaviGroup4,System.ComponentModel.ISupportInitialize).BeginInit
CType(Me.NaviGroup5,System.ComponentModel.ISupportInitialize).BeginInit
CType(Me.NaviGroup6,System.ComponentModel.ISupportInitialize).BeginInit
CType(Me.NaviGroup7,System.ComponentModel.ISupportInitialize).BeginInit
CType(Me.NaviGroup8,System.ComponentModel.ISupportInitialize).BeginInit
Me.NaviGroup8.SuspendLayout
Me.ContextMenuAddFavorites.SuspendLayout
Me.ContextMenuRemoveFavorites.SuspendLayout
Me.SuspendLayout
'
'ImageListButtons
'
Me.ImageListButtons.ImageStream = CType(resources.GetObject("ImageListButtons.ImageStream"),System.Windows.Forms.ImageListStreamer)
Me.ImageListButtons.TransparentColor = System.Drawing.Color.Transparent
Me.ImageListButtons.Images.SetKeyName(0, "")
Me.ImageListButtons.Images.SetKeyName(1, "")
Me.ImageListButtons.Images.SetKeyName(2, "")
Me.ImageListButtons.Images.SetKeyName(3, "")
Me.ImageListButtons.Images.SetKeyName(4, "")
Me.ImageListButtons.Images.SetKeyName(5, "")
Me.ImageListButtons.Images.SetKeyName(6, "")
Me.ImageListButtons.Images.SetKeyName(7, "")
Me.ImageListButtons.Images.SetKeyName(8, "")
Me.ImageListButtons.Images.SetKeyName(9, "")
Me.ImageListButtons.Images.SetKeyName(10, "")
Me.ImageListButtons.Images.SetKeyName(11, "")
Me.ImageListButtons.Images.SetKeyName(12, "")
Me.ImageListButtons.Images.SetKeyName(13, "")
Me.ImageListButtons.Images.SetKeyName(14, "")
Me.ImageListButtons.Images.SetKeyName(15, "")
Me.ImageListButtons.Images.SetKeyName(16, "")
Me.ImageListButtons.Images.SetKeyName(17, "")
Me.ImageListButtons.Images.SetKeyName(18, "")
Me.ImageListButtons.Images.SetKeyName(19, "")
Me.ImageListButtons.Images.SetKeyName(20, "")
Me.ImageListButtons.Images.SetKeyName(21, "")
Me.ImageListButtons.Images.SetKeyName(22, "")
Me.ImageListButtons.Images.SetKeyName(23, "")
Me.ImageListButtons.Images.SetKeyName(24, "")
Me.ImageListButtons.Images.SetKeyName(25, "")
Me.ImageListButtons.Images.SetKeyName(26, "")
Me.ImageListButtons.Images.SetKeyName(27, "")
Me.ImageListButtons.Images.SetKeyName(28, "")
Me.ImageListButtons.Images.SetKeyName(29, "")
Me.ImageListButtons.Images.SetKeyName(30, "")
Me.ImageListButtons.Images.SetKeyName(31, "")
Me.ImageListButtons.Images.SetKeyName(32, "")
Me.ImageListButtons.Images.SetKeyName(33, "")
Me.ImageListButtons.Images.SetKeyName(34, "")
Me.ImageListButtons.Images.SetKeyName(35, "")
Me.ImageListButtons.Images.SetKeyName(36, "")
Me.ImageListButtons.Images.SetKeyName(37, "")
Me.ImageListButtons.Images.SetKeyName(38, "")
Me.ImageListButtons.Images.SetKeyName(39, "")
Me.ImageListButtons.Images.SetKeyName(40, "")
Me.ImageListButtons.Images.SetKeyName(41, "")
Me.ImageListButtons.Images.SetKeyName(42, "")
Me.ImageListButtons.Images.SetKeyName(43, "")
Me.ImageListButtons.Images.SetKeyName(44, "")
Me.ImageListButtons.Images.SetKeyName(45, "")
Me.ImageListButtons.Images.SetKeyName(46, "")
Me.ImageListButtons.Images.SetKeyName(47, "")
Me.ImageListButtons.Images.SetKeyName(48, "")
Me.ImageListButtons.Images.SetKeyName(49, "")
Me.ImageListButtons.Images.SetKeyName(50, "")
Me.ImageListButtons.Images.SetKeyName(51, "")
Me.ImageListButtons.Images.SetKeyName(52, "")
Me.ImageListButtons.Images.SetKeyName(53, "")
Me.ImageListButtons.Images.SetKeyName(54, "Bohrungslegende")
Me.ImageListButtons.Images.SetKeyName(55, "12.bmp")
Me.ImageListButtons.Images.SetKeyName(56, "P_55.png")
Me.ImageListButtons.Images.SetKeyName(57, "P_56.png")
'
'MenuStrip1
'
Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WindowFloat})
Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
Me.MenuStrip1.Name = "MenuStrip1"
Me.MenuStrip1.Size = New System.Drawing.Size(321, 32)
Me.MenuStrip1.TabIndex = 8
Me.MenuStrip1.Text = "MenuStrip1"
'
'WindowFloat
'
Me.WindowFloat.BackColor = System.Drawing.SystemColors.ButtonFace
Me.WindowFloat.Checked = true
Me.WindowFloat.CheckOnClick = true
Me.WindowFloat.CheckState = System.Windows.Forms.CheckState.Checked
Me.WindowFloat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
Me.WindowFloat.Image = CType(resources.GetObject("WindowFloat.Image"),System.Drawing.Image)
Me.WindowFloat.ImageAlign = System.Drawing.ContentAlignment.TopLeft
Me.WindowFloat.Name = "WindowFloat"
Me.WindowFloat.Padding = New System.Windows.Forms.Padding(0)
Me.WindowFloat.Size = New System.Drawing.Size(28, 28)
Me.WindowFloat.Text = "Top"
'
'ContextMenuGroups
'
Me.ContextMenuGroups.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSMExpand, Me.TSMCollapse, Me.TSMWider, Me.TSMSmaller})
Me.ContextMenuGroups.Name = "ContextMenuStrip1"
Me.ContextMenuGroups.Size = New System.Drawing.Size(157, 92)
'
'TSMExpand
'
Me.TSMExpand.Name = "TSMExpand"
Me.TSMExpand.Size = New System.Drawing.Size(156, 22)
Me.TSMExpand.Text = "Alle aufklappen"
'
'TSMCollapse
'
Me.TSMCollapse.Name = "TSMCollapse"
Me.TSMCollapse.Size = New System.Drawing.Size(156, 22)
Me.TSMCollapse.Text = "Alle zuklappen"
'
'TSMWider
'
Me.TSMWider.Name = "TSMWider"
Me.TSMWider.Size = New System.Drawing.Size(156, 22)
Me.TSMWider.Text = "Breiter"
'
'TSMSmaller
'
Me.TSMSmaller.Name = "TSMSmaller"
Me.TSMSmaller.Size = New System.Drawing.Size(156, 22)
Me.TSMSmaller.Text = "Schmaler"
'
'ImagesPin
'
Me.ImagesPin.ImageStream = CType(resources.GetObject("ImagesPin.ImageStream"),System.Windows.Forms.ImageListStreamer)
Me.ImagesPin.TransparentColor = System.Drawing.Color.Transparent
Me.ImagesPin.Images.SetKeyName(0, "Pushpin_In.png")
Me.ImagesPin.Images.SetKeyName(1, "Pushpin_out.png")
'
'NaviGroup1
'
Me.NaviGroup1.Caption = "xx"
Me.NaviGroup1.Dock = System.Windows.Forms.DockStyle.Top
Me.NaviGroup1.Expanded = false
Me.NaviGroup1.HeaderContextMenuStrip = Me.ContextMenuGroups
Me.NaviGroup1.Location = New System.Drawing.Point(0, 32)
Me.NaviGroup1.Name = "NaviGroup1"
Me.NaviGroup1.Padding = New System.Windows.Forms.Padding(1, 22, 1, 1)
Me.NaviGroup1.Size = New System.Drawing.Size(321, 20)
Me.NaviGroup1.TabIndex = 9
Me.NaviGroup1.Text = "NaviGroup1"
'
'NaviGroup2
'
Me.NaviGroup2.Caption = Nothing
Me.NaviGroup2.Dock = System.Windows.Forms.DockStyle.Top
Me.NaviGroup2.Expanded = false
Me.NaviGroup2.HeaderContextMenuStrip = Me.ContextMenuGroups
Me.NaviGroup2.Location = New System.Drawing.Point(0, 52)
Me.NaviGroup2.Name = "NaviGroup2"
Me.NaviGroup2.Padding = New System.Windows.Forms.Padding(1, 22, 1, 1)
Me.NaviGroup2.Size = New System.Drawing.Size(321, 20)
Me.NaviGroup2.TabIndex = 10
Me.NaviGroup2.Text = "NaviGroup2"
'
'NaviGroup3
'
Me.NaviGroup3.Caption = Nothing
Me.NaviGroup3.Dock = System.Windows.Forms.DockStyle.Top
Me.NaviGroup3.Expanded = false
Me.NaviGroup3.HeaderContextMenuStrip = Me.ContextMenuGroups
Me.NaviGroup3.Location = New System.Drawing.Point(0, 72)
Me.NaviGroup3.Name = "NaviGroup3"
Me.NaviGroup3.Padding = New System.Windows.Forms.Padding(1, 22, 1, 1)
Me.NaviGroup3.Size = New System.Drawing.Size(321, 20)
Me.NaviGroup3.TabIndex = 11
Me.NaviGroup3.Text = "NaviGroup3"
'
'NaviGroup4
'
Me.NaviGroup4.Caption = Nothing
Me.NaviGroup4.Dock = System.Windows.Forms.DockStyle.Top
Me.NaviGroup4.Expanded = false
Me.NaviGroup4.HeaderContextMenuStrip = Me.ContextMenuGroups
Me.NaviGroup4.Location = New System.Drawing.Point(0, 92)
Me.NaviGroup4.Name = "NaviGroup4"
Me.NaviGroup4.Padding = New System.Windows.Forms.Padding(1, 22, 1, 1)
Me.NaviGroup4.Size = New System.Drawing.Size(321, 20)
Me.NaviGroup4.TabIndex = 12
Me.NaviGroup4.Text = "NaviGroup4"
'
'NaviGroup5
'
Me.NaviGroup5.Caption = Nothing
Me.NaviGroup5.Dock = System.Windows.Forms.DockStyle.Top
Me.NaviGroup5.Expanded = false
Me.NaviGroup5.HeaderContextMenuStrip = Me.ContextMenuGroups
Me.NaviGroup5.Location = New System.Drawing.Point(0, 112)
Me.NaviGroup5.Name = "NaviGroup5"
Me.NaviGroup5.Padding = New System.Windows.Forms.Padding(1, 22, 1, 1)
Me.NaviGroup5.Size = New System.Drawing.Size(321, 20)
Me.NaviGroup5.TabIndex = 13
Me.NaviGroup5.Text = "NaviGroup5"
'
'NaviGroup6
'
Me.NaviGroup6.Caption = Nothing
Me.NaviGroup6.Dock = System.Windows.Forms.DockStyle.Top
Me.NaviGroup6.HeaderContextMenuStrip = Me.ContextMenuGroups
Me.NaviGroup6.Location = New System.Drawing.Point(0, 132)
Me.NaviGroup6.Name = "NaviGroup6"
Me.NaviGroup6.Padding = New System.Windows.Forms.Padding(1, 22, 1, 1)
Me.NaviGroup6.Size = New System.Drawing.Size(321, 150)
Me.NaviGroup6.TabIndex = 14
Me.NaviGroup6.Text = "NaviGroup6"
'
'NaviGroup7
'
Me.NaviGroup7.Caption = Nothing
Me.NaviGroup7.Dock = System.Windows.Forms.DockStyle.Top
Me.NaviGroup7.Expanded = false
Me.NaviGroup7.ExpandedHeight = 113
Me.NaviGroup7.HeaderContextMenuStrip = Me.ContextMenuGroups
Me.NaviGroup7.Location = New System.Drawing.Point(0, 282)
Me.NaviGroup7.Name = "NaviGroup7"
Me.NaviGroup7.Padding = New System.Windows.Forms.Padding(1, 22, 1, 1)
Me.NaviGroup7.Size = New System.Drawing.Size(321, 20)
Me.NaviGroup7.TabIndex = 15
Me.NaviGroup7.Text = "NaviGroup7"
'
'NaviGroup8
'
Me.NaviGroup8.Caption = Nothing
Me.NaviGroup8.Controls.Add(Me.DropDwnToleranceDisplay)
Me.NaviGroup8.Dock = System.Windows.Forms.DockStyle.Top
Me.NaviGroup8.Expanded = false
Me.NaviGroup8.ExpandedHeight = 113
Me.NaviGroup8.HeaderContextMenuStrip = Me.ContextMenuGroups
Me.NaviGroup8.Location = New System.Drawing.Point(0, 302)
Me.NaviGroup8.Name = "NaviGroup8"
Me.NaviGroup8.Padding = New System.Windows.Forms.Padding(1, 22, 1, 1)
Me.NaviGroup8.Size = New System.Drawing.Size(321, 20)
Me.NaviGroup8.TabIndex = 16
Me.NaviGroup8.Text = "NaviGroup8"
'
'DropDwnToleranceDisplay
'
Me.DropDwnToleranceDisplay.Enabled = false
Me.DropDwnToleranceDisplay.FormattingEnabled = true
Me.DropDwnToleranceDisplay.Location = New System.Drawing.Point(51, 63)
Me.DropDwnToleranceDisplay.Name = "DropDwnToleranceDisplay"
Me.DropDwnToleranceDisplay.Size = New System.Drawing.Size(139, 21)
Me.DropDwnToleranceDisplay.TabIndex = 18
'
'ContextMenuAddFavorites
'
Me.ContextMenuAddFavorites.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToolStripMenuItem})
Me.ContextMenuAddFavorites.Name = "ContextMenuAddFavorites"
Me.ContextMenuAddFavorites.Size = New System.Drawing.Size(97, 26)
'
'AddToolStripMenuItem
'
Me.AddToolStripMenuItem.Name = "AddToolStripMenuItem"
Me.AddToolStripMenuItem.Size = New System.Drawing.Size(96, 22)
Me.AddToolStripMenuItem.Text = "Add"
'
'ContextMenuRemoveFavorites
'
Me.ContextMenuRemoveFavorites.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoveToolStripMenuItem})
Me.ContextMenuRemoveFavorites.Name = "ContextMenuRemoveFavorites"
Me.ContextMenuRemoveFavorites.Size = New System.Drawing.Size(118, 26)
'
'RemoveToolStripMenuItem
'
Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
Me.RemoveToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
Me.RemoveToolStripMenuItem.Text = "Remove"
'
'frmMainGroups
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
Me.ClientSize = New System.Drawing.Size(321, 435)
Me.Controls.Add(Me.NaviGroup8)
Me.Controls.Add(Me.NaviGroup7)
Me.Controls.Add(Me.NaviGroup6)
Me.Controls.Add(Me.NaviGroup5)
Me.Controls.Add(Me.NaviGroup4)
Me.Controls.Add(Me.NaviGroup3)
Me.Controls.Add(Me.NaviGroup2)
Me.Controls.Add(Me.NaviGroup1)
Me.Controls.Add(Me.MenuStrip1)
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
Me.Name = "frmMainGroups"
Me.ShowInTaskbar = false
Me.Text = "frmMainGroups"
Me.MenuStrip1.ResumeLayout(false)
Me.MenuStrip1.PerformLayout
Me.ContextMenuGroups.ResumeLayout(false)
CType(Me.NaviGroup1,System.ComponentModel.ISupportInitialize).EndInit
CType(Me.NaviGroup2,System.ComponentModel.ISupportInitialize).EndInit
CType(Me.NaviGroup3,System.ComponentModel.ISupportInitialize).EndInit
CType(Me.NaviGroup4,System.ComponentModel.ISupportInitialize).EndInit
CType(Me.NaviGroup5,System.ComponentModel.ISupportInitialize).EndInit
CType(Me.NaviGroup6,System.ComponentModel.ISupportInitialize).EndInit
CType(Me.NaviGroup7,System.ComponentModel.ISupportInitialize).EndInit
CType(Me.NaviGroup8,System.ComponentModel.ISupportInitialize).EndInit
Me.NaviGroup8.ResumeLayout(false)
Me.ContextMenuAddFavorites.ResumeLayout(false)
Me.ContextMenuRemoveFavorites.ResumeLayout(false)
Me.ResumeLayout(false)
Me.PerformLayout

End Sub
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents WindowFloat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuGroups As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ImagesPin As System.Windows.Forms.ImageList
    Friend WithEvents NaviGroup1 As Guifreaks.Navisuite.NaviGroup
    Friend WithEvents NaviGroup2 As Guifreaks.Navisuite.NaviGroup
    Friend WithEvents NaviGroup3 As Guifreaks.Navisuite.NaviGroup
    Friend WithEvents NaviGroup4 As Guifreaks.Navisuite.NaviGroup
    Friend WithEvents NaviGroup5 As Guifreaks.Navisuite.NaviGroup
    Friend WithEvents NaviGroup6 As Guifreaks.Navisuite.NaviGroup
    Friend WithEvents TSMExpand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSMWider As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSMSmaller As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSMCollapse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NaviGroup7 As Guifreaks.Navisuite.NaviGroup
    Friend WithEvents NaviGroup8 As Guifreaks.Navisuite.NaviGroup
    Friend WithEvents DropDwnToleranceDisplay As System.Windows.Forms.ComboBox
    Friend WithEvents ContextMenuAddFavorites As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ContextMenuRemoveFavorites As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region
End Class
