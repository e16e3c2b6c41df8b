<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChart_Options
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.cbo1 = New System.Windows.Forms.ComboBox
        Me.box1 = New System.Windows.Forms.GroupBox
        Me.cbox6 = New System.Windows.Forms.CheckBox
        Me.cbox5 = New System.Windows.Forms.CheckBox
        Me.cbox4 = New System.Windows.Forms.CheckBox
        Me.cbox3 = New System.Windows.Forms.CheckBox
        Me.cbox2 = New System.Windows.Forms.CheckBox
        Me.cbox1 = New System.Windows.Forms.CheckBox
        Me.cbox_Points = New System.Windows.Forms.CheckBox
        Me.btn_Accept = New System.Windows.Forms.Button
        Me.btn_Cancel = New System.Windows.Forms.Button
        Me.box1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Quadrant:"
        '
        'cbo1
        '
        Me.cbo1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbo1.FormattingEnabled = True
        Me.cbo1.Location = New System.Drawing.Point(18, 25)
        Me.cbo1.Name = "cbo1"
        Me.cbo1.Size = New System.Drawing.Size(151, 21)
        Me.cbo1.TabIndex = 1
        '
        'box1
        '
        Me.box1.Controls.Add(Me.cbox6)
        Me.box1.Controls.Add(Me.cbox5)
        Me.box1.Controls.Add(Me.cbox4)
        Me.box1.Controls.Add(Me.cbox3)
        Me.box1.Controls.Add(Me.cbox2)
        Me.box1.Controls.Add(Me.cbox1)
        Me.box1.Location = New System.Drawing.Point(18, 63)
        Me.box1.Name = "box1"
        Me.box1.Size = New System.Drawing.Size(373, 197)
        Me.box1.TabIndex = 2
        Me.box1.TabStop = False
        Me.box1.Text = "Series"
        '
        'cbox6
        '
        Me.cbox6.AutoSize = True
        Me.cbox6.Location = New System.Drawing.Point(16, 164)
        Me.cbox6.Name = "cbox6"
        Me.cbox6.Size = New System.Drawing.Size(59, 17)
        Me.cbox6.TabIndex = 5
        Me.cbox6.Text = "Serie 6"
        Me.cbox6.UseVisualStyleBackColor = True
        '
        'cbox5
        '
        Me.cbox5.AutoSize = True
        Me.cbox5.Location = New System.Drawing.Point(16, 137)
        Me.cbox5.Name = "cbox5"
        Me.cbox5.Size = New System.Drawing.Size(59, 17)
        Me.cbox5.TabIndex = 4
        Me.cbox5.Text = "Serie 5"
        Me.cbox5.UseVisualStyleBackColor = True
        '
        'cbox4
        '
        Me.cbox4.AutoSize = True
        Me.cbox4.Location = New System.Drawing.Point(16, 110)
        Me.cbox4.Name = "cbox4"
        Me.cbox4.Size = New System.Drawing.Size(59, 17)
        Me.cbox4.TabIndex = 3
        Me.cbox4.Text = "Serie 4"
        Me.cbox4.UseVisualStyleBackColor = True
        '
        'cbox3
        '
        Me.cbox3.AutoSize = True
        Me.cbox3.Location = New System.Drawing.Point(16, 83)
        Me.cbox3.Name = "cbox3"
        Me.cbox3.Size = New System.Drawing.Size(59, 17)
        Me.cbox3.TabIndex = 2
        Me.cbox3.Text = "Serie 3"
        Me.cbox3.UseVisualStyleBackColor = True
        '
        'cbox2
        '
        Me.cbox2.AutoSize = True
        Me.cbox2.Location = New System.Drawing.Point(16, 56)
        Me.cbox2.Name = "cbox2"
        Me.cbox2.Size = New System.Drawing.Size(59, 17)
        Me.cbox2.TabIndex = 1
        Me.cbox2.Text = "Serie 2"
        Me.cbox2.UseVisualStyleBackColor = True
        '
        'cbox1
        '
        Me.cbox1.AutoSize = True
        Me.cbox1.Location = New System.Drawing.Point(16, 29)
        Me.cbox1.Name = "cbox1"
        Me.cbox1.Size = New System.Drawing.Size(59, 17)
        Me.cbox1.TabIndex = 0
        Me.cbox1.Text = "Serie 1"
        Me.cbox1.UseVisualStyleBackColor = True
        '
        'cbox_Points
        '
        Me.cbox_Points.AutoSize = True
        Me.cbox_Points.Location = New System.Drawing.Point(18, 283)
        Me.cbox_Points.Name = "cbox_Points"
        Me.cbox_Points.Size = New System.Drawing.Size(85, 17)
        Me.cbox_Points.TabIndex = 3
        Me.cbox_Points.Text = "Show Points"
        Me.cbox_Points.UseVisualStyleBackColor = True
        '
        'btn_Accept
        '
        Me.btn_Accept.Location = New System.Drawing.Point(189, 276)
        Me.btn_Accept.Name = "btn_Accept"
        Me.btn_Accept.Size = New System.Drawing.Size(80, 28)
        Me.btn_Accept.TabIndex = 4
        Me.btn_Accept.Text = "&Accept"
        Me.btn_Accept.UseVisualStyleBackColor = True
        '
        'btn_Cancel
        '
        Me.btn_Cancel.Location = New System.Drawing.Point(292, 276)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(80, 28)
        Me.btn_Cancel.TabIndex = 5
        Me.btn_Cancel.Text = "&Cancel"
        Me.btn_Cancel.UseVisualStyleBackColor = True
        '
        'frmChart_Options
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(412, 328)
        Me.Controls.Add(Me.btn_Cancel)
        Me.Controls.Add(Me.btn_Accept)
        Me.Controls.Add(Me.cbox_Points)
        Me.Controls.Add(Me.box1)
        Me.Controls.Add(Me.cbo1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChart_Options"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmChart_Options"
        Me.box1.ResumeLayout(False)
        Me.box1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbo1 As System.Windows.Forms.ComboBox
    Friend WithEvents box1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbox3 As System.Windows.Forms.CheckBox
    Friend WithEvents cbox2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbox1 As System.Windows.Forms.CheckBox
    Friend WithEvents cbox6 As System.Windows.Forms.CheckBox
    Friend WithEvents cbox5 As System.Windows.Forms.CheckBox
    Friend WithEvents cbox4 As System.Windows.Forms.CheckBox
    Friend WithEvents cbox_Points As System.Windows.Forms.CheckBox
    Friend WithEvents btn_Accept As System.Windows.Forms.Button
    Friend WithEvents btn_Cancel As System.Windows.Forms.Button
End Class
