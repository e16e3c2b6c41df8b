''' <summary>
''' Site plan window. It shows the bitmap drawn by cCad.aDraw_Site_Plan, scaled to fit, and lets
''' the user pick the period of the loads and excavations shown.
''' </summary>
Public Class frmCad

    ''' <summary>
    ''' One-based index into the period list that clsCad passes to Update_Period_List. Any value
    ''' outside the list, such as the 100000 set for a new project, selects the last period.
    ''' </summary>
    Friend Cad_Period As Integer
    ''' <summary>
    ''' True also shows the loads and excavations of periods before the selected one.
    ''' </summary>
    Friend Cad_History As Boolean
    Dim Loading As Boolean = False

    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal CellArray() As Object)

        ' Tag keeps the form ID for later lookup among the forms in All_Forms.
        Call All_Forms.Add(Me)
        Me.Tag = FormID

        Me.MdiParent = frmMain
        Me.MinimizeBox = False

        ' Read in last user defined size and location settings
        Dim w As Integer = cVariables.Get_Base_Variable(50, FormID, 0, 0)
        Dim d As Integer = cVariables.Get_Base_Variable(51, FormID, 0, 0)
        Dim x As Integer = cVariables.Get_Base_Variable(52, FormID, 0, 0)
        Dim y As Integer = cVariables.Get_Base_Variable(53, FormID, 0, 0)
        Dim s As Integer = cVariables.Get_Base_Variable(54, FormID, 0, 0)

        ' Any saved value outside the screen discards all four values together.
        Dim ErrFlag As Boolean = False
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
            w = 600
            d = 450
            y = FormID * 10
            x = FormID * 20 + 150
        End If

        Me.Size = New System.Drawing.Size(w, d)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(x, y)
        ' A stored state of 2 maximizes the form. Any other value opens it normal.
        If s = 2 Then Me.WindowState = FormWindowState.Maximized Else Me.WindowState = FormWindowState.Normal

    End Sub

    Friend Sub Display_Form()
        ' Showing the form may already redraw it through frmCad_Activated, which clears the marker.
        Site_Plan_Marker = True
        Me.Visible = True
        If Site_Plan_Marker Then Call Draw_Site_Plan()
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Marks the plan as out of date. A visible form is redrawn at once; a hidden one is redrawn
    ''' when it is next shown.
    ''' </summary>
    Friend Sub Refresh_Form(ByVal Refresh_All As Boolean)
        If Refresh_All Then Site_Plan_Marker = True
        If Me.Visible Then Call Draw_Site_Plan()
    End Sub

    ''' <summary>
    ''' Called by clsCad while drawing. Prd(0) is the count and Prd(1) to Prd(Prd(0)) are periods
    ''' in days. Cad_Period is kept within 1 to Prd(0), so clsCad can read Prd(Cad_Period).
    ''' </summary>
    Friend Sub Update_Period_List(ByVal Prd() As Integer)
        Loading = True
        cboPeriod_List.Items.Clear()
        For i As Integer = 1 To Prd(0)
            cboPeriod_List.Items.Add(cVariables.yNumerical_To_Period(Prd(i)))
        Next i
        If Cad_Period < 1 Or Cad_Period > Prd(0) Then Cad_Period = Prd(0)
        cboPeriod_List.SelectedIndex = Cad_Period - 1
        btnHistory.Checked = Cad_History
        Loading = False
    End Sub

    ''' <summary>
    ''' Writes the site plan as bitmap data, whatever extension FilePath has.
    ''' </summary>
    Friend Sub Export_Site_Plan(ByVal FilePath As String)
        Try
            Dim W, H As Integer
            Using bBitmap As Bitmap = cCad.aDraw_Site_Plan(W, H)
                bBitmap.Save(FilePath, System.Drawing.Imaging.ImageFormat.Bmp)
            End Using
            Play_Sound_File("Done")
        Catch ex As Exception
            MsgBox("Error while exporting the site plan to " & FilePath & ".  " & vbNewLine & vbNewLine & ex.Message, _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Export Site Plan")
        End Try
    End Sub

    ''' <summary>
    ''' Prints the site plan on one page, scaled to fit inside the margins of the user's printer
    ''' settings and keeping its proportions.
    ''' </summary>
    Friend Sub Print_Site_Plan()

        Dim PageRight, PageBottom As Integer
        Dim Printer As New Printing.PrintDocument
        Dim PageSettings As Printing.PageSettings = Printer.DefaultPageSettings
        Dim Margins(4) As Integer
        Dim Printer_Settings() As String

        Try
            Printer.DocumentName = "Site Plan"

            ' Printer_Settings holds the printer name at 0, the left, right, top and bottom margins
            ' at 1 to 4, and landscape at 5.
            Printer_Settings = cPrinting.Get_Printer_Settings()
            Printer.DefaultPageSettings.PrinterSettings.PrinterName = Printer_Settings(0)
            Application.DoEvents()

            PageSettings.Landscape = Printer_Settings(5)
            PageRight = PageSettings.PrintableArea.Width
            PageBottom = PageSettings.PrintableArea.Height
            If PageSettings.Landscape = True Then
                PageRight = PageSettings.PrintableArea.Height
                PageBottom = PageSettings.PrintableArea.Width
            End If
            ' Mono leaves PrintableArea empty (its hard margins are 0): the paper is the printable area.
            If PageRight = 0 Then PageRight = If(PageSettings.Landscape, PageSettings.PaperSize.Height, PageSettings.PaperSize.Width)
            If PageBottom = 0 Then PageBottom = If(PageSettings.Landscape, PageSettings.PaperSize.Width, PageSettings.PaperSize.Height)

            ' Margins are made relative to the hard margin, where the page graphics start.
            Margins(1) = CInt(Printer_Settings(1)) - Printer.DefaultPageSettings.HardMarginX
            Margins(2) = CInt(Printer_Settings(2)) - Printer.DefaultPageSettings.HardMarginX
            Margins(3) = CInt(Printer_Settings(3)) - Printer.DefaultPageSettings.HardMarginY
            Margins(4) = CInt(Printer_Settings(4)) - Printer.DefaultPageSettings.HardMarginY

            Print_Area.X = Margins(1)
            Print_Area.Y = Margins(3)
            Print_Area.Width = PageRight - Margins(1) - Margins(2)
            Print_Area.Height = PageBottom - Margins(3) - Margins(4)
            If Print_Area.Width < 0 Then Print_Area.Width = 100
            If Print_Area.Height < 0 Then Print_Area.Height = 100

            Dim W, H As Integer
            Print_Bitmap = cCad.aDraw_Site_Plan(W, H)

            AddHandler Printer.PrintPage, AddressOf Print_Page
            Printer.Print()
            RemoveHandler Printer.PrintPage, AddressOf Print_Page
            Print_Bitmap.Dispose()
            Print_Bitmap = Nothing
            Application.DoEvents()

        Catch ex As Exception
            MsgBox("Error while printing the site plan.  " & vbNewLine & vbNewLine & ex.Message, _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Print Site Plan")
        End Try

    End Sub

    Dim Print_Bitmap As Bitmap
    Dim Print_Area As Rectangle

    Private Sub Print_Page(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' The smaller of the two scales fits the whole plan in the area, with the unused space
        ' left at the right or bottom.
        Dim Fit As Double = Math.Min(Print_Area.Width / Print_Bitmap.Width, Print_Area.Height / Print_Bitmap.Height)
        e.Graphics.DrawImage(Print_Bitmap, Print_Area.X, Print_Area.Y, CInt(Print_Bitmap.Width * Fit), CInt(Print_Bitmap.Height * Fit))
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Clears Site_Plan_Marker, then draws the plan for the current period and shows it. The
    ''' marker is cleared first because drawing lets events run, and Activated would draw again.
    ''' </summary>
    Private Sub Draw_Site_Plan()
        Try
            Dim W, H As Integer
            Site_Plan_Marker = False
            Dim Old_Image As Image = picSite.Image
            picSite.Image = cCad.aDraw_Site_Plan(W, H)
            If Old_Image IsNot Nothing Then Old_Image.Dispose()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox("Error while drawing the site plan.  " & vbNewLine & vbNewLine & ex.Message, _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Site Plan")
        End Try
    End Sub

    Private Sub cboPeriod_List_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboPeriod_List.SelectedIndexChanged
        If Loading = True Then Exit Sub
        Cad_Period = cboPeriod_List.SelectedIndex + 1
        Call Draw_Site_Plan()
    End Sub

    Private Sub btnHistory_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHistory.Click
        Cad_History = btnHistory.Checked
        Call Draw_Site_Plan()
    End Sub

    Private Sub frmCad_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        PrintInfo.Form = Me.Name
        PrintInfo.Topic = "Site Plan"
        Dim T As String = "Print " & PrintInfo.Topic & "..."
        Call cMainMenu.Modify_Menu_Item(30, T, True, True, False) : Call cToolbar.Modify_Toolbar_Button(6, T, 0, True, True, False)
        ' Edits to loads, excavations, piles and pile groups set the marker.
        If Site_Plan_Marker Then Call Draw_Site_Plan()
    End Sub

    Private Sub frmCad_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Dim T As String = "Print..."
        Call cMainMenu.Modify_Menu_Item(30, T, False, True, False) : Call cToolbar.Modify_Toolbar_Button(6, T, 0, False, True, False)
        ' Closing by the user only hides the form, so Display_Form can show it again.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
