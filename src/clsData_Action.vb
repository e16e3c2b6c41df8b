' Drives the project file and edit commands: opening, creating, saving and exporting a project,
' importing data files written by this or earlier releases, and copying, pasting, deleting and
' adding grouped data sets. Open_File and Save_File take an action string, get a path through
' cFile_Action and route to private workers; workers that replace the dataset finish through
' Refresh_Interface, while edits update the tree-info arrays and Site_Plan_Marker. Project state
' lives in shared globals: cUser_Data is the open dataset, User_Data_Path names the saved file and
' is empty for a never-saved project, whose working copy is New_Data_Path. TreeInfo, LayerInfo and
' FunctionInfo mirror the tree and use element 0's Count as the entry count. Every data set is
' keyed by a GroupID from Get_Next_Available_GroupID, and copy, paste and delete pass these IDs to
' cUser_Data instead of handling values here.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Threading
Imports System.Xml
Imports xLicensing4

Public Class clsData_Action

#Region "Global Variables..."

    ''' <summary>
    ''' Paste buffer with one slot per copyable data type, indexed 1 to 6 by Copy_Data and
    ''' Paste_Data (layer, load, excavation, pile, pile group, t-z function). Slot 0 is never
    ''' written, so its GroupID stays 0 and reads as an empty buffer. A slot records only the source
    ''' GroupID and labels, not the values; Paste_Data copies the data from that GroupID at paste
    ''' time, so edits made to the source after copying are carried along.
    ''' </summary>
    Private Copy(6) As strCopy
    Private Structure strCopy
        Dim Topic As String
        Dim Form As String
        ''' <summary>
        ''' Source group of the copy; the default 0 marks an unused slot, which Paste_Data detects
        ''' with its &lt; 1 test.
        ''' </summary>
        Dim GroupID As Integer
        ''' <summary>
        ''' Tree node text of the source, shown in Paste_Data's confirmation question.
        ''' </summary>
        Dim Text As String
    End Structure

#End Region

