Public Class frmWait

#Region " Form Controls "

    ''' <summary>
    ''' Message is read only for "Custom"; any unknown context shows the results text.
    ''' </summary>
    Sub Show_Form(ByVal Context As String, Optional ByRef Message As String = "")

        ' Show the wait cursor
        Application.UseWaitCursor = True
        ' Lets the wait cursor appear before the long job blocks the UI.
        Application.DoEvents()

        ' Set the form
        Select Case Context
            Case "Custom" : Label1.Text = Message
            Case "Updating results" : Label1.Text = "Updating results... Please wait."
            Case "Updating data" : Label1.Text = "Updating data... Please wait."
            Case "Updating results and data" : Label1.Text = "Updating results and data... Please wait."
            Case "Saving project" : Label1.Text = "Saving project file... Please wait."
            Case "Importing" : Label1.Text = "Importing data... Please wait."
            Case Else : Label1.Text = "Updating results... Please wait."
        End Select
        Me.Visible = True
        ' Lets the form and its message paint before the long job blocks the UI.
        Application.DoEvents()

    End Sub

    Sub Hide_Form()

        ' Hide this form
        Me.Visible = False
        ' Clears the wait cursor for the whole application, so calls should be paired with
        ' Show_Form.
        Application.UseWaitCursor = False
        Application.DoEvents()

    End Sub

#End Region


End Class
