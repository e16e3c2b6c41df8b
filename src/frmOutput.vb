' Shows one analysis result table in an MDI child window built around a C1FlexGrid, and lets the
' user print it or export it to text or Excel. Initialize_Form must run first: it sizes and places
' the window from stored settings, builds the optional toolbar, defines six named cell styles and
' sets column widths by form ID. Display_Form and Refresh_Form then rebuild the grid from the
' shared OutputInfo header layout, the Target_Depths list from cUser_Results, the LayerLabel
' entries and the Results array. They skip the rebuild when Analysis_Marker is unchanged and no
' refresh is forced. Print_Form and the export functions use whatever the last refresh left in the
' grid, and the Activated handler points the shared PrintInfo and main menu at this form.
Imports C1.Win.C1FlexGrid
Imports System.IO
Imports System.Drawing.Printing
Imports System.Math

Public Class frmOutput

    ''' <summary>
    ''' Two-row layout container that holds the toolbar above the grid; filled at the end of
    ''' Initialize_Form.
    ''' </summary>
    Private Panel As New TableLayoutPanel
    Private ToolStrip As New ToolStrip
    Private ToolButtons() As ToolStripButton
    Private ToolSeparators() As ToolStripSeparator
    ''' <summary>
    ''' Read-only results grid; column 0 is hidden, so data columns run from 1 to nCols.
    ''' </summary>
    Private WithEvents grid As New C1FlexGrid
    ''' <summary>
    ''' Names of the six custom styles, indexed by the numeric style codes from OutputInfo and by
    ''' Refresh_Form; each name must match one of the Styles.Add calls below.
    ''' </summary>
    Private Styles() As String = {"Style0", "Style1", "Style2", "Style3", "Style4", "Style5"}
    ''' <summary>
    ''' Field initializers run in declaration order, so grid above already exists when these styles
    ''' are added to it; Initialize_Form later sets their fonts, colours and alignment.
    ''' </summary>
    Private Style0 As CellStyle = grid.Styles.Add("Style0")
    Private Style1 As CellStyle = grid.Styles.Add("Style1")
    Private Style2 As CellStyle = grid.Styles.Add("Style2")
    Private Style3 As CellStyle = grid.Styles.Add("Style3")
    Private Style4 As CellStyle = grid.Styles.Add("Style4")
    Private Style5 As CellStyle = grid.Styles.Add("Style5")
    Private FontName As String = "Tahoma"

    Private DatasetID As Integer
    ''' <summary>
    ''' Count of fixed header rows, including the hidden title row 0; Refresh_Form resets the grid
    ''' to this many rows before it appends results.
    ''' </summary>
    Private nRows As Integer = 0
    ''' <summary>
    ''' Count of visible data columns; the grid holds one more because column 0 is hidden.
    ''' </summary>
    Private nCols As Integer = 0
    Private ShowToolbar As Boolean
    ''' <summary>
    ''' Read from FormOptions only when the toolbar is shown, otherwise stays False; Refresh_Form
    ''' copies it into the Display Options button's Enabled state.
    ''' </summary>
    Private ShowOptionButton As Boolean = False

    Private Debug_Mode As Boolean = False
    ''' <summary>
    ''' Analysis_Marker value at the last rebuild; Refresh_Form compares against it to detect a new
    ''' analysis.
    ''' </summary>
    Private Old_Analysis_Marker As Double = 0
    ''' <summary>
    ''' Set when the grid must be rebuilt on the next Refresh_Form call; starts True, so the first
    ''' display always builds the grid.
    ''' </summary>
    Private Refresh_Form_Marker As Boolean = True

    '****************************************************************************************************************************************
    '   Form Procedures
    '****************************************************************************************************************************************
    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal FormOptions() As Object)
        '   FormID          - Form_ID from cAdmin.Form_Options() Array

        Me.nRows = CInt(FormOptions(0)) + 1
        ' FormOptions is read by position. Element 0 is the header row count, to which one is
        ' added for the title row 0. Element 1 is the data column count, element 2 says whether
        ' the toolbar shows, and element 3, read only when it does, enables the Display Options
        ' button. For example {3, 8, True, False} gives 4 fixed rows, 9 grid columns and a visible
        ' toolbar whose button stays disabled.
        Me.nCols = CInt(FormOptions(1))
        Me.ShowToolbar = CBool(FormOptions(2))
        If Me.ShowToolbar Then
            Me.ShowOptionButton = CBool(FormOptions(3))
        End If
        ' Registers the instance in the shared All_Forms collection. The form ID stored in Tag
        ' next identifies this form to Refresh_Form, Button_Click and the Activated handler.
        All_Forms.Add(Me)

        Me.Tag = FormID
        Me.MdiParent = frmMain
        Me.MinimizeBox = False
        ' Size, position and window state are read back as numbers from the stored form properties
        ' for this form ID.
        Dim iFormWidth As Integer = CInt(cVariables.Get_Base_Variable(cAdmin.Form_Properties.Width, FormID, cUnits.English, cAdmin.DataType.Number))
        Dim iFormHeight As Integer = CInt(cVariables.Get_Base_Variable(cAdmin.Form_Properties.Height, FormID, cUnits.English, cAdmin.DataType.Number))
        Dim iPositionLeft As Integer = CInt(cVariables.Get_Base_Variable(cAdmin.Form_Properties.PositionLeft, FormID, cUnits.English, cAdmin.DataType.Number))
        Dim iPositionTop As Integer = CInt(cVariables.Get_Base_Variable(cAdmin.Form_Properties.PositionTop, FormID, cUnits.English, cAdmin.DataType.Number))
        Dim iWindow_State As Integer = CInt(cVariables.Get_Base_Variable(cAdmin.Form_Properties.Window_State, FormID, cUnits.English, cAdmin.DataType.Number))

        ' A stored width or height under 50 pixels, any value beyond the screen's working area, or
        ' a negative position discards all four values together. The defaults cascade by form ID:
        ' for ID 35, top is (35 - 30) * 10 = 50 and left is (35 - 30) * 20 + 150 = 250, so forms
        ' with higher IDs open further down and to the right.
        Dim Set_Defaults As Boolean = False
        If iFormWidth < 50 Then Set_Defaults = True
        If iFormWidth > My.Computer.Screen.WorkingArea.Width Then Set_Defaults = True
        If iFormHeight < 50 Then Set_Defaults = True
        If iFormHeight > My.Computer.Screen.WorkingArea.Height Then Set_Defaults = True
        If iPositionLeft < 0 Then Set_Defaults = True
        If iPositionLeft > My.Computer.Screen.WorkingArea.Width Then Set_Defaults = True
        If iPositionTop < 0 Then Set_Defaults = True
        If iPositionTop > My.Computer.Screen.WorkingArea.Height Then Set_Defaults = True
        If Set_Defaults Then
            iFormWidth = 650
            iFormHeight = 500
            iPositionTop = (FormID - 30) * 10
            iPositionLeft = (FormID - 30) * 20 + 150
        End If

        Me.Size = New System.Drawing.Size(iFormWidth, iFormHeight)
        ' Manual start position lets the Location set on the next line take effect instead of a
        ' system-chosen position.
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(iPositionLeft, iPositionTop)
        ' Only a stored Maximized state is restored; a minimized or any other stored value opens
        ' the form in the normal state.
        If iWindow_State = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Normal
        End If

        Me.ToolStrip.Dock = DockStyle.Fill
        Me.ToolStrip.Visible = Me.ShowToolbar

        ' Only ToolButtons(0) and ToolSeparators(1) are filled here. Refresh_Form enables the
        ' button through index 0, so it must stay the first button built.
        Dim i As Integer = -1
        ReDim Me.ToolButtons(3)
        ReDim Me.ToolSeparators(1)
        '   Display Options
        i += 1
        Me.ToolButtons(i) = New ToolStripButton
        Me.ToolButtons(i).Name = "Display Options"
        Me.ToolButtons(i).Text = "Display Options"
        Me.ToolButtons(i).Image = Me.ImageList1.Images(0)
        Me.ToolButtons(i).ToolTipText = "Set display options"
        Me.ToolButtons(i).Visible = True
        ' The button starts disabled; each rebuild in Refresh_Form sets Enabled from
        ' ShowOptionButton.
        Me.ToolButtons(i).Enabled = False
        Me.ToolButtons(i).Checked = False
        Me.ToolButtons(i).DisplayStyle = ToolStripItemDisplayStyle.Image
        ' Button_Click tells buttons apart by Name, so the Name string set above must match the
        ' Case label there.
        AddHandler Me.ToolButtons(i).Click, AddressOf Button_Click
        Me.ToolStrip.Items.Add(Me.ToolButtons(i))
        '   Separator 1
        Me.ToolSeparators(1) = New ToolStripSeparator
        Me.ToolSeparators(1).Name = "Separator 1"
        Me.ToolSeparators(1).Visible = True
        Me.ToolStrip.Items.Add(Me.ToolSeparators(1))

        ' Editing, resizing, sorting, highlighting and the focus rectangle are all off, so the
        ' grid is display only. Custom merging means only ranges added to MergedRanges are merged.
        With Me.grid
            .AllowMerging = AllowMergingEnum.Custom
            .Dock = DockStyle.Fill
            .AllowEditing = False
            .AllowResizing = AllowResizingEnum.None
            .AllowSorting = AllowSortingEnum.None
            .SelectionMode = SelectionModeEnum.Cell
            .HighLight = HighLightEnum.Never
            .FocusRect = FocusRectEnum.None

            ' Every header row is fixed, because Rows.Fixed equals Rows.Count, so headers never
            ' scroll; result rows are appended below them in Refresh_Form.
            .Rows.Count = Me.nRows
            .Rows.Fixed = Me.nRows
            .Styles("Fixed").WordWrap = True
            .Cols.Count = Me.nCols + 1
            .Cols.Fixed = 0
            .Styles.EmptyArea.BackColor = Color.Transparent
            .Styles.EmptyArea.Border.Direction = BorderDirEnum.Both
            ' An empty-area border in the form's own back colour hides grid lines beyond the last
            ' row and column.
            .Styles.EmptyArea.Border.Color = Me.BackColor
            .Font = New Font(FontName, 8.25, FontStyle.Regular)
        End With
        ' OutputInfo and Results address columns from 1, matching the visible columns.
        Me.grid.Cols(0).Visible = False
        ' These styles serve the numeric style codes. Style0 is the default results style and
        ' Style1 is bold and left-aligned for condensed summary group rows. Style3 is used for
        ' layer break rows, Style4 is the 12 point bold title on white, and Style5 is regular
        ' left-aligned text for the analysis summary. Style2 and Style3 look the same as Style0.
        With Me.Style0
            .Font = New Font(Me.FontName, 8.25, FontStyle.Regular)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.CenterCenter
        End With
        With Me.Style1
            .Font = New Font(Me.FontName, 8.25, FontStyle.Bold)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.LeftCenter
        End With
        With Me.Style2
            .Font = New Font(Me.FontName, 8.25, FontStyle.Regular)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.CenterCenter
        End With
        With Me.Style3
            .Font = New Font(Me.FontName, 8.25, FontStyle.Regular)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.CenterCenter
        End With
        With Me.Style4
            .Font = New Font(Me.FontName, 12.0, FontStyle.Bold)
            .ForeColor = Color.Black
            .BackColor = Color.White
            .TextAlign = TextAlignEnum.LeftCenter
        End With
        With Me.Style5
            .Font = New Font(Me.FontName, 8.25, FontStyle.Regular)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.LeftCenter
        End With
        ' Column widths are scaled by cAdmin.DPI_Correction; with a correction of 1.25, an 80
        ' pixel column becomes 100. The shaft resistance branch sets columns 1 to 34 and the toe
        ' branch columns 1 to 19, so those forms need at least that many data columns in
        ' FormOptions(1).
        Select Case FormID
            Case cAdmin.Form_ID.OutputResults_Stress_Total
                Me.grid.Cols(1).Width = CInt(130 * cAdmin.DPI_Correction)
                Me.grid.Cols(2).Width = CInt(130 * cAdmin.DPI_Correction)
            Case cAdmin.Form_ID.OutputResults_Analysis_Summary
                Me.grid.Cols(1).Width = CInt(175 * cAdmin.DPI_Correction)
                Me.grid.Cols(2).Width = CInt(330 * cAdmin.DPI_Correction)
            Case cAdmin.Form_ID.OutputResults_Shaft_Resistance
                For iCol As Integer = 1 To 33
                    Me.grid.Cols(iCol).Width = CInt(75 * cAdmin.DPI_Correction)
                Next
                Me.grid.Cols(34).Width = CInt(150 * cAdmin.DPI_Correction)
            Case cAdmin.Form_ID.OutputResults_Toe_Resistance
                For iCol As Integer = 1 To 19
                    Me.grid.Cols(iCol).Width = CInt(75 * cAdmin.DPI_Correction)
                Next
            Case Else
                Me.grid.Cols(1).Width = CInt(65 * cAdmin.DPI_Correction)
                For iCol As Integer = 2 To Me.nCols
                    Me.grid.Cols(iCol).Width = CInt(80 * cAdmin.DPI_Correction)
                Next
        End Select


        ' The toolbar row autosizes to its content, and the grid row takes all the remaining
        ' height.
        Panel.Dock = DockStyle.Fill
        Panel.RowCount = 2
        Panel.ColumnCount = 1
        Panel.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Panel.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Panel.Controls.Add(Me.ToolStrip, 0, 0)
        Panel.Controls.Add(Me.grid, 0, 1)
        Me.Controls.Add(Panel)

    End Sub
    ''' <summary>
    ''' Shows the form after making sure it holds current results, and does nothing until
    ''' Analysis_Marker reaches 1. Passing False lets an unchanged analysis reuse the grid as
    ''' already built.
    ''' </summary>
    Friend Sub Display_Form()
        If Analysis_Marker < 1 Then Exit Sub

        Me.DatasetID = 1

        Call Me.Refresh_Form(False)
        Me.Visible = True
        Me.Activate()

    End Sub
    ''' <summary>
    ''' A rebuild runs only when Force_Refresh is set, when Analysis_Marker differs from the value
    ''' at the last rebuild, or on the first call, since Refresh_Form_Marker starts True. The
    ''' rebuild resets the grid to its fixed header rows, then writes header cells from OutputInfo.
    ''' It then appends one row per Target_Depths entry, with layer break rows between them.
    ''' </summary>
    Friend Sub Refresh_Form(ByVal Force_Refresh As Boolean)
        If Analysis_Marker < 1 Then Exit Sub

        If Force_Refresh Then Me.Refresh_Form_Marker = True
        If Not Me.Old_Analysis_Marker = Analysis_Marker Then
            Me.Refresh_Form_Marker = True
            Me.Old_Analysis_Marker = Analysis_Marker
        End If
        If Not Me.Refresh_Form_Marker Then Exit Sub

        ' The flag is cleared before rebuilding, so a later call with the same Analysis_Marker
        ' returns at the check above unless forced.
        Me.Refresh_Form_Marker = False
        Me.ToolButtons(0).Enabled = Me.ShowOptionButton

        ' Setting Rows.Count back to nRows drops every result row added by the previous rebuild.
        ' Columns hidden for a previous design method are shown again before this pass hides its
        ' own set.
        Me.grid.Rows.Count = Me.nRows
        Me.grid.Rows.Fixed = Me.nRows
        Me.grid.Cols.Count = Me.nCols + 1
        For j As Integer = 1 To Me.nCols
            Me.grid.Cols(j).Visible = True
        Next
        ' Clearing merges also discards the layer-break and summary group merges of the previous
        ' pass.
        Me.grid.MergedRanges.Clear()
        Dim FormID As Integer = CInt(Me.Tag)

        ' Row 0 is the title row: merged across all columns, given the Style4 title style and 36
        ' pixels high, but kept hidden except while Print_Form runs.
        Dim hBaseRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(0, 0, 0, Me.nCols)
        Me.grid.MergedRanges.Add(hBaseRange)
        Dim hHeaderRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(0, 0, 0, Me.nCols)
        hHeaderRange.Style = Me.grid.Styles(Me.Styles(4))
        Me.grid.Rows(0).Height = 36
        Me.grid.Rows(0).Visible = False

        Dim iRow As Integer
        ' OutputInfo(FormID, 0).Count holds the number of header entries for this form, which
        ' start at index 1. Each entry's Row is shifted down by one past the title row, so an
        ' entry with Row 0 lands in grid row 1.
        For i As Integer = 1 To OutputInfo(FormID, 0).Count
            iRow = OutputInfo(FormID, i).Row
            iRow += 1
            Dim iCol1 As Integer = OutputInfo(FormID, i).Col1
            Dim iCol2 As Integer = OutputInfo(FormID, i).Col2
            Dim iVar As Integer = OutputInfo(FormID, i).VarID
            Dim iText As String = OutputInfo(FormID, i).Text
            Dim iUnit As Integer = OutputInfo(FormID, i).UnitID
            Dim iStyle As Integer = OutputInfo(FormID, i).Style

            Dim ValueText As String = ""
            ' At most one row is added per entry, so an entry may reach only one row beyond the
            ' current row count.
            If iRow + 1 > Me.grid.Rows.Count Then Me.grid.Rows.Add()
            ' When Col1 and Col2 differ, the cells between them on the entry's row are merged; the
            ' text goes into Col1, which the merge shows across the span.
            If Not iCol1 = iCol2 Then
                Dim hCellRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(iRow, iCol1, iRow, iCol2)
                Me.grid.MergedRanges.Add(hCellRange)
            End If
            ' Later sources override earlier ones: a unit ID beats literal text, which beats the
            ' variable value. An entry with both VarID and UnitID set shows the unit text.
            ' Variable values are formatted in English units for print output.
            If iVar > 0 Then ValueText = cVariables.Get_Validated_Variable(iVar, cUnits.English, 0, cAdmin.OutputType.Print)
            If Len(iText) > 0 Then ValueText = iText
            If iUnit > 0 Then ValueText = cVariables.Get_Units_Info(iUnit, True)
            ' A Style of 1 to 5 applies that named style to the whole Col1..Col2 span through the
            ' Styles array; 0 leaves the span's current style.
            If iStyle > 0 Then
                Dim hCellRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(iRow, iCol1, iRow, iCol2)
                hCellRange.Style = Me.grid.Styles(Me.Styles(iStyle))
            End If
            Me.grid.Item(iRow, iCol1) = ValueText
        Next

        ' Result rows are appended after the last header row, however many rows the header loop
        ' ended with.
        iRow = Me.grid.Rows.Count - 1
        ' By default every result form shows layer breaks and keeps every depth entry; the cases
        ' below turn these off per form and pick the depth list. Target_Depths(0) is the entry
        ' count, so a form ID not listed keeps the one-element array with count 0 and gets no
        ' result rows.
        Dim Include_Topsoil_Layer As Boolean = True
        Dim Include_HoldBack_Layer As Boolean = True
        Dim Include_Bedrock_Layer As Boolean = True
        Dim Target_Depths(0) As Integer : Target_Depths(0) = 0
        Dim Next_Depth_Layer As Integer = 0
        Dim Label_Style As String = Me.Styles(0)
        Dim Condense_Results As Boolean = False
        Select Case FormID
            Case cAdmin.Form_ID.OutputResults_Stress_Effective
                Target_Depths = cUser_Results.Get_Results_Stress_Eff()
            Case cAdmin.Form_ID.OutputResults_Stress_Total
                Target_Depths = cUser_Results.Get_Results_Stress_Total()
            Case cAdmin.Form_ID.OutputResults_Analysis_Summary
                Label_Style = Me.Styles(5)
                Include_Topsoil_Layer = False
                Condense_Results = True
                Target_Depths = cUser_Results.Get_Results_Analysis_Summary_Table()
            Case cAdmin.Form_ID.OutputResults_Shaft_Resistance
                Include_Topsoil_Layer = False
                Include_HoldBack_Layer = False
                Include_Bedrock_Layer = False
                Target_Depths = cUser_Results.Get_Results_Shaft_Resistance()
                ' The shaft resistance columns shown depend on the pile design method, and each
                ' case hides its own set of columns. Columns 1 and 27 to 29 stay visible under
                ' every case, and a method not listed leaves all 34 columns visible.
                Select Case Pile_Design_Method
                    Case cAdmin.Method.LRFD_Bowles  '   LRFD_Bowles
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                        grid.Cols(19).Visible = False
                        grid.Cols(20).Visible = False
                        grid.Cols(21).Visible = False
                        grid.Cols(22).Visible = False
                        grid.Cols(23).Visible = False
                        grid.Cols(24).Visible = False
                        grid.Cols(25).Visible = False
                        grid.Cols(26).Visible = False
                        grid.Cols(34).Visible = False
                    Case cAdmin.Method.ASD_Tomlinson    '   ASD_Tomlinson
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                        grid.Cols(19).Visible = False
                        grid.Cols(20).Visible = False
                        grid.Cols(21).Visible = False
                        grid.Cols(22).Visible = False
                        grid.Cols(23).Visible = False
                        grid.Cols(24).Visible = False
                        grid.Cols(25).Visible = False
                        grid.Cols(26).Visible = False
                    Case cAdmin.Method.ASD_Nordlund_Clay    '   ASD_Nordlund_Clay
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                        grid.Cols(19).Visible = False
                        grid.Cols(20).Visible = False
                        grid.Cols(21).Visible = False
                        grid.Cols(22).Visible = False
                        grid.Cols(23).Visible = False
                        grid.Cols(24).Visible = False
                        grid.Cols(25).Visible = False
                        grid.Cols(26).Visible = False
                    Case cAdmin.Method.ASD_Nordlund_Granular    '   ASD_Nordlund_Granular
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                        grid.Cols(19).Visible = False
                        grid.Cols(20).Visible = False
                        grid.Cols(21).Visible = False
                        grid.Cols(22).Visible = False
                        grid.Cols(23).Visible = False
                        grid.Cols(24).Visible = False
                        grid.Cols(25).Visible = False
                        grid.Cols(26).Visible = False
                    Case cAdmin.Method.Semi_Empirical   '   Semi_Empirical
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(19).Visible = False
                        grid.Cols(20).Visible = False
                        grid.Cols(21).Visible = False
                        grid.Cols(22).Visible = False
                        grid.Cols(23).Visible = False
                        grid.Cols(24).Visible = False
                        grid.Cols(25).Visible = False
                        grid.Cols(26).Visible = False
                    Case cAdmin.Method.LCPC_Bustamante  '   LCPC_Bustamante
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                        grid.Cols(23).Visible = False
                        grid.Cols(24).Visible = False
                        grid.Cols(25).Visible = False
                        grid.Cols(26).Visible = False
                        grid.Cols(34).Visible = False
                    Case cAdmin.Method.NGI_ODA  '   NGI_ODA
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                        grid.Cols(21).Visible = False
                        grid.Cols(22).Visible = False
                        grid.Cols(25).Visible = False
                        grid.Cols(26).Visible = False
                    Case cAdmin.Method.FHWA_GEC12   '   FHWA_GEC12
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                        grid.Cols(21).Visible = False
                        grid.Cols(22).Visible = False
                        grid.Cols(23).Visible = False
                        grid.Cols(24).Visible = False
                        grid.Cols(34).Visible = False
                End Select
                ' Without the taper effect, this fixed set of columns is hidden on top of whatever
                ' the method hid; hiding an already hidden column changes nothing.
                If Not cAnalysis.Include_Taper_Effect Then
                    grid.Cols(5).Visible = False
                    grid.Cols(6).Visible = False
                    grid.Cols(16).Visible = False
                    grid.Cols(18).Visible = False
                    grid.Cols(22).Visible = False
                    grid.Cols(24).Visible = False
                    grid.Cols(26).Visible = False
                    grid.Cols(30).Visible = False
                    grid.Cols(31).Visible = False
                    grid.Cols(32).Visible = False
                    grid.Cols(33).Visible = False
                End If


            Case cAdmin.Form_ID.OutputResults_Toe_Resistance
                Include_Topsoil_Layer = False
                Include_HoldBack_Layer = False
                Include_Bedrock_Layer = False
                Target_Depths = cUser_Results.Get_Results_Toe_Resistance()
                ' Same scheme for toe resistance. The cases hide only columns within 2 to 18, so
                ' columns 1 and 19 stay visible under every method.
                Select Case Pile_Design_Method
                    Case cAdmin.Method.LRFD_Bowles  '   LRFD_Bowles
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                    Case cAdmin.Method.ASD_Tomlinson    '   ASD_Tomlinson
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                    Case cAdmin.Method.ASD_Nordlund_Clay    '   ASD_Nordlund_Clay
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                    Case cAdmin.Method.ASD_Nordlund_Granular    '   ASD_Nordlund_Granular
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                    Case cAdmin.Method.Semi_Empirical   '   Semi_Empirical
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(14).Visible = False
                        grid.Cols(15).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                    Case cAdmin.Method.LCPC_Bustamante  '   LCPC_Bustamante
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(17).Visible = False
                        grid.Cols(18).Visible = False
                    Case cAdmin.Method.NGI_ODA  '   NGI_ODA
                        grid.Cols(2).Visible = False
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(18).Visible = False
                    Case cAdmin.Method.FHWA_GEC12   '   FHWA_GEC12
                        grid.Cols(3).Visible = False
                        grid.Cols(4).Visible = False
                        grid.Cols(5).Visible = False
                        grid.Cols(6).Visible = False
                        grid.Cols(7).Visible = False
                        grid.Cols(8).Visible = False
                        grid.Cols(9).Visible = False
                        grid.Cols(10).Visible = False
                        grid.Cols(11).Visible = False
                        grid.Cols(12).Visible = False
                        grid.Cols(13).Visible = False
                        grid.Cols(16).Visible = False
                        grid.Cols(17).Visible = False
                End Select

            Case cAdmin.Form_ID.OutputResults_Pile_Resistance
                Include_HoldBack_Layer = False
                Target_Depths = cUser_Results.Get_Results_Pile_Resistance()
            Case cAdmin.Form_ID.OutputResults_Settlement
                ' Only the settlement form sets a layer marker. For every other form
                ' Next_Depth_Layer stays 0, which decides which Case below writes the break text.
                Next_Depth_Layer = cUser_Results.Result_Type_Marker.Settlement_Layer
                Target_Depths = cUser_Results.Get_Results_Settlement(False)

            Case cAdmin.Form_ID.OutputResults_Pile_Residual
                Target_Depths = cUser_Results.Get_Results_Pile_Residual()
            Case cAdmin.Form_ID.OutputResults_Head_Down_Test
                Include_Topsoil_Layer = False
                Target_Depths = cUser_Results.Get_Results_Head_Down_Test()
            Case cAdmin.Form_ID.OutputResults_O_Cell_Test
                Include_Topsoil_Layer = False
                Target_Depths = cUser_Results.Get_Results_O_Cell_Test()
            Case cAdmin.Form_ID.OutputResults_Embedment_Analysis
                Include_HoldBack_Layer = False
                Include_Bedrock_Layer = False
                Target_Depths = cUser_Results.Get_Results_Embedment_Analysis()
            Case cAdmin.Form_ID.OutputResults_Neutral_Plane
                Include_HoldBack_Layer = False
                Include_Bedrock_Layer = False
                Target_Depths = cUser_Results.Get_Results_Neutral_Plane()
            Case cAdmin.Form_ID.OutputResults_Pile_Profile
                Target_Depths = cUser_Results.Get_Results_Pile_Profile()
        End Select

        ' Include_Layer starts True only when topsoil is included, so the first results row can be
        ' preceded by the first layer's break. It is set True again after a row whose depth equals
        ' the current label's top. s is the 1-based LayerLabel index of the next break to write.
        Dim Include_Layer As Boolean = Include_Topsoil_Layer
        Dim s As Integer = 1
        ' BeginUpdate and EndUpdate bracket the row appends, so the grid redraws once at the end.
        Me.grid.BeginUpdate()
        For i As Integer = 1 To Target_Depths(0)
            ' A break row is written only when a break is due and the current label's text is
            ' non-empty. It spans columns 1 to nCols, uses Style3, and takes its text from the
            ' Case matching Next_Depth_Layer.
            If Include_Layer And Not LayerLabel(s).Text = "" Then  '   Layer Break
                Me.grid.Rows.Add()
                iRow += 1
                Dim hMergeRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(iRow, 1, iRow, Me.nCols)
                Me.grid.MergedRanges.Add(hMergeRange)
                Select Case Next_Depth_Layer
                    Case cUser_Results.Result_Type_Marker.Stress_Layer
                        Me.grid.Item(iRow, 1) = LayerLabel(s).Text
                    Case cUser_Results.Result_Type_Marker.Settlement_Layer
                        Me.grid.Item(iRow, 1) = LayerLabel(s).Text + LayerLabel(s).Settl_Info
                    Case cUser_Results.Result_Type_Marker.Resistance_Layer
                        Me.grid.Item(iRow, 1) = LayerLabel(s).Text + LayerLabel(s).Resistance_Info
                End Select
                Dim LayerRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(iRow, 1, iRow, Me.nCols)
                LayerRange.Style = Me.grid.Styles(Me.Styles(3))
                s += 1
                ' s never exceeds 25, so after the 25th break every later break and depth match
                ' uses LayerLabel(25).
                If s > 25 Then s = 25
                Include_Layer = False
            End If
            ' With hold-back excluded, an entry whose decimal text ends in 9 is skipped by
            ' advancing i, unless it is the last entry; entries ending in 1 are skipped the same
            ' way when bedrock is excluded. Only one step is taken per check, and the loop's own
            ' increment then moves past the entry that was written. For example, with entries
            ' 1200009 and 1250000 and hold-back excluded, the row for 1250000 is written at the
            ' first entry's turn.
            If Not Include_HoldBack_Layer Then
                If CStr(Target_Depths(i)).EndsWith("9") AndAlso i < Target_Depths(0) Then i += 1
            End If
            If Not Include_Bedrock_Layer Then
                If CStr(Target_Depths(i)).EndsWith("1") AndAlso i < Target_Depths(0) Then i += 1
            End If
            '   Write Depth label
            If Condense_Results Then
                Select Case i
                    Case 5, 11, 18, 31
                        Dim hMergeRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(iRow, 1, iRow, Me.nCols)
                        Me.grid.MergedRanges.Add(hMergeRange)
                        Dim LayerRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(iRow, 1, iRow, Me.nCols)
                        LayerRange.Style = Me.grid.Styles(Me.Styles(1))
                End Select
            End If
            '   Write Row Results
            Me.grid.Rows.Add()
            iRow += 1
            For j As Integer = 1 To Me.nCols
                Me.grid.Item(iRow, j) = Results(i, j)
            Next
            Dim ResultsRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(iRow, 1, iRow, Me.nCols)
            ResultsRange.Style = Me.grid.Styles(Label_Style)
            ' Column 34 of each shaft resistance row is reset to the grid's Normal style after the
            ' row style is applied.
            If FormID = cAdmin.Form_ID.OutputResults_Shaft_Resistance Then
                Dim PileRange As C1.Win.C1FlexGrid.CellRange = Me.grid.GetCellRange(iRow, 34, iRow, 34)
                PileRange.Style = Me.grid.Styles(CellStyleEnum.Normal)
            End If
            ' Layer tops are matched to depth entries as integers scaled by 100000. A Depth_Top of
            ' 3.5 becomes 350000, and an entry exactly equal to it makes the next iteration write
            ' a break before its row. Breaks happen only when topsoil is included.
            If Include_Topsoil_Layer AndAlso CInt(LayerLabel(s).Depth_Top * 100000) = Target_Depths(i) Then Include_Layer = True
        Next
        Me.grid.EndUpdate()


    End Sub
    ''' <summary>
    ''' Prints the grid with a title row and a footer, using page settings from
    ''' cPrinting.Get_Printer_Settings. Row 0 is shown only for the print and hidden again
    ''' afterwards, and its title joins the form's caption with the project name.
    ''' </summary>
    Friend Sub Print_Form()
        '   Copy Title Information To Top Row

        Me.grid.BeginUpdate()
        Dim FormTitle As String = Me.Text
        Dim AssetTitle As String = cVariables.Get_Base_Variable(cAdmin.System_ID.Output_Analysis, cAdmin.Variable_ID.Project_Name, cUnits.English, cAdmin.DataType.Text)
        Dim GridTitle As String = FormTitle + " - " + AssetTitle
        ' The title goes into column 1 of row 0, and the merge over row 0 spans it across all
        ' columns.
        Me.grid.Item(0, 1) = GridTitle
        Me.grid.Rows(0).Visible = True
        Me.grid.EndUpdate()

        '   Set Footer label
        Dim strAppName As String = MyApp.Title + " (v."
        strAppName += My.Application.Info.Version.Major.ToString() + "."
        strAppName += My.Application.Info.Version.Minor.ToString() + "."
        strAppName += My.Application.Info.Version.Build.ToString() + "."
        strAppName += My.Application.Info.Version.Revision.ToString() + ")"
        Dim PageText As String = "Page {0} of {1}"
        ' The footer has three tab-separated parts: the application title with its four-part
        ' version, the page text with its {0} and {1} placeholders, and the current time.
        Dim PrintTime As String = strAppName + Chr(9) + PageText + Chr(9) + Now
        Me.grid.PrintParameters.Footer = PrintTime
        Me.grid.PrintParameters.FooterFont = New Font(Me.FontName, 10, FontStyle.Regular)

        '   Set Page Settings
        Dim PrinterSettings() As String = cPrinting.Get_Printer_Settings

        ' The settings array is read by position: 0 is the printer name, 1 to 4 are the left,
        ' right, top and bottom margins in the order the Margins constructor takes them, and 5 is
        ' the landscape flag.
        Dim oPrintDocument As System.Drawing.Printing.PrintDocument = Me.grid.PrintParameters.PrintDocument
        oPrintDocument.DefaultPageSettings.PrinterSettings().PrinterName = PrinterSettings(0)
        ' Processes pending window messages before the hard margins of the newly named printer are
        ' read.
        Application.DoEvents()

        '   Calculate Margin Points
        Dim HardMarginX As Integer = CInt(oPrintDocument.DefaultPageSettings().HardMarginX)
        ' Left and top margins are reduced by the printer's hard margin, and right and bottom
        ' margins are increased by it; each result is then raised to at least 1. With settings of
        ' 50 and a HardMarginX of 20, left becomes 30 and right becomes 70; a left setting of 10
        ' gives -10, clamped to 1.
        Dim HardMarginY As Integer = CInt(oPrintDocument.DefaultPageSettings().HardMarginY)
        Dim MarginPoints(4) As Integer
        MarginPoints(1) = CInt(PrinterSettings(1)) - HardMarginX
        MarginPoints(2) = CInt(PrinterSettings(2)) + HardMarginX
        MarginPoints(3) = CInt(PrinterSettings(3)) - HardMarginY
        MarginPoints(4) = CInt(PrinterSettings(4)) + HardMarginY
        For i As Integer = 1 To 4
            If MarginPoints(i) < 1 Then MarginPoints(i) = 1
        Next


        Me.grid.PrintParameters.PrintDocument.DefaultPageSettings.Landscape = CBool(PrinterSettings(5))
        Me.grid.PrintParameters.PrintDocument.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(MarginPoints(1), MarginPoints(2), MarginPoints(3), MarginPoints(4))
        '   Print Grid to Printer
        Dim printFlags As Integer = 1
        Me.grid.PrintGrid(Me.Text, printFlags)

        '   Hide Top Row for Title Information
        Me.grid.Rows(0).Visible = False
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' Saves the grid as comma-separated text with a fixed flag set. Any exception is logged to
    ''' cAdmin.AppLog with the path and form caption and returned as False instead of propagating.
    ''' </summary>
    Friend Function Export_Form_To_Text(ByVal Filepath As String) As Boolean
        Dim bReturn As Boolean = True
        Try
            Dim SaveFlags As Integer = 0
            SaveFlags += 8
            SaveFlags += 1
            SaveFlags += 2
            Me.grid.SaveGrid(Filepath, C1.Win.C1FlexGrid.FileFormatEnum.TextComma, SaveFlags)
        Catch Exception As Exception
            cAdmin.AppLog.Add("...Export_Form_To_Text()...")
            cAdmin.AppLog.Add("...FilePath: " + Filepath)
            cAdmin.AppLog.Add("...Form: " + Me.Text)
            cAdmin.AppLog.Add("...Exception: " + Exception.Message)
            bReturn = False
        End Try
        Application.DoEvents()
        Return bReturn
    End Function
    ''' <summary>
    ''' Excel worksheet names are limited to 31 characters, so a longer caption is cut to 28
    ''' characters plus "...": a 40 character caption becomes exactly 31. Errors are logged and
    ''' returned as False, as in the text export.
    ''' </summary>
    Friend Function Export_Form_To_Excel(ByVal Filepath As String) As Boolean
        Dim bReturn As Boolean = True
        Try
            Dim FormText As String = Me.Text
            If Len(FormText) > 31 Then FormText = FormText.Substring(0, 28) + "..."
            Dim SaveFlags As Integer = 0
            SaveFlags += 1
            SaveFlags += 48
            Me.grid.SaveExcel(Filepath, FormText, SaveFlags)
        Catch Exception As Exception
            cAdmin.AppLog.Add("...Export_Form_To_Excel()...")
            cAdmin.AppLog.Add("...FilePath: " + Filepath)
            cAdmin.AppLog.Add("...Form: " + Me.Text)
            cAdmin.AppLog.Add("...Exception: " + Exception.Message)
            bReturn = False
        End Try
        Application.DoEvents()
        Return bReturn
    End Function

    '****************************************************************************************************************************************
    '   Event Procedures
    '****************************************************************************************************************************************
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Buttons are told apart by Name; Display Options opens frmOutOption with this form's ID
        ' from Tag as its parent.
        Dim Button As New ToolStripButton
        Button = sender
        Dim tParentID As Integer = CInt(Me.Tag)
        Select Case CStr(Button.Name)
            Case "Display Options"
                cForm_Action.Show_Specific_Form("frmOutOption", tParentID)
        End Select

    End Sub

    ''' <summary>
    ''' A user close only hides the form, keeping the instance and its grid so Display_Form can show
    ''' it again. A close for any other reason goes ahead.
    ''' </summary>
    Private Sub frmOutput_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    '****************************************************************************************************************************************
    '   Form Routines
    '****************************************************************************************************************************************
    Private Sub frmOutput_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' On activation this form becomes the target of the shared print and export routines, and
        ' scroll bars are set always visible each time. PrintInfo takes its name and caption, and
        ' the caption retitles the Print menu item, the Print toolbar button and the text-export
        ' menu item. The chart form is then synchronised to this form's ID.
        Dim PrintSub As String
        Dim ExportSub As String

        Me.grid.ScrollBars = ScrollBars.Both
        Me.grid.ScrollOptions = ScrollFlags.AlwaysVisible

        '   Set form as active form
        cOutput_Options.Enable_Output_Options(Me.Name)

        '   Update Selected Form for Output Routines
        PrintInfo.Form = Me.Name
        PrintInfo.Export_Text = Me.Name
        PrintInfo.Topic = Me.Text

        '   Update Main Menu Items
        PrintSub = "Print " + PrintInfo.Topic + "..."
        Call cMainMenu.Modify_Menu_Item(cMainMenu.Menu_Item.Print, PrintSub, True, True, False)
        Call cToolbar.Modify_Toolbar_Button(cToolbar.Button.Print, PrintSub, cToolbar.Toolbar_Item.Print, True, True, False)
        ExportSub = "Export " + PrintInfo.Topic + " to Text File..."
        Call cMainMenu.Modify_Menu_Item(cMainMenu.Menu_Item.File_Output_Text, ExportSub, True, True, False)
        Dim tParentID As Integer = CInt(Me.Tag)
        frmChart.Synchronize_ChartID(tParentID)
    End Sub

End Class
