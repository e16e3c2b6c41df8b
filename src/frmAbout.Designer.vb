<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.tab1 = New System.Windows.Forms.TabControl
        Me.tabpage1 = New System.Windows.Forms.TabPage
        Me.lbl_warning = New System.Windows.Forms.Label
        Me.lbl_line = New System.Windows.Forms.Label
        Me.panel1 = New System.Windows.Forms.Panel
        Me.btnManage = New System.Windows.Forms.Button
        Me.lbl_expiration = New System.Windows.Forms.Label
        Me.lbl_Registration = New System.Windows.Forms.Label
        Me.lbl_Serial = New System.Windows.Forms.Label
        Me.lbl_version = New System.Windows.Forms.Label
        Me.lbl_company = New System.Windows.Forms.Label
        Me.lbl_host = New System.Windows.Forms.Label
        Me.lbl_licence = New System.Windows.Forms.Label
        Me.lbl_copyright = New System.Windows.Forms.Label
        Me.About_Pic = New System.Windows.Forms.PictureBox
        Me.tabpage2 = New System.Windows.Forms.TabPage
        Me.list_history = New System.Windows.Forms.ListBox
        Me.btnExit = New System.Windows.Forms.Button
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.tab1.SuspendLayout()
        Me.tabpage1.SuspendLayout()
        Me.panel1.SuspendLayout()
        CType(Me.About_Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabpage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'tab1
        '
        Me.tab1.Controls.Add(Me.tabpage1)
        Me.tab1.Controls.Add(Me.tabpage2)
        Me.tab1.Location = New System.Drawing.Point(16, 15)
        Me.tab1.Margin = New System.Windows.Forms.Padding(4)
        Me.tab1.Multiline = True
        Me.tab1.Name = "tab1"
        Me.tab1.SelectedIndex = 0
        Me.tab1.ShowToolTips = True
        Me.tab1.Size = New System.Drawing.Size(707, 487)
        Me.tab1.TabIndex = 0
        '
        'tabpage1
        '
        Me.tabpage1.BackColor = System.Drawing.SystemColors.Control
        Me.tabpage1.Controls.Add(Me.lbl_warning)
        Me.tabpage1.Controls.Add(Me.lbl_line)
        Me.tabpage1.Controls.Add(Me.panel1)
        Me.tabpage1.Controls.Add(Me.lbl_licence)
        Me.tabpage1.Controls.Add(Me.lbl_copyright)
        Me.tabpage1.Controls.Add(Me.About_Pic)
        Me.tabpage1.Location = New System.Drawing.Point(4, 25)
        Me.tabpage1.Margin = New System.Windows.Forms.Padding(4)
        Me.tabpage1.Name = "tabpage1"
        Me.tabpage1.Padding = New System.Windows.Forms.Padding(4)
        Me.tabpage1.Size = New System.Drawing.Size(699, 458)
        Me.tabpage1.TabIndex = 0
        Me.tabpage1.Text = "About"
        '
        'lbl_warning
        '
        Me.lbl_warning.Location = New System.Drawing.Point(17, 384)
        Me.lbl_warning.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_warning.Name = "lbl_warning"
        Me.lbl_warning.Size = New System.Drawing.Size(651, 59)
        Me.lbl_warning.TabIndex = 10
        Me.lbl_warning.Text = "lbl_warning"
        '
        'lbl_line
        '
        Me.lbl_line.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lbl_line.Location = New System.Drawing.Point(21, 370)
        Me.lbl_line.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_line.Name = "lbl_line"
        Me.lbl_line.Size = New System.Drawing.Size(647, 1)
        Me.lbl_line.TabIndex = 9
        '
        'panel1
        '
        Me.panel1.AutoSize = True
        Me.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panel1.Controls.Add(Me.btnManage)
        Me.panel1.Controls.Add(Me.lbl_expiration)
        Me.panel1.Controls.Add(Me.lbl_Registration)
        Me.panel1.Controls.Add(Me.lbl_Serial)
        Me.panel1.Controls.Add(Me.lbl_version)
        Me.panel1.Controls.Add(Me.lbl_company)
        Me.panel1.Controls.Add(Me.lbl_host)
        Me.panel1.Location = New System.Drawing.Point(21, 148)
        Me.panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(645, 207)
        Me.panel1.TabIndex = 4
        '
        'btnManage
        '
        Me.btnManage.Location = New System.Drawing.Point(517, 12)
        Me.btnManage.Margin = New System.Windows.Forms.Padding(4)
        Me.btnManage.Name = "btnManage"
        Me.btnManage.Size = New System.Drawing.Size(107, 34)
        Me.btnManage.TabIndex = 0
        Me.btnManage.Text = "&Manage..."
        Me.btnManage.UseVisualStyleBackColor = True
        '
        'lbl_expiration
        '
        Me.lbl_expiration.AutoSize = True
        Me.lbl_expiration.Location = New System.Drawing.Point(16, 172)
        Me.lbl_expiration.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_expiration.Name = "lbl_expiration"
        Me.lbl_expiration.Size = New System.Drawing.Size(91, 17)
        Me.lbl_expiration.TabIndex = 9
        Me.lbl_expiration.Text = "lbl_expiration"
        '
        'lbl_Registration
        '
        Me.lbl_Registration.AutoSize = True
        Me.lbl_Registration.Location = New System.Drawing.Point(16, 140)
        Me.lbl_Registration.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_Registration.Name = "lbl_Registration"
        Me.lbl_Registration.Size = New System.Drawing.Size(106, 17)
        Me.lbl_Registration.TabIndex = 8
        Me.lbl_Registration.Text = "lbl_Registration"
        '
        'lbl_Serial
        '
        Me.lbl_Serial.AutoSize = True
        Me.lbl_Serial.Location = New System.Drawing.Point(16, 108)
        Me.lbl_Serial.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_Serial.Name = "lbl_Serial"
        Me.lbl_Serial.Size = New System.Drawing.Size(66, 17)
        Me.lbl_Serial.TabIndex = 7
        Me.lbl_Serial.Text = "lbl_Serial"
        '
        'lbl_version
        '
        Me.lbl_version.AutoSize = True
        Me.lbl_version.Location = New System.Drawing.Point(16, 76)
        Me.lbl_version.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_version.Name = "lbl_version"
        Me.lbl_version.Size = New System.Drawing.Size(76, 17)
        Me.lbl_version.TabIndex = 6
        Me.lbl_version.Text = "lbl_version"
        '
        'lbl_company
        '
        Me.lbl_company.AutoSize = True
        Me.lbl_company.Location = New System.Drawing.Point(16, 44)
        Me.lbl_company.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_company.Name = "lbl_company"
        Me.lbl_company.Size = New System.Drawing.Size(87, 17)
        Me.lbl_company.TabIndex = 5
        Me.lbl_company.Text = "lbl_company"
        '
        'lbl_host
        '
        Me.lbl_host.AutoSize = True
        Me.lbl_host.Location = New System.Drawing.Point(16, 12)
        Me.lbl_host.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_host.Name = "lbl_host"
        Me.lbl_host.Size = New System.Drawing.Size(57, 17)
        Me.lbl_host.TabIndex = 4
        Me.lbl_host.Text = "lbl_host"
        '
        'lbl_licence
        '
        Me.lbl_licence.AutoSize = True
        Me.lbl_licence.Location = New System.Drawing.Point(21, 128)
        Me.lbl_licence.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_licence.Name = "lbl_licence"
        Me.lbl_licence.Size = New System.Drawing.Size(74, 17)
        Me.lbl_licence.TabIndex = 3
        Me.lbl_licence.Text = "lbl_licence"
        '
        'lbl_copyright
        '
        Me.lbl_copyright.AutoSize = True
        Me.lbl_copyright.Location = New System.Drawing.Point(21, 97)
        Me.lbl_copyright.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_copyright.Name = "lbl_copyright"
        Me.lbl_copyright.Size = New System.Drawing.Size(88, 17)
        Me.lbl_copyright.TabIndex = 2
        Me.lbl_copyright.Text = "lbl_copyright"
        '
        'About_Pic
        '
        Me.About_Pic.BackColor = System.Drawing.Color.Transparent
        Me.About_Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.About_Pic.Image = CType(resources.GetObject("About_Pic.Image"), System.Drawing.Image)
        Me.About_Pic.InitialImage = Nothing
        Me.About_Pic.Location = New System.Drawing.Point(25, 20)
        Me.About_Pic.Margin = New System.Windows.Forms.Padding(4)
        Me.About_Pic.Name = "About_Pic"
        Me.About_Pic.Size = New System.Drawing.Size(236, 55)
        Me.About_Pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.About_Pic.TabIndex = 1
        Me.About_Pic.TabStop = False
        '
        'tabpage2
        '
        Me.tabpage2.Controls.Add(Me.list_history)
        Me.tabpage2.Location = New System.Drawing.Point(4, 25)
        Me.tabpage2.Margin = New System.Windows.Forms.Padding(4)
        Me.tabpage2.Name = "tabpage2"
        Me.tabpage2.Padding = New System.Windows.Forms.Padding(4)
        Me.tabpage2.Size = New System.Drawing.Size(699, 458)
        Me.tabpage2.TabIndex = 1
        Me.tabpage2.Text = "History"
        Me.tabpage2.ToolTipText = "View release history"
        Me.tabpage2.UseVisualStyleBackColor = True
        '
        'list_history
        '
        Me.list_history.FormattingEnabled = True
        Me.list_history.HorizontalScrollbar = True
        Me.list_history.ItemHeight = 16
        Me.list_history.Location = New System.Drawing.Point(8, 7)
        Me.list_history.Margin = New System.Windows.Forms.Padding(4)
        Me.list_history.Name = "list_history"
        Me.list_history.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.list_history.Size = New System.Drawing.Size(679, 436)
        Me.list_history.TabIndex = 0
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(560, 519)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(107, 34)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "&Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(43, 527)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(100, 21)
        Me.CheckBox1.TabIndex = 1
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(733, 572)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.tab1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About..."
        Me.tab1.ResumeLayout(False)
        Me.tabpage1.ResumeLayout(False)
        Me.tabpage1.PerformLayout()
        Me.panel1.ResumeLayout(False)
        Me.panel1.PerformLayout()
        CType(Me.About_Pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabpage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tab1 As System.Windows.Forms.TabControl
    Friend WithEvents tabpage1 As System.Windows.Forms.TabPage
    Friend WithEvents tabpage2 As System.Windows.Forms.TabPage
    Friend WithEvents About_Pic As System.Windows.Forms.PictureBox
    Friend WithEvents lbl_copyright As System.Windows.Forms.Label
    Friend WithEvents lbl_licence As System.Windows.Forms.Label
    Friend WithEvents panel1 As System.Windows.Forms.Panel
    Friend WithEvents lbl_Serial As System.Windows.Forms.Label
    Friend WithEvents lbl_version As System.Windows.Forms.Label
    Friend WithEvents lbl_company As System.Windows.Forms.Label
    Friend WithEvents lbl_host As System.Windows.Forms.Label
    Friend WithEvents lbl_expiration As System.Windows.Forms.Label
    Friend WithEvents lbl_Registration As System.Windows.Forms.Label
    Friend WithEvents lbl_warning As System.Windows.Forms.Label
    Friend WithEvents lbl_line As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents list_history As System.Windows.Forms.ListBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnManage As System.Windows.Forms.Button
End Class
