''' <summary>
''' Imports sample files through the EvreNia import menu and checks what lands in the project's
''' variables and data tree, then exports cone and whole-project data and reads them back. Each
''' import answers the file dialog with the sample's path first, so any further answers reach the
''' dialogs that follow, such as Yes, Cancel, Append or Overwrite. Answers beyond those given fall
''' to each dialog's OK or Yes button.
''' </summary>
Public Class ImportExportTests
    Const Folder As String = "/tmp/UniPile5.Tests/"

    Private Shared Function Sample(ByVal Name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Samples", Name)
    End Function

    Private Shared Function Import(ByVal Name As String, ParamArray Answers() As String) As List(Of String)
        ' The sample path starts with "/", so it is typed into the file dialog's name box, and the
        ' remaining Answers go to the later dialogs in the order they appear.
        Return Answer_Dialogs(Sub() Perform_Menu_Action("Import_EvreNia_Data", -1), {Sample(Name)}.Concat(Answers).ToArray)
    End Function

    Private Shared Function Tree_Texts(ByVal frmName As String) As List(Of String)
        ' Entries run from 1 to TreeInfo(0).Count, so entry 0 is never read as a node. For a count
        ' of 3 the range is 1, 2, 3, and only the texts of entries with the matching form name are
        ' kept, in entry order.
        Return Enumerable.Range(1, TreeInfo(0).Count).Where(Function(i) TreeInfo(i).Name = frmName).Select(Function(i) TreeInfo(i).Text).ToList
    End Function

    <Fact>
    Public Sub A_Whole_Project_File_Goes_Into_A_New_Project()
        Start_Program()
        cData_Action.New_Project("", False)
        Import("All.xmlu", "Yes")
        Assert.Equal("Sample project", cVariables.Get_Base_Variable(kProj_Name, kGroup_Info))
        Assert.Contains("Clay", Tree_Texts("frmLayer"))
        Assert.Contains("Fill", Tree_Texts("frmLoad"))
        Assert.Contains("Pit", Tree_Texts("frmExcv"))
        Assert.Equal("CPT-1", cVariables.Get_Base_Variable(kCone_Name, kGroup_Cone))
    End Sub

    <Fact>
    Public Sub Partial_Files_Are_Appended_Overwritten_Or_Cancelled()
        Start_Program()
        cData_Action.New_Project("", False)
        Dim Layers As Integer = Tree_Texts("frmLayer").Count
        ' Cancel leaves the layer count as it was, Append adds the file's two layers to the
        ' existing ones, and Overwrite replaces them all, leaving exactly the file's two.
        Import("Soil.xmlu", "Cancel")
        Assert.Equal(Layers, Tree_Texts("frmLayer").Count)
        Import("Soil.xmlu", "Append")
        Assert.Equal(Layers + 2, Tree_Texts("frmLayer").Count)
        Import("Soil.xmlu", "Overwrite")
        Assert.Equal(2, Tree_Texts("frmLayer").Count)
        Import("Functions.xmlu", "Overwrite")
        Assert.Single(Tree_Texts("frmFunction"))
    End Sub

    <Fact>
    Public Sub Old_Sequential_Files_Are_Read()
        Start_Program()
        cData_Action.New_Project("", False)
        Import("AllData.unp", "Yes")
        ' Assert.Equal on arrays also checks order, so the layers must come back as Sand then
        ' Clay.
        Assert.Equal({"Sand", "Clay"}, Tree_Texts("frmLayer"))
        Assert.Equal({"f (1)", "f (2)"}, Tree_Texts("frmFunction"))
        Assert.Contains("Pile 1", Tree_Texts("frmPile"))

        cData_Action.New_Project("", False)
        Import("Soil.sol", "Overwrite")
        Assert.Equal({"Sand", "Clay"}, Tree_Texts("frmLayer"))
        ' No answer follows the path, so any dialog after the file dialog gets its OK or Yes
        ' button.
        Import("Pile.pil")
        Assert.Contains("Pile 1", Tree_Texts("frmPile"))
        Import("Functions.tzc", "Overwrite")
        Assert.Equal({"f (1)", "f (2)"}, Tree_Texts("frmFunction"))
    End Sub

    <Fact>
    Public Sub A_File_Of_Unknown_Title_Is_Not_Imported()
        Start_Program()
        Assert.Contains(Import("Bad.xmlu"), Function(s) s.Contains("Format not supported"))
    End Sub

    <Fact>
    Public Sub Cone_Data_Imported_Then_Exported_Give_The_Same_File()
        Start_Program()
        cData_Action.New_Project("", False)
        Answer_Dialogs(Sub() Perform_Menu_Action("Import_Cone_Data", -1), Sample("Cone.txt"), "OK")
        Assert.Equal("CPT-1", cVariables.Get_Base_Variable(kCone_Name, kGroup_Cone))
        Assert.Equal("3", cVariables.Get_Base_Variable(kCone_Z_Array_Count, kGroup_Cone))
        Answer_Dialogs(Sub() Perform_Menu_Action("Export_CPT", -1), Folder & "Cone.txt")
        ' The whole text is compared, so any change in number format, spacing or line order breaks
        ' the round trip.
        Assert.Equal(File.ReadAllText(Sample("Cone.txt")), File.ReadAllText(Folder & "Cone.txt"))
    End Sub

    <Fact>
    Public Sub Exported_Project_Data_Import_Back_The_Same()
        Start_Program()
        cData_Action.New_Project("", False)
        ' The first export runs in DEMO mode and must be refused; only after the switch to
        ' PROFESSIONAL does the export go through.
        Assert.Contains(Answer_Dialogs(Sub() Perform_Menu_Action("Export_All", -1)), Function(s) s.StartsWith("Feature Disabled"))
        Application_Mode = "PROFESSIONAL"
        Try
            cVariables.Set_Base_Variable("Wharf", kProj_Name, kGroup_Info)
            cVariables.Set_Base_Variable(7.5, kLayer_Thickness, 1001)
            Answer_Dialogs(Sub() Perform_Menu_Action("Export_All", -1), Folder & "Wharf.xmlu")
            Save_Marker = False
            cData_Action.New_Project("", False)
            ' After the path, Yes and No answer the next two dialogs in the order they appear.
            Answer_Dialogs(Sub() Perform_Menu_Action("Import_EvreNia_Data", -1), Folder & "Wharf.xmlu", "Yes", "No")
            Assert.Equal("Wharf", cVariables.Get_Base_Variable(kProj_Name, kGroup_Info))
            ' The thickness is read back through the first layer's own GroupID, so the check holds
            ' whatever group the import gives that layer.
            Assert.Equal(7.5, CDbl(cVariables.Get_Base_Variable(kLayer_Thickness, LayerInfo(1).GroupID)))
        Finally
            Application_Mode = "DEMO"
            Save_Marker = False
        End Try
    End Sub

End Class
