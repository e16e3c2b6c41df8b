''' <summary>
''' Builds a status strip on frmMain with six text slots and a marquee progress bar, and shows or
''' hides them around long work. Initialize_Statusbar must run first, because the other methods use
''' the label array and Progress that it creates. Start_Progress and End_Progress work as a pair and
''' also switch the application's wait cursor on and off.
''' </summary>
Friend Class clsStatusBar
    Dim StatusBar As New StatusStrip
    Dim StatusBarLabel() As ToolStripStatusLabel
    Dim StatusBarProgress As ToolStripProgressBar
    Public Progress As ProgressBar
    Friend Sub Initialize_Statusbar()
        AppLog.Add("Initialize_Statusbar()")
        ' Index 0 stays empty. Passes 1 to 6 create the labels, and the seventh pass adds the
        ' progress bar.
        ReDim StatusBarLabel(6)
        For i = 1 To 7
            If i < 7 Then
                StatusBarLabel(i) = New ToolStripStatusLabel()
                StatusBarLabel(i).Text = i.ToString
                StatusBarLabel(i).Visible = False
                StatusBarLabel(i).BorderSides = ToolStripStatusLabelBorderSides.Right
                StatusBarLabel(i).BorderStyle = Border3DStyle.Flat
                StatusBar.Items.Add(StatusBarLabel(i))
            Else
                StatusBarProgress = New ToolStripProgressBar()
                StatusBarProgress.Visible = False
                StatusBarProgress.Style = ProgressBarStyle.Marquee
                StatusBarProgress.AutoSize = False
                StatusBarProgress.Width = 200
                StatusBar.Items.Add(StatusBarProgress)
            End If
        Next
        frmMain.Controls.Add(StatusBar)
        ' Progress is the bar's hosted ProgressBar, so callers can drive it directly.
        Progress = StatusBarProgress.ProgressBar
    End Sub
    Friend Sub Start_Progress()
        Progress.SuspendLayout()
        Progress.Style = ProgressBarStyle.Marquee
        Progress.MarqueeAnimationSpeed = 25
        StatusBarLabel(6).AutoSize = False
        StatusBarLabel(6).Text = ""
        ' Label 6 takes the width left after labels 1 to 5 and the bar, less 25. For example, a
        ' 1000-pixel strip with five 100-pixel labels and the 200-pixel bar gives 275.
        Dim X As Integer = StatusBar.Width
        X = X - StatusBarLabel(1).Width
        X = X - StatusBarLabel(2).Width
        X = X - StatusBarLabel(3).Width
        X = X - StatusBarLabel(4).Width
        X = X - StatusBarLabel(5).Width
        X = X - Progress.Width
        StatusBarLabel(6).Width = X - 25
        StatusBarLabel(6).Visible = True
        Progress.Visible = True
        Progress.ResumeLayout()
        Application.UseWaitCursor = True
        ' DoEvents lets the strip repaint before the caller starts its blocking work.
        Application.DoEvents()
    End Sub
    Friend Sub End_Progress()
        Progress.Style = ProgressBarStyle.Blocks
        Progress.Visible = False
        StatusBarLabel(6).Visible = False
        Application.UseWaitCursor = False
    End Sub
    Friend Sub Set_Statusbar_Label(ByVal ID As Integer, ByVal Text As String, Optional ByVal Visible As Boolean = True)
        ' IDs outside 1 to 6 are ignored without error.
        If ID < 1 Then Exit Sub
        If ID > UBound(StatusBarLabel) Then Exit Sub
        StatusBarLabel(ID).Text = Text
        StatusBarLabel(ID).Visible = Visible
    End Sub
End Class
