<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInput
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
        Me.grid = New System.Windows.Forms.DataGridView
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnInsert_Above = New System.Windows.Forms.ToolStripButton
        Me.btnInsert_Below = New System.Windows.Forms.ToolStripButton
        Me.btnDelete_Record = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnDelete_All = New System.Windows.Forms.ToolStripButton
        CType(Me.grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grid
        '
        Me.grid.AllowUserToAddRows = False
        Me.grid.AllowUserToDeleteRows = False
        Me.grid.AllowUserToResizeRows = False
        Me.grid.BackgroundColor = System.Drawing.SystemColors.Control
        Me.grid.ColumnHeadersVisible = False
        Me.grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grid.MultiSelect = False
        Me.grid.Name = "grid"
        Me.grid.RowHeadersVisible = False
        Me.grid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnInsert_Above, Me.btnInsert_Below, Me.btnDelete_Record, Me.ToolStripSeparator1, Me.btnDelete_All})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'btnInsert_Above
        '
        Me.btnInsert_Above.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnInsert_Above.Name = "btnInsert_Above"
        Me.btnInsert_Above.Text = "Insert Above"
        Me.btnInsert_Above.ToolTipText = "Insert a record above the selected record"
        '
        'btnInsert_Below
        '
        Me.btnInsert_Below.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnInsert_Below.Name = "btnInsert_Below"
        Me.btnInsert_Below.Text = "Insert Below"
        Me.btnInsert_Below.ToolTipText = "Insert a record below the selected record"
        '
        'btnDelete_Record
        '
        Me.btnDelete_Record.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDelete_Record.Name = "btnDelete_Record"
        Me.btnDelete_Record.Text = "Delete"
        Me.btnDelete_Record.ToolTipText = "Delete the selected record"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'btnDelete_All
        '
        Me.btnDelete_All.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDelete_All.Name = "btnDelete_All"
        Me.btnDelete_All.Text = "Delete All"
        Me.btnDelete_All.ToolTipText = "Reset all records"
        '
        'frmInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(450, 400)
        Me.Controls.Add(Me.grid)
        Me.Controls.Add(Me.ToolStrip1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInput"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmInput"
        CType(Me.grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grid As System.Windows.Forms.DataGridView
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnInsert_Above As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnInsert_Below As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDelete_Record As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnDelete_All As System.Windows.Forms.ToolStripButton
End Class
