' Loads five tables from a Jet database into an in-memory DataSet, answers lookups against that
' copy, adds rows to it and writes the changes back when asked. Initialize_Dataset must run first:
' it creates one adapter and command builder per table and records each table's highest fID.
' Set_Data_To_tData takes new IDs from that record, and Update_Disconnected_Dataset saves edits
' through the same adapters. The Get_Results_* methods query tResults by group, position and
' calculation ID and line the rows up with the depth mesh in Coord_Z. They convert values to
' display units and leave them in the shared Results grid, with the row count in Results(0,0).
Imports System.Data.OleDb

Public Class clsUser_Results
    ''' <summary>Which layer text frmOutput puts on a layer break row.</summary>
    Friend Enum Result_Type_Marker
        Stress_Layer = 0
        Settlement_Layer = 1
        Resistance_Layer = 2
    End Enum

#Region " Declarations "

    ''' <summary>
    ''' Holds only the builder created for the last table. Each OleDbCommandBuilder attaches itself
    ''' to its own adapter when it is constructed, so the earlier adapters keep their generated
    ''' insert, update and delete commands after this field is overwritten.
    ''' </summary>
    Private cb As OleDbCommandBuilder
    ''' <summary>
    ''' The disconnected copy of all five tables. Every getter and setter in the class reads or
    ''' edits it, and nothing reaches the database until Update_Disconnected_Dataset runs.
    ''' </summary>
    Private ds As DataSet
    ''' <summary>
    ''' Set to 5 by Initialize_Dataset. Until that call it is 0, so the loop in
    ''' Update_Disconnected_Dataset runs zero times and reports success.
    ''' </summary>
    Private nTable As Integer
    ''' <summary>
    ''' One adapter per table, indexed 1 to nTable in the same order as Table_Name; index 0 is never
    ''' used.
    ''' </summary>
    Private da() As OleDbDataAdapter
    ''' <summary>
    ''' Database table names, which are also the DataTable names inside ds. Both the indexed lookups
    ''' and the string lookups used by the tResults methods depend on these exact names.
    ''' </summary>
    Private Table_Name() As String
    ''' <summary>
    ''' The highest fID issued so far for each table, indexed like Table_Name. Initialize_Dataset
    ''' seeds it from the data, and Set_Data_To_tData adds one before using it. A table whose
    ''' largest fID is 12 therefore gives its next new row fID 13.
    ''' </summary>
    Private Table_NextID() As Integer

#End Region

    ' Initializations ///////////////////////////////////////////////////////

    Sub New()

        ' The DataSet name appears in every log line this class writes. The DataSet holds no
        ' tables until Initialize_Dataset fills it.
        ds = New DataSet("User_Results")

    End Sub

    ''' <summary>
    ''' Loads every table into ds and prepares the adapters and fID counters that the rest of the
    ''' class depends on, so it must run before any other member touches the data. A failure
    ''' anywhere sets the global Crash flag and logs the error without rethrowing. Tables filled
    ''' before the failure remain in ds.
    ''' </summary>
    Friend Sub Initialize_Dataset(ByVal DatabasePath As String)
        AppLog.Add("...Initialize_Dataset(" & ds.DataSetName & ")...")
        AppLog.Add("......" & DatabasePath)

        ' Initialize the necessary variables
        nTable = 5
        ' ReDim allocates indices 0 to 5. The arrays are used from index 1, so the loop counter k
        ' below is the table number.
        ReDim Table_Name(nTable)

        Table_Name(1) = "tData_String"
        Table_Name(2) = "tCoordinates"
        Table_Name(3) = "tExcavations"
        Table_Name(4) = "tFootprint"
        Table_Name(5) = "tResults"

        ' Create the connection string
        Dim ConStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;"

        ' Persist Security Info=False keeps security-sensitive details out of the ConnectionString
        ' once the connection is open. DatabasePath is appended exactly as the caller passed it.
        ConStr = ConStr & "Persist Security Info=False;"
        ConStr = ConStr & "Data Source=" & DatabasePath & ";"

        ' Create the connection
        Dim DBCon As New OleDbConnection(ConStr)

        ' The connection is never opened explicitly. Fill opens a closed connection itself and
        ' closes it again afterwards, so each table is read in its own open-and-close cycle.
        Try

            ' Fill the dataset
            Dim SelectStr As String

            ReDim da(nTable)

            ' The same loop creates the adapter, loads the data and attaches the command builder
            ' for each table in turn. An exception on table k leaves tables k and later without
            ' adapters.
            For k As Integer = 1 To nTable

                SelectStr = ""
                ' Every table must have an fID column: it orders the rows here and feeds the
                ' Max(fID) counter below. The SELECT has no WHERE, so whole tables are loaded.
                SelectStr = SelectStr & "SELECT *"
                SelectStr = SelectStr & " FROM " & Table_Name(k)
                SelectStr = SelectStr & " ORDER BY fID"

                da(k) = New OleDbDataAdapter
                da(k).SelectCommand = New OleDbCommand(SelectStr, DBCon)

                ' AddWithKey copies the primary key and column constraints into each DataTable.
                ' Adding a row whose key already exists then throws instead of quietly creating a
                ' duplicate.
                da(k).MissingSchemaAction = MissingSchemaAction.AddWithKey

                ' Fill creates the DataTable under the database table name, which is the name
                ' every other member passes to ds.Tables.
                da(k).Fill(ds, Table_Name(k))

                'Returns a command, insert, update, and delete, for this dataset.
                cb = New OleDbCommandBuilder(da(k))

            Next

            ' Track last ID from database
            Dim dt As DataTable
            Dim tbl_last_id As Object

            ' ReDim zeroes every counter first. A table whose Max(fID) comes back as DBNull
            ' because it has no rows keeps 0, and its first new row gets fID 1.
            ReDim Table_NextID(nTable)

            For k As Integer = 1 To nTable
                dt = ds.Tables(Table_Name(k))
                ' The aggregate runs over the rows just loaded, which is every row in the database
                ' table because the SELECT has no filter.
                tbl_last_id = dt.Compute("Max(fID)", "")
                If Not IsDBNull(tbl_last_id) Then
                    Table_NextID(k) = CInt(tbl_last_id)
                End If
            Next

        Catch ex As Exception
            ' Crash is a flag defined outside this class. The exception is swallowed here, so
            ' callers have to check that flag rather than wait for an error.
            Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Error in Initialize_Dataset()...")
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...DatabasePath: " & DatabasePath)
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Writes pending row changes back through each table's adapter in table order 1 to 5 and
    ''' returns False at the first failure. Tables after the failing one are not attempted. Tables
    ''' saved before the failure keep their saved state, because each Update call accepts the
    ''' changes it wrote.
    ''' </summary>
    Friend Function Update_Disconnected_Dataset() As Boolean
        AppLog.Add("...Update_Disconnected_Dataset(" & ds.DataSetName & ")")

        ' The result defaults to True, and only the Catch changes it.
        Update_Disconnected_Dataset = True
        Dim TableName As String = ""

        Try

            ' The adapters here are the ones built by Initialize_Dataset. Their command builders
            ' turn added rows into inserts and edited rows into updates, matching rows by key.
            For k As Integer = 1 To nTable
                ' The name is copied before the Update call so the Catch can log which table
                ' failed.
                TableName = Table_Name(k)
                da(k).Update(ds, Table_Name(k))
            Next

        Catch ex As Exception
            AppLog.Add("...Error in Update_Disconnected_Dataset()...")
            AppLog.Add("...DataSetName: " & ds.DataSetName)
            AppLog.Add("...TableName: " & TableName)
            AppLog.Add("...Exception: " & ex.Message)

            Update_Disconnected_Dataset = False

        Finally

        End Try

        ' The beep sounds whether the update succeeded or not.
        Beep()

    End Function

#Region " tData_String "

    ''' <summary>
    ''' Returns the stored value for one variable, group and array slot as text. When no row
    ''' matches, the variable's default from VariableInfo is returned instead. When the lookup
    ''' throws, the method logs the error and returns the text NULL.
    ''' </summary>
    Friend Function Get_Data_From_tData(ByVal fVarID As Integer, ByVal fGroupID As Integer, ByVal fArrayID As Integer) As String
        Dim res As Object

        Try

            ' RevVarID maps the external variable number to its position in VariableInfo. The
            ' default value and the type are both read through that position.
            Dim VarID As Integer = RevVarID(fVarID)
            Dim VarType As Integer = VariableInfo(VarID).VarType

            ' Find the relation with the CalculationInfo table <- this tells you the table in which this variables resides.
            Dim TableName As String = ""
            ' Get_TableID sets a table name only for VarType 3, which maps to tData_String. For
            ' any other type TableName keeps its empty start value.
            Dim TableID As Integer = Me.Get_TableID(fVarID, TableName)

            ' Requery
            Dim SelectStr As String = ""
            ' Integers are concatenated into DataTable filter syntax. For example, 12, 3 and 0
            ' produce "fVarID = 12 AND fGroupID = 3 AND fArrayID = 0".
            SelectStr &= "fVarID = " & fVarID.ToString
            SelectStr &= " AND fGroupID = " & fGroupID.ToString
            SelectStr &= " AND fArrayID = " & fArrayID.ToString

            ' The filter runs against the in-memory table only, so it also sees rows that
            ' Set_Data_To_tData added since the last save.
            Dim tRows() As DataRow = ds.Tables(TableName).Select(SelectStr)

            If tRows.Count > 0 Then
                ' Only the first matching row is read. Any duplicate rows for the same key triple
                ' are ignored.
                res = tRows(0)("fValue")
            Else
                res = VariableInfo(VarID).DefValue
            End If

        Catch ex As Exception

            res = "NULL"
            AppLog.Add("Error in Get_Data_From_tData()...")
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...fVarID: " & fVarID.ToString)
            AppLog.Add("...fGroupID: " & fGroupID.ToString)
            AppLog.Add("...fArrayID: " & fArrayID.ToString)
            AppLog.Add("...Exception: " & ex.Message)

        Finally

            '// Dispose of anything necessary

        End Try

        ' Stored values and defaults alike are converted to a string here, so callers receive text
        ' whatever the variable's type.
        Return CStr(res)

    End Function

    ''' <summary>
    ''' Inserts or updates one value in the in-memory table for the variable. A row with the same
    ''' fVarID, fGroupID and fArrayID has its fValue replaced; otherwise a new row is appended using
    ''' the next counter fID. Errors are logged, shown in a message box and reported by returning
    ''' False. Nothing reaches the database until Update_Disconnected_Dataset.
    ''' </summary>
    Friend Function Set_Data_To_tData(ByVal Value As Object, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean

        Set_Data_To_tData = True

        Try
            '// Determine the variable type
            Dim fVarID, fGroupID, fArrayID As Integer

            Dim RevID As Integer = RevVarID(VarID)
            Dim VarType As Integer = VariableInfo(RevID).VarType
            Dim VarName As String = VariableInfo(RevID).Name

            '// VarIndex of 3 accounts for variant and picturebox datatypes
            '// Only VarIndex of 3 is allowed to contain periods '.' such
            '// as when storing an relative path to a file in tData_String table.
            '// See below.

            '// Find the relation with the CalculationInfo table <- this tells you the table in which this variables resides.
            Dim TableName As String = ""
            ' Returns the index into Table_Name as well as the name. The code below uses the index
            ' and ignores the name.
            Dim TableID As Integer = Me.Get_TableID(VarID, TableName)

            ' Converts Value to the column's expected kind before storing it: type 1 to Long, type
            ' 2 to Double, and types 3 and 4 to String. Any other type is stored unchanged. Text
            ' that cannot be converted, such as "abc" for type 2, throws into the Catch and the
            ' method returns False.
            Select Case VarType
                Case 1
                    Value = CLng(Value)
                Case 2
                    Value = CDbl(Value)
                Case 3, 4
                    Value = CStr(Value)
            End Select

            '// Requery
            Dim SelectStr As String = ""
            SelectStr &= "fVarID = " & VarID.ToString
            SelectStr &= " AND fGroupID = " & GroupID.ToString
            SelectStr &= " AND fArrayID = " & ArrayID.ToString

            ' Uses the same key triple as Get_Data_From_tData, so a later read finds the value
            ' this call stores.
            Dim tRows() As DataRow = ds.Tables(Table_Name(TableID)).Select(SelectStr)

            ' When the key exists, only its first row is updated, which matches the read side's
            ' use of the first row.
            If tRows.Count > 0 Then
                tRows(0)("fValue") = Value
            Else

                ' The counter is advanced before the row is built. If anything after this line
                ' throws, that fID is skipped and the next insert takes the number after it.
                Table_NextID(TableID) += 1

                Dim NewRow As DataRow
                NewRow = ds.Tables(Table_Name(TableID)).NewRow

                ' fID comes from the counter rather than from the database, so all new rows in one
                ' session get increasing IDs above the maximum loaded at start-up.
                NewRow("fID") = Table_NextID(TableID)

                NewRow("fVarID") = VarID
                NewRow("fGroupID") = GroupID
                NewRow("fArrayID") = ArrayID

                ' fName is copied from VariableInfo only when a row is inserted. Updating an
                ' existing row leaves its fName unchanged.
                NewRow("fName") = VarName
                NewRow("fValue") = Value

                '// Add A NEW ROW!!!
                ds.Tables(Table_Name(TableID)).Rows.Add(NewRow)

            End If

        Catch ex As Exception

            AppLog.Add("Error in Set_Data_To_tData()...")
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...fVarID: " & VarID.ToString)
            AppLog.Add("...fValue: " & Value.ToString)
            AppLog.Add("...fGroupID: " & GroupID.ToString)
            AppLog.Add("...fArrayID: " & ArrayID.ToString)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "System error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

            Set_Data_To_tData = False

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Chooses the table that holds a variable from the variable's VarType. Only type 3 is mapped,
    ''' to index 1 and tData_String. For any other type the function returns 0 and leaves TableName
    ''' as the caller passed it.
    ''' </summary>
    Private Function Get_TableID(ByVal VarID As Integer, ByRef TableName As String) As Integer
        ' Find the relation with the CalculationInfo table <- this tells you the table in which this variables resides.

        Dim RevID As Integer = RevVarID(VarID)
        Dim VarType As Integer = VariableInfo(RevID).VarType

        Select Case VarType
            Case 3
                Get_TableID = 1
                TableName = "tData_String"
        End Select

    End Function

#End Region

#Region " tResults "

    ''' <summary>
    ''' Appends one tResults row copied from CalculationInfo(ID). It does not check for an existing
    ''' row and does not assign fID. Calling it twice with the same ID adds two rows with the same
    ''' content.
    ''' </summary>
    Friend Sub Set_Data_To_tResults(ByVal ID As Integer)

        Dim newrow As DataRow

        ' The fMeshZ, fMeshT, fCalcID, fGroupID and fXYID columns written here are the columns the
        ' Get_Results_* filters below search on.
        newrow = ds.Tables("tResults").NewRow
        newrow("fCalcID") = CalculationInfo(ID).CalcID
        newrow("fGroupID") = CalculationInfo(ID).GroupID
        newrow("fXYID") = CalculationInfo(ID).XYID
        newrow("fMeshZ") = CalculationInfo(ID).MeshZ
        newrow("fMeshT") = CalculationInfo(ID).MeshT
        newrow("fMethodID") = CalculationInfo(ID).MethodID
        newrow("fValue") = CalculationInfo(ID).Value

        ds.Tables("tResults").Rows.Add(newrow)

    End Sub

    ''' <summary>
    ''' Appends a mesh position for XYID. Get_Data_From_tCoordinates reads back only the first row
    ''' with that XYID, so a second call for the same XYID is never seen by it.
    ''' </summary>
    Friend Sub Set_Data_To_tCoordinates(ByVal XYID As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Label As String)

        Dim newrow As DataRow

        newrow = ds.Tables("tCoordinates").NewRow
        newrow("fXYID") = XYID
        newrow("fMeshX") = X
        newrow("fMeshY") = Y
        newrow("fLabel") = Label

        ds.Tables("tCoordinates").Rows.Add(newrow)

    End Sub

    ''' <summary>
    ''' Records a depth for one position, depth node and time node. The matching getter returns the
    ''' first match, or -1 when there is none.
    ''' </summary>
    Friend Sub Set_Data_To_tExcavations(ByVal XYID As Integer, ByVal MeshZ As Integer, ByVal MeshT As Integer, ByVal Depth As Integer)

        Dim newrow As DataRow

        newrow = ds.Tables("tExcavations").NewRow
        newrow("fXYID") = XYID
        newrow("fMeshZ") = MeshZ
        newrow("fMeshT") = MeshT
        newrow("fDepth") = Depth

        ds.Tables("tExcavations").Rows.Add(newrow)

    End Sub

    ''' <summary>
    ''' Stores whether position XYID lies inside group GroupID's footprint. The getter returns False
    ''' when no row exists, so a missing row reads the same as an explicit False.
    ''' </summary>
    Friend Sub Set_Data_To_tFootprint(ByVal GroupID As Integer, ByVal XYID As Integer, ByVal Footprint As Boolean)

        Dim newrow As DataRow

        newrow = ds.Tables("tFootprint").NewRow
        newrow("fGroupID") = GroupID
        newrow("fXYID") = XYID
        newrow("fInside") = Footprint

        ds.Tables("tFootprint").Rows.Add(newrow)

    End Sub

    ''' <summary>
    ''' Returns a three-slot array used from index 1: slot 1 is fMeshX, slot 2 is fMeshY and slot 0
    ''' stays 0. A row with fMeshX 10 and fMeshY 20 gives {0, 10, 20}. An unknown XYID gives {0, 0,
    ''' 0}, which cannot be told apart from a stored position at 0, 0.
    ''' </summary>
    Friend Function Get_Data_From_tCoordinates(ByVal XYID As Integer) As Integer()

        Dim SelectStr As String = ""
        Dim tRows() As DataRow

        Dim Coords(2) As Integer

        SelectStr = ""
        SelectStr &= "fXYID = " & XYID.ToString
        tRows = ds.Tables("tCoordinates").Select(SelectStr)

        '' Use the first occurance of tRows and move on
        If tRows.Count > 0 Then
            Coords(1) = CInt(tRows(0)("fMeshX"))
            Coords(2) = CInt(tRows(0)("fMeshY"))
        End If

        Get_Data_From_tCoordinates = Coords
    End Function

    Friend Function Get_Data_From_tExcavations(ByVal XYID As Integer, ByVal MeshZ As Integer, ByVal MeshT As Integer) As Integer

        Dim SelectStr As String = ""
        Dim tRows() As DataRow

        ' -1 is the no-match result, which lets callers tell a missing entry from a stored depth
        ' of 0.
        Dim Depth As Integer = -1

        SelectStr = ""
        SelectStr &= "fXYID = " & XYID.ToString
        SelectStr &= " AND fMeshZ = " & MeshZ.ToString
        SelectStr &= " AND fMeshT = " & MeshT.ToString

        ' The filter needs all three keys to match, so a depth stored for one time node is not
        ' found for another.
        tRows = ds.Tables("tExcavations").Select(SelectStr)

        '' Use the first occurance of tRows and move on
        If tRows.Count > 0 Then
            Depth = CInt(tRows(0)("fDepth"))
        End If

        Get_Data_From_tExcavations = Depth

    End Function

    Friend Function Get_Data_From_tFootprint(ByVal GroupID As Integer, ByVal XYID As Integer) As Boolean

        Dim SelectStr As String = ""
        Dim tRows() As DataRow

        Dim Footprint As Boolean = False

        SelectStr = ""
        SelectStr &= "fGroupID = " & GroupID
        SelectStr &= " AND fXYID = " & XYID
        ' GroupID and XYID are concatenated as Integers, so the filter reads like "fGroupID = 2
        ' AND fXYID = 14".
        tRows = ds.Tables("tFootprint").Select(SelectStr)

        '' Use the first occurance of tRows and move on
        If tRows.Count > 0 Then
            Footprint = CBool(tRows(0)("fInside"))
        End If

        Get_Data_From_tFootprint = Footprint

    End Function

    ''' <summary>
    ''' Collects the results of calculations 100 to 105 at one depth node, both for the given
    ''' position and for those stored under fXYID 0. It copies them into the shared ResultsInfo
    ''' array from index 1 and returns how many there are. ResultsInfo is replaced on every call.
    ''' Zero matches leave it with only index 0 and return 0.
    ''' </summary>
    Friend Function Get_Stresses_From_tResults(ByVal fXYID As Integer, ByVal fMeshZ As Integer) As Integer

        ' Requery
        Dim SelectStr As String = ""
        SelectStr &= "fMeshZ = " & fMeshZ
        ' The parentheses keep the OR inside the AND chain. Without them AND would bind first, and
        ' rows for fXYID at every depth would match.
        SelectStr &= " AND (fXYID = " & 0
        SelectStr &= " OR fXYID = " & fXYID & ")"
        SelectStr &= " AND fCalcID >= " & 100
        SelectStr &= " AND fCalcID <= " & 105

        Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr)

        Dim Count As Integer = tRows.Count
        ' ReDim without Preserve discards whatever ResultsInfo held from an earlier query. Index 0
        ' is left empty, so entries run from 1 to Count.
        ReDim ResultsInfo(Count)

        Dim k As Integer = 0
        ' No sort order is requested, so the entries follow whatever order Select returns. Callers
        ' get CalcID, GroupID, MeshT and MethodID with each value, which lets them tell the
        ' entries apart.
        For j As Integer = 0 To tRows.Count - 1

            k += 1

            ResultsInfo(k).CalcID = CInt(tRows(j)("fCalcID"))
            ResultsInfo(k).GroupID = CInt(tRows(j)("fGroupID"))
            ResultsInfo(k).MeshT = CInt(tRows(j)("fMeshT"))
            ResultsInfo(k).MethodID = CInt(tRows(j)("fMethodID"))
            ResultsInfo(k).Value = CDbl(tRows(j)("fValue"))

        Next

        Get_Stresses_From_tResults = Count

    End Function

    ''' <summary>
    ''' Fetches one calculation ID at one position and depth node for up to two time nodes and
    ''' copies the rows into ResultsInfo from index 1, returning the count. Only MeshT, MethodID and
    ''' Value are filled; ReDim leaves CalcID and GroupID at 0. If MeshT1 equals MeshT2, only that
    ''' one time node is matched.
    ''' </summary>
    Friend Function Get_Effective_Stresses_From_tResults(ByVal fXYID As Integer, ByVal MeshZ As Integer, ByVal MeshT1 As Integer, ByVal MeshT2 As Integer, ByVal kCalc As Integer) As Integer
        ' Requery
        Dim SelectStr As String = ""
        SelectStr &= "fXYID = " & fXYID
        SelectStr &= " AND fMeshZ = " & MeshZ
        SelectStr &= " AND (fMeshT = " & MeshT1
        SelectStr &= " OR fMeshT = " & MeshT2 & ")"
        SelectStr &= " AND fCalcID = " & kCalc

        Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr)

        Dim Count As Integer = tRows.Count
        ReDim ResultsInfo(Count)

        Dim k As Integer = 0
        For j As Integer = 0 To tRows.Count - 1

            k += 1

            ResultsInfo(k).MeshT = CInt(tRows(j)("fMeshT"))
            ResultsInfo(k).MethodID = CInt(tRows(j)("fMethodID"))
            ResultsInfo(k).Value = CDbl(tRows(j)("fValue"))

        Next

        Get_Effective_Stresses_From_tResults = Count

    End Function

    ''' <summary>
    ''' Returns every result of calculation 306 for the position, sorted by depth node, through
    ''' ResultsInfo. fMeshZ itself is not copied, so the order is the only depth information: index
    ''' 1 holds the shallowest node found.
    ''' </summary>
    Friend Function Get_QdQn_From_tResults(ByVal fXYID As Integer) As Integer

        ' Requery
        Dim SelectStr As String = ""
        SelectStr &= "fXYID = " & fXYID
        SelectStr &= " AND fCalcID = " & 306

        Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

        Dim Count As Integer = tRows.Count
        ReDim ResultsInfo(Count)

        Dim k As Integer = 0
        For j As Integer = 0 To tRows.Count - 1

            k += 1

            ResultsInfo(k).CalcID = CInt(tRows(j)("fCalcID"))
            ResultsInfo(k).GroupID = CInt(tRows(j)("fGroupID"))
            ResultsInfo(k).MeshT = CInt(tRows(j)("fMeshT"))
            ResultsInfo(k).MethodID = CInt(tRows(j)("fMethodID"))
            ResultsInfo(k).Value = CDbl(tRows(j)("fValue"))

        Next

        Get_QdQn_From_tResults = Count

    End Function

    ''' <summary>
    ''' Returns the fValue of the first tResults row for the group and depth node, or 0.0 when no
    ''' row matches. The filter places no condition on fCalcID, fXYID or fMeshT.
    ''' </summary>
    Friend Function Get_Pore_From_tResults(ByVal fGroupID As Integer, ByVal fMeshZ As Integer) As Double

        Dim res As Double = 0.0#

        ' Requery
        Dim SelectStr As String = ""
        SelectStr &= "fGroupID = " & fGroupID
        SelectStr &= " AND fMeshZ = " & fMeshZ

        Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr)

        If tRows.Count > 0 Then
            res = CDbl(tRows(0)("fValue"))
        End If

        Get_Pore_From_tResults = res

    End Function

    ''' <summary>
    ''' Builds a depth table for the first pile's position. Column 1 is depth, columns 2 to 4 hold
    ''' calculations 200, 201 and 202 at time node 0, and columns 5 to 7 hold the same calculations
    ''' at time node 3650001. Every node of Coord_Z gets a row, even without results. The grid goes
    ''' to Results with its row count in Results(0,0), and Coord_Z is returned as the depth list.
    ''' </summary>
    Friend Function Get_Results_Stress_Eff() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim VarID As Integer
        Dim GroupID As Integer
        Dim XYID As Integer

        Dim MeshT As Integer
        Dim MeshT_Max As Integer
        Dim MeshZ As Integer
        Dim MeshZ_Max As Integer

        Try

            ' Coord_Z(0) holds the number of depth nodes, and Coord_Z(1) onward hold their fMeshZ
            ' values. The forward walk below assumes those values ascend.
            MeshZ_Max = Coord_Z(0)
            ReDim Results(MeshZ_Max, 7)
            ' Only PileList(1) is reported. Other entries of PileList are not read.
            XYID = PileList(1).XYID

            ' Rows at any other fMeshT are read but placed in no column.
            MeshT = 0 : MeshT_Max = 3650001

            SelectStr &= "fXYID = " & XYID
            SelectStr &= " AND (fCalcID = " & 200
            SelectStr &= " OR fCalcID = " & 201
            SelectStr &= " OR fCalcID = " & 202 & ")"

            ' Sorting by fMeshZ lets the loop walk Coord_Z forward once, instead of searching the
            ' mesh for each row.
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

            MeshZ = 1
            For j As Integer = 0 To tRows.Count - 1

                Dim mz As Integer = CInt(tRows(j)("fMeshZ"))

                ' Matches each result depth to its mesh node. When mz lies beyond the current
                ' node, each skipped node gets its depth in column 1 and MeshZ advances until
                ' Coord_Z(MeshZ) equals mz. With nodes 0, 2, 5 and 9 and rows at 0 and then 5, the
                ' first row stays at index 1. The second writes 0 and 2 into rows 1 and 2 and
                ' stops at index 3. An mz missing from Coord_Z runs past the end into the Catch.
                If mz > Coord_Z(MeshZ) Then
                    Do
                        Results(MeshZ, 1) = CStr(Coord_Z(MeshZ))
                        MeshZ += 1
                    Loop While mz <> Coord_Z(MeshZ)
                End If
                ' Several calculation IDs share a depth, so this line rewrites the same depth for
                ' each of them.
                Results(MeshZ, 1) = CStr(mz)

                Dim rr As String = CStr(tRows(j)("fValue"))

                Select Case CInt(tRows(j)("fCalcID"))

                    Case 200

                        ' If two rows share a calculation, depth and time node, the later one
                        ' overwrites the earlier one in the cell.
                        If CInt(tRows(j)("fMeshT")) = MeshT Then Results(MeshZ, 2) = rr
                        If CInt(tRows(j)("fMeshT")) = MeshT_Max Then Results(MeshZ, 5) = rr

                    Case 201

                        If CInt(tRows(j)("fMeshT")) = MeshT Then Results(MeshZ, 3) = rr
                        If CInt(tRows(j)("fMeshT")) = MeshT_Max Then Results(MeshZ, 6) = rr

                    Case 202

                        If CInt(tRows(j)("fMeshT")) = MeshT Then Results(MeshZ, 4) = rr
                        If CInt(tRows(j)("fMeshT")) = MeshT_Max Then Results(MeshZ, 7) = rr

                End Select
            Next

            ' Nodes below the deepest result get their depths filled in so the table covers the
            ' whole mesh. The value columns on those rows receive nothing here.
            For Mz As Integer = MeshZ To MeshZ_Max
                Results(Mz, 1) = CStr(Coord_Z(Mz))
            Next

            ' Display using the local units of the application
            For Mz As Integer = 1 To MeshZ_Max
                ' Conversion happens only after the grid is complete, because the alignment above
                ' compares raw fMeshZ depths while this pass turns column 1 into display text.
                ' Each call passes the variable ID whose unit the column is shown in.
                Results(Mz, 1) = cVariables.xConvert_Double(Results(Mz, 1), 951, 2) 'Depth
                Results(Mz, 2) = cVariables.xConvert_Double(Results(Mz, 2), 955, 2) 'Stresses
                Results(Mz, 3) = cVariables.xConvert_Double(Results(Mz, 3), 955, 2) 'Stresses
                Results(Mz, 4) = cVariables.xConvert_Double(Results(Mz, 4), 955, 2) 'Stresses
                Results(Mz, 5) = cVariables.xConvert_Double(Results(Mz, 5), 955, 2) 'Stresses
                Results(Mz, 6) = cVariables.xConvert_Double(Results(Mz, 6), 955, 2) 'Stresses
                Results(Mz, 7) = cVariables.xConvert_Double(Results(Mz, 7), 955, 2) 'Stresses
            Next

            ' Results(0,0) carries the row count as text so readers of Results know how far to
            ' loop.
            Results(0, 0) = CStr(MeshZ_Max)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Stress_Eff()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        ' Coord_Z is returned even when the Catch ran. A caller cannot detect a failure from the
        ' return value, only from the log and the message box.
        Get_Results_Stress_Eff = Coord_Z

    End Function

    ''' <summary>
    ''' Builds a two-column table of depth and total stress for the group chosen by base variable
    ''' 353. The shape of the query depends on that group's calculation ID. Rows are aligned to
    ''' Coord_Z in the same way as in Get_Results_Stress_Eff.
    ''' </summary>
    Friend Function Get_Results_Stress_Total() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim GroupIndex As Integer
        Dim GroupID As Integer
        Dim CalcID As Integer
        Dim XYID As Integer
        Dim MeshT As Integer
        Dim MeshZ As Integer
        Dim MeshZ_Max As Integer

        Dim TotalStress As String

        Try

            MeshZ_Max = Coord_Z(0)
            ReDim Results(MeshZ_Max, 2)

            ' Get the GroupID
            GroupIndex = CInt(cVariables.Get_Base_Variable(353, 0, 0, 1))
            ' GroupIndex is a position in GroupList. That entry supplies the GroupID to filter on,
            ' the calculation ID to show and, for calculation 104, the time node.
            GroupID = GroupList(GroupIndex).GroupID
            CalcID = GroupList(GroupIndex).CalcID

            XYID = PileList(1).XYID

            Dim TimePeriodID As Integer = GroupList(GroupIndex).Period

            ' Calculations 100 and 101 are filtered by group alone. Calculation 104 also filters
            ' by the pile's position and uses the group's Period as fMeshT. 102, 103 and all other
            ' IDs filter by group and position. Where no time node is fixed, several rows can
            ' share a depth, and the last one read fills column 2.
            Select Case CalcID
                Case 100, 101
                    SelectStr &= "fGroupID = " & GroupID
                    SelectStr &= " AND fCalcID = " & CalcID
                    XYID = 0 '// there is no XY for these calculations
                Case 104
                    SelectStr &= "fGroupID = " & GroupID
                    SelectStr &= " AND fCalcID = " & CalcID
                    SelectStr &= " AND fXYID = " & XYID
                    SelectStr &= " AND fMeshT = " & TimePeriodID
                Case 102, 103
                    SelectStr &= "fGroupID = " & GroupID
                    SelectStr &= " AND fCalcID = " & CalcID
                    SelectStr &= " AND fXYID = " & XYID
                Case Else
                    SelectStr &= "fGroupID = " & GroupID
                    SelectStr &= " AND fCalcID = " & CalcID
                    SelectStr &= " AND fXYID = " & XYID
            End Select

            ' The fMeshZ sort is what lets the alignment below advance through Coord_Z without
            ' going back.
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

            MeshZ = 1
            For j As Integer = 0 To tRows.Count - 1

                Dim mz As Integer = CInt(tRows(j)("fMeshZ"))

                ' This is the same forward walk over Coord_Z as in Get_Results_Stress_Eff, filling
                ' skipped nodes' depths as it goes.
                If mz > Coord_Z(MeshZ) Then
                    Do
                        Results(MeshZ, 1) = CStr(Coord_Z(MeshZ))
                        MeshZ += 1
                    Loop While mz <> Coord_Z(MeshZ)
                End If
                Results(MeshZ, 1) = CStr(mz)

                ' The value is kept as raw text until the conversion pass below.
                TotalStress = CStr(tRows(j)("fValue"))
                Results(MeshZ, 2) = TotalStress

            Next

            ' Depths below the last result are filled so the table reaches Coord_Z(0) rows.
            For Mz As Integer = MeshZ To MeshZ_Max
                Results(Mz, 1) = CStr(Coord_Z(Mz))
            Next

            ' Display using the local units of the application
            For Mz As Integer = 1 To MeshZ_Max
                Results(Mz, 1) = cVariables.xConvert_Double(Results(Mz, 1), 951, 2) 'Depth
                Results(Mz, 2) = cVariables.xConvert_Double(Results(Mz, 2), 955, 2) 'Stresses
            Next

            ' The row count is the full mesh size, not the number of rows that had results.
            Results(0, 0) = CStr(MeshZ_Max)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Stress_Total()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_Stress_Total = Coord_Z

    End Function

    ''' <summary>
    ''' Fills a 38-row summary of the first pile's group: column 1 holds labels and column 2 holds
    ''' values with units. It returns a 39-slot integer array that is zero everywhere except slot 0,
    ''' which holds 38.
    ''' </summary>
    Friend Function Get_Results_Analysis_Summary_Table() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim GroupID As Integer
        Dim PeriodID As Integer
        Dim MeshT As Integer

        Dim strBool As String
        Dim dblReal As Double

        Dim Val As Integer

        ' Explicit declarations
        Dim nCalcID As Integer = 38 '' No Functions, no Flags
        ' TableInfo only carries the row count, at index 0. The other 38 slots stay 0.
        Dim TableInfo() As Integer = New Integer(nCalcID) {}
        ReDim Results(nCalcID, 3)
        TableInfo(0) = nCalcID

        Try

            GroupID = PileList(1).GroupID
            ' Base variable 354 picks the time node: a value of 2 selects 3650001, and any other
            ' value selects 0.
            PeriodID = CInt(cVariables.Get_Base_Variable(354, 0, 0, 1)) ' Residual Load
            MeshT = 0 '' Apply only to infinite long-period solution
            If PeriodID = 2 Then MeshT = 3650001

            SelectStr &= "fGroupID = " & GroupID
            SelectStr &= " AND fMeshT = " & MeshT
            ' Calculation IDs 401 to 438 map one-to-one onto summary rows 1 to 38 by subtracting
            ' 400.
            SelectStr &= " AND fCalcID >= " & 401
            SelectStr &= " AND fCalcID <= " & 438

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fCalcID ASC")

            ' Display using the local units of the application
            For k As Integer = 0 To tRows.Count - 1

                ' Rows arrive in ascending fCalcID order, and the negative-value cases rely on it:
                ' 419 blanks row 18 after 418 has filled it, and 420 blanks row 19 after 419. IDs
                ' with no Case, such as 401 to 411, 429 and 430, are read and ignored.
                dblReal = CDbl(tRows(k)("fValue"))
                Val = CInt(tRows(k)("fCalcID"))

                Select Case Val
                    Case 412 '' Qd
                        ' For example, 412 minus 400 puts this value in row 12.
                        Dim j As Integer = Val - 400
                        Results(j, 2) = CStr(dblReal)
                        Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 815, 2) 'Dist
                    Case 415 '' Qn total, no Group Effect
                        Dim j As Integer = Val - 400
                        Results(j, 2) = CStr(dblReal)
                        Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 954, 2) 'Strains
                    Case 418 '' D' Dragforce
                        Dim j As Integer = Val - 400
                        Results(j, 2) = CStr(dblReal)
                        Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 815, 2) 'Dist
                    Case 419 '' Negative Skin Friction (Unit)
                        Dim j As Integer = Val - 400
                        Dim zn As Double = dblReal
                        ' A negative value is shown as dashes in its own row and in the row above.
                        If zn >= 0.0 Then
                            Results(j, 2) = CStr(zn)
                            Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 954, 2) 'Strains
                        Else
                            Results(j, 2) = "-----"
                            Results(j - 1, 2) = "-----"
                        End If
                    Case 420 '' Neutral Plane Unit
                        Dim j As Integer = Val - 400
                        Dim zn As Double = dblReal
                        If zn >= 0.0 Then
                            Results(j, 2) = CStr(zn)
                            Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 954, 2) 'Strains
                        Else
                            Results(j, 2) = "-----"
                            Results(j - 1, 2) = "-----"
                        End If
                    Case 421, 422, 423, 424, 425
                        '' 421 -> 0
                        '' 422 -> 1
                        '' 423 -> k1
                        '' 424 -> k2
                        '' 425 -> 3650001
                        Dim j As Integer = Val - 400
                        ' Rows 21 to 25 all use the same unit variable for conversion.
                        Results(j, 2) = CStr(dblReal)
                        Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 954, 2) 'Strains
                    Case 426, 427 '' a1, a2
                        '' 426 -> Embedment Factor
                        '' 427 -> Depth to Neutral Plane (Point)
                        Dim j As Integer = Val - 400
                        Results(j, 2) = CStr(dblReal)
                        Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 955, 2) 'Stresses
                    Case 428 '' n
                        '' 428 -> Strain Factor
                        Dim j As Integer = Val - 400
                        Dim zn As Double = dblReal
                        ' At 1000 or above the value is not converted and the text "> 1000" is
                        ' shown instead.
                        If zn < 1000 Then 'condition for values unlikely to converge
                            Results(j, 2) = CStr(dblReal)
                            Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 953, 2) 'Ratio Unitless
                        Else
                            Results(j, 2) = "> 1000"
                        End If
                    Case 431 '' QUseA; z < zn
                        Dim j As Integer = Val - 400
                        Results(j, 2) = CStr(dblReal)
                        Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 815, 2) 'Distance
                    Case 432, 433, 434, 435 '' a1, a2, n1, n2
                        Dim j As Integer = Val - 400
                        Results(j, 2) = CStr(dblReal)
                        Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 952, 2) 'Strains
                    Case 436, 437, 438
                        Dim j As Integer = Val - 400
                        Results(j, 2) = CStr(dblReal)
                        Results(j, 2) = cVariables.xConvert_Double(Results(j, 2), 959, 2) 'Settlements
                End Select
            Next
            ''''''''' This row marks the beginning of output specific to a Group
            Results(1, 1) = "Project Name:"
            ' The value loop has to run before this block. Rows 1, 2, 5 to 8, 11, 13 and 14 are
            ' overwritten here with project and setting text. Rows 12, 15, 18 to 27 and 31 to 38
            ' keep the loop's value and get a space plus the unit text from Get_Units_Info
            ' appended with &=.
            Results(1, 2) = cVariables.Get_Base_Variable(101, 100, 0, 1)
            Results(2, 1) = "Project Number:"
            Results(2, 2) = cVariables.Get_Base_Variable(102, 100, 0, 1)
            Results(3, 1) = ""
            Results(4, 1) = "Settings"
            Results(5, 1) = "Analysis Period:"
            strBool = "Initial"
            ' A value of 1 in base variable 134 shows Final; any other value leaves Initial.
            PeriodID = CInt(cVariables.Get_Base_Variable(134, 110, 0, 1)) ' Analyze Infinite Long-period Condition
            If PeriodID = 1 Then
                strBool = "Final"
            End If
            Results(5, 2) = strBool
            Results(6, 1) = "Stress Distribution:"
            Results(6, 2) = cVariables.Get_Base_Variable(131, 110, 0, 1) ' Average of Extremes, Trapezoidal, Simpson's Rule
            Results(7, 1) = "Resistance Method:"
            Results(7, 2) = cVariables.Get_Base_Variable(133, 110, 0, 1) ' Trapezoidal, Simpson's Rule, Observed f-z Curve
            Results(8, 1) = "Residual Load:"
            Results(8, 2) = cVariables.Get_Base_Variable(841, 110, 0, 1) ' Yes, No
            Results(9, 1) = ""
            Results(10, 1) = "Pile Information"
            Results(11, 1) = "Pile Description:"
            ' The pile description comes from the input variables for this group, not from
            ' tResults.
            Results(11, 2) = cVariables.Get_Base_Variable(802, GroupID, 0, 1)
            Results(12, 1) = "Pile Embedment:"
            ' Row 12 gets no value in this block; its number comes from calculation 412 in the
            ' loop above.
            Results(12, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(815)).UnitID, False)
            Results(13, 1) = "Pile Dead Load:"
            ' Dead and live loads come from validated input variables rather than from tResults.
            ' They carry the units of variables 807 and 808 respectively.
            Results(13, 2) = cVariables.Get_Validated_Variable(807, GroupID, 0, 1)
            Results(13, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(14, 1) = "Pile Live Load:"
            Results(14, 2) = cVariables.Get_Validated_Variable(808, GroupID, 0, 1)
            Results(14, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(808)).UnitID, False)
            Results(15, 1) = "Pile Total Load:"
            ' The total load row shows calculation 415 from the loop, with the unit of variable
            ' 807.
            Results(15, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(16, 1) = ""
            Results(17, 1) = "Resistance Analysis"
            Results(18, 1) = "Depth to Neutral Plane:"
            ' If 418 was negative, row 18 already holds dashes, and the unit is appended after
            ' them.
            Results(18, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(815)).UnitID, False)
            Results(19, 1) = "Drag Force, Qn:"
            Results(19, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(20, 1) = "Max. Force (Qd+Qn):"
            Results(20, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(21, 1) = "Shaft Resistance:"
            Results(21, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(22, 1) = "Taper Effect:"
            Results(22, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(23, 1) = "Shaft Total Resistance, Rs:"
            Results(23, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(24, 1) = "Toe Resistance, Rt:"
            Results(24, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(25, 1) = "Total Resistance, Ru:"
            Results(25, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(807)).UnitID, False)
            Results(26, 1) = "Avg. Unit Shaft Resistance, rs:"
            Results(26, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(955)).UnitID, False)
            Results(27, 1) = "Unit Toe Resistance, rt:"
            Results(27, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(955)).UnitID, False)
            Results(28, 1) = "Factor of Safety:"
            Results(29, 1) = ""
            Results(30, 1) = "Settlement Analysis"
            Results(31, 1) = "Equivalent Raft:"
            Results(31, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(815)).UnitID, False)
            Results(32, 1) = "Pile Group Settlement:"
            Results(32, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(952)).UnitID, False)
            Results(33, 1) = "Pile Group Settlement at raft:"
            Results(33, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(952)).UnitID, False)
            Results(34, 1) = "Net Pile Toe Penetration:"
            Results(34, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(952)).UnitID, False)
            Results(35, 1) = "Pile Total Compression:"
            Results(35, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(952)).UnitID, False)
            Results(36, 1) = "Soil Settlement at head:"
            Results(36, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(959)).UnitID, False)
            Results(37, 1) = "Soil Settlement at raft:"
            Results(37, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(959)).UnitID, False)
            Results(38, 1) = "Soil Settlement at toe:"
            Results(38, 2) &= " " & cVariables.Get_Units_Info(VariableInfo(RevVarID(959)).UnitID, False)

            ' When base variable 143 is anything other than Yes, rows 31 to 38 become N/A, which
            ' discards both value and unit.
            If cVariables.Get_Base_Variable(143, 110, 0, 1) <> "Yes" Then
                For i As Integer = 31 To (31 + 7)
                    Results(i, 2) = "N/A"
                Next
            End If

            ' Results(0,0) and TableInfo(0) both hold 38. A reader can use either to find the row
            ' count.
            Results(0, 0) = CStr(nCalcID)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Analysis_Summary_Table()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        ' TableInfo is returned even after a failure, so slot 0 still reads 38 while Results may
        ' be incomplete.
        Get_Results_Analysis_Summary_Table = TableInfo

    End Function

    ''' <summary>
    ''' Computes six percentages of the total resistance for the chart and returns 6. Results(k,1)
    ''' holds each percentage as text, and Results(k,2) holds a label that includes it. Dead and
    ''' live load come from input variables; the other four come from calculations 415, 419, 423 and
    ''' 424. All six are divided by calculation 425.
    ''' </summary>
    Friend Function Get_Results_Analysis_Summary_Chart() As Integer
        ' Explicit declarations
        Dim SelectStr As String = ""
        Dim CalcID As Integer
        Dim GroupID As Integer
        Dim PeriodID As Integer
        Dim MeshT As Integer

        Dim Value As Double
        Dim realStrain As Double

        ' Explicit declarations
        Dim nCalcID As Integer = 6 '' No Functions, no Flags
        ReDim Results(nCalcID, 2)

        Dim DeadLoad, LiveLoad, TotalLoad As Double
        Dim DragForce As Double
        Dim Shaft, Toe As Double
        Dim Total As Double
        Dim LoadRes As Double

        Dim v, j As Integer

        Try

            GroupID = PileList(1).GroupID
            PeriodID = CInt(cVariables.Get_Base_Variable(354, 0, 0, 1)) ' Residual Load
            MeshT = 0 '' Apply only to infinite long-period solution
            ' The time node is chosen the same way as in the summary table, so the chart and the
            ' table read the same rows.
            If PeriodID = 2 Then MeshT = 3650001

            SelectStr &= "fGroupID = " & GroupID
            SelectStr &= " AND fMeshT = " & MeshT
            SelectStr &= " AND fCalcID >= " & 415
            SelectStr &= " AND fCalcID <= " & 425

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fCalcID ASC")

            ' The loads are read before the loop, so the percentages below can use them whichever
            ' rows are found.
            DeadLoad = CDbl(cVariables.Get_Base_Variable(807, GroupID, 0, 1)) 'N
            LiveLoad = CDbl(cVariables.Get_Base_Variable(808, GroupID, 0, 1)) 'N

            ' Only five of the IDs between 415 and 425 are used. A missing one leaves its variable
            ' at 0 and its percentage at 0.00.
            For j = 0 To tRows.Count - 1

                Value = CDbl(tRows(j)("fValue"))
                v = CInt(tRows(j)("fCalcID"))

                Select Case v
                    Case 415 '' Qn
                        TotalLoad = Value
                    Case 419 '' Negative Skin Friction (Unit)
                        DragForce = Value
                    Case 423 '' Rs
                        Shaft = Value
                    Case 424 '' Rt
                        Toe = Value
                    Case 425 '' Ru
                        Total = Value
                End Select

            Next

            ' Replacing a zero total with 0.00001 keeps the divisions below finite. A dead load of
            ' 500 then shows as 5000000000.00 percent.
            If Total = 0.0# Then Total = 0.00001 '' Bug Fix

            '' Deck Load Chart
            LoadRes = DeadLoad / Total * 100.0#
            ' Worked example: a dead load of 400 and a total of 1600 give 25, formatted as 25.00
            ' with the current culture's decimal separator. The label becomes "Dead Load, DL
            ' (25.00%)".
            Results(1, 1) = LoadRes.ToString("0.00") 'Percentage
            Results(1, 2) = "Dead Load, DL (" & Results(1, 1) & "%)"

            LoadRes = LiveLoad / Total * 100.0#
            Results(2, 1) = LoadRes.ToString("0.00") 'Percentage
            Results(2, 2) = "Live Load, LL (" & Results(2, 1) & "%)"

            '' Resistance Chart
            LoadRes = TotalLoad / Total * 100.0#
            Results(3, 1) = LoadRes.ToString("0.00") 'Percentage
            Results(3, 2) = "Total Load, TL (" & Results(3, 1) & "%)"

            LoadRes = DragForce / Total * 100.0#
            Results(4, 1) = LoadRes.ToString("0.00") 'Percentage
            Results(4, 2) = "Drag Force, Qn (" & Results(4, 1) & "%)"

            LoadRes = Shaft / Total * 100.0#
            Results(5, 1) = LoadRes.ToString("0.00") 'Percentage
            Results(5, 2) = "Shaft Resistance, Rs (" & Results(5, 1) & "%)"

            LoadRes = Toe / Total * 100.0#
            Results(6, 1) = LoadRes.ToString("0.00") 'Percentage
            Results(6, 2) = "Toe Resistance, Rt (" & Results(6, 1) & "%)"

            Results(0, 0) = CStr(nCalcID)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Analysis_Summary_Chart()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_Analysis_Summary_Chart = nCalcID

    End Function

    ''' <summary>
    ''' Copies the precomputed RsResults entries, one per depth from index 1, into 34 display
    ''' columns and rebuilds Pile_Z from their depths. No database query is made. Because m is the
    ''' upper bound of RsResults, index 0 is skipped and a one-element array yields zero rows.
    ''' </summary>
    Friend Function Get_Results_Shaft_Resistance() As Integer()

        Dim m As Integer = UBound(RsResults)

        ' Column 34 holds the soil description chosen below; columns 1 to 33 mirror the RsResults
        ' fields in order.
        ReDim Results(m, 34)

        '' Mesh Information
        ReDim Pile_Z(m)
        ' Pile_Z uses the same layout as Coord_Z, with the count at index 0. This lets callers
        ' treat the returned array like any other depth list.
        Pile_Z(0) = m

        For i As Integer = 1 To m

            ' CInt rounds the depth to a whole number using round-half-to-even, so 2.5 becomes 2.
            ' Column 1 keeps the unrounded depth.
            Pile_Z(i) = CInt(RsResults(i).Depth)

            Results(i, 1) = CStr(RsResults(i).Depth)
            Results(i, 2) = CStr(RsResults(i).EffStress)
            Results(i, 3) = CStr(RsResults(i).Beta)
            Results(i, 4) = CStr(RsResults(i).Cohesion)
            Results(i, 5) = CStr(RsResults(i).Nt)
            Results(i, 6) = CStr(RsResults(i).rt)
            Results(i, 7) = CStr(RsResults(i).qc)
            Results(i, 8) = CStr(RsResults(i).fs)
            Results(i, 9) = CStr(RsResults(i).U2)
            Results(i, 10) = CStr(RsResults(i).qt)
            Results(i, 11) = CStr(RsResults(i).qE)
            Results(i, 12) = CStr(RsResults(i).Cs)
            Results(i, 13) = CStr(RsResults(i).Kf)
            Results(i, 14) = CStr(RsResults(i).Nk)
            Results(i, 15) = CStr(RsResults(i).Adhesion)
            Results(i, 16) = CStr(RsResults(i).Ct)
            Results(i, 17) = CStr(RsResults(i).Klcpc)
            Results(i, 18) = CStr(RsResults(i).Clcpc)
            Results(i, 19) = CStr(RsResults(i).SPT_Nindex)
            Results(i, 20) = CStr(RsResults(i).SPT_Ce)
            Results(i, 21) = CStr(RsResults(i).Meyerhof_n)
            Results(i, 22) = CStr(RsResults(i).Meyerhof_m)
            Results(i, 23) = CStr(RsResults(i).Decourt_Alpha)
            Results(i, 24) = CStr(RsResults(i).Decourt_Toe_K)
            Results(i, 25) = CStr(RsResults(i).ONeill_Beta)
            Results(i, 26) = CStr(RsResults(i).ONeill_ft)
            Results(i, 27) = CStr(RsResults(i).rs)
            Results(i, 28) = CStr(RsResults(i).Ass)
            Results(i, 29) = CStr(RsResults(i).rs_Ass)
            Results(i, 30) = CStr(RsResults(i).rst)
            Results(i, 31) = CStr(RsResults(i).Asst)
            Results(i, 32) = CStr(RsResults(i).rst_Asst)
            Results(i, 33) = CStr(RsResults(i).Total_Rs)

        Next

        ' The grid is filled first and converted in a second pass, each column with its own unit
        ' variable.
        For k As Integer = 1 To m
            Results(k, 1) = cVariables.xConvert_Double(Results(k, 1), 951, 2) 'Depth           
            Results(k, 2) = cVariables.xConvert_Double(Results(k, 2), 955, 2) 'Stresses
            Results(k, 3) = cVariables.xConvert_Double(Results(k, 3), 228, 2) 'Unitless
            Results(k, 4) = cVariables.xConvert_Double(Results(k, 4), 230, 2) 'kN/m2 Traditional
            Results(k, 5) = cVariables.xConvert_Double(Results(k, 5), 233, 2) 'Unitless
            Results(k, 6) = cVariables.xConvert_Double(Results(k, 6), 235, 2) 'kN/m2
            Results(k, 7) = cVariables.xConvert_Double(Results(k, 7), 185, 2) 'MPa
            Results(k, 8) = cVariables.xConvert_Double(Results(k, 8), 186, 2) 'kN/m2 Traditional
            Results(k, 9) = cVariables.xConvert_Double(Results(k, 9), 187, 2) 'kN/m2 Traditional
            Results(k, 10) = cVariables.xConvert_Double(Results(k, 10), 185, 2) 'ksf true stress
            Results(k, 11) = cVariables.xConvert_Double(Results(k, 11), 185, 2) 'ksf true stress
            Results(k, 12) = cVariables.xConvert_Double(Results(k, 12), 774, 2) 'Unitless
            Results(k, 13) = cVariables.xConvert_Double(Results(k, 13), 774, 2) 'Unitless
            Results(k, 14) = cVariables.xConvert_Double(Results(k, 14), 776, 2) 'Unitless
            Results(k, 15) = cVariables.xConvert_Double(Results(k, 15), 777, 2) 'Unitless
            Results(k, 16) = cVariables.xConvert_Double(Results(k, 16), 774, 2) 'Unitless
            Results(k, 17) = cVariables.xConvert_Double(Results(k, 17), 774, 2) 'Unitless
            Results(k, 18) = cVariables.xConvert_Double(Results(k, 18), 774, 2) 'Unitless
            Results(k, 19) = cVariables.xConvert_Double(Results(k, 19), 188, 2) 'Unitless
            Results(k, 20) = cVariables.xConvert_Double(Results(k, 20), 778, 2) 'MPa
            Results(k, 21) = cVariables.xConvert_Double(Results(k, 21), 955, 2) 'Stresses
            Results(k, 22) = cVariables.xConvert_Double(Results(k, 22), 955, 2) 'Stresses
            Results(k, 23) = cVariables.xConvert_Double(Results(k, 23), 955, 2) 'Stresses
            Results(k, 24) = cVariables.xConvert_Double(Results(k, 24), 955, 2) 'Stresses
            Results(k, 25) = cVariables.xConvert_Double(Results(k, 25), 228, 2) 'Unitless
            Results(k, 26) = cVariables.xConvert_Double(Results(k, 26), 228, 2) 'Unitless
            Results(k, 27) = cVariables.xConvert_Double(Results(k, 27), 955, 2) 'Stress
            Results(k, 28) = cVariables.xConvert_Double(Results(k, 28), 817, 2) 'Area
            Results(k, 29) = cVariables.xConvert_Double(Results(k, 29), 954, 2) '% Pile Section Area
            Results(k, 30) = cVariables.xConvert_Double(Results(k, 30), 955, 2) 'Stress
            Results(k, 31) = cVariables.xConvert_Double(Results(k, 31), 819, 2) 'Surface Area
            Results(k, 32) = cVariables.xConvert_Double(Results(k, 32), 954, 2) '% Pile Surface Area
            Results(k, 33) = cVariables.xConvert_Double(Results(k, 33), 954, 2) '% Pile Surface Area

            ' Column 34 is chosen from the raw RsResults Cs, not the converted column 12. Cs 0.08
            ' gives 80 and "Soft sensitive soils", Cs 0.5 gives 500 and matches no case, and Cs 2
            ' gives 2000 and "Sandy Silt". A value outside the listed cases leaves column 34
            ' unset.
            Select Case CInt(RsResults(k).Cs * 1000) 'temporary fix for floating point error when converting Cs = 0.08 to Int
                Case 0
                    Results(k, 34) = "N/A"
                    Continue For
                Case 80
                    Results(k, 34) = "Soft sensitive soils"
                    Continue For
                Case 50
                    Results(k, 34) = "Clay"
                    Continue For
                Case 25
                    Results(k, 34) = "Silty clay, stiff clay and silt"
                    Continue For
                Case 15
                    Results(k, 34) = "Sandy silt and silt"
                    Continue For
                Case 10
                    Results(k, 34) = "Fine sand or silty sand"
                    Continue For
                Case 5
                    Results(k, 34) = "Sand"
                    Continue For
                Case 4
                    Results(k, 34) = "Sand to sandy gravel"
                    Continue For
                Case 1000
                    Results(k, 34) = "Sand"
                    Continue For
                Case 2000
                    Results(k, 34) = "Sandy Silt"
                    Continue For
                Case 3000
                    Results(k, 34) = "Clayey Silt"
                    Continue For
                Case 4000
                    Results(k, 34) = "Clay"
                    Continue For
            End Select

        Next

        ' Save the number of rows
        Results(0, 0) = CStr(m)

        ' Pile_Z is the shared array rebuilt above and is returned as this table's depth list.
        Get_Results_Shaft_Resistance = Pile_Z

    End Function

    ''' <summary>
    ''' Follows the same two-pass pattern as Get_Results_Shaft_Resistance over RtResults, with 21
    ''' columns and no soil description.
    ''' </summary>
    Friend Function Get_Results_Toe_Resistance() As Integer()

        Dim m As Integer = UBound(RtResults)

        ReDim Results(m, 21)

        '' Mesh Information
        ReDim Pile_Z(m)
        Pile_Z(0) = m

        For i As Integer = 1 To m

            ' As in the shaft table, Pile_Z takes the depth rounded by CInt while column 1 keeps
            ' the exact value.
            Pile_Z(i) = CInt(RtResults(i).Depth)

            Results(i, 1) = CStr(RtResults(i).Depth)
            Results(i, 2) = CStr(RtResults(i).EffStress)
            Results(i, 3) = CStr(RtResults(i).Nt)
            Results(i, 4) = CStr(RtResults(i).qc)
            Results(i, 5) = CStr(RtResults(i).U2)
            Results(i, 6) = CStr(RtResults(i).qt)
            Results(i, 7) = CStr(RtResults(i).qE)
            Results(i, 8) = CStr(RtResults(i).qEg)
            Results(i, 9) = CStr(RtResults(i).qca)
            Results(i, 10) = CStr(RtResults(i).qcaa)
            Results(i, 11) = CStr(RtResults(i).Ct)
            Results(i, 12) = CStr(RtResults(i).Nk)
            Results(i, 13) = CStr(RtResults(i).Clcpc)
            Results(i, 14) = CStr(RtResults(i).SPT_Nindex)
            Results(i, 15) = CStr(RtResults(i).SPT_Ce)
            Results(i, 16) = CStr(RtResults(i).Meyerhof_m)
            Results(i, 17) = CStr(RtResults(i).Decourt_Toe_K)
            Results(i, 18) = CStr(RtResults(i).ONeill_ft)
            Results(i, 19) = CStr(RtResults(i).rt)
            Results(i, 20) = CStr(RtResults(i).At)
            Results(i, 21) = CStr(RtResults(i).Total_Rt)

        Next

        ' Each column is converted with its own unit variable after all rows are filled.
        For k As Integer = 1 To m
            Results(k, 1) = cVariables.xConvert_Double(Results(k, 1), 951, 2) 'Depth           
            Results(k, 2) = cVariables.xConvert_Double(Results(k, 2), 955, 2) 'Stress           
            Results(k, 3) = cVariables.xConvert_Double(Results(k, 3), 233, 2) 'Unitless
            Results(k, 4) = cVariables.xConvert_Double(Results(k, 4), 185, 2) 'MPa
            Results(k, 5) = cVariables.xConvert_Double(Results(k, 5), 187, 2) 'kN/m2 Traditional
            Results(k, 6) = cVariables.xConvert_Double(Results(k, 6), 185, 2) 'ksf
            Results(k, 7) = cVariables.xConvert_Double(Results(k, 7), 185, 2) 'true stress
            Results(k, 8) = cVariables.xConvert_Double(Results(k, 8), 185, 2) 'ksf true
            Results(k, 9) = cVariables.xConvert_Double(Results(k, 9), 185, 2) 'ksf true
            Results(k, 10) = cVariables.xConvert_Double(Results(k, 10), 185, 2) 'ksf true
            Results(k, 11) = cVariables.xConvert_Double(Results(k, 11), 774, 2) 'Unitless
            Results(k, 12) = cVariables.xConvert_Double(Results(k, 12), 774, 2) 'Unitless
            Results(k, 13) = cVariables.xConvert_Double(Results(k, 13), 774, 2) 'Unitless
            Results(k, 14) = cVariables.xConvert_Double(Results(k, 14), 188, 2) 'Unitless
            Results(k, 15) = cVariables.xConvert_Double(Results(k, 15), 778, 2) 'MPa
            Results(k, 16) = cVariables.xConvert_Double(Results(k, 16), 955, 2) 'Stress
            Results(k, 17) = cVariables.xConvert_Double(Results(k, 17), 955, 2) 'Stress
            Results(k, 18) = cVariables.xConvert_Double(Results(k, 18), 228, 2) 'Unitless
            Results(k, 19) = cVariables.xConvert_Double(Results(k, 19), 235, 2) 'kN/m2
            Results(k, 20) = cVariables.xConvert_Double(Results(k, 20), 819, 2) 'Area
            Results(k, 21) = cVariables.xConvert_Double(Results(k, 21), 954, 2) '% Pile Surface Area
        Next

        ' Save the number of rows
        Results(0, 0) = CStr(m)

        Get_Results_Toe_Resistance = Pile_Z

    End Function

    ''' <summary>
    ''' Builds the residual-load table for one pile down to its own depth node. Columns 2 to 4 hold
    ''' calculations 308, 311 and 312 at the chosen time node. The pile is the PileList entry whose
    ''' index comes from base variable 351. Pile_Z is rebuilt as the mesh cut off at that pile's
    ''' DepthID and returned.
    ''' </summary>
    Friend Function Get_Results_Pile_Residual() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim ZMesh_Max As Integer
        Dim TimePeriodID As Integer
        Dim GroupID As Integer
        Dim nMax As Integer

        Dim ResStress As String
        Dim ShaftRes As String
        Dim ShoulderRes As String
        Dim ToeRes As String
        Dim EmbedRes As String

        Dim CalcID As Integer
        Dim MeshNo As Integer
        Dim MeshT As Integer

        Dim MeshZ As Integer
        Dim MeshZ_Max As Integer

        Try

            TimePeriodID = CInt(cVariables.Get_Base_Variable(351, 0, 0, 1)) ' Residual Load XY
            ' The input value is used directly as a PileList index. A value outside the list's
            ' bounds throws into the Catch.
            nMax = PileList(TimePeriodID).DepthID
            ReDim Pile_Z(nMax)
            ' Copies Coord_Z entries 0 to nMax, then replaces entry 0 with nMax, so Pile_Z has
            ' Coord_Z's layout but stops at the pile. With Coord_Z = {4, 0, 2, 5, 9} and DepthID
            ' 3, Pile_Z becomes {3, 0, 2, 5} and MeshNo is 5.
            Array.Copy(Coord_Z, Pile_Z, nMax + 1)
            Pile_Z(0) = nMax
            MeshNo = Pile_Z(nMax)
            ' Eight columns are allocated, but only columns 1 to 4 are written.
            ReDim Results(nMax, 8)

            GroupID = PileList(TimePeriodID).GroupID 'GeoNodeID
            Dim PeriodID As Integer = CInt(cVariables.Get_Base_Variable(354, 0, 0, 1)) ' Residual Load
            MeshT = 0 '' Apply only to infinite long-period solution
            If PeriodID = 2 Then MeshT = 3650001

            SelectStr &= "fGroupID = " & GroupID
            SelectStr &= " AND fMeshT = " & MeshT
            ' fMeshZ <= MeshNo keeps results deeper than the pile out of the table.
            SelectStr &= " AND fMeshZ <= " & MeshNo
            SelectStr &= " AND (fCalcID = " & 308
            SelectStr &= " OR fCalcID = " & 311
            SelectStr &= " OR fCalcID = " & 312 & ")"

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

            MeshZ = 1
            For j As Integer = 0 To tRows.Count - 1

                Dim mz As Integer = CInt(tRows(j)("fMeshZ"))

                If mz > Coord_Z(MeshZ) Then
                    Do
                        Results(MeshZ, 1) = CStr(Coord_Z(MeshZ))
                        MeshZ += 1
                    Loop While mz <> Coord_Z(MeshZ)
                End If

                ' Filling stops once the walk passes the pile's last node, which keeps every write
                ' within the nMax rows of Results.
                If MeshZ > nMax Then Exit For
                Results(MeshZ, 1) = CStr(mz)

                ResStress = CStr(tRows(j)("fValue"))
                CalcID = CInt(tRows(j)("fCalcID"))
                MeshT = CInt(tRows(j)("fMeshT"))

                ' Each calculation ID has its own column, so the three results at one depth fill
                ' one row side by side.
                If CalcID = 308 Then Results(MeshZ, 2) = ResStress 'Qn All Piles
                If CalcID = 311 Then Results(MeshZ, 3) = ResStress 'Qd Single Pile
                If CalcID = 312 Then Results(MeshZ, 4) = ResStress 'Qn Multi-pile Raft

            Next

            ' Nodes between the last result and the pile's last node get their depths filled in,
            ' with no values.
            For Mz As Integer = MeshZ To nMax
                Results(Mz, 1) = CStr(Coord_Z(Mz))
            Next

            ' Display using the local units of the application
            For Mz As Integer = 1 To nMax
                Results(Mz, 1) = cVariables.xConvert_Double(Results(Mz, 1), 951, 2) 'Depth
                Results(Mz, 2) = cVariables.xConvert_Double(Results(Mz, 2), 954, 2) 'Total Force
                Results(Mz, 3) = cVariables.xConvert_Double(Results(Mz, 3), 954, 2) 'Total Force
                Results(Mz, 4) = cVariables.xConvert_Double(Results(Mz, 4), 954, 2) 'Total Force
            Next

            Results(0, 0) = CStr(nMax)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Pile_Residual()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_Pile_Residual = Pile_Z

    End Function

    ''' <summary>
    ''' Builds the same pile-depth table as Get_Results_Pile_Residual, but always for PileList(1),
    ''' with calculations 301 and 305 to 310 in columns 2 to 8.
    ''' </summary>
    Friend Function Get_Results_Pile_Resistance() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim ZMesh_Max As Integer
        Dim GroupID As Integer
        Dim nMax As Integer
        Dim MeshNo As Integer
        Dim MeshT As Integer

        Dim ResStress As String
        Dim ShaftRes As String
        Dim ShoulderRes As String
        Dim ToeRes As String
        Dim EmbedRes As String

        Dim CalcID As Integer
        Dim MeshZ As Integer
        Dim MeshZ_Max As Integer

        Try

            nMax = PileList(1).DepthID
            ReDim Pile_Z(nMax)
            Array.Copy(Coord_Z, Pile_Z, nMax + 1)
            Pile_Z(0) = nMax
            MeshNo = Pile_Z(nMax)
            ReDim Results(nMax, 8)

            GroupID = PileList(1).GroupID 'GeoNodeID
            Dim PeriodID As Integer = CInt(cVariables.Get_Base_Variable(354, 0, 0, 1)) ' Residual Load
            MeshT = 0 '' Apply only to infinite long-period solution
            If PeriodID = 2 Then MeshT = 3650001

            SelectStr &= "fGroupID = " & GroupID
            SelectStr &= " AND fMeshT = " & MeshT
            SelectStr &= " AND fMeshZ <= " & MeshNo
            ' The calculations at one depth are spread across one row, one column per ID, in the
            ' order of the If lines below.
            SelectStr &= " AND (fCalcID = " & 301
            SelectStr &= " OR fCalcID = " & 305
            SelectStr &= " OR fCalcID = " & 306
            SelectStr &= " OR fCalcID = " & 307
            SelectStr &= " OR fCalcID = " & 308
            SelectStr &= " OR fCalcID = " & 309
            SelectStr &= " OR fCalcID = " & 310 & ")"

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

            MeshZ = 1
            For j As Integer = 0 To tRows.Count - 1

                Dim mz As Integer = CInt(tRows(j)("fMeshZ"))

                If mz > Coord_Z(MeshZ) Then
                    Do
                        Results(MeshZ, 1) = CStr(Coord_Z(MeshZ))
                        MeshZ += 1
                    Loop While mz <> Coord_Z(MeshZ)
                End If

                If MeshZ > nMax Then Exit For
                Results(MeshZ, 1) = CStr(mz)

                ResStress = CStr(tRows(j)("fValue"))
                CalcID = CInt(tRows(j)("fCalcID"))
                MeshT = CInt(tRows(j)("fMeshT"))

                If CalcID = 301 Then Results(MeshZ, 2) = ResStress 'Rs All Piles Unit
                If CalcID = 305 Then Results(MeshZ, 3) = ResStress 'Rt All Piles Unit
                If CalcID = 306 Then Results(MeshZ, 4) = ResStress 'Qcomp All Piles Unit
                If CalcID = 307 Then Results(MeshZ, 5) = ResStress 'qu All Piles Unit
                If CalcID = 308 Then Results(MeshZ, 6) = ResStress 'Qn All Piles
                If CalcID = 309 Then Results(MeshZ, 7) = ResStress 'Ru All Piles
                If CalcID = 310 Then Results(MeshZ, 8) = ResStress 'FS All Piles

            Next

            For Mz As Integer = MeshZ To nMax
                Results(Mz, 1) = CStr(Coord_Z(Mz))
            Next

            ' Display using the local units of the application
            For Mz As Integer = 1 To nMax
                Results(Mz, 1) = cVariables.xConvert_Double(Results(Mz, 1), 951, 2) 'Depth
                ' Columns 2 and 7 are converted with a different unit variable from columns 3 to
                ' 6, as the trailing notes show.
                Results(Mz, 2) = cVariables.xConvert_Double(Results(Mz, 2), 955, 2) 'Stresses
                Results(Mz, 3) = cVariables.xConvert_Double(Results(Mz, 3), 954, 2) 'Total Force
                Results(Mz, 4) = cVariables.xConvert_Double(Results(Mz, 4), 954, 2) 'Total Force
                Results(Mz, 5) = cVariables.xConvert_Double(Results(Mz, 5), 954, 2) 'Total Force
                Results(Mz, 6) = cVariables.xConvert_Double(Results(Mz, 6), 954, 2) 'Total Force
                Results(Mz, 7) = cVariables.xConvert_Double(Results(Mz, 7), 955, 2) 'Stresses
                Results(Mz, 8) = cVariables.xConvert_Double(Results(Mz, 8), 228, 2) 'Unitless
            Next

            Results(0, 0) = CStr(nMax)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Pile_Resistance()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_Pile_Resistance = Pile_Z

    End Function

    ''' <summary>
    ''' Uses the same pile-depth pattern for calculations 313 to 316 in columns 2 to 5. Columns 6 to
    ''' 8 are never written.
    ''' </summary>
    Friend Function Get_Results_Embedment_Analysis() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim ZMesh_Max As Integer
        Dim GroupID As Integer
        Dim nMax As Integer
        Dim MeshNo As Integer
        Dim MeshT As Integer

        Dim elz, qucZ, aucZ As String

        Dim CalcID As Integer
        Dim MeshZ As Integer
        Dim MeshZ_Max As Integer

        Try

            nMax = PileList(1).DepthID
            ReDim Pile_Z(nMax)
            Array.Copy(Coord_Z, Pile_Z, nMax + 1)
            Pile_Z(0) = nMax
            MeshNo = Pile_Z(nMax)
            ReDim Results(nMax, 8)

            GroupID = PileList(1).GroupID 'GeoNodeID
            Dim PeriodID As Integer = CInt(cVariables.Get_Base_Variable(354, 0, 0, 1)) ' Residual Load
            MeshT = 0 '' Apply only to infinite long-period solution
            If PeriodID = 2 Then MeshT = 3650001

            SelectStr &= "fGroupID = " & GroupID
            SelectStr &= " AND fMeshT = " & MeshT
            SelectStr &= " AND fMeshZ <= " & MeshNo
            SelectStr &= " AND (fCalcID = " & 313
            SelectStr &= " OR fCalcID = " & 314
            SelectStr &= " OR fCalcID = " & 315
            SelectStr &= " OR fCalcID = " & 316 & ")"

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

            MeshZ = 1
            For j As Integer = 0 To tRows.Count - 1

                Dim mz As Integer = CInt(tRows(j)("fMeshZ"))

                If mz > Coord_Z(MeshZ) Then
                    Do
                        Results(MeshZ, 1) = CStr(Coord_Z(MeshZ))
                        MeshZ += 1
                    Loop While mz <> Coord_Z(MeshZ)
                End If

                If MeshZ > nMax Then Exit For
                Results(MeshZ, 1) = CStr(mz)

                elz = CStr(tRows(j)("fValue"))
                CalcID = CInt(tRows(j)("fCalcID"))
                MeshT = CInt(tRows(j)("fMeshT"))

                ' Each ID writes only its own column, so a missing calculation leaves that cell
                ' unset for the row.
                If CalcID = 313 Then Results(MeshZ, 2) = elz 'Psi_uc All Piles
                If CalcID = 314 Then Results(MeshZ, 3) = elz 'Phi_u All Piles
                If CalcID = 315 Then Results(MeshZ, 4) = elz 'NSRe All Piles
                If CalcID = 316 Then Results(MeshZ, 5) = elz 'ZNSRe All Piles

            Next

            For Mz As Integer = MeshZ To nMax
                Results(Mz, 1) = CStr(Coord_Z(Mz))
            Next

            ' Display using the local units of the application
            For Mz As Integer = 1 To nMax
                Results(Mz, 1) = cVariables.xConvert_Double(Results(Mz, 1), 951, 2) 'Depth
                Results(Mz, 2) = cVariables.xConvert_Double(Results(Mz, 2), 954, 2) 'Strains
                Results(Mz, 3) = cVariables.xConvert_Double(Results(Mz, 3), 954, 2) 'Strains
                Results(Mz, 4) = cVariables.xConvert_Double(Results(Mz, 4), 954, 2) 'Strains
                Results(Mz, 5) = cVariables.xConvert_Double(Results(Mz, 5), 953, 2) 'Ratio Unitless
                ' The 1000 limit is tested on the converted display value, so it depends on the
                ' unit that variable 953 converts to. A converted 1500 is shown as "> 1,000".
                If CDbl(Results(Mz, 5)) > 1000.0# Then
                    Results(Mz, 5) = "> 1,000"
                End If
            Next

            Results(0, 0) = CStr(nMax)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Embedment_Analysis()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_Embedment_Analysis = Pile_Z

    End Function

    ''' <summary>
    ''' Uses the same pile-depth pattern for calculations 317, 318, 319 and 308 in columns 2 to 5.
    ''' Calculation 308 is also read by the residual and resistance tables.
    ''' </summary>
    Friend Function Get_Results_Neutral_Plane() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim ZMesh_Max As Integer
        Dim GroupID As Integer
        Dim nMax As Integer
        Dim MeshNo As Integer
        Dim MeshT As Integer

        Dim elz, qucZ, aucZ As String

        Dim CalcID As Integer
        Dim MeshZ As Integer
        Dim MeshZ_Max As Integer

        Try

            nMax = PileList(1).DepthID
            ReDim Pile_Z(nMax)
            Array.Copy(Coord_Z, Pile_Z, nMax + 1)
            Pile_Z(0) = nMax
            MeshNo = Pile_Z(nMax)
            ReDim Results(nMax, 8)

            GroupID = PileList(1).GroupID 'GeoNodeID
            Dim PeriodID As Integer = CInt(cVariables.Get_Base_Variable(354, 0, 0, 1)) ' Residual Load
            MeshT = 0 '' Apply only to infinite long-period solution
            If PeriodID = 2 Then MeshT = 3650001

            SelectStr &= "fGroupID = " & GroupID
            SelectStr &= " AND fMeshT = " & MeshT
            SelectStr &= " AND fMeshZ <= " & MeshNo
            SelectStr &= " AND (fCalcID = " & 317
            SelectStr &= " OR fCalcID = " & 318
            SelectStr &= " OR fCalcID = " & 308 '' Need Qn All Pile Unit Load
            SelectStr &= " OR fCalcID = " & 319 & ")"

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

            MeshZ = 1
            For j As Integer = 0 To tRows.Count - 1

                Dim mz As Integer = CInt(tRows(j)("fMeshZ"))

                If mz > Coord_Z(MeshZ) Then
                    Do
                        Results(MeshZ, 1) = CStr(Coord_Z(MeshZ))
                        MeshZ += 1
                    Loop While mz <> Coord_Z(MeshZ)
                End If

                If MeshZ > nMax Then Exit For
                Results(MeshZ, 1) = CStr(mz)

                elz = CStr(tRows(j)("fValue"))
                CalcID = CInt(tRows(j)("fCalcID"))
                MeshT = CInt(tRows(j)("fMeshT"))

                ' These columns are placed by ID, not by the order of the IDs in the filter.
                If CalcID = 317 Then Results(MeshZ, 2) = elz 'Sigmaz All Piles
                If CalcID = 318 Then Results(MeshZ, 3) = elz 'defz All Piles
                If CalcID = 308 Then Results(MeshZ, 4) = elz 'Qn All Piles
                If CalcID = 319 Then Results(MeshZ, 5) = elz 'Fs All Piles

            Next

            For Mz As Integer = MeshZ To nMax
                Results(Mz, 1) = CStr(Coord_Z(Mz))
            Next

            ' Display using the local units of the application
            For Mz As Integer = 1 To nMax
                Results(Mz, 1) = cVariables.xConvert_Double(Results(Mz, 1), 951, 2) 'Depth
                Results(Mz, 2) = cVariables.xConvert_Double(Results(Mz, 2), 954, 2) 'Strains
                Results(Mz, 3) = cVariables.xConvert_Double(Results(Mz, 3), 954, 2) 'Strains
                Results(Mz, 4) = cVariables.xConvert_Double(Results(Mz, 4), 954, 2) 'Strains
                Results(Mz, 5) = cVariables.xConvert_Double(Results(Mz, 5), 953, 2) 'Ratio Unitless
            Next

            Results(0, 0) = CStr(nMax)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Neutral_Plane()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_Neutral_Plane = Pile_Z

    End Function

    ''' <summary>
    ''' Builds a full-mesh settlement table for the first pile's position. Unlike the pile tables,
    ''' its rows run to Coord_Z(0), and columns 6 to 9 show a dash below the pile's DepthID. Graph
    ''' switches the unit variable for the two settlement columns, 5 and 9, to 960.
    ''' </summary>
    Friend Function Get_Results_Settlement(Optional ByVal Graph As Boolean = False) As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim MeshZ_Max As Integer
        Dim MeshZ_NP As Integer

        Dim DisTotal_V, DisForce_V, DisPile_Y, Settle_Y, SltSoil_V As String

        Dim XYID As Integer
        Dim MeshZ, CalcID As Integer
        Dim MeshT As Integer

        Try

            MeshZ_Max = Coord_Z(0)
            ReDim Results(MeshZ_Max, 10)

            XYID = PileList(1).XYID
            ' DepthID is not used to limit the query. It only decides below which node columns 6
            ' to 9 are replaced by dashes.
            MeshZ_NP = PileList(1).DepthID

            ' The filter selects by position, not by group, so results from every group stored at
            ' this XYID are included.
            SelectStr &= "fXYID = " & XYID
            SelectStr &= " AND (fCalcID = " & 203
            SelectStr &= " OR fCalcID = " & 320
            SelectStr &= " OR fCalcID = " & 321
            SelectStr &= " OR fCalcID = " & 306
            SelectStr &= " OR fCalcID = " & 322
            SelectStr &= " OR fCalcID = " & 323
            SelectStr &= " OR fCalcID = " & 324 & ")"

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

            MeshZ = 1
            For j As Integer = 0 To tRows.Count - 1

                Dim mz As Integer = CInt(tRows(j)("fMeshZ"))

                If mz > Coord_Z(MeshZ) Then
                    Do
                        Results(MeshZ, 1) = CStr(Coord_Z(MeshZ))
                        MeshZ += 1
                    Loop While mz <> Coord_Z(MeshZ)
                End If
                Results(MeshZ, 1) = CStr(mz)

                DisTotal_V = CStr(tRows(j)("fValue"))
                CalcID = CInt(tRows(j)("fCalcID"))
                MeshT = CInt(tRows(j)("fMeshT"))

                Select Case CalcID

                    Case 203
                        ' Calculation 203 is split by time node into columns 2 and 3. The other
                        ' calculations accept any fMeshT, and a later row at the same depth
                        ' overwrites an earlier one.
                        If MeshT = 0 Then Results(MeshZ, 2) = DisTotal_V
                        If MeshT = 3650001 Then Results(MeshZ, 3) = DisTotal_V
                    Case 320
                        Results(MeshZ, 4) = DisTotal_V
                    Case 321
                        Results(MeshZ, 5) = DisTotal_V
                    Case 306
                        Results(MeshZ, 6) = DisTotal_V
                    Case 322
                        Results(MeshZ, 7) = DisTotal_V
                    Case 323
                        Results(MeshZ, 8) = DisTotal_V
                    Case 324
                        Results(MeshZ, 9) = DisTotal_V

                End Select

            Next

            For Mz As Integer = MeshZ To MeshZ_Max
                Results(Mz, 1) = CStr(Coord_Z(Mz))
            Next

            ' Display using the local units of the application
            For Mz As Integer = 1 To MeshZ_Max
                Results(Mz, 1) = cVariables.xConvert_Double(Results(Mz, 1), 951, 2) 'Depth
                Results(Mz, 2) = cVariables.xConvert_Double(Results(Mz, 2), 955, 2) 'kN/m2
                Results(Mz, 3) = cVariables.xConvert_Double(Results(Mz, 3), 955, 2) 'kN/m2
                Results(Mz, 4) = cVariables.xConvert_Double(Results(Mz, 4), 958, 2) 'Displ
                If Not Graph Then
                    ' Graph changes only the unit used for display; the same raw value is
                    ' converted either way.
                    Results(Mz, 5) = cVariables.xConvert_Double(Results(Mz, 5), 959, 2) 'Settlement
                Else
                    Results(Mz, 5) = cVariables.xConvert_Double(Results(Mz, 5), 960, 2) 'Settlement
                End If
                Results(Mz, 6) = cVariables.xConvert_Double(Results(Mz, 6), 954, 2) 'Kips
                ' The dash is applied after conversion, so the converted value is discarded for
                ' nodes below the pile.
                If Mz > MeshZ_NP Then Results(Mz, 6) = "-"
                Results(Mz, 7) = cVariables.xConvert_Double(Results(Mz, 7), 956, 2) 'Force
                If Mz > MeshZ_NP Then Results(Mz, 7) = "-"
                Results(Mz, 8) = cVariables.xConvert_Double(Results(Mz, 8), 957, 2) 'Weight
                If Mz > MeshZ_NP Then Results(Mz, 8) = "-"
                If Not Graph Then
                    Results(Mz, 9) = cVariables.xConvert_Double(Results(Mz, 9), 952, 2) 'Settlement
                Else
                    Results(Mz, 9) = cVariables.xConvert_Double(Results(Mz, 9), 960, 2) 'Settlement
                End If
                If Mz > MeshZ_NP Then Results(Mz, 9) = "-"
            Next

            ' Save the number of rows
            Results(0, 0) = CStr(MeshZ_Max)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Settlement()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_Settlement = Coord_Z

    End Function

    ''' <summary>
    ''' Builds a pile-depth table for calculations 210 to 215 in columns 2 to 7, with no time-node
    ''' filter. If a calculation has rows at several fMeshT values for one depth, the last one read
    ''' fills the cell.
    ''' </summary>
    Friend Function Get_Results_Pile_Profile() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""

        Dim TimePeriodID As Integer
        Dim ZMesh_Max As Integer
        Dim GroupID As Integer
        Dim nMax As Integer
        Dim MeshNo As Integer
        Dim MeshT As Integer

        ' Select appropriate depth
        Dim mlz, qczN, qczP, qcaz, qcazd, Nptz As String

        Dim CalcID As Integer
        Dim MeshZ As Integer
        Dim MeshZ_Max As Integer

        Try

            ' Find depth
            nMax = PileList(1).DepthID
            ' Store depth
            ReDim Pile_Z(nMax)
            Array.Copy(Coord_Z, Pile_Z, nMax + 1)
            Pile_Z(0) = nMax
            ' Find number
            MeshNo = Pile_Z(nMax)
            ReDim Results(nMax, 8)

            GroupID = PileList(1).GroupID 'GeoNodeID

            SelectStr &= "fGroupID = " & GroupID
            ' Without a MeshT condition, this filter differs from the residual, resistance,
            ' embedment and neutral-plane queries.
            SelectStr &= " AND fMeshZ <= " & MeshNo
            SelectStr &= " AND (fCalcID = " & 210
            SelectStr &= " OR fCalcID = " & 211
            SelectStr &= " OR fCalcID = " & 212
            SelectStr &= " OR fCalcID = " & 213
            SelectStr &= " OR fCalcID = " & 214
            SelectStr &= " OR fCalcID = " & 215 & ")"

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fMeshZ ASC")

            MeshZ = 1
            For j As Integer = 0 To tRows.Count - 1

                Dim mz As Integer = CInt(tRows(j)("fMeshZ"))

                If mz > Coord_Z(MeshZ) Then
                    Do
                        Results(MeshZ, 1) = CStr(Coord_Z(MeshZ))
                        MeshZ += 1
                    Loop While mz <> Coord_Z(MeshZ)
                End If

                If MeshZ > nMax Then Exit For
                Results(MeshZ, 1) = CStr(mz)

                mlz = CStr(tRows(j)("fValue"))
                CalcID = CInt(tRows(j)("fCalcID"))
                MeshT = CInt(tRows(j)("fMeshT"))

                If CalcID = 210 Then Results(MeshZ, 2) = mlz 'z All Piles
                If CalcID = 211 Then Results(MeshZ, 3) = mlz 'FN All Piles
                If CalcID = 212 Then Results(MeshZ, 4) = mlz 'sigVp All Piles
                If CalcID = 213 Then Results(MeshZ, 5) = mlz 'Rs All Piles
                If CalcID = 214 Then Results(MeshZ, 6) = mlz 'Rt All Piles
                If CalcID = 215 Then Results(MeshZ, 7) = mlz 'Al All Piles

            Next

            For Mz As Integer = MeshZ To nMax
                Results(Mz, 1) = CStr(Coord_Z(Mz))
            Next

            ' Display using the local units of the application
            For Mz As Integer = 1 To nMax
                Results(Mz, 1) = cVariables.xConvert_Double(Results(Mz, 1), 951, 2) 'All Piles
                ' The zero test runs on the unconverted value. A raw zero, or a cell that received
                ' no value, which converts to 0, is shown as a dash instead of being converted.
                If CDbl(Results(Mz, 2)) = 0.0# Then
                    Results(Mz, 2) = "-"
                Else
                    Results(Mz, 2) = cVariables.xConvert_Double(Results(Mz, 2), 816, 2) 'All Piles
                End If
                Results(Mz, 3) = cVariables.xConvert_Double(Results(Mz, 3), 817, 2) 'All Piles
                Results(Mz, 4) = cVariables.xConvert_Double(Results(Mz, 4), 818, 2) 'All Piles
                Results(Mz, 5) = cVariables.xConvert_Double(Results(Mz, 5), 819, 2) 'All Piles
                Results(Mz, 6) = cVariables.xConvert_Double(Results(Mz, 6), 819, 2) 'All Piles
                Results(Mz, 7) = cVariables.xConvert_Double(Results(Mz, 7), 820, 2) 'All Piles
            Next

            Results(0, 0) = CStr(nMax)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Pile_Profile()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_Pile_Profile = Pile_Z

    End Function

    ''' <summary>
    ''' Rebuilds per-increment test readings from calculations 330 to 336, stored in groups of seven
    ''' rows. With the rows sorted by fID, which is the order they were added, each 330 row names
    ''' the increment whose Results row the following rows fill. Returns an integer array holding
    ''' IncMax at index 0 and zeros elsewhere.
    ''' </summary>
    Friend Function Get_Results_Head_Down_Test() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""
        Dim CalcID As Integer
        Dim GroupID As Integer
        Dim Val As String

        Dim TestID, IncID, IncMax As Integer
        Dim TestData() As Integer

        Dim iCount As Integer
        Dim j As Integer

        ' Small arrays are assigned before the Try, so a failure before the ReDim below still
        ' leaves Results and the return value allocated.
        Results = New String(1, 1) {}
        TestData = New Integer(1) {}

        Try

            ' Get the GeoNodeID
            GroupID = PileList(1).GroupID

            SelectStr &= "fGroupID = " & GroupID
            SelectStr &= " AND (fCalcID = " & 330
            SelectStr &= " OR fCalcID = " & 331
            SelectStr &= " OR fCalcID = " & 332
            SelectStr &= " OR fCalcID = " & 333
            SelectStr &= " OR fCalcID = " & 334
            SelectStr &= " OR fCalcID = " & 335
            SelectStr &= " OR fCalcID = " & 336 & ")"

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fID ASC")

            ' Dimension the correct number of rows
            iCount = tRows.Count
            ' Total Test
            IncMax = tRows.Count \ 7
            ' Integer division by seven, the number of calculation IDs per increment: 21 rows give
            ' 3 increments, and so do 23 rows, though the two extra rows are still read.
            ReDim Results(IncMax, 6)
            ReDim TestData(IncMax)
            TestData(0) = IncMax

            ' Loop through all subrecords and build up the dataset.Table
            IncID = 1
            For i As Integer = 0 To tRows.Count - 1

                Val = CStr(tRows(i)("fValue"))
                CalcID = CInt(tRows(i)("fCalcID"))

                ' A 330 row must come before its companions in fID order, and its value must lie
                ' between 1 and IncMax or the writes below throw into the Catch. Before the first
                ' 330 row, IncID is 1.
                If CalcID = 330 Then IncID = CInt(Val)
                If CalcID = 331 Then Results(IncID, 1) = Val
                If CalcID = 332 Then Results(IncID, 2) = Val
                ' Columns follow display order rather than ID order: 334 goes to column 3, 336 to
                ' column 4, 335 to column 5 and 333 to column 6.
                If CalcID = 334 Then Results(IncID, 3) = Val
                If CalcID = 336 Then Results(IncID, 4) = Val
                If CalcID = 335 Then Results(IncID, 5) = Val
                If CalcID = 333 Then Results(IncID, 6) = Val
            Next

            ' IncID is reused as the loop counter once the increment numbers are no longer needed.
            For IncID = 1 To IncMax
                Results(IncID, 1) = cVariables.xConvert_Double(Results(IncID, 1), 954, 2) 'Strains
                Results(IncID, 2) = cVariables.xConvert_Double(Results(IncID, 2), 954, 2) 'Strains
                Results(IncID, 3) = cVariables.xConvert_Double(Results(IncID, 3), 954, 2) 'Strains
                Results(IncID, 4) = cVariables.xConvert_Double(Results(IncID, 4), 956, 2) 'Force
                Results(IncID, 5) = cVariables.xConvert_Double(Results(IncID, 5), 956, 2) 'Force
                Results(IncID, 6) = cVariables.xConvert_Double(Results(IncID, 6), 956, 2) 'Force
            Next

            ' Save the number of rows
            Results(0, 0) = CStr(IncMax)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_Head_Down_Test()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        ' TestData carries only the increment count. The readings themselves are returned through
        ' Results.
        Get_Results_Head_Down_Test = TestData

    End Function

    ''' <summary>
    ''' Uses the same increment scheme as Get_Results_Head_Down_Test with eleven IDs, 340 to 350.
    ''' Calculation 340 names the increment, and 341 to 350 go to columns 1 to 10 in ID order.
    ''' </summary>
    Friend Function Get_Results_O_Cell_Test() As Integer()
        ' Explicit declarations
        Dim SelectStr As String = ""
        Dim CalcID As Integer
        Dim GroupID As Integer
        Dim Val As String

        Dim TestID, IncID, IncMax As Integer
        Dim TestData() As Integer

        Dim i As Integer

        Results = New String(1, 1) {}
        TestData = New Integer(1) {}

        Try

            ' Get the GeoNodeID
            GroupID = PileList(1).GroupID

            SelectStr &= "fGroupID = " & GroupID
            SelectStr &= " AND (fCalcID = " & 340
            SelectStr &= " OR fCalcID = " & 341
            SelectStr &= " OR fCalcID = " & 342
            SelectStr &= " OR fCalcID = " & 343
            SelectStr &= " OR fCalcID = " & 344
            SelectStr &= " OR fCalcID = " & 345
            SelectStr &= " OR fCalcID = " & 346
            SelectStr &= " OR fCalcID = " & 347
            SelectStr &= " OR fCalcID = " & 348
            SelectStr &= " OR fCalcID = " & 349
            SelectStr &= " OR fCalcID = " & 350 & ")"

            ' Requery
            Dim tRows() As DataRow = ds.Tables("tResults").Select(SelectStr, "fID ASC")

            ' Total Test
            IncMax = tRows.Count \ 11
            ' For example, 33 rows give 3 increments. Leftover rows beyond a multiple of eleven
            ' are still read.
            ReDim Results(IncMax, 10)
            ReDim TestData(IncMax)
            TestData(0) = IncMax

            ' Loop through all subrecords and build up the dataset.Table
            IncID = 1
            For i = 0 To tRows.Count - 1

                Val = CStr(tRows(i)("fValue"))
                CalcID = CInt(tRows(i)("fCalcID"))

                ' As in the head-down test, the increment number must precede its readings in fID
                ' order and must stay within 1 to IncMax.
                If CalcID = 340 Then IncID = CInt(Val)
                If CalcID = 341 Then Results(IncID, 1) = Val
                If CalcID = 342 Then Results(IncID, 2) = Val
                If CalcID = 343 Then Results(IncID, 3) = Val
                If CalcID = 344 Then Results(IncID, 4) = Val
                If CalcID = 345 Then Results(IncID, 5) = Val
                If CalcID = 346 Then Results(IncID, 6) = Val
                If CalcID = 347 Then Results(IncID, 7) = Val
                If CalcID = 348 Then Results(IncID, 8) = Val
                If CalcID = 349 Then Results(IncID, 9) = Val
                If CalcID = 350 Then Results(IncID, 10) = Val
            Next

            For IncID = 1 To IncMax
                Results(IncID, 1) = cVariables.xConvert_Double(Results(IncID, 1), 954, 2) 'Strains
                Results(IncID, 2) = cVariables.xConvert_Double(Results(IncID, 2), 956, 2) 'Force
                Results(IncID, 3) = cVariables.xConvert_Double(Results(IncID, 3), 954, 2) 'Strains
                Results(IncID, 4) = cVariables.xConvert_Double(Results(IncID, 4), 956, 2) 'Force
                Results(IncID, 5) = cVariables.xConvert_Double(Results(IncID, 5), 956, 2) 'Force
                Results(IncID, 6) = cVariables.xConvert_Double(Results(IncID, 6), 954, 2) 'Strains
                Results(IncID, 7) = cVariables.xConvert_Double(Results(IncID, 7), 956, 2) 'Force
                Results(IncID, 8) = cVariables.xConvert_Double(Results(IncID, 8), 956, 2) 'Force
                Results(IncID, 9) = cVariables.xConvert_Double(Results(IncID, 9), 956, 2) 'Force
                Results(IncID, 10) = cVariables.xConvert_Double(Results(IncID, 10), 954, 2) 'Strains
            Next

            ' Save the number of rows
            Results(0, 0) = CStr(IncMax)

        Catch ex As Exception
            AppLog.Add("Error in Get_Results_O_Cell_Test()...")
            AppLog.Add("...Query: " & SelectStr)
            AppLog.Add("...Exception: " & ex.Message)

            Dim ErrMsg As String = "Error while attempting to update Dataset. "
            ErrMsg &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."

            AppLog.Add("..." & ErrMsg)

            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Dataset Error")

        Finally

            '// Dispose of anything necessary

        End Try

        Get_Results_O_Cell_Test = TestData

    End Function

    ''' <summary>
    ''' Empties every table in ds while keeping its schema and the adapters. Rows removed this way
    ''' are not marked deleted, so a later Update_Disconnected_Dataset does not remove them from the
    ''' database. Table_NextID is not reset either, so new fIDs continue from the old maximum.
    ''' </summary>
    Friend Sub Clear_Results_DataSet()

        ds.Clear()

    End Sub

#End Region

End Class
