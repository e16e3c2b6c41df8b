Option Strict Off
Option Explicit On

Partial Public Class clsAnalysis

#Region " Data "

#End Region

#Region " Calculate Residual Load "

    '
    '------------------------------------------------------------------------------------------------------------------------
    '
    Private Sub b12_Compute_Residual_Load(ByVal LoopID As Integer)
        ' Builds residual load with depth from RuRs, the retained skin percentage and embedment.
        ' Loops before nLoops only locate the neutral plane; the last loop fills Residual_Load and
        ' False_RuRs and writes codes 311 and 312.
        Dim XID As Integer = 1
        Dim ZID As Integer
        Dim Residual_Load() As Double
        Dim ZID_Base As Integer
        Dim i As Integer
        Dim Percent_Retained As Double
        Dim RL_Top As Double, RL_Abt As Double
        Dim Skin_Base As Double, Skin_Temp As Double, Skin_Add As Double
        Dim Base_Skin() As Double, Top_Skin() As Double
        Dim Calc_Skin_Rt() As Double
        Dim Skin_k As Double
        Dim Total_Soil_Skin() As Double, RT_Soil() As Double
        Dim Base_Rt As Double
        Dim Add_Skin As Boolean, Add_Transition As Boolean
        Dim Residual_Toe As Double, Embedment_Depth As Double
        Dim Transition_Length As Double
        Dim Embedment_Z As Integer, Transition_Z As Integer
        Dim Base_Rt_Z As Integer, Transition_Rt_Z As Integer
        Dim Zone_Depth As Integer, Dth As Integer

        'Check Progress
        cAdmin.AppLog.Add("...Compute_Residual_Load()")
        Cancel = frmProgress.Update_Progress(False)

        '
        'Dimension variables
        '
        ZID_Base = PileList(1).DepthID

        ReDim Top_Skin(ZID_Base)
        ReDim Base_Skin(ZID_Base)
        ReDim RT_Soil(ZID_Base)
        ReDim Total_Soil_Skin(ZID_Base)
        ReDim Calc_Skin_Rt(ZID_Base)
        ReDim Residual_Load(ZID_Base)
        ReDim False_RuRs(ZID_Base)

        '
        'Determine is skin adhesion is considered
        '
        Add_Skin = True
        ' "Disregard" skips all skin work. On the last loop the residual load is then zero and
        ' False_RuRs equals RuRs.
        If cVariables.Get_Base_Variable(841, 110, 0, 1) = "Disregard" Then Add_Skin = False

        'Check Progress
        Cancel = frmProgress.Update_Progress(False)

        '
        '---------------------------------------------------------------------------------------
        '
        If Add_Skin = False Then

            'Assign RuRs to Residual Load
            'Only do this for last loop
            If LoopID = nLoops Then
                For ZID = 1 To ZID_Base
                    Residual_Load(ZID) = 0
                    False_RuRs(ZID) = RuRs(ZID) - Residual_Load(ZID)
                Next ZID
            End If

        Else

            '
            '---------------------------------------------------------------------------------------
            '
            Percent_Retained = cVariables.Get_Base_Variable(844, 110, 0, 1)
            Residual_Toe = cVariables.Get_Base_Variable(843, 110, 0, 1)
            Transition_Length = cVariables.Get_Base_Variable(846, 110, 0, 1)
            Add_Transition = False
            If Transition_Length > 0 Then Add_Transition = True

            '
            'Check constraints
            '
            If Percent_Retained < 0 Then Percent_Retained = 0
            ' Clamping to 0..100 keeps RL_Top between 0 and Total_Rt(0), and keeps each Base_Skin
            ' step no larger than its full size.
            If Percent_Retained > 100 Then Percent_Retained = 100
            If Residual_Toe < 0 Then Residual_Toe = 0
            If Residual_Toe > 100 Then Residual_Toe = 100

            '
            '---------------------------------------------------------------------------------------
            'Residual Load vs Ru/Rs
            '---------------------------------------------------------------------------------------
            '  RL = Total_Ru - (Ru.i - Ru.n)/Ru.n * Rs               SEQ: 1
            '  RL = Total_Ru - Ru/Ru.n * Rs + RS
            '  RL = Residual_Load
            '---------------------------------------------------------------------------------------
            'Calculate Total Skin Resistance (Skin adhesion)
            '---------------------------------------------------------------------------------------
            '  Skin_Rt(i) = Total_Ru - Base_Ru(i)                    SEQ: 2
            '  Skin_Rt(i) = Total_Ru - (Base_Rs + Skin_Rt(i)*Ru(i)/Rt(i)
            '  Skin_Rt(i) = Total_Ru - Base_Rs - Skin_Rt(i)*Ru(i)/Rt(i)
            '  Skin_Rt(i) = (Total_Ru - Base_Rs)*Rt(i)/(Rt(i) - Ru(i))
            '
            '  Base_Skin(i) = Base_Skin(i-1) + Skin_Rt(i)            SEQ: 3
            '  Base_Skin(i) = Ru(i-1) - Total_Ru
            '          --- or - --- 
            '  Base_Skin(i) = Rt(i-1) - (Base_Rs + Calc_Skin_Rt(i))
            '  Base_Skin(i) = Rt(i-1) - (Total_Ru - (Total_Ru-Base_Rs)
            '                             *Rt(i)/(Rt(i) - Ru(i))
            '
            '  Calc_Skin_Rt(i) = Calc_Skin_Rt(i-1) + Skin_k(i)       SEQ: 5
            '  Calc_Skin_Rt(i) = Rt(i-1) - Top_Skin(i-1) + Skin_k(i)
            '
            '---------------------------------------------------------------------------------------
            'Calculate Skin Strength Mobilized before negative skin friction (Top of Neutral Plane)
            '---------------------------------------------------------------------------------------
            '  New_Skin_Rt(i) = Drag_Retained * Base_Skin(i)/Total_Soil_Skin
            '
            '  RT_Design = RT_Soil + Drag_Retained * Base_Skin(Neutral_Plane)
            '            = RT_Soil + Total_RT_Soil
            '
            '  Total_Soil_Skin = Calc_Skin_Rt(i) + Base_Skin(i)      SEQ: 6
            '                  = Rt(i-1) - Top_Skin(i-1) + Skin_k(i) + Base_Skin(i-1) + Skin_Rt(i)
            '                  = Rt(i-1) - Top_Skin(i-1) + Skin_k(i) + Ru(i-1) - Total_Ru + Skin_Rt(i)
            '                  = Rt(i-1) - Top_Skin(i-1) + Skin_k(i) + Base_Skin(i-1) + (Total_Ru - Base_Rs)*Rt(i)/(Rt(i) - Ru(i))
            'The only unknown is "RT_Design"
            '
            '  Solve for "RT_Design"
            '         "New_Skin_Rt"
            '         and "Base_Skin" and "Calc_Skin_Rt" in next iteration

            '
            '-------------------------------------------------------
            'Compute Total_Soil_Skin
            '-------------------------------------------------------
            '
            'Skin_Rt
            '
            For ZID = 1 To ZID_Base
                ' For example, Total_Ru(0) 1000 with RuRs 800 gives 200.
                Top_Skin(ZID) = Total_Ru(0) - RuRs(ZID)
            Next ZID

            'Check Progress
            Cancel = frmProgress.Update_Progress(False)
            '
            'Base_Skin
            '
            Base_Skin(1) = 0
            For ZID = 2 To ZID_Base
                ' Each entry is the change in Top_Skin from the node above, scaled next by the
                ' retained share. For example, 200 to 350 at 50% gives 75.
                Base_Skin(ZID) = Top_Skin(ZID) - Top_Skin(ZID - 1)
            Next ZID
            For ZID = 1 To ZID_Base
                Base_Skin(ZID) = Base_Skin(ZID) * Percent_Retained / 100
            Next ZID

            'Check Progress
            Cancel = frmProgress.Update_Progress(False)
            '
            'Calculate RT_Soil
            '
            RT_Soil(1) = 0
            For ZID = 2 To ZID_Base
                ' The steps telescope, so RT_Soil(ZID) = Percent_Retained/100 * (RuRs(1) -
                ' RuRs(ZID)). For example, RuRs of 800 at the top and 500 at ZID with 50% retained
                ' gives 150.
                RT_Soil(ZID) = RT_Soil(ZID - 1) + Base_Skin(ZID)
            Next ZID

            '-------------------------------------------------------
            'Compute Residual_Load
            '-------------------------------------------------------

            'Check Progress
            Cancel = frmProgress.Update_Progress(False)
            '
            '-------------------------------------------------------
            'Define base resistance and resistance at top of the pile
            '-------------------------------------------------------
            RL_Top = Total_Rt(0) * Residual_Toe / 100
            ' For example, Total_Rt(0) 1000 at 20% gives RL_Top 200; with RT_Soil 150 at the base,
            ' RL_Abt is 350.
            RL_Abt = RL_Top + RT_Soil(ZID_Base)
            '
            'Estimate RT_Design at the "residual load" line
            'If the Rt line is beoynd the end of the pile (i.e. pile tip) then adjust
            '   Adjustment is necessary to valculate the New Skin Resistance
            '   The adjustment will pick the "close" design value at tip level (base of pile)
            '
            For ZID = 1 To ZID_Base
                ' This line starts at RL_Abt at node 1 and ends at RL_Top at the base. Where
                ' RT_Soil first rises past it is taken as the neutral plane.
                Total_Soil_Skin(ZID) = RL_Abt - RT_Soil(ZID)
                If Total_Soil_Skin(ZID) < 0 Then Total_Soil_Skin(ZID) = 0
            Next ZID

            'Check Progress
            Cancel = frmProgress.Update_Progress(False)
            '
            '-------------------------------------------------------
            'Determine Residual Load and Depth to residual load
            '-------------------------------------------------------
            'Make sure that Pile_Embedment not equal zero (division by zero)
            '
            Embedment_Depth = xDeclare.Pile_Embedment
            ' The pile embedment is a depth; the floor keeps later uses of it away from zero.
            If Embedment_Depth = 0 Then Embedment_Depth = 0.001
            '
            'Find Neutral pLane IF NOT LAST LOOP
            '
            If LoopID < nLoops Then

                ' This default stands when RT_Soil never exceeds Total_Soil_Skin.
                RNP_Depth = Embedment_Depth

                For ZID = 1 To ZID_Base
                    ' RT_Soil(1) is always 0 and Total_Soil_Skin is never negative, so node 1 can
                    ' never match. The first match is at node 2 or deeper, which keeps ZID - 1 at
                    ' 1 or more.
                    If RT_Soil(ZID) > Total_Soil_Skin(ZID) Then

                        'Establish Lines

                        Dim X1() As Double, Y1() As Double
                        Dim X2() As Double, Y2() As Double
                        Dim XY() As Double

                        'check RT line
                        ReDim X1(2) : ReDim Y1(2)
                        X1(1) = RT_Soil(ZID - 1) : Y1(1) = MeshInfo(ZID - 1).Z
                        X1(2) = RT_Soil(ZID) : Y1(2) = MeshInfo(ZID).Z

                        'check Total_Soil_Skin line
                        ReDim X2(2) : ReDim Y2(2)
                        X2(1) = Total_Soil_Skin(ZID - 1) : Y2(1) = MeshInfo(ZID - 1).Z
                        X2(2) = Total_Soil_Skin(ZID) : Y2(2) = MeshInfo(ZID).Z

                        'line intersection
                        XY = cMath.zCalc_Lines_Intersect(X1, Y1, X2, Y2)

                        ' XY(2) is in the same scaled units as MeshInfo.Z, so dividing by 100000
                        ' gives a depth.
                        RNP_Depth = XY(2) / 100000
                        Exit For

                    End If
                Next ZID

                'Compute Depth to top of transition zone
                If Add_Transition = True Then
                    Transition_Depth = RNP_Depth - Transition_Length
                    ' The clamp keeps the top of the transition zone at or below the surface.
                    If Transition_Depth <= 0 Then Transition_Depth = 0
                    If Transition_Depth > RNP_Depth Then Add_Transition = False
                End If

            End If

            '
            'Estimate Residual_Load values
            '
            If LoopID = nLoops Then
                ' CInt rounds to a whole mesh unit. Base_Rt_Z takes the deepest node at or above
                ' that rounded value. The transition test only hits a node whose Z equals its
                ' rounded value exactly; otherwise Transition_Z stays 0.
                Embedment_Z = CInt(RNP_Depth * 100000)
                Transition_Rt_Z = CInt(Transition_Depth * 100000)
                Base_Rt_Z = 0
                Transition_Z = 0

                For ZID = 1 To ZID_Base
                    ' Above the neutral plane the residual load follows RT_Soil, and below it
                    ' follows Total_Soil_Skin. Either way it is capped at RuRs next.
                    If MeshInfo(ZID).Z <= Embedment_Z Then
                        Residual_Load(ZID) = RT_Soil(ZID)
                    Else
                        Residual_Load(ZID) = Total_Soil_Skin(ZID)
                    End If
                    If Residual_Load(ZID) > RuRs(ZID) Then
                        Residual_Load(ZID) = RuRs(ZID)
                    End If
                    If MeshInfo(ZID).Z = Transition_Rt_Z Then Transition_Z = ZID
                    If MeshInfo(ZID).Z <= Embedment_Z Then Base_Rt_Z = ZID
                Next ZID

                'Adjust Skin in Drag Zone (above the transition zone)
                If Add_Transition = True Then

                    i = Base_Rt_Z

                    'Compute slope skin resistance with depth
                    Skin_Base = 0
                    If MeshInfo(i).Z > 0 Then
                        ' MeshInfo(i).Z / 100000 is the depth, so this is Residual_Load * 1000 /
                        ' Pile_As / depth * 2. For example, 50, 2 and Z 1000000 give 5000.
                        Skin_Base = Residual_Load(i) * 1000 / Pile_As(i) / MeshInfo(i).Z * 100000 * 2
                        ' Both operands are Integer, but "/" is floating-point division in VB, so
                        ' the ratio is not truncated. For example, 600000/1000000 scales 5000 to
                        ' 3000.
                        Skin_Base = Transition_Rt_Z / Embedment_Z * Skin_Base
                    End If

                    Dim X1(2) As Double, Y1(2) As Double
                    Dim X2(2) As Double, Y2(2) As Double
                    Dim XY() As Double

                    'Compute Base_Rt
                    X1(1) = -Skin_Base : Y1(1) = Transition_Rt_Z
                    X1(2) = 0 : Y1(2) = Embedment_Z

                    X2(1) = 0 : Y2(1) = 0
                    X2(2) = Skin_Base : Y2(2) = Transition_Rt_Z

                    XY = cMath.zCalc_Lines_Intersect(X1, Y1, X2, Y2)
                    Base_Rt = XY(2)
                    ' A crossing shallower than Embedment_Z is replaced by the xDeclare embedment
                    ' depth, not by RNP_Depth.
                    If Base_Rt < Embedment_Z Then Base_Rt = Embedment_Depth * 100000

                    'Compute Slope of Skin resistance
                    Skin_k = Skin_Base / (Embedment_Z - Transition_Rt_Z)

                    'Compute Skin Resistance within pile transition zone
                    For i = 1 To ZID_Base
                        If MeshInfo(i).Z >= Transition_Rt_Z AndAlso MeshInfo(i).Z < Base_Rt Then
                            Zone_Depth = MeshInfo(i).Z - Transition_Rt_Z
                            Calc_Skin_Rt(i) = Skin_Base - Zone_Depth * Skin_k
                        End If
                    Next i

                    'Adjust skin resistance for pile group in the drag zone
                    For i = 1 To ZID_Base
                        ' The strict ">" keeps the node at the transition top as the fixed start
                        ' for the running sum below it.
                        If MeshInfo(i).Z > Transition_Rt_Z AndAlso MeshInfo(i).Z < Base_Rt Then

                            Dth = MeshInfo(i).Z - MeshInfo(i - 1).Z
                            ' This takes the trapezoid of the two rates over the step. "/ 100000"
                            ' turns the step into depth, and "/ 1000" reverses the "* 1000" used
                            ' for Skin_Base.
                            Skin_Add = (Calc_Skin_Rt(i - 1) + Calc_Skin_Rt(i)) / 2 * Pile_As(i) * Dth / 100000 / 1000

                            Skin_Temp = Residual_Load(i)

                            Residual_Load(i) = Residual_Load(i - 1) + Skin_Add
                            If Residual_Load(i) > RuRs(i) Then Residual_Load(i) = RuRs(i)
                            ' With both caps in place, this pass can only lower a residual load.
                            ' It never raises it above RuRs or above its value before the pass.
                            If Residual_Load(i) > Skin_Temp Then Residual_Load(i) = Skin_Temp
                        End If
                    Next i

                End If

                For ZID = 1 To ZID_Base
                    False_RuRs(ZID) = RuRs(ZID) - Residual_Load(ZID)
                Next ZID
            End If

        End If

        '
        '------------------------------------------------------------------------------------------------------------------------
        'Insert data into tResults and Update Global Variables
        '------------------------------------------------------------------------------------------------------------------------
        If LoopID = nLoops Then

            ' One record is refilled for every row; only MeshZ, CalcID and Value change inside the
            ' loop.
            ReDim CalculationInfo(1)
            CalculationInfo(1).MeshT = Analysis_Period
            CalculationInfo(1).MethodID = M1
            CalculationInfo(1).XYID = XID
            CalculationInfo(1).GroupID = PileID

            Cancel = frmProgress.Update_Progress(False)

            For ZID = 1 To ZID_Base
                CalculationInfo(1).MeshZ = MeshInfo(ZID).Z

                'Insert Residual_Load into table 
                If Residual_Load(ZID) <> 0 Then
                    CalculationInfo(1).CalcID = 311
                    CalculationInfo(1).Value = Residual_Load(ZID)
                    cUser_Results.Set_Data_To_tResults(1)
                End If

                'Insert False_RuRs into table 
                If False_RuRs(ZID) <> 0 Then
                    CalculationInfo(1).CalcID = 312
                    CalculationInfo(1).Value = False_RuRs(ZID)
                    cUser_Results.Set_Data_To_tResults(1)
                End If

            Next ZID
        End If

        '********************************************************************************************************
        'End compute_Residual_Load sub routine
        '********************************************************************************************************

    End Sub

