' Shows a single curve of force, as a percentage, against movement for one t-z/q-z function group,
' drawn on the cChart control. Initialize_Form restores the saved window geometry and fills
' parallel lookup tables indexed by model number. Display_Form sets the group and forces
' Refresh_Form, which calls Build_Chart. Build_Chart reads the group's model, maps it to GraphID 1
' to 6, and runs the Set_ helpers in a fixed order, loading data before it styles Series(0). A
' user close only hides the form, so the instance and its GroupID persist, while Activated and
' FormClosing switch the shared print and export menu items through PrintInfo.
#Region " Imports "

Imports C1.Win.C1Chart

#End Region

Public Class frmTZGraph

    ' Common variables
    Private FontName As String = "Tahoma"

    ''' <summary>
    ''' Set only by Display_Form; every base-variable read in Build_Chart and Set_Series_Data is
    ''' keyed by it, so a forced refresh before Display_Form reads group 0.
    ''' </summary>
    Private GroupID As Integer

    Private Model As String
    Private Model_Name As String
    ''' <summary>
    ''' Values 1 to 6 select the row of the lookup tables and the Select Case branches below; -1
    ''' makes Build_Chart return early and leaves the previous chart on screen.
    ''' </summary>
    Private GraphID As Integer = -1
    Dim Loading As Boolean = False

    ' Chart information - Parallel arrays
    Private Series() As C1.Win.C1Chart.ChartDataSeries
    ''' <summary>
    ''' Indexed by GraphID like the arrays below; Initialize_Chart fills rows 1 to 6, each with a
    ''' count of one series.
    ''' </summary>
    Private nSeries(10) As Integer

    ''' <summary>
    ''' The second index is the series within a graph; only column 0 is filled and only column 0 is
    ''' read, when Build_Chart styles Series(0).
    ''' </summary>
    Private Labels(10, 5) As String
    Private Symbols(10, 5) As C1.Win.C1Chart.SymbolShapeEnum
    Private Colour(10, 5) As System.Drawing.Color

    Private Quadrant(10) As Integer
    Private Title(10) As String

