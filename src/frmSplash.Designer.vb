<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
        Me.VersionInfo = New System.Windows.Forms.Label
        Me.AppInfo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'VersionInfo
        '
        Me.VersionInfo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.VersionInfo.BackColor = System.Drawing.Color.Transparent
        Me.VersionInfo.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VersionInfo.ForeColor = System.Drawing.Color.Gray
        Me.VersionInfo.Location = New System.Drawing.Point(12, 252)
        Me.VersionInfo.Name = "VersionInfo"
        Me.VersionInfo.Size = New System.Drawing.Size(467, 23)
        Me.VersionInfo.TabIndex = 0
        Me.VersionInfo.Text = "VersionInfo"
        Me.VersionInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AppInfo
        '
        Me.AppInfo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AppInfo.BackColor = System.Drawing.Color.Transparent
        Me.AppInfo.Font = New System.Drawing.Font("Arial", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AppInfo.Location = New System.Drawing.Point(12, 195)
        Me.AppInfo.Name = "AppInfo"
        Me.AppInfo.Size = New System.Drawing.Size(478, 46)
        Me.AppInfo.TabIndex = 1
        Me.AppInfo.Text = "AppInfo"
        Me.AppInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmSplash
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(498, 297)
        Me.ControlBox = False
        Me.Controls.Add(Me.AppInfo)
        Me.Controls.Add(Me.VersionInfo)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSplash"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents VersionInfo As System.Windows.Forms.Label
    Friend WithEvents AppInfo As System.Windows.Forms.Label
End Class
