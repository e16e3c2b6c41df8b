''' <summary>
''' Draws the site plan at 600 by 450 and counts pixels in the load pen's colour to see that each
''' load shape is drawn. It then checks that an entire-site load tints the plan and that the plan
''' exports to a bitmap. A new project has no loads, so the count starts at zero.
''' </summary>
Public Class SitePlanTests
    Const Folder As String = "/tmp/UniPile5.Tests/"
    ReadOnly Load_Pen As Integer = Color.FromArgb(0, 0, 160).ToArgb

    Private Function Load_Pixels(ByVal Plan As Bitmap) As Integer
        Dim n As Integer = 0
        ' Every second pixel in each direction is sampled, a quarter of the image: 300 by 225, or
        ' 67,500 checks, for the 600 by 450 plan.
        For x As Integer = 0 To Plan.Width - 1 Step 2
            For y As Integer = 0 To Plan.Height - 1 Step 2
                If Plan.GetPixel(x, y).ToArgb = Load_Pen Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub The_Site_Plan_Draws_Each_Load_Shape_And_Exports_The_Image()
        Start_Program()
        cData_Action.New_Project("", False)
        Perform_Menu_Action("Site_Plan", -1)
        Assert.True(My.Forms.frmCad.Visible)
        Dim W As Integer = 600, H As Integer = 450
        Assert.Equal(0, Load_Pixels(cCad.aDraw_Site_Plan(W, H)))

        Dim Load As Integer = cData_Action.Add_New_Set_Of_Data("Load", "Fill")
        My.Forms.frmTreeGrid.Update_TreeInfo_Array()
        ' Its points lie on a square 30 m to 40 m from the origin, clear of the pile group.
        cVariables.Set_Base_Variable(4, 640, Load)
        For Point As Integer = 1 To 4
            For Each XY In {641, 643, 645, 647}
                ' Point 1 gets (30, 30), 2 gets (40, 30), 3 gets (40, 40) and 4 gets (30, 40), the
                ' same for each of the four pairs.
                cVariables.Set_Base_Variable(If(Point = 2 Or Point = 3, 40, 30), XY, Load, Point)
                cVariables.Set_Base_Variable(If(Point >= 3, 40, 30), XY + 1, Load, Point)
            Next
        Next
        For Each Shape In {"Line", "Rectangle", "Triangle", "Embankment - Symmetrical", "Embankment - Half"}
            cVariables.Set_Base_Variable(Shape, 607, Load)
            Assert.True(Load_Pixels(cCad.aDraw_Site_Plan(W, H)) > 0, Shape)
        Next
        ' An entire-site load tints the whole plan.
        cVariables.Set_Base_Variable("Entire Site", 607, Load)
        Dim Plan As Bitmap = cCad.aDraw_Site_Plan(W, H)
        ' The point (320, 320) lies inside the 600 by 450 plan, and anything but white there shows
        ' the tint.
        Assert.NotEqual(Color.White.ToArgb, Plan.GetPixel(320, 320).ToArgb)

        Answer_Dialogs(Sub() Perform_Menu_Action("Export_Site_Plan", -1), Folder & "Site.bmp")
        Using Picture = Image.FromFile(Folder & "Site.bmp")
            Assert.True(Picture.Width > 100)
        End Using
    End Sub

End Class
