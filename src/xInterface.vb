' Routes menu and toolbar action strings to handlers in other modules, puts a save prompt in front
' of closing, saves window layout on exit, and runs licence activation and its logging.
' Perform_Menu_Action is the central dispatcher. Its "Exit" branch leads to Exit_Application,
' which asks Ask_Save_Data_Question first, then calls Update_User_Defaults before logging off and
' exiting. Shared flags such as Application_Mode and Save_Marker decide whether the save prompt
' appears, and both activation routines reset Application_Mode. Machine_Activation has to hand
' cMain.Initialize its validation array before it calls cMain.Machine_Activation.
Imports xLicensing4

#Region " xInterface Module "

Friend Module xInterface

#Region " Checking Save Data when Closing "

    ''' <summary>
    ''' Returns True when the caller may go on and discard the current state. Yes saves through the
    ''' "Save_Project_As" dialog and goes on unless that dialog is cancelled, No goes on without
    ''' saving, and Cancel stops. With no pending changes there is no prompt and the result is True.
    ''' </summary>
    Friend Function Ask_Save_Data_Question(ByVal Title As String) As Boolean
        Dim Proceed As Boolean = True

        ' In DEMO mode the shared Save_Marker flag is itself cleared before the test, so a demo
        ' session is never asked to save and this always returns True.
        If Application_Mode = "DEMO" Then Save_Marker = False
        If Save_Marker Then
            ' Update may be required...
            Dim Project_Path As String, DialResult As DialogResult
            Dim Message As String, Response As MsgBoxResult
            ' Reads the current project path from the variable store so the prompt can name the
            ' project.
            Project_Path = cVariables.Get_Base_Variable(101, 100, 0, 1)
            Message = "Some data have changed.  Do you want to save " & _
                      "Project: " & Project_Path & "?"
            Response = MsgBox(Message, MsgBoxStyle.YesNoCancel Or _
                                            MsgBoxStyle.Question, Title)
            ' Proceed starts as True, so any response not matched below still lets the caller
            ' continue.
            Select Case Response
                Case MsgBoxResult.Yes
                    Proceed = True
                    DialResult = cData_Action.Save_File("Save_Project_As")
                    ' Only a Cancel from the save dialog blocks the close; any other dialog result
                    ' counts as a completed save.
                    If DialResult = DialogResult.Cancel Then Proceed = False
                Case MsgBoxResult.No
                    Proceed = True
                Case MsgBoxResult.Cancel
                    Proceed = False
            End Select
        End If
        Return Proceed
    End Function

#End Region

#Region " xInterface Subs "

    ''' <summary>
    ''' Picks a handler by exact, case-sensitive action string. GroupID is only used by the Case
    ''' Else branch, where it is passed on to Show_Specific_Form.
    ''' </summary>
    Friend Sub Perform_Menu_Action(ByVal Action As String, ByVal GroupID As Integer)
        Dim Success As Boolean, Message As String
        Select Case Action

            Case "New_Project"
                cData_Action.New_Project("", True)

            Case "Open_Project"
                cData_Action.Open_File(Action)

            ' One Save_File routine covers saving and every export, and the Action string selects
            ' the mode. Its DialogResult is ignored here, unlike in Ask_Save_Data_Question.
            Case "Save_Project", "Save_Project_As"
                cData_Action.Save_File(Action)

            Case "Import_EvreNia_Data"
                cData_Action.Open_File(Action)

            Case "Import_Cone_Data"
                cData_Action.Open_File(Action)

            Case "Export_All"
                cData_Action.Save_File(Action)

            Case "Export_Soil", "Export_Pore", "Export_Load_Excv", _
                 "Export_Pile_Group", "Export_Functions"
                cData_Action.Save_File(Action)

            Case "Export_CPT"
                cData_Action.Save_File(Action)

            Case "Export_Site_Plan"
                cData_Action.Save_File(Action)

            Case "Export_Results", "Export_All_Results"
                cData_Action.Save_File(Action)

            Case "Export_Chart"
                cData_Action.Save_File(Action)

            Case "Page_Setup"
                cPrinting.Page_Setup()

            Case "Printer_Setup"
                cPrinting.Printer_Setup()

            Case "Print_Data"
                cPrinting.Print_Topic()

            Case "Recent_Projects"
                frmRecent_Projects.ShowDialog()

            Case "Exit"
                Exit_Application(False, False)

            Case "Edit_Data"
                cForm_Action.Show_Specific_Form("", -1)

            Case "Previous", "Next"
                frmTreeGrid.Goto_Previous_Next_Node(Action)

            Case "Add_Node"
                cData_Action.Add_New_Set_Of_Data("", "")

            Case "Delete_Node"
                cData_Action.Delete_Data_User()

            Case "Copy"
                cData_Action.Copy_Data()

            Case "Paste"
                cData_Action.Paste_Data()

            Case "Move_Up", "Move_Dn"
                frmTreeGrid.Move_Up_Down_Node(Action)

            Case "Clear_All"
                cForm_Action.Hide_All_Forms()

            Case "Expand", "Collapse"
                frmTreeGrid.Expand_Collapse_Nodes(Action)

            Case "Analyze"
                cAnalysis.a_Main_Analysis()

            Case "Convert_Static"
                cAnalysis.Convert_To_Static_Method()

            Case "Summary"
                cForm_Action.Show_Specific_Form("frmSummary", 0)

            Case "Shaft_Resistance"
                cForm_Action.Show_Specific_Form("frmShaft_Resistance", 0)

            Case "Toe_Resistance"
                cForm_Action.Show_Specific_Form("frmToe_Resistance", 0)

            Case "Pile_Resistance"
                cForm_Action.Show_Specific_Form("frmPile_Resistance", 0)

            Case "Residual_Load"
                cForm_Action.Show_Specific_Form("frmResidual", 0)

            Case "Neutral_Plane"
                cForm_Action.Show_Specific_Form("frmNeutral_Plane", 0)

            Case "Embedment"
                cForm_Action.Show_Specific_Form("frmEmbedment", 0)

            Case "Settlement"
                cForm_Action.Show_Specific_Form("frmSettlement", 0)

            Case "Head_Down_Test"
                cForm_Action.Show_Specific_Form("frmHead_Down_Test", 0)

            Case "O_Cell_Test"
                cForm_Action.Show_Specific_Form("frmO_Cell_Test", 0)

            Case "Stress_Eff"
                cForm_Action.Show_Specific_Form("frmStressEff", 0)

            Case "Stress_Total"
                cForm_Action.Show_Specific_Form("frmStressTotal", 0)

            Case "Pile_Profile"
                cForm_Action.Show_Specific_Form("frmPile_Profile", 0)

            Case "Site_Plan"
                cForm_Action.Show_Specific_Form("frmCad", 0)

            Case "Chart_Results"
                cForm_Action.Show_Specific_Form("frmChart", 0)

            ' Preferences is opened with group 1, while the result forms above all use group 0.
            Case "frmPreferences"
                cForm_Action.Show_Specific_Form(Action, 1)

            Case "Latest_Release"
                cHelp_Action.Show_Website(Latest_Release_URL)

            Case "Register"
                cMain.Main_Registration()

            Case "Activate"
                User_Manual_Activation()

            Case "Application_Log"
                cAdmin.View_Application_Log()

            Case "Setup_Log"
                cAdmin.View_Setup_Log()

            Case "Activation_Log"
                cMain.View_Activation_Log()

            Case "Reset_Defaults"
                Reset_User_Defaults()

            Case "Reset_Activation"
                cMain.User_Reset_Licence()

            Case "Manage_Users"
                Success = cMain.Manage_Users()

            Case "Help_Contents"
                cHelp_Action.Show_Help_Content()

            Case "Help_Index"
                cHelp_Action.Show_Help_Index()

            Case "Activation_Procedure", "User_Manual", "Examples_Manual", "Redbook_Manual"
                cHelp_Action.Show_User_Manual(Action)

            Case "Getting_Started", "User_Manual", "Examples_Manual"
                cHelp_Action.Show_User_Manual(Action)

            Case "Tech_Bulletins"
                Message = "Feature not yet available"
                MsgBox(Message, MsgBoxStyle.Information, Action)

            Case "Visit_Website"
                cHelp_Action.Show_Website(Website_Home_URL)

            Case "About"
                frmAbout.ShowDialog()

            Case "View_Menu_Info"
                cMainMenu.View_Menu_Info()

            Case "View_Toolbar_Info"
                cToolbar.View_Toolbar_Info()

            Case "View_TreeGrid_Info"
                frmTreeGrid.View_TreeGrid_Info()

            Case "Save_Results_Dataset"
                cUser_Results.Update_Disconnected_Dataset()

            Case "Misc_Action"
                MsgBox("Misc Action not set!", MsgBoxStyle.Information, "Misc Action")

            Case "Set_Demo_Switch"
                ' Writes 1 into base variable (13, 1, 0, 1) and saves the project at once, so the
                ' flag is stored in the project file rather than only in memory.
                cVariables.Set_Base_Variable(1, 13, 1, 0, 1)
                cData_Action.Save_File("Save_Project")
                MsgBox("Demo Switch Set!", MsgBoxStyle.Information, "Demo File")

            ' Any action not listed is treated as a form name and opened with the caller's
            ' GroupID. A new form whose action string equals its form name therefore needs no new
            ' Case.
            Case Else
                cForm_Action.Show_Specific_Form(Action, GroupID)

        End Select

    End Sub

    ''' <summary>
    ''' The save prompt always appears first. Force_Closing then overrides a Cancel answer or a
    ''' cancelled save dialog, so the application exits anyway.
    ''' </summary>
    Friend Sub Exit_Application( _
            ByVal Force_Closing As Boolean, ByVal Force_Restart As Boolean)

        Dim Proceed As Boolean = Ask_Save_Data_Question("Exit " & Title & "?")
        If Force_Closing Then Proceed = True
        If Proceed Then
            cAdmin.AppLog.Add("Exit_Application(): Proceed")
            ' Runs before Application.Exit so the forms still report their current size, position
            ' and state.
            Update_User_Defaults()
            cMain.Logoff_User()
            Application.Exit()
            ' Application.Restart launches a new instance. Otherwise End stops the process
            ' straight away.
            If Force_Restart Then
                Application.Restart()
            Else
                End
            End If
        Else
            cAdmin.AppLog.Add("Exit_Application(): Cancel")
        End If

    End Sub

#End Region

#Region " Application Defaults "

    ''' <summary>
    ''' Each form's Tag must convert to an Integer ID, because CType throws on a Tag that cannot
    ''' convert and aborts the exit sequence. Bounds are stored only for windows in Normal state, so
    ''' a maximized or minimized window keeps its last normal bounds. The state is always stored.
    ''' Example: a maximized form tagged 7 updates only variable 54 for ID 7, to "2".
    ''' </summary>
    Private Sub Update_User_Defaults()
        Dim This_Form As Form
        Dim A_ID As Integer
        Dim Width As String, Height As String, Left As String, Top As String, WinState As String

        For Each This_Form In All_Forms
            A_ID = CType(This_Form.Tag, Integer)
            Width = CStr(This_Form.Width)
            Height = CStr(This_Form.Height)
            Left = CStr(This_Form.Left)
            Top = CStr(This_Form.Top)
            WinState = CStr(CInt(This_Form.WindowState))

            If This_Form.WindowState = FormWindowState.Normal Then
                cVariables.Set_Base_Variable(Width, 50, A_ID, 0, 0)
                cVariables.Set_Base_Variable(Height, 51, A_ID, 0, 0)
                cVariables.Set_Base_Variable(Left, 52, A_ID, 0, 0)
                cVariables.Set_Base_Variable(Top, 53, A_ID, 0, 0)
            End If
            cVariables.Set_Base_Variable(WinState, 54, A_ID, 0, 0)
        Next

        ' Writes the dataset back once, after every form's values have been set.
        cUser_Defaults.Update_Disconnected_Dataset()

    End Sub

    ''' <summary>
    ''' Only Yes acts, and both No and Cancel leave everything unchanged. The reset is done by
    ''' writing "1000" into base variable (3, 1) and only takes effect after a restart, as the
    ''' message says.
    ''' </summary>
    Private Sub Reset_User_Defaults()
        Dim Message As String, Response As MsgBoxResult

        Message = "Reset current user application defaults " & _
                      "to factory settings.  This includes all " & _
                      "windows locations and recent projects " & _
                      "list.  Are you sure?"
        Response = MsgBox(Message, MsgBoxStyle.YesNoCancel Or _
                                            MsgBoxStyle.Question, "Reset User Defaults")
        If Response = MsgBoxResult.Yes Then
            cVariables.Set_Base_Variable("1000", 3, 1, 0, 0)
            Message = "Done.  You must restart the application " & _
                          "for the changes to take effect."
            MsgBox(Message, MsgBoxStyle.Information, "User Defaults Reset")
        End If

    End Sub

