' Keeps per-user settings and a list of recent projects in a DataSet that is filled from a Jet
' database, with one OleDbDataAdapter per table. Initialize_Dataset must run first: it fills every
' table, records the highest fID in each, and attaches a command builder to each adapter. The
' getters and setters then read and change only the in-memory rows. Nothing reaches the file until
' Update_Disconnected_Dataset pushes the pending inserts, updates and deletes, table by table.
' Setting values are split across four typed tables, chosen by each variable's VarType, and each
' row is keyed by variable, group and array ID; recent projects are ordered by fID with the
' largest on top.
Option Strict On
Imports System.Data.OleDb

Public Class clsUser_Defaults
    '-----------------------------------------------------------------------
    '   Class clsUser_Defaults
    '   Purpose:    All user defaults will be stored in an MS Jet (Access) 
    '               database.  Each user will have an individual 
    '               *.udf (User_DeFault) database stored in the same folder.  
    '               All changes to user default data will immediately reflect
    '               in the database.  This class will provide methods for
    '               setting and retrieving default settings.
    '-----------------------------------------------------------------------

    Dim cb As OleDbCommandBuilder
    ''' <summary>
    ''' In-memory copy of every table; all reads and edits go through it, and it reaches the
    ''' database only through the adapters in da.
    ''' </summary>
    Dim ds As New DataSet("User_Defaults")
    ''' <summary>
    ''' Number of loaded tables; da, Table_Name and Table_NextID are indexed 1 through nTable.
    ''' </summary>
    Dim nTable As Integer
    ''' <summary>
    ''' One adapter per table, at the same index as its name in Table_Name, so Update can write each
    ''' table back separately.
    ''' </summary>
    Dim da() As OleDbDataAdapter
    Dim Table_Name() As String
    ''' <summary>
    ''' Last fID handed out per table; new rows add one before use, so an empty table starts at 1
    ''' and a table whose largest fID is 7 gives its next row 8.
    ''' </summary>
    Dim Table_NextID() As Integer

    '====================================================================
    '   Database Methods
    '====================================================================
    Friend Sub Initialize_Dataset(ByVal DatabasePath As String)
        cAdmin.AppLog.Add("...Initialize_Dataset(" & ds.DataSetName & ")...")
        cAdmin.AppLog.Add("......" & DatabasePath)

        '   Declare Tables
        nTable = 5
        ' New String(nTable) {} creates indices 0 to nTable; index 0 is never used, so the table
        ' constants must fall within 1 to nTable for their tables to be loaded.
        Table_Name = New String(nTable) {}
        Table_Name(clsVariable.Jet_Int32) = "tData_Int32"
        Table_Name(clsVariable.Jet_Double) = "tData_Double"
        Table_Name(clsVariable.Jet_String) = "tData_String"
        Table_Name(clsVariable.Jet_Memo) = "tData_Memo"
        Table_Name(cAdmin.Table_Projects) = "tProjects"

        '   Declare Connection String
        Dim strCX As String
        strCX = "Provider=Microsoft.Jet.OLEDB.4.0;"
        strCX &= "Persist Security Info=False;"
        strCX &= "Data Source=" & DatabasePath & ";"

        ' The connection is not opened here; Fill opens and closes it on each call, and the
        ' adapters keep it for later Update calls.
        Dim cx As New OleDbConnection(strCX)
        Try
            da = New OleDbDataAdapter(nTable) {}

            '   Declare SQL Query String
            Dim strQuery As String
            For i As Integer = 1 To nTable
                strQuery = ""
                strQuery &= "SELECT *"
                strQuery &= " FROM " & Table_Name(i)
                strQuery &= " ORDER BY fID"

                da(i) = New OleDbDataAdapter()
                da(i).SelectCommand = New OleDbCommand(strQuery, cx)
                ' AddWithKey copies the primary key into each DataTable, which the command builder
                ' needs in order to generate UPDATE and DELETE commands.
                da(i).MissingSchemaAction = MissingSchemaAction.AddWithKey
                da(i).Fill(ds, Table_Name(i))

                ' Each builder hooks itself to its adapter so that da(i).Update can generate
                ' commands; cb only keeps the last one created.
                cb = New OleDbCommandBuilder(da(i))
            Next

            '   Determine next available fID
            Dim dt As DataTable
            Dim o As Object

            Table_NextID = New Integer(nTable) {}
            For i As Integer = 1 To nTable
                dt = ds.Tables(Table_Name(i))
                ' Max returns DBNull on an empty table, which leaves Table_NextID at 0.
                o = dt.Compute("Max(fID)", "")
                If Not IsDBNull(o) Then Table_NextID(i) = CInt(o)
            Next

        Catch ex As Exception
            ' The exception is not rethrown; the caller learns of the failure only through
            ' MyApp.Crash and the log.
            MyApp.Crash = True
            cAdmin.AppLog.Add("")
            cAdmin.AppLog.Add("=================================================")
            cAdmin.AppLog.Add("...Error in Initialize_Dataset()...")
            cAdmin.AppLog.Add("...Dataset: " & ds.DataSetName)
            cAdmin.AppLog.Add("...DatabasePath: " & DatabasePath)
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            cAdmin.AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            cAdmin.AppLog.Add("=================================================")
        Finally

        End Try

    End Sub

    Friend Function Update_Disconnected_Dataset() As Boolean
        cAdmin.AppLog.Add("...Update_Disconnected_Dataset(" & ds.DataSetName & ")")
        ' True unless a table fails to update; tables already written before the failure stay
        ' written.
        Update_Disconnected_Dataset = True

        Dim strTable As String = ""
        Try
            For i As Integer = 1 To nTable
                strTable = Table_Name(i)
                ' Sends the table's added, modified and deleted rows to the file; strTable records
                ' which table was being written in case this throws.
                da(i).Update(ds, Table_Name(i))
            Next
        Catch ex As Exception
            cAdmin.AppLog.Add("...Error in Update_Disconnected_Dataset()...")
            cAdmin.AppLog.Add("...DataSetName: " & ds.DataSetName)
            cAdmin.AppLog.Add("...TableName: " & strTable)
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Update_Disconnected_Dataset = False
        End Try

    End Function

    Friend Function Get_Data_From_tData(ByVal fVarID As Integer, ByVal fGroupID As Integer, ByVal fArrayID As Integer) As String
        Dim o As Object
        Try
            ' RevVarID turns the variable ID into the index used with VariableInfo.
            Dim iVar As Integer = RevVarID(fVarID)
            Dim strQuery As String
            Dim dr() As DataRow
            Dim TableID As Integer
            Dim TableName As String
            Dim VarType As Integer = VariableInfo(iVar).VarType

            TableName = ""
            ' Get_TableID fills TableName from the variable's VarType; for a type outside the four
            ' data types the name stays as passed, and the Select below then fails into the Catch.
            TableID = Get_TableID(fVarID, TableName)

            '   Test for existing data row
            strQuery = ""
            strQuery &= "fVarID = " & fVarID.ToString
            strQuery &= " AND fGroupID = " & fGroupID.ToString
            strQuery &= " AND fArrayID = " & fArrayID.ToString
            ' The filter is built only from integers; at most one row is expected per (variable,
            ' group, array) triple, and only the first match is read.
            dr = ds.Tables(TableName).Select(strQuery)
            If dr.Count > 0 Then
                o = dr(0).Item("fValue")
            Else
                '   No stored value; use the variable's default
                o = VariableInfo(iVar).DefValue
            End If
        Catch ex As Exception
            ' On any error the caller receives the literal text "NULL" rather than an exception.
            o = "NULL"
            cAdmin.AppLog.Add("Error in Get_Data_From_tData()...")
            cAdmin.AppLog.Add("...Dataset: " & ds.DataSetName)
            cAdmin.AppLog.Add("...fVarID: " & fVarID.ToString)
            cAdmin.AppLog.Add("...fGroupID: " & fGroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " & fArrayID.ToString)
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
        End Try
        Return CStr(o)
    End Function

    ''' <summary>
    ''' Writes one value into the in-memory table for the variable's type, either updating the
    ''' existing row for VarID, GroupID and ArrayID or appending a new row; the file changes only
    ''' when Update_Disconnected_Dataset runs.
    ''' </summary>
    Friend Function Set_Data_To_tData(ByVal Value As Object, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean
        Set_Data_To_tData = True


        Dim iVar As Integer
        Dim VarName As String
        Dim VarType As Integer

        Try

            iVar = RevVarID(VarID)
            VarType = VariableInfo(iVar).VarType
            VarName = VariableInfo(iVar).Name

            Dim TableID As Integer
            Dim TableName As String = ""
            TableID = Get_TableID(VarID, TableName)

            ' Converts Value to the variable's stored type; a value that cannot be converted
            ' throws and ends in the Catch with nothing written.
            Select Case VarType
                Case clsVariable.Jet_Int32
                    Value = CType(Value, Int64)
                Case clsVariable.Jet_Double
                    Value = CType(Value, Double)
                Case clsVariable.Jet_String, clsVariable.Jet_Memo
                    Value = CStr(Value)
            End Select

            '   Test for existing data row
            Dim dr() As DataRow
            Dim strQuery As String

            strQuery = ""
            strQuery &= "fVarID = " & VarID.ToString
            strQuery &= " AND fGroupID = " & GroupID.ToString
            strQuery &= " AND fArrayID = " & ArrayID.ToString
            dr = ds.Tables(Table_Name(TableID)).Select(strQuery)
            ' An existing row only gets a new fValue; its fID and fName stay as they are.
            If dr.Count > 0 Then
                '   Update Existing record
                '   fID is left unchanged
                dr(0).Item("fValue") = Value
            Else
                '   Create new record
                '   fID
                Table_NextID(TableID) += 1
                Dim dRow As DataRow
                dRow = ds.Tables(Table_Name(TableID)).NewRow
                ' The pre-incremented counter keeps each new fID above every fID loaded or added
                ' since Initialize_Dataset.
                dRow.Item("fID") = Table_NextID(TableID)
                '   fVarID
                dRow.Item("fVarID") = VarID
                '   fGroupID
                dRow.Item("fGroupID") = GroupID
                '   fArrayID
                dRow.Item("fArrayID") = ArrayID
                '   fName
                dRow.Item("fName") = VarName
                '   fValue
                dRow.Item("fValue") = Value
                '   Append new record
                ds.Tables(Table_Name(TableID)).Rows.Add(dRow)
            End If

        Catch ex As Exception

            cAdmin.AppLog.Add("Error in Set_Data_To_tData()...")
            cAdmin.AppLog.Add("...Dataset: " & ds.DataSetName)
            cAdmin.AppLog.Add("...fVarID: " & VarID.ToString)
            cAdmin.AppLog.Add("...fValue: " & Value.ToString)
            cAdmin.AppLog.Add("...fGroupID: " & GroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " & ArrayID.ToString)
            cAdmin.AppLog.Add("...Exception: " & ex.Message)

            '   If fail then inform user to save unsaved data or else loose changes (data created 
            '   modified, deleted since last save) to file.
            Dim B As String
            ' The same error message is shown on every failure, and the user is shown a message
            ' box in addition to the log entry.
            B = "System error while attempting to update Dataset. "
            B &= "Please send data file along with Application.Log to " & MyApp.eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & B)
            MsgBox(B, MsgBoxStyle.Exclamation, "Dataset Error")
            Set_Data_To_tData = False

        End Try
    End Function

    ''' <summary>
    ''' Returns the table index for the variable's VarType and passes the matching table name back
    ''' through TableName; an unmatched type returns 0 and leaves TableName untouched.
    ''' </summary>
    Private Function Get_TableID(ByVal VarID As Integer, ByRef TableName As String) As Integer

        Dim iVar As Integer

        iVar = RevVarID(VarID)

        Select Case VariableInfo(iVar).VarType
            Case clsVariable.Jet_Int32
                Get_TableID = clsVariable.Jet_Int32
                TableName = "tData_Int32"
            Case clsVariable.Jet_Double
                Get_TableID = clsVariable.Jet_Double
                TableName = "tData_Double"
            Case clsVariable.Jet_String
                Get_TableID = clsVariable.Jet_String
                TableName = "tData_String"
            Case clsVariable.Jet_Memo
                Get_TableID = clsVariable.Jet_Memo
                TableName = "tData_Memo"
        End Select

    End Function

    '------------------------------------------------------------------------------------------
    '-------------- LIST OF RECENT PROJECTS AND VARIOUS "INFO" ABOUT EACH ---------------------
    '------------------------------------------------------------------------------------------
    Friend Function Add_Recent_Projects(ByVal Path As String) As Boolean
        ' Eight pipe-separated fields, from base variables 101 to 109 except 106, stored as the
        ' project's fInfo text.
        Dim strInfo As String
        strInfo = ""
        strInfo &= xDeclare.cVariables.Get_Base_Variable(101, 100, 0, 1) & "|"
        strInfo &= xDeclare.cVariables.Get_Base_Variable(102, 100, 0, 1) & "|"
        strInfo &= xDeclare.cVariables.Get_Base_Variable(103, 100, 0, 1) & "|"
        strInfo &= xDeclare.cVariables.Get_Base_Variable(104, 100, 0, 1) & "|"
        strInfo &= xDeclare.cVariables.Get_Base_Variable(105, 100, 0, 1) & "|"
        strInfo &= xDeclare.cVariables.Get_Base_Variable(107, 100, 0, 1) & "|"
        strInfo &= xDeclare.cVariables.Get_Base_Variable(108, 100, 0, 1) & "|"
        strInfo &= xDeclare.cVariables.Get_Base_Variable(109, 100, 0, 1)


        Add_Recent_Projects = True
        Dim iRecord As Integer = -1
        Dim TableID As Integer = cAdmin.Table_Projects
        Try
            Dim strQuery As String = ""
            strQuery &= "fID > 0"
            ' Sorting by fID descending puts the most recently used project at index 0; rows
            ' marked deleted are left out of Select.
            Dim dr() As DataRow = ds.Tables(Table_Name(TableID)).Select(strQuery, "fID DESC")
            Dim tPath As String
            Dim tID As Integer
            For i As Integer = 0 To dr.Count - 1
                tPath = CStr(dr(i).Item("fPath"))
                tID = CInt(dr(i).Item("fID"))
                ' The path match ignores case; iRecord is the position in the sorted array, not an
                ' fID.
                If LCase(tPath) = LCase(Path) Then iRecord = i
                If iRecord >= 0 Then Exit For
            Next

            ' Three cases: -1 means a new project, 0 means it is already the most recent, and
            ' anything else means it must be moved up.
            Select Case iRecord
                Case -1
                    '   Project not found.  Create new one.
                    Table_NextID(TableID) += 1
                    Dim dRow As DataRow
                    dRow = ds.Tables(Table_Name(TableID)).NewRow
                    dRow.Item("fID") = Table_NextID(TableID)
                    dRow.Item("fPath") = Path
                    dRow.Item("fInfo") = strInfo
                    '   Append new record
                    ds.Tables(Table_Name(TableID)).Rows.Add(dRow)

                    '   If we passed our maximum, delete the last entry
                    If dr.Count >= 100 Then
                        ' dr excludes the row just added, so deleting dr(99) onward leaves 99 old
                        ' rows plus the new one; with 100 old rows only dr(99), the oldest, is
                        ' deleted.
                        For i As Integer = dr.Count To 100 Step -1
                            dr(i - 1).Delete()
                        Next
                    End If
                ' A refresh still rewrites fPath, so a change in letter case is kept.
                Case 0
                    '   Project is already at the top of the list.
                    '   Just refresh its path and info.
                    dr(0).Item("fPath") = Path
                    dr(0).Item("fInfo") = strInfo
                Case Else
                    '   Move record to top of the list
                    Table_NextID(TableID) += 1
                    ' Giving the row a new, highest fID moves it to the top of the descending
                    ' order without deleting and re-adding it.
                    dr(iRecord).Item("fID") = Table_NextID(TableID)
                    dr(iRecord).Item("fPath") = Path
                    dr(iRecord).Item("fInfo") = strInfo
            End Select

        Catch ex As Exception

            cAdmin.AppLog.Add("Error in Set_Data_To_tProjects()...")
            cAdmin.AppLog.Add("...Dataset: " & ds.DataSetName)
            cAdmin.AppLog.Add("...Path: " & Path)
            cAdmin.AppLog.Add("...Exception: " & ex.Message)

            '   If fail then inform user to save unsaved data or else loose changes (data created 
            '   modified, deleted since last save) to file.
            Dim B As String
            B = "System error while attempting to update Dataset. "
            B &= "Please send data file along with Application.Log to " & MyApp.eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & B)
            MsgBox(B, MsgBoxStyle.Exclamation, "Dataset Error")
            Add_Recent_Projects = False

        End Try
    End Function

    ''' <summary>
    ''' Marks the row with this fID as deleted; it disappears from later Selects at once and from
    ''' the file at the next Update_Disconnected_Dataset.
    ''' </summary>
    Friend Sub Delete_Recent_Project(ByVal fID As Integer)
        Try
            Dim strQuery As String = ""
            strQuery &= "fID = " & CStr(fID)
            Dim dr() As DataRow = ds.Tables("tProjects").Select(strQuery)
            If dr.Count > 0 Then
                dr(0).Delete()
            End If
        Catch ex As Exception
            cAdmin.AppLog.Add("Error in Delete_Recent_Project()...")
        End Try
    End Sub

    ''' <summary>
    ''' Element 0 holds the count as text, and elements 1 to count hold "fID|fPath|fInfo", most
    ''' recent first; two projects with fID 12 and 9 give {"2", "12|...", "9|..."}.
    ''' </summary>
    Friend Function Get_Recent_Projects_List() As String()
        Dim Path_List(1) As String
        Dim L As Integer = 0
        Path_List(0) = "0"
        Dim strQuery As String = ""
        Try

            strQuery &= "fID > 0"
            Dim dr As DataRow() = ds.Tables("tProjects").Select(strQuery, "fID DESC")
            L = dr.Count
            ' ReDim without Preserve clears element 0 and resizes to count plus one slots, so an
            ' empty table yields the single element "0".
            ReDim Path_List(L)
            Dim iRecord As Integer = 0
            For i As Integer = 0 To dr.Count - 1
                iRecord += 1
                Path_List(iRecord) = CStr(dr(i).Item("fID")) & "|"
                Path_List(iRecord) &= CStr(dr(i).Item("fPath")) & "|"
                Path_List(iRecord) &= CStr(dr(i).Item("fInfo"))
            Next

            ' The count is written only after every row has been copied; if an earlier step
            ' throws, element 0 is left at whatever it held before.
            Path_List(0) = CStr(iRecord)

        Catch ex As Exception
            cAdmin.AppLog.Add("Error in Get_Recent_Projects_List()...")
            cAdmin.AppLog.Add("...Query: " & strQuery)
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
        End Try


        Return Path_List
    End Function
    '------------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------------

End Class
