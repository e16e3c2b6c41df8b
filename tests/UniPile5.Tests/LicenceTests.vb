''' <summary>
''' Checks that About shows DEMO in exactly one dialog, and that each licence action opens at least
''' one dialog yet leaves the mode DEMO, with the status bar still showing DEMO and the version.
''' </summary>
Public Class LicenceTests

    <Fact>
    Public Sub About_Shows_The_Licence_Mode()
        Start_Program()
        Dim Seen = Answer_Dialogs(Sub() Perform_Menu_Action("About", -1))
        Assert.Contains("DEMO", Assert.Single(Seen))
    End Sub

    <Fact>
    Public Sub Licence_Actions_Are_Refused_And_The_Mode_Stays_Demo()
        Start_Program()
        For Each Action In {"Register", "Activate", "Reset_Activation", "Manage_Users", "Activation_Log"}
            Assert.NotEmpty(Answer_Dialogs(Sub() Perform_Menu_Action(Action, -1)))
            Assert.Equal("DEMO", Application_Mode)
        Next
        Dim Status = Main_Form.Controls.OfType(Of StatusStrip).Single.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text)
        Assert.Contains("DEMO " & My.Application.Info.Version.ToString, Status)
    End Sub

End Class
