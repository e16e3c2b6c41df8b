''' <summary>
''' Fills an About window with licence fields read through xLicensing4.cMain, the assembly version,
''' an image and the lines of a history text file. A startup preference is read from base variable
''' 55,1,0,0 on load and written back to the same slot on closing: 1 when CheckBox1 is checked, 0
''' otherwise. btnExit calls Close, which reaches the closing handler. btnManage hands off to
''' xLicensing4.cMain.Manage_Users.
''' </summary>
Public Class frmAbout

    ''' <summary>
    ''' All licence values are fetched before any label is set. Image and history failures are
    ''' caught so the form still opens, but licence lookups are not wrapped.
    ''' </summary>
    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Read License Info
        Dim strPCName As String = xLicensing4.cMain.Get_Licence_Info("Computer")
        Dim strUserName As String = xLicensing4.cMain.Get_Licence_Info("User")
        Dim strVisitor As String = xLicensing4.cMain.Get_Licence_Info("Visitor")
        Dim strSeats As String = xLicensing4.cMain.Get_Licence_Info("Seats")
        Dim strCompany As String = xLicensing4.cMain.Get_Licence_Info("Company")
        Dim strMode As String = xLicensing4.cMain.Get_Licence_Info("Mode")
        Dim _strSerial As String = xLicensing4.cMain.Get_Licence_Info("Serial")
        Dim strRegistration As String = xLicensing4.cMain.Get_Licence_Info("Registration")
        Dim strExpiration As String = xLicensing4.cMain.Get_Licence_Info("Expiration")

        Me.Text = "About " & MyApp.Title

        'About Image
        Try
            ' If the path is missing or not a readable image, the exception is swallowed and
            ' About_Pic keeps whatever image it already had.
            Dim _About As New Bitmap(MyApp.About_Image_Path)
            About_Pic.Image = _About
        Catch ex As Exception

        End Try

        'Software versions
        Dim strVersion As String = ""
        ' Joins the four version parts with dots: major 1, minor 4, build 0 and revision 12 give
        ' 1.4.0.12.
        strVersion = strVersion & My.Application.Info.Version.Major & "."
        strVersion = strVersion & My.Application.Info.Version.Minor & "."
        strVersion = strVersion & My.Application.Info.Version.Build & "."
        strVersion = strVersion & My.Application.Info.Version.Revision

        'Fill Info Fields
        lbl_copyright.Text = "Copyright " & Chr(169) & " 2011-2022 Northwind Engineering Inc"
        lbl_licence.Text = "This product is licensed to:"
        lbl_host.Text = "User: " & strPCName & "\" & strUserName & " (Visitor " & strVisitor & " of " & strSeats & ")"
        lbl_company.Text = "Company: " & strCompany
        lbl_version.Text = "Version: " & strMode & " Version " & strVersion
        lbl_Serial.Text = "Serial #: " & _strSerial
        lbl_Registration.Text = "Registration #: " & strRegistration
        lbl_expiration.Text = "Expiration: " & strExpiration

        Dim str_Warning As String = ""
        str_Warning = str_Warning & "Warning: This software is protected by "
        str_Warning = str_Warning & "copyright law and international treaties.  "
        str_Warning = str_Warning & "Unauthorized reproduction or distribution of this "
        str_Warning = str_Warning & "application, or any portion of it, may result in severe "
        str_Warning = str_Warning & "civil and criminal penalties, and will be prosecuted "
        str_Warning = str_Warning & "to the maximum extent possible under law."

        lbl_warning.Text = str_Warning

        'Always show About window at startup
        CheckBox1.Text = "Always show About window at startup"

        ' Any stored value above zero checks the box; zero or a negative value leaves it
        ' unchecked.
        Dim Aflag As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(55, 1, 0, 0))
        If Aflag > 0 Then
            CheckBox1.Checked = True
        End If

        ' Create the ToolTip and associate with the Form container.
        Dim toolTip1 As New ToolTip()
        toolTip1.SetToolTip(btnManage, "Manage users connected to application")
        toolTip1.SetToolTip(btnExit, "Exit About window")

        'My History
        Try
            Using sr2 As New System.IO.StreamReader(MyApp.History_Path)
            Dim line As String
            ' Loops until ReadLine returns Nothing at end of file; the check keeps that final
            ' Nothing out of the list.
            Do
                line = sr2.ReadLine
                If IsNothing(line) = False Then
                    list_history.Items.Add(line)
                End If
            Loop While Not line Is Nothing
            End Using
        Catch Ex As Exception
            ' On any read error, the path and exception message are shown; lines added before the
            ' failure remain above them.
            list_history.Items.Add("Error while accessing " & MyApp.History_Path & ".")
            list_history.Items.Add("Contact your system administrator for more information.")
            list_history.Items.Add(Ex.Message)
        End Try

    End Sub

    Private Sub frmAbout_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'Save state of Checkbox1
        Dim _flag As Integer = 0
        If CheckBox1.Checked = True Then
            _flag = 1
        End If
        ' Uses the same slot read in Load, so the choice is seen the next time the window opens.
        xDeclare.cVariables.Set_Base_Variable(_flag, 55, 1, 0, 0)

        Dispose()

    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        'Exit
        Me.Close()

    End Sub

    Private Sub btnManage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManage.Click
        'Manage Users
        Dim okM As Boolean = xLicensing4.cMain.Manage_Users()

    End Sub

End Class
