Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class clsUser_Data

#Region "DataInfo Structure - Collection for Data retrieved from Dataset"
    ''' <summary>
    ''' One entry per dataset row, filled from index 1. Count is only used in Data(0), where it
    ''' holds the number of filled entries, or -1 after an error.
    ''' </summary>
    Friend Structure DataInfo
        Dim Count As Integer
        Dim VarID As Integer
        Dim Name As String
        Dim GroupID As Integer
        Dim ArrayID As Integer
        Dim Value As Object
    End Structure
#End Region
    ''' <summary>
    ''' Resized to 0..500 by the Get_All_* functions, so at most 500 rows fit. A 501st row raises an
    ''' error and the count becomes -1.
    ''' </summary>
    Friend Data() As DataInfo   'Collection of data from dataset - used to for validation of inputs

    'DATASET DECLARATIONS
    Private cb As OleDb.OleDbCommandBuilder     'allows for direct updating of Database
    Private ds As New DataSet("User_Data")      'name of dataset
    Private nTable As Integer                   'number of tables in dataset
    Private da() As OleDb.OleDbDataAdapter      'collection of dataadapters
    Private Table_Name() As String              'collection of table names
    ''' <summary>
    ''' Holds the highest fID in use per table, not the next free one. Callers increment it before
    ''' use. For example, if the largest fID is 41, the next new row gets 42.
    ''' </summary>
    Private Table_NextID() As Integer           'collection of next available ID IDs

    ''' <summary>
    ''' Loads all five tables, brings the tree and some variables up to date for older files, and
    ''' rebuilds TreeInfo. Returns False and sets MyApp.Crash if the database cannot be read.
    ''' </summary>
    Friend Function Initialize_Dataset(ByVal DatabasePath As String) As Boolean
        cAdmin.AppLog.Add("...Initialize_Dataset(" + ds.DataSetName + ")...")
        cAdmin.AppLog.Add("......" + DatabasePath)

        Initialize_Dataset = True
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim dt As DataTable

        nTable = 5  'defined here rather than on form level declarations

        ' Arrays here are used from index 1. Index 0 of Table_Name, da and Table_NextID is never
        ' filled.
        ReDim Table_Name(nTable)
        Table_Name(1) = "tData_Int32"
        Table_Name(2) = "tData_Double"
        Table_Name(3) = "tData_String"
        Table_Name(4) = "tData_Memo"
        Table_Name(5) = "tTree"

        'configure connection string
        Dim ConnectionString As String = ""
        ' The Jet 4.0 provider only runs in a 32-bit process.
        ConnectionString = (ConnectionString & "Provider=Microsoft.Jet.OLEDB.4.0;")
        ConnectionString = (ConnectionString & "Persist Security Info=False;")
        ConnectionString = (ConnectionString & "Data Source=" + DatabasePath + ";")
        ' The connection is never opened here. Fill, and later Update, open a closed connection
        ' and close it again themselves.
        Dim Connection As New OleDbConnection(ConnectionString)
        '------------------------------------------------------
        Try
            ReDim da(nTable)
            Dim SQL As String = ""
            For i = 1 To nTable

                'SET SQL TEXT
                SQL = ""
                SQL = SQL & "SELECT *"
                SQL = SQL + " FROM " + Table_Name(i)
                ' Ordering by fID fixes the order of tTree rows, and so the order of TreeInfo
                ' entries built below.
                SQL = SQL & " ORDER BY fID"

                da(i) = New OleDbDataAdapter
                da(i).SelectCommand = New OleDbCommand(SQL, Connection)  'and specify the select command for the data adapter
                ' AddWithKey loads each table's primary key. The command builder needs it to
                ' generate UPDATE and DELETE commands.
                da(i).MissingSchemaAction = MissingSchemaAction.AddWithKey
                da(i).Fill(ds, Table_Name(i))     'fill dataset with records from the daatabase
                ' The builder attaches itself to da(i), so that adapter can write changes on
                ' Update. cb only keeps a reference to the last builder created.
                cb = New OleDbCommandBuilder(da(i)) 'initialize command builder object for direct updating to Database
            Next

            'GET NEXT AVAILABLE PRIMARY KEY FOR TABLES WITH PRIMARY KEYS SET TO AUTO INCREMENT
            ReDim Table_NextID(nTable)
            Dim iID As Object
            For i = 1 To nTable
                dt = ds.Tables(Table_Name(i))
                ' Max returns DBNull on an empty table. The entry then stays 0, and the first
                ' added row gets fID 1.
                iID = dt.Compute("Max(fID)", "")
                If Not IsDBNull(iID) Then
                    Table_NextID(i) = CType(iID, Integer)
                End If
            Next

        Catch ex As Exception
            MyApp.Crash = True  'application will end after the log is written
            cAdmin.AppLog.Add("")
            cAdmin.AppLog.Add("=================================================")
            cAdmin.AppLog.Add("...Error in Initialize_Dataset()...")
            cAdmin.AppLog.Add("...Dataset: " + ds.DataSetName)
            cAdmin.AppLog.Add("...DatabasePath: " + DatabasePath)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            cAdmin.AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            cAdmin.AppLog.Add("=================================================")
            Initialize_Dataset = False
        Finally

        End Try

        'END INITIALIZE IF DATABASE CONNECTION FAILED
        If Not Initialize_Dataset = True Then
            ' On failure nothing below runs, and TreeInfo keeps its previous contents.
            Exit Function
        End If

        'INITIALIZE TREEINFO ARRAY
        Dim nTree As Integer = ds.Tables("tTree").Rows.Count + 2
        ReDim TreeInfo(nTree)
        TreeInfo(0).Count = nTree

        'TAKE CARE OF REDUNDANCIES DUE TO MODS
        Dim ddb As Integer = cVariables.Get_Base_Variable(5, 1, 0, 1)

        'UPDATE CURRENT TREEINFO ARRAY
        dt = ds.Tables("tTree")
        ' TreeInfo IDs are renumbered 1..n in fID order. Update_tTree_Dataset_Table later writes
        ' them back as fID.
        nTree = 0
        Dim dr As DataRow
        For Each dr In dt.Rows
            nTree += 1
            TreeInfo(nTree).ID = nTree
            TreeInfo(nTree).Name = CType(dr("fName"), String)
            TreeInfo(nTree).Text = CType(dr("fText"), String)
            TreeInfo(nTree).Level = CType(dr("fLevel"), Integer)
            TreeInfo(nTree).GroupID = CType(dr("fGroupID"), Integer)
            TreeInfo(nTree).Mode = CType(dr("fMode"), String)
            TreeInfo(nTree).Expand = CType(dr("fExpand"), Boolean)
            TreeInfo(nTree).Disable = CType(dr("fDisable"), Boolean)
            TreeInfo(nTree).ImageID = CType(dr("fImageID"), Integer)
            TreeInfo(nTree).Edit = CType(dr("fEdit"), Boolean)

            If ddb > 0 Then

                If ddb < 50009 Then
                    'ADDED 1109c Modification - need to update CPT tree contents
                    'src.Name = "Pile_Groups" --> not an entry; delete entry
                    If TreeInfo(nTree).Name = "Pile_Groups" Then
                        ' Decrementing nTree lets the next row overwrite this slot, which drops
                        ' the row from TreeInfo. The checks that follow then look at the previous
                        ' entry.
                        nTree -= 1
                    End If
                    'grp.ID = 401 (CPT Cone Description) --> not an entry; delete entry
                    If TreeInfo(nTree).GroupID = 401 Then
                        nTree -= 1
                    End If
                    'grp.ID = 402 (CPT Depth Points) --> dlk.Text = "Depth Points" (sqintness)
                    If TreeInfo(nTree).GroupID = 402 Then
                        TreeInfo(nTree).Text = "Depth Points"
                    End If
                    'grp.ID = 160 (Holes) --> src.Name = "Pile"
                    If TreeInfo(nTree).GroupID = 160 Then
                        TreeInfo(nTree).Name = "Pile"
                    End If
                End If

                If ddb < 50011 Then
                    'grp.ID = 190 (CPT/SPT Data, SPT Data) --> dlk.Text = "SPT, CPT/CPTu Data"
                    If TreeInfo(nTree).GroupID = 190 Then
                        TreeInfo(nTree).Text = "SPT, CPT/CPTu Data"
                    End If
                End If

                If ddb < 50016 Then
                    'grp.ID = 200 (Pile Tree Data, 201 (Pile Information) --> Delete - these groups are not used
                    'grp.ID = 110 (Project Controller Data) --> dlk.Text = "Settings"
                    If TreeInfo(nTree).GroupID = 110 Then
                        TreeInfo(nTree).Text = "Settings"
                    End If
                    If TreeInfo(nTree).GroupID = 200 Then
                        nTree -= 1
                    End If
                    If TreeInfo(nTree).GroupID = 201 Then
                        nTree -= 1
                    End If
                End If
            End If
        Next dr
        ' Recorded again because the migration can drop entries.
        TreeInfo(0).Count = nTree

        'ADDED 1208a Updates
        If ddb > 0 And ddb < 50018 Then
            'fix Marker System Parameters.  Set to Static if system is using previous Alpha or Beta marker.
            Dim sMarker As String
            ' These updates run after the tree is built and change values in the dataset only.
            ' They reach the file on the next save.
            sMarker = cVariables.Get_Base_Variable(133, 110, 0, 1)
            If sMarker = "Beta" Or sMarker = "Alpha" Then
                sMarker = "Static"
                cVariables.Set_Base_Variable("Static", 133, 110, 0, 1)
            End If

            cVariables.Set_Base_Variable("Disregard", 841, 110, 0, 1)   'add new System Correlation from V1208b

        End If

        ' Only reached when loading succeeded.
        Return True

    End Function

    ''' <summary>
    ''' Writes every pending change in all five tables to the database. Save_Marker is cleared only
    ''' if every table updated without error.
    ''' </summary>
    Friend Function Update_Disconnected_Dataset() As Boolean
        'prpgormaticcaly iterate through the datasets and updates each one in the disconnected
        'dataset (The tables) to the database!

        cAdmin.AppLog.Add("...Update_Disconnected_Dataset(" + ds.DataSetName + ")")
        Update_Disconnected_Dataset = True

        Dim TableName As String = ""
        Try

            ' tTree is rebuilt from TreeInfo first, so its current state is included in the loop
            ' below.
            Update_tTree_Dataset_Table() '--updates a expand/collapse node in the database.

            Dim i As Integer
            For i = 1 To nTable
                ' Keeps the form responsive between table updates.
                System.Windows.Forms.Application.DoEvents()
                ' Kept outside the Update call so the log names the table that failed.
                TableName = Table_Name(i)
                da(i).Update(ds, Table_Name(i))
            Next
            Save_Marker = False

        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in Update_Disconnected_Dataset()...")
            cAdmin.AppLog.Add("...DataSetName: " + ds.DataSetName)
            cAdmin.AppLog.Add("...TableName: " + TableName)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            Update_Disconnected_Dataset = False
        End Try

    End Function

    ''' <summary>
    ''' Maps a variable's VarType to the table index and name used in Table_Name, 1 to 4. For any
    ''' other VarType it returns 0 and leaves TableName unchanged.
    ''' </summary>
    Private Function Get_TableID(ByVal VarID As Integer, ByRef TableName As String) As Integer

        Dim VarIndex As Integer = RevVarID(VarID)
        Select Case VariableInfo(VarIndex).VarType
            Case Is = 1 'Integer
                Get_TableID = 1
                TableName = "tData_Int32"
            Case Is = 2 'Double
                Get_TableID = 2
                TableName = "tData_Double"
            Case Is = 3 'String
                Get_TableID = 3
                TableName = "tData_String"
            Case Is = 4 'Memo
                Get_TableID = 4
                TableName = "tData_Memo"
        End Select

    End Function
    'ADD_DATA_TO_TABLES
    'Add_Data_To_tData_Memo
    Friend Function Add_Data_To_tData_Memo(ByVal Value As String, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean

        'Purpose:
        '   Adds a particular data string to the 'tData_Memo' table in the 'UniPile3.udb' 
        '   database and updates the Data Record. 
        'Inputs:
        '   fValue = value of point
        '   fVarID = variable identifier
        '   fGroupID = returned ID is field data stored in 'Pile One' group
        '   fArrayID = is field data a particular value of an array (e.g. eta, N, alpha)?

        'update disconnected databases
        Add_Data_To_tData_Memo = True
        ' Both markers are set before the row is added, so they stay True even if adding fails.
        Save_Marker = True
        Result_Marker = True

        ' Unlike Set_Data_To_tData, this always appends. An existing row with the same VarID,
        ' GroupID and ArrayID is kept, and later lookups read whichever row Select returns first.
        Try
            Dim eName As String     'specifies the field in the database to be queried
            Dim VarIndex As Integer = RevVarID(VarID)
            eName = VariableInfo(VarIndex).Name

            Dim nTable As Integer
            Dim tData As System.Data.DataRow
            nTable = 4
            ' The counter is advanced before the row is added. If adding fails, that fID is
            ' skipped.
            Table_NextID(nTable) += 1
            tData = ds.Tables(Table_Name(nTable)).NewRow
            tData("fID") = Table_NextID(nTable)
            tData("fVarID") = VarID     'this could be optimized as well by simply querying the database for fValue type
            tData("fGroupID") = GroupID     'can be modified if desired
            tData("fArrayID") = ArrayID 'can be modified if desired
            tData("fName") = eName
            tData("fValue") = Value
            ' Rows.Add only stages the row. It reaches the database on the next
            ' Update_Disconnected_Dataset.
            ds.Tables(Table_Name(nTable)).Rows.Add(tData)

        Catch ex As Exception
            cAdmin.AppLog.Add("Error in Add_Data_To_tData_Memo()...")
            cAdmin.AppLog.Add("...fVarID: " + VarID.ToString)
            cAdmin.AppLog.Add("...fValue: " + Value.ToString)
            cAdmin.AppLog.Add("...fGroupID: " + GroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " + ArrayID.ToString)
            cAdmin.AppLog.Add("...Dataset: " + ds.DataSetName)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            Dim sMsg As String = "System error while attempting to update Dataset. "
            sMsg &= "Please send data file along with Application.Log to " & MyApp.eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & sMsg)
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Dataset Error")
            Add_Data_To_tData_Memo = False
        End Try

    End Function
    'Add_Data_To_tData_String
    Friend Function Add_Data_To_tData_String(ByVal Value As String, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean

        'Purpose:
        '   Adds a particular data string to the 'tData_String' table in the 'UniPile3.udb' 
        '   database and updates the Data Record. 
        'Inputs:
        '   fValue = value of point
        '   fVarID = variable identifier
        '   fGroupID = returned ID is field data stored in 'Pile One' group
        '   fArrayID = is field data a particular value of an array (e.g. eta, N, alpha)?

        'update disconnected databases
        Add_Data_To_tData_String = True
        Save_Marker = True
        Result_Marker = True

        ' Appends without checking for an existing row, as in Add_Data_To_tData_Memo.
        Try
            Dim eName As String     'specifies the field in the database to be queried
            Dim VarIndex As Integer = RevVarID(VarID)
            eName = VariableInfo(VarIndex).Name

            Dim nTable As Integer
            Dim tData As System.Data.DataRow
            nTable = 3
            Table_NextID(nTable) += 1
            tData = ds.Tables(Table_Name(nTable)).NewRow
            tData("fID") = Table_NextID(nTable)
            tData("fVarID") = VarID     'this could be optimized as well by simply querying the database for fValue type
            tData("fGroupID") = GroupID     'can be modified if desired
            tData("fArrayID") = ArrayID 'can be modified if desired
            tData("fName") = eName
            tData("fValue") = Value
            ds.Tables(Table_Name(nTable)).Rows.Add(tData)

        Catch ex As Exception
            cAdmin.AppLog.Add("Error in Add_Data_To_tData_String()...")
            cAdmin.AppLog.Add("...fVarID: " + VarID.ToString)
            cAdmin.AppLog.Add("...fValue: " + Value.ToString)
            cAdmin.AppLog.Add("...fGroupID: " + GroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " + ArrayID.ToString)
            cAdmin.AppLog.Add("...Dataset: " + ds.DataSetName)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            Dim sMsg As String = "System error while attempting to update Dataset. "
            sMsg &= "Please send data file along with Application.Log to " & MyApp.eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & sMsg)
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Dataset Error")
            Add_Data_To_tData_String = False
        End Try

    End Function
    'Add_Data_To_tData_Double
    Friend Function Add_Data_To_tData_Double(ByVal Value As Double, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean

        'Purpose:
        '   Adds a particular data value to the 'tData_Double' table in the 'UniPile3.udb' 
        '   database and updates the Data Record. 
        'Inputs:
        '   fValue = value of point
        '   fVarID = variable identifier
        '   fGroupID = returned ID is field data stored in 'Pile One' group
        '   fArrayID = is field data a particular value of an array (e.g. eta, N, alpha)?

        'update disconnected databases
        Add_Data_To_tData_Double = True
        Save_Marker = True
        Result_Marker = True

        ' Appends without checking for an existing row, as in Add_Data_To_tData_Memo.
        Try
            Dim eName As String     'specifies the field in the database to be queried
            Dim VarIndex As Integer = RevVarID(VarID)
            eName = VariableInfo(VarIndex).Name

            Dim nTable As Integer
            Dim tData As System.Data.DataRow
            nTable = 2
            Table_NextID(nTable) += 1
            tData = ds.Tables(Table_Name(nTable)).NewRow
            tData("fID") = Table_NextID(nTable)
            tData("fVarID") = VarID     'this could be optimized as well by simply querying the database for fValue type
            tData("fGroupID") = GroupID     'can be modified if desired
            tData("fArrayID") = ArrayID 'can be modified if desired
            tData("fName") = eName
            tData("fValue") = Value
            ds.Tables(Table_Name(nTable)).Rows.Add(tData)

        Catch ex As Exception
            cAdmin.AppLog.Add("Error in Add_Data_To_tData_Double()...")
            cAdmin.AppLog.Add("...fVarID: " + VarID.ToString)
            cAdmin.AppLog.Add("...fValue: " + Value.ToString)
            cAdmin.AppLog.Add("...fGroupID: " + GroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " + ArrayID.ToString)
            cAdmin.AppLog.Add("...Dataset: " + ds.DataSetName)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            Dim sMsg As String = "System error while attempting to update Dataset. "
            sMsg &= "Please send data file along with Application.Log to " & MyApp.eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & sMsg)
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Dataset Error")
            Add_Data_To_tData_Double = False
        End Try

    End Function

    ''' <summary>
    ''' Updates the first row matching VarID, GroupID and ArrayID, or adds one if none exists. The
    ''' table is chosen from the variable's VarType.
    ''' </summary>
    Friend Function Set_Data_To_tData(ByVal Value As Object, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean

        'Purpose:
        '   Updates the Dataset directly
        'Inputs:
        '   fValue = value of point
        '   fVarID = variable identifier
        '   fGroupID = returned ID is field data stored in 'Pile One' group
        '   fArrayID = is field data a particular value of an array (e.g. eta, N, alpha)?

        'update disconnected databases
        Set_Data_To_tData = True
        Save_Marker = True
        Result_Marker = True

        Try
            Dim eName As String     'specifies the field in the database to be queried
            Dim VarIndex As Integer = RevVarID(VarID)
            Dim VarType As Integer = VariableInfo(VarIndex).VarType
            eName = VariableInfo(VarIndex).Name
            Dim TableName As String = ""
            Dim nTable As Integer = Get_TableID(VarID, TableName)
            Select Case VarType
                Case Is = 1
                    ' Integer variables are stored as Long. A value that cannot be converted goes
                    ' to the Catch block and returns False.
                    Value = CType(Value, Long)
                Case Is = 2
                    Value = CType(Value, Double)
                Case 3 To 4
                    Value = CType(Value, String)
                Case Else
                    ' Any other VarType leaves without writing. The function still returns True,
                    ' and both markers are already set.
                    Exit Function
            End Select

            Dim Query As String = ""
            ' Built only from Integer values, so no quoting or escaping is needed.
            Query &= "fVarID = " + VarID.ToString
            Query &= " AND fGroupID = " + GroupID.ToString
            Query &= " AND fArrayID = " + ArrayID.ToString
            Dim dr() As System.Data.DataRow = ds.Tables(Table_Name(nTable)).Select(Query)
            If dr.Count > 0 Then
                ' Only dr(0) is changed. Any further rows with the same keys keep their old
                ' values.
                dr(0).Item("fValue") = Value    'values are indexed by field name
                Exit Function
            End If

            Dim tData As System.Data.DataRow
            Table_NextID(nTable) += 1
            tData = ds.Tables(Table_Name(nTable)).NewRow
            tData("fID") = Table_NextID(nTable)            'this could be optimized as well by simply querying the database for fValue type
            tData("fVarID") = VarID     'this could be optimized as well by simply querying the database for fValue type
            tData("fGroupID") = GroupID     'can be modified if desired
            tData("fArrayID") = ArrayID 'can be modified if desired
            tData("fName") = eName
            tData("fValue") = Value
            ds.Tables(Table_Name(nTable)).Rows.Add(tData)
            Exit Function

        Catch ex As Exception
            cAdmin.AppLog.Add("Error in Set_Data_To_tData()...")
            cAdmin.AppLog.Add("...fVarID: " + VarID.ToString)
            cAdmin.AppLog.Add("...fValue: " + Value.ToString)
            cAdmin.AppLog.Add("...fGroupID: " + GroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " + ArrayID.ToString)
            cAdmin.AppLog.Add("...Dataset: " + ds.DataSetName)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            Dim sMsg As String = "System error while attempting to update Dataset. "
            sMsg &= "Please send data file along with Application.Log to " & MyApp.eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & sMsg)
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Dataset Error")
            Set_Data_To_tData = False
            Exit Function
        End Try

    End Function

    'GET_DATA_FOR_TABLES
    Friend Function Get_Data_From_tData(ByVal fVarID As Integer, ByVal fGroupID As Integer, ByVal fArrayID As Integer) As String

        Dim sReturn As Object
        Try
            Dim VarIndex As Integer = RevVarID(fVarID)
            Dim VarType As Integer = VariableInfo(VarIndex).VarType

            Dim TableName As String = ""
            Dim nTable As Integer = Get_TableID(fVarID, TableName)
            Dim Query As String = ""
            Query &= "fVarID = " + fVarID.ToString
            Query &= " AND fGroupID = " + fGroupID.ToString
            Query &= " AND fArrayID = " + fArrayID.ToString
            Dim dr() As System.Data.DataRow = ds.Tables(TableName).Select(Query)
            If dr.Count > 0 Then
                sReturn = dr(0).Item("fValue")  'values are indexed by field name
                ' Exit Try skips the fallback to the user default.
                Exit Try
            End If
            ' The default is always read with GroupID 1 and ArrayID 0, whatever group was asked
            ' for.
            sReturn = cUser_Defaults.Get_Data_From_tData(fVarID, 1, 0)

            ' A GroupID of 0 or less gets the default without storing it.
            If Not fGroupID > 0 Then
                'Non User Value - do not add to Dataset
            Else
                ' Storing a default should not mark the project as unsaved, so Save_Marker is
                ' restored. Result_Marker stays set by Set_Data_To_tData.
                Dim bhold As Boolean = Save_Marker
                Set_Data_To_tData(sReturn, fVarID, fGroupID, fArrayID)
                Save_Marker = bhold
            End If

        Catch ex As Exception
            sReturn = "NULL"
            cAdmin.AppLog.Add("Error in Get_Data_From_tData()...")
            cAdmin.AppLog.Add("...fVarID: " + fVarID.ToString)
            cAdmin.AppLog.Add("...fGroupID: " + fGroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " + fArrayID.ToString)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
        End Try

        Return CType(sReturn, String)
        '-------------------------------------------

    End Function

    'UPDATE_TABLE
    'Direct Copy and Paste of one GroupID to another using Dataset.  Much Faster.
    Friend Function Copy_Paste_GroupID_Data(ByVal GroupID1 As Integer, ByVal GroupID2 As Integer) As Boolean

        'Purpose:
        '   Copy data from one group to another
        'Inputs:
        '   GroupID1: GroupID of original group
        '   GroupID2: GroupID of second (copy) group

        Dim Pass As Boolean = True

        Dim VarID As Integer = 0
        Dim Value As Object = 0
        Dim ArrayID As Integer = 0
        Dim dr() As System.Data.DataRow

        Try

            Dim nT As Integer
            For nT = 1 To 4
                Dim FieldName As String = Table_Name(nT)
                Dim Query As String = "" & "fGroupID = " & GroupID1
                ' Select returns a snapshot array. The rows that Set_Data_To_tData adds for
                ' GroupID2 do not join this loop.
                dr = ds.Tables(FieldName).Select(Query, "fVarID ASC")
                Dim dI As Integer
                For dI = 0 To dr.Count - 1
                    VarID = dr(dI).Item("fVarID")
                    ArrayID = dr(dI).Item("fArrayID")
                    Value = dr(dI).Item("fValue")
                    'write the value to the same variable of the second group
                    Dim bReturn As Boolean = Set_Data_To_tData(Value, VarID, GroupID2, ArrayID)
                    ' A failed value does not stop the copy. The remaining values are still
                    ' written, and Pass only reports that something failed.
                    If Not bReturn Then Pass = False
                Next
            Next nT

        Catch ex As Exception
            Pass = False    'set to false in case of error
            cAdmin.AppLog.Add("Error in Copy_Paste_GroupID_Data()...")
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
        End Try

        Return Pass

    End Function

    ''' <summary>
    ''' Fills Data(1..n) with every row of a group across the four data tables. Returns n, or -1 on
    ''' error. Data(0).Count holds the same number.
    ''' </summary>
    Friend Function Get_All_GroupID_Data(ByVal GroupID As Integer) As Integer

        'Purpose:
        '   Updates the Data() structure with all parameters currently stored in the 
        '   dataset for a partiular group number.  Done by varID index.
        'Inputs:
        '   GroupID = particular group identifier

        Get_All_GroupID_Data = 0
        ' Discards the previous contents of Data, even when the query then fails.
        ReDim Data(500)
        Dim i As Integer = 0
        Try

            Dim nT As Integer
            For nT = 1 To 4
                Dim FieldName As String = Table_Name(nT)
                Dim Query As String = "" & "fGroupID = " & GroupID
                ' Rows come table by table in the order Int32, Double, String, Memo. Within each
                ' table they are sorted by VarID, then ArrayID. GroupID is not filled in.
                Dim dr() As System.Data.DataRow = ds.Tables(FieldName).Select(Query, "fVarID ASC, fArrayID ASC")
                Dim d As Integer
                For d = 0 To dr.Count - 1
                    i += 1
                    Data(i).VarID = dr(d).Item("fVarID")
                    Data(i).Name = dr(d).Item("fName")
                    Data(i).ArrayID = dr(d).Item("fArrayID")
                    Data(i).Value = dr(d).Item("fValue")
                Next
            Next nT

        Catch ex As Exception
            i = -1
            cAdmin.AppLog.Add("Error in Get_All_GroupID_Data()...")
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
        Finally
            ' Runs on success and on error, so callers can always read Data(0).Count.
            Data(0).Count = i
            Get_All_GroupID_Data = i
        End Try

    End Function

    ''' <summary>
    ''' Fills Data(1..n) with all rows of one VarID in the named table, sorted by ArrayID. Returns
    ''' n, or -1 on error.
    ''' </summary>
    Friend Function Get_All_VarID_Data(ByVal VarID As Integer, ByVal TableName As String) As Integer

        'PURPOSE:
        '   Queries a datable for all entries matching a supplied VarID

        Dim Query As String
        Dim i As Integer = 0
        ReDim Data(500)
        Dim d As Integer
        Try
            Query = "" & "fVarID = " & VarID
            Dim dr() As System.Data.DataRow = ds.Tables(TableName).Select(Query, "fArrayID ASC")
            For d = 0 To dr.Count - 1
                i += 1
                Data(i).VarID = dr(d).Item("fVarID")
                Data(i).Name = dr(d).Item("fName")
                Data(i).GroupID = dr(d).Item("fGroupID")
                Data(i).ArrayID = dr(d).Item("fArrayID")
                Data(i).Value = dr(d).Item("fValue")
            Next
        Catch ex As Exception
            i = -1
            cAdmin.AppLog.Add("Error in Get_All_VarID_Data()...")
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
        Finally
            Data(0).Count = i
            Get_All_VarID_Data = i
        End Try


    End Function

    ''' <summary>
    ''' Replaces every tTree row with the current TreeInfo entries. The old rows are only marked for
    ''' deletion, so the next adapter Update deletes them and inserts the new ones.
    ''' </summary>
    Private Sub Update_tTree_Dataset_Table()
        'import the values of the TreeInfo array into the tTree dataset.

        Dim dR As DataRow
        Dim dT As DataTable
        Dim i As Integer

        Try

            dT = ds.Tables("tTree")
            Dim u As Integer = 0
            Dim DR_Array As New ArrayList

            For Each dR In dT.Rows
                ' Rows already marked Deleted are skipped, because calling Delete on them again
                ' raises an error.
                If Not (dR.RowState = DataRowState.Deleted) Then
                    DR_Array.Add(u)
                End If
                u += 1
            Next

            ' Deleting an Added row removes it from the collection and shifts the indexes after
            ' it. Working from the highest index down keeps the stored indexes valid.
            For u = DR_Array.Count - 1 To 0 Step -1
                i = CType(DR_Array(u), Integer)
                ds.Tables("tTree").Rows(i).Delete()
            Next

            ' TreeInfo is refreshed from the grid before it is copied, so current expand and
            ' collapse states are saved.
            frmTreeGrid.Update_TreeInfo_Array()
            'update the values of the dataset with values of TreeInfo
            For i = 1 To TreeInfo(0).Count
                dR = ds.Tables("tTree").NewRow
                ' fID is taken from TreeInfo, which numbered its entries 1..n on load.
                dR("fID") = TreeInfo(i).ID
                dR("fName") = TreeInfo(i).Name
                dR("fText") = TreeInfo(i).Text
                dR("fLevel") = TreeInfo(i).Level
                dR("fGroupID") = TreeInfo(i).GroupID
                dR("fMode") = TreeInfo(i).Mode
                dR("fExpand") = TreeInfo(i).Expand
                dR("fDisable") = TreeInfo(i).Disable
                dR("fImageID") = TreeInfo(i).ImageID
                dR("fEdit") = TreeInfo(i).Edit
                ds.Tables("tTree").Rows.Add(dR)
            Next i

        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in Update_tTree_Dataset_Table()...")
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            ds.Tables("tTree").RejectChanges()
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Marks every row of the group for deletion in the four data tables. tTree is not touched.
    ''' Added rows vanish at once. Loaded rows are removed from the database on the next save.
    ''' </summary>
    Friend Function Delete_Data_By_GroupID(ByVal GroupID As Integer) As Boolean

        'Purpose:
        '   Deletes all specified values by a particular GroupID.

        Delete_Data_By_GroupID = True
        Try
            For i = 1 To 4
                Dim Query As String = "" & "fGroupID = " & GroupID
                Dim dr() As System.Data.DataRow = ds.Tables(Table_Name(i)).Select(Query)
                For j = dr.Count - 1 To 0 Step -1
                    dr(j).Delete()
                Next j
            Next i
        Catch ex As Exception
            cAdmin.AppLog.Add("Error in Delete_Data_By_GroupID()...")
            cAdmin.AppLog.Add("...GroupID: " + GroupID.ToString)
            cAdmin.AppLog.Add("...Dataset: " + ds.DataSetName)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            Dim sMsg As String = "System error while attempting to delete data fron dataset.  Please try again. "
            sMsg &= "If problem persists, please send data file along with Application.Log to " & MyApp.eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & sMsg)
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Dataset Error")
            Delete_Data_By_GroupID = False
        End Try

    End Function

    ''' <summary>
    ''' Marks every row of the VarID for deletion in the named table only. They are removed from the
    ''' database on the next save.
    ''' </summary>
    Friend Function Delete_Data_By_VarID(ByVal VarID As Integer, ByVal TableName As String) As Boolean

        'Purpose:
        '   Deletes all specified values by a particular VarID.
        Delete_Data_By_VarID = True
        Try
            Dim Query As String = "" & "fVarID = " & VarID
            Dim dr() As System.Data.DataRow = ds.Tables(TableName).Select(Query)
            Dim i As Integer
            ' dr is a snapshot array, so deleting its rows does not shift the remaining entries.
            For i = dr.Count - 1 To 0 Step -1
                dr(i).Delete()
            Next i
        Catch ex As Exception
            cAdmin.AppLog.Add("Error in Delete_Data_By_VarID()...")
            cAdmin.AppLog.Add("...VarID: " + VarID.ToString)
            cAdmin.AppLog.Add("...Dataset: " + ds.DataSetName)
            cAdmin.AppLog.Add("...Exception: " + ex.Message)
            Dim sMsg As String = "System error while attempting to delete data fron dataset.  Please try again. "
            sMsg &= "If problem persists, please send data file along with Application.Log to " & MyApp.eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & sMsg)
            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Dataset Error")
            Delete_Data_By_VarID = False
        End Try

    End Function

End Class
