''' <summary>
''' Drives the program end to end through its menu actions to check analysis results, the result
''' windows, exports, the cone-to-static conversion and a point-in-polygon routine. Make_Project
''' builds a two-layer project in the program's shared state and sets Application_Mode to
''' PROFESSIONAL, so each test that calls it restores DEMO in a Finally block. Analyze runs the
''' Analyze menu action through Answer_Dialogs, whose returned list the tests read as the messages
''' the action raised. Result tables are read from the shared Results array after a cUser_Results
''' call fills it.
''' </summary>
Public Class AnalysisTests
    ''' <summary>
    ''' Fixed group IDs for the first soil layer and the pile; Layer 2's ID is not fixed and comes
    ''' back from Add_New_Set_Of_Data.
    ''' </summary>
    Const Layer_1 As Integer = 1001, Pile As Integer = 1002
    ''' <summary>
    ''' Every export and the cone input file are written under this folder.
    ''' </summary>
    Const Folder As String = "/tmp/UniPile5.Tests/"

    ''' <summary>
    ''' Two layers (10 m at 1800 kg/m3, 20 m at 2000 kg/m3), water at the surface, a uniform pile
    ''' 20 m long, the Static method; the analysis may run past DEMO's limit.
    ''' </summary>
    Friend Shared Sub Make_Project()
        Start_Program()
        cData_Action.New_Project("", False)
        Application_Mode = "PROFESSIONAL"
        With cVariables
            ' Top and bottom densities are equal, so each layer has one density throughout.
            .Set_Base_Variable(10, kLayer_Thickness, Layer_1)
            .Set_Base_Variable(1800, kLayer_Density_top, Layer_1)
            .Set_Base_Variable(1800, kLayer_Density_bot, Layer_1)
            Dim Layer_2 As Integer = cData_Action.Add_New_Set_Of_Data("Soil Layer", "Layer 2")
            .Set_Base_Variable(20, kLayer_Thickness, Layer_2)
            .Set_Base_Variable(2000, kLayer_Density_top, Layer_2)
            .Set_Base_Variable(2000, kLayer_Density_bot, Layer_2)
            ' Called only after both layers are set, so the layer array the tests read later
            ' includes Layer 2.
            My.Forms.frmTreeGrid.Update_LayerInfo_Array()
            ' Hydrostatic pore pressure with the water table at 0 m subtracts 1000 kg/m3 from
            ' every density, which gives the expected stresses below.
            .Set_Base_Variable("Hydrostatic", kPore_Type, kGroup_Initial_Pore)
            .Set_Base_Variable(0, kPore_GWT, kGroup_Initial_Pore)
            .Set_Base_Variable(0, kAnalysis_Period, kGroup_Settings)
            .Set_Base_Variable("Uniform", 814, Pile)
            ' A value of 20 puts the toe inside Layer 2; the test that sets 40 goes past the 30 m
            ' profile.
            .Set_Base_Variable(20, 815, Pile)
            .Set_Base_Variable(800, 807, Pile)
            .Set_Base_Variable("Static", kResistance_Method, kGroup_Settings)
        End With
    End Sub

    Friend Shared Function Analyze() As List(Of String)
        Return Answer_Dialogs(Sub() Perform_Menu_Action("Analyze", 0))
    End Function

    ''' <summary>The result row of a table at a depth in metres.</summary>
    Private Function Row_At(ByVal Depths() As Integer, ByVal Depth As Double) As Integer
        ' Depths are stored as integers in units of 1e-5 m, so 10 m is searched as 1000000; the
        ' search starts at index 1, skipping index 0.
        Return Array.IndexOf(Depths, CInt(Depth * 100000), 1)
    End Function

    <Fact>
    Public Sub Demo_Mode_Analyzes_Only_The_Example_Files()
        Start_Program()
        cData_Action.New_Project("", False)
        ' The mode is left at DEMO and the new project is not an example file, so Analyze refuses.
        Assert.Contains(Analyze(), Function(s) s.Contains("ONLY THE EXAMPLE FILES"))
    End Sub

    <Fact>
    Public Sub Effective_Stress_And_Toe_Resistance_Follow_From_The_Layers()
        Make_Project()
        Try
            ' An empty list means the analysis raised no message.
            Assert.Empty(Analyze())
            Dim Depths() As Integer = cUser_Results.Get_Results_Stress_Eff()
            ' (1800 - 1000) x 9.81 x 10 and that plus (2000 - 1000) x 9.81 x 20, in kPa.
            Assert.Equal("78.5", Results(Row_At(Depths, 10), 4))
            Assert.Equal("274.7", Results(Row_At(Depths, 30), 4))
            cUser_Results.Get_Results_Toe_Resistance()
            ' The toe sits at 20 m, where the effective stress is 78.48 + 1000 x 9.81 x 10 / 1000
            ' = 176.58 kPa, shown as 176.6.
            Assert.Equal("176.6", Results(1, 2))
            ' This is 30 x 176.58 = 5297.4.
            Assert.Equal("5297.4", Results(1, 19))
        Finally
            ' Application_Mode is shared, so it is restored here and later tests do not inherit
            ' PROFESSIONAL.
            Application_Mode = "DEMO"
        End Try
    End Sub

    <Fact>
    Public Sub A_Pile_Longer_Than_The_Soil_Is_Not_Analyzed()
        Make_Project()
        Try
            ' The 40 m setting exceeds the soil profile, which is 10 + 20 = 30 m deep.
            cVariables.Set_Base_Variable(40, 815, Pile)
            Assert.Contains(Analyze(), Function(s) s.Contains("Pile embedment is deeper than soil profile"))
        Finally
            Application_Mode = "DEMO"
        End Try
    End Sub

    <Fact>
    Public Sub Result_Windows_Chart_And_Exports_Show_The_Analysis()
        Make_Project()
        Try
            Analyze()
            For Each Window In {"Summary", "Stress_Eff", "Stress_Total", "Shaft_Resistance", "Toe_Resistance", "Pile_Resistance",
                                "Residual_Load", "Neutral_Plane", "Embedment", "Settlement", "Head_Down_Test", "O_Cell_Test", "Pile_Profile"}
                ' Each result window must open without raising any message.
                Assert.Empty(Answer_Dialogs(Sub() Perform_Menu_Action(Window, 0)))
            Next

            Perform_Menu_Action("Stress_Eff", 0)
            ' Export_Results writes the window opened last, Stress_Eff, so the file holds the 78.5
            ' kPa value at 10 m.
            Answer_Dialogs(Sub() Perform_Menu_Action("Export_Results", -1), Folder & "Stress.txt")
            Assert.Contains(",78.5,", File.ReadAllText(Folder & "Stress.txt"))

            Perform_Menu_Action("Chart_Results", 0)
            Dim Series = My.Forms.frmChart.cChart.ChartGroups(0).ChartData.SeriesList.Items
            ' The chart holds the table's effective stress against depth.
            Dim Effective = Series.First(Function(c) c.Label = "Effective Stress (Initial)")
            ' The Y values hold depths and the X values hold stresses, so the stress is read at
            ' the index where the depth is 10.0.
            Assert.Equal(78.5, Effective.X.Values(Array.IndexOf(Effective.Y.Values, 10.0)))
            ' Chart Options lists the chart's series.
            Dim Options_Button = My.Forms.frmChart.Controls.OfType(Of ToolStrip).SelectMany(Function(t) t.Items.OfType(Of ToolStripButton)).First(Function(b) b.Name = "Chart_Options")
            ' Answering Cancel closes the options dialog; exactly one dialog may appear.
            Assert.Contains("Effective Stress (Initial)", Assert.Single(Answer_Dialogs(Sub() Options_Button.PerformClick(), "Cancel")))
            Answer_Dialogs(Sub() Perform_Menu_Action("Export_Chart", -1), Folder & "Chart.bmp")
            Using Picture = Image.FromFile(Folder & "Chart.bmp")
                ' A width above 100 pixels shows that a real chart image was written.
                Assert.True(Picture.Width > 100)
            End Using

            Answer_Dialogs(Sub() Perform_Menu_Action("Export_All_Results", -1), Folder & "All.xls")
            Using Stream = File.OpenRead(Folder & "All.xls")
                ' The workbook must hold at least eight sheets for the exported result tables.
                Assert.True(New NPOI.HSSF.UserModel.HSSFWorkbook(Stream).NumberOfSheets >= 8)
            End Using

            ' The group box of the toolbar narrows the total stresses to one layer's weight.
            Perform_Menu_Action("Stress_Total", 0)
            Dim Group_Box = Main_Form.Controls.OfType(Of ToolStrip).SelectMany(Function(t) t.Items.OfType(Of ToolStripComboBox)).First(Function(c) c.Name = "cboGroup")
            Group_Box.SelectedItem = "Layer 2"
            Answer_Dialogs(Sub() Perform_Menu_Action("Export_Results", -1), Folder & "Layer2.txt")
            Dim Layer_2 As String = File.ReadAllText(Folder & "Layer2.txt")
            ' With Layer 2 chosen, depths above 10 m carry no weight: 5 m gives 0.0, and 10.5 m
            ' gives 2000 x 9.81 x 0.5 / 1000 = 9.81, shown as 9.8.
            Assert.Contains(vbLf & "5.00,0.0" & vbLf, Layer_2)
            Assert.Contains(vbLf & "10.50,9.8" & vbLf, Layer_2)
            ' The selection is reset so later views show all layers again.
            Group_Box.SelectedItem = "All Layers"
        Finally
            Application_Mode = "DEMO"
        End Try
    End Sub

    <Fact>
    Public Sub Convert_Static_Rewrites_The_Layers_After_A_Cone_Method()
        Make_Project()
        Try
            ' A cone sounding to 30 m, in the text form Export_CPT writes and Import_Cone_Data reads.
            Dim Lines As New List(Of String) From {"General (All data tab delimited)", "Name:" & vbTab & "CPT-2", "Description:" & vbTab & "Uniform sand",
                "Shoulder Area Ratio, a:" & vbTab & "0.80", "Standard/Cone Penetration Data", "Depth" & vbTab & "qc" & vbTab & "fs" & vbTab & "U2" & vbTab & "N" & vbTab,
                "m" & vbTab & "MPa" & vbTab & "kPa" & vbTab & "kPa" & vbTab & "-" & vbTab}
            For k As Integer = 1 To 60
                ' Sixty rows at 0.5 m steps run from 0.50 to 30.00 m, matching the 30 m profile.
                Lines.Add((k * 0.5).ToString("0.00") & vbTab & "8.00" & vbTab & "60.0" & vbTab & "20.0" & vbTab & "15" & vbTab)
            Next
            File.WriteAllLines(Folder & "Sand.txt", Lines)
            ' The answers are the file path for the open dialog, then OK.
            Answer_Dialogs(Sub() Perform_Menu_Action("Import_Cone_Data", -1), Folder & "Sand.txt", "OK")
            cVariables.Set_Base_Variable("Eslami & Fellenius (CPTu)", kResistance_Method, kGroup_Settings)
            Assert.Empty(Analyze())
            ' Convert_Static raises two prompts, each answered with OK.
            Answer_Dialogs(Sub() Perform_Menu_Action("Convert_Static", 0), "OK", "OK")
            Assert.Equal("Static", cVariables.Get_Base_Variable(kResistance_Method, kGroup_Settings))
            ' LayerInfo(0).Count gives the number of layers, and the layers are held at indexes 1
            ' and up.
            For i As Integer = 1 To LayerInfo(0).Count
                Dim Layer As Integer = LayerInfo(i).GroupID
                Assert.Equal("Use unit resistance, rt", cVariables.Get_Base_Variable(kLayer_Toe_Method, Layer))
                Assert.Equal(0.0, CDbl(cVariables.Get_Base_Variable(kLayer_Cohesion_top, Layer)))
                Assert.Equal(cVariables.Get_Base_Variable(kLayer_Beta_top, Layer), cVariables.Get_Base_Variable(kLayer_Beta_bot, Layer))
            Next
        Finally
            Application_Mode = "DEMO"
        End Try
    End Sub

    <Fact>
    Public Sub A_Point_Level_With_A_Vertex_Between_Two_Rising_Edges_Lies_Outside()
        ' Vertices 1 to 5 (index 0 is unused); (-5, 10) is level with vertex (20, 10), left of the polygon.
        Dim X() As Integer = {0, 0, 10, 20, 30, 0}
        Dim Y() As Integer = {0, 0, 0, 10, 20, 20}
        Assert.Equal(-1, cMath.Check_XY_Inside_Polygon(-5, 10, X, Y))
        ' The point (5, 10) at the same height lies inside the polygon and gives 1.
        Assert.Equal(1, cMath.Check_XY_Inside_Polygon(5, 10, X, Y))
    End Sub

End Class
