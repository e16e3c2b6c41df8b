''' <summary>
''' The MDI container that My.Application starts after the splash screen. Menus, toolbars and the
''' status bar are added by clsMainMenu, clsToolBars and clsStatusBar during aMain's start-up.
''' </summary>
Public Class frmMain
    Dim Main_Application As New aMain

    ''' <summary>
    ''' Title, registration in All_Forms under kfrmMain, and the geometry saved by Exit_Application
    ''' in variables 50-54. Saved geometry outside the primary screen's working area is replaced
    ''' by defaults.
    ''' </summary>
    Friend Sub Initialize_MainForm_Properties()
        All_Forms.Add(Me)
        Me.Tag = kfrmMain
        Me.Text = MyApp.Title

        Dim iFormWidth As Integer = CInt(cVariables.Get_Base_Variable(kForm_Width, kfrmMain, 0, 0))
        Dim iFormHeight As Integer = CInt(cVariables.Get_Base_Variable(kForm_Height, kfrmMain, 0, 0))
        Dim iPositionLeft As Integer = CInt(cVariables.Get_Base_Variable(kForm_Left, kfrmMain, 0, 0))
        Dim iPositionTop As Integer = CInt(cVariables.Get_Base_Variable(kForm_Top, kfrmMain, 0, 0))
        Dim iWindow_State As Integer = CInt(cVariables.Get_Base_Variable(kForm_State, kfrmMain, 0, 0))

        Dim Area As Rectangle = My.Computer.Screen.WorkingArea
        If iFormWidth < 50 Or iFormWidth > Area.Width Or iFormHeight < 50 Or iFormHeight > Area.Height _
            Or iPositionLeft < 0 Or iPositionLeft > Area.Width Or iPositionTop < 0 Or iPositionTop > Area.Height Then
            iFormWidth = CInt(0.8 * Area.Width)
            iFormHeight = CInt(0.8 * Area.Height)
            iPositionLeft = CInt(0.1 * Area.Width)
            iPositionTop = CInt(0.1 * Area.Height)
        End If
        Me.SetBounds(iPositionLeft, iPositionTop, iFormWidth, iFormHeight)
        If iWindow_State = FormWindowState.Maximized Then Me.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Main_Application.Initialize_Main_Application()
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Main_Application.Finalize_Main_Application()
    End Sub

    ''' <summary>
    ''' Closing by the user goes through Exit_Application, which ends the program when it proceeds
    ''' and returns only when the user cancels. Its own Application.Exit closes the form again.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.ApplicationExitCall Then Exit Sub
        Exit_Application(False, False)
        e.Cancel = True
    End Sub

End Class
