Public Class SettingsTests

    Private Shared Function Saved_Default(ByVal VarID As Integer) As String
        ' A new user-defaults store reads the file the way the next start does.
        Dim Next_Start As New clsUser_Defaults
        Next_Start.Initialize_Dataset(User_Defaults_Path)
        Return Next_Start.Get_Data_From_tData(VarID, 1, 0)
    End Function

    <Fact>
    Public Sub Preferences_Are_Kept_Until_The_Defaults_Are_Reset()
        Start_Program()
        Perform_Menu_Action("frmPreferences", -1)
        Assert.True(frmPreferences.Visible)
        DataTests.Type_In(frmPreferences, kShow_Recent, 0, "1")
        ' Exit writes the user defaults to their file.
        cUser_Defaults.Update_Disconnected_Dataset()
        Assert.Equal("1", Saved_Default(kShow_Recent))

        Dim Seen = Answer_Dialogs(Sub() Perform_Menu_Action("Reset_Defaults", -1), "Yes")
        Assert.Contains(Seen, Function(s) s.Contains("You must restart the application"))
        cUser_Defaults.Update_Disconnected_Dataset()
        ' The next start finds the file marked for reset and takes the shipped one again.
        cDatabase.Initialize_Database(DBType.UserDefaults, MyApp.Local_Folder)
        Assert.Equal("0", Saved_Default(kShow_Recent))
    End Sub

End Class
