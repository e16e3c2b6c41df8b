''' <summary>
''' Wraps the program's file dialogs and simple file-system checks. The two dialog methods use an
''' action string to set up an open or save dialog, show it, and return the chosen path, or an empty
''' string if the user did not confirm. The remaining methods copy a file, test whether a folder or
''' file exists, and pull the file name from a path. In each of those, exceptions are caught and
''' become a logged empty string, False, or "Untitled" rather than reaching the caller. Both dialog
''' methods start in the same folder, read from one validated session variable, and report the
''' dialog result through a ByRef argument so callers can tell a cancel from a chosen path.
''' </summary>
Public Class clsFile_Action

    ''' <summary>
    ''' Action is both the dialog title and the key that picks the filter list; an Action matching
    ''' no case below leaves Filter unset. FilePath is ByVal, so assigning the result to it later
    ''' does not change the caller's variable; only the return value carries the chosen path.
    ''' </summary>
    Public Function Get_Open_File_Name(ByVal Action As String, ByVal FilePath As String, ByRef Response As DialogResult) As String

        'Get the working path for this session
        Dim Path As String
        ' The starting folder is read with the arguments 11, 1, 0, 0; Get_Save_File_Name reads the
        ' same value, so both dialogs open in the same place.
        Path = xDeclare.cVariables.Get_Validated_Variable(11, 1, 0, 0)

        'Get the project file name from the user and create the project path
        Dim ofd As New OpenFileDialog
        With ofd
            .AutoUpgradeEnabled = True
            .CheckFileExists = True
            .CheckPathExists = True
            .DereferenceLinks = True
            ' Pre-filling the name box with FilePath lets the user confirm an existing path
            ' without browsing to it.
            .FileName = FilePath
            .InitialDirectory = Path 'Default of installed location
            .ShowReadOnly = False
            ' With RestoreDirectory False the process's current directory is left wherever the
            ' user navigated in the dialog.
            .RestoreDirectory = False
            .ShowHelp = False
            .SupportMultiDottedExtensions = False
            .Title = Action
        End With

        Dim P5 As String
        Dim S4SD As String
        Dim S4PD As String

        Select Case Action

            Case "Open Project File"

                ' Filter strings alternate description|pattern pairs and FilterIndex is 1-based,
                ' so here the project type is selected first, while the import cases below list
                ' "All files" first so no file is hidden by default.
                P5 = ""
                P5 = P5 & "UniPile 5.0 files (*.Unipile5)|*.Unipile5"
                P5 = P5 & "|All files (*.*)|*.*"

                With ofd
                    .AddExtension = False
                    .Filter = P5
                    .FilterIndex = 1
                End With

            Case "Import EvreNia Data"

                S4SD = ""
                S4SD = S4SD & "All files (*.*)|*.*"
                S4SD = S4SD & "|EvreNia Data (*.xmlu)|*.xmlu"
                S4SD = S4SD & "|UniPile v.4 All Data (*.unp)|*.unp"
                S4SD = S4SD & "|UniPile v.4 Soil Data (*.sol)|*.sol"
                S4SD = S4SD & "|UniPile v.4 Pile Data (*.pil)|*.pil"
                S4SD = S4SD & "|UniPile v.4 t-z/q-z Functions (*.tzc)|*.tzc"

                With ofd
                    .AddExtension = False
                    .Filter = S4SD
                    .FilterIndex = 1
                End With

            Case "Import Penetration Data"

                S4PD = ""
                S4PD = S4PD & "All files (*.*)|*.*"
                S4PD = S4PD & "|Text (*.txt)|*.txt"
                S4PD = S4PD & "|CSV (*.csv)|*.csv"

                With ofd
                    .AddExtension = False
                    .Filter = S4PD
                    .FilterIndex = 1
                End With

        End Select


        ' Response is passed back ByRef so the caller can see OK versus Cancel; any result other
        ' than OK gives an empty return string.
        Response = ofd.ShowDialog()

        If Response = System.Windows.Forms.DialogResult.OK Then
            FilePath = ofd.FileName
        Else
            FilePath = ""
        End If

        Get_Open_File_Name = FilePath

    End Function

    ''' <summary>
    ''' Unlike the open dialog, Title is set inside each case, so an Action that matches no case
    ''' gets the default title and no filter.
    ''' </summary>
    Public Function Get_Save_File_Name(ByVal Action As String, ByVal FilePath As String, ByRef Response As DialogResult) As String

        'Get the working path for this session
        Dim Path As String
        Path = xDeclare.cVariables.Get_Validated_Variable(11, 1, 0, 0)

        'Get the project file name from the user and create the project path
        Dim sfd As New SaveFileDialog

        With sfd
            .AutoUpgradeEnabled = True
            ' CheckFileExists False allows a new file name to be typed, and OverwritePrompt True
            ' asks before an existing file is replaced.
            .CheckFileExists = False
            .CheckPathExists = True
            .CreatePrompt = False
            .DereferenceLinks = True
            .FileName = FilePath
            .InitialDirectory = Path
            .OverwritePrompt = True
            .RestoreDirectory = False
            .ShowHelp = False
            .SupportMultiDottedExtensions = False
        End With

        Select Case Action

            Case "Save_Project_As"

                With sfd
                    .Title = "Save Project File"
                    .AddExtension = True
                    ' The project file's extension and filter come from MyApp, so they stay
                    ' consistent with whatever the rest of the program uses for project files.
                    .DefaultExt = MyApp.DefaultExt
                    .Filter = MyApp.Filter
                    .FilterIndex = 1
                End With

            Case "Export_All"

                With sfd
                    .Title = "Export All Data"
                    .AddExtension = True
                    ' AddExtension with DefaultExt appends the extension to a bare name, e.g.
                    ' typing "Layers" returns "Layers.xmlu".
                    .DefaultExt = "xmlu"
                    .Filter = "EvreNia Data File (*.xmlu)|*.xmlu|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_Soil"

                With sfd
                    .Title = "Export Soil Layers"
                    .AddExtension = True
                    .DefaultExt = "xmlu"
                    .Filter = "EvreNia Data File (*.xmlu)|*.xmlu|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_Pore"

                With sfd
                    .Title = "Export Pore Pressure Profiles"
                    .AddExtension = True
                    .DefaultExt = "xmlu"
                    .Filter = "EvreNia Data File (*.xmlu)|*.xmlu|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_Load_Excv"

                With sfd
                    .Title = "Export Load and Excavation Data"
                    .AddExtension = True
                    .DefaultExt = "xmlu"
                    .Filter = "EvreNia Data File (*.xmlu)|*.xmlu|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_Pile_Group"

                With sfd
                    .Title = "Export Pile Data"
                    .AddExtension = True
                    .DefaultExt = "xmlu"
                    .Filter = "EvreNia Data File (*.xmlu)|*.xmlu|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_Functions"

                With sfd
                    .Title = "Export t-z/q-z Functions"
                    .AddExtension = True
                    .DefaultExt = "xmlu"
                    .Filter = "EvreNia Data File (*.xmlu)|*.xmlu|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_CPT"

                With sfd
                    .Title = "Export SPT, CPT/CPTu Data to file"
                    .AddExtension = True
                    .DefaultExt = "txt"
                    .Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_All_Results"

                With sfd
                    .Title = "Export Results to Excel"
                    .AddExtension = True
                    .DefaultExt = "xls"
                    .Filter = "Excel files (*.xls)|*.xls|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_Results"

                With sfd
                    .Title = "Export Results to Text"
                    .AddExtension = True
                    .DefaultExt = "txt"
                    .Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_Chart"

                With sfd
                    .Title = "Export Chart to Image File"
                    .AddExtension = True
                    .DefaultExt = "bmp"
                    .Filter = "Bitmap Image files (*.bmp)|*.bmp|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

            Case "Export_Site_Plan"

                With sfd
                    .Title = "Export Site Plan to Image File"
                    .AddExtension = True
                    .DefaultExt = "bmp"
                    .Filter = "Bitmap Image files (*.bmp)|*.bmp|All files (*.*)|*.*"
                    .FilterIndex = 1
                End With

        End Select

        ' As in Get_Open_File_Name, any result other than OK returns "" and the actual result goes
        ' back through Response.
        Response = sfd.ShowDialog()

        If Response = System.Windows.Forms.DialogResult.OK Then
            FilePath = sfd.FileName
        Else
            FilePath = ""
        End If

        Get_Save_File_Name = FilePath

    End Function

    ''' <summary>
    ''' Only Folderflag 1000 performs a copy; any other value skips the Select, writes no log entry,
    ''' and returns "". A successful copy returns Destination, and a failed one logs the details and
    ''' returns "".
    ''' </summary>
    Public Function Make_File_Copy(ByVal Source As String, ByVal Destination As String, ByVal Folderflag As Integer) As String

        Make_File_Copy = ""

        Try
            Select Case Folderflag
                Case 1000 'Make File Copy

                    ' The third argument True overwrites an existing Destination instead of
                    ' raising an error.
                    My.Computer.FileSystem.CopyFile(Source, Destination, True)
                    Make_File_Copy = Destination

                    'appLog entries
                    AppLog.Add("Success in clsFile_Action.Make_File_Copy()...")
                    AppLog.Add("..." & CStr(Now))
                    AppLog.Add("...Source: " & Source)
                    AppLog.Add("...Destination: " & Destination)
                    AppLog.Add("...Folderflag: " & Folderflag.ToString)

            End Select

        Catch ex As Exception
            'appLog entries
            AppLog.Add("Error in clsFile_Action.Make_File_Copy()...")
            AppLog.Add("..." & CStr(Now))
            AppLog.Add("...Source: " & Source)
            AppLog.Add("...Destination: " & Destination)
            AppLog.Add("...Folderflag: " & Folderflag.ToString)
            AppLog.Add("...ex.Message: " & ex.Message)
            Make_File_Copy = ""
        End Try

    End Function

    Public Function Check_If_Folder_Exist(ByVal Folderpath As String) As Boolean

        ' Len of Nothing is 0, so a Nothing or empty path returns False without building a
        ' DirectoryInfo; a path that makes the constructor throw is caught and also gives False.
        If Len(Folderpath) > 0 Then
            Try
                Dim di As New IO.DirectoryInfo(Folderpath)
                Check_If_Folder_Exist = di.Exists
            Catch
                Check_If_Folder_Exist = False
                'DO NOT ADD CODE HERE
            End Try
        Else
            Check_If_Folder_Exist = False
        End If

        Return Check_If_Folder_Exist

    End Function

    Public Function Check_If_File_Exsist(ByVal Filepath As String) As Boolean

        'appLog entries
        AppLog.Add("...Check_If_File_Exsist()")
        AppLog.Add("...Filepath: " & Filepath)

        ' This follows the same guard-then-construct pattern as Check_If_Folder_Exist, but it also
        ' logs the path before the check and the result after it.
        If Len(Filepath) > 0 Then
            Try
                Dim di As New IO.FileInfo(Filepath)
                Check_If_File_Exsist = di.Exists
            Catch
                Check_If_File_Exsist = False
                'DO NOT ADD CODE HERE
            End Try
        Else
            Check_If_File_Exsist = False
        End If

        'appLog entries
        AppLog.Add("...Exist: " & Check_If_File_Exsist.ToString)

        Return Check_If_File_Exsist

    End Function

    Public Function Extract_FileName(ByVal Filepath As String) As String

        ' FileInfo.Name gives the last path segment with its extension, e.g. "Jobs\A.Unipile5"
        ' yields "A.Unipile5"; an empty path, or one the constructor rejects, yields "Untitled".
        If Len(Filepath) > 0 Then
            Try
                Dim di As New IO.FileInfo(Filepath)
                Extract_FileName = di.Name
            Catch
                Extract_FileName = "Untitled"
                'DO NOT ADD CODE HERE
            End Try
        Else
            Extract_FileName = "Untitled"
        End If

        Return Extract_FileName

    End Function

End Class