#Region " Initialization "

    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal FormOptions() As Object)

        ' Initialize the form
        All_Forms.Add(Me)
        ' The FormID passed in also keys the stored geometry read below through base variables 50
        ' to 54.
        Me.Tag = FormID
        Me.MdiParent = frmMain
        Me.MinimizeBox = False

        ' Declare the variables we will be using
        Dim FormWidth As Integer
        Dim FormHeight As Integer
        Dim FormTop As Integer
        Dim FormLeft As Integer
        Dim FormState As Integer

        ' Get the stored values from the base variables
        FormWidth = cVariables.Get_Base_Variable(50, FormID, 0, 0)
        FormHeight = cVariables.Get_Base_Variable(51, FormID, 0, 0)
        FormLeft = cVariables.Get_Base_Variable(52, FormID, 0, 0)
        FormTop = cVariables.Get_Base_Variable(53, FormID, 0, 0)
        FormState = cVariables.Get_Base_Variable(54, FormID, 0, 0)

        ' Check the values we retrieved
        Dim Invalid As Boolean = False

        ' Width and height must be at least 50 and no larger than the working area; left and top
        ' must lie between 0 and the working-area size. Any one failure replaces all four values,
        ' but FormState is never checked.
        If FormWidth < 50 Then Invalid = True
        If FormWidth > My.Computer.Screen.WorkingArea.Width Then Invalid = True

        If FormHeight < 50 Then Invalid = True
        If FormHeight > My.Computer.Screen.WorkingArea.Height Then Invalid = True

        If FormLeft < 0 Then Invalid = True
        If FormLeft > My.Computer.Screen.WorkingArea.Width Then Invalid = True

        If FormTop < 0 Then Invalid = True
        If FormTop > My.Computer.Screen.WorkingArea.Height Then Invalid = True

        ' Create the form
        If Invalid = True Then
            ' The fallback staggers windows by FormID: for example, FormID 3 gives a 400x450 form
            ' at top 30 and left 210.
            FormWidth = 400
            FormHeight = 450
            FormTop = FormID * 10
            FormLeft = (FormID * 20) + 150
        End If

        ' Position the form
        Me.Size = New Size(FormWidth, FormHeight)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(FormLeft, FormTop)
        ' Only a stored state of 2 maximizes; every other value opens the form in the normal
        ' state.
        If FormState = 2 Then Me.WindowState = FormWindowState.Maximized Else Me.WindowState = FormWindowState.Normal

        ' Must run before any Build_Chart call, because Build_Chart indexes these tables by
        ' GraphID.
        Initialize_Chart()

    End Sub

    ''' <summary>
    ''' Count starts at 0 and is raised before each block, so the six models take rows 1 to 6 in the
    ''' same order as the cases in Build_Chart. Row n must therefore describe GraphID n. A new model
    ''' needs a block here, matching cases in Build_Chart, Set_Titles and Set_Axis_Text, and must
    ''' stay within the array bound of 10.
    ''' </summary>
    Private Sub Initialize_Chart()

        Dim Count As Integer = 0

        Count = Count + 1
        Me.nSeries(Count) = 1
        Me.Title(Count) = "Ratio Function"
        Me.Quadrant(Count) = 1
        Me.Labels(Count, 0) = "Ratio Function"
        Me.Symbols(Count, 0) = SymbolShapeEnum.Box
        Me.Colour(Count, 0) = Drawing.Color.Crimson

        Count = Count + 1
        Me.nSeries(Count) = 1
        Me.Title(Count) = "Chin-Kondner Hyperbolic"
        Me.Quadrant(Count) = 1
        Me.Labels(Count, 0) = "Chin-Kondner Hyperbolic"
        Me.Symbols(Count, 0) = SymbolShapeEnum.Box
        Me.Colour(Count, 0) = Drawing.Color.Crimson

        Count = Count + 1
        Me.nSeries(Count) = 1
        Me.Title(Count) = "Exponential"
        Me.Quadrant(Count) = 1
        Me.Labels(Count, 0) = "Exponential"
        Me.Symbols(Count, 0) = SymbolShapeEnum.Box
        Me.Colour(Count, 0) = Drawing.Color.Crimson

        Count = Count + 1
        Me.nSeries(Count) = 1
        Me.Title(Count) = "Hansen 80%"
        Me.Quadrant(Count) = 1
        Me.Labels(Count, 0) = "Hansen 80%"
        Me.Symbols(Count, 0) = SymbolShapeEnum.Box
        Me.Colour(Count, 0) = Drawing.Color.Crimson

        Count = Count + 1
        Me.nSeries(Count) = 1
        Me.Title(Count) = "Zhang"
        Me.Quadrant(Count) = 1
        Me.Labels(Count, 0) = "Zhang"
        Me.Symbols(Count, 0) = SymbolShapeEnum.Box
        Me.Colour(Count, 0) = Drawing.Color.Crimson

        Count = Count + 1
        Me.nSeries(Count) = 1
        Me.Title(Count) = "User Defined"
        Me.Quadrant(Count) = 1
        Me.Labels(Count, 0) = "User Defined"
        Me.Symbols(Count, 0) = SymbolShapeEnum.Box
        Me.Colour(Count, 0) = Drawing.Color.Crimson

    End Sub

#End Region

#Region " Display Form "

    ''' <summary>
    ''' Forces the rebuild while the form is still hidden, because Refresh_Form would otherwise skip
    ''' an invisible form; only then is the form shown.
    ''' </summary>
    Friend Sub Display_Form(ByVal New_GroupID As Integer)

        GroupID = New_GroupID

        Refresh_Form(True)
        Me.Visible = True
        Me.Activate()

    End Sub

