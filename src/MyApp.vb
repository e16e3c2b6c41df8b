Imports System.IO
Imports System.Management
Imports System.Configuration

''' <summary>
''' Shared startup state, filled in order: Ini_MyApp_Variables first, because Ini_MyApp_Files builds
''' QSetup_Folder from Title; then Ini_MyApp_Files, because Ini_Help_chm_File reads Data_Files_Root
''' and Help_File. Until then most fields stay empty strings.
''' </summary>
Public Class MyApp

    Friend Shared App_Version As String = ""
    Friend Shared App_Code As String = ""                              ' 01=InVirtual, 02=UniStats, 03=UniPile
    Friend Shared App_OS_Name As String = ""                           ' Unknown until '.Ini_MyApp_Variables' is called  
    Friend Shared App_OS_Platform As String = ""                       ' Unknown until '.Ini_MyApp_Variables' is called  
    Friend Shared App_OS_Version As String = ""                        ' Unknown until '.Ini_MyApp_Variables' is called  
    Friend Shared App_OS_Serial As String = ""                         ' Unknown until '.Ini_MyApp_Variables' is called  
    Friend Shared Activation_Code As String = ""
    Friend Shared Title As String = ""
    Friend Shared eMail_Support As String = "support@vendor.example"
    Friend Shared eMail_Activation As String = "support@vendor.example"
    Friend Shared Website_Home_URL As String = "http://www.vendor.example"
    Friend Shared Online_Registration_URL As String = "http://www.vendor.example/support/activation/"
    Friend Shared Latest_Release_URL As String = "http://www.vendor.example/support/releases/unipile5/"
    Friend Shared Assembly_Name As String = ""
    Friend Shared Name As String = ""
    Friend Shared DefaultExt As String = ""
    Friend Shared Filter As String = ""
    Friend Shared Help_File As String = ""                             ' The .chm file
    Friend Shared Help_Path As String = ""                             ' Where the .chm file may be
    Friend Shared Activation_Procedure_File As String = ""             ' The Activation Procedure
    Friend Shared Activation_Procedure_Path As String = ""             ' Where the Activation Procedure File is
    Friend Shared User_Manual_File As String = ""                      ' The User Manual
    Friend Shared User_Manual_Path As String = ""                      ' Where the User Manual is
    Friend Shared Examples_Manual_File As String = ""                  ' The Examples Manual
    Friend Shared Examples_Manual_Path As String = ""                  ' Where the Examples Manual is
    Friend Shared Redbook_Manual_File As String = ""                   ' The Redbook
    Friend Shared Redbook_Manual_Path As String = ""                   ' Where the Redbook is
    Friend Shared History_File As String = ""                          ' The History File
    Friend Shared History_Path As String = ""                          ' Where the History File is
    Friend Shared About_Image_File As String = ""                      ' The image used in the about form
    Friend Shared About_Image_Path As String = ""                      ' Where the About Image File is 
    Friend Shared Paste_Sound_File As String = "Paste.wav"             ' The sound when pasting an array into an xDsks' grid (Jan-11)
    Friend Shared Paste_Sound_Path As String = ""                      ' Where the paste sound is 
    Friend Shared Copy_Sound_File As String = "Copy.wav"               ' The sound when copying an array from an xDsks' grid (Jan-11)
    Friend Shared Copy_Sound_Path As String = ""                       ' Where the copy sound is 
    Friend Shared Data_Files_Root As String = ""                       ' Folder where the data files are from
    Friend Shared Setup_Log_File As String = "Setup.log"               ' The Setup Log 
    Friend Shared Setup_Log_Path As String = ""                        ' Where the Setup Log is 
    Friend Shared Local_Folder As String = ""
    Friend Shared Public_Folder As String = ""
    '
    Friend Shared Data_Files_Folder As String = "\Data Files"
    Friend Shared Documentation_Folder As String = "\Documentation"
    Friend Shared Support_Files_Folder As String = "\Support Files" 'Jan 24-11
    '
    ' This 'Crash'' variable is opposite to "All_Good' (defined as a variable
    ' elsewhere).  Changed the variable to '.Crash' in '.Ini_xDeclare_Variables'
    ' because of the way it was coded the first time around: it was defined as a 
    ' HUGE variable and set to 'True' in three or four diffent places. It's now
    ' set in one place only (for what it's worth, we're in Version 4.0; we know
    ' better :-) 
    ' 
    Friend Shared Crash As Boolean = False
    '
    Friend Shared Copy_Help_File_Marker As Boolean = False
    '
    Friend Shared Sub Ini_MyApp_Variables()
        '
        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("Ini_MyApp_Variables()...")
        '
        Assembly_Name = My.Application.Info.AssemblyName
        '
        ' ....Build the version string. Note that
        '     -   Sometimes the "Revision" field is greater than the value expected
        '         (i.e. when you try to do a debug after a clean release, the revision
        '         is incremented!). So, keep all four fields numeric or it may break!!!
        '     -   The version number is in the Info (Expressions) of the 'Application'
        '         properties (sigh). 
        '     
        App_Version &= My.Application.Info.Version.Major & "."
        App_Version &= My.Application.Info.Version.Minor & "."
        App_Version &= My.Application.Info.Version.Build & "."
        App_Version &= My.Application.Info.Version.Revision
        '
        ' ....Client Computer Information...
        ' 
        App_OS_Name = My.Computer.Info.OSFullName
        App_OS_Platform = My.Computer.Info.OSPlatform
        App_OS_Version = My.Computer.Info.OSVersion
        '
        ' ....Get the OS serial number...
        '
        Try
            Dim moSearcher As ManagementObjectSearcher
            moSearcher = New ManagementObjectSearcher("Select * from Win32_OperatingSystem")
            Dim oReturnCollection As ManagementObjectCollection = moSearcher.Get()
            Dim moItem As ManagementObject
            For Each moItem In oReturnCollection
                ' If the query returns several instances, the last one wins. On failure, the
                ' message text is stored instead, so App_OS_Serial is never left empty after this
                ' block.
                App_OS_Serial = moItem("SerialNumber").ToString()
            Next
        Catch ex As Exception
            App_OS_Serial = "Error getting OS Serial Number"
        End Try
        '
        ' ....Application Name; the first element in the Help titles...
        '
        App_Code = "03"                                                ' Jan-11
        Activation_Code = "0000000-00000-00000-00000"                  ' Jun-11
        Name = "UniPile5"
        Title = "UniPile 5.0"                                          ' The '5.0' for VS2010 (Jan-11)
        '
        ' ....Files....
        '
        DefaultExt = "UniPile5"                                        ' .Pile5 (Jan-11)
        ' The Filter holds description|pattern pairs for the file dialogs. DefaultExt is given
        ' without the leading dot.
        Filter = "UniPile 5.0 files (*.Unipile5)|*.Unipile5|All files (*.*)|*.*"
        Help_File = "UniPile5.chm"
        Activation_Procedure_File = "Activation.pdf"
        User_Manual_File = "UniPile5_User_Manual.pdf"                  ' (Jan-11)
        Examples_Manual_File = "UniPile5_Examples_Manual.pdf"          ' (Jan-11)
        Redbook_Manual_File = "Redbook.pdf"                            ' (Jan-11)
        History_File = "UniPile5_History.txt"                          ' (Jan-11)
        About_Image_File = "About_UniPile5.png"                        ' (Jan-11)
        '
        ' ....Log... 
        '
        cAdmin.AppLog.Add("...Title: " & Title)
        cAdmin.AppLog.Add("...Assembly Name: " & Assembly_Name)
        ' Host and user names are only logged, never stored.
        cAdmin.AppLog.Add("...Computer Name: " & System.Net.Dns.GetHostName())
        cAdmin.AppLog.Add("...User Name: " & Environment.UserName)
        '
        ' ....Client Computer Information sigh...
        ' 
        cAdmin.AppLog.Add("...OS Name: " & App_OS_Name)
        cAdmin.AppLog.Add("...OS Platform: " & App_OS_Platform)
        cAdmin.AppLog.Add("...Os Version: " & App_OS_Version)
        cAdmin.AppLog.Add("...Os Serial: " & App_OS_Serial)
        '
    End Sub
    ''' <summary>
    ''' This method resolves every file path from the startup folder, reads Local_Folder and
    ''' Public_Folder from configuration, and checks that both folders can be created. Failures set
    ''' Crash instead of throwing.
    ''' </summary>
    Friend Shared Sub Ini_MyApp_Files()
        '
        ' ....Paths...  
        '
        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("Ini_MyApp_Files()...")
        '
        ' ....Application Path
        '
        Dim Application_Path As String = Application.ExecutablePath
        '
        ' ....Application_Root; i.e where the project lives in Dev mode
        '     or C:\Program Files\UniStupid Pile 5.0... hmmmm
        '
        Dim Application_Root As String
        ' If GetCreationTime fails, this stays at the Date default, and that value is what gets
        ' logged below.
        Dim Application_Release_Date As Date
        '
        Try
            Application_Release_Date = File.GetCreationTime(Application_Path)
            ' The creation time is stored as a whole OLE Automation day count with the time of day
            ' dropped, so 2.75 becomes 2. If the call fails, xDeclare keeps its prior value.
            xDeclare.Application_Release_Date = CLng(Math.Truncate(Application_Release_Date.ToOADate))
        Catch ex As Exception
            ' Ignored; i.e. keep default value: 01/01/2001
        End Try
        '
        Dim QSetup_Folder As String = ""
        '
        Application_Root = Application.StartupPath
        ' LCase and UCase make both install-folder tests case-insensitive. The first match decides
        ' which QSetup_Folder name the per-user and shared folders get.
        If LCase(Application_Root).Contains("\bin\debug") Then
            ' This assumes the startup path ends with the 10-character "\bin\debug" and cuts it
            ' off, so "C:\Proj\bin\Debug" becomes "C:\Proj" and the Documentation and Support
            ' Files folders resolve in the project folder.
            Application_Root = Application_Root.Remove(Len(Application_Root) - 10)
            QSetup_Folder = "EvreNia GS\" & Title & " (DEV)"  '(Jan-11)
        ElseIf UCase(Application_Root).Contains("EVRENIA GS LTD") Then
            QSetup_Folder = "EvreNia GS Ltd\" & Title
        Else
            QSetup_Folder = "EvreNia GS\" & Title  '(Jan-11)
        End If
        '
        Data_Files_Root = Application_Root & Data_Files_Folder
        Activation_Procedure_Path = Application_Root & Documentation_Folder & "\" & Activation_Procedure_File
        User_Manual_Path = Application_Root & Documentation_Folder & "\" & User_Manual_File
        Examples_Manual_Path = Application_Root & Documentation_Folder & "\" & Examples_Manual_File
        Redbook_Manual_Path = Application_Root & Documentation_Folder & "\" & Redbook_Manual_File
        History_Path = Application_Root & Documentation_Folder & "\" & History_File
        About_Image_Path = Application_Root & Support_Files_Folder & "\" & About_Image_File
        Paste_Sound_Path = Application_Root & Support_Files_Folder & "\" & Paste_Sound_File
        Copy_Sound_Path = Application_Root & Support_Files_Folder & "\" & Copy_Sound_File
        Setup_Log_Path = Application_Root & "\" & Setup_Log_File
        '
        Local_Folder = ConfigurationManager.AppSettings("Local_Folder").ToString
        If UCase(Local_Folder) = "DEFAULT" Then
            ' LocalApplicationData is per user.
            Local_Folder = Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
            Local_Folder = Local_Folder & "\" & QSetup_Folder  '(Jan-11)
        End If
        '
        Public_Folder = ConfigurationManager.AppSettings("Public_Folder").ToString
        If UCase(Public_Folder) = "DEFAULT" Then
            ' CommonApplicationData is shared by every user of the machine.
            Public_Folder = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
            Public_Folder = Public_Folder & "\" & QSetup_Folder  '(Jan-11)
        End If
        '
        ' ....Log... 
        '
        cAdmin.AppLog.Add("...Application_Path: " & Application_Path)
        cAdmin.AppLog.Add("...Application_Release_Date: " & Application_Release_Date & " (" & xDeclare.Application_Release_Date & ")")
        cAdmin.AppLog.Add("...Application_Root: " & Application_Root)
        cAdmin.AppLog.Add("...QSetup_Folder: " & QSetup_Folder)
        cAdmin.AppLog.Add("...Data_Files_Root: " & Data_Files_Root)
        cAdmin.AppLog.Add("...Activation_Procedure_Path: " & Activation_Procedure_Path)
        cAdmin.AppLog.Add("...User_Manual_Path: " & User_Manual_Path)
        cAdmin.AppLog.Add("...Examples_Manual_Path: " & Examples_Manual_Path)
        cAdmin.AppLog.Add("...Redbook_Manual_Path: " & Redbook_Manual_Path)
        cAdmin.AppLog.Add("...History_Path: " & History_Path)
        cAdmin.AppLog.Add("...About_Image_Path: " & About_Image_Path)
        cAdmin.AppLog.Add("...Paste_Sound_Path: " & Paste_Sound_Path)     ' (Jan-11)
        cAdmin.AppLog.Add("...Copy_Sound_Path: " & Copy_Sound_Path)
        cAdmin.AppLog.Add("...Setup_Log_Path: " & Setup_Log_Path)
        cAdmin.AppLog.Add("...Local_Folder: " & Local_Folder)
        cAdmin.AppLog.Add("...Public_Folder: " & Public_Folder)
        '
        ' ....Verify that we can work on the 'C:\Local Documents...' folder that
        '     we'll use to store files and the 'C:\Public' folder that may be
        '     used to share some files between users...
        ' 
        Try
            ' 
            ' ....This throws an exception if there is no write access...
            '
            System.IO.Directory.CreateDirectory(Local_Folder)
        Catch ex As Exception
            ' CreateDirectory does nothing if the folder exists and creates any missing parent
            ' folders. Crash is only raised here, never cleared, and this method carries on. The
            ' Public_Folder check still runs, so the log lists every folder that failed.
            Crash = True
            cAdmin.AppLog.Add("")
            cAdmin.AppLog.Add("=================================================")
            cAdmin.AppLog.Add("...Can't access " & Local_Folder & ".")
            cAdmin.AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")  '(Jan 24-11)
            cAdmin.AppLog.Add("=================================================")                                      '(Jan 24-11)
        End Try
        '
        Try
            ' 
            ' ....This throws an exception if there is no write access...
            '
            System.IO.Directory.CreateDirectory(Public_Folder)
        Catch ex As Exception
            Crash = True
            cAdmin.AppLog.Add("")
            cAdmin.AppLog.Add("=================================================")
            cAdmin.AppLog.Add("...Can't access " & Public_Folder & ".")
            cAdmin.AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")  '(Jan 24-11)
            cAdmin.AppLog.Add("=================================================")                                      '(Jan 24-11)
        End Try
        '
    End Sub

    ''' <summary>
    ''' The copy overwrites any existing target. The target path is returned whether the copy ran,
    ''' was skipped or failed, so the file at that path may be missing or left over from an earlier
    ''' run.
    ''' </summary>
    Friend Shared Function Ini_Help_chm_File(ByVal AppDataFolder As String) As String
        '
        ' ....Sub-routine copies the Help file (UniPile5.chm) from the Data Files
        '     folder to local disk. Target is the Application Data folder
        '     determined by the 'Instance' location (xAdmin Jan-24-11).
        '     
        Dim Source_Path As String = Data_Files_Root & "\" & Help_File
        Dim Target_Path As String = My.Computer.FileSystem.CombinePath(AppDataFolder, Help_File)
        '
        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("Ini_Help_chm_File()")
        '
        Select Case Copy_Help_File_Marker
            Case False
                cAdmin.AppLog.Add("...Copy_Help_File = False")
                cAdmin.AppLog.Add("...Help_File: " & Target_Path)
            Case True
                cAdmin.AppLog.Add("...Copy_Help_File = True")
                cAdmin.AppLog.Add("...Source: " & Source_Path)
                cAdmin.AppLog.Add("...Target: " & Target_Path)
                Try
                    ' A failed copy is logged and swallowed, so startup continues without the help
                    ' file.
                    My.Computer.FileSystem.CopyFile(Source_Path, Target_Path, True)
                Catch ex As Exception
                    cAdmin.AppLog.Add("...Exception: " & ex.Message)
                    cAdmin.AppLog.Add("...Unable to copy " & Help_File & ".")
                    ' Keep going
                End Try
        End Select
        '
        Return Target_Path
        '
    End Function
    '
End Class
