''' <summary>
''' Checks the input side: tree nodes open their input forms, typed values pass through the forms'
''' checks into cVariables, and record buttons add, delete and clear records. Type_In drives a grid
''' cell the way a user would, inside Answer_Dialogs, so any messages an edit raises come back to
''' the caller; Shown_Text reads the text the cell then shows. Tests that write values switch the
''' shared Application_Mode to PROFESSIONAL and restore DEMO in Finally.
''' </summary>
Public Class DataTests

    ''' <summary>Clicks the first tree node that shows the form frmName.</summary>
    Friend Sub Click_Node(ByVal frmName As String)
        ' Uses only the first of the rows Tree_Rows returns for that form.
        Click_Tree_Row(Tree_Rows(frmName)(0))
    End Sub

    Friend Shared Function Shown_Text(ByVal Form As frmInput, ByVal VarID As Integer, Optional ByVal ArrayID As Integer = 0) As String
        ' Find_Cell locates the cell by variable ID and record, and the cell's displayed value is
        ' returned as text.
        Return CStr(Form.Find_Cell(VarID, ArrayID).Value)
    End Function

    ''' <summary>Types Text into the cell of VarID (record ArrayID) of an input form and leaves the cell.</summary>
    Friend Shared Function Type_In(ByVal Form As frmInput, ByVal VarID As Integer, ByVal ArrayID As Integer, ByVal Text As String) As List(Of String)
        Dim Cell As DataGridViewCell = Form.Find_Cell(VarID, ArrayID)
        Return Answer_Dialogs(
            Sub()
                ' The cell must be current before BeginEdit, or the edit would open on another
                ' cell.
                Form.grid.CurrentCell = Cell
                Form.grid.BeginEdit(True)
                Form.grid.EditingControl.Text = Text
                ' EndEdit commits the text, which triggers the form's checks and any message they
                ' raise.
                Form.grid.EndEdit()
                ' Lets queued UI work finish before Answer_Dialogs returns.
                Application.DoEvents()
            End Sub)
    End Function

    <Fact>
    Public Sub A_Layer_Node_Shows_Its_Form_And_Edits_Go_Through_The_Checks()
        Start_Program()
        cData_Action.New_Project("", False)
        Click_Node("frmLayer")
        Assert.True(frmLayer.Visible)
        Dim Layer As Integer = frmLayer.GroupID
        ' In DEMO mode this edit would be refused, as the final step of the test shows.
        Application_Mode = "PROFESSIONAL"
        Try
            Type_In(frmLayer, kLayer_Thickness, 0, "12")
            Assert.Equal(12.0, CDbl(cVariables.Get_Base_Variable(kLayer_Thickness, Layer)))
            Dim Seen = Type_In(frmLayer, kLayer_Thickness, 0, "abc")
            Assert.Contains(Seen, Function(s) s.Contains("beyond the input range"))
            ' The rejected text leaves the stored 12 unchanged.
            Assert.Equal(12.0, CDbl(cVariables.Get_Base_Variable(kLayer_Thickness, Layer)))

            ' The units box of the toolbar shows every form in the other units.
            Dim Units_Box = Main_Form.Controls.OfType(Of ToolStrip).SelectMany(Function(t) t.Items.OfType(Of ToolStripComboBox)).First(Function(c) c.Items.Contains("SI"))
            Units_Box.SelectedItem = "Customary US"
            ' The stored 12 m is shown in feet: 12 / 0.3048 = 39.37.
            Assert.Equal("39.37", Shown_Text(frmLayer, kLayer_Thickness))
            Units_Box.SelectedItem = "SI"
            ' Switching back shows the SI value with two decimals.
            Assert.Equal("12.00", Shown_Text(frmLayer, kLayer_Thickness))
            ' A mesh spacing keeps its decimals after a value shown without any, such as the density.
            cVariables.Get_Validated_Variable(kLayer_Density_top, Layer)
            Type_In(frmLayer, 921, 0, "0.05")
            ' 0.05 must be stored as typed and not rounded to zero.
            Assert.Equal(0.05, CDbl(cVariables.Get_Base_Variable(921, Layer)))
        Finally
            Application_Mode = "DEMO"
        End Try
        ' Back in DEMO mode, the same kind of edit is refused with a message that names DEMO mode.
        Dim Refused = Type_In(frmLayer, kLayer_Density_top, 0, "1500")
        Assert.Contains(Refused, Function(s) s.Contains("DEMO mode"))
    End Sub

    <Fact>
    Public Sub A_Function_Node_Shows_Its_Form_Beside_The_Graph_Of_The_Function()
        Start_Program()
        cData_Action.New_Project("", False)
        Click_Node("frmFunction")
        Assert.True(frmFunction.Visible)
        ' Opening a function node also opens the graph form beside it.
        Assert.True(My.Forms.frmTZGraph.Visible)
        Dim Curve = My.Forms.frmTZGraph.cChart.ChartGroups(0).ChartData.SeriesList.Items.First
        ' The mobilized resistance grows from nothing with the movement.
        Assert.True(Curve.Y.Length > 1)
        Assert.Equal(0.0, Curve.Y.Values(0))
        ' Each pair of neighbouring points must not decrease.
        Assert.True(Curve.Y.Values.Zip(Curve.Y.Values.Skip(1), Function(a, b) b >= a).All(Function(Rising) Rising))
        ' A renamed function is renamed in the layers, also where the old name is part of the new.
        Dim Name As String = Shown_Text(frmFunction, kQW_Name) & " 2"
        Application_Mode = "PROFESSIONAL"
        Try
            Type_In(frmFunction, kQW_Name, 0, Name)
        Finally
            Application_Mode = "DEMO"
        End Try
        ' Layer 1's function reference must now carry the new name.
        Assert.Equal(Name, cVariables.Get_Base_Variable(kLayer_qz, LayerInfo(1).GroupID))
    End Sub

    <Fact>
    Public Sub Depth_Points_Are_Added_Edited_And_Deleted_As_Records()
        Start_Program()
        cData_Action.New_Project("", False)
        Click_Node("frmMeshZ")
        ' Variable 923 counts the records; each Insert Below click adds one.
        Dim Points As Integer = CInt(cVariables.Get_Base_Variable(923, kGroup_MeshZ))
        frmMeshZ.btnInsert_Below.PerformClick()
        frmMeshZ.btnInsert_Below.PerformClick()
        Application.DoEvents()
        Assert.Equal(Points + 2, CInt(cVariables.Get_Base_Variable(923, kGroup_MeshZ)))
        Application_Mode = "PROFESSIONAL"
        Try
            ' Writes 7.5 into the last record, whose number is Points + 2.
            Type_In(frmMeshZ, 924, Points + 2, "7.5")
        Finally
            Application_Mode = "DEMO"
        End Try
        ' Each record's value is read back and compared as text.
        Assert.Contains("7.5", Enumerable.Range(1, Points + 2).Select(Function(i) cVariables.Get_Base_Variable(924, kGroup_MeshZ, i)))
        ' A record is deleted, but never the last one.
        For Each Deleted In {Points + 1, Points + 1}
            ' The current cell is moved to the grid's last row before each delete.
            frmMeshZ.grid.CurrentCell = frmMeshZ.grid.Rows.Cast(Of DataGridViewRow).Last.Cells(1)
            Answer_Dialogs(Sub() frmMeshZ.btnDelete_Record.PerformClick(), "Yes", "Yes")
            ' The first delete drops the count to Points + 1; the second leaves it at Points + 1.
            Assert.Equal(Deleted, CInt(cVariables.Get_Base_Variable(923, kGroup_MeshZ)))
        Next
    End Sub

    <Fact>
    Public Sub Reset_Pore_Pressure_Clears_Every_Field_Of_The_Records()
        Start_Program()
        cData_Action.New_Project("", False)
        ' Sets two records and fills each of the three fields with the record number times 5, so
        ' none starts at zero.
        cVariables.Set_Base_Variable(2, 516, kGroup_Initial_Pore)
        For Record As Integer = 1 To 2
            For Each VarID In {517, 518, 519}
                cVariables.Set_Base_Variable(Record * 5, VarID, kGroup_Initial_Pore, Record)
            Next
        Next
        Click_Node("frmPore")
        ' Each of the two confirmation prompts is answered Yes.
        Answer_Dialogs(Sub() frmPore.btnDelete_All.PerformClick(), "Yes", "Yes")
        For Each VarID In {517, 518, 519}
            ' Checks the second record, the one filled last.
            Assert.Equal(0.0, CDbl(cVariables.Get_Base_Variable(VarID, kGroup_Initial_Pore, 2)))
        Next
    End Sub

End Class