#End Region

#Region " Refresh Form "

    ''' <summary>
    ''' Without Force_Refresh, a hidden form is not rebuilt. Because closing only hides the form, a
    ''' closed graph stays idle until Display_Form forces a fresh build.
    ''' </summary>
    Friend Sub Refresh_Form(Optional ByVal Force_Refresh As Boolean = False)

        ' If the form is not visible then exit
        If Force_Refresh = False Then
            If Me.Visible = False Then Exit Sub
        End If

        Build_Chart()

    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds the whole chart from the current group. The order matters: Set_Series_Data creates
    ''' Series(0) before its styling, and Set_Axis_Scale runs last so automatic scaling sees the
    ''' loaded data.
    ''' </summary>
    Private Sub Build_Chart()

        ' Check the Model
        Model = cVariables.Get_Base_Variable(853, GroupID, 0, 1)
        ' The model text must equal one of these literals: "Zhang" gives GraphID 5, "User defined"
        ' gives 6, and any other text gives -1.
        Select Case Model
            Case "Ratio" : GraphID = 1
            Case "Chin-Kondner Hyperbolic" : GraphID = 2
            Case "Exponential" : GraphID = 3
            Case "Hansen 80%" : GraphID = 4
            Case "Zhang" : GraphID = 5
            Case "User defined" : GraphID = 6
            Case Else : GraphID = -1
        End Select

        ' If the Model isn't known exit
        If GraphID < 1 Then Exit Sub

        ' Set the cursor to indicate an update
        Me.Cursor = Cursors.WaitCursor

        ' Show updating results status
        Loading = True

        ' Check the Model name
        Model_Name = cVariables.Get_Base_Variable(851, GroupID, 0, 1)

        ' Set the form title
        Me.Text = "t-z/q-z Function: " & Model_Name

        ' Reset the chart
        cChart.Reset()

        ' Set the character information
        cChart.Width = Me.Width - 12
        ' The chart takes its size from the outer form size at build time. For example, a 400x450
        ' form gives a 388x418 chart.
        cChart.Height = Me.Height - 32

        ' Basic layout information
        cChart.BackColor = Drawing.Color.White
        cChart.BorderStyle = BorderStyle.FixedSingle

        ' Set the font
        cChart.Font = New Font(FontName, 12, FontStyle.Regular)

        ' Set the data
        Set_Series_Data()

        ' ChartType/Line ie. Cartesian/Surface ie. linear/Style ie. line/Locations ie. max/min, average, constant
        Set_Chart_Type()

        ' Set the quadrant
        Set_Quadrant()

        ' Chart Main/Footer Titles
        Set_Titles()

        ' Set the legends
        Set_Legends()

        ' Set the axis information
        Set_Axis_Text()
        Set_Axis_Format()

        ' Add the data series
        Series(0).Label = Labels(GraphID, 0)
        ' Series(0) is the only series and is recreated by Set_Series_Data; its label, line colour
        ' and symbol come from row GraphID, column 0, of the tables.
        Series(0).LineStyle.Thickness = 1
        Series(0).LineStyle.Color = Colour(GraphID, 0)
        Series(0).SymbolStyle.Shape = Symbols(GraphID, 0)
        Series(0).SymbolStyle.Color = Colour(GraphID, 0)
        Series(0).SymbolStyle.Size = 3

        ' Set the axis scale information and grids
        Set_Axis_Scale()

        ' Set the cursor back to indicate completion
        Me.Cursor = Cursors.Default

        ' Reset the updating flags
        Loading = False

    End Sub

    ''' <summary>
    ''' Puts the curve of the function group in view into Series(0) of chart group 0: for a user
    ''' defined model its points (movement 867, force 866 in %, count 865), otherwise the model
    ''' curve of cFunction_Action.Calc_tz_qz_Resistance at 51 movements from 0 to the movement
    ''' limit (862). Movements are shown in the design units of variable 867.
    ''' </summary>
    Private Sub Set_Series_Data()

        Dim i, nPoints As Integer
        Dim Movement, Limit As Double
        Dim Movements As New List(Of Double)
        Dim Forces As New List(Of Double)

        ' Clearing the list and resizing the array drops the previous curve, so repeated rebuilds
        ' do not stack series.
        cChart.ChartGroups(0).ChartData.SeriesList.Clear()
        ReDim Series(0)
        Series(0) = cChart.ChartGroups(0).ChartData.SeriesList.AddNewSeries()

        If GraphID = 6 Then
            ' The point count comes from variable 865 and points are read from index 1. A count of
            ' zero or less skips the loop and leaves the series empty.
            nPoints = cVariables.Get_Base_Variable(865, GroupID, 0, 1)
            For i = 1 To nPoints
                Movement = cVariables.Get_Base_Variable(867, GroupID, i, 1)
                Movements.Add(CDbl(cVariables.xConvert_Double(CStr(Movement), 867, 2)))
                ' Forces are plotted as read, with no unit conversion; only the movement is
                ' converted.
                Forces.Add(CDbl(cVariables.Get_Base_Variable(866, GroupID, i, 1)))
            Next i
        Else
            ' Produces 51 evenly spaced movements from 0 to the limit: a limit of 10 gives 0, 0.2,
            ' 0.4 and so on up to 10. Resistance is computed from the unconverted movement, and
            ' only the plotted X value is converted.
            Limit = cVariables.Get_Base_Variable(862, GroupID, 0, 1)
            For i = 0 To 50
                Movement = Limit * i / 50
                Movements.Add(CDbl(cVariables.xConvert_Double(CStr(Movement), 867, 2)))
                ' Calc_tz_qz_Resistance gives a fraction of the ultimate resistance
                Forces.Add(100.0# * cFunction_Action.Calc_tz_qz_Resistance(GroupID, Movement))
            Next i
        End If

        ' Both lists gain one entry per loop pass, so the X and Y arrays always have the same
        ' length.
        Series(0).X.CopyDataIn(Movements.ToArray())
        Series(0).Y.CopyDataIn(Forces.ToArray())

    End Sub

    ''' <summary>
    ''' A plain XY plot with X along the bottom and Y on the left, neither axis reversed, so the
    ''' origin sits at the lower left.
    ''' </summary>
    Private Sub Set_Chart_Type()

        cChart.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot
        cChart.ChartArea.PlotArea.Boxed = True
        cChart.ChartArea.Inverted = False

    End Sub

    Private Sub Set_Quadrant()

        cChart.ChartArea.AxisX.Compass = CompassEnum.South
        cChart.ChartArea.AxisY.Compass = CompassEnum.West

        cChart.ChartArea.AxisX.Reversed = False
        cChart.ChartArea.AxisY.Reversed = False

    End Sub

    Private Sub Set_Titles()

        ' Every case leaves both footer parts empty, so the footer is always hidden. GraphID is
        ' always 1 to 6 here, because Build_Chart returns earlier otherwise.
        Dim Main(1), Footer(1) As String

        ' Chart Main/Footer Titles
        Select Case GraphID
            Case 1 : Main(0) = Model_Name : Main(1) = "Ratio Function" : Footer(0) = "" : Footer(1) = ""
            Case 2 : Main(0) = Model_Name : Main(1) = "Chin-Kondner Hyperbolic" : Footer(0) = "" : Footer(1) = ""
            Case 3 : Main(0) = Model_Name : Main(1) = "Exponential" : Footer(0) = "" : Footer(1) = ""
            Case 4 : Main(0) = Model_Name : Main(1) = "Hansen 80%" : Footer(0) = "" : Footer(1) = ""
            Case 5 : Main(0) = Model_Name : Main(1) = "Zhang" : Footer(0) = "" : Footer(1) = ""
            Case 6 : Main(0) = Model_Name : Main(1) = "User Defined Model" : Footer(0) = "" : Footer(1) = ""
        End Select

        ' Main information
        Dim Header As String = ""
        ' The header is the model name, then the model type on a second line. An empty name leaves
        ' the header starting with a line feed before the type.
        If Len(Main(0)) > 0 Then
            Header = Header & Main(0)
        End If
        If Len(Main(1)) > 0 Then
            Header = Header & vbLf & Main(1)
        End If

        cChart.Header.Style.Font = New Font(FontName, 12, FontStyle.Bold)
        cChart.Header.Compass = CompassEnum.North
        cChart.Header.Text = Header
        If Len(Header) > 0 Then
            cChart.Header.Visible = True
        Else
            cChart.Header.Visible = False
        End If

        ' Footer information
        Dim Footer_Text As String = ""
        If Len(Footer(0)) > 0 Then
            Footer_Text = Footer_Text & Footer(0)
        End If
        If Len(Footer(1)) > 0 Then
            Footer_Text = Footer_Text & vbLf & Footer(1)
        End If

        cChart.Footer.Style.Font = New Font(FontName, 9.75, FontStyle.Bold)
        cChart.Footer.Compass = CompassEnum.South
        cChart.Footer.Text = Footer_Text
        If Len(Footer_Text) > 0 Then
            cChart.Footer.Visible = True
        Else
            cChart.Footer.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' The single curve is already named in the header, so no legend is shown.
    ''' </summary>
    Private Sub Set_Legends()

        cChart.Legend.Visible = False

    End Sub

    Private Sub Set_Axis_Text()

        Dim TextX, TextY As String
        TextX = ""
        TextY = ""

        ' Every valid GraphID takes this one branch; the X caption adds the unit text from
        ' Get_Units_Info(52, True).
        Select Case GraphID
            Case 1, 2, 3, 4, 5, 6
                TextX = "Movement " & cVariables.Get_Units_Info(52, True)
                TextY = "Force (%)"
        End Select

        cChart.ChartArea.AxisX.Font = New Font(FontName, 12, FontStyle.Regular)
        cChart.ChartArea.AxisY.Font = New Font(FontName, 12, FontStyle.Regular)
        cChart.ChartArea.AxisX.Text = TextX
        cChart.ChartArea.AxisY.Text = TextY

    End Sub

    ''' <summary>
    ''' Both axes use the same pattern: for example, 1234.5 is shown as "1,234.5" and 3 as "3".
    ''' </summary>
    Private Sub Set_Axis_Format()

        ' Declare the variables
        Dim AnnoFormatString As String = "#,##0.##"
        Dim Axis_X As Axis = cChart.ChartArea.AxisX
        Dim Axis_Y As Axis = cChart.ChartArea.AxisY

        Axis_X.AnnoMethod = AnnotationMethodEnum.Values
        Axis_X.AnnoFormat = FormatEnum.NumericGeneral
        Axis_X.AnnoFormatString = AnnoFormatString

        Axis_Y.AnnoMethod = AnnotationMethodEnum.Values
        Axis_Y.AnnoFormat = FormatEnum.NumericGeneral
        Axis_Y.AnnoFormatString = AnnoFormatString

    End Sub

    Private Sub Set_Axis_Scale()

        ' Declare the variables we will be using
        Dim Axis_X As Axis = cChart.ChartArea.AxisX, Axis_Y As Axis = cChart.ChartArea.AxisY
        Dim ScrollBarScaleX As Double = 1.0
        Dim ScrollBarScaleY As Double = 1.0

        ' Set the X axis information
        Axis_X.AutoMin = True
        Axis_X.AutoMax = True
        Axis_X.AutoMinor = True
        Axis_X.AutoMajor = True

        ' Gridlines
        Axis_X.GridMajor.Pattern = LinePatternEnum.Solid
        Axis_X.GridMajor.Color = Drawing.Color.DarkGray
        Axis_X.GridMajor.Visible = True

        ' Scrollbar
        Axis_X.ScrollBar.Alignment = StringAlignment.Near
        Axis_X.ScrollBar.Buttons = AxisScrollBarButtonFlags.Decrement
        ' The scroll range copies the axis limits as they stand right after automatic scaling is
        ' switched on; both scrollbars stay hidden.
        Axis_X.ScrollBar.Min = Axis_X.Min
        Axis_X.ScrollBar.Max = Axis_X.Max
        Axis_X.ScrollBar.Scale = ScrollBarScaleX
        Axis_X.ScrollBar.Visible = False

        ' Set the Y axis information
        Axis_Y.AutoMin = True
        Axis_Y.AutoMax = True
        Axis_Y.AutoMinor = True
        Axis_Y.AutoMajor = True

        ' Gridlines
        Axis_Y.GridMajor.Pattern = LinePatternEnum.Solid
        Axis_Y.GridMajor.Color = Drawing.Color.DarkGray
        Axis_Y.GridMajor.Visible = True

        ' Scrollbar
        Axis_Y.ScrollBar.Alignment = StringAlignment.Near
        Axis_Y.ScrollBar.Buttons = AxisScrollBarButtonFlags.Decrement
        Axis_Y.ScrollBar.Min = Axis_Y.Min
        Axis_Y.ScrollBar.Max = Axis_Y.Max
        Axis_Y.ScrollBar.Scale = ScrollBarScaleY
        Axis_Y.ScrollBar.Visible = False

        ' Special cases
        Select Case GraphID
            ' For models 3, 4 and 5, the Y maximum is fixed at 120, giving headroom above 100%
            ' while the minimum stays automatic.
            Case 3, 4, 5 : Axis_Y.Max = 120 : Axis_Y.AutoMinor = True : Axis_Y.AutoMajor = True
        End Select

    End Sub

#Region " Printing/Exporting "

    ''' <summary>
    ''' Settings from Get_Printer_Settings are read by position: 0 is the printer name, 1 to 4 are
    ''' the margins, and 5 is the landscape flag.
    ''' </summary>
    Friend Sub Print_Chart()

        ' Print all the charts

        ' Declare the variables
        Dim PageLeft, PageRight, PageTop, PageBottom As Integer
        Dim Printer As New Printing.PrintDocument
        Dim PageSettings As Printing.PageSettings = Printer.DefaultPageSettings
        Dim PrinterName As String
        Dim Margins() As Integer
        Dim Printer_Settings() As String
        Dim PrintArea As Rectangle

        ' Set the name
        Printer.DocumentName = PrintInfo.Topic

        ' Get the printer information settings
        Printer_Settings = cPrinting.Get_Printer_Settings()

        ' Set the printer
        PrinterName = Printer_Settings(0)
        Printer.DefaultPageSettings.PrinterSettings.PrinterName = PrinterName
        Application.DoEvents()

        ' Set the page information
        PageSettings.Landscape = Printer_Settings(5)
        PageRight = PageSettings.PrintableArea.Width
        PageBottom = PageSettings.PrintableArea.Height
        ' In landscape, the printable area's width and height are swapped so that PageRight and
        ' PageBottom follow the rotated page.
        If PageSettings.Landscape = True Then
            PageRight = PageSettings.PrintableArea.Height
            PageBottom = PageSettings.PrintableArea.Width
        End If
        ' Mono leaves PrintableArea empty (its hard margins are 0): the paper is the printable area.
        If PageRight = 0 Then PageRight = If(PageSettings.Landscape, PageSettings.PaperSize.Height, PageSettings.PaperSize.Width)
        If PageBottom = 0 Then PageBottom = If(PageSettings.Landscape, PageSettings.PaperSize.Width, PageSettings.PaperSize.Height)

        ' Change the Top/Bottom/Right/Left by the margin difference
        PageLeft = Printer.DefaultPageSettings.HardMarginX
        PageTop = Printer.DefaultPageSettings.HardMarginY
        ' Index 0 is left unused so that indices 1 to 4 match the settings positions. The
        ' horizontal margins subtract HardMarginX and the vertical margins subtract HardMarginY.
        ' For example, left and right margins of 100 with a hard margin of 25 give X = 75 and a
        ' width of 800 - 75 - 75 = 650 on a printable width of 800.
        Margins = New Integer(4) {}
        Margins(1) = CInt(Printer_Settings(1)) - PageLeft
        Margins(2) = CInt(Printer_Settings(2)) - PageLeft
        Margins(3) = CInt(Printer_Settings(3)) - PageTop
        Margins(4) = CInt(Printer_Settings(4)) - PageTop

        ' Set the bounds of the chart to the size of the page minus the margins
        With PrintArea
            .X = Margins(1)
            .Y = Margins(3)
            .Width = (PageRight - Margins(1) - Margins(2))
            .Height = (PageBottom - Margins(3) - Margins(4))
        End With

        ' Legends/fit width/fit height/no forcing/always print
        If PrintArea.Width < 0 Then PrintArea.Width = 100
        If PrintArea.Height < 0 Then PrintArea.Height = 100

        ' Show without the dialog box
        cChart.PrintDialogUsage = False
        ' With the dialog turned off, the chart goes straight to the chosen printer and is scaled
        ' to fit PrintArea on a single page.
        cChart.PrintChart(PrintScaleEnum.FitToSinglePage, PrintArea, PageSettings)
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' The image is always written as a bitmap, whatever extension Filepath has, and the "Done"
    ''' sound follows the save.
    ''' </summary>
    Friend Sub Export_Graph(ByVal Filepath As String)

        ' Save the file
        cChart.SaveImage(Filepath, Drawing.Imaging.ImageFormat.Bmp)

        ' Play a sound and report the results
        Play_Sound_File("Done")

    End Sub

#End Region


#Region " System Menu Control Functions "

    ''' <summary>
    ''' Publishes this form's name and topic through the shared PrintInfo so that menu items 30 and
    ''' 26 and toolbar button 6 act on this graph. The topic comes from the caption set by
    ''' Build_Chart, with " Graph" appended.
    ''' </summary>
    Private Sub frmTZGraph_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Store the printing/exporting information
        PrintInfo.Form = Me.Name
        PrintInfo.Export_Image = Me.Name
        PrintInfo.Topic = Me.Text & " Graph"

        ' Enable the menu items for printing/exporting
        Dim Text As String = "Print " & PrintInfo.Topic & "..."
        cMainMenu.Modify_Menu_Item(30, Text, True, True, False)
        cToolbar.Modify_Toolbar_Button(6, Text, 0, True, True, False)

        Text = "Export " & PrintInfo.Topic & " as Image..."
        cMainMenu.Modify_Menu_Item(26, Text, True, True, False)

    End Sub

    ''' <summary>
    ''' The menu items are disabled for every close reason, but only a user close is cancelled and
    ''' turned into a hide; any other reason lets the form close.
    ''' </summary>
    Private Sub frmTZGraph_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Do not unload the form, only hide it
        ' Disable the menu items for printing/exporting
        Dim Text As String = "Print..."
        cMainMenu.Modify_Menu_Item(30, Text, False, True, False)
        cToolbar.Modify_Toolbar_Button(6, Text, 0, False, True, False)

        Text = "Graph..."
        cMainMenu.Modify_Menu_Item(26, Text, False, True, False)

        ' Check the reason for the query
        If e.CloseReason = CloseReason.UserClosing Then
            ' Hide the form
            e.Cancel = True
            Me.Hide()
        End If

    End Sub

#End Region

End Class
