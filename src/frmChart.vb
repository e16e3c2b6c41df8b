' Builds, shows, prints and exports one of twelve result charts for a pile analysis inside an MDI
' child form, using the C1Chart control. Initialize_Form restores the window's size and place,
' builds the tool strip, and fills the per-chart style tables through Initialize_Chart.
' Synchronize_ChartID then selects which chart the form shows, and Display_Form or Refresh_Form
' redraws it through Build_Chart. Build_Chart loads the data, reads the user's settings, sets
' titles and axes, styles each series and then applies the axis scrolling scale. The tool strip
' handlers either change that scrolling scale directly or open the options dialog and rebuild the
' chart. Everything is keyed by the ChartID field, while Quadrant(0) and Loading hold state for
' the chart currently drawn.
Imports C1.Win.C1Chart

''' <summary>
''' Closing the form by the user only hides it, so a single instance keeps its per-chart tables and
''' scale choices and can be shown again through Display_Form.
''' </summary>
Public Class frmChart

    ''' <summary>
    ''' Holds the options button, the two scale combos and the reset button, in that order from left
    ''' to right.
    ''' </summary>
    Dim ToolStrip As New ToolStrip
    ''' <summary>
    ''' Its two slots are indexed in creation order: 0 is Chart_Options and 1 is Reset_Scaling.
    ''' </summary>
    Dim ToolButtons() As ToolStripButton
    Dim ToolSeparators() As ToolStripSeparator
    ''' <summary>
    ''' Slot 0 must stay the X-axis combo and slot 1 the Y-axis combo, because Set_Axis_Scale
    ''' addresses them by these indexes rather than by name.
    ''' </summary>
    Dim DropDownCombo() As ToolStripComboBox
    Dim FontName As String = "Tahoma"
    ''' <summary>
    ''' Upper bound of the per-chart tables, so indexes run from 0 to 12. Charts use 1 to 12, and
    ''' slot 0 of Quadrant holds the quadrant in use for the chart now drawn.
    ''' </summary>
    Dim ng As Integer = 12
    ''' <summary>
    ''' -1 means no chart is selected, and Build_Chart then does nothing. Synchronize_ChartID
    ''' changes it only for form IDs 31 to 43.
    ''' </summary>
    Dim ChartID As Integer = -1
    ''' <summary>
    ''' True while Build_Chart runs, so that DropDownCombo_Changed ignores the SelectedIndex changes
    ''' that Set_Axis_Scale makes while refilling the combos.
    ''' </summary>
    Dim Loading As Boolean = False

    ' Define chart's formatting data
    Dim Series() As ChartDataSeries
    ''' <summary>
    ''' The second index, 0 to 5, is the series position, so a chart can hold at most six series.
    ''' Initialize_Chart's largest nSeries is 6.
    ''' </summary>
    Dim Show_Series(ng, 5) As Boolean
    ''' <summary>
    ''' Number of series in each chart. It sizes the Series array and bounds every series loop in
    ''' the form.
    ''' </summary>
    Dim nSeries(ng) As Integer
    Dim Labels(ng, 5) As String
    ''' <summary>
    ''' Symbols only appear when Show_Points is True for the chart. Otherwise Build_Chart sets the
    ''' shape to None.
    ''' </summary>
    Dim Symbols(ng, 5) As SymbolShapeEnum
    Dim Show_Points(ng) As Boolean
    Dim Colour(ng, 5) As Color
    ''' <summary>
    ''' Default plotting quadrant for each chart. Get_User_Defaults falls back to it when the stored
    ''' value lies outside 1 to 4.
    ''' </summary>
    Dim Quadrant(ng) As Integer
    Dim Title(ng) As String
    ''' <summary>
    ''' Prefix put before each ratio in the X-axis combo, e.g. "Stress " gives the item "Stress
    ''' 1:5". Set_Axis_Text sets it.
    ''' </summary>
    Dim XScale_Text As String
    Dim YScale_Text As String
    ''' <summary>
    ''' Index, from 0 to 10, into Scaling_Fact and Scaling_Text for each chart's X axis. It starts
    ''' at 0, which is 1:1, and is kept while the form lives.
    ''' </summary>
    Dim X_Scale(ng) As Integer
    Dim Y_Scale(ng) As Integer

    ' Stress distribution (1)
    '       1) Total stress
    '       2) Pore pressure
    '       3) Effective stress

    ' Total Stresses (2)
    '       1) Total stress

    ' Shaft Resistance (3)
    '       1) Shaft Resistance
    '       2) Taper Effect Resistance
    '       3) Total shaft resistance

    ' Pile Resistance (4)
    '       1) Qd + sum Qn
    '       2) Sigma Rs
    '       3) Ru - Sigma Rs

    ' Analysis summary (5)
    '       6 series with summary output tables

    ' Settlement (6)
    '       1 Soil settlement
    '       2 Pile group settlement

    ' Residual Load (7)
    '       1) Ru - sigma Rs
    '       2) Residual load
    '       3) False resistance

    ' Embedment analysis (8)
    '       1) Shaft capacity
    '       2) Toe capacity
    '       3) Total capacity

    ' Neutral plane analysis (9)
    '       1) Dead load
    '       2) Total load
    '       3) Ru - Sigma Rs

    ' Pile profile (10)
    '       1) As
    '       2)  Asx

    ' Head-down loading test (11)
    '       1) total load vs pile compression
    '       2) total balanced load vs toe movement
    '       3) total load vs head movement
    '       4) toe load vs toe movement
    '       5) Shaft load vs head movement

    ' Bidirectional loading test (12)
    '       1) Cell Upward Load-Movement
    '       2) Head Movement
    '       3) Cell Downward Load-Movement
    '       4) Toe Movement

    Dim Scaling_Fact() As Double = {1, 0.5, 0.3333, 1 / 4, 1 / 5, 0.1, 1 / 20, 1 / 25, 1 / 50, 0.01333, 0.01}
    ''' <summary>
    ''' Runs parallel to Scaling_Fact, so both arrays need the same 11 entries. For example, index 9
    ''' pairs "1:75" with 0.01333, which is about 1/75, the share of the axis kept in view.
    ''' </summary>
    Dim Scaling_Text() As String = {"1:1", "1:2", "1:3", "1:4", "1:5", "1:10", "1:20", "1:25", "1:50", "1:75", "1:100"}
    ''' <summary>Separator between the numbers of the Debug.Print lines in Print_Chart.</summary>
    Const iSpc As String = " "


    ''' <summary>
    ''' Must run once before any chart is built, because Build_Chart needs the tool strip combos and
    ''' the style tables that this sets up.
    ''' </summary>
    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal FormOptions() As Object)

        ' Registers the form in the shared All_Forms list. The form ID is kept in Tag so the
        ' instance can be told apart from other chart forms.
        Call All_Forms.Add(Me)
        Me.Tag = FormID

        Me.MdiParent = frmMain
        Me.MinimizeBox = False

        ' Read in last user defined size and location settings
        Dim w As Integer = cVariables.Get_Base_Variable(50, FormID, 0, 0)
        ' Settings 50 to 54 hold the stored width, height, left, top and window state of this form
        ' ID.
        Dim d As Integer = cVariables.Get_Base_Variable(51, FormID, 0, 0)
        Dim x As Integer = cVariables.Get_Base_Variable(52, FormID, 0, 0)
        Dim y As Integer = cVariables.Get_Base_Variable(53, FormID, 0, 0)
        Dim s As Integer = cVariables.Get_Base_Variable(54, FormID, 0, 0)

        ' Add error handling so unexpectadely large values do not cause default window size problems
        Dim ErrFlag As Boolean = False
        ' Any size under 50 or beyond the screen's working area, and any position off it, rejects
        ' all four stored values together rather than one at a time.
        If w < 50 Then ErrFlag = True
        If w > My.Computer.Screen.WorkingArea.Width Then ErrFlag = True
        If d < 50 Then ErrFlag = True
        If d > My.Computer.Screen.WorkingArea.Height Then ErrFlag = True
        If x < 0 Then ErrFlag = True
        If x > My.Computer.Screen.WorkingArea.Width Then ErrFlag = True
        If y < 0 Then ErrFlag = True
        If y > My.Computer.Screen.WorkingArea.Height Then ErrFlag = True

        ' Load default sizes and locations if the settings read in produced errors
        If ErrFlag = True Then
            ' The defaults cascade by form ID, so chart forms do not stack. For example, form 33
            ' opens at x = 33*20+150 = 810 and y = 330.
            w = 400
            d = 450
            y = FormID * 10
            x = FormID * 20 + 150
        End If

        ' Set the chart form's size and location
        Me.Size = New System.Drawing.Size(w, d)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(x, y)
        ' A stored state of 2 restores a maximized window, and any other value gives a normal
        ' window.
        If s = 2 Then Me.WindowState = FormWindowState.Maximized Else Me.WindowState = FormWindowState.Normal

        ' Configure the tool strip that sits at the top of the form
        Toolstrip.Dock = DockStyle.Top
        Toolstrip.AutoSize = False
        ' The height scales with DPI_Correction so the image buttons keep their room on high-DPI
        ' screens.
        Toolstrip.Height = 30 * DPI_Correction
        Toolstrip.Visible = True

        ' Declare some local variables
        Dim ch1, ch2, i As Integer
        ' Each counter starts at -1 and is raised before use, so the first item of each kind lands
        ' in slot 0.
        i = -1 ' Track subscript to the next avaliable option in the ToolButtons array object
        ch1 = -1 ' Track subscript to the next avaliable option in the ToolSeparators array object
        ch2 = -1 ' Track subscript to the next avaliable option in the DropdownCombo array object

        ' Create the ToolStrip interface for the drawing
        '-----------------------------------------------

        ReDim ToolButtons(1)
        ReDim ToolSeparators(2)
        ReDim DropDownCombo(1)

        ' Add chart options button to the toolstrip
        '------------------------------------------
        i = i + 1
        ToolButtons(i) = New ToolStripButton
        ' Button_Click dispatches on this Name, so renaming it breaks the button.
        ToolButtons(i).Name = "Chart_Options" : ToolButtons(i).Text = "Chart Options"
        ToolButtons(i).Image = ImageList1.Images(0)
        ToolButtons(i).ToolTipText = "Set chart options"
        ToolButtons(i).Visible = True : ToolButtons(i).Enabled = True : ToolButtons(i).Checked = False
        ToolButtons(i).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i))

        ' Add a separator
        '----------------
        ch1 = ch1 + 1
        ToolSeparators(ch1) = New ToolStripSeparator
        ToolSeparators(ch1).Name = "Separator 2"
        ToolSeparators(ch1).Visible = True
        ToolStrip.Items.Add(ToolSeparators(ch1))

        ' Add dropdown list for selecting X-axis scale
        '---------------------------------------------
        ch2 = ch2 + 1
        DropDownCombo(ch2) = New ToolStripComboBox
        ' DropDownCombo_Changed tells the axes apart by this Name ("X-Axis"/"Y-Axis").
        DropDownCombo(ch2).Name = "X-Axis" : DropDownCombo(ch2).ToolTipText = "Select X-axis scale"
        ' DropDownList keeps the user to the listed ratios, so SelectedIndex is always a valid
        ' index into Scaling_Fact once the items are loaded.
        DropDownCombo(ch2).FlatStyle = FlatStyle.Standard : DropDownCombo(ch2).DropDownStyle = ComboBoxStyle.DropDownList
        DropDownCombo(ch2).Sorted = False : DropDownCombo(ch2).Size = New Size(150 * DPI_Correction, 25)
        AddHandler DropDownCombo(ch2).SelectedIndexChanged, AddressOf DropDownCombo_Changed
        ToolStrip.Items.Add(DropDownCombo(ch2))

        ' Add a separator
        '----------------
        ch1 = ch1 + 1
        ToolSeparators(ch1) = New ToolStripSeparator
        ToolSeparators(ch1).Name = "Separator 1"
        ToolSeparators(ch1).Visible = True
        ToolStrip.Items.Add(ToolSeparators(ch1))

        ' Add dropdown list for selecting Y-axis scale
        '---------------------------------------------
        ch2 = ch2 + 1
        DropDownCombo(ch2) = New ToolStripComboBox
        DropDownCombo(ch2).Name = "Y-Axis" : DropDownCombo(ch2).ToolTipText = "Select Y-axis scale"
        DropDownCombo(ch2).FlatStyle = FlatStyle.Standard : DropDownCombo(ch2).DropDownStyle = ComboBoxStyle.DropDownList
        DropDownCombo(ch2).Sorted = False : DropDownCombo(ch2).Size = New Size(150 * DPI_Correction, 25)
        AddHandler DropDownCombo(ch2).SelectedIndexChanged, AddressOf DropDownCombo_Changed
        ToolStrip.Items.Add(DropDownCombo(ch2))

        ' Add a separator
        '----------------
        ch1 = ch1 + 1
        ToolSeparators(ch1) = New ToolStripSeparator
        ToolSeparators(ch1).Name = "Separator 0"
        ToolSeparators(ch1).Visible = True
        ToolStrip.Items.Add(ToolSeparators(ch1))

        ' Add reset scaling button
        '-------------------------
        i = i + 1
        ToolButtons(i) = New ToolStripButton
        ToolButtons(i).Name = "Reset_Scaling" : ToolButtons(i).Text = "Reset Axes Scaling"
        ToolButtons(i).Image = ImageList1.Images(1)
        ToolButtons(i).ToolTipText = "Reset axes scaling to 1:1"
        ToolButtons(i).Visible = True : ToolButtons(i).Enabled = True : ToolButtons(i).Checked = False
        ToolButtons(i).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i))

        ' Add toolstrip to the form
        '--------------------------
        Call Me.Controls.Add(ToolStrip)

        ' Initialize charting
        Call Initialize_Chart()

    End Sub
    ''' <summary>
    ''' Fills the style tables for charts 1 to 12. The local ChartID shadows the field, so the
    ''' field's current selection is left unchanged. The order of the blocks fixes which ChartID
    ''' each chart gets.
    ''' </summary>
    Private Sub Initialize_Chart()

        Dim iLabel As Integer
        Dim ChartID As Integer = 0


        ' Stress distributions, page 100
        ChartID = ChartID + 1
        iLabel = -1
        ' nSeries must match the number of Labels rows filled below, because Build_Chart styles
        ' exactly that many series.
        nSeries(ChartID) = 6
        Title(ChartID) = "Stress Distribution"
        ' Quadrant 4 is used by the depth charts. Set_Quadrant puts the X axis on top and reverses
        ' the Y axis, so the plot reads downward from the top.
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total Stress (Initial)" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Black
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Pore Pressure (Initial)" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Blue
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Effective Stress (Initial)" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Crimson
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total Stress (Final)" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Dot : Colour(ChartID, iLabel) = Color.Black
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Pore Pressure (Final)" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Dot : Colour(ChartID, iLabel) = Color.Blue
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Effective Stress (Final)" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Dot : Colour(ChartID, iLabel) = Color.Crimson

        ' Total stresses, page 116 (Settlement calc)
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 1
        Title(ChartID) = "Total Stresses"
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total Stress" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Blue

        ' Shaft resistance, page 134 (Shaft Resistance calc)
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 3
        Title(ChartID) = "Shaft Resistance"
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Shaft Resistance" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Crimson
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Taper Effect Resistance" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Blue
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total Shaft Resistance" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Black

        ' Pile resistance, page 138
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 3
        Title(ChartID) = "Pile Resistance"
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Qd+ΣQn" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Crimson
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "ΣRs" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Black
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Ru-ΣRs" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Blue

        ' Analysis summary, page 141
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 6
        Title(ChartID) = "Analysis Summary"
        Quadrant(ChartID) = 4
        ' The summary chart sets only bar colours. Its labels are taken from the results table in
        ' Set_Series_Data, and bars use no symbols.
        iLabel = iLabel + 1 : Colour(ChartID, iLabel) = Color.Gainsboro
        iLabel = iLabel + 1 : Colour(ChartID, iLabel) = Color.DarkGray
        iLabel = iLabel + 1 : Colour(ChartID, iLabel) = Color.Gray
        iLabel = iLabel + 1 : Colour(ChartID, iLabel) = Color.Yellow
        iLabel = iLabel + 1 : Colour(ChartID, iLabel) = Color.Green
        iLabel = iLabel + 1 : Colour(ChartID, iLabel) = Color.Red

        ' Settlement, page 154
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 2
        Title(ChartID) = "Settlement"
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Soil Settlement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Green
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Pile Group Settlement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Crimson

        ' Negative skin friction, page 158
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 3
        Title(ChartID) = "Residual Load"
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Ru-ΣRs" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Blue
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Residual" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Black
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "False Resistance" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Crimson

        ' Embedment analysis, page 160
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 3
        Title(ChartID) = "Embedment Analysis"
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Shaft, Rs" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Blue
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Toe, Rt" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Black
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total, Ru" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Crimson

        ' Neutral plane analysis, page 174
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 3
        Title(ChartID) = "Neutral Plane Analysis"
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Dead Load" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Crimson
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total Load" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Green
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Ru-ΣRs" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Blue

        ' Pile profile, page 194
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 2
        Title(ChartID) = "Pile Profile"
        Quadrant(ChartID) = 4
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Shaft, As" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Crimson
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Section, Asx" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Blue

        ' Head-down loading test, page 232
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 5
        Title(ChartID) = "Head-Down Loading Test Simulation"
        ' The two loading-test charts use quadrant 1, an ordinary layout with the X axis at the
        ' bottom and no reversal.
        Quadrant(ChartID) = 1
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total Load vs Pile Compression" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Green
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total Load vs Toe Movement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Red
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Total Load vs Head Movement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.DarkBlue
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Toe Load vs Toe Movement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Maroon
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Shaft Load vs Head Movement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.RoyalBlue

        ' Bidirectional loading test, page 234
        ChartID = ChartID + 1
        iLabel = -1
        nSeries(ChartID) = 4
        Title(ChartID) = "Bidirectional Loading Test Simulation"
        Quadrant(ChartID) = 1
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Cell Upward Load-Movement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.DarkBlue
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Head Movement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Red
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Cell Downward Load-Movement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.RoyalBlue
        iLabel = iLabel + 1 : Labels(ChartID, iLabel) = "Toe Movement" : Symbols(ChartID, iLabel) = SymbolShapeEnum.Box : Colour(ChartID, iLabel) = Color.Maroon

    End Sub
    ''' <summary>
    ''' Maps a results form ID to a chart. For example, 31 gives chart 1 and 42 gives chart 12,
    ''' while 43 shares chart 4 (Pile Resistance). Any other ID keeps the current ChartID.
    ''' </summary>
    Friend Sub Synchronize_ChartID(ByVal rFormID As Integer)
        Select Case rFormID
            Case 31, 32, 33, 34, 35, 36, 37, 38, 39, 40, 41, 42 : ChartID = rFormID - 30
            Case 43 : ChartID = 4
        End Select
    End Sub
    ''' <summary>
    ''' Rebuilds the chart before the form becomes visible, so the form never shows stale data.
    ''' </summary>
    Friend Sub Display_Form()
        Call Refresh_Form(False)
        Me.Visible = True
        Me.Activate()
    End Sub
    ''' <summary>
    ''' Force_Refresh is accepted but does not change the work. The chart is always rebuilt in full.
    ''' </summary>
    Friend Sub Refresh_Form(ByVal Force_Refresh As Boolean)
        Call Build_Chart()
    End Sub
    ''' <summary>
    ''' Redraws the chart for ChartID from scratch. Each step fills a part of the chart that a later
    ''' step relies on, so the order of calls matters.
    ''' </summary>
    Private Sub Build_Chart()

        Dim iSeries As Integer

        If ChartID < 1 Then Exit Sub ' No chart selected to display
        Me.Cursor = Cursors.WaitCursor

        Me.Loading = True

        ' Clear the chart form
        Me.Text = Title(ChartID)
        ' Reset clears the series, titles and axis settings of whatever chart was shown before.
        cChart.Reset()

        ' Re-size the chart to fill the form
        cChart.Width = Me.Width - 12
        ' Leaves room inside the form for its border and the tool strip at the top.
        cChart.Height = Me.Height - 60

        ' Set chart back and border colour
        cChart.BackColor = System.Drawing.Color.White
        cChart.BorderStyle = BorderStyle.FixedSingle

        ' Set the font info
        cChart.Font = New Font(FontName, 12, FontStyle.Regular)

        ' Assign the series data
        Call Set_Series_Data()


        ' Read in which series to plot
        Call Get_User_Defaults()

        ' Initialize the chart settings
        Call Set_Chart_Type()
        Call Set_Quadrant()
        Call Set_Titles()
        Call Set_Legends()
        Call Set_Axis_Text()
        Call Set_Axis_Format()

        ' Loop through the designated series
        For iSeries = 0 To nSeries(ChartID) - 1

            ' Assign the list of chart properties
            Series(iSeries).Label = Labels(ChartID, iSeries)
            Series(iSeries).LineStyle.Thickness = 1
            Series(iSeries).LineStyle.Color = Colour(ChartID, iSeries)
            If Show_Points(ChartID) = True Then
                Series(iSeries).SymbolStyle.Shape = Symbols(ChartID, iSeries)
                Series(iSeries).SymbolStyle.Color = Colour(ChartID, iSeries)
                Series(iSeries).SymbolStyle.Size = 3

            Else
                Series(iSeries).SymbolStyle.Shape = SymbolShapeEnum.None

            End If

            ' Hide, or display the selected series
            If Show_Series(ChartID, iSeries) = False Then Series(iSeries).Display = SeriesDisplayEnum.Exclude

        Next iSeries

        ' Now set the axis scaling
        Call Set_Axis_Scale()

        ' Reset the cursor to idle
        Me.Cursor = Cursors.Default

        Me.Loading = False

    End Sub
    ''' <summary>
    ''' Puts one series per line of chart ChartID into chart group 0 and into Series, in the order of
    ''' its Labels, from the table cUser_Results builds for the matching results form (31 to 42).
    ''' XCol and YCol give each series' columns of that table (Results, row 0 holds the row count):
    ''' the depth charts plot against column 1 (depth), the load tests plot load against movement.
    ''' Rows whose cells are not numbers (empty, "-") are left out. The summary (chart 5) gives one
    ''' bar per share of the total resistance and names its series with the table's captions.
    ''' </summary>
    Private Sub Set_Series_Data()

        Dim iSeries, iRow, nRows As Integer
        Dim XCol() As Integer = {}
        Dim YCol() As Integer = {}
        Dim XData, YData As List(Of Double)

        ' Build_Chart styles Series(0) to Series(nSeries - 1), so they exist even without results
        cChart.ChartGroups(0).ChartData.SeriesList.Clear()
        ' The SeriesList is cleared and exactly nSeries new series are created, so Series(i) lines
        ' up with Labels(ChartID, i) even when reading the results fails.
        ReDim Series(nSeries(ChartID) - 1)
        For iSeries = 0 To nSeries(ChartID) - 1
            Series(iSeries) = cChart.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
        Next iSeries

        Try
            Select Case ChartID
                Case 1 ' Total, pore and effective stress at the initial (columns 2 to 4) and final period (5 to 7)
                    cUser_Results.Get_Results_Stress_Eff()
                    ' Six series share depth in column 1 on Y and take columns 2 to 7 in turn on
                    ' X.
                    XCol = {2, 3, 4, 5, 6, 7} : YCol = {1, 1, 1, 1, 1, 1}
                Case 2
                    cUser_Results.Get_Results_Stress_Total()
                    XCol = {2} : YCol = {1}
                Case 3 ' Cumulative shaft resistance, taper effect and their total
                    cUser_Results.Get_Results_Shaft_Resistance()
                    XCol = {29, 32, 33} : YCol = {1, 1, 1}
                Case 4 ' Load in the pile (306), sum of resistance (307), Ru - sum Rs (308)
                    cUser_Results.Get_Results_Pile_Resistance()
                    XCol = {4, 5, 6} : YCol = {1, 1, 1}
                Case 5 ' Row k holds the percentage in column 1 and its caption in column 2
                    cUser_Results.Get_Results_Analysis_Summary_Chart()
                    For iSeries = 0 To nSeries(ChartID) - 1
                        ' Row k+1 of the results feeds bar k, so the bar's legend text follows the
                        ' table's caption.
                        Labels(ChartID, iSeries) = Results(iSeries + 1, 2)
                        ' Every bar sits at X = 1, so the six shares stand side by side at one
                        ' category position.
                        Series(iSeries).X.CopyDataIn(New Double() {1})
                        Series(iSeries).Y.CopyDataIn(New Double() {CDbl(Results(iSeries + 1, 1))})
                    Next iSeries
                Case 6 ' Soil settlement (321) and pile group settlement (324), in the graph's units
                    cUser_Results.Get_Results_Settlement(True)
                    XCol = {5, 9} : YCol = {1, 1}
                Case 7
                    cUser_Results.Get_Results_Pile_Residual()
                    XCol = {2, 3, 4} : YCol = {1, 1, 1}
                Case 8
                    cUser_Results.Get_Results_Embedment_Analysis()
                    XCol = {2, 3, 4} : YCol = {1, 1, 1}
                Case 9
                    cUser_Results.Get_Results_Neutral_Plane()
                    XCol = {2, 3, 4} : YCol = {1, 1, 1}
                Case 10 ' As (211) and Asx (212)
                    cUser_Results.Get_Results_Pile_Profile()
                    XCol = {3, 4} : YCol = {1, 1}
                Case 11 ' Loads: 1 head, 2 shaft, 3 toe; movements: 4 compression, 5 toe, 6 head
                    cUser_Results.Get_Results_Head_Down_Test()
                    ' Pairs each X with its Y column. For example, series 3 plots toe load (column
                    ' 3) against toe movement (column 5), and series 4 plots shaft load (column 2)
                    ' against head movement (column 6).
                    XCol = {4, 5, 6, 5, 6} : YCol = {1, 1, 1, 3, 2}
                Case 12 ' Upper side: 1 load, 2 cell, 5 head; lower side: 6 load, 7 cell, 9 toe
                    cUser_Results.Get_Results_O_Cell_Test()
                    XCol = {1, 1, 6, 6} : YCol = {2, 5, 7, 9}
            End Select

            ' Chart 5 leaves XCol empty, so the loop below adds nothing to its bars. Every other
            ' case fills XCol and YCol with the same length.
            nRows = CInt(Results(0, 0))
            For iSeries = 0 To XCol.Length - 1
                XData = New List(Of Double)
                YData = New List(Of Double)
                For iRow = 1 To nRows
                    ' The test is made per series. A non-numeric cell in one series' columns drops
                    ' that row only from that series, while other series still plot it.
                    If IsNumeric(Results(iRow, XCol(iSeries))) AndAlso IsNumeric(Results(iRow, YCol(iSeries))) Then
                        XData.Add(CDbl(Results(iRow, XCol(iSeries))))
                        YData.Add(CDbl(Results(iRow, YCol(iSeries))))
                    End If
                Next iRow
                ' CopyDataIn replaces the series' values with the filtered rows. A series with no
                ' numeric rows gets empty arrays.
                Series(iSeries).X.CopyDataIn(XData.ToArray())
                Series(iSeries).Y.CopyDataIn(YData.ToArray())
            Next iSeries

        Catch ex As Exception
            AppLog.Add("Error in frmChart.Set_Series_Data(" & ChartID & ")...")
            AppLog.Add("...Exception: " & ex.Message)
            MsgBox("The results for this chart could not be read.", MsgBoxStyle.Exclamation, Title(ChartID))
        End Try

    End Sub
    Private Sub Get_User_Defaults()

        Dim iSeries As Integer

        ' Get the quadrant to plot it in
        Quadrant(0) = cVariables.Get_Base_Variable(75, ChartID, 0, 1)
        If Quadrant(0) < 1 Then Quadrant(0) = Quadrant(ChartID)
        If Quadrant(0) > 4 Then Quadrant(0) = Quadrant(ChartID)

        ' Read in which series to show, and which to hide
        For iSeries = 0 To nSeries(ChartID) - 1
            ' Setting 76 holds one show flag per series position, and setting 77 one points flag
            ' per chart. The numeric values are converted to Boolean on assignment.
            Show_Series(ChartID, iSeries) = cVariables.Get_Base_Variable(76, ChartID, iSeries, 1)
        Next iSeries
        Show_Points(ChartID) = cVariables.Get_Base_Variable(77, ChartID, 0, 1)

    End Sub
    Private Sub Set_Chart_Type()

        ' Set the chart type to bar graph or line graph

        Select Case ChartID

            Case 5 ' Analysis summary
                ' The summary is the only bar chart. Every other chart plots X against Y with a
                ' boxed plot area.
                cChart.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar
                cChart.ChartArea.PlotArea.Boxed = False

            Case Else
                cChart.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot
                cChart.ChartArea.PlotArea.Boxed = True
                cChart.ChartArea.Inverted = False


        End Select

    End Sub
    ''' <summary>
    ''' Picks which edge each axis sits on and whether it runs reversed, from Quadrant(0).
    ''' Build_Chart only runs with a ChartID of 1 or more, so the Else branch sets the layout it
    ''' draws.
    ''' </summary>
    Private Sub Set_Quadrant()


        If ChartID = 0 Then
            Select Case Quadrant(0)
                Case 1 : Me.cChart.ChartArea.AxisX.Compass = CompassEnum.West : Me.cChart.ChartArea.AxisY.Compass = CompassEnum.South
                    Me.cChart.ChartArea.AxisX.Reversed = False : Me.cChart.ChartArea.AxisY.Reversed = False
                Case 2 : Me.cChart.ChartArea.AxisX.Compass = CompassEnum.East : Me.cChart.ChartArea.AxisY.Compass = CompassEnum.South
                    Me.cChart.ChartArea.AxisX.Reversed = False : Me.cChart.ChartArea.AxisY.Reversed = True
                Case 3 : Me.cChart.ChartArea.AxisX.Compass = CompassEnum.East : Me.cChart.ChartArea.AxisY.Compass = CompassEnum.North
                    Me.cChart.ChartArea.AxisX.Reversed = True : Me.cChart.ChartArea.AxisY.Reversed = True
                Case Else : Me.cChart.ChartArea.AxisX.Compass = CompassEnum.West : Me.cChart.ChartArea.AxisY.Compass = CompassEnum.North
                    Me.cChart.ChartArea.AxisX.Reversed = True : Me.cChart.ChartArea.AxisY.Reversed = False
            End Select
        Else
            Select Case Quadrant(0)
                Case 1 : Me.cChart.ChartArea.AxisX.Compass = CompassEnum.South : Me.cChart.ChartArea.AxisY.Compass = CompassEnum.West
                    Me.cChart.ChartArea.AxisX.Reversed = False : Me.cChart.ChartArea.AxisY.Reversed = False
                Case 2 : Me.cChart.ChartArea.AxisX.Compass = CompassEnum.South : Me.cChart.ChartArea.AxisY.Compass = CompassEnum.East
                    Me.cChart.ChartArea.AxisX.Reversed = True : Me.cChart.ChartArea.AxisY.Reversed = False
                Case 3 : Me.cChart.ChartArea.AxisX.Compass = CompassEnum.North : Me.cChart.ChartArea.AxisY.Compass = CompassEnum.East
                    Me.cChart.ChartArea.AxisX.Reversed = True : Me.cChart.ChartArea.AxisY.Reversed = True
                Case Else : Me.cChart.ChartArea.AxisX.Compass = CompassEnum.North : Me.cChart.ChartArea.AxisY.Compass = CompassEnum.West
                    ' Quadrant 4, and any value other than 1 to 3, puts the X axis along the top
                    ' and runs Y downward from it, as the depth charts need.
                    Me.cChart.ChartArea.AxisX.Reversed = False : Me.cChart.ChartArea.AxisY.Reversed = True
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Builds the header from up to three chart lines plus setting 101. Empty parts are skipped, so
    ''' no blank lines appear. The footer lines come out empty for every chart, so the footer is
    ''' hidden.
    ''' </summary>
    Private Sub Set_Titles()

        Dim Chart_Header(2), Chart_Footer(1) As String
        Dim Footer As String

        Select Case ChartID
            Case 1
                Chart_Header(0) = "Stress Distribution"
                Chart_Header(1) = cVariables.Get_Validated_Variable(961, 0, 0, 1)
                Chart_Header(2) = ""
            Case 2
                Chart_Header(0) = "Total Stress"
                Chart_Header(1) = cVariables.Get_Validated_Variable(962, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 3
                Chart_Header(0) = "Shaft Resistance"
                Chart_Header(1) = cVariables.Get_Validated_Variable(963, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 4
                Chart_Header(0) = "Pile Resistance"
                Chart_Header(1) = cVariables.Get_Validated_Variable(963, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 5
                Chart_Header(0) = "Load and Resistance"
                Chart_Header(1) = cVariables.Get_Validated_Variable(963, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 6
                Chart_Header(0) = "Pile Group Settlement"
                Chart_Header(1) = cVariables.Get_Validated_Variable(961, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 7
                Chart_Header(0) = "Residual Load"
                Chart_Header(1) = cVariables.Get_Validated_Variable(963, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 8
                Chart_Header(0) = "Embedment Analysis"
                Chart_Header(1) = cVariables.Get_Validated_Variable(963, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 9
                Chart_Header(0) = "Neutral Plane Analysis"
                Chart_Header(1) = cVariables.Get_Validated_Variable(963, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 10
                Chart_Header(0) = "Pile Profile"
                Chart_Header(1) = cVariables.Get_Validated_Variable(965, 0, 0, 1)
                Chart_Header(2) = ""
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 11
                Chart_Header(0) = "Head-Down Loading Test Simulation"
                Chart_Header(1) = cVariables.Get_Validated_Variable(963, 0, 0, 1)
                Chart_Header(2) = cVariables.Get_Validated_Variable(967, 0, 0, 1)
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
            Case 12
                Chart_Header(0) = "Bidirectional Loading Test Simulation"
                Chart_Header(1) = cVariables.Get_Validated_Variable(964, 0, 0, 1)
                Chart_Header(2) = cVariables.Get_Validated_Variable(967, 0, 0, 1)
                Chart_Footer(0) = ""
                Chart_Footer(1) = ""
        End Select

        ' Merge the linked information into one line-feed delimited variable
        Dim Tx As String = ""
        ' Len of an unset (Nothing) string is 0 in Visual Basic, so unset header or footer slots
        ' are skipped like empty ones. For example, chart 11 with every part present gives four
        ' header lines joined by line feeds.
        If Len(Chart_Header(0)) > 0 Then Tx = Tx & Chart_Header(0)
        If Len(Chart_Header(1)) > 0 Then Tx = Tx & vbLf & Chart_Header(1)
        If Len(Chart_Header(2)) > 0 Then Tx = Tx & vbLf & Chart_Header(2)

        Dim C As String = cVariables.Get_Base_Variable(101, 100, 0, 1)
        If Len(C) > 0 Then Tx = Tx & vbLf & C

        ' Add the title information to the charts
        cChart.Header.Style.Font = New Font(FontName, 12, FontStyle.Bold)
        cChart.Header.Compass = CompassEnum.North
        cChart.Header.Text = Tx
        ' An empty header is hidden so it leaves no space above the plot.
        If Len(Tx) > 0 Then cChart.Header.Visible = True Else cChart.Header.Visible = False

        Footer = ""
        If Len(Chart_Footer(0)) > 0 Then Footer = Footer & Chart_Footer(0)
        If Len(Chart_Footer(1)) > 0 Then Footer = Footer & vbLf & Chart_Footer(1)

        ' Add the footer info
        cChart.Footer.Style.Font = New Font(FontName, 9.75, FontStyle.Bold)
        cChart.Footer.Compass = CompassEnum.South
        cChart.Footer.Text = Footer
        If Len(Footer) > 0 Then cChart.Footer.Visible = True Else cChart.Footer.Visible = False

    End Sub
    Private Sub Set_Legends()

        ' Set the legend information
        cChart.Legend.Style.Font = New Font(FontName, 9.75, FontStyle.Regular)
        Select Case ChartID
            Case 5
                ' The summary puts its legend on the right, headed with what the bar values mean.
                ' Other charts show an untitled legend below the plot.
                cChart.Legend.Text = "% of Total Resistance, Ru"
                cChart.Legend.Compass = CompassEnum.East
            Case Else
                cChart.Legend.Text = ""
                cChart.Legend.Compass = CompassEnum.South
        End Select
        cChart.Legend.Visible = True

    End Sub
    ''' <summary>
    ''' Sets both axis titles, each with its unit text from Get_Units_Info, and the prefixes used in
    ''' the scale combos.
    ''' </summary>
    Private Sub Set_Axis_Text()

        Dim X_global, Y_global As String
        X_global = ""
        Y_global = ""

        Select Case ChartID

            Case 1 ' Stress distribution
                X_global = "Stress " & cVariables.Get_Units_Info(32, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Stress "
                YScale_Text = "Depth "

            Case 2 ' Total stress
                X_global = "Stress " & cVariables.Get_Units_Info(32, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Stress "
                YScale_Text = "Depth "

            Case 3 ' Shaft resistance
                X_global = "Resistance " & cVariables.Get_Units_Info(38, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Resistance "
                YScale_Text = "Depth "

            Case 4 ' Pile resistance
                X_global = "Load and Resistance " & cVariables.Get_Units_Info(38, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Resistance "
                YScale_Text = "Depth "

            Case 5 ' Analysis summary, Page 147-148
                X_global = ""
                Y_global = ""
                XScale_Text = ""
                YScale_Text = ""

            Case 6 ' Settlement, Page 160
                X_global = "Settlement " & cVariables.Get_Units_Info(37, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Settlement "
                YScale_Text = "Depth "

            Case 7 ' Residual load, page 163
                X_global = "Resistance " & cVariables.Get_Units_Info(38, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Resistance "
                YScale_Text = "Depth "

            Case 8 ' Embedment analysis, Page 164-165
                X_global = "Resistance " & cVariables.Get_Units_Info(38, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Resistance "
                YScale_Text = "Depth "

            Case 9 ' Neutral plane analysis, Page 181-183
                X_global = "Load and Resistance " & cVariables.Get_Units_Info(38, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Load "
                YScale_Text = "Depth "


            Case 10 ' Pile profile, Page 193-199
                ' The pile profile X axis carries two units, one for each plotted quantity, As and
                ' Asx.
                X_global = "Area " & cVariables.Get_Units_Info(49, True) & " and " & cVariables.Get_Units_Info(48, True)
                Y_global = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Area"
                YScale_Text = "Depth "

            Case 11 'Loading test simulation, Page 233-234
                X_global = "Movement " & cVariables.Get_Units_Info(37, True)
                Y_global = "Load " & cVariables.Get_Units_Info(38, True)
                XScale_Text = "Movement "
                YScale_Text = "Load "

            Case 12
                ' Chart 12 puts load on X and movement on Y, the opposite of chart 11, to match
                ' the columns Set_Series_Data pairs for it.
                X_global = "Load " & cVariables.Get_Units_Info(38, True)
                Y_global = "Movement " & cVariables.Get_Units_Info(37, True)
                XScale_Text = "Load "
                YScale_Text = "Movement "

        End Select

        cChart.ChartArea.AxisX.Font = New Font(FontName, 12, FontStyle.Regular)
        cChart.ChartArea.AxisY.Font = New Font(FontName, 12, FontStyle.Regular)


        ' Chart 5 gets empty titles here, so its axes carry no text.
        cChart.ChartArea.AxisX.Text = X_global
        cChart.ChartArea.AxisY.Text = Y_global

    End Sub
    ''' <summary>
    ''' Refills both scale combos and applies the stored scrolling scale of each axis. Reset_Scaling
    ''' also calls it, outside Build_Chart.
    ''' </summary>
    Private Sub Set_Axis_Scale()

        Dim i As Integer

        DropDownCombo(0).Items.Clear()
        DropDownCombo(1).Items.Clear()

        ' Adds 11 items, one for each entry of Scaling_Text and Scaling_Fact, so a combo index can
        ' serve as an index into both arrays.
        For i = 0 To 10
            DropDownCombo(0).Items.Add(XScale_Text & Scaling_Text(i))
            DropDownCombo(1).Items.Add(YScale_Text & Scaling_Text(i))
        Next i

        ' Note that setting the max value first cased C1Chart to throw an error for 
        ' the X-axis values for the total load vs head and toe movements for Ru


        Dim xcAxis, ycAxis As C1.Win.C1Chart.Axis
        Dim scrollScale_X, scrollScale_Y As Double

        xcAxis = cChart.ChartArea.AxisX
        ycAxis = cChart.ChartArea.AxisY

        ' The scale is the share of the axis range kept in view. For example, an index of 3 gives
        ' 0.25, so a quarter of the range shows and the scroll bar moves through the rest.
        scrollScale_X = Scaling_Fact(X_Scale(ChartID))
        scrollScale_Y = Scaling_Fact(Y_Scale(ChartID))

        ' Set the axes scaling to be auto-set
        xcAxis.AutoMin = True
        xcAxis.AutoMax = True
        xcAxis.AutoMinor = True
        xcAxis.AutoMajor = True

        xcAxis.GridMajor.Pattern = LinePatternEnum.Solid
        xcAxis.GridMajor.Color = Color.DarkGray
        xcAxis.GridMajor.Visible = True


        xcAxis.ScrollBar.Alignment = System.Drawing.StringAlignment.Near
        xcAxis.ScrollBar.Buttons = AxisScrollBarButtonFlags.Default

        ' The scroll bar range is copied from the axis after the auto settings, so scrolling
        ' covers the full span of the data.
        xcAxis.ScrollBar.Min = xcAxis.Min
        xcAxis.ScrollBar.Max = xcAxis.Max
        xcAxis.ScrollBar.Scale = scrollScale_X

        ' At 1:1 the whole axis fits, so the scroll bar is hidden.
        If scrollScale_X = 1 Then xcAxis.ScrollBar.Visible = False Else xcAxis.ScrollBar.Visible = True

        ' Setting SelectedIndex raises SelectedIndexChanged. Within Build_Chart, Loading makes the
        ' handler ignore it, and on reset the handler finds the index unchanged.
        DropDownCombo(0).SelectedIndex = X_Scale(ChartID)

        ycAxis.AutoMin = True
        ycAxis.AutoMax = True
        ycAxis.AutoMinor = True
        ycAxis.AutoMajor = True

        ycAxis.GridMajor.Pattern = LinePatternEnum.Solid
        ycAxis.GridMajor.Color = Color.DarkGray
        ycAxis.GridMajor.Visible = True


        ycAxis.ScrollBar.Alignment = System.Drawing.StringAlignment.Near
        ycAxis.ScrollBar.Buttons = AxisScrollBarButtonFlags.Default

        ycAxis.ScrollBar.Min = ycAxis.Min
        ycAxis.ScrollBar.Max = ycAxis.Max
        ycAxis.ScrollBar.Scale = scrollScale_Y

        If scrollScale_Y = 1 Then ycAxis.ScrollBar.Visible = False Else ycAxis.ScrollBar.Visible = True

        DropDownCombo(1).SelectedIndex = Y_Scale(ChartID)

    End Sub
    Private Sub Set_Axis_Format()

        ' Shows thousands separators and up to two decimals. For example, 12345.678 shows as
        ' "12,345.68" and 2.5 as "2.5".
        Dim AnnoFormatString As String = "#,##0.##"
        Dim xAxis As C1.Win.C1Chart.Axis = cChart.ChartArea.AxisX
        Dim yAxis As C1.Win.C1Chart.Axis = cChart.ChartArea.AxisY

        ' Alter the scaling format
        Select Case ChartID
            Case 5 ' Analysis summary
                ' For the bar summary, the X axis is annotated with value labels rather than
                ' numbers, and only the Y axis uses the numeric format.
                xAxis.AnnoMethod = AnnotationMethodEnum.ValueLabels
                xAxis.AnnoFormat = FormatEnum.NumericFixed
                yAxis.AnnoMethod = AnnotationMethodEnum.Values
                yAxis.AnnoFormat = FormatEnum.NumericGeneral
                yAxis.AnnoFormatString = AnnoFormatString
            Case Else
                xAxis.AnnoMethod = AnnotationMethodEnum.Values
                xAxis.AnnoFormat = FormatEnum.NumericGeneral
                xAxis.AnnoFormatString = AnnoFormatString
                yAxis.AnnoMethod = AnnotationMethodEnum.Values
                yAxis.AnnoFormat = FormatEnum.NumericGeneral
                yAxis.AnnoFormatString = AnnoFormatString
        End Select

    End Sub
    ''' <summary>
    ''' Both tool strip buttons share this handler, which tells them apart by the Name set in
    ''' Initialize_Form.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Code to select which button was clicked
        Dim myButton As System.Windows.Forms.ToolStripButton = New System.Windows.Forms.ToolStripButton
        myButton = DirectCast(sender, System.Windows.Forms.ToolStripButton)

        Select Case myButton.Name

            Case "Chart_Options"
                ' The layout is 0 for ChartID, 1 for the title, 2 for the quadrant, then a label
                ' and show flag pair for each series from 3, and 15 for the points flag. Six
                ' series fill slots 3 to 14, so 15 stays free.
                Dim FormOptions(14 + 2 * nSeries(ChartID)) As String
                Dim Status As Boolean
                Dim ch2, iSeries As Integer

                FormOptions(0) = ChartID
                FormOptions(1) = Title(ChartID)
                FormOptions(2) = Quadrant(0)
                ch2 = 2
                For iSeries = 0 To nSeries(ChartID) - 1
                    ch2 = ch2 + 1 : FormOptions(ch2) = Labels(ChartID, iSeries)
                    ch2 = ch2 + 1 : FormOptions(ch2) = Show_Series(ChartID, iSeries)
                Next iSeries
                FormOptions(15) = Show_Points(ChartID)

                ' Load the Chart_Options Form
                Status = False
                Status = frmChart_Options.Show_Chart_Options(FormOptions)
                ' A True result means the options were accepted. The full rebuild runs
                ' Get_User_Defaults again, so the chart redraws with the stored settings.
                If Status = True Then Call Refresh_Form(True)

            Case "Reset_Scaling"
                ' Index 0 is 1:1. Set_Axis_Scale then hides both scroll bars and selects the first
                ' item in each combo.
                X_Scale(ChartID) = 0
                Y_Scale(ChartID) = 0
                Call Set_Axis_Scale()

        End Select

    End Sub
    ''' <summary>
    ''' Applies a newly chosen ratio to one axis without rebuilding the chart. The choice is saved
    ''' in X_Scale or Y_Scale for the current ChartID.
    ''' </summary>
    Private Sub DropDownCombo_Changed(ByVal sender As Object, ByVal e As EventArgs)

        ' Code to select which combo box was changed
        If Loading = True Then Exit Sub ' Scale will change when chart is built

        Dim myCombo As System.Windows.Forms.ToolStripComboBox = New System.Windows.Forms.ToolStripComboBox
        myCombo = DirectCast(sender, System.Windows.Forms.ToolStripComboBox)

        Dim nScale0, nScale1 As Integer
        Dim ScalingFact As Double

        Select Case myCombo.Name
            Case "X-Axis"
                nScale0 = X_Scale(ChartID)
                X_Scale(ChartID) = myCombo.SelectedIndex
                nScale1 = X_Scale(ChartID)
            Case "Y-Axis"
                nScale0 = Y_Scale(ChartID)
                Y_Scale(ChartID) = myCombo.SelectedIndex
                nScale1 = Y_Scale(ChartID)
        End Select

        ' Leaves when the stored index already matches the combo. This happens when Set_Axis_Scale
        ' sets the index it just read from X_Scale or Y_Scale.
        If nScale1 = nScale0 Then Exit Sub

        ' For example, choosing "Depth 1:10" (index 5) gives 0.1, so a tenth of the Y range shows
        ' and the scroll bar appears.
        ScalingFact = Scaling_Fact(nScale1)

        Select Case myCombo.Name
            Case "X-Axis"
                cChart.ChartArea.AxisX.ScrollBar.Scale = ScalingFact
                If ScalingFact = 1 Then
                    cChart.ChartArea.AxisX.ScrollBar.Visible = False
                Else
                    cChart.ChartArea.AxisX.ScrollBar.Visible = True
                End If


            Case "Y-Axis"
                cChart.ChartArea.AxisY.ScrollBar.Scale = ScalingFact
                If ScalingFact = 1 Then
                    cChart.ChartArea.AxisY.ScrollBar.Visible = False
                Else
                    cChart.ChartArea.AxisY.ScrollBar.Visible = True
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Prints the chart stretched into the page area inside the user's margins. It uses the
    ''' printer, margins and orientation returned by cPrinting.Get_Printer_Settings.
    ''' </summary>
    Friend Sub Print_Chart()

        Dim Printer_Margins() As Integer
        Dim OffsetX, OffsetY, PrintWidth, PrintHeight, MarginX, MarginY As Integer
        Dim PrintDoc As New Drawing.Printing.PrintDocument
        Dim PrintSettings() As String
        Dim PS As Drawing.Printing.PageSettings = PrintDoc.DefaultPageSettings
        PrintDoc.DocumentName = Title(ChartID)

        ' Set the printer name to the default printer for windows
        PrintSettings = cPrinting.Get_Printer_Settings()
        ' Slot 0 of the printer settings is the printer name. Slots 1 to 4 are the left, right,
        ' top and bottom margins, and slot 5 is the landscape flag.
        PrintDoc.DefaultPageSettings.PrinterSettings.PrinterName = PrintSettings(0)
        Application.DoEvents()

        ' Get the portrait/landscape layout
        PS.Landscape = PrintSettings(5)

        ' Calculate the printable area
        PrintWidth = CInt(PS.PrintableArea.Width)
        PrintHeight = CInt(PS.PrintableArea.Height)
        ' PrintableArea is given for portrait, so the width and height are swapped for landscape
        ' pages.
        If PS.Landscape = True Then
            PrintWidth = CInt(PS.PrintableArea.Height)
            PrintHeight = CInt(PS.PrintableArea.Width)
        End If
        ' Mono leaves PrintableArea empty (its hard margins are 0): the paper is the printable area.
        If PrintWidth = 0 Then PrintWidth = If(PS.Landscape, PS.PaperSize.Height, PS.PaperSize.Width)
        If PrintHeight = 0 Then PrintHeight = If(PS.Landscape, PS.PaperSize.Width, PS.PaperSize.Height)

        ' Get the page marginal offset
        OffsetX = CInt(PrintDoc.DefaultPageSettings.HardMarginX)
        OffsetY = CInt(PrintDoc.DefaultPageSettings.HardMarginY)

        ' Subtract the hard margins from the margin settings
        ReDim Printer_Margins(4)
        ' The margins are stored from the paper edge, but printing starts at the hard margin. For
        ' example, a left margin of 100 with a HardMarginX of 25 leaves an offset of 75.
        Printer_Margins(1) = CInt(PrintSettings(1)) - OffsetX ' Left
        Printer_Margins(2) = CInt(PrintSettings(2)) - OffsetX ' Right
        Printer_Margins(3) = CInt(PrintSettings(3)) - OffsetY ' Top
        Printer_Margins(4) = CInt(PrintSettings(4)) - OffsetY ' Bottom

        ' Set the size of the bounding rectangle within which to print the drawing
        MarginX = Printer_Margins(1)
        MarginY = Printer_Margins(3)
        Debug.Print("Margin: " & MarginX & iSpc & MarginY)
        Debug.Print("Printable area: " & PrintWidth & iSpc & PrintHeight)

        ' Add error handling for unexpected resolution or sizes
        Dim Rectangle As Rectangle
        Rectangle.X = MarginX
        Rectangle.Y = MarginY
        Rectangle.Width = PrintWidth - Printer_Margins(1) - Printer_Margins(2)
        Rectangle.Height = PrintHeight - Printer_Margins(3) - Printer_Margins(4)
        ' When the margins exceed the page, the size falls back to 100, in the page units, so
        ' PrintChart still gets a positive rectangle.
        If Rectangle.Width < 0 Then Rectangle.Width = 100
        If Rectangle.Height < 0 Then Rectangle.Height = 100
        Debug.Print("Rectangle: " & Rectangle.X & iSpc & Rectangle.Y & iSpc & Rectangle.Width & iSpc & Rectangle.Height)

        ' Turn off the scroll bars temporarily to not print them
        If X_Scale(ChartID) > 0 Then cChart.ChartArea.AxisX.ScrollBar.Visible = False
        If Y_Scale(ChartID) > 0 Then cChart.ChartArea.AxisY.ScrollBar.Visible = False

        ' Print the chart
        cChart.PrintDialogUsage = False
        cChart.PrintChart(PrintScaleEnum.Stretch, Rectangle, PS)

        ' Turn the scroll bars back on
        If X_Scale(ChartID) > 0 Then cChart.ChartArea.AxisX.ScrollBar.Visible = True
        If Y_Scale(ChartID) > 0 Then cChart.ChartArea.AxisY.ScrollBar.Visible = True

        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Saves the chart as a bitmap at Filepath, hiding any visible scroll bars during the save the
    ''' same way Print_Chart does.
    ''' </summary>
    Friend Sub Export_Chart(ByVal Filepath As String)


        ' Remove the scroll bars for the export
        If X_Scale(ChartID) > 0 Then cChart.ChartArea.AxisX.ScrollBar.Visible = False
        If Y_Scale(ChartID) > 0 Then cChart.ChartArea.AxisY.ScrollBar.Visible = False

        ' Export the chart image
        cChart.SaveImage(Filepath, System.Drawing.Imaging.ImageFormat.Bmp)

        ' Place the scroll bars back on the chart
        If X_Scale(ChartID) > 0 Then cChart.ChartArea.AxisX.ScrollBar.Visible = True
        If Y_Scale(ChartID) > 0 Then cChart.ChartArea.AxisY.ScrollBar.Visible = True

        Call Play_Sound_File("Done")

    End Sub
    ''' <summary>
    ''' Points the shared PrintInfo at this form and relabels menu items 30 and 26 and toolbar
    ''' button 6. Their Print and Export commands then act on the chart now in front.
    ''' </summary>
    Private Sub frmChart_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        PrintInfo.Form = Me.Name
        PrintInfo.Export_Image = Me.Name
        PrintInfo.Topic = Title(ChartID) & " Graph"
        Dim T As String
        T = "Print " & PrintInfo.Topic & "..." : Call cMainMenu.Modify_Menu_Item(30, T, True, True, False) : Call cToolbar.Modify_Toolbar_Button(6, T, 0, True, True, False)
        T = "Export " & PrintInfo.Topic & " as Image..." : Call cMainMenu.Modify_Menu_Item(26, T, True, True, False)

    End Sub
    Private Sub frmChart_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        ' Disable the print and other image export options
        Dim T As String
        ' Resets the labels and disables the print and export entries, because no chart remains in
        ' front to act on.
        T = "Print..." : Call cMainMenu.Modify_Menu_Item(30, T, False, True, False) : Call cToolbar.Modify_Toolbar_Button(6, T, 0, False, True, False)
        T = "Graph..." : Call cMainMenu.Modify_Menu_Item(26, T, False, True, False)
        ' Only a close by the user is cancelled and turned into a hide, so the instance stays
        ' registered for reuse. Other close reasons, such as the application exiting, go ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    Private Sub frmChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
