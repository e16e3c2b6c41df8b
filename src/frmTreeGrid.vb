''' <summary>
''' Shows the program's data tree as a C1FlexGrid docked on the left of the main MDI window, and
''' keeps it in step with the shared TreeInfo, LayerInfo and FunctionInfo arrays. Initialize_Form
''' sets up ten named columns, only Text (the tree column) visible, and Update_grid_Content then
''' fills one tree row per TreeInfo entry. Update_TreeInfo_Array writes the grid back into TreeInfo.
''' Selecting a cell in the tree column fires grid_AfterSelChange, which resets the main menu and
''' toolbar for that row's frmName and hands the row to Perform_Menu_Action. The other Friend
''' methods let callers find, add, remove, move, rename, enable and select rows, mostly matched by
''' the GroupID column.
''' </summary>
Public Class frmTreeGrid
    ''' <summary>
    ''' These three styles are created once per form instance and only configured in
    ''' Initialize_Form; rows hold references to these objects, so changing a style later restyles
    ''' every row that uses it.
    ''' </summary>
    Dim RootStyle As C1.Win.C1FlexGrid.CellStyle = grid.Styles.Add("Root")
    Dim EnableStyle As C1.Win.C1FlexGrid.CellStyle = grid.Styles.Add("Enable")
    Dim DisableStyle As C1.Win.C1FlexGrid.CellStyle = grid.Styles.Add("Disable")
    Dim FontName As String = "Tahoma"

    Friend Sub Initialize_Form(ByVal FormID As Integer)
        All_Forms.Add(Me)
        Me.Tag = FormID
        Me.MdiParent = frmMain
        Me.ControlBox = False
        Me.Dock = DockStyle.Left

        Dim i As Integer
        Dim Width As Integer
        ' Base variable 50 holds the stored panel width; values under 50 fall back to 15% of the
        ' screen working area (1920 px wide gives 288), and values wider than the screen are
        ' capped at the screen width.
        Width = CInt(cVariables.Get_Base_Variable(50, FormID, 0, 0))
        If Width < 50 Then
            Width = 0.15 * My.Computer.Screen.WorkingArea.Width
        ElseIf Width > My.Computer.Screen.WorkingArea.Width Then
            Width = My.Computer.Screen.WorkingArea.Width
        End If
        Me.Width = Width
        Me.WindowState = FormWindowState.Normal
        ' The width is assigned again after the window state is set to Normal, so the normal-state
        ' size also ends up at the computed width.
        Me.Width = Width

        With grid
            .Dock = DockStyle.Fill
            .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
            .KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
            .FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
            .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Default
            .HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always
            .Rows.Fixed = 0
            .Rows.Count = 0
            .Cols.Fixed = 0
            ' The ten columns must match the ten names split below, in the same order; column 9
            ' ("Text") carries the tree lines and is the only column left visible.
            .Cols.Count = 10
            .Tree.Column = 9
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Complete
            .Tree.Indent = 15

            .Styles.Normal.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Vertical
            .Styles.Normal.Border.Color = Color.Transparent
            .Styles.EmptyArea.BackColor = Color.Transparent
            .Styles.EmptyArea.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Vertical

            .ExtendLastCol = True
        End With

        RootStyle.Font = New Font(FontName, 8.25, FontStyle.Regular)
        RootStyle.ForeColor = Color.Black
        EnableStyle.Font = New Font(FontName, 8.25, FontStyle.Regular)
        EnableStyle.ForeColor = Color.DarkBlue
        DisableStyle.Font = New Font(FontName, 8.25, FontStyle.Italic)
        DisableStyle.ForeColor = Color.DimGray

        Dim words() As String
        Dim str As String
        ' The names are assigned by position, so changing Cols.Count without changing this string
        ' would index past the end of words.
        str = "frmName|Level|GroupID|Mode|Allow|Expand|Disable|ImgID|Edit|Text"
        words = str.Split("|")
        For i = 0 To grid.Cols.Count - 1
            grid.Cols(i).Name = words(i)
        Next
        grid.Cols("frmName").Visible = False
        grid.Cols("Level").Visible = False
        grid.Cols("GroupID").Visible = False
        grid.Cols("Mode").Visible = False
        grid.Cols("Allow").Visible = False
        grid.Cols("Expand").Visible = False
        grid.Cols("Disable").Visible = False
        grid.Cols("ImgID").Visible = False
        grid.Cols("Edit").Visible = False
        grid.Cols("Text").TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

        Me.Controls.Add(grid)
        grid.ContextMenuStrip = cMainMenu.myContextMenuStrips(33)
    End Sub

    Friend Sub Display_myForm()
        ' The grid is filled before the form is shown; selecting the tree column afterwards
        ' matters because grid_AfterSelChange ignores every other column.
        Update_grid_Content()
        Me.Visible = 1
        Me.Activate()
        grid.Col = grid.Tree.Column
    End Sub

    Private Sub frmTreeGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close is cancelled so the panel keeps existing; other close reasons, such as the
        ' application exiting, still go through.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
        End If
    End Sub

    Private Sub Update_grid_Content()
        grid.BeginUpdate()
        grid.Rows.Count = 0

        Dim i As Integer
        Dim n As Integer
        Dim j As Integer
        ' TreeInfo is one-based: entry 0 carries the count, and grid row i is filled from entry
        ' i+1 (j runs one ahead of i).
        n = TreeInfo(0).Count
        j = 0

        For i = 0 To n - 1
            j = j + 1
            grid.Rows.Add()
            grid(i, "frmName") = TreeInfo(j).Name
            grid(i, "Level") = TreeInfo(j).Level
            grid(i, "GroupID") = TreeInfo(j).GroupID
            grid(i, "Mode") = TreeInfo(j).Mode
            grid(i, "Expand") = TreeInfo(j).Expand
            grid(i, "Disable") = TreeInfo(j).Disable
            grid(i, "ImgID") = TreeInfo(j).ImageID
            grid(i, "Edit") = TreeInfo(j).Edit
            grid(i, "Text") = TreeInfo(j).Text
            Dim mode As String = TreeInfo(j).Mode
            ' Rows whose Mode fails the module check are kept but collapsed to zero height and
            ' marked Allow=False; selection handling and Goto_Previous_Next_Node use that flag to
            ' skip them.
            If cActivation.ValidateModuleCode(mode) = False Then
                grid.Rows(i).Height = 0
                grid(i, "Allow") = False
            Else
                grid(i, "Allow") = True
            End If

            If TreeInfo(j).Disable = False Then
                grid.Rows(i).Style = EnableStyle
            Else
                grid.Rows(i).Style = DisableStyle
            End If
            grid.Rows(i).IsNode = True
            grid.Rows(i).Node.Level = TreeInfo(j).Level
            ' Root-level rows get RootStyle in place of the enable/disable style set just above,
            ' so a disabled root still looks like a root.
            If TreeInfo(j).Level = 0 Then
                grid.Rows(i).Style = RootStyle
            End If
        Next

        ' Expansion is applied in a second pass after every row and level exists, so collapsing a
        ' node hides the child rows that follow it rather than rows not yet added.
        j = 0
        For i = 0 To n - 1
            j = j + 1
            grid.Rows(i).Node.Expanded = TreeInfo(j).Expand
        Next

        grid.EndUpdate()
    End Sub

    Friend Sub Update_TreeInfo_Array()
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim Temp As String

        n = grid.Rows.Count
        ' ReDim TreeInfo(n) makes entries 0..n; entry i is filled from grid row i-1, and entry 0
        ' keeps only the count.
        ReDim TreeInfo(n)
        j = 0
        For i = 1 To n
            TreeInfo(i).ID = i

            TreeInfo(i).Name = grid(j, "frmName")

            Temp = grid(j, "Text")
            ' Node text is cut to its first 50 characters and then trimmed, so a 60-character
            ' label is stored as its first 50 characters without surrounding spaces.
            Temp = Strings.Left(Temp, 50)
            Temp = Trim(Temp)
            TreeInfo(i).Text = Temp

            TreeInfo(i).Level = grid(j, "Level")
            TreeInfo(i).GroupID = grid(j, "GroupID")
            TreeInfo(i).Mode = grid(j, "Mode")
            ' Expanded is read from the live tree node, not the Expand column, so collapsing done
            ' by the user since loading is what gets saved.
            TreeInfo(i).Expand = grid.Rows(j).Node.Expanded
            TreeInfo(i).Disable = grid(j, "Disable")
            TreeInfo(i).ImageID = grid(j, "ImgID")
            TreeInfo(i).Edit = grid(j, "Edit")
            ' j moves to the next grid row after every entry.
            ' Count ends up as the value of j.
            j = j + 1
        Next
        TreeInfo(0).Count = j

    End Sub

    ''' <summary>
    ''' Reads the current row: its GroupID and Text go to the ByRef arguments and its frmName is the
    ''' return value.
    ''' </summary>
    Friend Function Get_Selected_Node_Info(ByRef Node_GroupID As Integer, ByRef Node_Text As String) As String
        Dim Row As Integer
        Row = grid.Row
        Node_GroupID = grid(Row, "GroupID")
        Node_Text = grid(Row, "Text")
        Get_Selected_Node_Info = grid(Row, "frmName")
    End Function

    Friend Function Get_Selected_Range_Info(ByRef Node_GroupID() As Integer, ByRef Node_Text() As String, ByRef nSel As Integer) As String
        Dim Row1 As Integer
        Dim Row2 As Integer
        Dim i As Integer

        Row1 = grid.Selection.r1
        Row2 = grid.Selection.r2

        ' The output arrays are one-based: a selection of rows 4 to 6 gives nSel=3, the arrays are
        ' sized 0..3, and entries 1 to 3 are filled with index 0 unused.
        nSel = Math.Abs(Row2 - Row1) + 1
        ReDim Node_GroupID(nSel)
        i = 0
        For r = Row1 To Row2
            i = i + 1
            Node_GroupID(i) = grid(r, "GroupID")

        Next
        ReDim Node_Text(nSel)
        i = 0
        For r = Row1 To Row2
            i = i + 1
            Node_Text(i) = grid(r, "Text")

        Next

        ' Only the first row's frmName is returned; grid_AfterSelChange shrinks selections that
        ' mix frmNames back to one cell.
        Get_Selected_Range_Info = grid(Row1, "frmName")

    End Function

    Friend Function Get_Selected_Node_Children(ByRef GroupID_List As ArrayList) As Integer
        Dim n As Integer
        Dim Row As Integer
        Dim Level As Integer

        ' The list gets the selected row's GroupID first and then every following row with a
        ' deeper Level until a row at the same or a shallower level. Example: Level 1 at row 5,
        ' Level 2 at rows 6 and 7, and Level 1 at row 8 add three GroupIDs and return 2, because
        ' the return value counts only the descendants.
        Row = grid.Row
        Level = grid(Row, "Level")

        n = 0
        GroupID_List.Add(CInt(grid(Row, "GroupID")))
        For r = Row + 1 To grid.Rows.Count - 1
            If CInt(grid(r, "Level")) <= Level Then Exit For
            n = n + 1
            GroupID_List.Add(grid(r, "GroupID"))
        Next
        Get_Selected_Node_Children = n
    End Function

    Private Sub grid_AfterSelChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles grid.AfterSelChange
        ' Only selections that start in the tree column and at a real row (r1 >= 0) are handled;
        ' Display_myForm and Select_Node place the cursor there for this reason.
        If e.NewRange.c1 <> grid.Tree.Column Then Exit Sub
        If e.NewRange.r1 < 0 Then Exit Sub

        Dim RowStart As Integer
        Dim RowEnd As Integer
        Dim nSel As Integer
        Dim frmName1 As String
        Dim frmName2 As String
        Dim GroupID As Integer

        RowStart = e.NewRange.r1
        RowEnd = e.NewRange.r2
        nSel = Math.Abs(RowEnd - RowStart) + 1

        frmName1 = grid(RowStart, "frmName")
        frmName2 = grid(RowEnd, "frmName")
        GroupID = grid(RowStart, "GroupID")

        ' A range that starts and ends on rows of different frmName is cut back to its first cell,
        ' and nothing further is done for the mixed range.
        If frmName1 <> frmName2 Then
            grid.Select(e.NewRange.r1, e.NewRange.c1, e.NewRange.r1, e.NewRange.c1)
            Exit Sub
        End If

        ' Hidden rows (Allow=False) leave the menus and the current action unchanged; otherwise
        ' the menus are set for the row's frmName and selection size before the action runs for
        ' its GroupID.
        If CBool(grid(RowStart, "Allow")) = False Then Exit Sub
        Update_Menu_Items(frmName1, nSel)
        Perform_Menu_Action(frmName1, GroupID)
    End Sub

    Private Sub grid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grid.BeforeEdit
        Dim bEdit As Boolean

        bEdit = grid(e.Row, "Edit")
        If bEdit = True Then
            e.Cancel = True
        Else
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Every call first puts all listed menu items and toolbar buttons back into one base state;
    ''' each Case then overrides only the items it needs, so anything a case does not touch keeps
    ''' the reset values.
    ''' </summary>
    Private Sub Update_Menu_Items(ByVal frmName As String, ByVal nSel As Integer)

        'reset menu and toolbar items
        cMainMenu.Modify_Menu_Item(33, "Data", True, True, False)
        cMainMenu.Modify_Menu_Item(34, "View Data...", False, True, False)
        cMainMenu.Modify_Menu_Item(39, "New...", False, True, False)
        cMainMenu.Modify_Menu_Item(40, "Delete...", False, True, False)
        cMainMenu.Modify_Menu_Item(42, "Copy", False, True, False)
        cMainMenu.Modify_Menu_Item(43, "Paste...", False, True, False)
        cMainMenu.Modify_Menu_Item(45, "Move Up", True, True, False)
        cMainMenu.Modify_Menu_Item(46, "Move Down", True, True, False)
        cMainMenu.Modify_Menu_Item(48, "Expand All", True, True, False)
        cMainMenu.Modify_Menu_Item(49, "Collapse All", True, True, False)

        cToolbar.Modify_Toolbar_Button(36, "View Data...", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(38, "", 0, True, True, False)
        cToolbar.Modify_Toolbar_Button(39, "", 0, True, True, False)
        cToolbar.Modify_Toolbar_Button(41, "New", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(42, "Delete...", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(44, "Copy...", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(45, "Paste...", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(47, "", 0, True, True, False)
        cToolbar.Modify_Toolbar_Button(48, "", 0, True, True, False)

        Select Case frmName

            Case ""
                'main form
                cMainMenu.Modify_Menu_Item(33, "Data", False, True, False)

                cMainMenu.Modify_Menu_Item(45, "Move Up", False, True, False)
                cMainMenu.Modify_Menu_Item(46, "Move Down", False, True, False)

                cToolbar.Modify_Toolbar_Button(36, "", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(47, "", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(48, "", 0, False, True, False)

            Case "General"
                cMainMenu.Modify_Menu_Item(34, "View Input Data...", False, True, False)

                cToolbar.Modify_Toolbar_Button(36, "View and edit input data...", 0, False, True, False)
            Case "frmInfo"
                cMainMenu.Modify_Menu_Item(34, "View/Edit Project Information...", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "View and edit project information...", 0, True, True, False)
            Case "frmSettings"
                cMainMenu.Modify_Menu_Item(34, "View/Edit General Settings...", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "View and edit general settings...", 0, True, True, False)

            Case "Soil"
                cMainMenu.Modify_Menu_Item(34, "Soil Layer Data...", False, True, False)
                cMainMenu.Modify_Menu_Item(39, "Add New Soil Layer", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "Soil layer data...", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(41, "Add new soil layer", 0, True, True, False)

            Case "frmLayer"
                ' For a single selected row the full set of item actions is offered; with several
                ' rows selected only the plural delete entry is changed and the rest keep the
                ' reset state.
                If nSel = 1 Then
                    cMainMenu.Modify_Menu_Item(34, "View/Edit Soil Layer...", True, True, False)
                    cMainMenu.Modify_Menu_Item(39, "Add New Soil Layer", True, True, False)
                    cMainMenu.Modify_Menu_Item(40, "Delete Soil Layer...", True, True, False)
                    cMainMenu.Modify_Menu_Item(42, "Copy Soil Layer", True, True, False)
                    cMainMenu.Modify_Menu_Item(43, "Paste Soil Layer...", True, True, False)

                    cToolbar.Modify_Toolbar_Button(36, "View and edit soil layer...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(41, "Add new soil layer", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(42, "Delete soil layer...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(44, "Copy soil layer", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(45, "Paste soil layer...", 0, True, True, False)
                Else
                    cMainMenu.Modify_Menu_Item(40, "Delete Soil Layers...", True, True, False)

                    cToolbar.Modify_Toolbar_Button(42, "Delete soil layers...", 0, True, True, False)
                End If

            Case "Pores"
                cMainMenu.Modify_Menu_Item(34, "Pore Pressure...", False, True, False)

                cToolbar.Modify_Toolbar_Button(36, "Pore pressure...", 0, False, True, False)
            Case "frmPore"
                cMainMenu.Modify_Menu_Item(34, "View/Edit Pore Pressure...", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "View and edit pore pressure...", 0, True, True, False)

            Case "Loads"
                cMainMenu.Modify_Menu_Item(34, "Load Data...", False, True, False)
                cMainMenu.Modify_Menu_Item(39, "Add New Load", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "Load data...", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(41, "Add new load", 0, True, True, False)

            Case "frmLoad"
                If nSel = 1 Then
                    cMainMenu.Modify_Menu_Item(34, "View/Edit Load...", True, True, False)
                    cMainMenu.Modify_Menu_Item(39, "Add New Load", True, True, False)
                    cMainMenu.Modify_Menu_Item(40, "Delete Load...", True, True, False)
                    cMainMenu.Modify_Menu_Item(42, "Copy Load", True, True, False)
                    cMainMenu.Modify_Menu_Item(43, "Paste Load...", True, True, False)

                    cToolbar.Modify_Toolbar_Button(36, "View and edit Load...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(41, "Add new load", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(42, "Delete load...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(44, "Copy load", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(45, "Paste load...", 0, True, True, False)
                Else
                    cMainMenu.Modify_Menu_Item(40, "Delete Loads...", True, True, False)

                    cToolbar.Modify_Toolbar_Button(42, "Delete loads...", 0, True, True, False)
                End If

            Case "Excavations"
                cMainMenu.Modify_Menu_Item(34, "Excavation Data...", False, True, False)
                cMainMenu.Modify_Menu_Item(39, "Add New Excavation", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "Excavation data...", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(41, "Add new excavation", 0, True, True, False)

            Case "frmExcv"
                If nSel = 1 Then
                    cMainMenu.Modify_Menu_Item(34, "View/Edit Excavation...", True, True, False)
                    cMainMenu.Modify_Menu_Item(39, "Add New Excavation", True, True, False)
                    cMainMenu.Modify_Menu_Item(40, "Delete Excavation...", True, True, False)
                    cMainMenu.Modify_Menu_Item(42, "Copy Excavation", True, True, False)
                    cMainMenu.Modify_Menu_Item(43, "Paste Excavation...", True, True, False)

                    cToolbar.Modify_Toolbar_Button(36, "View and edit excavation...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(41, "Add new excavation", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(42, "Delete excavation...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(44, "Copy excavation", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(45, "Paste excavation...", 0, True, True, False)
                Else
                    cMainMenu.Modify_Menu_Item(40, "Delete Excavations...", True, True, False)

                    cToolbar.Modify_Toolbar_Button(42, "Delete excavations...", 0, True, True, False)
                End If

            Case "Pile"
                cMainMenu.Modify_Menu_Item(34, "Pile Data...", False, True, False)

                cToolbar.Modify_Toolbar_Button(36, "Pile data...", 0, False, True, False)
            Case "frmPile"
                cMainMenu.Modify_Menu_Item(34, "View/Edit Pile...", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "View and edit pile...", 0, True, True, False)
            Case "frmPile_Group"
                cMainMenu.Modify_Menu_Item(34, "View/Edit Pile Group...", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "View and edit pile group...", 0, True, True, False)
            Case "Functions"
                cMainMenu.Modify_Menu_Item(34, "t-z/q-z Functions...", False, True, False)
                cMainMenu.Modify_Menu_Item(39, "Add New t-z/q-z Function", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "t-z/q-z functions...", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(41, "Add new t-z/q-z function", 0, True, True, False)
            Case "frmFunction"
                If nSel = 1 Then
                    cMainMenu.Modify_Menu_Item(34, "View/Edit Function...", True, True, False)
                    cMainMenu.Modify_Menu_Item(39, "Add New Function", True, True, False)
                    cMainMenu.Modify_Menu_Item(40, "Delete Function...", True, True, False)
                    cMainMenu.Modify_Menu_Item(42, "Copy Function", True, True, False)
                    cMainMenu.Modify_Menu_Item(43, "Paste Function...", True, True, False)

                    cToolbar.Modify_Toolbar_Button(36, "View and edit function...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(41, "Add new function", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(42, "Delete function...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(44, "Copy function", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(45, "Paste function...", 0, True, True, False)
                Else
                    cMainMenu.Modify_Menu_Item(40, "Delete Functions...", True, True, False)

                    cToolbar.Modify_Toolbar_Button(42, "Delete functions...", 0, True, True, False)
                End If

            Case "frmMeshZ"
                cMainMenu.Modify_Menu_Item(34, "View/Edit Depths, Z...", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "View and edit depths, Z...", 0, True, True, False)

            Case "Cone_Penetration"
                cMainMenu.Modify_Menu_Item(34, "Cone Penetration Data...", False, True, False)

                cToolbar.Modify_Toolbar_Button(36, "Cone penetration data...", 0, False, True, False)
            Case "frmCone"
                cMainMenu.Modify_Menu_Item(34, "View/Edit Cone Penetration Data...", True, True, False)

                cToolbar.Modify_Toolbar_Button(36, "View and edit cone penetration data...", 0, True, True, False)

            Case Else
                ' Any frmName not listed here beeps and relabels menu item 33 as "Invalid!", which
                ' surfaces rows whose frmName has no menu case.
                Beep()
                cMainMenu.Modify_Menu_Item(33, "Invalid!", False, True, False)

                cToolbar.Modify_Toolbar_Button(36, "", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(38, "", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(39, "", 0, False, True, False)


        End Select

    End Sub

    Friend Sub Goto_Previous_Next_Node(ByVal Direction As String)
        Dim NumNodes, CurrentNode, NextValidNode As Integer

        NumNodes = grid.Rows.Count
        CurrentNode = grid.Row

        NextValidNode = grid.Row
        ' Steps one row at a time, wrapping from the last row to row 0 or from row 0 to the last,
        ' until it reaches a row that is both allowed and visible. Example: with 5 rows and the
        ' cursor on row 0, "Previous" first tries row 4.
        Do
            Select Case Direction
                Case "Previous"
                    NextValidNode = NextValidNode - 1
                    If NextValidNode < 0 Then NextValidNode = NumNodes - 1
                Case "Next"
                    NextValidNode = NextValidNode + 1
                    If NextValidNode > NumNodes - 1 Then NextValidNode = 0
            End Select
        Loop Until CBool(grid(NextValidNode, "Allow")) AndAlso grid.Rows(NextValidNode).Visible
        grid.Row = NextValidNode
    End Sub

    Friend Sub Expand_Collapse_Nodes(ByVal Action As String)
        Dim r As Integer

        ' Expanded is set on every row's node; an Action other than "Expand" or "Collapse" changes
        ' nothing.
        Select Case Action
            Case "Expand"
                For r = 0 To grid.Rows.Count - 1
                    grid.Rows(r).Node.Expanded = True
                Next
            Case "Collapse"
                For r = 0 To grid.Rows.Count - 1
                    grid.Rows(r).Node.Expanded = False
                Next
        End Select

    End Sub

    Friend Sub Move_Up_Down_Node(ByVal Direction As String)
        Dim frmName As String
        Dim Row As Integer

        Row = grid.Row

        Select Case Direction
            Case "Move_Up"
                ' Node.Move swaps the node with its neighbouring sibling, and the LayerInfo or
                ' FunctionInfo rebuild below follows, because those arrays take their order from
                ' the grid rows.
                grid.Rows(Row).Node.Move(C1.Win.C1FlexGrid.NodeMoveEnum.Up)
            Case "Move_Dn"
                grid.Rows(Row).Node.Move(C1.Win.C1FlexGrid.NodeMoveEnum.Down)
        End Select

        frmName = grid(Row, "frmName")
        If frmName = "frmLayer" Then
            Update_LayerInfo_Array()
        End If
        If frmName = "frmFunction" Then
            Update_tzInfo_Array("")
        End If

    End Sub

    Friend Sub Add_Node(ByVal Select_New_Row As Boolean)
        Dim Row As Integer
        Dim Level As Integer
        Dim NewLevel As C1.Win.C1FlexGrid.NodeTypeEnum
        Dim NewNode As C1.Win.C1FlexGrid.Node
        Dim NewRow As Integer


        Row = grid.Row
        Level = grid(Row, "Level")

        ' TreeInfo(0) is the template for the new node and must be filled in before this call. If
        ' the template sits deeper than the current row, the new node becomes that row's last
        ' child; otherwise it becomes a sibling placed before the current row. Example: current
        ' Level 1, template Level 2 gives LastChild.
        NewLevel = C1.Win.C1FlexGrid.NodeTypeEnum.PreviousSibling
        If Level < TreeInfo(0).Level Then NewLevel = C1.Win.C1FlexGrid.NodeTypeEnum.LastChild

        NewNode = grid.Rows(Row).Node.AddNode(NewLevel, TreeInfo(0).Text)

        ' The current row is expanded so that a new child added under it is visible straight away.
        grid.Rows(Row).Node.Expanded = True
        NewRow = NewNode.Row.Index
        grid(NewRow, "frmName") = TreeInfo(0).Name
        grid(NewRow, "Level") = TreeInfo(0).Level
        grid(NewRow, "GroupID") = TreeInfo(0).GroupID
        grid(NewRow, "Mode") = TreeInfo(0).Mode
        ' Allow is forced True here rather than taken from the module check used in
        ' Update_grid_Content.
        grid(NewRow, "Allow") = True
        grid(NewRow, "Expand") = TreeInfo(0).Expand
        grid(NewRow, "Disable") = TreeInfo(0).Disable
        grid(NewRow, "ImgID") = TreeInfo(0).ImageID
        grid(NewRow, "Edit") = TreeInfo(0).Edit
        grid(NewRow, "Text") = TreeInfo(0).Text

        If TreeInfo(0).Disable = False Then
            grid.Rows(NewRow).Style = EnableStyle
        Else
            grid.Rows(NewRow).Style = DisableStyle
        End If

        If Select_New_Row = True Then
            grid.Row = NewRow
        End If

        ' These shared flags are set on every add, so other code sees that the tree has changed.
        Save_Marker = True
        Result_Marker = True
    End Sub

    Friend Sub Delete_Node(ByVal GroupID As Integer)
        Dim r As Integer

        ' Only the first row with a matching GroupID is removed; RemoveNode removes that node
        ' along with its child rows.
        For r = 0 To grid.Rows.Count - 1
            If CInt(grid(r, "GroupID")) = GroupID Then
                grid.Rows(r).Node.RemoveNode()
                Exit For
            End If
        Next
    End Sub

    Friend Sub Delete_Selected_Node()
        Dim Row As Integer
        Row = grid.Row
        grid.Rows(Row).Node.RemoveNode()
        ' The row that takes the deleted row's place is re-selected by going through -1, so the
        ' row index actually changes and selection handling runs again for the new current row.
        Row = grid.Row
        grid.Row = -1
        grid.Row = Row
        Save_Marker = True
        Result_Marker = True
    End Sub

    Friend Sub Update_Node_Text(ByVal GroupID As Integer, ByVal NewValue As String)
        Dim r As Integer

        ' A blank or whitespace-only name is stored as a dashed placeholder so the tree row never
        ' shows empty text.
        If Trim(NewValue) = "" Then NewValue = "----------"

        For r = 0 To grid.Rows.Count - 1
            If CInt(grid(r, "GroupID")) = GroupID Then
                grid(r, "Text") = NewValue
                Exit For
            End If
        Next
    End Sub

    Friend Sub Select_Node(ByVal GroupID As Integer)
        Dim r As Integer
        For r = 0 To grid.Rows.Count - 1
            If CInt(grid(r, "GroupID")) = GroupID Then
                grid.Row = r
                Exit For
            End If
        Next

        ' For GroupID 0 the column is moved away and back to 9 (the tree column), which changes
        ' the selection even when that row was already current, so grid_AfterSelChange runs again.
        If GroupID = 0 Then
            grid.Col = 0
            grid.Col = 9
        End If

    End Sub

    Friend Sub Enable_Disable_Node(ByVal GroupID As Integer, ByVal Status As String)
        Dim r As Integer
        For r = 0 To grid.Rows.Count - 1
            If CInt(grid(r, "GroupID")) = GroupID Then
                ' Only the exact string "Disable" disables the row; any other Status enables it.
                ' The Disable column and the row style are changed together so that
                ' Update_TreeInfo_Array saves what the row shows.
                If Status = "Disable" Then
                    grid(r, "Disable") = True
                    grid.Rows(r).Style = DisableStyle
                Else
                    grid(r, "Disable") = False
                    grid.Rows(r).Style = EnableStyle
                End If
                Exit For
            End If
        Next
    End Sub

    Friend Function Update_LayerInfo_Array() As Integer
        ' LayerInfo is rebuilt from scratch with room for 25 layers; entry 0 is never filled from
        ' a row, so its zero Depth_Bot after the ReDim makes the first layer start at depth 0.
        ReDim LayerInfo(25)
        LayerInfo(0).GroupID = 120
        Dim j As Integer
        Dim r As Integer
        Dim frmName As String
        Dim GroupID As Integer
        j = 0

        For r = 0 To grid.Rows.Count - 1
            frmName = grid(r, "frmName")
            ' Layers are taken only from the first unbroken run of frmLayer rows: once one is
            ' found, the next row of another kind ends the scan.
            If frmName = "frmLayer" Then
                j = j + 1
                ' The index is clamped at 25 to stay within the array, so any layer rows after the
                ' 25th are written into slot 25.
                If j > 25 Then j = 25
                GroupID = grid(r, "GroupID")
                LayerInfo(j).Text = grid(r, "Text")

                LayerInfo(j).Name = cVariables.Get_Base_Variable(201, GroupID, 0, 1)
                LayerInfo(j).GroupID = GroupID
                LayerInfo(j).Thickness = cVariables.Get_Base_Variable(203, GroupID, 0, 1)

                ' Depths stack from one layer to the next: thicknesses 2 and 3 give layer 1 from 0
                ' to 2 and layer 2 from 2 to 5, and both depths are written back to base variables
                ' 204 and 205 of that layer's GroupID.
                LayerInfo(j).Depth_Top = LayerInfo(j - 1).Depth_Bot
                LayerInfo(j).Depth_Bot = LayerInfo(j).Depth_Top + LayerInfo(j).Thickness
                cVariables.Set_Base_Variable(LayerInfo(j).Depth_Top, 204, GroupID, 0, 1)
                cVariables.Set_Base_Variable(LayerInfo(j).Depth_Bot, 205, GroupID, 0, 1)

                ' A layer with zero or negative thickness is shown disabled, and a positive
                ' thickness re-enables it.
                If LayerInfo(j).Thickness <= 0 Then
                    Enable_Disable_Node(GroupID, "Disable")
                Else
                    Enable_Disable_Node(GroupID, "Enable")
                End If
            Else
                If j > 0 Then Exit For
            End If
        Next
        LayerInfo(0).Count = j
        Update_LayerInfo_Array = j
    End Function

    Friend Function Update_tzInfo_Array(Optional ByVal Force_Name As String = "") As Integer
        ' FunctionInfo is rebuilt the same way as LayerInfo, from the first unbroken run of
        ' frmFunction rows and capped at 25 entries; entry 1 starts with the default "New
        ' Function" text.
        ReDim FunctionInfo(25)
        FunctionInfo(0).GroupID = 180
        FunctionInfo(1).Text = "New Function"
        Dim j As Integer
        Dim r As Integer
        Dim frmName As String
        Dim GroupID As Integer

        j = 0

        For r = 0 To grid.Rows.Count - 1
            frmName = grid(r, "frmName")
            If frmName = "frmFunction" Then
                j = j + 1
                If j > 25 Then j = 25
                GroupID = grid(r, "GroupID")
                FunctionInfo(j).Text = grid(r, "Text")

                FunctionInfo(j).GroupID = GroupID
            Else
                If j > 0 Then Exit For
            End If
        Next
        FunctionInfo(0).Count = j

        Dim XVi As Integer
        Dim iList As Integer
        Dim i As Integer
        Dim Temp As String

        ' The matching ListInfo entry is found through variable 291's ListID; its list becomes the
        ' function names joined by "|" (for example "A|B|C" with Count 3), or an empty string with
        ' Count 0 when no function rows exist.
        XVi = RevVarID(291)
        iList = VariableInfo(XVi).ListID

        Temp = ""
        For i = 1 To j
            If i > 1 Then Temp = Temp & "|"
            Temp = Temp & FunctionInfo(i).Text
        Next
        ListInfo(iList).List = Temp
        ListInfo(iList).Count = j

        ' Soil layers are updated after the list has been rebuilt; Move_Up_Down_Node passes an
        ' empty Force_Name.
        cFunction_Action.Update_In_Soil_Layers(Force_Name)

        Update_tzInfo_Array = j
    End Function

    Friend Sub View_TreeGrid_Info()
        Dim i As Integer
        Dim str As String
        str = ""
        str = str & "TreeGrid Info > ROW: GroupID: MODE: NAME: TEXT" + vbCrLf
        str = str & "---------------------------------------------------------------" + vbCrLf
        ' One line per grid row in the form "row: GroupID: Mode: frmName: Text", shown in a single
        ' message box.
        For i = 0 To grid.Rows.Count - 1
            str = str & i.ToString() & ": "
            str = str & CInt(grid(i, "GroupID")) & ": "
            str = str & CStr(grid(i, "Mode")) & ": "
            str = str & CStr(grid(i, "frmName")) & ": "
            str = str & CStr(grid(i, "Text")) & vbCrLf
        Next
        str = str & vbCrLf
        str = str & "LIST ALSO DISPLAYED IN IMMEDIATE WINDOW"

        MessageBox.Show(str, "TreeGrid Info")
    End Sub

    Private Sub frmTreeGrid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub grid_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grid.MouseDoubleClick
        ' Double-clicking anywhere in the grid calls Show_Specific_Form with an empty name and -1,
        ' so the form shown does not depend on which row was clicked.
        cForm_Action.Show_Specific_Form("", -1)
    End Sub

End Class
