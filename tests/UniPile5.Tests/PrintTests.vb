''' <summary>
''' Checks printing by reading the PDF that a print job leaves in a folder under the user's home
''' back as text with pdftotext, and checks that Printer_Setup returns the PDF printer.
''' </summary>
Public Class PrintTests
    ReadOnly PDF_Folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")

    ''' <summary>Prints the current window through the Print dialog and returns the text of the PDF the printer wrote.</summary>
    Private Function Print_Current_Window() As String
        Directory.CreateDirectory(PDF_Folder)
        Dim Before = Directory.GetFiles(PDF_Folder, "*.pdf")
        Answer_Dialogs(Sub() Perform_Menu_Action("Print_Data", -1), "Print")
        ' Polls up to 60 times at half-second steps, about 30 seconds; an empty string comes back
        ' if no new non-empty PDF shows up.
        For Wait As Integer = 1 To 60
            Dim Printed = Directory.GetFiles(PDF_Folder, "*.pdf").Except(Before).FirstOrDefault
            If Printed IsNot Nothing AndAlso New FileInfo(Printed).Length > 0 Then
                ' A non-empty file may still be in the middle of being written, so half a second
                ' more passes before it is read.
                Threading.Thread.Sleep(500)
                Using Reader = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & Printed & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                    Return Reader.StandardOutput.ReadToEnd
                End Using
            End If
            Threading.Thread.Sleep(500)
        Next
        Return ""
    End Function

    <Fact>
    Public Sub A_Result_Table_Prints_To_The_Printer()
        AnalysisTests.Make_Project()
        Try
            AnalysisTests.Analyze()
            Perform_Menu_Action("Summary", 0)
            Dim Text As String = Print_Current_Window()
            Assert.Contains("Analysis Summary", Text)
            Assert.Contains("Page 1 of 1", Text)
        Finally
            ' DEMO is restored even on failure, since every test shares the one running program
            ' and its mode.
            Application_Mode = "DEMO"
        End Try
    End Sub

    <Fact>
    Public Sub Printer_Setup_Lists_The_Installed_Printers()
        Start_Program()
        ' The installed printer (CUPS's PDF printer here) is listed and chosen.
        Dim Chosen As String = ""
        Answer_Dialogs(Sub() Chosen = cPrinting.Printer_Setup(), "Select")
        Assert.Equal("PDF", Chosen)
    End Sub

End Class
