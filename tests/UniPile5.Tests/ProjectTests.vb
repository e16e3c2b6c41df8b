''' <summary>
''' Checks project files: Save As, Open and Recent Projects bring back a value, a results file is
''' refused and the project reset, closing with unsaved changes can be cancelled, and DEMO mode
''' refuses saving. Tests that save switch to PROFESSIONAL and restore DEMO in a Finally, since all
''' tests share one running program.
''' </summary>
Public Class ProjectTests
    Const Folder As String = "/tmp/UniPile5.Tests/"

    <Fact>
    Public Sub Save_As_Then_Open_Gives_Back_The_Values()
        Start_Program()
        Application_Mode = "PROFESSIONAL"
        Try
            cVariables.Set_Base_Variable("Bridge Pier 4", kProj_Name, kGroup_Info, 0, 1)
            Dim Seen = Answer_Dialogs(Sub() Perform_Menu_Action("Save_Project_As", -1), Folder & "Pier.Unipile5")
            ' The recorded dialogs become the failure message, to show why no file was written.
            Assert.True(File.Exists(Folder & "Pier.Unipile5"), String.Join(" | ", Seen))
            ' The first dialog New_Project shows is answered No, so the saved name is dropped and
            ' the next check sees it gone.
            Answer_Dialogs(Sub() cData_Action.New_Project("", False), "No")
            Assert.NotEqual("Bridge Pier 4", cVariables.Get_Base_Variable(kProj_Name, kGroup_Info))
            Answer_Dialogs(Sub() Perform_Menu_Action("Open_Project", -1), Folder & "Pier.Unipile5")
            Assert.Equal("Bridge Pier 4", cVariables.Get_Base_Variable(kProj_Name, kGroup_Info))

            ' The opened file heads the Recent Projects list, and its Open button opens it again.
            cData_Action.New_Project("", False)
            Seen = Answer_Dialogs(Sub() Perform_Menu_Action("Recent_Projects", -1), "Open")
            ' Seen(0) is the Recent Projects list itself, recorded before its Open button is
            ' clicked.
            Assert.Contains(Folder & "Pier.Unipile5", Seen(0))
            Assert.Equal("Bridge Pier 4", cVariables.Get_Base_Variable(kProj_Name, kGroup_Info))
        Finally
            Application_Mode = "DEMO"
        End Try
    End Sub

    <Fact>
    Public Sub A_File_Of_Another_Kind_Is_Refused_And_The_Project_Reset()
        Start_Program()
        Dim Path As String = Folder & "Results.Unipile5"
        ' A results file is copied under the project extension, so only its content, not its name,
        ' can show that it is the wrong kind.
        File.Copy(User_Results_Path, Path, True)
        Dim Seen = Answer_Dialogs(Sub() cData_Action.New_Project(Path, False))
        Assert.Contains(Seen, Function(s) s.Contains("Can't recognize the file format") AndAlso s.Contains("All project data were reset."))
        Assert.Equal("", User_Data_Path)
    End Sub

    <Fact>
    Public Sub Closing_The_Main_Window_Asks_To_Save_And_Cancel_Keeps_It_Open()
        Start_Program()
        Application_Mode = "PROFESSIONAL"
        Save_Marker = True
        Try
            Dim Seen = Answer_Dialogs(Sub() Main_Form.Close(), "Cancel")
            Assert.Contains(Seen, Function(s) s.Contains("Some data have changed.  Do you want to save"))
            Assert.True(Main_Form.Visible)
            ' The last entry of the application log records how the exit ended.
            Assert.Equal("Exit_Application(): Cancel", cAdmin.AppLog(cAdmin.AppLog.Count - 1))
        Finally
            Application_Mode = "DEMO"
            Save_Marker = False
        End Try
    End Sub

    <Fact>
    Public Sub Demo_Mode_Disables_Saving()
        Start_Program()
        Dim Seen = Answer_Dialogs(Sub() Perform_Menu_Action("Save_Project_As", -1))
        Assert.Contains(Seen, Function(s) s.StartsWith("Feature Disabled"))
    End Sub

End Class
