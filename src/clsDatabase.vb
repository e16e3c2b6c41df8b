Imports System.Data.OleDb

Friend Class clsDatabase

    Private Structure strDatabaseInfo
        Public App_Name As String
        Public DB_Name As String
        Public DB_Version As String
    End Structure

    Private DatabaseInfo As strDatabaseInfo

    Private Const cstApp_Name As Integer = 1
    Private Const cstDB_Name As Integer = 2
    Private Const cstDB_Version As Integer = 3

    ''' <summary>
    ''' Returns the app-data path even when the copy below fails. A failed copy is only marked by
    ''' MyApp.Crash, so callers must check that flag.
    ''' </summary>
    Friend Function Initialize_Database(ByVal DatabaseNo As Integer, ByVal AppDataFolder As String) As String

        Dim AppDataFilePath As String = ""
        Dim SourceDB As String
        Dim AppDataDB As String
        Dim FinalPath As String = ""
        Dim DB_File_Name As String
        Dim CopyFlag As Boolean

        AppLog.Add("")
        AppLog.Add("Initialize_Database(" & xDeclare.DB_Name(DatabaseNo) & ")...")

        DB_File_Name = xDeclare.DB_File_Name(DatabaseNo)

        SourceDB = MyApp.Data_Files_Root & "\" & DB_File_Name

        AppDataDB = My.Computer.FileSystem.CombinePath(AppDataFolder, DB_File_Name)

        CopyFlag = False
        'If database DNE in app data folder: Copy from source
        If My.Computer.FileSystem.FileExists(AppDataDB) = False Then
            CopyFlag = True
        Else ' Database exists in app data folder
            'Does the database have correct versions and structures
            Dim Version As Double
            ' Validate_Database returns zero when the info rows could not be read and a negative
            ' version when a check fails. Both cases replace the file with the source copy.
            Version = Validate_Database(DatabaseNo, AppDataDB)
            If Version <= 0 Then
                CopyFlag = True
            End If
        End If

        'Some databases will be force-copied to the application data folder every time 
        'the project initializes.  This function is under beta test and is only actively
        'used for varaible_type_constant and Units databases-which contain st5ndard 
        'enumerations that are not suitable to be stored in a program
        'constant variable.  
        If DB_Reset_File(DatabaseNo) = True Then
            AppLog.Add("...DB_Reset_File() = TRUE: Force Database Copy")
            CopyFlag = True
        End If

        If CopyFlag = True Then
            Try
                'AppLog entries
                AppLog.Add("...Copy source database to application data folder")
                AppLog.Add("...Source: " & SourceDB)
                AppLog.Add("...Target: " & AppDataDB)
                ' The third argument lets a stale or force-reset copy overwrite the existing
                ' target.
                My.Computer.FileSystem.CopyFile(SourceDB, AppDataDB, True)
            Catch ex As Exception
                MyApp.Crash = True
                'AppLog entries
                AppLog.Add("...Exception: " & ex.Message)
                AppLog.Add("=================================================")
                AppLog.Add("   CRITICAL ERROR.  APPLICATION WILL TERMINATE")
                AppLog.Add("=================================================")
            End Try
        End If

        ' Raised whenever database 0 was selected for copying, whether it was missing, invalid or
        ' force-reset, and regardless of whether the copy succeeded.
        If DatabaseNo = 0 And CopyFlag = True Then
            MyApp.Copy_Help_File_Marker = True
        End If

        'Return database path in application data folder
        FinalPath = AppDataDB

        Return FinalPath

    End Function

    ''' <summary>
    ''' Checks the stored application name, database name and version against this build's expected
    ''' values. Example: a stored version 3 inside the allowed range returns 3, outside it returns
    ''' -3.
    ''' </summary>
    Public Function Validate_Database(ByVal DatabaseID As Integer, ByVal DatabasePath As String) As Integer

        'appLog entries
        AppLog.Add("...Validate_Database()...")
        AppLog.Add("...DatabasePath: " & DatabasePath)

        Dim DBFlag As Boolean = True

        'Get the strDatabaseInfo structure
        Get_Database_Info_Structure(DatabasePath)

        'Open Database from path
        'Table tData_String; fVarID 1 - 3 data
        'Name
        'Version
        'App

        'FROM v.012 to v. 013: Application Storage change from individual undo and settings table to
        'conosidation of all settings and function storage to tData_String.  Functions, while stored as
        'strings were convert to discrete fields (separate fuction components) and stored as values in
        'tData_Double.
        'SOIL layer input was then changed from individual fields in tData_Soil to application storage
        'in tData_String as combined variables for each layer.
        'As a result, is was a simple matter to reset all version "0.012" databases to "1" so they will
        'load.

        If DatabaseID = 2 Then
            ' Only database 2 maps these stored versions to 1, and this happens before the range
            ' check.
            Select Case DatabaseInfo.DB_Version
                Case "0.018", "0.019", "0.020", "0.02", "0.021", "0.022"
                    'Premature release of program files; Version 013 should have = 1
                    DatabaseInfo.DB_Version = "1"
            End Select
        End If

        ' Older application names are renamed before the comparison with DB_App_Name, so their
        ' files still pass validation.
        If DatabaseInfo.App_Name = "UniSettle 4" Then DatabaseInfo.App_Name = "UniSettle 4.0"
        If DatabaseInfo.App_Name = "UniSoil 1" Then DatabaseInfo.App_Name = "UniSettle 4.0"
        If DatabaseInfo.App_Name = "UniSoil 1.0" Then DatabaseInfo.App_Name = "UniSettle 4.0"

        'Validate
        If DatabaseInfo.App_Name <> DB_App_Name Then DBFlag = False
        If DatabaseInfo.DB_Name <> DB_Name(DatabaseID) Then DBFlag = False
        ' CInt needs DB_Version to be numeric text, so non-numeric text is read as version "0".
        If Not IsNumeric(DatabaseInfo.DB_Version) Then DatabaseInfo.DB_Version = "0"
        If CInt(DatabaseInfo.DB_Version) < DB_Min_Version(DatabaseID) Then DBFlag = False
        If CInt(DatabaseInfo.DB_Version) > DB_Max_Version(DatabaseID) Then DBFlag = False

        'Return Database Version (Positive = valid version; negative = invalid version; zero = error)
        Dim DatabaseVersion As Integer
        If DBFlag = True Then
            DatabaseVersion = CInt(DatabaseInfo.DB_Version)
        Else
            ' -1 * 0 is still 0, so a missing version always reads as an error rather than as
            ' valid or invalid.
            DatabaseVersion = -1 * CInt(DatabaseInfo.DB_Version)
        End If

        'appLog entries
        AppLog.Add("...Version: " & DatabaseVersion.ToString)

        Validate_Database = DatabaseVersion

    End Function

    ''' <summary>
    ''' Overwrites all three fields of the shared DatabaseInfo on every call, and Validate_Database
    ''' reads them straight after.
    ''' </summary>
    Private Sub Get_Database_Info_Structure(ByVal DatabasePath As String)

        Dim Array_List As New ArrayList
        Dim Count As Integer
        Dim Query As String

        'Database Structure 
        'Column 1
        '   Row 1: 3 (Number of Columns)
        '   Row2-4: Values

        Query = "SELECT *"
        Query = Query & " FROM tData_String"
        Query = Query & " WHERE fVarID <= 3"
        Query = Query & " ORDER BY fVarID"

        Count = Load_ACCESS_Table_To_Array(DatabasePath, Query, Array_List)

        'Extract database info
        If Count >= 18 Then
            ' Item 0 holds the column count and each row follows flattened in column order. So
            ' with six columns, items 6, 12 and 18 are the last field of the rows for fVarID 1, 2
            ' and 3.
            DatabaseInfo.App_Name = Array_List.Item(6)
            DatabaseInfo.DB_Name = Array_List.Item(12)
            DatabaseInfo.DB_Version = Array_List.Item(18)

        Else
            ' A read failure returns -1 and lands here. Version "0" then makes validation return
            ' 0, which forces a fresh copy.
            DatabaseInfo.App_Name = "Not found"
            DatabaseInfo.DB_Name = "Not found"
            DatabaseInfo.DB_Version = "0"
        End If

    End Sub

#Region " Database Connection "

    Friend Function Test_Database_Connection(ByVal DatabaseName As String) As Boolean

        AppLog.Add("Test_Database_Connection(): " & DatabaseName & "...")

        Dim ConnectionString As String = ""
        Dim DatabaseType As String = Get_Database_Type(DatabaseName, ConnectionString)

        Try
            Dim myConnection As OleDbConnection

            Select Case DatabaseType
                Case "ACCESS"
                    myConnection = New System.Data.OleDb.OleDbConnection(ConnectionString)
                    myConnection.Open()
                    myConnection.Close()
                Case "INVALID"
                    Throw New Exception("Unknown database format.")
            End Select

            Return True

        Catch ex As Exception

            AppLog.Add("Error in Test_Database_Connection(): " & DatabaseName)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Every extension, including .data and .unipile5, is opened as an Access file through the Jet
    ''' 4.0 provider, which is available only to 32-bit processes. The returned type is always
    ''' "ACCESS".
    ''' </summary>
    Private Function Get_Database_Type(ByVal DatabasePath As String, ByRef ConnectionString As String) As String

        Dim FileExtension As String = System.IO.Path.GetExtension(DatabasePath)
        Dim DatabaseType As String

        Select Case UCase(FileExtension)
            Case ".MDB"
                DatabaseType = "ACCESS"
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;"
                ConnectionString += "Persist Security Info=False;"
                ConnectionString += "Data Source=" & DatabasePath & ";"
            Case ".DATA", ".UNIPILE5"
                DatabaseType = "ACCESS"
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;"
                ConnectionString += "Persist Security Info=False;"
                ConnectionString += "Data Source=" & DatabasePath & ";"
            Case Else
                DatabaseType = "ACCESS"
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;"
                ConnectionString += "Persist Security Info=False;"
                ConnectionString += "Data Source=" & DatabasePath & ";"
        End Select

        Get_Database_Type = DatabaseType

    End Function

    ''' <summary>
    ''' Appends to the caller's list without clearing it. Item 0 becomes the column count, then each
    ''' row's values follow in column order. The result is the list's total count, or -1 on any
    ''' error, and on error the list may already hold partial rows. Example: 3 rows of 6 columns
    ''' into an empty list returns 1 + 18 = 19.
    ''' </summary>
    Friend Function Load_ACCESS_Table_To_Array(ByVal DatabasePath As String, ByRef Query As String, ByRef Array_List As ArrayList) As Integer

        Dim ConnectionString As String = ""
        Dim DatabaseType As String = Get_Database_Type(DatabasePath, ConnectionString)
        Dim ColumnCount As Integer
        Dim objDR As OleDbDataReader = Nothing
        Dim objDataCommand As OleDbCommand
        Dim myConnection1 As OleDb.OleDbConnection = Nothing
        Dim MyValues() As Object

        Try
            If DatabaseType <> "ACCESS" Then
                Throw New Exception("File extension not recognized.")
            End If

            myConnection1 = New OleDb.OleDbConnection(ConnectionString)

            myConnection1.Open()

            objDataCommand = myConnection1.CreateCommand

            objDataCommand.CommandType = CommandType.Text
            objDataCommand.CommandText = Query

            objDR = objDataCommand.ExecuteReader

            ColumnCount = objDR.FieldCount

            Array_List.Add(ColumnCount)

            Do While objDR.Read

                ReDim MyValues(ColumnCount)
                objDR.GetValues(MyValues)

                For iCon = 0 To ColumnCount - 1
                    Array_List.Add(objDR.GetValue(iCon))
                Next

            Loop

            objDR.Close()
            myConnection1.Close()

            Load_ACCESS_Table_To_Array = Array_List.Count

        Catch ex As Exception

            AppLog.Add("...Error in Load_ACCESS_Table_To_Array()")
            AppLog.Add("...Exception: " & ex.Message)

            If objDR IsNot Nothing Then objDR.Close()
            If myConnection1 IsNot Nothing Then myConnection1.Close()

            Load_ACCESS_Table_To_Array = -1

        End Try

    End Function

#End Region

End Class
