<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImages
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmImages))
        Me.IconList = New System.Windows.Forms.ImageList(Me.components)
        Me.Loads = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'IconList
        '
        Me.IconList.ImageStream = CType(resources.GetObject("IconList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconList.TransparentColor = System.Drawing.Color.Magenta
        Me.IconList.Images.SetKeyName(0, "Empty.png")
        Me.IconList.Images.SetKeyName(1, "New_Project.png")
        Me.IconList.Images.SetKeyName(2, "Open.png")
        Me.IconList.Images.SetKeyName(3, "Recent.PNG")
        Me.IconList.Images.SetKeyName(4, "Save.png")
        Me.IconList.Images.SetKeyName(5, "Print.png")
        Me.IconList.Images.SetKeyName(6, "Edit.png")
        Me.IconList.Images.SetKeyName(7, "Previous_Vert.png")
        Me.IconList.Images.SetKeyName(8, "Next_Vert.png")
        Me.IconList.Images.SetKeyName(9, "New_Data.png")
        Me.IconList.Images.SetKeyName(10, "Delete_Data.png")
        Me.IconList.Images.SetKeyName(11, "Copy.png")
        Me.IconList.Images.SetKeyName(12, "Paste.png")
        Me.IconList.Images.SetKeyName(13, "Move_Up.png")
        Me.IconList.Images.SetKeyName(14, "Move_Dn.png")
        Me.IconList.Images.SetKeyName(15, "Debug.png")
        Me.IconList.Images.SetKeyName(16, "Internet.png")
        Me.IconList.Images.SetKeyName(17, "Contents.png")
        Me.IconList.Images.SetKeyName(18, "Index.png")
        Me.IconList.Images.SetKeyName(19, "GO.PNG")
        Me.IconList.Images.SetKeyName(20, "Clear.png")
        Me.IconList.Images.SetKeyName(21, "Cad.png")
        Me.IconList.Images.SetKeyName(22, "Graph.PNG")
        Me.IconList.Images.SetKeyName(23, "NotePad.png")
        Me.IconList.Images.SetKeyName(24, "Unlock.PNG")
        Me.IconList.Images.SetKeyName(25, "Mailto.png")
        Me.IconList.Images.SetKeyName(26, "Future.PNG")
        Me.IconList.Images.SetKeyName(27, "Summary.PNG")
        Me.IconList.Images.SetKeyName(28, "Shaft_Resistance.PNG")
        Me.IconList.Images.SetKeyName(29, "Total_Resistance.PNG")
        Me.IconList.Images.SetKeyName(30, "Residual_Load.PNG")
        Me.IconList.Images.SetKeyName(31, "Neutral_Plane_Analysis.PNG")
        Me.IconList.Images.SetKeyName(32, "Embedment_Analysis.PNG")
        Me.IconList.Images.SetKeyName(33, "Settlement.PNG")
        Me.IconList.Images.SetKeyName(34, "Head_Down_Test.PNG")
        Me.IconList.Images.SetKeyName(35, "O_Cell_Test.PNG")
        Me.IconList.Images.SetKeyName(36, "Effective_Stresses.PNG")
        Me.IconList.Images.SetKeyName(37, "Total_Stresses.PNG")
        Me.IconList.Images.SetKeyName(38, "Pile_Profile.PNG")
        Me.IconList.Images.SetKeyName(39, "Toe_Resistance.PNG")
        '
        'Loads
        '
        Me.Loads.ImageStream = CType(resources.GetObject("Loads.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Loads.TransparentColor = System.Drawing.Color.White
        Me.Loads.Images.SetKeyName(0, "Blank.png")
        Me.Loads.Images.SetKeyName(1, "Point.png")
        Me.Loads.Images.SetKeyName(2, "Line.png")
        Me.Loads.Images.SetKeyName(3, "Rectangle.png")
        Me.Loads.Images.SetKeyName(4, "Triangle.png")
        Me.Loads.Images.SetKeyName(5, "Circle.png")
        Me.Loads.Images.SetKeyName(6, "Polygon.png")
        Me.Loads.Images.SetKeyName(7, "Embankment - Symmetricall.PNG")
        Me.Loads.Images.SetKeyName(8, "Embankment - Half.png")
        Me.Loads.Images.SetKeyName(9, "Entire Site.png")
        Me.Loads.Images.SetKeyName(10, "Excv - Rectangle.png")
        Me.Loads.Images.SetKeyName(11, "Excv - Triangle.png")
        Me.Loads.Images.SetKeyName(12, "Excv - Circle.png")
        Me.Loads.Images.SetKeyName(13, "Excv - Polygon.png")
        Me.Loads.Images.SetKeyName(14, "Excv - Entire Site.png")
        '
        'frmImages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(267, 216)
        Me.Name = "frmImages"
        Me.Text = "frmImages"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents Loads As System.Windows.Forms.ImageList
End Class
