<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTZGraph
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTZGraph))
        Me.cChart = New C1.Win.C1Chart.C1Chart
        CType(Me.cChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cChart
        '
        Me.cChart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cChart.BackColor = System.Drawing.Color.White
        Me.cChart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cChart.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.cChart.Location = New System.Drawing.Point(0, 0)
        Me.cChart.Name = "cChart"
        Me.cChart.PropBag = resources.GetString("cChart.PropBag")
        Me.cChart.Size = New System.Drawing.Size(446, 268)
        Me.cChart.TabIndex = 1
        '
        'frmTZGraph
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(446, 266)
        Me.Controls.Add(Me.cChart)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTZGraph"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmTZGraph"
        CType(Me.cChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cChart As C1.Win.C1Chart.C1Chart
End Class