#End Region

#Region " Neutral Plane Settlement "

    ''' <summary>
    ''' For each node down to the base, builds shaft and base resistance and the reserve from the
    ''' selected design method, then writes codes 313 to 316 at that node's depth.
    ''' </summary>
    Private Sub c01_Embedment_Analysis()

        Dim Pile_Ad As Double
        Dim Pile_An As Double
        Dim ZID_Top As Integer
        Dim ZID As Integer
        Dim ZLID As Integer
        Dim ZID2 As Integer
        Dim ZLID2 As Integer
        Dim nResults As Integer
        Dim xVal() As Double
        Dim Dth As Double
        Dim Q_L() As Double
        Dim Q_S() As Double
        Dim LoadID As Integer
        Dim Rc() As Double
        Dim Rt() As Double
        Dim Pile_Ad_Total As Double
        Dim RT_SPT() As Double
        Dim Rt_Calc() As Double
        Dim Rt_Total() As Double
        Dim Rc_SPT() As Double
        Dim Rs() As Double
        Dim Rs_Base() As Double
        Dim Reserve() As Double
        Dim Z As Double
        Dim XID As Integer = 1

        'Compute Pile_Embedment

        cAdmin.AppLog.Add("...Embedment_Analysis()")

        Progress(1).Process = "Pile Embedment Analysis..."
        Cancel = frmProgress.Update_Progress(False)

        '
        '----------------------------------------------------------
        'Set GroupID
        '----------------------------------------------------------
        ZID_Top = PileList(1).DepthID
        LoadID = Analysis_Period

        ReDim CalculationInfo(1)
        CalculationInfo(1).MeshT = Analysis_Period
        CalculationInfo(1).MethodID = M1
        CalculationInfo(1).XYID = XID
        CalculationInfo(1).GroupID = PileID

        Pile_Ad = cVariables.Get_Base_Variable(807, PileID, 0, 1)
        Pile_An = cVariables.Get_Base_Variable(808, PileID, 0, 1)
        Pile_Ad_Total = Pile_Ad + Pile_An
        ' The floor keeps Reserve finite when both loads are zero.
        If Pile_Ad_Total = 0 Then Pile_Ad_Total = 0.01
        ' The array is sized one past the base because the loop reads one node deeper. Nodes with
        ' no code 202 result stay 0.
        ReDim RT_SPT(ZID_Top + 1)

        For ZID = 1 To ZID_Top + 1
            ' Both time bounds are Analysis_Period, so only that period is read.
            nResults = cUser_Results.Get_Effective_Stresses_From_tResults(XID, MeshInfo(ZID).Z, LoadID, LoadID, 202)
            If nResults > 0 Then
                RT_SPT(ZID) = ResultsInfo(1).Value
            End If
        Next ZID

        'Check Progress
        Cancel = frmProgress.Update_Progress(False)

        '
        '----------------------------------------------------------
        'Calculate Rs and Rc
        '----------------------------------------------------------
        For ZID = 1 To ZID_Top

            'Calculate Pile Resistance vs Depth

            'Calculate Vs Depth
            Z = MeshInfo(ZID).Z / 100000

            'Compute Pile Geometry
            ZLID = cPile_Resistance.Calc_Pile_Geometry_iz(Z, False)

            'Estimate Pile Base and side Drag Resistance
            'Static Load with depth (method 1): do nothing
            If Pile_Design_Method <> 1 Then
                cPile_Resistance.Calc_Pile_Geometry_CPT(Z)
                Select Case Pile_Design_Method
                    Case 2 'Static Analysis
                        cPile_Resistance.Calc_Pile_Resistance_kEslami(Z, False)
                    Case 3 'Static Analysis
                        cPile_Resistance.Calc_Pile_Resistance_kSchmertmann(Z, False)
                    Case 4 'Static Analysis
                        cPile_Resistance.Calc_Pile_Resistance_kDutch(Z, False)
                    Case 5 'Static Analysis
                        cPile_Resistance.Calc_Pile_Resistance_kLCPC(Z, False)
                    Case 6 'Static Analysis
                        cPile_Resistance.Calc_Pile_Resistance_kMeyerhof(Z, False)
                    Case 7 'Static Analysis
                        cPile_Resistance.Calc_Pile_Resistance_kDecourt(Z, False)
                    Case 8 'Static Analysis
                        ' Method 8 needs the SPT effective stresses before its resistance call.
                        cPile_Resistance.Calc_SPT_Eff_Stress(Z, RT_SPT)
                        cPile_Resistance.Calc_Pile_Resistance_kONeill(Z, False)
                End Select
            End If

            'Redimension variables
            ReDim Q_S(ZLID)
            ReDim Q_L(ZLID)
            ReDim Rs_Base(ZLID)
            ReDim Rs(ZLID)
            ReDim Rc_SPT(ZLID)
            ReDim Rt_Calc(ZLID)
            ReDim Rc(0)
            ReDim Rt(0)
            ReDim Rt_Total(0)
            ReDim Reserve(0)

            For ZID2 = 1 To ZLID

                'Get Zone Type Information for Depth
                '-----------------------------------------

                ZLID2 = MeshInfo(ZID2).ZLID
                xVal = cPile_Resistance.Calc_Pile_Resistance_iz(ZID2, ZLID2, RT_SPT(ZID2))

                'Extract zQ and zRs
                Q_S(ZID2) = xVal(2)
                Q_L(ZID2) = xVal(3)
                Rs_Base(ZID2) = xVal(4)

            Next ZID2

            'Calculate Rc and Rt up to pile group depth
            '--------------------------------------------
            If ZLID = 1 Then

                'Simulate standard static analysis
                Rc(0) = 0
                Rt(0) = Rs_Base(1)
                Rt_Total(0) = Rc(0) + Rt(0)
                Reserve(0) = Rt_Total(0) / Pile_Ad_Total

            Else

                For ZID2 = 2 To ZLID

                    Dth = 0
                    Dth = (MeshInfo(ZID2).Z - MeshInfo(ZID2 - 1).Z) / 100000

                    'Calculate Static Sleve Resistance for all methods
                    Select Case Pile_Design_Method
                        Case 1 'Calculate User Load per depth
                            ' Method 1 averages the two nodes; the others use the lower node only.
                            ' For example, Q_S 10 and 14 over 0.5 gives 6 versus 7. A method
                            ' outside 1 to 8 leaves Rs at 0.
                            Rs(ZID2) = (Q_S(ZID2 - 1) + Q_S(ZID2)) / 2 * Dth
                        Case 2, 3, 4, 5, 6, 7, 8 'All static methods
                            Rs(ZID2) = Q_S(ZID2) * Dth
                    End Select

                    'Calculate Static Sleeve Resistance plus load
                    Rc_SPT(ZID2) = Rs(ZID2) + Q_L(ZID2)

                    'Calculate Static Total Resistance
                    Rt_Calc(ZID2) = Rt_Calc(ZID2 - 1) + Rc_SPT(ZID2)

                    'Calculate Static Capacity and Reserve
                    If ZID2 = ZLID Then
                        Rc(0) = Rt_Calc(ZID2)
                        Rt(0) = Rs_Base(ZID2)
                        Rt_Total(0) = Rc(0) + Rt(0)
                        ' For example, Rt_Total 900 over 300 + 150 gives 2.0.
                        Reserve(0) = Rt_Total(0) / Pile_Ad_Total
                    End If
                Next ZID2

            End If

            '
            '----------------------------------------------------------
            'Save Results for Rc and Rt for last Base loop
            '----------------------------------------------------------
            CalculationInfo(1).MeshZ = MeshInfo(ZID).Z
            ' Code 313 is written even when zero. Codes 314 to 316 are written only when nonzero,
            ' and 316 is gated by Rt_Total, not by Reserve.
            CalculationInfo(1).CalcID = 313 : CalculationInfo(1).Value = Rc(0) : cUser_Results.Set_Data_To_tResults(1)
            If Rt(0) <> 0 Then CalculationInfo(1).CalcID = 314 : CalculationInfo(1).Value = Rt(0) : cUser_Results.Set_Data_To_tResults(1)
            If Rt_Total(0) <> 0 Then CalculationInfo(1).CalcID = 315 : CalculationInfo(1).Value = Rt_Total(0) : cUser_Results.Set_Data_To_tResults(1)
            If Rt_Total(0) <> 0 Then CalculationInfo(1).CalcID = 316 : CalculationInfo(1).Value = Reserve(0) : cUser_Results.Set_Data_To_tResults(1)

        Next ZID

    End Sub

    ''' <summary>
    ''' For each node, divides RuRs(1) by the inner residual load plus variable 808, and writes
    ''' codes 317 to 319.
    ''' </summary>
    Private Sub c02_Neutral_Plane_Analysis()

        Dim RL_Pile_Inner() As Double
        Dim Skin_Ratio() As Double
        Dim Pile_Ratio() As Double
        Dim Pile_Ad As Double
        Dim ZID_Base As Integer
        Dim ZID As Integer
        Dim Rll As Double
        Dim XID As Integer = 1

        'Compute _Neutral_Plane_Analysis

        cAdmin.AppLog.Add("...Neutral_Plane_Analysis()")
        Progress(1).Process = "Neutral Plane Analysis..."

        Cancel = frmProgress.Update_Progress(False)

        '
        '------------------------------------------------------------------------------------------------
        ' c02.1 Compute RL_Pile_Inner
        '------------------------------------------------------------------------------------------------
        ZID_Base = PileList(1).DepthID
        ReDim RL_Pile_Inner(ZID_Base)
        ReDim Skin_Ratio(ZID_Base)
        ReDim Pile_Ratio(ZID_Base)
        ' This reads variable 808, the same variable c01 reads into Pile_An.
        Pile_Ad = cVariables.Get_Base_Variable(808, PileID, 0, 1)
        Rll = RuRs(1)

        'Check if pile is in fill material before neutral depth
        For ZID = 1 To ZID_Base

            'Define RL_Pile_Inner from RuRs - Sum_Skin
            RL_Pile_Inner(ZID) = RuRs(ZID) - Sum_Skin(ZID)

            ' Only a node whose Z equals Neutral_Plane_Z exactly takes variable 807 in place of
            ' RuRs - Sum_Skin.
            If MeshInfo(ZID).Z = Neutral_Plane_Z Then RL_Pile_Inner(ZID) = cVariables.Get_Base_Variable(807, PileID, 0, 1)
            Skin_Ratio(ZID) = RL_Pile_Inner(ZID) + Pile_Ad
            ' The floor avoids division by zero; only an exact zero is replaced.
            If Skin_Ratio(ZID) = 0 Then Skin_Ratio(ZID) = 0.001
            ' For example, RuRs(1) 1200 over 500 + 100 gives 2.0.
            Pile_Ratio(ZID) = Rll / Skin_Ratio(ZID)

        Next ZID

        'Write Results to tResults
        '------------------------------------------------------------------------------------------------

        ReDim CalculationInfo(1)
        CalculationInfo(1).MeshT = Analysis_Period
        CalculationInfo(1).MethodID = M1
        CalculationInfo(1).XYID = XID
        CalculationInfo(1).GroupID = PileID

        Cancel = frmProgress.Update_Progress(False)
        For ZID = 1 To ZID_Base
            CalculationInfo(1).MeshZ = MeshInfo(ZID).Z
            ' Code 318 is effectively always written, since Skin_Ratio is never zero here.
            CalculationInfo(1).CalcID = 317 : CalculationInfo(1).Value = RL_Pile_Inner(ZID) : cUser_Results.Set_Data_To_tResults(1)
            If Skin_Ratio(ZID) <> 0 Then CalculationInfo(1).CalcID = 318 : CalculationInfo(1).Value = Skin_Ratio(ZID) : cUser_Results.Set_Data_To_tResults(1)
            If Pile_Ratio(ZID) <> 0 Then CalculationInfo(1).CalcID = 319 : CalculationInfo(1).Value = Pile_Ratio(ZID) : cUser_Results.Set_Data_To_tResults(1)
        Next ZID


    End Sub

    ''' <summary>
    ''' Sums pile compression and layer settlement from the base up and derives group settlement at
    ''' Pile_Group_Depth_Z. Writes codes 320 to 324 per node, and 431 to 438 once.
    ''' </summary>
    Private Sub c03_Compute_Settlement()

        Dim Pile_Load As Double
        Dim Settlement_Group() As Double
        Dim Compression() As Double
        Dim Compression_Pile() As Double
        Dim Compression_Cumulative() As Double
        Dim Settlement_Pile_Cap() As Double
        Dim Q_Pile_Diameter() As Double
        Dim Q_Pile_Top() As Double
        Dim Q_Pile_Base() As Double
        Dim Pile_Embedment_Z As Integer
        Dim XID As Integer = 1
        Dim ZID_Top As Integer
        Dim ZID As Integer
        Dim SID As Integer
        Dim ZLID As Integer
        Dim i As Integer, j As Integer
        Dim Dth As Double
        Dim Layer_Dth As Integer
        Dim pk As Double
        Dim PD As Double
        Dim Val1 As Double, Val2 As Double
        Dim bPr As Boolean
        Dim xZ As Integer
        Dim Settlement_Top As Double
        Dim Group_Depth As Double
        Dim Group_Depth_Z As Integer
        Dim Qs_Base_Delta As Double
        Dim ZID_Base As Integer
        Dim Qb_Base_Delta As Double
        Dim Settlement_Base_Delta As Double
        Dim Base_Depth As Double
        Dim Pile_Deflection() As Double

        cAdmin.AppLog.Add("...Compute_Settlement()")
        Progress(1).Process = "Settlement Analysis..."

        Cancel = frmProgress.Update_Progress(False)

        '
        '------------------------------------------------------------------------------------------------
        'Start Settlement Analysis
        '------------------------------------------------------------------------------------------------
        '
        'Calculate Pile_Embedment_Z
        '
        Pile_Embedment_Z = cPile_Resistance.Calc_Pile_Geometry_iz(Pile_Embedment, True)

        'Dimension Variables
        '
        ZID_Base = MeshInfo(0).Z
        ReDim Q_Pile_Top(ZID_Base)
        ReDim Q_Pile_Diameter(ZID_Base)
        ReDim Q_Pile_Base(ZID_Base)
        ReDim Compression_Pile(ZID_Base)
        ReDim Compression(ZID_Base)
        ReDim Compression_Cumulative(ZID_Base)
        ReDim Pile_Deflection(ZID_Base)
        ReDim Settlement_Pile_Cap(ZID_Base)
        ReDim Settlement_Group(ZID_Base)

        'Check Progress
        '
        Cancel = frmProgress.Update_Progress(False)

        'Load Pile Base Deflection Data
        '
        ZID_Top = cUser_Results.Get_QdQn_From_tResults(XID)
        For ZID = 1 To ZID_Top
            Q_Pile_Base(ZID) = ResultsInfo(ZID).Value
        Next ZID

        'Check Progress
        '
        Cancel = frmProgress.Update_Progress(False)

        'Load Pile Compression
        '
        For ZID = 1 To Pile_Embedment_Z
            Compression_Pile(ZID) = xDeclare.cPile_Resistance.Calc_Pile_Compression(ZID, Q_Pile_Base(ZID))
        Next ZID

        'Calculate average compression over the pile section
        '
        For ZID = Pile_Embedment_Z - 1 To 1 Step -1
            Dth = MeshInfo(ZID + 1).Z - MeshInfo(ZID).Z

            'units: (kips-ft^2/1000 ... into kips)
            '       (kips/in^2*in^2*in/100 ... esi conversion)
            Compression(ZID) = (Compression_Pile(ZID) + Compression_Pile(ZID + 1)) / 2 * Dth / 100

            'Compute total soil compression
            Compression_Cumulative(ZID) = Compression(ZID) + Compression_Cumulative(ZID + 1)
        Next ZID

        'Check Progress
        '
        Cancel = frmProgress.Update_Progress(False)

        'Load data for top of pile compression
        '
        For ZID = 1 To MeshInfo(0).Z

            'Top - Pilw Push [1]
            ZID_Top = cUser_Results.Get_Effective_Stresses_From_tResults(XID, MeshInfo(ZID).Z, 0, 3650001, 203)
            For SID = 1 To ZID_Top
                If ResultsInfo(SID).MeshT = 0 Then
                    Q_Pile_Top(ZID) = ResultsInfo(SID).Value
                End If
                If ResultsInfo(SID).MeshT = 3650001 Then
                    Q_Pile_Diameter(ZID) = ResultsInfo(SID).Value
                End If
            Next SID

        Next ZID

        'Check Progress
        '
        Cancel = frmProgress.Update_Progress(False)

        'Compute Pile Settlement
        'uitsm = in^2*in 10^7/100 (conversion factor)
        'Vesic (1977)
        '
        For i = MeshInfo(0).Z - 1 To 1 Step -1
            j = i + 1
            Layer_Dth = MeshInfo(j).Z - MeshInfo(i).Z
            ZLID = MeshInfo(i).ZLID

            'Determine mid depth of the layer
            pk = (MeshInfo(j).Z + MeshInfo(i).Z) \ 2

            'If layer thickness is not 0 then
            If Layer_Dth > 1 Then
                Val1 = (Q_Pile_Top(j) + Q_Pile_Top(i)) / 2
                Val2 = (Q_Pile_Diameter(j) + Q_Pile_Diameter(i)) / 2
            Else
                Val1 = 0
                Val2 = 0
            End If

            'Check for borings and excavations
            bPr = False

            '
            'Stability is always an issue!!!
            'Col A-34: Excavation ID...Void above Critical Depth
            '
            xZ = cUser_Results.Get_Data_From_tExcavations(XID, MeshInfo(i).Z, 0)
            ' A node shallower than either excavation depth lies in a void. Its loads are zeroed,
            ' but settlement is still computed for it.
            If MeshInfo(i).Z < xZ Then bPr = True
            '
            'Col A-50: Pile Excavation ID
            '
            xZ = cUser_Results.Get_Data_From_tExcavations(XID, MeshInfo(i).Z, 3650001)
            If MeshInfo(i).Z < xZ Then bPr = True

            'remove displacement within void zones
            If bPr = True Then
                Val1 = 0
                Val2 = 0
            End If

            'Compute settlement density
            PD = pk / 100000
            Pile_Deflection(i) = xDeclare.cSettlement.Calc_All_Settlements(ZLID, PD, Val1, Val2, Layer_Dth)

            'Compute total settlement up to ground surface
            Settlement_Pile_Cap(i) = Pile_Deflection(i) + Settlement_Pile_Cap(j)
        Next i

        'Check Progress
        '
        Cancel = frmProgress.Update_Progress(False)

        'Calculate Settlement for Pile Group and Rigid Group
        '
        'Pile_Group_Depth is a generic depth that is comparable for settlement of the
        'pile group and settlement of the rigid cap
        '
        'Pile_Group_Depth_Z is the node number on the "uniform"
        'mesh that corresponds to the Pile_Group_Depth
        '
        'Pile_Group_Depth (the alternative settlement depth)
        '   is totally arbitrary. This value has a significant
        '   effect on the calculate pile group results. In the future,
        '   it may be better to define it as either a specific
        '   value or a foud member
        '
        '   Note: if Pile_Group_Depth_Z = Pile_Embedment_Z
        '         then the 2 settlement methods will be the
        '         same. In the INotePak, it was equal to
        '         the pile base (because the pile capacity
        '         was handled by total load).
        '
        Group_Depth_Z = Pile_Group_Depth_Z

        'Find the node value for the pile group depth from the meshed pile
        'The selected node from the mesh will respent the "best" value
        '
        ZID_Base = Pile_Embedment_Z
        ' Only an exact Z match counts, searched down to the embedment node. Without a match all
        ' three values stay 0, so Settlement_Group starts from 0.
        For i = 1 To ZID_Base
            If MeshInfo(i).Z = Group_Depth_Z Then
                Settlement_Top = Settlement_Pile_Cap(i)
                Qs_Base_Delta = Compression_Cumulative(i)
                ' This is the settlement not accounted for by pile compression at the group depth.
                Qb_Base_Delta = Settlement_Top - Qs_Base_Delta
                Exit For
            End If
        Next i

        'Work back down the mesh to account from pile embedment
        Settlement_Group(Pile_Embedment_Z) = Qb_Base_Delta
        ' For example, a base of 2.0 with Compression 0.3 and 0.2 above gives 2.3, then 2.5.
        For i = Pile_Embedment_Z - 1 To 1 Step -1
            Settlement_Group(i) = Settlement_Group(i + 1) + Compression(i)
        Next i

        'Write Outputs into Variables to post to user calcuations and
        'mimic by saving results in tResults
        '
        Group_Depth = Pile_Group_Depth
        ' These variables are reused for output. Base_Depth holds group settlement at the top
        ' node, Pile_Load holds group minus cap settlement at the embedment node, and both Delta
        ' values are overwritten.
        Base_Depth = Settlement_Group(1)
        Pile_Load = Settlement_Group(Pile_Embedment_Z) - Settlement_Pile_Cap(Pile_Embedment_Z)
        Qs_Base_Delta = Compression_Cumulative(1)
        Qb_Base_Delta = Settlement_Pile_Cap(1)
        Settlement_Base_Delta = Settlement_Pile_Cap(Pile_Embedment_Z)

        'Check Progress
        '
        Cancel = frmProgress.Update_Progress(False)

        'Save Settlement Results to tResults
        '
        ReDim CalculationInfo(1)
        CalculationInfo(1).MethodID = M1
        CalculationInfo(1).MeshT = Analysis_Period
        CalculationInfo(1).XYID = XID
        CalculationInfo(1).GroupID = PileID

        For ZID = 1 To MeshInfo(0).Z
            CalculationInfo(1).MeshZ = MeshInfo(ZID).Z

            If Pile_Deflection(ZID) <> 0 Then CalculationInfo(1).CalcID = 320 : CalculationInfo(1).Value = Pile_Deflection(ZID) : cUser_Results.Set_Data_To_tResults(1)
            If Settlement_Pile_Cap(ZID) <> 0 Then CalculationInfo(1).CalcID = 321 : CalculationInfo(1).Value = Settlement_Pile_Cap(ZID) : cUser_Results.Set_Data_To_tResults(1)
            If Compression(ZID) <> 0 Then CalculationInfo(1).CalcID = 322 : CalculationInfo(1).Value = Compression(ZID) : cUser_Results.Set_Data_To_tResults(1)
            If Compression_Cumulative(ZID) <> 0 Then CalculationInfo(1).CalcID = 323 : CalculationInfo(1).Value = Compression_Cumulative(ZID) : cUser_Results.Set_Data_To_tResults(1)
            If Settlement_Group(ZID) <> 0 Then CalculationInfo(1).CalcID = 324 : CalculationInfo(1).Value = Settlement_Group(ZID) : cUser_Results.Set_Data_To_tResults(1)
        Next ZID

        Cancel = frmProgress.Update_Progress(False)

        ' MeshZ still holds the deepest node's depth from the loop, so these single values are
        ' stored at that depth. Codes 433 and 437 both carry Settlement_Top.
        CalculationInfo(1).CalcID = 431 : CalculationInfo(1).Value = Group_Depth : cUser_Results.Set_Data_To_tResults(1)
        CalculationInfo(1).CalcID = 432 : CalculationInfo(1).Value = Base_Depth : cUser_Results.Set_Data_To_tResults(1)
        CalculationInfo(1).CalcID = 433 : CalculationInfo(1).Value = Settlement_Top : cUser_Results.Set_Data_To_tResults(1)
        CalculationInfo(1).CalcID = 434 : CalculationInfo(1).Value = Pile_Load : cUser_Results.Set_Data_To_tResults(1)
        CalculationInfo(1).CalcID = 435 : CalculationInfo(1).Value = Qs_Base_Delta : cUser_Results.Set_Data_To_tResults(1)
        CalculationInfo(1).CalcID = 436 : CalculationInfo(1).Value = Qb_Base_Delta : cUser_Results.Set_Data_To_tResults(1)
        CalculationInfo(1).CalcID = 437 : CalculationInfo(1).Value = Settlement_Top : cUser_Results.Set_Data_To_tResults(1)
        CalculationInfo(1).CalcID = 438 : CalculationInfo(1).Value = Settlement_Base_Delta : cUser_Results.Set_Data_To_tResults(1)


    End Sub

#End Region


End Class
