' Starts the application in two phases that must run in order. Initialize_Main_Application logs
' startup, loads settings and files, prepares four databases, loads data sets and culture, and
' builds the main form. If Crash is still False, it also builds the toolbars, menus, status bar
' and forms, and opens an empty project. Finalize_Main_Application stops the process if Crash is
' set. Otherwise it checks licensing, shows the version, logs on the user, may show the About and
' recent-projects dialogs, opens a project named on the command line, and may prompt for
' activation.
Imports xLicensing4
Public Class aMain
    Friend Sub Initialize_Main_Application()
        Try
            AppLog.Add("Application.log started on " & Now.ToString)
            AppLog.Add("============================================================")

            Check_Components_Version()

            Ini_MyApp_Variables()
            Ini_MyApp_Files()
            Set_Dev_Mode()

            ' In dev mode the reset flags are set True for databases 0, 2 and 3 and False for 1,
            ' before any database is initialized.
            If DevMode Then
                DB_Reset_File(0) = True
                DB_Reset_File(1) = False
                DB_Reset_File(2) = True
                DB_Reset_File(3) = True
            End If

            ' Each index 0 to 3 returns a path under Local_Folder. The loaders below read three of
            ' these paths, so these calls must come first.
            Application_Data_Path = cDatabase.Initialize_Database(0, Local_Folder)
            User_Defaults_Path = cDatabase.Initialize_Database(1, Local_Folder)
            User_Data_Path = cDatabase.Initialize_Database(2, Local_Folder)
            User_Results_Path = cDatabase.Initialize_Database(3, Local_Folder)

            Help_Path = Ini_Help_chm_File(Local_Folder)

            cApplication_Data.Load_Application_Data(Application_Data_Path)
            cUser_Defaults.Initialize_Dataset(User_Defaults_Path)
            cUser_Results.Initialize_Dataset(User_Results_Path)

            Set_Culture_And_Display()

            frmMain.Initialize_MainForm_Properties()

            ' Toolbars, menus, status bar and forms are built only while Crash is still False at
            ' this point.
            If Crash = False Then
                cToolbar.Initialize_Toolbars()
                cMainMenu.Initialize_Menubar()
                cStatusbar.Initialize_Statusbar()
                cForm_Action.Initialize_All_Forms()
                ' An empty name and False start a blank project. Finalize_Main_Application uses
                ' the same call later with a file path.
                cData_Action.New_Project("", False)
            End If

        Catch ex As Exception
            Dim s As String
            ' The message holds the method name, the exception message and its source, each on its
            ' own line.
            s = "Error in Initialize_Main_Application(): "
            s += vbCrLf
            s += ex.Message
            s += vbCrLf
            s += ex.Source
            ' The error is shown, not rethrown, and Crash is set so Finalize_Main_Application ends.
            MsgBox(s, MsgBoxStyle.Information, "Unknown Error")
            Crash = True
        End Try
    End Sub
    Friend Sub Finalize_Main_Application()
        Dim LIC_Verified As Boolean
        '-----------------------------------------
        Try
            '-----------------------------------------------------
            ' Used to abort the Application in case of a Crash
            '-----------------------------------------------------
            If Crash Then
                Dim s1 As String = ""
                s1 = s1 & "A critical error was encountered during initialization.  "
                s1 = s1 & "This Application can't continue and will terminate."
                s1 = s1 & System.Environment.NewLine
                s1 = s1 & "Refer to Application.log for more information."
                ' After the message, the log is shown and End stops the process at once, so none
                ' of the startup steps below run.
                MsgBox(s1, MsgBoxStyle.Critical, Title)
                View_Application_Log()
                End
            End If
            '-----------------------------------------
            ' Check License Codes
            '-----------------------------------------
            Machine_Activation()

            ' DoEvents lets pending window messages run between the startup steps, so the screen
            ' can update before the next dialog.
            My.Application.DoEvents()
            '-----------------------------------------
            ' Display version information on Statusbar
            '-----------------------------------------
            Dim s As String
            s = Get_Licence_Info("Mode") & Chr(32)
            s += CStr(My.Application.Info.Version.Major) & "."
            s += CStr(My.Application.Info.Version.Minor) & "."
            s += CStr(My.Application.Info.Version.Build) & "."
            s += CStr(My.Application.Info.Version.Revision)
            cStatusbar.Set_Statusbar_Label(5, s, True)

            '-----------------------------------------
            ' LOGON User
            '-----------------------------------------
            LIC_Verified = Logon_User(0)
            If LIC_Verified = False Then Exit_Application(True, False)

            '-----------------------------------------
            ' Show AboutBox, if allowed
            '-----------------------------------------
            Dim Show_About As Integer
            ' Base variable 55 is converted to an integer, and any value above zero shows the
            ' About box. Variable 57 below works the same way for the recent-projects form.
            Show_About = CInt(cVariables.Get_Base_Variable(55, 1, 0, 0))
            If Show_About > 0 Then
                frmAbout.ShowDialog()
            End If
            My.Application.DoEvents()

            '-----------------------------------------
            ' Process Command Line Arguments
            '-----------------------------------------
            Dim sArg As String
            sArg = Get_Command_Line_Arguments()

            If DevMode Then
                ' In dev mode the command-line value is replaced by a fixed project path.
                sArg = "d:\xFolders\xData\UniPile5\DevMode.Unipile5"
            End If

            ' Only values longer than 6 characters open a project. An empty string, or exactly
            ' "/MODE=", which is 6 characters, is ignored.
            If Len(sArg) > 6 Then
                cData_Action.New_Project(sArg, False)
            End If
            My.Application.DoEvents()

            '-----------------------------------------
            ' Show last used Projects form
            '-----------------------------------------
            Dim Show_RecentProjects As Integer
            Show_RecentProjects = CInt(cVariables.Get_Base_Variable(57, 1, 0, 0))
            If Show_RecentProjects > 0 Then
                frmRecent_Projects.ShowDialog()
            End If
            My.Application.DoEvents()

            '-----------------------------------------
            ' Application is ready for actions...
            '-----------------------------------------
            AppLog.Add("")
            AppLog.Add("Initialization completed.  Waiting for user action...")

            Dim pFlag As Boolean = False
            ' The first three modes pass True and the next three pass False. Any other mode leaves
            ' pFlag False, so no activation action runs.
            Select Case Application_Mode
                Case "DEMO", "BETA", "EDUCATIONAL"
                    pFlag = Show_Activation_Message(True)
                Case "BASIC", "STANDARD", "PROFESSIONAL"
                    pFlag = Show_Activation_Message(False)
            End Select
            '-----------------------------------------
            If pFlag Then
                Perform_Menu_Action("Activate", -1)
            End If
            '-----------------------------------------

        Catch ex As Exception
            Dim s As String
            s = "Error in Finalize_Main_Application(): "
            s += vbCrLf
            s += ex.Message
            s += vbCrLf
            s += ex.Source
            MsgBox(s, MsgBoxStyle.Information, "Unknown Error")
        End Try
    End Sub
    '=============================================================================
    ' Private Functions
    '=============================================================================
    Private Function Get_Command_Line_Arguments() As String
        AppLog.Add("")
        AppLog.Add("Get_Startup_Command_Line()...")
        Dim sValidArg As String = ""

        Dim strLine As String
        Dim sArg As String = ""
        ' Arguments are joined with single spaces and the trailing space is trimmed. For example,
        ' "a" and "b" become "a b", so a path split at its spaces is joined again.
        For Each strLine In My.Application.CommandLineArgs()
            sArg += strLine & Chr(32)
        Next
        sArg = Trim(sArg)

        If Len(sArg) > 0 Then
            ' The test ignores case. An argument that is exactly "/MODE=" is logged but not
            ' returned, so the caller gets an empty string. Any other value is returned unchanged.
            Select Case UCase(sArg)
                Case "/MODE="
                Case Else : sValidArg = sArg
            End Select
        End If

        ' The raw argument is logged even when it is filtered out above.
        If Len(sArg) > 0 Then
            AppLog.Add("..." & sArg)
        Else
            AppLog.Add("...Not specified")
        End If

        Return sValidArg
    End Function
    Private Sub Check_Components_Version()
        AppLog.Add("Check_Components_Version()...")
        Dim s As String = "..."
        s += My.Application.Info.AssemblyName
        s += ".exe v"
        s += CStr(My.Application.Info.Version.Major) & "."
        s += CStr(My.Application.Info.Version.Minor) & "."
        s += CStr(My.Application.Info.Version.Build) & "."
        s += CStr(My.Application.Info.Version.Revision)
        AppLog.Add(s)

        ' The component version string is logged as returned, right after the executable's own
        ' version line.
        s = Get_DLL_Version()
        AppLog.Add(s)
    End Sub

End Class
