' Shows a modal prompt with a caller-supplied message and title, then returns the caption of the
' button that closed it. If the form closes any other way, it returns "Cancel". The two setup
' buttons leave the dialog open.
Imports System.Drawing.Printing
Imports System.Windows.Forms

Public Class frmPrint
    Private Selected_Button As String

    Friend Function Display_Form( _
                                    ByVal Message As String, _
                                    ByVal Title As String _
                                 ) As String

        ' Purpose: Get the user's selection from the form.

        ' Initialize default button and print Message

        Selected_Button = "Cancel"
        Me.Text = Title
        lblMessage.Text = Message

        ' All four buttons share one handler, which dispatches on the button's caption.
        AddHandler Me.btnPrint.Click, AddressOf Button_Click
        AddHandler Me.btnCancel.Click, AddressOf Button_Click
        AddHandler Me.btnPage.Click, AddressOf Button_Click
        AddHandler Me.btnPrinter.Click, AddressOf Button_Click
        ' ShowDialog blocks until the form closes, so the value returned below is whatever
        ' Button_Click stored.
        Me.ShowDialog()

        ' Return selection to calling sub

        Display_Form = Selected_Button

    End Function

    Private Sub Button_Click(ByVal sender As Object, _
                             ByVal e As System.EventArgs)

        ' Purpose: Capture user choice.

        Dim Click_Button As New Button
        Click_Button = DirectCast(sender, Button)
        Select Case Click_Button.Text
            Case "Page Setup..."

                ' The title bar shows the string returned by the setup routine, and the dialog
                ' stays open.
                Me.Text = xDeclare.cPrinting.Page_Setup()

            Case "Printer Setup..."

                Me.Text = xDeclare.cPrinting.Printer_Setup()

            Case Else
                ' Any other caption ends the dialog and becomes the returned choice.
                Selected_Button = Click_Button.Text
                ' Force Close Event for cancel or close operation:
                Me.Close()

        End Select

    End Sub

    Private Sub frmPrint_FormClosing(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                                      Handles Me.FormClosing

        ' Disposing on close means an instance can be shown only once.
        Me.Dispose()

    End Sub

End Class
