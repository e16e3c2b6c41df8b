Imports System.Drawing.Printing

Public Class clsPrinting
	
	''' <summary>
	''' Printing runs only if frmPrint returns exactly "Print". Failures are logged and shown, not
	''' rethrown.
	''' </summary>
	Friend Sub Print_Topic()
		' ************************************************************
		' ************************************************************
		' ************************************************************
		
		Dim PrinterName As String = Get_Default_Printer()
		Dim MsgBoxTitle As String = "Print to " & PrinterName
		Dim PromptMsg As String = ""
		Dim OutResult As String
		Const Button1_Text As String = "Print"
		Dim ErrMsg As String
		
		PromptMsg = PromptMsg & "Print " & PrintInfo.Topic & "?"
		
		OutResult = frmPrint.Display_Form(PromptMsg, MsgBoxTitle)
		If OutResult <> Button1_Text Then
			Exit Sub
		End If
		
		Try
			
			cForm_Action.Print_Specific_Form(PrintInfo.Form)
			
		Catch ex As Exception
			
			cAdmin.AppLog.Add("...Error in Print_Topic()...")
			cAdmin.AppLog.Add("...Topic: " & PrintInfo.Topic)
			cAdmin.AppLog.Add("...Exception: " & ex.Message)
			
			ErrMsg = ""
			ErrMsg = ErrMsg & "Error while printing " & PrintInfo.Topic & " to " & PrinterName & ". "
			ErrMsg = ErrMsg & "Refer to Application.log for more details."
			
			MsgBox(ErrMsg, MsgBoxStyle.Information, "Printing")
			
		End Try
		
	End Sub

    ''' <summary>
    ''' Returns the stored printer (variable 45) when it is installed, otherwise the system default
    ''' from a fresh PrinterSettings. A stored name that is no longer installed is ignored but stays
    ''' stored.
    ''' </summary>
    Private Function Get_Default_Printer() As String
        ' ************************************************************
        ' ************************************************************
        ' ************************************************************

        Dim Default_Printer As PageSetupDialog
        Dim Printer_Name As String
        Dim Stored_Printer_Name As String
        Dim Printer_Count As Integer

        Default_Printer = New PageSetupDialog
        Default_Printer.PrinterSettings = New PrinterSettings
        Printer_Name = Default_Printer.PrinterSettings.PrinterName

        Stored_Printer_Name = cVariables.Get_Base_Variable(45, 1, 0, 0)

        For Printer_Count = 0 To PrinterSettings.InstalledPrinters.Count - 1

            ' Needs an exact name match with an installed printer.
            If Stored_Printer_Name = PrinterSettings.InstalledPrinters.Item(Printer_Count) Then
                Printer_Name = Stored_Printer_Name
                Exit For
            End If

        Next

        Get_Default_Printer = Printer_Name

    End Function

    Friend Function Printer_Setup() As String
        ' ************************************************************
        ' ************************************************************
        ' ************************************************************
        Dim Selected_Printer_Name As String
        Dim Stored_Printer_Name As String

        Stored_Printer_Name = Get_Default_Printer()
        Selected_Printer_Name = frmPrinters.Display_Form(Stored_Printer_Name)
        ' If Unipile is configured to Print to Pdf Creator and a printer selection is made, the default printer is
        ' changed from PDF Creator to the selected printer. Then on exit from this subroutine the default printer is
        ' reassigned, to PDF Creator. This check was put in to prevent the selection PDF Creator being overwritten by the previous
        ' line Selected_Printer_Name = frmPrinters.Display_Form(Stored_Printer_Name)
        ' Compare the old and new to see if the printer has been changed. Reset the default printer only if there is a change.
        If Selected_Printer_Name <> Stored_Printer_Name Then
            cVariables.Set_Base_Variable(Selected_Printer_Name, 45, 1, 0, 0)
        End If
        Printer_Setup = Selected_Printer_Name

    End Function

    ''' <summary>
    ''' Shows the page setup dialog seeded from variables 40 to 47 and saves them on OK. Returns the
    ''' printer name either way; cancelling saves nothing.
    ''' </summary>
    Friend Function Page_Setup() As String
        ' ************************************************************
        ' ************************************************************
        ' ************************************************************

        Dim PrintDialog_Pg As PageSetupDialog
        Dim Page_Landscape As Boolean
        ' Index 0 is unused; 1 to 4 are left, right, top and bottom.
        Dim Page_Margins(4) As Double
        Dim Page_PrinterName As String
        Dim Page_PaperName As String
        Dim Page_PaperSource As String
        Dim inPageSize As PaperSize
        Dim inPageSource As PaperSource
        Dim Result As DialogResult
        Dim PCtr As Integer

        PrintDialog_Pg = New PageSetupDialog
        PrintDialog_Pg.PrinterSettings = New PrinterSettings
        PrintDialog_Pg.AllowPrinter = True
        PrintDialog_Pg.ShowNetwork = True
        PrintDialog_Pg.PageSettings = New PageSettings
        PrintDialog_Pg.EnableMetric = True

        Page_Margins(1) = cVariables.Get_Base_Variable(40, 1, 0, 0)
        Page_Margins(2) = cVariables.Get_Base_Variable(41, 1, 0, 0)
        Page_Margins(3) = cVariables.Get_Base_Variable(42, 1, 0, 0)
        Page_Margins(4) = cVariables.Get_Base_Variable(43, 1, 0, 0)

        ' Get Printer Settings from Variable
        '   Display is in 1/100 inch unit
        '       Convert Variable value to Decimal before assignment to Dialog Textbox
        '   Landscape or Portrait Page
        '   Printer Name
        '   Paper Size
        '   Paper Source
        For PCtr = 1 To 4
            ' Stored margins are millimetres while the dialog works in hundredths of an inch: 25.4
            ' mm gives 100. The CInt below rounds, so values drift over a round trip: 10 mm
            ' becomes 39, which saves back as 9.906 mm.
            Page_Margins(PCtr) = Page_Margins(PCtr) * 100 / 25.4
        Next

        Page_Landscape = cVariables.Get_Base_Variable(44, 1, 0, 0)
        Page_PaperName = cVariables.Get_Base_Variable(46, 1, 0, 0)
        Page_PaperSource = cVariables.Get_Base_Variable(47, 1, 0, 0)

        ' Assign Retrieved Values to Page Setup Dialog Box
        '   Margins
        '   Landscape or Portrait Page
        '   Printer Name
        '   Paper Size
        '   Paper Source
        PrintDialog_Pg.PageSettings.Margins.Left = CInt(Page_Margins(1))
        PrintDialog_Pg.PageSettings.Margins.Right = CInt(Page_Margins(2))
        PrintDialog_Pg.PageSettings.Margins.Top = CInt(Page_Margins(3))
        PrintDialog_Pg.PageSettings.Margins.Bottom = CInt(Page_Margins(4))
        PrintDialog_Pg.PageSettings.Landscape = Page_Landscape
        Page_PrinterName = Get_Default_Printer()
        PrintDialog_Pg.PrinterSettings.PrinterName = Page_PrinterName

        Dim Printer_Count As Integer

        ' A paper size or source matched by name replaces the default; with no match the printer
        ' default stays, and with several matches the last one wins.
        For Printer_Count = 0 To PrintDialog_Pg.PrinterSettings.PaperSizes.Count - 1
            If PrintDialog_Pg.PrinterSettings.PaperSizes.Item(Printer_Count).PaperName = Page_PaperName Then
                inPageSize = PrintDialog_Pg.PrinterSettings.PaperSizes.Item(Printer_Count)
                PrintDialog_Pg.PageSettings.PaperSize = inPageSize
            End If
        Next

        For Printer_Count = 0 To PrintDialog_Pg.PrinterSettings.PaperSources.Count - 1
            If PrintDialog_Pg.PrinterSettings.PaperSources.Item(Printer_Count).SourceName = Page_PaperSource Then
                inPageSource = PrintDialog_Pg.PrinterSettings.PaperSources.Item(Printer_Count)
                PrintDialog_Pg.PageSettings.PaperSource = inPageSource
            End If
        Next


        Result = PrintDialog_Pg.ShowDialog()

        Select Case Result
            Case System.Windows.Forms.DialogResult.OK

                ' Retrieve Settings from Page Setup Dialog Box
                '   Margins
                '   Landscape or Portrait
                '   Printer Name
                '   Paper Name
                '   Paper Source
            Case Else
                ' Cancel returns the current printer name and leaves all stored settings as they
                ' were.
                Page_Setup = Page_PrinterName
                Exit Function
        End Select

        Page_Margins(1) = PrintDialog_Pg.PageSettings.Margins.Left
        Page_Margins(2) = PrintDialog_Pg.PageSettings.Margins.Right
        Page_Margins(3) = PrintDialog_Pg.PageSettings.Margins.Top
        Page_Margins(4) = PrintDialog_Pg.PageSettings.Margins.Bottom
        Page_Landscape = PrintDialog_Pg.PageSettings.Landscape
        Page_PrinterName = PrintDialog_Pg.PrinterSettings.PrinterName
        Page_PaperName = PrintDialog_Pg.PageSettings.PaperSize.PaperName
        Page_PaperSource = PrintDialog_Pg.PageSettings.PaperSource.SourceName

        ' Convert Margins from Dialog Page to Variable Unit

        For PCtr = 1 To 4
            ' Back to millimetres: 100 hundredths of an inch gives 25.4 mm.
            Page_Margins(PCtr) = Page_Margins(PCtr) * 25.4 / 100
        Next

        ' Save Retrieved Values
        '   Margins
        '   Landscape or Portrait
        '   Printer Name
        '   Paper Name
        '   Paper Source
        cVariables.Set_Base_Variable(Page_Margins(1), 40, 1, 0, 0)
        cVariables.Set_Base_Variable(Page_Margins(2), 41, 1, 0, 0)
        cVariables.Set_Base_Variable(Page_Margins(3), 42, 1, 0, 0)
        cVariables.Set_Base_Variable(Page_Margins(4), 43, 1, 0, 0)
        cVariables.Set_Base_Variable(Page_Landscape, 44, 1, 0, 0)
        cVariables.Set_Base_Variable(Page_PrinterName, 45, 1, 0, 0)
        cVariables.Set_Base_Variable(Page_PaperName, 46, 1, 0, 0)
        cVariables.Set_Base_Variable(Page_PaperSource, 47, 1, 0, 0)

        Page_Setup = Page_PrinterName

    End Function

    ''' <summary>
    ''' Returns eight strings: 0 printer, 1 to 4 margins (left, right, top, bottom) in hundredths of
    ''' an inch, 5 landscape flag, 6 paper name, 7 paper source.
    ''' </summary>
    Friend Function Get_Printer_Settings() As String()
        ' ************************************************************
        ' ************************************************************
        ' ************************************************************

        Dim PCtr As Integer
        Dim Page_Margins(4) As Double
        Dim Landscape_Mode As Boolean
        Dim Printer_Name As String
        Dim Paper_Name As String
        Dim Paper_Source As String
        Dim Printer_Setup(7) As String

        ' Get Printer Settings from Variable
        '   Margins
        '   Landscape or Portrait
        '   Printer Name
        '   Paper Name
        '   Paper Source
        Page_Margins(1) = CInt(cVariables.Get_Base_Variable(40, 1, 0, 0))
        Page_Margins(2) = CInt(cVariables.Get_Base_Variable(41, 1, 0, 0))
        Page_Margins(3) = CInt(cVariables.Get_Base_Variable(42, 1, 0, 0))
        Page_Margins(4) = CInt(cVariables.Get_Base_Variable(43, 1, 0, 0))
        Landscape_Mode = cVariables.Get_Base_Variable(44, 1, 0, 0)

        Printer_Name = Get_Default_Printer()

        ' Values for Paper_Name and Paper_Source are assigned before
        ' changing the Page_Margins(PCtr) to Unipile Dimension Unit
        ' Because these two getvariables are setup to be always stored
        ' to Unipile Dimension Unit
        Paper_Name = cVariables.Get_Base_Variable(46, 1, 0, 0)
        Paper_Source = cVariables.Get_Base_Variable(47, 1, 0, 0)

        ' Convert Margins to 1/100 Inch (Dimension Unit used in PrintDialog1)
        For PCtr = 1 To 4
            ' Margins were rounded to whole millimetres when read, so 12.7 mm goes out as 13 mm,
            ' about 51.18; results keep their fraction.
            Page_Margins(PCtr) = Page_Margins(PCtr) * 100 / 25.4
        Next

        Printer_Setup(0) = Printer_Name
        Printer_Setup(1) = CStr(Page_Margins(1))
        Printer_Setup(2) = CStr(Page_Margins(2))
        Printer_Setup(3) = CStr(Page_Margins(3))
        Printer_Setup(4) = CStr(Page_Margins(4))
        Printer_Setup(5) = CStr(Landscape_Mode)
        Printer_Setup(6) = Paper_Name
        Printer_Setup(7) = Paper_Source

        Get_Printer_Settings = Printer_Setup

    End Function

End Class
