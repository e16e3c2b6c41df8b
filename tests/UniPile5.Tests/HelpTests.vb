''' <summary>
''' Checks the Help menu actions: the application log is written to the temp folder and opens
''' without any dialog, while the user manual, setup log and technical bulletins each report, in a
''' dialog, that they can't be reached.
''' </summary>
Public Class HelpTests

    <Fact>
    Public Sub The_Application_Log_Is_Written_And_Shown()
        Start_Program()
        Dim Log As String = Path.Combine(Path.GetTempPath, MyApp.Title & " - Application.log")
        ' The old log is deleted first, so the next check proves that this action wrote it and
        ' that no earlier run did.
        If File.Exists(Log) Then File.Delete(Log)
        Assert.Empty(Answer_Dialogs(Sub() Perform_Menu_Action("Application_Log", -1)))
        Assert.Contains("Initialization completed.  Waiting for user action...", File.ReadAllText(Log))
    End Sub

    <Fact>
    Public Sub Missing_Documents_Are_Reported()
        Start_Program()
        Assert.Contains(Answer_Dialogs(Sub() Perform_Menu_Action("User_Manual", -1)), Function(s) s.Contains("Sorry.  Can't access " & MyApp.User_Manual_Path))
        Assert.Contains(Answer_Dialogs(Sub() Perform_Menu_Action("Setup_Log", -1)), Function(s) s.Contains("Can't find or access " & MyApp.Setup_Log_Path))
        Assert.Contains(Answer_Dialogs(Sub() Perform_Menu_Action("Tech_Bulletins", -1)), Function(s) s.Contains("Feature not yet available"))
    End Sub

End Class