#End Region

#Region " Activation Functions "

    ''' <summary>
    ''' Paste and Done share one sound and Copy has its own. Any other type gets a system beep, and
    ''' so does a sound file that fails to play.
    ''' </summary>
    Friend Sub Play_Sound_File(ByVal sType As String)
        Dim File_Path As String = ""

        Select Case sType
            Case "Paste", "Done"
                File_Path = Paste_Sound_Path

            Case "Copy"
                File_Path = Copy_Sound_Path

        End Select
        ' Len returns 0 for both an empty and a Nothing path, so an unset sound path falls through
        ' to Beep.
        If Len(File_Path) > 0 Then
            Try
                My.Computer.Audio.Play(File_Path)
            Catch ex As Exception
                Beep()
            End Try
        Else
            Beep()
        End If

    End Sub

    Private Sub User_Manual_Activation()
        Dim Version As String

        Application_Mode = cMain.Manual_Activation()

        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("User_Manual_Activation()...")
        Record_Activation_Info()

        Version = cMain.Get_Licence_Info("Mode") & " "
        ' The & operator turns each Integer version part into text before it is appended.
        Version += My.Application.Info.Version.Major & "."
        Version += My.Application.Info.Version.Minor & "."
        Version += My.Application.Info.Version.Build & "."
        Version += CStr(My.Application.Info.Version.Revision)
        cStatusbar.Set_Statusbar_Label(5, Version, True)

    End Sub

    ''' <summary>
    ''' Startup-style activation. Unlike the manual path, Application_Mode is read back from the
    ''' licence info after activation and logging, not taken from the call's return value.
    ''' </summary>
    Friend Sub Machine_Activation()
        Dim A_URL As String = ""

        ' Without an As clause this is an Object array with indices 0 to 11. Only 1 to 11 are
        ' filled, so the receiver works with one-based positions.
        Dim Validation(11)
        Validation(1) = MyApp.Title
        Validation(2) = MyApp.Name
        Validation(3) = MyApp.App_Version ' Version String
        Validation(4) = MyApp.eMail_Support ' Support Email
        Validation(5) = MyApp.eMail_Activation ' Activation Email
        Validation(6) = MyApp.App_Code
        Validation(7) = MyApp.Public_Folder
        Validation(8) = 40928
        Validation(9) = 314159
        Validation(10) = MyApp.Online_Registration_URL
        Validation(11) = Activation_Procedure_Path
        ' Initialize must receive the validation array before Machine_Activation is called.
        cMain.Initialize(Validation)
        A_URL = cMain.Machine_Activation()

        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("Machine_Activation()...")
        Record_Activation_Info()

        Application_Mode = cMain.Get_Licence_Info("Mode")

    End Sub

    ''' <summary>
    ''' Writes each licence field to the application log as one "..."-prefixed line, in a fixed
    ''' order. Both activation routines call it after activating, so the values logged are the new
    ''' ones.
    ''' </summary>
    Private Sub Record_Activation_Info()

        cAdmin.AppLog.Add("...Network_Setup: " & cMain.Get_Licence_Info("Network_Setup"))
        cAdmin.AppLog.Add("...Path: " & cMain.Get_Licence_Info("Path"))
        cAdmin.AppLog.Add("...Serial: " & cMain.Get_Licence_Info("Serial"))
        cAdmin.AppLog.Add("...Company: " & cMain.Get_Licence_Info("Company"))
        cAdmin.AppLog.Add("...Mode: " & cMain.Get_Licence_Info("Mode"))
        cAdmin.AppLog.Add("...Expiration: " & cMain.Get_Licence_Info("Expiration"))
        cAdmin.AppLog.Add("...Seats: " & cMain.Get_Licence_Info("Seats"))
        cAdmin.AppLog.Add("...Registration: " & cMain.Get_Licence_Info("Registration"))
        cAdmin.AppLog.Add("...System Date: " & cMain.Get_Licence_Info("System_Date"))

    End Sub

#End Region

End Module

#End Region
