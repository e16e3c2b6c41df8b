Public Class StartTests

    <Fact>
    Public Sub Initialize_Main_Application_Builds_Menu_Toolbars_And_New_Project()
        Start_Program()
        Assert.False(MyApp.Crash)
        Assert.Single(Main_Form.Controls.OfType(Of MenuStrip))
        Assert.Equal(2, Main_Form.Controls.OfType(Of ToolStrip).Count(Function(t) Not TypeOf t Is MenuStrip AndAlso Not TypeOf t Is StatusStrip))
        Assert.Single(Main_Form.Controls.OfType(Of StatusStrip))
        Assert.Equal(TreeInfo(0).Count, My.Forms.frmTreeGrid.grid.Rows.Count)
        Assert.Equal("General", My.Forms.frmTreeGrid.grid(0, "Text"))
    End Sub

End Class
