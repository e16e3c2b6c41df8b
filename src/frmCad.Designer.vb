<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCad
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
        Me.components = New System.ComponentModel.Container
        Me.picSite = New System.Windows.Forms.PictureBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.lblPeriod = New System.Windows.Forms.ToolStripLabel
        Me.cboPeriod_List = New System.Windows.Forms.ToolStripComboBox
        Me.btnHistory = New System.Windows.Forms.ToolStripButton
        CType(Me.picSite, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'picSite
        '
        Me.picSite.BackColor = System.Drawing.Color.White
        Me.picSite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picSite.Name = "picSite"
        Me.picSite.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picSite.TabIndex = 0
        Me.picSite.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblPeriod, Me.cboPeriod_List, Me.btnHistory})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.TabIndex = 1
        '
        'lblPeriod
        '
        Me.lblPeriod.Name = "lblPeriod"
        Me.lblPeriod.Text = "Period:"
        '
        'cboPeriod_List
        '
        Me.cboPeriod_List.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPeriod_List.Name = "cboPeriod_List"
        Me.cboPeriod_List.Size = New System.Drawing.Size(120, 25)
        Me.cboPeriod_List.ToolTipText = "Select the period of the loads and excavations shown"
        '
        'btnHistory
        '
        Me.btnHistory.CheckOnClick = True
        Me.btnHistory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnHistory.Name = "btnHistory"
        Me.btnHistory.Text = "History"
        Me.btnHistory.ToolTipText = "Also show the loads and excavations of earlier periods"
        '
        'frmCad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 450)
        Me.Controls.Add(Me.picSite)
        Me.Controls.Add(Me.ToolStrip1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCad"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Site Plan"
        CType(Me.picSite, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picSite As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblPeriod As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cboPeriod_List As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnHistory As System.Windows.Forms.ToolStripButton
End Class
