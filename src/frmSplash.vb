''' <summary>
''' Splash form that, on load, shows the app-starting cursor, sets its size to 502 by 302, and fills
''' AppInfo with the assembly title and VersionInfo with "Release major.minor.build.revision". Both
''' label heights scale with the horizontal DPI: at 96 DPI they are 36 and 20 pixels, and at 144 DPI
''' they are 54 and 30. Any exception during load is shown in a message box with its message and
''' source instead of being thrown on. The form disposes itself when closing.
''' </summary>
Public NotInheritable Class frmSplash

    Private Sub frmSplash_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

    Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try

            ' The following load the caption text on the splash screen.
            Me.Cursor = Cursors.AppStarting
            Me.Width = 502
            Me.Height = 302
            Dim AppTitle As String
            Dim grfx As Graphics = Me.CreateGraphics
            Dim ReleaseNumber As String
            Dim xres As Single = grfx.DpiX
            grfx.Dispose()
            AppTitle = My.Application.Info.Title
            AppInfo.Height = CInt(36 * xres / 96)
            AppInfo.Text = AppTitle
            ReleaseNumber = "Release "
            ReleaseNumber = ReleaseNumber & My.Application.Info.Version.Major & "."
            ReleaseNumber = ReleaseNumber & My.Application.Info.Version.Minor & "."
            ReleaseNumber = ReleaseNumber & My.Application.Info.Version.Build & "."
            ReleaseNumber = ReleaseNumber & My.Application.Info.Version.Revision
            VersionInfo.Height = CInt(20 * xres / 96)
            VersionInfo.Text = ReleaseNumber

        Catch ex As Exception
            Dim ErrorMessage As String = "Error in frmSplash_Load: "
            ErrorMessage = ErrorMessage & vbCrLf
            ErrorMessage = ErrorMessage & ex.Message
            ErrorMessage = ErrorMessage & vbCrLf
            ErrorMessage = ErrorMessage & ex.Source
            MsgBox(ErrorMessage, MsgBoxStyle.Information, "Unknown Error")
        End Try

    End Sub

End Class
