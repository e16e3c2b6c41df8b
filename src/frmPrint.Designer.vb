<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrint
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrint))
        Me.btnPage = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.picBox1 = New System.Windows.Forms.PictureBox
        Me.btnPrinter = New System.Windows.Forms.Button
        CType(Me.picBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnPage
        '
        Me.btnPage.Location = New System.Drawing.Point(213, 116)
        Me.btnPage.Name = "btnPage"
        Me.btnPage.Size = New System.Drawing.Size(101, 24)
        Me.btnPage.TabIndex = 2
        Me.btnPage.Text = "Page Setup..."
        Me.btnPage.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(346, 76)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(101, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(213, 76)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(101, 24)
        Me.btnPrint.TabIndex = 0
        Me.btnPrint.Text = "Print"
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(59, 26)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(406, 22)
        Me.lblMessage.TabIndex = 6
        Me.lblMessage.Text = "lblMessage"
        '
        'picBox1
        '
        Me.picBox1.BackColor = System.Drawing.Color.Transparent
        Me.picBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picBox1.Image = CType(resources.GetObject("picBox1.Image"), System.Drawing.Image)
        Me.picBox1.Location = New System.Drawing.Point(14, 16)
        Me.picBox1.Name = "picBox1"
        Me.picBox1.Size = New System.Drawing.Size(32, 32)
        Me.picBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBox1.TabIndex = 5
        Me.picBox1.TabStop = False
        '
        'btnPrinter
        '
        Me.btnPrinter.Location = New System.Drawing.Point(346, 116)
        Me.btnPrinter.Name = "btnPrinter"
        Me.btnPrinter.Size = New System.Drawing.Size(101, 24)
        Me.btnPrinter.TabIndex = 3
        Me.btnPrinter.Text = "Printer Setup..."
        Me.btnPrinter.UseVisualStyleBackColor = True
        '
        'frmPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(475, 151)
        Me.Controls.Add(Me.btnPrinter)
        Me.Controls.Add(Me.btnPage)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.picBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrint"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print Dialog"
        CType(Me.picBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnPage As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents picBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnPrinter As System.Windows.Forms.Button
End Class
