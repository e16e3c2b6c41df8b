' Stand-in for the Jet 4.0 OLE DB provider (System.Data.OleDb, a Windows-only driver; Mono's
' members throw). Each "database" file named by "Data Source=<path>" in the connection string
' is a DataSet XML file with inline schema (DataSet.WriteXml(path, XmlWriteMode.WriteSchema)),
' which keeps column order, the fID primary key, AutoIncrement and column types. The file is
' read again on every Open, Fill and ExecuteReader and written at once by Update, because the
' program copies these files behind the connection's back. The SQL understood is the shape the
' program sends: SELECT * FROM t [WHERE w] [ORDER BY o], run as DataTable.Select(w, o).

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Connection to one data file. Open only checks that the file is there; Fill and Update
    ''' work on a closed connection, as they do with Jet.
    ''' </summary>
    Public Class OleDbConnection

        Private ReadOnly _ConnectionString As String
        Friend IsOpen As Boolean

        Public Sub New(ByVal connectionString As String)
            _ConnectionString = connectionString
        End Sub

        ''' <summary>The path after "Data Source=" (up to the next ";").</summary>
        Friend ReadOnly Property DataSource As String
            Get
                Dim m = Global.System.Text.RegularExpressions.Regex.Match(_ConnectionString,
                    "Data Source\s*=\s*([^;]*)", Global.System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Return m.Groups(1).Value.Trim()
            End Get
        End Property

        Public Sub Open()
            If Not Global.System.IO.File.Exists(DataSource) Then
                Throw New Global.System.IO.FileNotFoundException("Could not find file '" & DataSource & "'.", DataSource)
            End If
            IsOpen = True
        End Sub

        Public Sub Close()
            IsOpen = False
        End Sub

        Public Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        ''' <summary>Reads the whole file afresh (no caching).</summary>
        Friend Function Read_File() As DataSet
            Dim File As New DataSet()
            File.ReadXml(DataSource, XmlReadMode.ReadSchema)
            File.AcceptChanges()
            Return File
        End Function

        Friend Sub Write_File(ByVal File As DataSet)
            File.WriteXml(DataSource, XmlWriteMode.WriteSchema)
        End Sub

    End Class

    ''' <summary>
    ''' A SELECT text on a connection. Select_Rows runs it against a fresh copy of the file and
    ''' returns the matching rows, in order, as a table with the file table's schema.
    ''' </summary>
    Public Class OleDbCommand

        Public Property CommandText As String
        Public Property CommandType As CommandType = CommandType.Text
        Friend Connection As OleDbConnection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ''' <summary>The table named after FROM.</summary>
        Friend ReadOnly Property Table_Name As String
            Get
                Return Parse().Groups(1).Value
            End Get
        End Property

        Private Function Parse() As Global.System.Text.RegularExpressions.Match
            Dim m = Global.System.Text.RegularExpressions.Regex.Match(CommandText,
                "^\s*SELECT\s+\*\s+FROM\s+\[?(\w+)\]?(?:\s+WHERE\s+(.+?))?(?:\s+ORDER\s+BY\s+(.+?))?\s*;?\s*$",
                Global.System.Text.RegularExpressions.RegexOptions.IgnoreCase Or Global.System.Text.RegularExpressions.RegexOptions.Singleline)
            If Not m.Success Then Throw New NotSupportedException("Syntax not supported by the data file stand-in: " & CommandText)
            Return m
        End Function

        Friend Function Select_Rows(ByVal File As DataSet) As DataTable
            Dim m = Parse()
            Dim Source As DataTable = File.Tables(m.Groups(1).Value)
            If Source Is Nothing Then
                Throw New Exception("The Microsoft Jet database engine cannot find the input table or query '" & m.Groups(1).Value & "'.")
            End If
            Dim Result As DataTable = Source.Clone()
            For Each Row As DataRow In Source.Select(m.Groups(2).Value, m.Groups(3).Value)
                Result.ImportRow(Row)
            Next
            Result.AcceptChanges()
            Return Result
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            If Not Connection.IsOpen Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection.")
            Return New OleDbDataReader(Select_Rows(Connection.Read_File()).CreateDataReader())
        End Function

    End Class

    ''' <summary>Forward-only reader over the selected rows; columns in the file's order.</summary>
    Public Class OleDbDataReader

        Private ReadOnly Reader As DataTableReader

        Friend Sub New(ByVal reader As DataTableReader)
            Me.Reader = reader
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return Reader.FieldCount
            End Get
        End Property

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        ''' <summary>Copies as many values as both the row and the array hold.</summary>
        Public Function GetValues(ByVal values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, Reader.FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = Reader.GetValue(i)
            Next
            Return n
        End Function

        Public Function GetValue(ByVal ordinal As Integer) As Object
            Return Reader.GetValue(ordinal)
        End Function

        Public Sub Close()
            Reader.Close()
        End Sub

    End Class

    ''' <summary>
    ''' Fill merges the SELECT's rows into a DataSet table by primary key; Update writes that
    ''' table's current rows back over the file table named after FROM, leaving its other tables.
    ''' </summary>
    Public Class OleDbDataAdapter

        Public Property SelectCommand As OleDbCommand
        Public Property MissingSchemaAction As MissingSchemaAction = MissingSchemaAction.Add
        Friend Builder As OleDbCommandBuilder

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim Rows As DataTable = SelectCommand.Select_Rows(SelectCommand.Connection.Read_File())
            Rows.TableName = srcTable
            If MissingSchemaAction = MissingSchemaAction.Add Then Rows.PrimaryKey = Nothing
            dataSet.Merge(Rows, False, MissingSchemaAction)
            dataSet.Tables(srcTable).AcceptChanges()
            Return Rows.Rows.Count
        End Function

        Public Function Update(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim Source As DataTable = dataSet.Tables(srcTable)
            If Source Is Nothing Then Throw New InvalidOperationException("Update unable to find TableMapping['" & srcTable & "'] or DataTable '" & srcTable & "'.")
            Dim Changes As DataTable = Source.GetChanges()
            If Changes Is Nothing Then Return 0
            If Builder Is Nothing Then Throw New InvalidOperationException("Update requires a valid command when passed DataRow collection with changed rows.")

            Dim File As DataSet = SelectCommand.Connection.Read_File()
            Dim Target As DataTable = File.Tables(SelectCommand.Table_Name)
            If Target Is Nothing Then
                Throw New Exception("The Microsoft Jet database engine cannot find the input table or query '" & SelectCommand.Table_Name & "'.")
            End If
            Target.Clear()
            For Each Row As DataRow In Source.Rows
                If Row.RowState <> DataRowState.Deleted Then Target.ImportRow(Row)
            Next
            File.AcceptChanges()
            SelectCommand.Connection.Write_File(File)
            Source.AcceptChanges()
            Return Changes.Rows.Count
        End Function

    End Class

    ''' <summary>Lets its adapter write changes back (Update needs one).</summary>
    Public Class OleDbCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            adapter.Builder = Me
        End Sub

    End Class

End Namespace