#Region "Command Actions..."

    ''' <summary>
    ''' Routes an open-type command to its worker once a path is chosen; an empty path, as from a
    ''' cancelled dialog, does nothing. Only Open_Project first runs Ask_Save_Data_Question, because
    ''' it replaces the current dataset, while the two imports go straight to the file dialog. An
    ''' unrecognised Action does nothing and returns OK. Result starts as OK, is handed to
    ''' Get_Open_File_Name together with the dialog title, and is returned as it stands afterwards.
    ''' </summary>
    Friend Function Open_File(ByVal Action As String) As Windows.Forms.DialogResult

        AppLog.Add("")
        AppLog.Add("Open_File()...")
        AppLog.Add("..." & CStr(Now))
        AppLog.Add("...Action: " & Action)

        Dim FilePath As String
        Dim Result As DialogResult = Windows.Forms.DialogResult.OK
        Dim OKtoProceed As Boolean = True

        FilePath = ""

        Select Case Action
            Case "Open_Project"
                ' If the user declines to continue, no dialog is shown and Result is still OK when
                ' returned.
                OKtoProceed = Ask_Save_Data_Question("Open Project")
                If OKtoProceed Then
                    FilePath = cFile_Action.Get_Open_File_Name("Open Project File", FilePath, Result)
                    If Len(FilePath) > 0 Then Open_Project_File(FilePath)
                End If
            Case "Import_EvreNia_Data"
                FilePath = cFile_Action.Get_Open_File_Name("Import EvreNia Data", FilePath, Result)
                If Len(FilePath) > 0 Then Import_EvreNia_Data(FilePath)
            Case "Import_Cone_Data"
                FilePath = cFile_Action.Get_Open_File_Name("Import Penetration Data", FilePath, Result)
                If Len(FilePath) > 0 Then Import_Cone_Data(FilePath)
        End Select

        Open_File = Result

    End Function
    ''' <summary>
    ''' Routes save and export commands to their workers. FilePath starts as the current project
    ''' path, so Save_Project on a never-saved project becomes Save_Project_As and shows the dialog.
    ''' In DEMO mode the project saves and the XMLU data exports are rewritten to Disable, which
    ''' only shows a notice; Export_CPT, the result exports, Export_Chart and Export_Site_Plan still
    ''' run there.
    ''' </summary>
    Friend Function Save_File(ByVal Action As String) As Windows.Forms.DialogResult

        AppLog.Add("")
        AppLog.Add("Save_File()...")
        AppLog.Add("..." & CStr(Now))
        AppLog.Add("...Action: " & Action)

        Dim FilePath As String
        Dim Result As DialogResult = Windows.Forms.DialogResult.OK
        Dim OKtoProceed As Boolean = True

        FilePath = User_Data_Path
        ' Both conditions must hold for the rewrite: Save_Project with User_Data_Path empty (a
        ' project built by Reset_Project_File) becomes Save_Project_As before the DEMO check, so
        ' DEMO mode also disables it.
        If Action = "Save_Project" Then If Len(FilePath) < 1 Then Action = "Save_Project_As"

        If Application_Mode = "DEMO" Then
            Select Case Action
                Case "Save_Project_As"
                    Action = "Disable"
                Case "Save_Project"
                    Action = "Disable"
                Case "Export_All"
                    Action = "Disable"
                Case "Export_Soil"
                    Action = "Disable"
                Case "Export_Pore"
                    Action = "Disable"
                Case "Export_Load_Excv"
                    Action = "Disable"
                Case "Export_Pile_Group"
                    Action = "Disable"
                Case "Export_Functions"
                    Action = "Disable"
            End Select
        End If

        Select Case Action
            Case "Save_Project_As"
                ' Save As seeds the dialog with the current project path; every export below
                ' passes an empty starting path.
                FilePath = cFile_Action.Get_Save_File_Name(Action, FilePath, Result)
                If Len(FilePath) > 0 Then Save_Project_File(FilePath)
            Case "Save_Project"
                ' A plain save writes back to User_Data_Path without a dialog; thanks to the
                ' conversion above this branch runs only for a project that already has a saved
                ' path.
                If Len(FilePath) > 0 Then Save_Project_File(FilePath)
            Case "Export_All"
                FilePath = cFile_Action.Get_Save_File_Name(Action, "", Result)
                If Len(FilePath) > 0 Then Export_Data_To_XMLU(Action, FilePath)
            ' All five partial exports share one worker; Export_Data_To_XMLU reads the Action
            ' again to pick the title and the range of forms to write.
            Case "Export_Soil", "Export_Pore", "Export_Load_Excv", "Export_Pile_Group", "Export_Functions"
                FilePath = cFile_Action.Get_Save_File_Name(Action, "", Result)
                If Len(FilePath) > 0 Then Export_Data_To_XMLU(Action, FilePath)
            Case "Export_CPT"
                FilePath = cFile_Action.Get_Save_File_Name(Action, "", Result)
                If Len(FilePath) > 0 Then Export_CPT_To_Text(FilePath)
            Case "Export_All_Results"
                FilePath = cFile_Action.Get_Save_File_Name(Action, "", Result)
                If Len(FilePath) > 0 Then Export_Results_To_Excel(Action, FilePath)
            Case "Export_Results"
                FilePath = cFile_Action.Get_Save_File_Name(Action, "", Result)
                If Len(FilePath) > 0 Then Export_Results_To_Text(Action, FilePath)
            Case "Export_Chart"
                FilePath = cFile_Action.Get_Save_File_Name(Action, "", Result)
                ' PrintInfo.Export_Image names the form whose picture is exported; any other value
                ' writes nothing even though a path was already chosen.
                Select Case PrintInfo.Export_Image
                    Case "frmChart"
                        If Len(FilePath) > 0 Then frmChart.Export_Chart(FilePath)
                    Case "frmTZGraph"
                        If Len(FilePath) > 0 Then frmTZGraph.Export_Graph(FilePath)
                End Select
            Case "Export_Site_Plan"
                FilePath = cFile_Action.Get_Save_File_Name(Action, "", Result)
                If Len(FilePath) > 0 Then frmCad.Export_Site_Plan(FilePath)
            ' Disable only informs the user; Result stays OK and no file is touched.
            Case "Disable"
                Dim Msg As String = ""
                Msg = Msg & "Sorry.  This feature is not available in " & Application_Mode & " mode.  "
                Msg = Msg & "Please visit our website for more information."
                MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Feature Disabled")
        End Select

        Save_File = Result

    End Function

    ''' <summary>
    ''' Starts a new project, or opens FilePath in its place when one is given. Confirm controls
    ''' both the extra OK/Cancel prompt and the progress bar; callers passing False get neither and
    ''' go straight to Ask_Save_Data_Question. Declining either prompt leaves the current project as
    ''' it is.
    ''' </summary>
    Friend Sub New_Project(ByVal FilePath As String, ByVal Confirm As Boolean)

        AppLog.Add("")
        AppLog.Add("New_Project()...")
        AppLog.Add("..." & Now.ToString)

        Dim OKtoProceed As Boolean = True
        Dim Msg As String
        Dim Result As Microsoft.VisualBasic.MsgBoxResult

        If Confirm Then
            Msg = "Create new project?"
            Result = MsgBox(Msg, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "New Project")
            Select Case Result
                Case MsgBoxResult.Ok : OKtoProceed = True
                Case Else : OKtoProceed = False
            End Select
        End If

        If OKtoProceed Then OKtoProceed = Ask_Save_Data_Question("New Project")

        AppLog.Add("...Proceed: " & OKtoProceed.ToString)

        If OKtoProceed Then
            If Confirm Then cStatusbar.Start_Progress()
            ' A non-empty FilePath opens that file, which refreshes the interface itself;
            ' otherwise the working copy is reset from the template and the interface rebuilt
            ' here.
            If Len(FilePath) > 0 Then
                Open_Project_File(FilePath)
            Else
                Reset_Project_File()
                Refresh_Interface()
            End If
        End If
        ' End_Progress runs whenever Confirm is set, including when the user declined and
        ' Start_Progress was not called.
        If Confirm Then cStatusbar.End_Progress()

    End Sub
    ''' <summary>
    ''' Gives the application a blank project: the template user-data database in MyApp.Local_Folder
    ''' is copied over New_Data_File with overwrite allowed, a fresh clsUser_Data is bound to that
    ''' copy, and the path globals are set so the project counts as never saved. Any failure,
    ''' including a False from Initialize_Dataset, is logged and sets MyApp.Crash instead of being
    ''' rethrown, so callers return normally and the flag is the only sign of it.
    ''' </summary>
    Private Sub Reset_Project_File()

        AppLog.Add("")
        AppLog.Add("...Reset_Project_File()")

        Try

            Dim CopyFilePath As String
            Dim NewFilePath As String

            CopyFilePath = My.Computer.FileSystem.CombinePath(MyApp.Local_Folder, DB_File_Name(DBType.UserData))
            NewFilePath = My.Computer.FileSystem.CombinePath(MyApp.Local_Folder, New_Data_File)

            ' Overwriting any earlier working copy means each new project starts from the template
            ' rather than from edits left in New_Data_File.
            My.Computer.FileSystem.CopyFile(CopyFilePath, NewFilePath, True)

            cUser_Data = Nothing
            cUser_Data = New clsUser_Data

            Dim Valid As Boolean = cUser_Data.Initialize_Dataset(NewFilePath)

            If Not Valid Then
                Dim Msg As String = ""
                Msg = Msg & "Error while accessing " & NewFilePath
                Msg = Msg & ". Can't open " & NewFilePath & " at this time."
                Throw New Exception(Msg)
            End If

            ' Variable 10 of group 1 holds the design-units name, the same value
            ' Export_Data_To_XMLU writes as Units; Refresh_Interface later passes
            ' Design_Units.Name to the toolbar.
            Design_Units.Name = cVariables.Get_Base_Variable(10, 1, 0, 0)

            ' Empty User_Data_Path marks the project as never saved: Save_File then turns
            ' Save_Project into Save_Project_As, and Save_Project_File takes New_Data_Path as the
            ' file to copy from.
            User_Data_Path = ""
            New_Data_Path = NewFilePath

            ' Clearing the flag makes Export_CPT_To_Text reload cone data through
            ' Get_Cone_Data_From_Batch before writing.
            cUniCone.Cone_Data_Exist = False


        Catch ex As Exception

            ' The exception is swallowed here; MyApp.Crash and the banner in the log are what
            ' record it.
            MyApp.Crash = True

            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Error in Reset_Project_File()...")
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")

        End Try


    End Sub

    ''' <summary>
    ''' Writes the current dataset to FilePath and leaves the interface bound to that file. Before
    ''' writing, it stamps the dataset with the database version, culture, number format, a packed
    ''' application version and the licence details. Saving onto the file already open updates it in
    ''' place; saving elsewhere goes through a temporary backup so the file that was open keeps its
    ''' pre-save contents and only the new file receives the edits. A failing step throws, is logged
    ''' and reported, and in both outcomes the progress bar, wait form and cursor are restored after
    ''' the Try.
    ''' </summary>
    Private Sub Save_Project_File(ByVal FilePath As String)

        AppLog.Add("...Save_Project_File()...")
        AppLog.Add("...FilePath: " & FilePath)

        cStatusbar.Start_Progress()

        ' DoEvents lets the wait form and wait cursor paint before the save blocks the UI thread.
        My.Application.DoEvents()
        frmWait.Show_Form("Saving project", "")
        My.Application.DoEvents()
        frmMain.Cursor = Cursors.WaitCursor
        Application.DoEvents()


        '=================================================================
        'Saving active file...
        '=================================================================
        With cVariables
            Dim Ver As String = CStr(DB_Max_Version(DBType.UserData))       'Database version
            .Set_Base_Variable(Ver, 3, 1, 0, 1)                             'in DB_Version table
            .Set_Base_Variable(User_Culture, 15, 1, 0, 1)                   'Store User Culture
            .Set_Base_Variable(Numerical_Format, 56, 1, 0, 1)               'Store Numerical Format
            'Store app and version info in Database
            Dim Version As Integer = 0
            Version = My.Application.Info.Version.Major * 10000
            Version = Version + (My.Application.Info.Version.Minor * 1000)
            Version = Version + (My.Application.Info.Version.Build * 100)
            Version = Version + My.Application.Info.Version.Revision
            ' The packed version goes to variable 5; the licence fields that follow go to variable
            ' 14 of group 1, one ArrayID from 1 to 9 per Get_Licence_Info key.
            .Set_Base_Variable(Version, 5, 1, 0, 1)
            'Store licence info in Database
            .Set_Base_Variable(cMain.Get_Licence_Info("Network_Setup"), 14, 1, 1, 1)
            .Set_Base_Variable(cMain.Get_Licence_Info("Path"), 14, 1, 2, 1)
            .Set_Base_Variable(cMain.Get_Licence_Info("Serial"), 14, 1, 3, 1)
            .Set_Base_Variable(cMain.Get_Licence_Info("Company"), 14, 1, 4, 1)
            .Set_Base_Variable(cMain.Get_Licence_Info("Mode"), 14, 1, 5, 1)
            .Set_Base_Variable(cMain.Get_Licence_Info("Expiration"), 14, 1, 6, 1)
            .Set_Base_Variable(cMain.Get_Licence_Info("Seats"), 14, 1, 7, 1)
            .Set_Base_Variable(cMain.Get_Licence_Info("Registration"), 14, 1, 8, 1)
            .Set_Base_Variable(cMain.Get_Licence_Info("System_Date"), 14, 1, 9, 1)
        End With

        ' The source is the file the dataset is bound to: the saved path, or for a never-saved
        ' project the working copy made by Reset_Project_File.
        Dim FileFrom As String = User_Data_Path
        If Len(FileFrom) < 1 Then FileFrom = New_Data_Path
        Dim FileTo As String = FilePath

        Try
            ' Paths are compared case-insensitively, so Project.dat and PROJECT.DAT count as the
            ' same file and take the in-place branch.
            If LCase(FileFrom) = LCase(FileTo) Then
                'Save existing project file           

                Dim Saved As Boolean = cUser_Data.Update_Disconnected_Dataset
                If Not Saved Then Throw New Exception("Can't save " & FileTo)
                My.Application.DoEvents()

            Else
                'The project is saved as a new project file...

                Dim Temp_File As String
                Dim New_File As String

                'Creating a temp file
                Temp_File = ""
                New_File = Temp_Data_File
                New_File = My.Computer.FileSystem.CombinePath(MyApp.Local_Folder, New_File)

                ' Backs up FileFrom to Temp_Data_File in MyApp.Local_Folder; Make_File_Copy gives
                ' an empty string on failure, which aborts before the dataset is flushed.
                Temp_File = cFile_Action.Make_File_Copy(FileFrom, New_File, 1000)

                If Len(Temp_File) < 1 Then Throw New Exception("Can't create " & New_File)
                My.Application.DoEvents()

                'Update the active file with the current data.
                '---------------------------------------------
                Dim Saved As Boolean = cUser_Data.Update_Disconnected_Dataset
                ' The in-memory edits are flushed into FileFrom itself, so the copy that follows
                ' carries them to FileTo.
                If Not Saved Then Throw New Exception("Can't update " & FileFrom)
                My.Application.DoEvents()

                'Copy active file to new user data file selected by user...
                '----------------------------------------------------------
                Temp_File = cFile_Action.Make_File_Copy(FileFrom, FileTo, 1000)
                ' FileTo now holds the saved project, a copy of the freshly flushed FileFrom.
                If Len(Temp_File) < 1 Then Throw New Exception("Can't create " & FileTo)
                My.Application.DoEvents()

                'Pass the established values back into the original data file...
                '--------------------------------------------------------------
                Temp_File = cFile_Action.Make_File_Copy(New_File, FileFrom, 1000)
                ' Restoring FileFrom from the backup undoes the flush, so the project that was
                ' open, or the working copy, is left as it was before Save As.
                If Len(Temp_File) < 1 Then Throw New Exception("Can't restore " & FileFrom)
                My.Application.DoEvents()

                'Link active file in interface to saved data file...
                '---------------------------------------------------
                cUser_Data = Nothing
                ' Rebinding a new dataset object to FileTo sends later edits and plain saves to
                ' the new file; if this fails the throw skips the assignment below, so
                ' User_Data_Path still names the old file.
                cUser_Data = New clsUser_Data
                Saved = cUser_Data.Initialize_Dataset(FileTo)
                If Not Saved Then Throw New Exception("Can't reconnect dataset to " & FileTo)
                My.Application.DoEvents()

                User_Data_Path = FileTo
                Dim FileName As String = cFile_Action.Extract_FileName(User_Data_Path)
                ' Status bar slot 2 shows the file name, the same slot Refresh_Interface fills.
                cStatusbar.Set_Statusbar_Label(2, FileName, True)
                My.Application.DoEvents()

            End If

            ' Both branches add FilePath to the recent-projects list; it is skipped when any step
            ' above threw.
            cUser_Defaults.Add_Recent_Projects(FilePath)
            My.Application.DoEvents()

        Catch Ex As Exception

            cStatusbar.End_Progress()
            frmWait.Hide_Form()
            My.Application.DoEvents()

            AppLog.Add("Error in Save_Project_File()...")
            AppLog.Add("..." & CStr(Now))
            AppLog.Add("...ex.Message: " & Ex.Message)
            Dim Msg As String = ""
            Msg = Msg & "Can't save " & FileTo & ". Please try again."
            Msg = Msg & vbNewLine & vbNewLine
            Msg = Msg & "Please send Application.log to " & MyApp.eMail_Support & " if problem persists."
            MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Error Saving")

        End Try

        cStatusbar.End_Progress()
        frmWait.Hide_Form()
        My.Application.DoEvents()

        frmMain.Cursor = Cursors.Default
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Opens a project database after checking that the file exists and that its schema version can
    ''' be used, then binds cUser_Data to it and refreshes the interface. Cases that cannot be
    ''' opened become exceptions; the Catch replaces the current project with a blank one and tells
    ''' the user all data were reset, so a failed open ends with a blank project rather than a
    ''' partly loaded one.
    ''' </summary>
    Private Sub Open_Project_File(ByVal FilePath As String)

        AppLog.Add("...Open_Project_File()...")
        AppLog.Add("...FilePath: " & FilePath)

        Dim Msg As String
        Dim Valid As Boolean = True

        Msg = ""

        Dim UserMsg As String = ""

        cStatusbar.Start_Progress()

        Try
            Valid = cFile_Action.Check_If_File_Exsist(FilePath)
            If Not Valid Then
                Msg = "Can't accessed " & FilePath & " at this time."
                Throw New Exception(Msg)
            End If

            Dim Update_UserData As Boolean = False
            Dim Current As Integer
            ' Validate_Database returns the file's schema version; zero or a negative value means
            ' the format was not recognised, and its magnitude is compared with DB_Max_Version to
            ' choose the message.
            Current = cDatabase.Validate_Database(DBType.UserData, FilePath)

            Select Case Current
                Case Is <= 0
                    ' With DB_Max_Version 7, a result of -9 gives the newer-version message, while
                    ' -3 or 0 gives the older-version one.
                    If Math.Abs(Current) > DB_Max_Version(DBType.UserData) Then
                        Msg = "Can't recognize the file format. "
                        Msg = Msg & "It may have been created using a newer version of " & MyApp.Title & ".  "
                        Msg = Msg & "Try the Import... feature or visit our website "
                        Msg = Msg & "for information on the latest available version of " & MyApp.Title & "."
                    Else
                        Msg = "Can't recognize the file format. "
                        Msg = Msg & "It may have been created using an older version of " & MyApp.Title & ".  "
                        Msg = Msg & "Try the Import... feature or visit our website "
                        Msg = Msg & "for information on the latest available version of " & MyApp.Title & "."
                    End If
                ' A recognised lower version is opened and upgraded, and its notice is held in
                ' UserMsg until loading has succeeded. A version equal to or above DB_Max_Version
                ' matches no case and opens without any message.
                Case Is < DB_Max_Version(DBType.UserData)
                    UserMsg = "This file was created using a previous version of " & MyApp.Title & " "
                    UserMsg = UserMsg & "and will be updated accordingly. "
                    UserMsg = UserMsg & "Please make a backup copy before saving if you plan on "
                    UserMsg = UserMsg & "using it with an older release of " & MyApp.Title & "."
                    Update_UserData = True
            End Select

            ' Both unrecognised-format messages abort here, before the current dataset is
            ' released.
            If Len(Msg) > 0 Then Throw New Exception(Msg)

            cUser_Data = Nothing
            cUser_Data = New clsUser_Data

            Valid = cUser_Data.Initialize_Dataset(FilePath)
            If Not Valid Then
                Msg = "Error while accessing " & FilePath
                Msg = Msg & ". Can't open " & FilePath & " at this time."
                Throw New Exception(Msg)
            End If

            Design_Units.Name = cVariables.Get_Base_Variable(10, 1, 0, 1)
            ' Setting User_Data_Path marks the project as saved, so later Save_Project calls write
            ' back here without a dialog.
            User_Data_Path = FilePath

            cUniCone.Cone_Data_Exist = False

            Refresh_Interface()

            cUser_Defaults.Add_Recent_Projects(FilePath)

            cStatusbar.End_Progress()

            If Len(UserMsg) > 0 Then MsgBox(UserMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Open Project")

        Catch Ex As Exception

            AppLog.Add("...Error in Open_Project_File()...")
            AppLog.Add("...Exception: " & Ex.Message)

            ' A failure after cUser_Data was released would leave no dataset, so the project is
            ' rebuilt from the template whatever step failed.
            Reset_Project_File()
            Refresh_Interface()

            cStatusbar.End_Progress()
            Dim Err As String = Ex.Message
            Err = Err & Environment.NewLine & Environment.NewLine
            Err = Err & "All project data were reset."
            MsgBox(Err, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Open Project")

        End Try

    End Sub

    ''' <summary>
    ''' Loads a penetration-test text file into the shared Cone_Data list and hands it to
    ''' frmImport_Cone for interpretation. The first entry of the list is the file path and each
    ''' following entry is one trimmed line, blank lines included, so a three-line file gives four
    ''' entries. A read failure is shown to the user and the dialog is not opened.
    ''' </summary>
    Private Sub Import_Cone_Data(ByVal FilePath As String)


        AppLog.Add("...Import_Cone_Data()...")
        AppLog.Add("......FilePath: " & FilePath)

        Cone_Data.Clear()

        Try
            Dim sr As StreamReader = New StreamReader(FilePath)
            Cone_Data.Add(FilePath)
            ' Peek returns -1 at end of file, which ends the loop.
            Do While sr.Peek() >= 0
                Dim Buffer As String
                Buffer = sr.ReadLine()
                Buffer = Buffer.Trim
                Buffer = Buffer.TrimEnd()
                Cone_Data.Add(Buffer)
            Loop
            sr.Close()

            frmImport_Cone.ShowDialog()

        Catch ex As Exception
            Dim Msg As String = ""
            Msg = Msg & "Error while reading data from " & FilePath & ".  "
            Msg = Msg & vbNewLine & vbNewLine
            Msg = Msg & ex.Message
            MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Importing SPT, CPT/CPTu Data")
        End Try

    End Sub

    ''' <summary>
    ''' Imports an XMLU data file written by this or an earlier release. It reads the first four
    ''' fields to find the producing application and the content title, maps that pair to two flags
    ''' (replace the project first; ask whether to append or overwrite) and a display label,
    ''' confirms with the user, then passes the file to the matching clsImport reader. After the
    ''' import the tree, interface and markers are refreshed and any messages returned by the reader
    ''' are shown.
    ''' </summary>
    Private Sub Import_EvreNia_Data(ByVal FilePath As String)

        AppLog.Add("...Import_EvreNia_Data()...")
        AppLog.Add("......FilePath: " & FilePath)

        Dim i As Integer

        Dim Buffer(4) As String
        Dim Info As String = ""
        Dim Title As String = ""
        Dim Software As String = ""

        Dim Msg As String
        Dim Result As Microsoft.VisualBasic.MsgBoxResult
        Dim Question1 As String

        Try

            ' Closing channel 1 first frees it if an earlier read left it open; an unreadable file
            ' lands in the Catch and becomes Format Not Supported.
            FileClose(1)
            FileOpen(1, FilePath, OpenMode.Input)
            ' Buffer(0) is unused; fields 1 to 4 are read. Export_Data_To_XMLU, with indenting on,
            ' writes the XML declaration, DATA, Title and Application on successive lines, the
            ' layout that fields 1, 3 and 4 are read for.
            For i = 1 To 4
                Input(1, Buffer(i))
                Buffer(i) = Trim(Buffer(i))
            Next i

            FileClose(1)

            ' For an XML file whose third field is a Title element holding Soil Data, Info becomes
            ' the Application text, a comma and space, then Soil Data. A non-XML file uses its
            ' first field unchanged, which then has to match one of the cases below.
            If InStr(UCase(Buffer(1)), "XML VERSION") > 0 Then
                Title = Buffer(3)
                Title = Title.Replace("<Title>", "")
                Title = Title.Replace("</Title>", "")
                Software = Buffer(4)
                Software = Software.Replace("<Application>", "")
                Software = Software.Replace("</Application>", "")
                ' One older application string is mapped to its newer name so its files match the
                ' newer cases below.
                If Software = "UniSoil 1.0" Then Software = "UniSettle 4.0"
                Info = Software & ", " & Title
            Else
                Info = Buffer(1)
            End If

        Catch ex As Exception
            FileClose(1)
            Info = "Format Not Supported"
        End Try

        Dim Is_ProjectName As Boolean = False
        Dim Is_ClearAll As Boolean = False
        Dim Is_OKtoImport As Boolean = True
        Dim Data_Type As String = ""
        Dim Is_AppendData As Boolean = False

        ' Matching is on the lower-cased Info, so letter case in the file does not matter, and
        ' anything unmatched turns off Is_OKtoImport. Is_ProjectName marks whole-project files,
        ' which are imported into a reset project; Is_ClearAll marks partial files, for which the
        ' user chooses append or overwrite.
        Select Case LCase(Info)
            Case "unipile 4.0, all data"
                'This is a UniPile data file with all data
                Is_ProjectName = True
                Is_ClearAll = False
                Data_Type = "UniPile 4.0 data"
            Case "unipile 4.0, soil data"
                'This is an UniPile data file with only soil properties
                Is_ProjectName = False
                Is_ClearAll = True
                Data_Type = "soil, pore pressure, loads and excavations"
            Case "unipile 4.0, pile data"
                'This is an UniPile data file with only pile properties
                Is_ProjectName = False
                Is_ClearAll = False
                Data_Type = "pile data"
            Case "unipile 4.0, t-z curves"
                'This is an UniPile data file with new t-z curves data
                Is_ProjectName = False
                Is_ClearAll = True
                Data_Type = "t-z/q-z data"
            Case "unisettle 4.0, all data", "unipile 5.0, all data"
                'This is an UniPileSet data file with all data
                Is_ProjectName = True
                Is_ClearAll = False
                Data_Type = "EvreNia data"
            Case "unisettle 4.0, soil data", "unipile 5.0, soil data"
                'This is a UniPileSet data file with only soil properties
                Is_ProjectName = False
                Is_ClearAll = True
                Data_Type = "soil data"
            Case "unisettle 4.0, pore pressure", "unipile 5.0, pore pressure"
                'This is an UniPileSet data file with only pore pressure data
                Is_ProjectName = False
                Is_ClearAll = False
                Data_Type = "pore pressure data"
            Case "unisettle 4.0, load data"
                'This is a UniSettle data file with only load point and line data
                Is_ProjectName = False
                Is_ClearAll = True
                Data_Type = "load data"
            Case "unisettle 4.0, excavation data"
                'This is a UniSettle data file with only excavation point and line data
                Is_ProjectName = False
                Is_ClearAll = True
                Data_Type = "excavation data"
            Case "unipile 5.0, load and excavation data"
                'This is a UniPile data file with only load and excavation data
                Is_ProjectName = False
                Is_ClearAll = True
                Data_Type = "load and excavation data"
            Case "unipile 5.0, pile data"
                'This is an UniPile data file with only pile properties
                Is_ProjectName = False
                Is_ClearAll = False
                Data_Type = "pile data"
            Case "unipile 5.0, t-z/q-z functions"
                'This is an UniPile data file with new t-z curves data
                Is_ProjectName = False
                Is_ClearAll = True
                Data_Type = "t-z/q-z functions"
            Case "unipile 5.0, loading test data"
                'This is an UniPile data file with loading test data
                Is_ProjectName = False
                Is_ClearAll = False
                Data_Type = "loading test data"
            Case Else
                Is_OKtoImport = False
        End Select

        ' An unsupported format is reported once and the routine ends at the Exit Sub that
        ' follows.
        If Not Is_OKtoImport Then
                Question1 = ""
                Question1 = Question1 & "Format not supported.  Can't import " & FilePath & " at this time."
                MsgBox(Question1, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Can't Import")
        End If

        'End if Format not OK
        If Not Is_OKtoImport Then Exit Sub

        If Is_ProjectName Then
            Question1 = "Import " & Data_Type & " into a new project?"
            ' OkCancel (1) plus AbortRetryIgnore (2) is style 3, the Yes/No/Cancel box, which is
            ' why the answer is tested against No and Cancel; Yes goes on to the save prompt and a
            ' reset.
            Result = MsgBox(Question1, MsgBoxStyle.Question + MsgBoxStyle.OkCancel + _
                                MsgBoxStyle.AbortRetryIgnore, "Import")
            If Result = MsgBoxResult.No Then Is_OKtoImport = False
            If Result = MsgBoxResult.Cancel Then Is_OKtoImport = False
            ' Declining the save question stops the import before anything is reset.
            If Is_OKtoImport Then Is_OKtoImport = Ask_Save_Data_Question("Import")
            If Is_OKtoImport Then
                'Clean project by deleting all variables
                Reset_Project_File()
                'Refresh All information and labels in form.
                Refresh_Interface()
            End If
        End If

        If Not Is_OKtoImport Then Exit Sub

        If Is_ClearAll Then
            Question1 = ""
            Question1 = Question1 & "Import " & Data_Type & " into existing project?"
            ' frmMessage returns the label of the chosen button: Append sets the append flag,
            ' Cancel stops, and any other answer imports with Is_AppendData False.
            Msg = frmMessage.Display_Form(Question1, "Append_Overwrite_Cancel", "Import")
            If Msg = "Append" Then Is_AppendData = True
            If Msg = "Cancel" Then Is_OKtoImport = False
        End If

        If Is_OKtoImport Then

            'Added to avoid COM error in French to UniPile 4.0}
            Importing_Marker = True
            ' Importing_Marker stays raised and the thread culture is User_Culture, unless it is
            ' en-CA, while the readers run; the marker is lowered afterwards.
            If User_Culture <> "en-CA" Then Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(User_Culture)

            cStatusbar.Start_Progress()

            ' UserMsg is replaced by the array the reader returns; entries 1 to UBound are shown
            ' to the user, entry 0 is not.
            Dim UserMsg(3) As String 'Will return any user message

            UserMsg(0) = ""
            UserMsg(1) = ""
            UserMsg(2) = ""
            UserMsg(3) = ""

            Dim ImportAssistant As New clsImport

            ' The three Contains tests are checked independently, but each supported Info names
            ' one application, so at most one reader branch runs. The current-format readers take
            ' the append flag; the older all-data reader is called without it.
            If (LCase(Info)).Contains("unipile 5.0") Then
                'Current Format
                UserMsg = ImportAssistant.UniPile_5_0_XMLU_Data(FilePath, Is_AppendData)
            End If

            If (LCase(Info)).Contains("unisettle 4.0") Then
                'Current Format
                UserMsg = ImportAssistant.UniSettle_4_0_XMLU_Data(FilePath, Is_AppendData)
            End If

            If (LCase(Info)).Contains("unipile 4.0") Then
                'Previous XMLU Format
                'Available in SI units only...
                Select Case LCase(Info)
                    Case "unipile 4.0, all data"
                        UserMsg = ImportAssistant.UniPile_4_0_All_Data(FilePath)
                    Case "unipile 4.0, soil data"
                        UserMsg = ImportAssistant.UniPile_4_0_Soil_Data(FilePath, -1, Is_AppendData)
                    Case "unipile 4.0, pile data"
                        UserMsg = ImportAssistant.UniPile_4_0_Pile_Data(FilePath, -1, Is_AppendData)
                    Case "unipile 4.0, t-z curves"
                        UserMsg = ImportAssistant.UniPile_4_0_Function_Data(FilePath, -1, Is_AppendData)
                End Select
            End If

            ' The tree-info array is rebuilt before Refresh_Interface redraws from it, and
            ' Save_Marker and Result_Marker are set after it, so the import leaves Save_Marker
            ' True in place of Refresh_Interface's False.
            frmTreeGrid.Update_TreeInfo_Array()
            Refresh_Interface()
            Save_Marker = True
            Result_Marker = True
            frmTreeGrid.Select_Node(0)

            'End of cursor change
            cStatusbar.End_Progress()

            'Added to avoid COM error in French to UniPile 4.0}
            Importing_Marker = False

            Dim OK As Boolean = True
            ' Any non-empty reader message is shown and suppresses the completion sound; with all
            ' entries empty OK stays True.
            For i = 1 To UBound(UserMsg)
                If Len(UserMsg(i)) > 0 Then
                    MsgBox(UserMsg(i), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Import")
                    OK = False
                End If
            Next i

            If User_Culture <> "en-CA" Then Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(User_Culture)

            If OK Then Play_Sound_File("Done")

        End If

    End Sub
    ''' <summary>
    ''' Writes part or all of the project to an XMLU file that Import_EvreNia_Data reads back: a
    ''' DATA root holding Title, Application, Version and Units, then one GROUPS element per tree
    ''' node whose form falls in the chosen range, each with one VARIABLES element per exported
    ''' variable. The action picks a title and an inclusive index range into TreeName; groups come
    ''' out in TreeName order and, within one form, in tree order.
    ''' </summary>
    Private Sub Export_Data_To_XMLU(ByVal Action As String, ByVal FilePath As String)

        Dim XMLU_Title As String = "Unknown"
        Dim XMLU_Software As String = "UniPile 5.0"
        Dim XMLU_Version As String = "5.0"
        Dim XMLU_Units As String = "SI"
        Dim Idx1 As Integer = 1
        Dim Idx2 As Integer = 1
        ' Element 0 is Nothing so that form indexes start at 1 and line up with Idx1 and Idx2;
        ' Export_Load_Excv uses 6 to 7, giving frmLoad then frmExcv, and Export_Pile_Group uses 8
        ' to 10, covering piles, pile profiles and pile groups.
        Dim TreeName() As String = {Nothing, "frmInfo", "frmSettings", "frmMeshZ", "frmLayer", "frmPore", _
                                    "frmLoad", "frmExcv", "frmPile", "frmPile_Profile", "frmPile_Group", _
                                    "frmFunction", "frmCone"}

        ' An unknown action keeps the defaults 1 to 1 and title Unknown, exporting only frmInfo
        ' groups.
        Select Case Action
            Case "Export_All" : XMLU_Title = "All Data" : Idx1 = 1 : Idx2 = 12
            Case "Export_Soil" : XMLU_Title = "Soil Data" : Idx1 = 4 : Idx2 = 4
            Case "Export_Pore" : XMLU_Title = "Pore Pressure" : Idx1 = 5 : Idx2 = 5
            Case "Export_Load_Excv" : XMLU_Title = "Load and Excavation Data" : Idx1 = 6 : Idx2 = 7
            Case "Export_Pile_Group" : XMLU_Title = "Pile Data" : Idx1 = 8 : Idx2 = 10
            Case "Export_Functions" : XMLU_Title = "t-z/q-z Functions" : Idx1 = 11 : Idx2 = 11
        End Select

        cStatusbar.Start_Progress()
        ' TreeInfo is refreshed first so the loops below see the current nodes; TreeInfo(0).Count
        ' is the number of entries.
        frmTreeGrid.Update_TreeInfo_Array()

        'Get current design units
        XMLU_Units = cVariables.Get_Base_Variable(10, 1, 0, 1)

        Try

            'This code writes an XMLU file with elements and substructure
            Dim settings As XmlWriterSettings = New XmlWriterSettings
            settings.Indent = True
            settings.CheckCharacters = True
            settings.Encoding = Encoding.UTF8
            settings.IndentChars = (" ")
            ' CheckCharacters makes the writer throw on characters invalid in XML, which the Catch
            ' reports; Using disposes the writer even when a write fails partway.
            Using writer As XmlWriter = XmlWriter.Create(FilePath, settings)

                'Begin file
                writer.WriteStartDocument()

                'Begin the parent element
                writer.WriteStartElement("DATA")

                'Write elements directly underneath with strings
                writer.WriteElementString("Title", XMLU_Title)
                writer.WriteElementString("Application", XMLU_Software)
                writer.WriteElementString("Version", XMLU_Version)
                writer.WriteElementString("Units", XMLU_Units)

                Dim i As Integer, j As Integer, Var_Count As Integer, VarID As Integer, Node As Integer

                ' For each form index in range, every tree entry is scanned, so a form with three
                ' groups produces three GROUPS elements.
                For i = Idx1 To Idx2
                    For j = 1 To TreeInfo(0).Count
                        If TreeInfo(j).Name = TreeName(i) Then
                            'Begin the sub-element
                            writer.WriteStartElement("GROUPS")
                            writer.WriteElementString("GroupID", CStr(TreeInfo(j).GroupID))
                            writer.WriteElementString("Name", TreeInfo(j).Name)
                            writer.WriteElementString("Text", TreeInfo(j).Text)

                            'Insert data directly underneath
                            Node = cUser_Data.Get_All_GroupID_Data(TreeInfo(j).GroupID)
                            ' Get_All_GroupID_Data returns a count that bounds the reads from
                            ' cUser_Data.Data, which are taken as this group's rows. A row is
                            ' exported only when RevVarID maps its VarID to a positive index; the
                            ' rest are skipped.
                            For Var_Count = 1 To Node
                                VarID = RevVarID(cUser_Data.Data(Var_Count).VarID)
                                If VarID > 0 Then
                                    'Begin the sub-element
                                    writer.WriteStartElement("VARIABLES")
                                    writer.WriteElementString("VarID", CStr(cUser_Data.Data(Var_Count).VarID))
                                    writer.WriteElementString("Name", cUser_Data.Data(Var_Count).Name)
                                    writer.WriteElementString("ArrayID", CStr(cUser_Data.Data(Var_Count).ArrayID))
                                    writer.WriteElementString("Value", CStr(cUser_Data.Data(Var_Count).Value))
                                    writer.WriteEndElement()
                                    'End the variable sub-element
                                End If
                            Next

                            'End the group sub-element
                            writer.WriteEndElement()

                        End If
                    Next
                Next

                'End the parent element
                writer.WriteEndElement()

                'End file
                writer.WriteEndDocument()

                'write cache to ensure autocloses
                writer.Flush()

                'close writer object
                writer.Close()

            End Using

            Play_Sound_File("Done")

        Catch ex As Exception

            AppLog.Add("...Error in Export_Data_To_XMLU()...")
            AppLog.Add("......Action: " & Action)
            AppLog.Add("......FilePath: " & FilePath)
            AppLog.Add("......Exception: " & ex.Message)

            cStatusbar.End_Progress()

            Dim msg As String = ""
            msg = msg & "Unknow error while exporting data.  Please refer to Application.log for more details."
            MsgBox(msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Exporting " & XMLU_Title)

        End Try

        cStatusbar.End_Progress()

    End Sub
    ''' <summary>
    ''' Wraps cForm_Action.Export_Results_To_Text with the progress bar and reports the outcome: a
    ''' completion sound on True, an information box pointing to Application.log on False.
    ''' </summary>
    Private Sub Export_Results_To_Text(ByVal Action As String, ByVal FilePath As String)

        cStatusbar.Start_Progress()
        Dim Result As Boolean = cForm_Action.Export_Results_To_Text(FilePath)
        cStatusbar.End_Progress()

        If Result Then
            Play_Sound_File("Done")
        Else
            Dim msg As String = ""
            msg = msg & "Unknow error while exporting results to text file.  "
            msg = msg & "Please refer to Application.log for more details."
            MsgBox(msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Exporting Results")
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as Export_Results_To_Text, for the all-results export through cForm_Action.
    ''' </summary>
    Private Sub Export_Results_To_Excel(ByVal Action As String, ByVal FilePath As String)

        cStatusbar.Start_Progress()
        Dim Result As Boolean = cForm_Action.Export_All_Results_To_Excel(FilePath)
        cStatusbar.End_Progress()

        If Result Then
            Play_Sound_File("Done")
        Else
            Dim msg As String = ""
            msg = msg & "Unknow error while exporting results to Excel.  "
            msg = msg & "Please refer to Application.log for more details."
            MsgBox(msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Exporting Results")
        End If

    End Sub
    ''' <summary>
    ''' Writes the penetration data of group 191 as a tab-delimited text file: five header lines
    ''' (format line, name, description, shoulder area ratio, section title), a column-title line, a
    ''' units line, then one line per depth row. Row data are variables 184 to 188 at array rows 1
    ''' up to the count in variable 183; values go through Get_Validated_Variable while name and
    ''' description use Get_Base_Variable. Failures are logged and reported after the progress bar
    ''' ends.
    ''' </summary>
    Private Sub Export_CPT_To_Text(ByVal FilePath As String)

        Dim Result As Boolean = True
        Dim i As Integer

        cStatusbar.Start_Progress()
        ' Cone data not yet loaded for this project is fetched first; Reset_Project_File and
        ' Open_Project_File clear the flag.
        If cUniCone.Cone_Data_Exist = False Then cUniCone.Get_Cone_Data_From_Batch()

        Try

            Dim Line1 As String
            Dim Line2 As String
            Dim Line3 As String
            Dim Line4 As String
            Dim Line5 As String
            Dim Top As Integer
            Dim Titles As String
            Dim Units As String
            Dim Buffer As String

            Line4 = "General (All data tab delimited)"

            Line3 = "Name:" & vbTab
            Line3 = Line3 & cVariables.Get_Base_Variable(151, 191, 0, 1)

            Line2 = "Description:" & vbTab
            Line2 = Line2 & cVariables.Get_Base_Variable(152, 191, 0, 1)

            ' The header lines are built out of order but written as Line4, Line3, Line2, Line1,
            ' Line5.
            Line1 = "Shoulder Area Ratio, a:" & vbTab
            Line1 = Line1 & cVariables.Get_Validated_Variable(153, 191, 0, 1)

            Line5 = "Standard/Cone Penetration Data"

            Titles = "Depth" & vbTab
            Titles = Titles & "qc" & vbTab
            Titles = Titles & "fs" & vbTab
            Titles = Titles & "U2" & vbTab
            Titles = Titles & "N" & vbTab

            ' The first four units come from the variable definitions of 184 to 187 through
            ' RevVarID; the N column has no unit and gets a dash.
            Units = ""
            Units = Units & cVariables.Get_Units_Info(VariableInfo(RevVarID(184)).UnitID, False) & vbTab
            Units = Units & cVariables.Get_Units_Info(VariableInfo(RevVarID(185)).UnitID, False) & vbTab
            Units = Units & cVariables.Get_Units_Info(VariableInfo(RevVarID(186)).UnitID, False) & vbTab
            Units = Units & cVariables.Get_Units_Info(VariableInfo(RevVarID(187)).UnitID, False) & vbTab
            Units = Units & "-" & vbTab

            ' Top is the number of rows; zero or less writes only the seven header lines.
            Top = CInt(cVariables.Get_Base_Variable(183, 191, 0, 1))

            ' False means an existing file is overwritten, not appended to.
            Using FileStream As StreamWriter = New StreamWriter(FilePath, False)
                FileStream.WriteLine(Line4)
                FileStream.WriteLine(Line3)
                FileStream.WriteLine(Line2)
                FileStream.WriteLine(Line1)
                FileStream.WriteLine(Line5)
                FileStream.WriteLine(Titles)
                FileStream.WriteLine(Units)

                For i = 1 To Top
                    Buffer = ""
                    ' Every field, the last included, is followed by a tab, as in the title and
                    ' unit lines, so columns stay aligned.
                    Buffer = Buffer & cVariables.Get_Validated_Variable(184, 191, i, 1) & vbTab
                    Buffer = Buffer & cVariables.Get_Validated_Variable(185, 191, i, 1) & vbTab
                    Buffer = Buffer & cVariables.Get_Validated_Variable(186, 191, i, 1) & vbTab
                    Buffer = Buffer & cVariables.Get_Validated_Variable(187, 191, i, 1) & vbTab
                    Buffer = Buffer & cVariables.Get_Validated_Variable(188, 191, i, 1) & vbTab
                    FileStream.WriteLine(Buffer)
                Next

            End Using

        Catch ex As Exception
            Result = False
            AppLog.Add("...Error in Export_CPT_To_Text()...")
            AppLog.Add("......Exception: " & ex.Message)
        End Try

        cStatusbar.End_Progress()

        If Result Then
            Play_Sound_File("Done")
        Else
            Dim msg As String = ""
            msg = msg & "Error while exporting SPT, CPT/CPTu data to " & FilePath & "."
            msg = msg & "Please refer to Application.log for more details."
            MsgBox(msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Exporting Data")
        End If


    End Sub

#End Region

#Region "Private Utilities..."

    ''' <summary>
    ''' Rebuilds the UI from the current dataset after it has been replaced: hides all forms, sets
    ''' the toolbar units, fills status bar slots 1 to 4 (project name, file name, method,
    ''' embedment), redisplays the tree with its layer and t-z arrays, and refreshes the forms as a
    ''' new file. It ends with Save_Marker False and Result_Marker True; the import sets Save_Marker
    ''' True again afterwards.
    ''' </summary>
    Private Sub Refresh_Interface()

        AppLog.Add("")
        AppLog.Add("...Refresh_Interface()")
        AppLog.Add("...Hide_All_Forms()")
        cForm_Action.Hide_All_Forms()

        AppLog.Add("...Set_Design_Units()")
        'Update Design Units and statusbar labels
        cToolbar.Set_Design_Units(Design_Units.Name)

        AppLog.Add("...Update Status Bar")
        'Update statusbar labels
        Dim Project As String = cVariables.Get_Base_Variable(101, 100, 0, 1)
        cStatusbar.Set_Statusbar_Label(1, "Project: " & Project, True)

        ' For a never-saved project User_Data_Path is empty, and that is what Extract_FileName
        ' receives.
        Dim FileName As String = cFile_Action.Extract_FileName(User_Data_Path)
        cStatusbar.Set_Statusbar_Label(2, FileName, True)

        Dim Method As String = cVariables.Get_Base_Variable(133, 110, 0, 1)
        cStatusbar.Set_Statusbar_Label(3, "Method: " & Method, True)

        ' PileID is reset before the embedment label is read, so the label is built with PileID 0.
        PileID = 0
        Dim Embedment As String = cPile_Action.Get_Pile_Embedment_Label
        cStatusbar.Set_Statusbar_Label(4, "Embedment: " & Embedment, True)

        AppLog.Add("...frmTreeGrid.Display_myForm()")
        frmTreeGrid.Display_myForm()

        AppLog.Add("...frmTreeGrid.Update_Info_Arrays()")
        frmTreeGrid.Update_LayerInfo_Array()
        frmTreeGrid.Update_tzInfo_Array("")

        AppLog.Add("...Refresh_Forms()")
        cForm_Action.Refresh_Forms("New File", 0)

        ' These marker values are set last so nothing done during the refresh leaves them
        ' otherwise.
        Save_Marker = False
        Result_Marker = True

    End Sub

#End Region

#Region "Edit Actions..."

    ''' <summary>
    ''' Records the selected tree node as the copy source for its data type. Only layers, loads,
    ''' excavations, piles, pile groups and t-z functions have slots (1 to 6); any other node, such
    ''' as a pore pressure, leaves Count 0 and nothing is stored. Copying again within a type
    ''' replaces that slot, while the other five keep their sources.
    ''' </summary>
    Friend Sub Copy_Data()

        AppLog.Add("")
        AppLog.Add("Copy_Data()...")

        Dim Count As Integer
        Dim Typ As Integer = 0
        Dim Frm As String = ""
        Dim FormName As String = ""

        ' Typ and Frm are then used as the selected node's GroupID and text, and become the slot's
        ' GroupID and Text.
        FormName = frmTreeGrid.Get_Selected_Node_Info(Typ, Frm)

        Count = 0
        Select Case FormName
            Case "frmLayer" : Count = 1 : Copy(Count).Topic = "Soil layer"
            Case "frmLoad" : Count = 2 : Copy(Count).Topic = "Load"
            Case "frmExcv" : Count = 3 : Copy(Count).Topic = "Excavation"
            Case "frmPile" : Count = 4 : Copy(Count).Topic = "Pile"
            Case "frmPile_Group" : Count = 5 : Copy(Count).Topic = "Pile Group"
            Case "frmFunction" : Count = 6 : Copy(Count).Topic = "TZ_Function"
        End Select

        ' The Count guard keeps slot 0 unwritten, which Paste_Data relies on to report an empty
        ' buffer.
        If Count > 0 Then Copy(Count).Form = FormName
        If Count > 0 Then Copy(Count).GroupID = Typ
        If Count > 0 Then Copy(Count).Text = Frm
        If Count > 0 Then Play_Sound_File("Copy")

    End Sub
    ''' <summary>
    ''' Replaces the data of the selected node with a copy of the group stored in the matching Copy
    ''' slot. It refuses when that slot is empty or holds the selected node itself, asks for
    ''' confirmation, has cUser_Data copy from the source GroupID to the target, gives the target
    ''' the source's display name with (Copy) appended, updates the tree node and refreshes the form
    ''' for that type.
    ''' </summary>
    Friend Sub Paste_Data()

        AppLog.Add("")
        AppLog.Add("Paste_Data()...")

        Dim Count As Integer, SaveVar As String
        Dim Typ As Integer = 0, Frm As String = "", Buffer As String = ""
        Dim FormName As String = "", NewVar As String
        Dim GroupID() As Integer

        ' Maps each copy slot to the variable holding a group's display name: slot 1 (layer) 201,
        ' 2 (load) 602, 3 (excavation) 601, 4 (pile) 801, 5 (pile group) 876, 6 (function) 851.
        ReDim GroupID(6)   'variable ID for display name
        GroupID(0) = 0 : GroupID(1) = 201 : GroupID(2) = 602 : GroupID(3) = 601 : _
          GroupID(4) = 801 : GroupID(5) = 876 : GroupID(6) = 851
        FormName = frmTreeGrid.Get_Selected_Node_Info(Typ, Frm)

        Count = 0
        Select Case FormName
            Case "frmLayer" : Count = 1
            Case "frmLoad" : Count = 2
            Case "frmExcv" : Count = 3
            Case "frmPile" : Count = 4
            Case "frmPile_Group" : Count = 5
            Case "frmFunction" : Count = 6
        End Select

        Buffer = ""

        ' A node type without a slot gives Count 0, and slot 0 is never filled, so it also gets
        ' the empty-buffer message.
        If Copy(Count).GroupID < 1 Then
            Buffer = "Data buffer is empty.  Use Data/Copy command to copy data into the buffer."
            MsgBox(Buffer, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Can't Paste")
            Exit Sub
        End If

        ' Source and target are the same when the selected node is the one that was copied.
        If Copy(Count).GroupID = Typ Then
            Buffer = "Sorry.  Can't paste '" & Frm & "' into itself."
            MsgBox(Buffer, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Can't Paste")
            Exit Sub
        End If

        Dim OKtoProceed As Boolean = False
        Dim Result As Microsoft.VisualBasic.MsgBoxResult

        If Copy(Count).GroupID > 0 Then

            Buffer = "Are you sure?  Replace '" & Frm & "' data with '" & Copy(Count).Text & "' data?"
            ' OkCancel plus AbortRetryIgnore is style 3, a Yes/No/Cancel box; only Yes proceeds.
            Result = MsgBox(Buffer, MsgBoxStyle.Question + MsgBoxStyle.OkCancel + _
                            MsgBoxStyle.AbortRetryIgnore, "Paste")

            If Result = MsgBoxResult.Yes Then OKtoProceed = True

        End If

        If Not OKtoProceed Then Exit Sub

        Dim FromGroupID As Integer = Copy(Count).GroupID
        Dim ToGroupID As Integer = Typ
        Dim ok As Boolean = False
        ' Copy_Paste_GroupID_Data receives only the two GroupIDs; the row copying happens there.
        ok = cUser_Data.Copy_Paste_GroupID_Data(FromGroupID, ToGroupID)

        SaveVar = cVariables.Get_Base_Variable(GroupID(Count), FromGroupID, 0, 1)
        ' Any existing (Copy) suffix is stripped before one is appended, so pasting from a source
        ' named Pile A (Copy) names the target Pile A (Copy) again rather than adding a second
        ' suffix.
        SaveVar = SaveVar.Replace(" (Copy)", "")
        NewVar = SaveVar & " (Copy)"

        cVariables.Set_Base_Variable(NewVar, GroupID(Count), ToGroupID, 0, 1)

        frmTreeGrid.Update_Node_Text(ToGroupID, NewVar)

        Buffer = ""
        Select Case FormName
            Case "frmLoad"
                ' Loads and excavations pass the source's variable 605 to Enable_Disable_Node;
                ' other types pass an empty string.
                Buffer = cVariables.Get_Base_Variable(605, FromGroupID, 0, 1)
            Case "frmExcv"
                Buffer = cVariables.Get_Base_Variable(605, FromGroupID, 0, 1)
        End Select

        frmTreeGrid.Enable_Disable_Node(ToGroupID, Buffer)

        Select Case FormName
            Case "frmLayer"
                frmTreeGrid.Update_LayerInfo_Array()
                xDeclare.frmLayer.Refresh_Form(True)
            Case "frmPore"
                xDeclare.frmPore.Refresh_Form(True)
            Case "frmLoad"
                xDeclare.frmLoad.Refresh_Form(True)
            Case "frmExcv"
                xDeclare.frmExcv.Refresh_Form(True)
            Case "frmPile"
                xDeclare.frmPile.Refresh_Form(True)
            Case "frmPile_Group"
                xDeclare.frmPile_Group.Refresh_Form(True)
            Case "frmFunction"
                frmTreeGrid.Update_tzInfo_Array("")
                xDeclare.frmFunction.Refresh_Form(True)
        End Select

        ' Types drawn on the site plan raise Site_Plan_Marker, as the add and delete routines do
        ' for the same four types.
        If FormName = "frmLoad" Then Site_Plan_Marker = True
        If FormName = "frmExcv" Then Site_Plan_Marker = True
        If FormName = "frmPile" Then Site_Plan_Marker = True
        If FormName = "frmPile_Group" Then Site_Plan_Marker = True

        If ok Then Play_Sound_File("Paste")

    End Sub

    ''' <summary>
    ''' Deletes the node or range of nodes selected in the tree after guard checks and a two-step
    ''' confirmation. At least one soil layer and one t-z function must remain, and group 131, the
    ''' initial pore pressures, is never deleted. Each successful deletion hides the form of that
    ''' type and removes the node; info arrays and Site_Plan_Marker are updated once after the loop.
    ''' </summary>
    Friend Sub Delete_Data_User()

        Dim Topic As String
        Dim OKtoDelete As Boolean
        Dim Buffer As String
        Dim GroupID() As Integer
        Dim GroupText() As String

        ReDim GroupID(1), GroupText(1)

        Topic = ""

        Dim Total As Integer

        ' GroupID and GroupText are read from index 1 to Total, and the returned form name picks
        ' the checks and messages below.
        Dim FormName As String = frmTreeGrid.Get_Selected_Range_Info(GroupID, GroupText, Total)

        'Confirm deletion first...
        Buffer = ""
        ' With 3 layers, selecting all 3 gives Total 3 >= 3 and is refused, while selecting 2
        ' passes; the function checks work the same way.
        If FormName = "frmLayer" And LayerInfo(0).Count <= 1 Then
            Buffer = "Sorry!  Cannot delete last soil layer."
            MsgBox(Buffer, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Delete Soil Layer")
            Exit Sub
        ElseIf FormName = "frmLayer" AndAlso Total >= LayerInfo(0).Count Then
            Buffer = "Sorry!  Cannot delete all soil layers."
            MsgBox(Buffer, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Delete Soil Layer")
            Exit Sub
        ElseIf FormName = "frmPore" And Total = 1 AndAlso GroupID(1) = 131 Then
            Buffer = "Sorry!  Cannot delete initial pore pressures."
            MsgBox(Buffer, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Delete Pore Pressures")
            Exit Sub
        ElseIf FormName = "frmFunction" AndAlso FunctionInfo(0).Count <= 1 Then
            Buffer = "Sorry!  Cannot delete last t-z/q-z function."
            MsgBox(Buffer, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Delete t-z/q-z Function")
            Exit Sub
        ElseIf FormName = "frmFunction" AndAlso Total >= FunctionInfo(0).Count Then
            Buffer = "Sorry!  Cannot delete all t-z/q-z functions."
            MsgBox(Buffer, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Delete t-z/q-z Functions")
            Exit Sub
        End If

        Buffer = ""
        Select Case FormName
            Case "frmLayer"
                If Total = 1 Then
                    Buffer = "Delete Layer " & GroupText(1) & " from current project? "
                Else
                    Buffer = "Delete selected soil layers from current project? "
                End If
            Case "frmPore"
                If Total = 1 Then
                    Buffer = "Delete Pore Pressure " & GroupText(1) & " from current project? "
                Else
                    Buffer = "Delete selected pore pressures from current project? "
                End If
            Case "frmLoad"
                If Total = 1 Then
                    Buffer = "Delete Load " & GroupText(1) & " from current project? "
                Else
                    Buffer = "Delete selected loads from current project? "
                End If
            Case "frmExcv"
                If Total = 1 Then
                    Buffer = "Delete Excavation " & GroupText(1) & " from current project? "
                Else
                    Buffer = "Delete selected excavations from current project? "
                End If
            Case "frmPile"
                If Total = 1 Then
                    Buffer = "Delete Pile " & GroupText(1) & " from current project? "
                Else
                    Buffer = "Delete selected piles from current project? "
                End If
            Case "frmFunction"
                If Total = 1 Then
                    Buffer = "Delete t-z/q-z function " & GroupText(1) & " from current project? "
                Else
                    Buffer = "Delete selected t-z/q-z functions from current project? "
                End If
        End Select

        'Ask if sure...
        OKtoDelete = False
        Buffer = Buffer & "This action is irreversible and data will be deleted."
        ' Style 3 again gives Yes/No/Cancel; only Yes leads to the second Yes/No question, and
        ' only a second Yes allows deletion.
        Dim Result As Microsoft.VisualBasic.MsgBoxResult = MsgBox(Buffer, MsgBoxStyle.Question + MsgBoxStyle.OkCancel + _
                                                                MsgBoxStyle.AbortRetryIgnore, "Delete " & Topic)

        If Result = MsgBoxResult.Yes Then
            'Ask if sure again... no turning back
            Buffer = "Are you sure?  Data will not be recoverable."
            Result = MsgBox(Buffer, MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                            "Delete " & Topic)
            If Result = MsgBoxResult.Yes Then OKtoDelete = True 'this answer is final
        End If

        If Not OKtoDelete Then Exit Sub

        cStatusbar.Start_Progress()

        'Will not delete frmPore/131 which stores initial pore pressures
        Dim i As Integer
        ' Each GroupID is deleted in turn; a failed deletion leaves its node and form in place and
        ' the loop carries on with the rest.
        For i = 1 To Total
            If GroupID(i) <> 131 Then
                OKtoDelete = cUser_Data.Delete_Data_By_GroupID(GroupID(i))
                If OKtoDelete Then
                    cForm_Action.Hide_Specific_Form(FormName)
                    frmTreeGrid.Delete_Node(GroupID(i))
                End If
            End If
        Next

        If FormName = "frmLayer" Then frmTreeGrid.Update_LayerInfo_Array()
        If FormName = "frmFunction" Then frmTreeGrid.Update_tzInfo_Array("")
        If FormName = "frmLoad" Then Site_Plan_Marker = True
        If FormName = "frmExcv" Then Site_Plan_Marker = True
        If FormName = "frmPile" Then Site_Plan_Marker = True
        If FormName = "frmPile_Group" Then Site_Plan_Marker = True

        cStatusbar.End_Progress()


    End Sub
    ''' <summary>
    ''' Deletes every group of one form type without prompting, such as all loads. TreeInfo is
    ''' rebuilt first, the matching GroupIDs are collected into Accum, and they are deleted in a
    ''' second pass so the walk over TreeInfo finishes before any node is removed. Form names other
    ''' than the seven listed add nothing, pore pressure group 131 is kept, and unlike
    ''' Delete_Data_User there is no last-layer or last-function guard.
    ''' </summary>
    Friend Sub Delete_Data_Group(ByVal Group_Name As String)

        frmTreeGrid.Update_TreeInfo_Array()

        Dim i As Integer
        Dim OKtoDel As Boolean
        Dim GroupID As Integer

        Dim Accum As New ArrayList 'used to store all groupID to delete...

        For i = 1 To TreeInfo(0).Count
            If TreeInfo(i).Name = Group_Name Then
                Select Case TreeInfo(i).Name
                    Case "frmLayer", "frmLoad", "frmExcv"
                        Accum.Add(TreeInfo(i).GroupID)
                    Case "frmPile", "frmPile_Group", "frmFunction"
                        Accum.Add(TreeInfo(i).GroupID)
                    Case "frmPore"
                        If TreeInfo(i).GroupID <> 131 Then Accum.Add(TreeInfo(i).GroupID)
                End Select
            End If
        Next

        For i = 1 To Accum.Count
            ' Accum is zero-based while the loop counts from 1, hence i - 1.
            GroupID = CInt(Accum.Item(i - 1))
            OKtoDel = cUser_Data.Delete_Data_By_GroupID(GroupID)
            If OKtoDel Then frmTreeGrid.Delete_Node(GroupID)
        Next

        If Group_Name = "frmLayer" Then frmTreeGrid.Update_LayerInfo_Array()
        If Group_Name = "frmFunction" Then frmTreeGrid.Update_tzInfo_Array("")
        If Group_Name = "frmLoad" Then Site_Plan_Marker = True
        If Group_Name = "frmExcv" Then Site_Plan_Marker = True
        If Group_Name = "frmPile" Then Site_Plan_Marker = True
        If Group_Name = "frmPile_Group" Then Site_Plan_Marker = True

    End Sub

    ''' <summary>
    ''' Creates a new empty data set of the given type and returns its GroupID, -2 when a count
    ''' limit blocks it, or -1 on any other failure. With an empty TypeOfData the type and default
    ''' name come from the node selected in the tree, and the new node is then selected after
    ''' adding. The GroupID comes from Get_Next_Available_GroupID and goes to one Add_New_ routine,
    ''' which stages a TreeInfo record and has frmTreeGrid add the node.
    ''' </summary>
    Friend Function Add_New_Set_Of_Data(ByVal TypeOfData As String, ByVal Group_Name As String) As Integer

        Add_New_Set_Of_Data = -1

        Dim Select_Marker As Boolean = False
        Dim Exceed_Layer_Limit As Boolean = False
        Dim Exceed_Pile_Limit As Boolean = False
        Dim Exceed_PileGroup_Limit As Boolean
        Dim Exceed_Function_Limit As Boolean

        Exceed_PileGroup_Limit = False
        Exceed_Function_Limit = False

        Try

            ' Each case accepts two names, such as Soil and frmLayer, mapping to the same type and
            ' default name. A selection matching none leaves TypeOfData empty, which later reaches
            ' Case Else.
            If TypeOfData = "" Then
                'Called from bio, property or tab
                Dim Typ As Integer = 0
                Dim Frm As String = ""
                Dim FormName As String = frmTreeGrid.Get_Selected_Node_Info(Typ, Frm)
                Select Case FormName
                    Case "Soil", "frmLayer"
                        TypeOfData = "Soil Layer" 'Changed for Variables record update...
                        Group_Name = "New Layer"
                    Case "Pores", "frmPore"
                        TypeOfData = "Pore Pressure" 'Changed for Variables record update...
                        Group_Name = "New Pore Pressure"
                    Case "Loads", "frmLoad"
                        TypeOfData = "Load"
                        Group_Name = "New Load"
                    Case "Excavations", "frmExcv"
                        TypeOfData = "Excavation"
                        Group_Name = "New Excavation"
                    Case "Piles", "frmPile"
                        TypeOfData = "Pile"
                        Group_Name = "New Pile"
                    Case "Pile_Groups", "frmPile_Group"
                        TypeOfData = "Pile_Group"
                        Group_Name = "New Group"
                    Case "Functions", "frmFunction"
                        TypeOfData = "TZ_Function"
                        Group_Name = "New t-z/q-z Function"
                End Select
                Select_Marker = True
            End If

            ' The colon puts both statements inside the single-line If, so the flag is set and the
            ' exception thrown together, and the flag picks the matching When handler. With 25
            ' layers already present the call returns -2 before any GroupID is taken.
            If TypeOfData = "Soil Layer" AndAlso LayerInfo(0).Count >= 25 Then Exceed_Layer_Limit = True : Throw New Exception()
            If TypeOfData = "TZ_Function" AndAlso FunctionInfo(0).Count >= 25 Then Exceed_Function_Limit = True : Throw New Exception()

            'Get next available groupID
            Add_New_Set_Of_Data = Get_Next_Available_GroupID()
            ' IDs below 1100 are rejected, which includes the -1 Get_Next_Available_GroupID
            ' returns on failure. By the time an unknown type reaches Case Else the counter has
            ' already advanced, so that ID is not handed out again.
            If Add_New_Set_Of_Data < 1100 Then Throw New Exception("Can't add new set of data")

            Select Case TypeOfData
                Case "Soil Layer" : Add_New_Layer(Add_New_Set_Of_Data, Group_Name, Select_Marker)
                Case "Pore Pressure" : Add_New_Pore(Add_New_Set_Of_Data, Group_Name, Select_Marker)
                Case "Load" : Add_New_Load(Add_New_Set_Of_Data, Group_Name, Select_Marker)
                Case "Excavation" : Add_New_Excavation(Add_New_Set_Of_Data, Group_Name, Select_Marker)
                Case "Pile" : Add_New_Pile(Add_New_Set_Of_Data, Group_Name, Select_Marker)
                Case "Pile_Group" : Add_New_Pile_Group(Add_New_Set_Of_Data, Group_Name, Select_Marker)
                Case "TZ_Function" : Add_New_Function(Add_New_Set_Of_Data, Group_Name, Select_Marker)
                Case Else : Throw New Exception(TypeOfData & ": TypeOfData unknown!")
            End Select

        Catch ex As Exception When Exceed_Layer_Limit

            ' The first handler whose When flag is True runs; the flags stay False unless set just
            ' before a throw, so any other exception falls through to the final handler and
            ' returns -1.
            cStatusbar.End_Progress()
            Dim MsgBuf As String = ""
            MsgBuf = MsgBuf & "Sorry!  This release of " & MyApp.Title
            MsgBuf = MsgBuf & " is limited to " & CStr(25) & " soil layers."
            MsgBox(MsgBuf, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Limit Exceeded")
            Add_New_Set_Of_Data = -2

        Catch ex As Exception When Exceed_Pile_Limit

            cStatusbar.End_Progress()
            Dim MsgBuf As String = ""
            MsgBuf = MsgBuf & "Sorry!  This release of " & MyApp.Title
            MsgBuf = MsgBuf & " is limited to 1 pile."
            MsgBox(MsgBuf, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Limit Exceeded")
            Add_New_Set_Of_Data = -2

        Catch ex As Exception When Exceed_PileGroup_Limit

            cStatusbar.End_Progress()
            Dim MsgBuf As String = ""
            MsgBuf = MsgBuf & "Sorry!  This release of " & MyApp.Title
            MsgBuf = MsgBuf & " is limited to 1 pile group."
            MsgBox(MsgBuf, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Limit Exceeded")
            Add_New_Set_Of_Data = -2

        Catch ex As Exception When Exceed_Function_Limit

            cStatusbar.End_Progress()
            Dim MsgBuf As String = ""
            MsgBuf = MsgBuf & "Sorry!  This release of " & MyApp.Title
            MsgBuf = MsgBuf & " is limited to " & CStr(25) & " t-z/q-z functions."
            MsgBox(MsgBuf, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Limit Exceeded")
            Add_New_Set_Of_Data = -2

        Catch ex As Exception

            cStatusbar.End_Progress()

            AppLog.Add("...Error in Add_New_Set_Of_Data()...")
            AppLog.Add("......Exception: " & ex.Message)
            Dim Msg As String = ""
            Msg = Msg & "Unknown error.  Can't add new data at this time."
            Msg = Msg & vbNewLine & vbNewLine
            Msg = Msg & "Please send Application.log to " & MyApp.eMail_Support & " if problem persists."
            MsgBox(Msg, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Add Data Error")
            Add_New_Set_Of_Data = -1

        End Try

    End Function
    ''' <summary>
    ''' Stages the new layer in TreeInfo(0) and has the tree add it with node 120 selected. Add_Node
    ''' is given only the selection flag, so the staged fields are set just before it. The 25-layer
    ''' check repeats the one in Add_New_Set_Of_Data, and LayerInfo is rebuilt afterwards, as after
    ''' every layer change in this class.
    ''' </summary>
    Private Sub Add_New_Layer(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)

        'Exits if Max allowed is reached
        If LayerInfo(0).Count >= 25 Then Exit Sub

        ' Only the node fields of element 0 are written; its Count, used elsewhere as the entry
        ' count, is left unchanged.
        TreeInfo(0).Name = "frmLayer"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False

        frmTreeGrid.Select_Node(120)
        frmTreeGrid.Add_Node(Select_Node)
        frmTreeGrid.Update_LayerInfo_Array()

    End Sub
    ''' <summary>
    ''' Same staging as Add_New_Layer, with node 130 selected before Add_Node and no count limit or
    ''' info array to rebuild.
    ''' </summary>
    Private Sub Add_New_Pore(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)

        TreeInfo(0).Name = "frmPore"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False

        frmTreeGrid.Select_Node(130)
        frmTreeGrid.Add_Node(Select_Node)

    End Sub
    ''' <summary>
    ''' Same staging with node 140 selected; a load is drawn on the site plan, so Site_Plan_Marker
    ''' is raised.
    ''' </summary>
    Private Sub Add_New_Load(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)

        TreeInfo(0).Name = "frmLoad"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False

        frmTreeGrid.Select_Node(140)
        frmTreeGrid.Add_Node(Select_Node)

        Site_Plan_Marker = True

    End Sub
    ''' <summary>
    ''' Same staging with node 150 selected; excavations also raise Site_Plan_Marker.
    ''' </summary>
    Private Sub Add_New_Excavation(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)

        TreeInfo(0).Name = "frmExcv"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False

        frmTreeGrid.Select_Node(150)
        frmTreeGrid.Add_Node(Select_Node)

        Site_Plan_Marker = True

    End Sub
    ''' <summary>
    ''' Same staging with node 160 selected; piles also raise Site_Plan_Marker.
    ''' </summary>
    Private Sub Add_New_Pile(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)

        TreeInfo(0).Name = "frmPile"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False

        frmTreeGrid.Select_Node(160)
        frmTreeGrid.Add_Node(Select_Node)

        Site_Plan_Marker = True

    End Sub
    ''' <summary>
    ''' Same staging with node 170 selected; pile groups also raise Site_Plan_Marker.
    ''' </summary>
    Private Sub Add_New_Pile_Group(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)

        TreeInfo(0).Name = "frmPile_Group"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False

        frmTreeGrid.Select_Node(170)
        frmTreeGrid.Add_Node(Select_Node)

        Site_Plan_Marker = True

    End Sub
    ''' <summary>
    ''' Same staging with node 180 selected, followed by a rebuild of the t-z info array that the
    ''' 25-function limit in Add_New_Set_Of_Data counts.
    ''' </summary>
    Private Sub Add_New_Function(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)

        TreeInfo(0).Name = "frmFunction"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False

        frmTreeGrid.Select_Node(180)
        frmTreeGrid.Add_Node(Select_Node)
        frmTreeGrid.Update_tzInfo_Array("")

    End Sub
    ''' <summary>
    ''' Hands out GroupIDs from a counter kept in variable 12 of group 1: it returns the stored
    ''' value and writes back that value plus one, so a stored 1100 returns 1100 and leaves 1101. A
    ''' stored NULL or a value CInt cannot convert returns -1 and leaves the counter unchanged.
    ''' </summary>
    Friend Function Get_Next_Available_GroupID() As Integer

        'Called by Add_New_Set_Of_Data
        'Will look for value stored as scalar variable 12,1

        Dim Buffer As String = ""
        Dim GroupID As Integer

        Get_Next_Available_GroupID = -1
        Try
            'Go against database to get next groupID
            Buffer = cVariables.Get_Base_Variable(12, 1, 0, 1)
            ' NULL is the text the lookup yields for a missing counter; it is turned into an
            ' exception so the Catch returns -1.
            If Buffer = "NULL" Then Throw New Exception("Can't get Next_GroupID")
            GroupID = CInt(Buffer)
            Buffer = CStr(GroupID + 1)
            cVariables.Set_Base_Variable(Buffer, 12, 1, 0, 1)
            Get_Next_Available_GroupID = GroupID
        Catch ex As Exception
            AppLog.Add("...Error in Get_Next_Available_GroupID()...")
            AppLog.Add("......Exception: " & ex.Message)
            Get_Next_Available_GroupID = -1
        End Try

    End Function

#End Region


End Class
