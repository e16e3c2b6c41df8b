Option Strict Off
Option Explicit On
Imports xLicensing4.cMain
Partial Public Class clsAnalysis

    ''' <summary>
    ''' Type codes written into DataInfo(i).Type by a2, one for each tree form kind.
    ''' </summary>
    Private Const kgrp_Layer As Integer = 1
    Private Const kgrp_Pore As Integer = 2
    Private Const kgrp_Excv As Integer = 3
    Private Const kgrp_Load As Integer = 4
    Private Const kgrp_Pile As Integer = 5
    Private Const kgrp_Pile_Group As Integer = 6

    Private Const kEnable As String = "Enable"
    Private Const kDisable As String = "Disable"

    Private nMaxLoads, nMaxExcvs As Integer

    Private Include_Boussinesq As Boolean
    Private Include_Westergaard As Boolean
    Private Include_2to1 As Boolean
    Private M1, M2 As Integer
    Private Shape_Warning As Boolean
    Private eo_Warning As String
    Private Dead_Load_Warning As Boolean
    Private SPT_CPTu_Warning As Boolean = False

    ''' <summary>
    ''' Index 1 holds the start time and index 2 the end time, both as OADate days. Index 0 holds
    ''' the elapsed seconds.
    ''' </summary>
    Private Duration(2) As Double

    Private DataInfo() As strDataInfo
    Private MeshInfo() As strMeshInfo
    Private XYCoord(2) As Integer
    Private Soil_Stress() As Double
    Private PoreT() As Integer
    Private Gravity, Water_Density As Double
    Private Precision As Integer
    Private XYID_Count As Integer
    Private OK As Boolean = False
    Private Cancel As Boolean
    Private GroupInfo_Count As Integer
    Private Analysis_Period As Integer
    Private nLoops As Integer

    Friend Include_Taper_Effect As Boolean

    Private PileGroupID As Integer
    Private Neutral_Plane As Double
    Private Neutral_Plane_Z As Integer
    Private Pile_Group_Depth As Double
    Private Pile_Group_Depth_Z As Integer
    Private Include_Transition As Boolean = False
    Private Transition_Height_A As Double
    Private Transition_Zone_DepthA As Double
    Private Transition_Zone_DepthB As Double
    Private Transition_Depth As Double
    Private RNP_Depth As Double
    Private Depth_Az As Double
    Private Unit_qn_A As Double

    Private Pile_As() As Double
    Private RuRs() As Double
    Private False_RuRs() As Double
    Private Total_Rt() As Double
    Private Total_Ru() As Double
    Private Sum_Skin() As Double

    Friend Sub a_Main_Analysis()
        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("Main_Analysis()...")
        cAdmin.AppLog.Add("..." & Now.ToString)

        Dim iCase, Convergence_Loops As Integer
        Dim Integrity_Check As Integer
        Dim LogOK As Boolean
        Dim Saved_Marker As Boolean

        ' Fixed number of full passes through the computation. b09, b11 and b12 receive the pass
        ' number, so their results can depend on earlier passes.
        nLoops = 4

        'Keep the save marker to restore it after the analysis
        Saved_Marker = Save_Marker

        Duration(1) = Now.ToOADate


        'Logon or show request to logon
        LogOK = Logon_User(1)
        If LogOK = False Then Exit Sub


        'Set_Application_Limits
        'User may not be allowed to run analysis based on account settings
        OK = a1_Set_Application_Limits()
        ' These early returns happen before the Try block, so they skip the progress reset and the
        ' "End Analysis" refresh.
        If OK = False Then Exit Sub

        'Load data into array to facilitate processing
        a2_Build_DataInfo_Array()

        'Exit Sub if other Errors
        OK = a3_Initialize_Computation()
        If OK = False Then Exit Sub

        OK = a4_Check_Excavations_Overlap()
        If OK = False Then Exit Sub

        Try


            'Initialized Layer information for properties of piles
            'in different layers.
            Call cPile_Resistance.Initialize_Layer_Parameters()
            Call cSettlement.Initialize_Layer_Parameters()

            'Set Analysis Period
            Convergence_Loops = cVariables.Get_Base_Variable(134, 110, 0, 1) 'iConvergence_Mode()
            ' The analysis period follows the convergence mode. The value stored in base variable
            ' 354 is 1 for zero loops and 2 otherwise.
            If Convergence_Loops = 0 Then
                Analysis_Period = 0
                cVariables.Set_Base_Variable(1, 354, 0, 0, 1)
            Else
                ' Same long-term time value that a2 gives to later pore pressures, piles and pile
                ' groups. Zero selects the initial, construction-stage conditions.
                Analysis_Period = 3650001
                cVariables.Set_Base_Variable(2, 354, 0, 0, 1)
            End If

            Call a5_Initialize_Progress(nLoops)

            Call cForm_Action.Refresh_Forms("Begin Analysis", 0)

            'Set initial values from Settings
            Gravity = cVariables.Get_Base_Variable(127, 110, 0, 1)
            Water_Density = cVariables.Get_Base_Variable(126, 110, 0, 1)

            'Initialize Layer Label Array
            Call a6_Build_LayerLabel_Array()

            'CONVERT PILE GROUP DATA INTO CONCENTRAT LOAD FOR ANALYSIS PURPOSES
            'IF DATA EXISTS.
            Call a7_Convert_Pile_Group_To_Load()

            'Main Loop for Convergence
            'This assumes that convergence starting from zero is requested
            For iCase = 1 To nLoops
                ' Each pass clears the result set and rebuilds the mesh, coordinates and
                ' excavation tables. Only the results of the last pass survive the loop.
                Call cUser_Results.Clear_Results_DataSet()
                Call b02_Build_MeshInfo_Array()
                Call b03_Build_Coordinates_Table()
                Call b04_Build_Excavations_Table()
                Call b05_Compute_Soil_Stresses()
                Call b06_Compute_Pore_Pressures()
                Call b07_Compute_Excavation_Stresses()
                Call b08_Compute_Load_Stresses()
                Call b09_Compute_Pile_Group_Stresses(iCase)
                Call b10_Compute_Effective_Stresses()
                Call b11_Compute_Pile_Resistance(iCase)
                Call b12_Compute_Residual_Load(iCase)
            Next iCase

            ' Each optional study runs only when its setting is exactly "Yes". Any other value
            ' skips it.
            If cVariables.Get_Base_Variable(141, 110, 0, 1) = "Yes" Then      'bEmbedment_Analysis()
                Call c01_Embedment_Analysis()
            End If

            If cVariables.Get_Base_Variable(142, 110, 0, 1) = "Yes" Then     'bNeutral_Plane_Analysis()
                Call c02_Neutral_Plane_Analysis()
            End If

            If cVariables.Get_Base_Variable(143, 110, 0, 1) = "Yes" Then     'bSettlement_Analysis()
                Call c03_Compute_Settlement()
            Else
                ' Settlement was skipped, so pile geometry is still computed here from the
                ' embedment.
                Integrity_Check = cPile_Resistance.Calc_Pile_Geometry_iz(Pile_Embedment, True)
            End If

            If cVariables.Get_Base_Variable(144, 110, 0, 1) = "Yes" Then     'bLoad_Test_Simulation_Head_Down()
                Call c04_Load_Test_Simulation_Head_Down()
            End If

            If cVariables.Get_Base_Variable(145, 110, 0, 1) = "Yes" Then      'bLoad_Test_Simulation_O_Cell()
                Call c05_Load_Test_Simulation_O_Cell()
            End If

            'c99 Progress bar settings
            Progress(1).Process = "Preparing to display results"
            Progress(1).Count = 100
            Progress(1).Minimum = 0
            ' Count 100 against a maximum of 101 leaves the bar just short of full while the
            ' result views are prepared.
            Progress(1).Maximum = 101
            frmProgress.Reset_Progress()    'Give time for 'Cancel' command
            ' The return value records whether the user pressed Cancel during the reset.
            Cancel = frmProgress.Update_Progress(True)

            Call cOutput_Options.Initialize_All_Output_Options()
            Result_Marker = False
            Analysis_Marker = Now.ToOADate

            Call cForm_Action.Refresh_Forms("Stress Analysis", 0)
            Call cForm_Action.Refresh_Forms("Resistance Analysis", 0)
            Call cForm_Action.Refresh_Forms("Settlement Analysis", 0)
            Call cForm_Action.Refresh_Forms("Loading Test", 0)

            'Duration of Analysis
            Duration(2) = Now.ToOADate
            ' OADate values are in days, so the difference is multiplied by 86400 to give seconds.
            ' For example, 0.0005 days gives 43.2 seconds.
            Duration(0) = (Duration(2) - Duration(1)) * 86400
            cAdmin.AppLog.Add("Duration of analysis: " & Duration(0).ToString & " seconds")

            'End Progress Flows
            frmProgress.End_Progress()

            ' Lets pending window messages run, so forms repaint before the modal warnings appear.
            My.Application.DoEvents()

            'Disaply warning if 2 to 1 stresses could not be computed
            If Include_2to1 And Shape_Warning Then
                Dim msg3 As String = ""
                msg3 = msg3 & "WARNING!  2:1 Stress distribution was not calculated for shapes other than rectangular and circular.  "
                msg3 = msg3 & "Please review results accordingly."
                MsgBox(msg3, MsgBoxStyle.Information, "Warning")
            End If

            'Disaply warning if pile can support negative skin resistance
            'and pile capacity due to downdrag is too small
            If Dead_Load_Warning Then
                Dim msg6 As String = ""
                msg6 = msg6 & "WARNING! Pile dead load exceeds total pile resistance.  Pile neutral plane and drag force "
                msg6 = msg6 & "could not be calculated with certainty.  "
                msg6 = msg6 & "Please revise pile properties."
                MsgBox(msg6, MsgBoxStyle.Information, "Warning")
            End If

            'Disaply warning if SPT, CPT or CPTu data is out of order
            If SPT_CPTu_Warning Then
                Dim msg5 As String = ""
                msg5 = msg5 & "WARNING! SPT/CPT/CPTu data appears invalid or out of order.  "
                msg5 = msg5 & "Please review imported data before trusting reported pile resistance."
                MsgBox(msg5, MsgBoxStyle.Information, "Warning")
            End If

            'Show summary
            frmSummary.Display_Form()

        Catch ex As Exception When Progress(1).Cancel
            cAdmin.AppLog.Add("Computation cancelled by user!")
        Catch ex As Exception
            cAdmin.AppLog.Add("Unknow error during analysis.")
            cAdmin.AppLog.Add("...Exception: " & ex.Message)
            Dim msg As String = "Unknow error during analysis."
            MsgBox(msg, MsgBoxStyle.Information, "Unknown Error")
        End Try

        ' Reached after success and after both handlers. The early Exit Sub returns above skip
        ' these lines, so the progress form and save marker are left as they were.
        frmProgress.End_Progress()
        Call cForm_Action.Refresh_Forms("End Analysis", 0)
        ' Puts back the save marker read at the start, whatever the analysis steps set it to.
        Save_Marker = Saved_Marker
    End Sub

    Private Function a1_Set_Application_Limits() As Boolean
        'Check if user is allowed to run analysis based on account settings
        '(e.g., Demo vs. Standard Student vs. Academic vs. Professional)
        Dim Msg, msg2, msg3, msg4, msg6 As String
        Dim Pile_Embedment As Double
        Dim OutputOK As Boolean

        cAdmin.AppLog.Add("...Set_Application_Limits()")

        'Initialize variables
        a1_Set_Application_Limits = True
        OutputOK = False

        'Set Number of Loads and Excavations
        Select Case Application_Mode
            ' Only these modes get the limit of 50 loads and 50 excavations. Any other mode string
            ' leaves both limits at zero.
            Case "DEMO", "BETA", "BASIC", "STANDARD", "PROFESSIONAL", "EDUCATIONAL"
                nMaxLoads = 50
                nMaxExcvs = 50
            Case Else
                nMaxLoads = 0
                nMaxExcvs = 0
        End Select

        'Check if user has access to run Beta versions of the program
        Select Case Application_Mode
            ' BETA still received limits above, but it is refused here together with NEW.
            Case "NEW", "BETA"
                cAdmin.AppLog.Add("Computation cancelled.  Feature not available")
                Msg = ""
                Msg = Msg & "Sorry.  This feature is not available in " & Application_Mode & " mode.  "
                Msg = Msg & "Please visit our website for more information."
                MsgBox(Msg, MsgBoxStyle.Information, "Analysis Aborted")
                a1_Set_Application_Limits = False
                'If the user signs in as a demo version, the analysis will run only for the
                'files distributed with the installation file
            Case "DEMO"
                ' In DEMO mode the analysis is refused whenever this base variable converts to
                ' zero.
                If CInt(cVariables.Get_Base_Variable(13, 1, 0, 1)) = 0 Then
                    cAdmin.AppLog.Add("Computation cancelled.  Feature not available")
                    msg2 = ""
                    msg2 = msg2 & Application_Mode & " VERSION.  "
                    msg2 = msg2 & "ONLY THE EXAMPLE FILES DISTRIBUTED WITH THE APPLICATION MAY BE ANALYZED."
                    MsgBox(msg2, MsgBoxStyle.Information, "Analysis Aborted")
                    a1_Set_Application_Limits = False
                End If
            Case Else
                'Do nothing
        End Select

        'Need to check if Pile Resistance in the Basic version.
        'Restricted to static analysis only
        If Application_Mode = "BASIC" Then
            Dim Resistance_Method As String
            Resistance_Method = cVariables.Get_Base_Variable(133, 110, 0, 1)
            If Resistance_Method <> "Static" Then
                ' Rewrites the stored setting rather than overriding it for this run only, so the
                ' change outlasts the analysis. OutputOK makes the settings form refresh at the
                ' end.
                cVariables.Set_Base_Variable("Static", 133, 110, 0, 1) 'iResistance_Method()
                OutputOK = True
                msg3 = ""
                msg3 = msg3 & Application_Mode & " VERSION.  "
                msg3 = msg3 & "WARNING!  This version of UniPile does not allow analysis of pile using the "
                msg3 = msg3 & Resistance_Method & " method.  The pile resistance method has been reset to Satic."
                MsgBox(msg3, MsgBoxStyle.Information, "Setting Automatically Revised")
            End If
        End If


        'Need to set Disregard Dead Load = Yes for Basic Version of program
        If Application_Mode = "BASIC" Then
            Dim Include_DeadLoad As String
            Include_DeadLoad = cVariables.Get_Base_Variable(841, 110, 0, 1)
            If Include_DeadLoad <> "Disregard" Then
                cVariables.Set_Base_Variable("Disregard", 841, 110, 0, 1)
                OutputOK = True
                msg4 = ""
                msg4 = msg4 & Application_Mode & " VERSION.  "
                msg4 = msg4 & "WARNING!  This version of UniPile does not allow for residual load.  "
                msg4 = msg4 & "The residual load settings have been disabled."
                MsgBox(msg4, MsgBoxStyle.Information, "Setting Automatically Revised")
            End If
        End If

        'Need to set load test simulation to " Head Down" only in Basic Version of program
        If Application_Mode = "BASIC" Then
            Dim Simulate_Head_Down As String
            Simulate_Head_Down = cVariables.Get_Base_Variable(144, 110, 0, 1)
            If Simulate_Head_Down <> "No" Then
                cVariables.Set_Base_Variable("No", 144, 110, 0, 1)
                OutputOK = True
                msg4 = ""
                msg4 = msg4 & Application_Mode & " VERSION.  "
                msg4 = msg4 & "WARNING!  This version of UniPile does not allow for head-down loading test simulation.  "
                msg4 = msg4 & "The head-down loading test settings have been disabled."
                MsgBox(msg4, MsgBoxStyle.Information, "Setting Automatically Revised")
            End If
        End If

        Select Case Application_Mode
            ' The bidirectional test is switched off for both BASIC and STANDARD. The head-down
            ' test above is switched off for BASIC only.
            Case "BASIC", "STANDARD"
                'Need to disable the " O-Cell" load test simulation in the Basic and Standard Versions of program
                Dim Simulate_O_Cell As String
                Simulate_O_Cell = cVariables.Get_Base_Variable(145, 110, 0, 1)
                If Simulate_O_Cell <> "No" Then
                    cVariables.Set_Base_Variable("No", 145, 110, 0, 1)
                    OutputOK = True
                    msg4 = ""
                    msg4 = msg4 & Application_Mode & " VERSION.  "
                    msg4 = msg4 & "WARNING!  This version of UniPile does not allow for Bidirectional loading test simulation.  "
                    msg4 = msg4 & "The head-down loading test settings have been disabled."
                    MsgBox(msg4, MsgBoxStyle.Information, "Setting Automatically Revised")
                End If
            Case Else
                'Do nothing
        End Select

        'Need to limit pile embedment in the Educationtal Version to 50m (165 ft)
        If Application_Mode = "EDUCATIONAL" Then
            Pile_Embedment = cPile_Resistance.Get_Pile_Embedment()
            ' The cut-off sits slightly above the 50 m stated in the message. For example, 50.30 m
            ' is still accepted and 50.31 m aborts.
            If Pile_Embedment >= 50.31 Then
                msg6 = ""
                msg6 = msg6 & Application_Mode & " VERSION.  "
                msg6 = msg6 & "This educational version limits the total pile embedment to 50 m (165 ft).  "
                msg6 = msg6 & "Reduce pile embedment accordingly before proceeding with analysis."
                MsgBox(msg6, MsgBoxStyle.Information, "Analysis Aborted")
                a1_Set_Application_Limits = False
            End If
        End If

        'Resets form if message displayed
        If OutputOK Then Call frmSettings.Refresh_Form(True)
    End Function

    Private Sub a2_Build_DataInfo_Array()
        'Builds Layer Array with all objects based upon active list of layer objects.
        'Stores all objects as a blind recordset

        Dim i, iCount, nGroupID As Integer
        Dim Time_Str As String

        cAdmin.AppLog.Add("...Build_DataInfo_Array()")
        ' TreeInfo is refreshed from the tree before it is read, so disabled or removed records
        ' are excluded.
        Call frmTreeGrid.Update_TreeInfo_Array()

        'Choose only the most recent one from each group
        'UniPile stores all past history in the database.  However, not all list must
        'be read in order to populate the active layer list (gLayers).  Only those
        'elements that are still active.
        '
        'For example, an earlier version of Layer 2 may have been replaced in time by
        'a more recent version.  For this reason, only the most recent version of
        'Layer 2 appears in the least list

        'Count Number of Layers, Loads and Excavations
        Dim Total_Size As Integer = 0
        ' Two passes over TreeInfo. The first only counts enabled records of the six analysed
        ' kinds, so the array can be sized exactly before the second pass fills it.
        For i = 1 To TreeInfo(0).Count
            If TreeInfo(i).Disable = False Then
                Select Case TreeInfo(i).Name
                    Case "frmLayer", "frmPore", "frmExcv", "frmLoad", "frmPile", "frmPile_Group"
                        Total_Size += 1
                    Case Else
                        'Do nothing
                End Select
            End If
        Next i

        'Set array size based upon the number of layers and excavations
        ReDim DataInfo(Total_Size)

        'Load Information into array
        iCount = 0
        For i = 1 To TreeInfo(0).Count
            If TreeInfo(i).Disable = False Then
                Select Case TreeInfo(i).Name
                    Case "frmLayer", "frmPore", "frmExcv", "frmLoad", "frmPile", "frmPile_Group"
                        iCount = iCount + 1
                        DataInfo(iCount).GroupID = TreeInfo(i).GroupID
                        DataInfo(iCount).Name = TreeInfo(i).Name
                        DataInfo(iCount).Text = TreeInfo(i).Text
                    Case Else
                    'Do nothing
                End Select
            End If
        Next i
        DataInfo(0).Count = iCount

        'Assigns type and time value to each layer
        'Time values must be adjusted to be within the analysis period
        'Analysis_Period = 0 > Initial Conditions (Construction Stage)
        'Analysis_Period = 3650001 > Final Value (Long-Term Value)
        For i = 1 To DataInfo(0).Count
            nGroupID = DataInfo(i).GroupID
            Select Case DataInfo(i).Name
                Case "frmLayer"
                    DataInfo(i).Type = kgrp_Layer
                    DataInfo(i).Time = 0

                Case "frmPore"
                    DataInfo(i).Type = kgrp_Pore
                    DataInfo(i).Time = 3650001
                    ' Group 131 is the only pore pressure record placed at time 0. All other pore
                    ' pressure records are placed at 3650001, the long-term time.
                    If nGroupID = 131 Then ' ID = 131 > Pore Pressure 1
                        'assigns initial pore pressure
                        'ignores possibility of initial pore pressure adjustment, i.e., FEM
                        DataInfo(i).Time = 0
                    End If

                Case "frmExcv"
                    DataInfo(i).Type = kgrp_Excv
                    ' Excavations and loads take their time from the stored completion period,
                    ' converted to the same numeric scale as the fixed 0 and 3650001 values.
                    Time_Str = cVariables.Get_Validated_Variable(604, nGroupID, 0, 1) 'iDate_Completed()
                    DataInfo(i).Time = cVariables.yPeriod_To_Numerical(Time_Str)

                Case "frmLoad"
                    DataInfo(i).Type = kgrp_Load
                    Time_Str = cVariables.Get_Validated_Variable(604, nGroupID, 0, 1) 'iDate_Completed()
                    DataInfo(i).Time = cVariables.yPeriod_To_Numerical(Time_Str)

                Case "frmPile"
                    DataInfo(i).Type = kgrp_Pile
                    'pore pressure globally but not yet implemented by pile
                    DataInfo(i).Time = 3650001
                    ' Each enabled pile record overwrites PileID, so with several piles the last
                    ' one in tree order wins. With none, PileID keeps whatever value it already
                    ' had.
                    PileID = nGroupID

                Case "frmPile_Group"
                    DataInfo(i).Type = kgrp_Pile_Group
                    'pore pressure globally but not yet implemented by pile
                    DataInfo(i).Time = 3650001
                    ' Same rule as PileID: the last enabled pile group in tree order sets
                    ' PileGroupID.
                    PileGroupID = nGroupID

            End Select
        Next i
    End Sub

End Class
