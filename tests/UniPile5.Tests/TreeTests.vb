''' <summary>
''' Drives the data tree through menu actions on its layer rows: adding, copying, pasting and
''' deleting against their refusal messages, walking and moving rows, collapsing and expanding, and
''' hiding and showing the edit window. Act runs one menu action and answers its dialogs in order,
''' while Click_Tree_Row picks the node the action works on.
''' </summary>
Public Class TreeTests
    Private ReadOnly Tree As C1.Win.C1FlexGrid.C1FlexGrid = My.Forms.frmTreeGrid.grid

    Private Function Act(ByVal Action As String, ParamArray Answers() As String) As List(Of String)
        Return Answer_Dialogs(Sub() Perform_Menu_Action(Action, -1), Answers)
    End Function

    <Fact>
    Public Sub Layers_Are_Added_Copied_Pasted_And_Deleted_Within_The_Rules()
        Start_Program()
        cData_Action.New_Project("", False)
        Click_Tree_Row(Tree_Rows("frmLayer")(0))
        ' A new project holds a single layer, so deleting it is refused.
        Assert.Contains(Act("Delete_Node"), Function(s) s.Contains("Cannot delete last soil layer"))

        Act("Add_Node")
        Assert.Equal(2, LayerInfo(0).Count)
        Assert.Equal(2, Tree_Rows("frmLayer").Count)

        Click_Tree_Row(Tree_Rows("frmLayer")(0))
        ' Before Copy, Paste must report an empty buffer, and pasting the copied layer onto itself
        ' is refused next.
        Assert.Contains(Act("Paste"), Function(s) s.Contains("Data buffer is empty"))
        Act("Copy")
        Assert.Contains(Act("Paste"), Function(s) s.Contains("into itself"))
        Click_Tree_Row(Tree_Rows("frmLayer")(1))
        ' Pasting onto the second layer asks a question, answered Yes, and the pasted layer then
        ' takes the source name plus " (Copy)".
        Act("Paste", "Yes")
        Dim Source_Name As String = CStr(Tree(Tree_Rows("frmLayer")(0), "Text"))
        Assert.Equal(Source_Name & " (Copy)", CStr(Tree(Tree_Rows("frmLayer")(1), "Text")))

        ' The delete asks twice, both answered Yes, leaving one layer in both LayerInfo and the
        ' tree.
        Act("Delete_Node", "Yes", "Yes")
        Assert.Equal(1, LayerInfo(0).Count)
        Assert.Single(Tree_Rows("frmLayer"))
    End Sub

    <Fact>
    Public Sub Next_Previous_Move_And_Collapse_Walk_The_Tree()
        Start_Program()
        cData_Action.New_Project("", False)
        Dim First As Integer = Tree_Rows("frmLayer")(0)
        Click_Tree_Row(First)
        Act("Add_Node")
        Click_Tree_Row(First)
        Act("Next")
        Assert.Equal(First + 1, Tree.Row)
        Act("Previous")
        Assert.Equal(First, Tree.Row)

        Dim Name As String = CStr(Tree(First, "Text"))
        Act("Move_Dn")
        Assert.Equal(Name, CStr(Tree(Tree_Rows("frmLayer")(1), "Text")))

        ' The row above the first layer is collapsed, and the check that follows expects the layer
        ' row to be hidden.
        Click_Tree_Row(First - 1)
        Act("Collapse")
        Assert.False(Tree.Rows(First).Visible)
        Act("Expand")
        Assert.True(Tree.Rows(First).Visible)
    End Sub

    <Fact>
    Public Sub Clear_All_Hides_The_Windows_And_Edit_Data_Shows_The_Selected_One()
        Start_Program()
        cData_Action.New_Project("", False)
        Click_Tree_Row(Tree_Rows("frmLayer")(0))
        Assert.True(frmLayer.Visible)
        Act("Clear_All")
        Assert.False(frmLayer.Visible)
        Act("Edit_Data")
        Assert.True(frmLayer.Visible)
    End Sub

End Class
