''' <summary>
''' A question box whose buttons are named by the Buttons text, each name separated by "_"
''' (e.g. "Append_Overwrite_Cancel"). Display_Form returns the name of the button clicked, or
''' the last name when the box is closed without a click.
''' </summary>
Public Class frmMessage
    Dim Answer As String = ""

    Friend Function Display_Form(ByVal Question As String, ByVal Buttons As String, ByVal Title As String) As String
        Dim Names() As String = Buttons.Split("_"c)
        Me.Text = Title
        Me.lblQuestion.Text = Question
        Me.pnlButtons.Controls.Clear()
        ' The flow runs right to left, so the last name is added first and stands rightmost.
        For i As Integer = UBound(Names) To 0 Step -1
            Dim myButton As New Button
            myButton.Text = Names(i)
            AddHandler myButton.Click, AddressOf Button_Click
            Me.pnlButtons.Controls.Add(myButton)
        Next
        Answer = Names(UBound(Names))
        Me.ShowDialog()
        Return Answer
    End Function

    Private Sub Button_Click(sender As Object, e As EventArgs)
        Answer = CType(sender, Button).Text
        Me.Close()
    End Sub

End Class
