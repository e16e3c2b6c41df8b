Imports System.Windows.Forms
Imports System.Math

Public Class frmProgress

    Private Last_Perc As Integer
    Private Process As New Label
    Private Last_ETA As New Label
    Private Pgb1 As New System.Windows.Forms.ProgressBar
    Private Cancel As New Button
    Private Start_Time As Double
    Private Interval_Check As Integer
    Private Counter_Check As Integer
    Private Counter_Correction() As Double = {100.0#, 12.5#, 5.25#, 3.5#, 2.55#, 2.0#, 1.65#, 1.4#, 1.2#, 1.05, 1.0#}

    ''' <summary>
    ''' All controls are built here, so this must run before Display_Form. Tag holds FormID so the
    ''' form can be found in All_Forms.
    ''' </summary>
    Friend Sub Initialize_Form(ByVal FormID As Integer)

        ' Purpose:  To add form to All_Forms collection, set up basic controls, and size and position form.

        ' Objective:  Add form to All_Forms collection and format form.

        ' 1.0 Add Form to All_Forms and Set Tag
        ' 2.0 Specify Frame Attributes
        ' 3.0 Add Controls to Frame
        ' 4.0 Format Text Data

        ' Steps:  [1.0] Add form and set tag property
        '         [2.0] Specify attributes of frame (e.g., location)
        '         [3.0] Specify attributes of controls then add controls to frame
        '         [4.0] Format text data for each object.

        ' [1.0] Add form to All_Forms collection and set tag property (to let you know which form "points" to the property)

        xDeclare.All_Forms.Add(Me)
        Me.Tag = FormID

        ' [2.0] Specify attributes of frame (e.g., location)

        Me.MdiParent = frmMain
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        ' With no control box, the Stop button is the only way to cancel from this form.
        Me.ControlBox = False
        Me.Width = 500
        Me.Height = 200
        Me.StartPosition = FormStartPosition.CenterScreen

        ' [3.0] Add and specify attributes of controls (e.g., text display)


        ' Description of Process
        Process.Text = "Describe current process here..."
        Process.AutoEllipsis = True
        Process.TextAlign = ContentAlignment.MiddleLeft
        Process.Width = CInt(Me.Width * 0.85)
        Process.Top = 10
        ' With Width 500, Process.Width is 425 and Left is CInt(37.5) = 38, which centres the
        ' label.
        Process.Left = CInt((Me.Width - Process.Width) / 2)
        Me.Controls.Add(Process)

        ' ETA Display
        Last_ETA.Text = ""
        Last_ETA.AutoSize = True
        Last_ETA.Top = 75
        Last_ETA.Left = CInt((Me.Width - Process.Width) / 2)
        Last_ETA.Visible = False
        Me.Controls.Add(Last_ETA)

        ' Progress Bar
        With Pgb1
            .Width = CInt(Me.Width * 0.85)
            .Height = 20
            .Top = 40
            .Left = CInt((Me.Width - Pgb1.Width) / 2)
            .Style = System.Windows.Forms.ProgressBarStyle.Continuous
            .Minimum = 0
            .Maximum = 100
            .Value = 0
        End With
        Me.Controls.Add(Pgb1)

        ' Stop... Button
        Cancel.Text = "Stop..."
        Cancel.Height = 25
        Cancel.Width = 70
        ' This keeps the button near the bottom right, at 405,130 on a 500 x 200 form.
        Cancel.Left = Me.Width - (Cancel.Width + 25)
        Cancel.Top = Me.Height - (Cancel.Height + 45)
        ' The button stays disabled until Display_Form, so Stop cannot be pressed before a run
        ' starts.
        Cancel.Enabled = False
        AddHandler Cancel.Click, AddressOf Cancel_Click
        Me.Controls.Add(Cancel)

    End Sub

    Friend Sub Display_Form()

        ' Purpose:  To display current data in the frame.

        ' Objective:  Display current data in the frame.

        ' Steps:     A. Set up basic properties of the frame on open.
        '            B. Set values for controls.

        ' History:   Updated 3/31/2009 to format controls for display.

        ' Stage A:  Set up frame to be displayed

        Pgb1.Minimum = xDeclare.Progress(1).Minimum
        Pgb1.Maximum = xDeclare.Progress(1).Maximum
        ' Count must lie within Minimum..Maximum, or setting Value throws.
        Pgb1.Value = xDeclare.Progress(1).Count
        Cancel.Enabled = True
        Cancel.Cursor = System.Windows.Forms.Cursors.Default
        Process.Text = xDeclare.Progress(1).Process & "... "
        Last_Perc = 0
        Interval_Check = 1
        ' This is ten percent of Maximum. For example, Maximum 1000 gives 100.
        Counter_Check = CInt(xDeclare.Progress(1).Maximum * 10 / 100)
        Start_Time = Now.ToOADate
        Last_ETA.Text = "-1"

        ' Display
        Me.Visible = True
        Me.Activate()

    End Sub

    Friend Sub Reset_Progress()

        Pgb1.Minimum = xDeclare.Progress(1).Minimum
        Pgb1.Maximum = xDeclare.Progress(1).Maximum
        Pgb1.Value = xDeclare.Progress(1).Count

    End Sub

    ''' <summary>
    ''' Each call advances Count by one. It returns False, because when Cancel is set it throws
    ''' Exception("Cancel") instead, so callers must catch it.
    ''' </summary>
    Friend Function Update_Progress(Optional ByVal Refresh As Boolean = False) As Boolean

        Dim Perc As Double

        xDeclare.Progress(1).Count += 1

        Perc = (xDeclare.Progress(1).Count / xDeclare.Progress(1).Maximum) * 100

        ' Only refresh screen if at least the next 1% has been completed.

        If Perc > Last_Perc Or (Refresh = True) Then

            ' This moves the redraw threshold past the current percentage. For example, Perc 18.5
            ' gives CInt(19.5) = 20, so the next redraw waits until Perc exceeds 20.
            Last_Perc = CInt(Perc + 1)
            Process.Text = xDeclare.Progress(1).Process & "... " & Format(Perc, "0") & "%"
            ' Calling this more times than Maximum pushes Count past Maximum and makes this throw.
            Pgb1.Value = xDeclare.Progress(1).Count

        End If

        ' This lets the Stop click and repaints run during a loop on the UI thread. Other events
        ' can also run here.
        My.Application.DoEvents()

        If xDeclare.Progress(1).Cancel = True Then

            ' The flag is not cleared here, so every later call also throws.
            Throw (New System.Exception("Cancel"))

        Else

            Update_Progress = xDeclare.Progress(1).Cancel

        End If

    End Function

    Friend Sub End_Progress()

        Me.Hide()

    End Sub

    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Purpose:  To stop current analysis on user request.

        Dim strMsg As String
        Dim Result As MsgBoxResult

        ' DevMode cancels at once without asking for confirmation.
        If cAdmin.DevMode Then

            xDeclare.Progress(1).Cancel = True

        Else

            strMsg = "Stop current analysis.  Are you sure?"
            Result = MsgBox(strMsg, MsgBoxStyle.YesNo, "Stop!")
            If Result = MsgBoxResult.Yes Then xDeclare.Progress(1).Cancel = True


        End If

    End Sub

    Private Sub frmProgress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a user close is turned into a hide, so the instance is kept for reuse. Other close
        ' reasons still close it.
        If e.CloseReason = CloseReason.UserClosing Then
            'Cancel the Closing event from closing the form.
            e.Cancel = True

            'Don't destroy this form, simply hide from user.
            Me.Hide()
        End If

    End Sub

End Class
