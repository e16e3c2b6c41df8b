' Fills a combo box with the installed printer names, preselects the caller's default printer and
' shows the list as a modal dialog. It returns the chosen printer name. On cancel, on closing the
' window, or when nothing is selected, it returns the default printer instead.
Imports System.Drawing.Printing
Imports System.Windows.Forms

Public Class frmPrinters
    Private Selected_Button As String

    Friend Function Display_Form(ByVal Default_Printer As String) As String

        Dim Printer_Name As String
        Dim strProgramPrinter As String

        ' Initialize default button
        Selected_Button = "Cancel"

        ' Enumerate printers on users system:

        For Each Printer_Name In PrinterSettings.InstalledPrinters

            Me.cbo1.Items.Add(Printer_Name)

            ' The comparison is an exact string match, so if no installed printer matches, nothing
            ' is preselected.
            If Printer_Name = Default_Printer Then

                Me.cbo1.SelectedIndex = Me.cbo1.Items.IndexOf(Printer_Name)

            End If

        Next

        AddHandler Me.btnSelect.Click, AddressOf Button_Click
        AddHandler Me.btnCancel.Click, AddressOf Button_Click

        Me.ShowDialog()

        'Return Application Printer Name

        strProgramPrinter = ""

        Select Case Selected_Button

            Case Is = "Select"

                Try

                    ' SelectedItem is Nothing when no entry is chosen, so ToString throws and the
                    ' Catch falls back to the default printer.
                    strProgramPrinter = cbo1.SelectedItem.ToString

                Catch ex As Exception

                    strProgramPrinter = Default_Printer

                End Try

            Case Is = "Cancel"

                strProgramPrinter = Default_Printer

        End Select

        Display_Form = strProgramPrinter

    End Function

    Private Sub Button_Click(ByVal sender As Object, _
                             ByVal e As System.EventArgs)

        ' Purpose: To capture user choice on dialog box.
        Dim Click_Button As New Button
        Click_Button = DirectCast(sender, Button)
        ' The caption stored here is the value tested by the Select Case in Display_Form.
        Selected_Button = Click_Button.Text
        Me.Close()

    End Sub

    Private Sub frmPrinters_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' The form is disposed on close, so a new frmPrinters is needed for each prompt.
        Me.Dispose()

    End Sub

End Class
