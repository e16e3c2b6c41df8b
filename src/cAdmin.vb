Imports System
Imports System.Management
Imports System.Globalization

Public Class cAdmin
    Friend Shared DevMode As Boolean = False
    Friend Shared DPI_Correction As Single = 1
    Friend Shared AppLog As New ArrayList
    Friend Const Table_Projects As Integer = 5

    ''' <summary>Result forms by their kfrm* form IDs.</summary>
    Friend Enum Form_ID
        OutputResults_Stress_Effective = kfrmStressEff
        OutputResults_Stress_Total = kfrmStressTotal
        OutputResults_Shaft_Resistance = kfrmShaft_Resistance
        OutputResults_Pile_Resistance = kfrmPile_Resistance
        OutputResults_Analysis_Summary = kfrmSummary
        OutputResults_Settlement = kfrmSettlement
        OutputResults_Pile_Residual = kfrmResidual
        OutputResults_Embedment_Analysis = kfrmEmbedment
        OutputResults_Neutral_Plane = kfrmNeutral_Plane
        OutputResults_Pile_Profile = kfrmPile_Profile
        OutputResults_Head_Down_Test = kfrmHead_Down_Test
        OutputResults_O_Cell_Test = kfrmO_Cell_Test
        OutputResults_Toe_Resistance = kfrmToe_Resistance
    End Enum
    ''' <summary>Window geometry variables (kForm_*), kept per form ID in the user defaults.</summary>
    Friend Enum Form_Properties
        Width = kForm_Width
        Height = kForm_Height
        PositionLeft = kForm_Left
        PositionTop = kForm_Top
        Window_State = kForm_State
    End Enum
    ''' <summary>Dataset read by Get_Base_Variable: 0 user defaults, 1 project data.</summary>
    Friend Enum DataType
        Number = kDefaults_Dataset
        Text = kData_Dataset
    End Enum
    Friend Enum OutputType
        Print = kData_Dataset
    End Enum
    Friend Enum System_ID
        Output_Analysis = kProj_Name
    End Enum
    Friend Enum Variable_ID
        Project_Name = kGroup_Info
    End Enum
    ''' <summary>Pile_Design_Method numbers set from variable 133 in a3_Initialize_Computation.</summary>
    Friend Enum Method
        LRFD_Bowles = 1
        ASD_Tomlinson = 2
        ASD_Nordlund_Clay = 3
        ASD_Nordlund_Granular = 4
        Semi_Empirical = 5
        LCPC_Bustamante = 6
        NGI_ODA = 7
        FHWA_GEC12 = 8
    End Enum



    Friend Shared Sub View_Application_Log()
        'append the application ID number to the temp UniPile5 log then 
        'write it to the same file. 
        'temp file path & name. 
        Dim TempPath As String = System.IO.Path.GetTempPath
        Dim TempLog As String = TempPath & MyApp.Title & " - Application.log"
        Dim AppID As String = " ID# " & (AppLog.Count * 2).ToString & "/2"
        Using sw As New System.IO.StreamWriter(TempLog)
            'write the first two lines (version and machine name - append app id # to first line)
            sw.WriteLine(AppLog.Item(0).ToString & AppID) 'version no and appID#        
            sw.WriteLine(AppLog.Item(1).ToString) 'machine name        
            'write the col width data to ID=2 to the end- including any blank lines
            Dim i As Integer
            Dim LineNumber As Long = 0
            Dim Prefix As String
            For i = 2 To AppLog.Count - 1
                Prefix = "" 'do not put a line # in front of a blank line
                If Len(Trim(AppLog(i).ToString)) > 0 Then
                    LineNumber += 1
                    Prefix = LineNumber.ToString & ".  "
                End If
                sw.WriteLine(Prefix & AppLog(i).ToString)
            Next
            'close the steam writer
            sw.Close()
        End Using
        'display temp log in a  notepad file 
        View_File_In_NotePad(TempLog)
    End Sub
    Friend Shared Sub View_Setup_Log()
        Dim FilePath As String = MyApp.Setup_Log_Path
        View_File_In_NotePad(FilePath)
    End Sub
    Private Shared Sub View_File_In_NotePad(ByVal FilePath As String)
        Try
            If My.Computer.FileSystem.FileExists(FilePath) Then
                Process.Start("notepad.exe", FilePath)
            Else
                Throw New Exception
            End If
        Catch ex As Exception
            Dim msg As String = ""
            msg &= "Sorry.  Can't find or access " & FilePath & ". "
            msg &= "Please consult your system administrator for more information."
            MsgBox(msg, MsgBoxStyle.Information, MyApp.Title)
        End Try
    End Sub
    Friend Shared Sub Set_Dev_Mode()
        'for development testing only
        'Before building an EXE for a client, verify that Debug.Mode4 is not on the Desktop!
        'set flag boolean to indicate if running in dev mode         
        DevMode = False
        Try
            Dim desktopPath As String = My.Computer.FileSystem.SpecialDirectories.Desktop
            Dim FilePath As String = My.Computer.FileSystem.CombinePath(desktopPath, "Debug.Mode4")
            Dim blnExists As Boolean = My.Computer.FileSystem.FileExists(FilePath)
            If blnExists Then
                DevMode = True
            End If
        Catch ex As Exception
            'do nothing
        End Try
        If Not DevMode Then Exit Sub
        AppLog.Add("")
        AppLog.Add("Set_Dev_Mode()...")
        AppLog.Add("...DevMode=TRUE")
    End Sub
    Friend Shared Sub Set_Culture_And_Display()
        'User culture and DPI
        'MS culture
        AppLog.Add("")
        AppLog.Add("Set_Culture_And_Display()...")
        xDeclare.User_Culture = Threading.Thread.CurrentThread.CurrentCulture.ToString
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(xDeclare.User_Culture)
        AppLog.Add("...Culture: " & xDeclare.User_Culture)
        'numerical format
        xDeclare.Numerical_Format = xDeclare.cVariables.Get_Base_Variable(56, 1, 0, 0)
        AppLog.Add("...Numerical Format: " & xDeclare.Numerical_Format)

        'controls the display and entry of numbers
        Dim NumGrpSep As String = ""
        Dim DecSep As String = ""
        Select Case xDeclare.Numerical_Format
            Case "1234567.89"
                NumGrpSep = ""   '= none
                DecSep = "." '= period
            Case "1234567,89"
                NumGrpSep = ""   '= none
                DecSep = "," '= comma
            Case "1 234 567.89"
                NumGrpSep = " " '= space
                DecSep = "." '= period
            Case "1 234 567,89"
                NumGrpSep = " " '= space
                DecSep = "," '= comma
            Case "1,234,567.89"
                NumGrpSep = "," '= comma
                DecSep = "." '= period
            Case "1.234.567,89"
                NumGrpSep = "." '= period
                DecSep = "," '= comma
            Case Else
                'do not change it- use the default for the OS
                NumGrpSep = "-1"
                DecSep = "-1"
        End Select
        'only change the separators if you are supposed to 

        If NumGrpSep <> "-1" Then
            'for whatever reason, the local class that came from Google uses the local default separators, not from the dictionary table
            Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = NumGrpSep
            Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = DecSep
        End If
        'mode specific settings - variables
        'in Portugal, they use "," instead of "." for the decimal separator for numbers 
        xDeclare.Decimal_Separator = Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If xDeclare.Decimal_Separator = "," Then
            Dim i As Integer
            For i = 1 To xDeclare.VariableInfo(0).VarID
                If xDeclare.VariableInfo(i).VarType = 2 And Len(xDeclare.VariableInfo(i).DefValue) > 1 Then
                    xDeclare.VariableInfo(i).DefValue = xDeclare.VariableInfo(i).DefValue.Replace(".", ",")
                End If
            Next
            'mode specific settings - list box for comb, mix, opti

            Dim NumListBoxes As Integer = xDeclare.ListInfo(0).ID
            Dim j As Integer
            Dim idx As Integer
            Dim s1 As String
            For j = 1 To NumListBoxes
                idx = j
                'user probe min: user probe min has "0.0" in it
                If idx = 5 Then
                    ' "0.0"  => "0,0"      
                    s1 = xDeclare.ListInfo(j).List
                    xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("0.0", "0,0")
                    xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("0.5", "0,5")
                    xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("1.0", "1,0")
                End If
            Next
        End If

        'Calculate DPI_Correction
        'DPI_Correction only applied to values that are derived from DPI dependent coordinates
        'or non integer values
        'developed 2-22-07
        'try using the graphics objects from form 1
        Dim OtherForm_Graphics As Drawing.Graphics
        OtherForm_Graphics = frmMain.CreateGraphics()
        Dim DPI_X As Single
        Dim DPI_Y As Single
        DPI_X = OtherForm_Graphics.DpiX
        DPI_Y = OtherForm_Graphics.DpiY
        OtherForm_Graphics.Dispose()
        DPI_Correction = DPI_X / 96
        'add monitor information to the AppLog
        'user DPI
        'reference points to a hard copy of the return box on first screen (PDF)
        '96 dpi for a low resolution monitor
        '120 dpi for a high  resolution monitor
        AppLog.Add("...User DPI: " & DPI_X.ToString & "x" & DPI_Y.ToString & " DPI")
        AppLog.Add("...DPI_Correction: " & DPI_Correction.ToString)
    End Sub
End Class
