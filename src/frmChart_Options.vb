''' <summary>
''' Shows a modal options dialog for one chart. Show_Chart_Options fills a quadrant list and up to
''' six labelled checkboxes from a string array, then blocks on ShowDialog. The Accept and Cancel
''' buttons set Accept_Changes before closing the form. FormClosing writes the values back through
''' cVariables.Set_Base_Variable only when that flag is true, then disposes the form, so the writes
''' finish before Show_Chart_Options returns the flag.
''' </summary>
Public Class frmChart_Options

    Private ChartID As Integer
    Private Quadrant As Integer

    ''' <summary>
    ''' Stays False if the window is closed without either button, so nothing is saved.
    ''' </summary>
    Private Accept_Changes As Boolean = False

    ''' <summary>
    ''' Info holds the chart id, title, quadrant (1–4), then label/checked pairs at 3/4 through
    ''' 13/14, then the points flag at 15. The strings are converted implicitly to Integer or
    ''' Boolean.
    ''' </summary>
    Friend Function Show_Chart_Options(ByVal Info As String()) As Boolean

        Dim str_buffer As String

        ChartID = Info(0)
        ' Turns "Sales (Chart)" into "Sales (Options)".
        str_buffer = Replace(Info(1), "(Chart)", "(Options)")
        Me.Text = str_buffer

        Quadrant = Info(2)

        cbo1.Items.Clear()
        cbo1.Items.Add("1st Quadrant")
        cbo1.Items.Add("2nd Quadrant")
        cbo1.Items.Add("3rd Quadrant")
        cbo1.Items.Add("4th Quadrant")

        ' Quadrant 1 selects index 0. A value above 4 falls outside the four items.
        cbo1.SelectedIndex = Quadrant - 1

        ' An empty label hides the checkbox, and its checked entry is not read.
        If Len(Info(3)) > 0 Then
            cbox1.Text = Info(3)
            cbox1.Visible = True
            cbox1.Checked = Info(4)
        Else : cbox1.Visible = False
        End If

        If Len(Info(5)) > 0 Then
            cbox2.Text = Info(5)
            cbox2.Visible = True
            cbox2.Checked = Info(6)
        Else : cbox2.Visible = False
        End If

        If Len(Info(7)) > 0 Then
            cbox3.Text = Info(7)
            cbox3.Visible = True
            cbox3.Checked = Info(8)
        Else : cbox3.Visible = False
        End If

        If Len(Info(9)) > 0 Then
            cbox4.Text = Info(9)
            cbox4.Visible = True
            cbox4.Checked = Info(10)
        Else : cbox4.Visible = False
        End If

        If Len(Info(11)) > 0 Then
            cbox5.Text = Info(11)
            cbox5.Visible = True
            cbox5.Checked = Info(12)
        Else : cbox5.Visible = False
        End If

        cbox6.Text = Info(13)
        If Len(Info(13)) > 0 Then
            cbox6.Visible = True
            cbox6.Checked = Info(14)
        Else : cbox6.Visible = False
        End If

        cbox_Points.Checked = Info(15)

        ' The box is only disabled, so its value is still saved on accept.
        If ChartID = 7 Then
            cbox_Points.Enabled = False
        End If

        Me.ShowDialog()

        Show_Chart_Options = Accept_Changes

    End Function

    Private Sub frmChart_Options_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Dim int_buffer As Integer
        Dim log_buffer As Boolean

        If Me.Accept_Changes = True Then

            ' Turns the zero-based index back into a quadrant, e.g. index 2 becomes 3.
            int_buffer = cbo1.SelectedIndex + 1
            cVariables.Set_Base_Variable(int_buffer, 75, ChartID, 0, 1)

            log_buffer = True
            ' Hidden checkboxes are skipped, so their stored values stay unchanged. The fourth
            ' argument is the checkbox position, 0–5.
            If cbox1.Visible = True Then
                log_buffer = cbox1.Checked
                cVariables.Set_Base_Variable(log_buffer, 76, ChartID, 0, 1)
            End If
            If cbox2.Visible = True Then
                log_buffer = cbox2.Checked
                cVariables.Set_Base_Variable(log_buffer, 76, ChartID, 1, 1)
            End If
            If cbox3.Visible = True Then
                log_buffer = cbox3.Checked
                cVariables.Set_Base_Variable(log_buffer, 76, ChartID, 2, 1)
            End If
            If cbox4.Visible = True Then
                log_buffer = cbox4.Checked
                cVariables.Set_Base_Variable(log_buffer, 76, ChartID, 3, 1)
            End If
            If cbox5.Visible = True Then
                log_buffer = cbox5.Checked
                cVariables.Set_Base_Variable(log_buffer, 76, ChartID, 4, 1)
            End If
            If cbox6.Visible = True Then
                log_buffer = cbox6.Checked
                cVariables.Set_Base_Variable(log_buffer, 76, ChartID, 5, 1)
            End If

            log_buffer = cbox_Points.Checked
            cVariables.Set_Base_Variable(log_buffer, 77, ChartID, 0, 1)

        End If

        ' The instance cannot be shown again after this.
        Me.Dispose()

    End Sub

    Private Sub btn_Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Accept.Click

        ' Must be set before Close, because FormClosing reads it.
        Accept_Changes = True

        Me.Close()

    End Sub

    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click

        Accept_Changes = False

        Me.Close()

    End Sub
End Class
