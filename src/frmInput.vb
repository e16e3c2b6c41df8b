''' <summary>
''' The generic input form. One instance per input window (frmPreferences 3, frmInfo 4, frmSettings 5,
''' frmLayer 6, frmCone 7, frmPore 8, frmExcv 9, frmLoad 10, frmPile 11, frmMeshZ 13, frmFunction 15,
''' frmPile_Group 16). Its rows come from InputInfo(FormID, i) (table tInput): VarID1 to VarID7 are the
''' cells, labels or variables; a row is shown when VarID1 is Visible; Level 0 is a heading, 1 a label
''' and its value, 2 the column headers of a table, 3 its records, drawn once per ArrayID 1 to the
''' count held in variable ArrayRef.
''' </summary>
Public Class frmInput

    ''' <summary>
    ''' What a grid cell shows: the variable and the array index it was read with.
    ''' </summary>
    Private Class clsCellInfo
        Friend VarID As Integer
        Friend ArrayID As Integer
        Friend ArrayRef As Integer
        ''' <summary>Number of columns the cell covers; each covered cell holds this cell's column in its Tag.</summary>
        Friend Span As Integer
    End Class

    Private FormID As Integer
    ''' <summary>
    ''' The data set (tree node) shown; set by Display_Form.
    ''' </summary>
    Friend GroupID As Integer = 0
    ''' <summary>
    ''' 0 reads and writes the user defaults (frmPreferences), 1 the project data.
    ''' </summary>
    Private DatasetID As Integer = 1
    Private Column_Width(6) As Integer
    Private Has_Records As Boolean = False
    Private Loading As Boolean = False
    Private Old_Value As String = ""
    Private FontName As String = "Tahoma"
    Private Print_Row As Integer = 0

    '****************************************************************************************************************************************
    '   Form Procedures
    '****************************************************************************************************************************************
    ''' <summary>
    ''' CellArray: Width, Height, MargLeft, MargTop, MargRight, MargBottom, MatrixRows, HasStatic. The
    ''' first six are taken as the widths of the first columns (0 = the width of the value column),
    ''' HasStatic shows the record toolbar (insert, delete, delete all).
    ''' </summary>
    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal CellArray() As Object)
        All_Forms.Add(Me)
        Me.FormID = FormID
        Me.Tag = FormID
        Me.MdiParent = frmMain
        Me.MinimizeBox = False
        ' Preferences are the user defaults (dataset 0); every other form edits the project.
        If FormID = kfrmPreferences Then
            Me.DatasetID = kDefaults_Dataset
        Else
            Me.DatasetID = kData_Dataset
        End If

        Dim FormWidth As Integer = CInt(cVariables.Get_Base_Variable(50, FormID, 0, 0))
        Dim FormHeight As Integer = CInt(cVariables.Get_Base_Variable(51, FormID, 0, 0))
        Dim FormLeft As Integer = CInt(cVariables.Get_Base_Variable(52, FormID, 0, 0))
        Dim FormTop As Integer = CInt(cVariables.Get_Base_Variable(53, FormID, 0, 0))
        Dim FormState As Integer = CInt(cVariables.Get_Base_Variable(54, FormID, 0, 0))

        ' Saved geometry outside the primary screen's working area is replaced by defaults.
        Dim Invalid As Boolean = False
        If FormWidth < 50 Then Invalid = True
        If FormWidth > My.Computer.Screen.WorkingArea.Width Then Invalid = True
        If FormHeight < 50 Then Invalid = True
        If FormHeight > My.Computer.Screen.WorkingArea.Height Then Invalid = True
        If FormLeft < 0 Then Invalid = True
        If FormLeft > My.Computer.Screen.WorkingArea.Width Then Invalid = True
        If FormTop < 0 Then Invalid = True
        If FormTop > My.Computer.Screen.WorkingArea.Height Then Invalid = True
        If Invalid Then
            ' Wide enough for the columns of the cell array.
            FormWidth = 40
            For c As Integer = 0 To Math.Min(5, UBound(CellArray))
                FormWidth += CInt(CellArray(c))
            Next
            FormWidth = Math.Max(450, CInt(FormWidth * cAdmin.DPI_Correction))
            FormHeight = 500
            FormTop = FormID * 10
            FormLeft = FormID * 20 + 150
        End If
        Me.Size = New Size(FormWidth, FormHeight)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(FormLeft, FormTop)
        If FormState = FormWindowState.Maximized Then Me.WindowState = FormWindowState.Maximized Else Me.WindowState = FormWindowState.Normal

        Dim i As Integer
        For i = 0 To 6
            Column_Width(i) = 0
            If i <= 5 And UBound(CellArray) >= i Then Column_Width(i) = CInt(CellArray(i))
        Next
        If Column_Width(0) <= 0 Then Column_Width(0) = 150
        If Column_Width(1) <= 0 Then Column_Width(1) = 100
        For i = 2 To 6
            If Column_Width(i) <= 0 Then Column_Width(i) = Column_Width(1)
        Next
        If UBound(CellArray) >= 7 Then Has_Records = CBool(CellArray(7))
        Me.ToolStrip1.Visible = Has_Records
        ' Cone data come from an import: they can only be reset, not edited record by record.
        If FormID = kfrmCone Then
            Me.btnInsert_Above.Visible = False
            Me.btnInsert_Below.Visible = False
            Me.btnDelete_Record.Visible = False
            Me.ToolStripSeparator1.Visible = False
        End If

        With Me.grid
            .Font = New Font(FontName, 8.25, FontStyle.Regular)
            .ColumnCount = 7
            .EditMode = DataGridViewEditMode.EditOnEnter
            .DefaultCellStyle.WrapMode = DataGridViewTriState.False
            .DefaultCellStyle.SelectionBackColor = Color.LightSteelBlue
            .DefaultCellStyle.SelectionForeColor = Color.Black
        End With
        For i = 0 To 6
            Me.grid.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Me.grid.Columns(i).Width = CInt(Column_Width(i) * cAdmin.DPI_Correction)
        Next
    End Sub

    ''' <summary>
    ''' Shows the data set GroupID: the title gets the data set's name, the rows are rebuilt.
    ''' </summary>
    Friend Sub Display_Form(ByVal GroupID As Integer)
        Me.GroupID = GroupID
        Try
            Set_Form_Title()
            Build_Grid()
        Catch ex As Exception
            MsgBox("Error while displaying " & Me.Text & ": " & ex.Message, MsgBoxStyle.Information, "Input Data")
        End Try
        Me.Visible = True
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Refresh_All rebuilds the rows (visibility, array counts, labels); otherwise only the values
    ''' are read again. A hidden form is left alone: Display_Form rebuilds it when shown.
    ''' </summary>
    Friend Sub Refresh_Form(ByVal Refresh_All As Boolean)
        If Not Me.Visible Then Exit Sub
        Try
            If Refresh_All Then
                Set_Form_Title()
                Build_Grid()
            Else
                Refresh_Values()
            End If
        Catch ex As Exception
            MsgBox("Error while refreshing " & Me.Text & ": " & ex.Message, MsgBoxStyle.Information, "Input Data")
        End Try
    End Sub

    ''' <summary>
    ''' Writes Value (display text) into the cell(s) of VarID at ArrayID.
    ''' </summary>
    Friend Sub Refresh_Value(ByVal Value As Object, ByVal VarID As Integer, ByVal ArrayID As Integer)
        Dim Was_Loading As Boolean = Loading
        Loading = True
        Try
            For Each Cell As DataGridViewCell In Variable_Cells()
                Dim Info As clsCellInfo = Cell.Tag
                If Info.VarID = VarID And Info.ArrayID = ArrayID Then Set_Cell_Value(Cell, CStr(Value))
            Next
        Finally
            Loading = Was_Loading
        End Try
    End Sub

    ''' <summary>
    ''' Makes the cell of VarID at ArrayID the current cell; nothing happens when it is not shown.
    ''' </summary>
    Friend Sub Set_Focus(ByVal VarID As Integer, ByVal ArrayID As Integer)
        Dim Cell As DataGridViewCell = Find_Cell(VarID, ArrayID)
        If Cell Is Nothing Then Exit Sub
        Dim Was_Loading As Boolean = Loading
        Loading = True
        Try
            grid.CurrentCell = Cell
        Catch ex As Exception
        Finally
            Loading = Was_Loading
        End Try
    End Sub

    ''' <summary>
    ''' Prints the form's title and table (shown rows and columns) through a PrintDocument on the
    ''' printer and margins of the page setup (cPrinting.Get_Printer_Settings).
    ''' </summary>
    Friend Sub Print_Form()
        Dim Printer As New System.Drawing.Printing.PrintDocument
        Dim Printer_Settings() As String = cPrinting.Get_Printer_Settings()
        Printer.DocumentName = Me.Text
        Printer.PrinterSettings.PrinterName = Printer_Settings(0)
        Printer.DefaultPageSettings.Landscape = CBool(Printer_Settings(5))
        Printer.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(CInt(Printer_Settings(1)), CInt(Printer_Settings(2)), CInt(Printer_Settings(3)), CInt(Printer_Settings(4)))
        Printer.PrintController = New System.Drawing.Printing.StandardPrintController
        AddHandler Printer.PrintPage, AddressOf Print_Page
        Print_Row = 0
        Printer.Print()
        RemoveHandler Printer.PrintPage, AddressOf Print_Page
        Printer.Dispose()
    End Sub


    '****************************************************************************************************************************************
    '   Grid Routines
    '****************************************************************************************************************************************
    Private Sub Set_Form_Title()
        Dim NameID As Integer = 0
        Dim Prefix As String = ""
        Select Case FormID
            Case kfrmLayer : NameID = 201 : Prefix = "Soil Layer: "
            Case kfrmPore
                Prefix = "Pore Pressure: "
                If Me.GroupID = 131 Then NameID = 501 Else NameID = 502
            Case kfrmExcv : NameID = 601 : Prefix = "Excavation: "
            Case kfrmLoad : NameID = 602 : Prefix = "Load: "
            Case kfrmPile : NameID = 801 : Prefix = "Pile: "
            Case kfrmPile_Group : NameID = 876 : Prefix = "Pile Group: "
            Case kfrmTZFunction : NameID = 851 : Prefix = "t-z/q-z Function: "
            Case kfrmCone : NameID = 151
        End Select
        If NameID > 0 Then Me.Text = Prefix & cVariables.Get_Base_Variable(NameID, Me.GroupID, 0, DatasetID)
    End Sub

    ''' <summary>
    ''' Runs the form's Set_Visibility routine, then adds one grid row per shown InputInfo row (array
    ''' rows once per record). Columns no shown row uses are hidden.
    ''' </summary>
    Private Sub Build_Grid()
        Select Case FormID
            Case kfrmSettings : cSettings_Action.Set_Visibility(Me.GroupID)
            Case kfrmLayer : cSoil_Action.Set_Visibility(Me.GroupID)
            Case kfrmCone
                cCone_Action.Set_Visibility(Me.GroupID)
                If cUniCone.Cone_Data_Exist = False Then cUniCone.Get_Cone_Data_From_Batch()
            Case kfrmPore : cPore_Action.Set_Visibility(Me.GroupID)
            Case kfrmExcv, kfrmLoad : cLoad_Action.Set_Visibility(FormID, Me.GroupID)
            Case kfrmPile : cPile_Action.Set_Visibility(Me.GroupID)
            Case kfrmTZFunction : cFunction_Action.Set_Visibility(Me.GroupID)
            Case kfrmPile_Group : cPile_Group_Action.Set_Visibility(Me.GroupID)
        End Select

        Dim Was_Loading As Boolean = Loading
        Loading = True
        Dim Current_VarID As Integer = 0, Current_ArrayID As Integer = 0
        If grid.CurrentCell IsNot Nothing Then
            Dim Info As clsCellInfo = TryCast(grid.CurrentCell.Tag, clsCellInfo)
            If Info IsNot Nothing Then Current_VarID = Info.VarID : Current_ArrayID = Info.ArrayID
        End If
        Try
            grid.CancelEdit()
            grid.CurrentCell = Nothing
            grid.Rows.Clear()
            Dim Used(6) As Boolean
            Dim i As Integer, a As Integer, n As Integer
            For i = 1 To InputInfo(FormID, 0).Count
                Dim Row As strInputInfo = InputInfo(FormID, i)
                If Row.VarID1 <= 0 Then Continue For
                If Not VariableInfo(RevVarID(Row.VarID1)).Visible Then Continue For
                If Row.ArrayRef > 0 Then
                    n = Get_Record_Count(Row.ArrayRef)
                    For a = 1 To n
                        Add_Row(Row, a, Used)
                    Next
                Else
                    Add_Row(Row, 0, Used)
                End If
            Next
            Dim Last As Integer = 0
            For i = 0 To 6
                grid.Columns(i).Visible = Used(i)
                grid.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                grid.Columns(i).Width = CInt(Column_Width(i) * cAdmin.DPI_Correction)
                If Used(i) Then Last = i
            Next
            ' The last shown column takes the rest of the width.
            grid.Columns(Last).MinimumWidth = CInt(Column_Width(Last) * cAdmin.DPI_Correction)
            grid.Columns(Last).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Finally
            Loading = Was_Loading
        End Try
        If Current_VarID > 0 Then Set_Focus(Current_VarID, Current_ArrayID)
    End Sub

    ''' <summary>
    ''' One grid row: each run of equal VarIDs (0 = same as the one on its left) is one cell, drawn
    ''' across the columns of its run (grid_CellPainting).
    ''' </summary>
    Private Sub Add_Row(ByVal Row As strInputInfo, ByVal ArrayID As Integer, ByVal Used() As Boolean)
        Dim VarIDs() As Integer = {Row.VarID1, Row.VarID2, Row.VarID3, Row.VarID4, Row.VarID5, Row.VarID6, Row.VarID7}
        Dim r As Integer = grid.Rows.Add()
        Dim j As Integer, Owner As Integer = 0
        For j = 1 To 6
            If VarIDs(j) = 0 Then VarIDs(j) = VarIDs(j - 1)
        Next
        For j = 0 To 6
            Dim VarID As Integer = VarIDs(j)
            If j > 0 Then
                If VarID = VarIDs(j - 1) Then
                    ' A covered cell holds the column of the cell whose run it belongs to.
                    Dim Owner_Info As clsCellInfo = grid.Rows(r).Cells(Owner).Tag
                    Owner_Info.Span += 1
                    grid.Rows(r).Cells(j).Tag = Owner
                    grid.Rows(r).Cells(j).ReadOnly = True
                    Continue For
                End If
            End If
            Owner = j
            Dim k As Integer = RevVarID(VarID)
            Dim Cell As DataGridViewCell
            Dim ListID As Integer = VariableInfo(k).ListID
            If VariableInfo(k).VarType > 0 And ListID > 0 And VariableInfo(k).Editable Then
                Dim Combo As New DataGridViewComboBoxCell
                Combo.FlatStyle = FlatStyle.Flat
                Dim L As Integer
                For L = 1 To UBound(ListInfo)
                    If ListInfo(L).ID = ListID Then
                        If ListInfo(L).Count > 0 Then Combo.Items.AddRange(ListInfo(L).List.Split("|"c))
                        Exit For
                    End If
                Next
                Cell = Combo
            Else
                Cell = New DataGridViewTextBoxCell
            End If
            Cell.Tag = New clsCellInfo With {.VarID = VarID, .ArrayID = ArrayID, .ArrayRef = Row.ArrayRef, .Span = 1}
            grid.Rows(r).Cells(j) = Cell
            Cell.ToolTipText = VariableInfo(k).Description
            Select Case VariableInfo(k).VarType
                Case 0
                    Cell.ReadOnly = True
                    Cell.Style.BackColor = SystemColors.Control
                    Select Case Row.Level
                        Case 0 : Cell.Style.Font = New Font(FontName, 8.25, FontStyle.Bold)
                        Case 2 : Cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    End Select
                Case 1, 2, 3
                    Cell.ReadOnly = Not VariableInfo(k).Editable
                    If VariableInfo(k).VarType < 3 Then Cell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    If Cell.ReadOnly Then Cell.Style.ForeColor = Color.DimGray
                Case Else
                    Cell.ReadOnly = True
            End Select
            Set_Cell_Value(Cell, cVariables.Get_Validated_Variable(VarID, Me.GroupID, ArrayID, DatasetID))
            Used(j) = True
        Next
    End Sub

    Private Sub Refresh_Values()
        Dim Was_Loading As Boolean = Loading
        Loading = True
        Try
            For Each Cell As DataGridViewCell In Variable_Cells()
                Dim Info As clsCellInfo = Cell.Tag
                Set_Cell_Value(Cell, cVariables.Get_Validated_Variable(Info.VarID, Me.GroupID, Info.ArrayID, DatasetID))
            Next
        Finally
            Loading = Was_Loading
        End Try
    End Sub

    ''' <summary>
    ''' A pick-list cell only takes one of its items, so a stored text outside the list is added.
    ''' </summary>
    Private Sub Set_Cell_Value(ByVal Cell As DataGridViewCell, ByVal Value As String)
        If TypeOf Cell Is DataGridViewComboBoxCell Then
            Dim Combo As DataGridViewComboBoxCell = Cell
            If Not Combo.Items.Contains(Value) Then Combo.Items.Add(Value)
        End If
        Cell.Value = Value
    End Sub

    ''' <summary>The cells that show a variable (their Tag is a clsCellInfo), row by row.</summary>
    Private Iterator Function Variable_Cells() As IEnumerable(Of DataGridViewCell)
        For Each Row As DataGridViewRow In grid.Rows
            For Each Cell As DataGridViewCell In Row.Cells
                If TypeOf Cell.Tag Is clsCellInfo Then Yield Cell
            Next
        Next
    End Function

    Friend Function Find_Cell(ByVal VarID As Integer, ByVal ArrayID As Integer) As DataGridViewCell
        For Each Cell As DataGridViewCell In Variable_Cells()
            Dim Info As clsCellInfo = Cell.Tag
            If Info.VarID = VarID And Info.ArrayID = ArrayID Then Return Cell
        Next
        Return Nothing
    End Function

    Private Function Get_Record_Count(ByVal ArrayRef As Integer) As Integer
        Dim n As Integer = 0
        Try
            n = CInt(cVariables.Get_Base_Variable(ArrayRef, Me.GroupID, 0, DatasetID))
        Catch ex As Exception
            n = 0
        End Try
        Return n
    End Function

    ''' <summary>
    ''' Stores an edit through cVariables.Set_Validated_Variable (validation, units, DEMO limit) and
    ''' shows what it returns; a message it hands back is shown to the user.
    ''' </summary>
    Private Function Store_Value(ByVal iniValue As String, ByVal newValue As String, ByVal VarID As Integer, ByVal ArrayID As Integer) As String
        Dim Error_Message As String = ""
        Dim Shown As String = cVariables.Set_Validated_Variable(iniValue, newValue, VarID, Me.GroupID, ArrayID, DatasetID, Error_Message)
        Refresh_Value(Shown, VarID, ArrayID)
        If Len(Error_Message) > 0 Then MsgBox(Error_Message, MsgBoxStyle.Information, "Input Data")
        Return Shown
    End Function

    '****************************************************************************************************************************************
    '   Event Procedures
    '****************************************************************************************************************************************
    Private Sub grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        Dim Cell As DataGridViewCell = grid.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Dim Info As clsCellInfo = TryCast(Cell.Tag, clsCellInfo)
        Old_Value = CStr(Cell.Value)
        If Info Is Nothing Or Loading Then Exit Sub
        ' Some variables are chosen through a dialog (the project folder); the others come back as
        ' they were and are typed in the cell.
        Dim Chosen As String = cVariables.Get_Variable_By_Form(Old_Value, Info.VarID, Me.GroupID, Info.ArrayID, DatasetID)
        If Chosen <> Old_Value Then
            e.Cancel = True
            Refresh_Value(cVariables.Get_Validated_Variable(Info.VarID, Me.GroupID, Info.ArrayID, DatasetID), Info.VarID, Info.ArrayID)
            cVariables.AfterEdit_Action(Info.VarID, Me.GroupID, Info.ArrayID, FormID)
        End If
    End Sub

    Private Sub grid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grid.EditingControlShowing
        Dim Combo As ComboBox = TryCast(e.Control, ComboBox)
        If Combo Is Nothing Then Exit Sub
        RemoveHandler Combo.SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
        AddHandler Combo.SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
    End Sub

    Private Sub Combo_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A pick-list choice is stored at once, not when the cell is left.
        If Loading Then Exit Sub
        Me.BeginInvoke(New MethodInvoker(Sub() grid.EndEdit()))
    End Sub

    Private Sub grid_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellValueChanged
        If Loading Then Exit Sub
        If e.RowIndex < 0 Or e.ColumnIndex < 0 Then Exit Sub
        Dim Cell As DataGridViewCell = grid.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Dim Info As clsCellInfo = TryCast(Cell.Tag, clsCellInfo)
        If Info Is Nothing Then Exit Sub
        Dim New_Value As String = CStr(Cell.Value)
        If New_Value = Old_Value Then Exit Sub
        Try
            Old_Value = Store_Value(Old_Value, New_Value, Info.VarID, Info.ArrayID)
            ' The follow-up actions may rebuild the grid, which the grid does not allow inside its
            ' own cell events, so they run once the event is over (with the data set edited).
            Dim VarID As Integer = Info.VarID, ArrayID As Integer = Info.ArrayID, Edited_GroupID As Integer = Me.GroupID
            Me.BeginInvoke(New MethodInvoker(Sub() cVariables.AfterEdit_Action(VarID, Edited_GroupID, ArrayID, FormID)))
        Catch ex As Exception
            MsgBox("Error while storing " & New_Value & ": " & ex.Message, MsgBoxStyle.Information, "Input Data")
        End Try
    End Sub

    ''' <summary>
    ''' A cell covering several columns is drawn across them: each column of the run paints its own
    ''' part of the run's rectangle, so any part can be repainted alone.
    ''' </summary>
    Private Sub grid_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grid.CellPainting
        If e.RowIndex < 0 Or e.ColumnIndex < 0 Then Exit Sub
        Dim Row As DataGridViewRow = grid.Rows(e.RowIndex)
        Dim Owner As Integer = e.ColumnIndex
        If TypeOf Row.Cells(e.ColumnIndex).Tag Is Integer Then Owner = CInt(Row.Cells(e.ColumnIndex).Tag)
        Dim Info As clsCellInfo = TryCast(Row.Cells(Owner).Tag, clsCellInfo)
        If Info Is Nothing Then Exit Sub
        Dim x0 As Integer = e.CellBounds.Left, w As Integer = 0, Last As Integer = Owner
        Dim j As Integer
        For j = Owner To Owner + Info.Span - 1
            If Not grid.Columns(j).Visible Then Continue For
            If j < e.ColumnIndex Then x0 -= grid.Columns(j).Width
            w += grid.Columns(j).Width
            Last = j
        Next
        ' A run shown in one column only, and a pick list in its own column (with its arrow), are
        ' drawn by the grid itself.
        Dim Is_List As Boolean = TypeOf Row.Cells(Owner) Is DataGridViewComboBoxCell
        If Last = Owner Or (Is_List And e.ColumnIndex = Owner) Then Exit Sub
        Dim Span As New Rectangle(x0, e.CellBounds.Top, w, e.CellBounds.Height)
        ' The text stays in the part of the run that can be seen.
        If Span.Right > grid.DisplayRectangle.Right Then Span.Width = Math.Max(0, grid.DisplayRectangle.Right - Span.Left)
        Dim Cell As DataGridViewCell = Row.Cells(Owner)
        Dim Style As DataGridViewCellStyle = Cell.InheritedStyle
        Dim Back As Color = Style.BackColor, Fore As Color = Style.ForeColor
        If Cell.Selected Or Row.Cells(e.ColumnIndex).Selected Then Back = Style.SelectionBackColor : Fore = Style.SelectionForeColor
        e.Graphics.SetClip(e.CellBounds)
        Using b As New SolidBrush(Back)
            e.Graphics.FillRectangle(b, e.CellBounds)
        End Using
        Using p As New Pen(grid.GridColor)
            e.Graphics.DrawLine(p, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
            If e.ColumnIndex = Last Then e.Graphics.DrawLine(p, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
        End Using
        Dim Flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine
        If Style.Alignment = DataGridViewContentAlignment.MiddleRight Then Flags = Flags Or TextFormatFlags.Right
        If Style.Alignment = DataGridViewContentAlignment.MiddleCenter Then Flags = Flags Or TextFormatFlags.HorizontalCenter
        If Not Is_List Then TextRenderer.DrawText(e.Graphics, CStr(Cell.Value), Style.Font, Span, Fore, Flags)
        e.Graphics.ResetClip()
        e.Handled = True
    End Sub

    Private Sub grid_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles grid.DataError
        e.ThrowException = False
    End Sub

    Private Sub Record_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert_Above.Click, btnInsert_Below.Click, btnDelete_Record.Click, btnDelete_All.Click
        Try
            grid.EndEdit()
            Dim ArrayRef As Integer = 0, ArrayID As Integer = 0, VarID As Integer = 0
            If grid.CurrentCell IsNot Nothing Then
                Dim Info As clsCellInfo = TryCast(grid.CurrentCell.Tag, clsCellInfo)
                If Info IsNot Nothing Then
                    ArrayRef = Info.ArrayRef : ArrayID = Info.ArrayID : VarID = Info.VarID
                End If
            End If
            ' Without a selected record, a new record goes after the last one.
            Dim Where As String = "Above"
            If ArrayID = 0 Then
                ArrayRef = First_Array_Ref()
                If ArrayRef <= 0 Then Exit Sub
                ArrayID = Get_Record_Count(ArrayRef)
                Where = "Below"
                VarID = 0
            End If
            If sender Is btnInsert_Below Then Where = "Below"

            Dim Focus_ID As Integer = ArrayID
            If sender Is btnInsert_Above Or sender Is btnInsert_Below Then
                Select Case FormID
                    Case kfrmPore : cPore_Action.Add_New_Record(ArrayID, Where, Me.GroupID)
                    Case kfrmPile : cPile_Action.Add_New_Record(ArrayID, Where, Me.GroupID)
                    Case kfrmTZFunction : cFunction_Action.Add_New_Record(ArrayID, Where, Me.GroupID)
                    Case kfrmMeshZ : cMesh_Action.Add_New_Record_MeshZ(ArrayID, Where, Me.GroupID)
                    Case Else : Exit Sub
                End Select
                If Where = "Below" Then Focus_ID = ArrayID + 1
                If Focus_ID < 1 Then Focus_ID = 1
            ElseIf sender Is btnDelete_Record Then
                If ArrayID < 1 Then Exit Sub
                Select Case FormID
                    Case kfrmPore : Focus_ID = cPore_Action.Delete_Record(ArrayID, Me.GroupID)
                    Case kfrmPile : Focus_ID = cPile_Action.Delete_Record(ArrayID, Me.GroupID)
                    Case kfrmTZFunction : Focus_ID = cFunction_Action.Delete_Record(ArrayID, Me.GroupID)
                    Case kfrmMeshZ : Focus_ID = cMesh_Action.Delete_Record_MeshZ(ArrayID, Me.GroupID)
                    Case Else : Exit Sub
                End Select
            Else
                Dim Done As Boolean = False
                Select Case FormID
                    Case kfrmPore : Done = cPore_Action.Delete_All_Records(Me.GroupID)
                    Case kfrmPile : Done = cPile_Action.Delete_All_Records(Me.GroupID)
                    Case kfrmTZFunction : Done = cFunction_Action.Delete_All_Records(Me.GroupID)
                    Case kfrmMeshZ : Done = cMesh_Action.Delete_All_Records(Me.GroupID)
                    Case kfrmCone : Done = cCone_Action.Delete_All_Records(Me.GroupID)
                End Select
                If Not Done Then Exit Sub
                Focus_ID = 1
            End If
            Refresh_Form(True)
            If VarID > 0 Then Set_Focus(VarID, Focus_ID)
        Catch ex As Exception
            MsgBox("Error while editing the records: " & ex.Message, MsgBoxStyle.Information, "Input Data")
        End Try
    End Sub

    Private Function First_Array_Ref() As Integer
        Dim i As Integer
        For i = 1 To InputInfo(FormID, 0).Count
            If InputInfo(FormID, i).ArrayRef > 0 Then Return InputInfo(FormID, i).ArrayRef
        Next
        Return 0
    End Function

    Private Sub Print_Page(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim Area As Rectangle = e.MarginBounds
        ' Mono's printer graphics places text in points whatever its PageUnit, so there the page is laid out in points.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then e.Graphics.PageUnit = GraphicsUnit.Point : Area = New Rectangle(CInt(Area.X * 0.72), CInt(Area.Y * 0.72), CInt(Area.Width * 0.72), CInt(Area.Height * 0.72))
        Dim Title_Font As New Font(FontName, 12, FontStyle.Bold)
        Dim Body_Font As New Font(FontName, 9, FontStyle.Regular)
        Dim Bold_Font As New Font(FontName, 9, FontStyle.Bold)
        Dim y As Single = Area.Top
        e.Graphics.DrawString(Me.Text, Title_Font, Brushes.Black, Area.Left, y)
        y += Title_Font.GetHeight(e.Graphics) * 1.5

        ' The shown columns are scaled to the page width.
        Dim Total As Integer = 0
        Dim j As Integer
        For j = 0 To 6
            If grid.Columns(j).Visible Then Total += grid.Columns(j).Width
        Next
        If Total <= 0 Then Total = 1
        Dim Ratio As Single = Area.Width / Total
        Dim Line_Height As Single = Body_Font.GetHeight(e.Graphics) * 1.2

        While Print_Row < grid.Rows.Count
            If y + Line_Height > Area.Bottom Then
                e.HasMorePages = True
                Exit Sub
            End If
            Dim x As Single = Area.Left
            For j = 0 To 6
                If Not grid.Columns(j).Visible Then Continue For
                Dim Cell As DataGridViewCell = grid.Rows(Print_Row).Cells(j)
                Dim Info As clsCellInfo = TryCast(Cell.Tag, clsCellInfo)
                If Info IsNot Nothing Then
                    ' A cell covering several columns prints across them.
                    Dim w As Single = 0
                    Dim c As Integer
                    For c = j To Math.Min(6, j + Info.Span - 1)
                        If grid.Columns(c).Visible Then w += grid.Columns(c).Width * Ratio
                    Next
                    Dim f As Font = Body_Font
                    If Cell.Style.Font IsNot Nothing Then f = Bold_Font
                    ' Text wider than its columns is cut to fit.
                    Dim Text As String = CStr(Cell.Value)
                    While Len(Text) > 0 And e.Graphics.MeasureString(Text, f).Width > w - 4
                        Text = Text.Substring(0, Len(Text) - 1)
                    End While
                    e.Graphics.DrawString(Text, f, Brushes.Black, x, y)
                End If
                x += grid.Columns(j).Width * Ratio
            Next
            y += Line_Height
            Print_Row += 1
        End While
        e.HasMorePages = False
    End Sub

    '****************************************************************************************************************************************
    '   Form Routines
    '****************************************************************************************************************************************
    ''' <summary>
    ''' The active input form is the one Print_Data prints (menu item 30, toolbar button 6).
    ''' </summary>
    Private Sub frmInput_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        PrintInfo.Form = Me.Name
        PrintInfo.Topic = Me.Text
        Dim Text As String = "Print " & PrintInfo.Topic & "..."
        cMainMenu.Modify_Menu_Item(30, Text, True, True, False)
        cToolbar.Modify_Toolbar_Button(6, Text, 0, True, True, False)
    End Sub

    Private Sub frmInput_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close only hides the form, so it can be shown again.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
