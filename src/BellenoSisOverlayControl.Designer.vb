<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BellenoSisOverlayControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Me.lstOverlays = New System.Windows.Forms.CheckedListBox
        Me.mnuRightClick = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomExtentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetUniqueKeyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cmbUniqueKeyOptions = New System.Windows.Forms.ToolStripComboBox
        Me.mnuRightClick.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstOverlays
        '
        Me.lstOverlays.ContextMenuStrip = Me.mnuRightClick
        Me.lstOverlays.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstOverlays.FormattingEnabled = True
        Me.lstOverlays.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.lstOverlays.Location = New System.Drawing.Point(0, 0)
        Me.lstOverlays.Name = "lstOverlays"
        Me.lstOverlays.Size = New System.Drawing.Size(150, 139)
        Me.lstOverlays.TabIndex = 0
        '
        'mnuRightClick
        '
        Me.mnuRightClick.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RenameToolStripMenuItem, Me.ZoomExtentsToolStripMenuItem, Me.SetUniqueKeyToolStripMenuItem})
        Me.mnuRightClick.Name = "mnuRightClick"
        Me.mnuRightClick.Size = New System.Drawing.Size(154, 70)
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.RenameToolStripMenuItem.Text = "Rename"
        '
        'ZoomExtentsToolStripMenuItem
        '
        Me.ZoomExtentsToolStripMenuItem.Name = "ZoomExtentsToolStripMenuItem"
        Me.ZoomExtentsToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.ZoomExtentsToolStripMenuItem.Text = "Zoom Extents"
        '
        'SetUniqueKeyToolStripMenuItem
        '
        Me.SetUniqueKeyToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmbUniqueKeyOptions})
        Me.SetUniqueKeyToolStripMenuItem.Enabled = False
        Me.SetUniqueKeyToolStripMenuItem.Name = "SetUniqueKeyToolStripMenuItem"
        Me.SetUniqueKeyToolStripMenuItem.Size = New System.Drawing.Size(153, 22)
        Me.SetUniqueKeyToolStripMenuItem.Text = "Set Unique Key"
        '
        'cmbUniqueKeyOptions
        '
        Me.cmbUniqueKeyOptions.Name = "cmbUniqueKeyOptions"
        Me.cmbUniqueKeyOptions.Size = New System.Drawing.Size(121, 23)
        '
        'BellenoSisOverlayControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lstOverlays)
        Me.Name = "BellenoSisOverlayControl"
        Me.mnuRightClick.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstOverlays As System.Windows.Forms.CheckedListBox
    Friend WithEvents mnuRightClick As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomExtentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetUniqueKeyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbUniqueKeyOptions As System.Windows.Forms.ToolStripComboBox

End Class
