Public Class StartTests

    <Fact>
    Public Sub The_Start_Builds_Menu_Toolbars_Tree_And_Status_Bar()
        Start_Program()
        Assert.False(MyApp.Crash)
        ' The program takes its command line as a project to open: here that is the test runner's own.
        Assert.All(Start_Dialogs, Sub(s) Assert.StartsWith("Open Project: Can't accessed UniPile5.Tests.dll", s))
        Assert.Single(Main_Form.Controls.OfType(Of MenuStrip))
        Assert.Equal(2, Main_Form.Controls.OfType(Of ToolStrip).Count(Function(t) Not TypeOf t Is MenuStrip AndAlso Not TypeOf t Is StatusStrip))
        ' The tree of a new project holds the rows of the shipped template.
        Dim Template As New DataSet
        Template.ReadXml(Path.Combine(MyApp.Data_Files_Root, "User Data.Data"))
        Assert.Equal(Template.Tables("tTree").Rows.Count, Start_Tree.Count)
        Assert.Equal("General", Start_Tree(0))
        Assert.Contains("DEMO " & My.Application.Info.Version.ToString, Start_Status)
        ' The developer rows stay hidden outside DevMode.
        Dim Items = Main_Form.Controls.OfType(Of MenuStrip).Single.Items.OfType(Of ToolStripMenuItem).SelectMany(Function(m) m.DropDownItems.OfType(Of ToolStripMenuItem)).ToList
        Assert.Contains(Items, Function(i) i.Name = "Analyze")
        Assert.DoesNotContain(Items, Function(i) i.Name = "Set_Demo_Switch" AndAlso i.Available)
    End Sub

End Class
