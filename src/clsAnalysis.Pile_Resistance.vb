' Computes a pile's shaft and toe resistance down a depth mesh and, depending on which pass of the
' outer loop is running, finds the neutral plane, sets the transition zone, builds the combined
' unit skin-friction curve and the axial load profile. Mesh depths are integers scaled by 100000
' and are divided back to metres wherever lengths are multiplied. State is shared through class
' fields: passes before the last solve Neutral_Plane, the nLoops-1 pass sets
' Transition_Zone_DepthA/B, Depth_Az and Unit_qn_A, and the final pass reads them. Only the final
' pass writes per-depth and summary values to the results store.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Runtime.InteropServices
Partial Public Class clsAnalysis





    ' ********************************************************************************************************
    '   Routine:    Private Sub Compute_Pile_Resistance
    '
    '   Description: Calculates the pile capacity.
    '
    '   Parameters: LoopID required, id of loop
    '
    '   Returns:    n/a
    ' ********************************************************************************************************

    Private Sub b11_Compute_Pile_Resistance(ByVal LoopID As Integer)
        ' Number of zones in the vertical profile; every per-zone array below is indexed 1 to
        ' d2_Z, and index 0 stays zero as the start for running sums and trapezoids.
        Dim d2_Z As Integer

        Dim MeshZ As Integer
        Dim ZLID As Integer
        Dim i As Integer
        Dim j As Integer

        Dim PileW As Double
        Dim PileT_Load As Double
        Dim ay1_Length() As Double
        Dim Unit_Rt() As Double
        Dim Unit_Rs() As Double
        Dim Unit_Rst() As Double
        Dim Calced_Cs_Unit_Rst() As Double
        Dim Unit_Rt_Rst() As Double
        Dim Sum_Rt_Rst() As Double
        Dim Skin_Segment() As Double
        Dim Toe_Rt() As Double
        Dim Unit_Load() As Double
        Dim csrs() As Double
        Dim qn_A() As Double
        Dim sum_Area As Double
        Dim Total_qs() As Double
        Dim Total_Rs() As Double
        Dim Total_Skin() As Double
        Dim Total_Base() As Double
        Dim XY_Line1() As Double
        Dim XY_Line2() As Double
        Dim L1() As Double
        Dim Total_H_Stress() As Double
        Dim ay2_Length() As Double
        Dim ay3_Length() As Double
        Dim Depth_Diff_m As Double
        Dim Est_Rt_Qult As Double
        Dim qt1 As Double
        Dim curr_cell_ID As Integer
        Dim last_cell_ID As Integer
        Dim test_result As Integer
        Dim Total_Load_Transition() As Double
        Dim Unit_qn_B As Double
        Dim test_Z As Double
        Dim test_Depth As Double
        Dim UserDefined_SF As Double
        Dim Pile_Tip_Level_Rt As Double
        Dim Pile_Base_Area As Double
        Dim Pile_Top_Area As Double
        Dim Transition_Depth_Z As Double
        Dim Retain_DepthC As Double
        Dim FXY_Line1() As Double
        Dim FXY_Line2() As Double
        Dim Varies_Dead_Load As Double
        Dim Tot_BaseU_Load As Double
        Dim Base_qn_A As Double
        Dim Next_qn_A As Double
        Dim Neutral_Line_Load As Double

        Dim tResultID As Integer


        ' Result set 1 is both read here for effective stresses and written to on the final pass
        ' through the XYID field.
        tResultID = 1

        cAdmin.AppLog.Add("...Compute_Pile_Resistance()")

        Cancel = frmProgress.Update_Progress(False)


        ' Dead load comes from base variable 807, the same value later read as PileW; the warning
        ' flag is reset each call and is set only when this load exceeds the ultimate capacity.
        Varies_Dead_Load = CDbl(cVariables.Get_Base_Variable(807, PileID, 0, 1))
        Dead_Load_Warning = False


        'Find number of zones in the vertical profile

        d2_Z = cPile_Resistance.Calc_Pile_Geometry_iz(Pile_Embedment, False)
        PileList(1).DepthID = d2_Z

        ' Method 1 report rows are kept only on the final pass; RsResults(0) is left at its
        ' defaults so the cumulative columns can add onto element ZLID-1.
        If Pile_Design_Method = 1 And LoopID = nLoops Then
            ReDim RsResults(d2_Z)
            ReDim RtResults(1)
        End If

        Cancel = frmProgress.Update_Progress(False)

        ' Eff_Stress(0) is never assigned, so it is zero and the first trapezoid below starts from
        ' zero stress at the top.
        Dim Eff_Stress(d2_Z + 1) As Double

        j = Analysis_Period

        For i = 1 To d2_Z + 1

            ' Reads code 202 for this mesh depth and period; when nothing is found the entry stays
            ' 0.
            test_result = cUser_Results.Get_Effective_Stresses_From_tResults(tResultID, MeshInfo(i).Z, j, j, 202)
            If test_result > 0 Then
                Eff_Stress(i) = ResultsInfo(1).Value
            End If
        Next i

        ' For methods 2 to 8 the method-specific resistance is prepared once, on the first pass
        ' only; method 8 first derives its effective stresses from Eff_Stress.
        If LoopID = 1 And Pile_Design_Method <> 1 Then

            i = cPile_Resistance.Calc_Pile_Geometry_CPT(Pile_Embedment)
            Select Case Pile_Design_Method
                Case 2
                    Call cPile_Resistance.Calc_Pile_Resistance_kEslami(Pile_Embedment, True)

                Case 3
                    Call cPile_Resistance.Calc_Pile_Resistance_kSchmertmann(Pile_Embedment, True)

                Case 4
                    Call cPile_Resistance.Calc_Pile_Resistance_kDutch(Pile_Embedment, True)

                Case 5
                    Call cPile_Resistance.Calc_Pile_Resistance_kLCPC(Pile_Embedment, True)

                Case 6
                    Call cPile_Resistance.Calc_Pile_Resistance_kMeyerhof(Pile_Embedment, True)

                Case 7
                    Call cPile_Resistance.Calc_Pile_Resistance_kDecourt(Pile_Embedment, True)

                Case 8
                    Call cPile_Resistance.Calc_SPT_Eff_Stress(Pile_Embedment, Eff_Stress)
                    Call cPile_Resistance.Calc_Pile_Resistance_kONeill(Pile_Embedment, True)

            End Select


        End If

        ReDim Unit_Rs(d2_Z)
        ReDim Unit_Rt(d2_Z)
        ReDim Unit_Rst(d2_Z)
        ReDim Toe_Rt(d2_Z)
        ReDim Unit_Load(d2_Z)
        ReDim csrs(d2_Z)
        ReDim Total_H_Stress(d2_Z)
        ReDim Unit_Rt_Rst(d2_Z)
        ReDim Sum_Rt_Rst(d2_Z)
        ReDim Calced_Cs_Unit_Rst(d2_Z)
        ReDim Total_qs(d2_Z)
        ' Pile_As and RuRs are class fields, so reallocating them discards values from the
        ' previous pass, as does the ReDim of Sum_Skin.
        Pile_As = New Double(d2_Z) {}
        ' pile surface
        RuRs = New Double(d2_Z) {}
        ReDim ay1_Length(d2_Z)
        ReDim ay2_Length(d2_Z)
        ReDim ay3_Length(d2_Z)
        ' The totals are single-element arrays, used only at index 0.
        ReDim Total_Skin(0)
        ReDim Total_Base(0)
        ReDim Total_Rs(0)
        ReDim Total_Rt(0)
        ReDim Total_Ru(0)
        ReDim Skin_Segment(d2_Z)
        ReDim Sum_Skin(d2_Z)


        Cancel = frmProgress.Update_Progress(False)


        For ZLID = 1 To d2_Z

            MeshZ = MeshInfo(ZLID).ZLID

            ' Elements 1 to 6 of the returned array feed Unit_Rs, Unit_Rt, Unit_Rst, Toe_Rt,
            ' Pile_As and Calced_Cs_Unit_Rst; elements 7 to 10 and 12 are used only for the method
            ' 1 report rows.
            qn_A = cPile_Resistance.Calc_Pile_Resistance_iz(ZLID, MeshZ, Eff_Stress(ZLID))

            Unit_Rs(ZLID) = qn_A(1)
            Unit_Rt(ZLID) = qn_A(2)
            Unit_Rst(ZLID) = qn_A(3)
            Toe_Rt(ZLID) = qn_A(4)
            Pile_As(ZLID) = qn_A(5)
            Calced_Cs_Unit_Rst(ZLID) = qn_A(6)

            If Pile_Design_Method = 1 And LoopID = nLoops Then

                RsResults(ZLID).Depth = MeshInfo(ZLID).Z
                RsResults(ZLID).EffStress = Eff_Stress(ZLID)
                RsResults(ZLID).Beta = Calced_Cs_Unit_Rst(ZLID)
                RsResults(ZLID).Cohesion = qn_A(7)
                RsResults(ZLID).Nt = qn_A(8)
                RsResults(ZLID).rt = qn_A(9)
                RsResults(ZLID).rs = qn_A(1)
                RsResults(ZLID).Ass = qn_A(5)
                RsResults(ZLID).rst = qn_A(12)
                RsResults(ZLID).Asst = qn_A(10)

            End If

        Next ZLID


        Cancel = frmProgress.Update_Progress(False)


        sum_Area = 0
        Est_Rt_Qult = 0

        qt1 = 0
        ' Starting at -1 makes the first zone compare unequal to its cell id, unless that id is
        ' -1, and so begin a fresh accumulation group.
        last_cell_ID = -1

        For ZLID = 1 To d2_Z

            Depth_Diff_m = 0.0#

            ' Zone thickness in metres; for example Z from 150000 to 200000 gives 0.5. For ZLID =
            ' 1 the top of the zone is MeshInfo(0).
            Depth_Diff_m = (MeshInfo(ZLID).Z - MeshInfo(ZLID - 1).Z) / 100000.0#

            ' ay1 is the sign-flipped unit shaft value and ay2 the unsigned one; ay3 defaults to
            ' ay1 until the final pass chooses between them by depth.
            ay1_Length(ZLID) = Unit_Rs(ZLID) * -1
            ay2_Length(ZLID) = Unit_Rs(ZLID)
            ay3_Length(ZLID) = ay1_Length(ZLID)

            Select Case Pile_Design_Method

                Case 1

                    ' Method 1 averages the unit values at both ends of the zone; with Unit_Rt(0)
                    ' = 0, Unit_Rt(1) = 20 and 0.5 m this gives 5. Methods 2 to 8 use the zone's
                    ' own value times thickness, and any other method number leaves the segment at
                    ' zero.
                    Skin_Segment(ZLID) = (Unit_Rt(ZLID - 1) + Unit_Rt(ZLID)) / 2 * Depth_Diff_m

                    Sum_Skin(ZLID) = Sum_Skin(ZLID - 1) + Skin_Segment(ZLID)


                Case 2 To 8

                    Skin_Segment(ZLID) = Unit_Rt(ZLID) * Depth_Diff_m

                    Sum_Skin(ZLID) = Sum_Skin(ZLID - 1) + Skin_Segment(ZLID)

            End Select

            ' Each zone's shaft segment plus its Unit_Rst is summed cumulatively, so
            ' Sum_Rt_Rst(d2_Z) becomes the total resistance Total_Rs.
            Unit_Rt_Rst(ZLID) = Skin_Segment(ZLID) + Unit_Rst(ZLID)

            Sum_Rt_Rst(ZLID) = Sum_Rt_Rst(ZLID - 1) + Unit_Rt_Rst(ZLID)
            Total_qs(ZLID) = ay2_Length(ZLID)

            ' Pile_As integrated over depth; it later divides Total_Rs to give the tip-level
            ' average.
            sum_Area = sum_Area + Pile_As(ZLID) * Depth_Diff_m

            ' For methods 2 to 8 a ratio is back-calculated for each run of consecutive zones
            ' sharing a cell id. It is accumulated resistance over accumulated mean effective
            ' stress (divided by 1000) times area times thickness; for example 12 over 3 gives 4.
            ' It is zero when the stress sum is not positive and capped at 100. The last zone of a
            ' layer overwrites that layer's Converted_Beta.
            If Pile_Design_Method <> 1 Then

                curr_cell_ID = MeshInfo(ZLID).ZLID


                If last_cell_ID <> curr_cell_ID Then

                    qt1 = 0
                    Est_Rt_Qult = 0
                    last_cell_ID = curr_cell_ID

                End If

                qt1 = qt1 + (Eff_Stress(ZLID - 1) + Eff_Stress(ZLID)) / 1000 / 2 * Pile_As(ZLID) * Depth_Diff_m
                Est_Rt_Qult = Est_Rt_Qult + Unit_Rt_Rst(ZLID)

                If qt1 > 0 Then
                    Calced_Cs_Unit_Rst(ZLID) = Est_Rt_Qult / qt1
                Else
                    Calced_Cs_Unit_Rst(ZLID) = 0
                End If

                If Calced_Cs_Unit_Rst(ZLID) > 100 Then Calced_Cs_Unit_Rst(ZLID) = 100
                LayerInfo(MeshInfo(ZLID).ZLn).Converted_Beta = Calced_Cs_Unit_Rst(ZLID)


            End If


            ' At the deepest zone, Total_Base is the summed Unit_Rst part alone, Total_Rt is the
            ' deepest zone's toe value, and Total_Ru adds them.
            If ZLID = d2_Z Then


                Total_Rs(0) = Sum_Rt_Rst(ZLID)
                Total_Skin(0) = Sum_Skin(ZLID)
                Total_Base(0) = Sum_Rt_Rst(ZLID) - Sum_Skin(ZLID)
                Total_Rt(0) = Toe_Rt(ZLID)
                Total_Ru(0) = Total_Rs(0) + Total_Rt(0)
                If Varies_Dead_Load > Total_Ru(0) Then Dead_Load_Warning = True

            End If

            If Pile_Design_Method = 1 And LoopID = nLoops Then

                ' Report columns accumulate from the zero row 0 in the same way as Sum_Skin and
                ' Sum_Rt_Rst.
                RsResults(ZLID).rs_Ass = RsResults(ZLID - 1).rs_Ass + Skin_Segment(ZLID)
                RsResults(ZLID).rst_Asst = RsResults(ZLID - 1).rst_Asst + Unit_Rst(ZLID)
                RsResults(ZLID).Total_Rs = RsResults(ZLID).rs_Ass + RsResults(ZLID).rst_Asst
                RsResults(ZLID).Cs = 0


            End If


        Next ZLID

        Pile_Tip_Level_Rt = 0
        ' Both averages multiply by 1000 and stay 0 when their divisor area is not positive.
        If sum_Area > 0 Then Pile_Tip_Level_Rt = Total_Rs(0) * 1000 / sum_Area

        Pile_Top_Area = cPile_Resistance.Get_Pile_At()

        Pile_Base_Area = 0
        If Pile_Top_Area > 0 Then Pile_Base_Area = Total_Rt(0) * 1000 / Pile_Top_Area

        ' Method 1 keeps the toe figures in RtResults on the final pass only; other methods store
        ' the unit toe value on the deepest zone's layer on every pass.
        If Pile_Design_Method = 1 Then

            If LoopID = nLoops Then

                RtResults(1).Depth = MeshInfo(d2_Z).Z
                RtResults(1).EffStress = RsResults(d2_Z).EffStress
                RtResults(1).Nt = RsResults(d2_Z).Nt
                RtResults(1).rt = Pile_Base_Area
                RtResults(1).At = Pile_Top_Area
                RtResults(1).Total_Rt = Total_Rt(0)

            End If

        Else

            LayerInfo(MeshInfo(d2_Z).ZLn).Converted_rt = Pile_Base_Area

        End If

        Cancel = frmProgress.Update_Progress(False)

        ReDim Total_Load_Transition(d2_Z)


        ' Load curve is the dead load plus skin gathered down to the zone; RuRs is the resistance
        ' left below it. For example, with Ru 1000 and Sum_Rt_Rst 300, RuRs is 700, and a load of
        ' 400 + 250 = 650 has not yet crossed it.
        For ZLID = 1 To d2_Z

            Total_Load_Transition(ZLID) = Varies_Dead_Load + Sum_Skin(ZLID)
            RuRs(ZLID) = Total_Ru(0) - Sum_Rt_Rst(ZLID)

        Next ZLID

        ' Neutral plane is solved only on passes before the last, so the final pass reuses it. If
        ' no zone crosses, Neutral_Plane keeps its value from an earlier call.
        If LoopID <> nLoops Then

            Cancel = frmProgress.Update_Progress(False)


            For ZLID = 1 To d2_Z

                If Total_Load_Transition(ZLID) >= RuRs(ZLID) Then


                    ReDim XY_Line1(2)
                    ReDim XY_Line2(2)
                    XY_Line1(1) = Total_Load_Transition(ZLID - 1)
                    XY_Line2(1) = MeshInfo(ZLID - 1).Z
                    XY_Line1(2) = Total_Load_Transition(ZLID)
                    XY_Line2(2) = MeshInfo(ZLID).Z
                    ReDim FXY_Line1(2)
                    ReDim FXY_Line2(2)
                    FXY_Line1(1) = RuRs(ZLID - 1)
                    FXY_Line2(1) = MeshInfo(ZLID - 1).Z
                    FXY_Line1(2) = RuRs(ZLID)
                    FXY_Line2(2) = MeshInfo(ZLID).Z

                    ' Intersects the load and remaining-resistance segments between zones ZLID-1
                    ' and ZLID; L1(2) is the crossing depth on the scaled axis.
                    L1 = cMath.zCalc_Lines_Intersect(XY_Line1, XY_Line2, FXY_Line1, FXY_Line2)

                    Neutral_Plane = ((L1(2) / 100000.0#))
                    ' Rounds to three decimals in metres; CInt rounds halves to even. The scaled
                    ' depth is then rebuilt from the rounded value.
                    Neutral_Plane = CInt(Neutral_Plane * 1000) / 1000
                    Neutral_Plane_Z = CInt(Neutral_Plane * 100000.0#)

                    Exit For


                End If

            Next ZLID

        End If


        ' A non-positive neutral plane falls back to the embedment depth, so later depth tests
        ' always have a positive target.
        If Neutral_Plane <= 0 Then
            Neutral_Plane = Pile_Embedment
            Neutral_Plane_Z = CInt(Neutral_Plane * 100000.0#)
        End If


        If LoopID = nLoops - 1 Then


            ' On the nLoops-1 pass the group depth follows the neutral plane unless base variable
            ' 883 for the group reads "User defined" or "Pile toe", which leave Pile_Group_Depth
            ' as already set.
            Select Case cVariables.Get_Base_Variable(883, PileGroupID, 0, 1)

                Case "User defined"

                    'do nothing


                Case "Pile toe"

                    'do nothing


                Case Else

                    Pile_Group_Depth = Neutral_Plane

            End Select

        End If

        Pile_Group_Depth_Z = CInt(Pile_Group_Depth * 100000.0#)


        Cancel = frmProgress.Update_Progress(False)


        If LoopID = nLoops - 1 Then

            ' Without a transition zone, both bounds collapse onto the neutral plane. With one,
            ' the upper bound sits Transition_Height_A above it, clamped at depth 0. The lower
            ' bound starts at the embedment depth and is refined below.
            If Include_Transition = False Then

                Transition_Zone_DepthA = Neutral_Plane
                Transition_Zone_DepthB = Neutral_Plane

            Else

                Transition_Zone_DepthA = Neutral_Plane - Transition_Height_A
                Transition_Zone_DepthB = Pile_Embedment
                Depth_Az = Transition_Zone_DepthA * 100000.0#

                If Depth_Az < 0 Then
                    Depth_Az = 0
                End If

                ' Unit_qn_A is the ay1 value interpolated at Depth_Az inside the first zone
                ' reaching that depth; if no zone reaches it, Unit_qn_A keeps its earlier value.
                For ZLID = 1 To d2_Z

                    If MeshInfo(ZLID).Z >= Depth_Az Then

                        ReDim XY_Line1(2)
                        ReDim XY_Line2(2)
                        XY_Line1(1) = ay1_Length(ZLID - 1)
                        XY_Line1(2) = MeshInfo(ZLID - 1).Z
                        XY_Line2(1) = ay1_Length(ZLID)
                        XY_Line2(2) = MeshInfo(ZLID).Z
                        Unit_qn_A = cMath.zCalc_Interpolate(XY_Line1, XY_Line2, Depth_Az)
                        Exit For

                    End If

                Next ZLID

                ' Intersects the straight line from (Unit_qn_A, Depth_Az) to (0, Neutral_Plane_Z)
                ' with each ay2 segment at or below the neutral plane. It accepts the first
                ' crossing that lies inside the segment's value and depth range as the lower
                ' transition bound.
                For ZLID = 1 To d2_Z

                    If MeshInfo(ZLID).Z >= Neutral_Plane_Z Then

                        ReDim XY_Line1(2)
                        ReDim XY_Line2(2)
                        XY_Line1(1) = Unit_qn_A
                        XY_Line2(1) = Depth_Az
                        XY_Line1(2) = 0
                        XY_Line2(2) = Neutral_Plane_Z
                        ReDim FXY_Line1(2)
                        ReDim FXY_Line2(2)
                        FXY_Line1(1) = ay2_Length(ZLID - 1)
                        FXY_Line2(1) = MeshInfo(ZLID - 1).Z
                        FXY_Line1(2) = ay2_Length(ZLID)
                        FXY_Line2(2) = MeshInfo(ZLID).Z
                        L1 = cMath.zCalc_Lines_Intersect(XY_Line1, XY_Line2, FXY_Line1, FXY_Line2)

                        If cMath.Check_If_Between(ay2_Length(ZLID - 1), ay2_Length(ZLID), L1(1)) Then
                            If cMath.Check_If_Between(MeshInfo(ZLID - 1).Z, MeshInfo(ZLID).Z, L1(2)) Then
                                Transition_Zone_DepthB = (L1(2) / 100000.0#)
                                Exit For

                            End If
                        End If

                    End If

                Next ZLID

                ' Keeps the lower bound no deeper than the pile.
                If Transition_Zone_DepthB > Pile_Embedment Then Transition_Zone_DepthB = Pile_Embedment

            End If

        End If

        If LoopID = nLoops Then


            If Include_Transition = False Then

                For ZLID = 1 To d2_Z

                    ' Without a transition, depths at or above the neutral plane take the negative
                    ' branch and deeper ones the positive branch.
                    If MeshInfo(ZLID).Z <= Neutral_Plane_Z Then

                        ay3_Length(ZLID) = ay1_Length(ZLID)

                    Else

                        ay3_Length(ZLID) = ay2_Length(ZLID)

                    End If

                Next ZLID

            Else


                ' Builds the straight transition line: Unit_qn_B is scaled depth per unit value,
                ' and the guards avoid dividing by zero. For example, Unit_qn_A = -20, Depth_Az
                ' 500000 and Neutral_Plane_Z 700000 give 10000, so Z = 600000 maps to -10. The
                ' zero multiple leaves Transition_Depth_Z equal to Neutral_Plane_Z.
                test_Z = Unit_qn_A * -1
                test_Depth = Neutral_Plane_Z - Depth_Az


                If test_Z = 0 Then test_Z = 0.00001
                Unit_qn_B = test_Depth / test_Z

                If Unit_qn_B = 0 Then Unit_qn_B = 0.00001

                Transition_Depth_Z = Neutral_Plane_Z - (0 * Unit_qn_B)
                Retain_DepthC = Transition_Zone_DepthB * 100000.0#

                For ZLID = 1 To d2_Z

                    If MeshInfo(ZLID).Z <= Depth_Az Then

                        ay3_Length(ZLID) = ay1_Length(ZLID)

                    ElseIf MeshInfo(ZLID).Z > Retain_DepthC Then

                        ay3_Length(ZLID) = ay2_Length(ZLID)

                    Else

                        ay3_Length(ZLID) = (MeshInfo(ZLID).Z - Transition_Depth_Z) / Unit_qn_B

                        ' The line is floored at ay1, so within the zone ay3 never drops below the
                        ' negative branch.
                        If ay3_Length(ZLID) < ay1_Length(ZLID) Then ay3_Length(ZLID) = ay1_Length(ZLID)

                    End If

                Next ZLID

            End If


        End If

        Cancel = frmProgress.Update_Progress(False)


        If LoopID = nLoops Then

            Total_H_Stress(1) = Varies_Dead_Load

            For ZLID = 1 To d2_Z


                ' Above the transition the load adds skin segments, and below it the load follows
                ' RuRs. Between them it integrates ay3 times Pile_As by trapezoids and divides by
                ' -1000, so negative ay3 raises the load. For example, -12 and -24 over 0.5 m add
                ' 0.009.
                If MeshInfo(ZLID).Z <= Transition_Zone_DepthA * 100000.0# Then

                    Unit_Load(ZLID) = Skin_Segment(ZLID)
                    csrs(ZLID) = csrs(ZLID - 1) + Unit_Load(ZLID)
                    Total_H_Stress(ZLID) = Varies_Dead_Load + csrs(ZLID)

                ElseIf MeshInfo(ZLID).Z > Transition_Zone_DepthB * 100000.0# Then

                    Total_H_Stress(ZLID) = RuRs(ZLID)
                    csrs(ZLID) = Total_H_Stress(ZLID) - Varies_Dead_Load
                    Unit_Load(ZLID) = csrs(ZLID) - csrs(ZLID - 1)

                Else

                    Depth_Diff_m = (MeshInfo(ZLID).Z - MeshInfo(ZLID - 1).Z) / 100000.0#

                    If Depth_Diff_m < 0 Then Depth_Diff_m = 0

                    Base_qn_A = ay3_Length(ZLID - 1) * Pile_As(ZLID - 1)
                    Next_qn_A = ay3_Length(ZLID) * Pile_As(ZLID)
                    Unit_Load(ZLID) = (Base_qn_A + Next_qn_A) / 2.0# * Depth_Diff_m / -1000

                    csrs(ZLID) = csrs(ZLID - 1) + Unit_Load(ZLID)
                    Total_H_Stress(ZLID) = Varies_Dead_Load + csrs(ZLID)

                End If

                ' Load is capped by the remaining resistance, and csrs and Unit_Load are
                ' recomputed so they stay consistent with the cap.
                If Total_H_Stress(ZLID) > RuRs(ZLID) Then

                    Total_H_Stress(ZLID) = RuRs(ZLID)
                    csrs(ZLID) = Total_H_Stress(ZLID) - Varies_Dead_Load
                    Unit_Load(ZLID) = csrs(ZLID) - csrs(ZLID - 1)
                End If


                ' Captured only when a mesh depth equals the scaled neutral plane exactly;
                ' otherwise Neutral_Line_Load stays 0.
                If MeshInfo(ZLID).Z = Neutral_Plane_Z Then Neutral_Line_Load = Total_H_Stress(ZLID) - Varies_Dead_Load

            Next ZLID

        End If

        Cancel = frmProgress.Update_Progress(False)


        If LoopID = nLoops Then

            ' A single record is reused for every write. Its period, method, result set and pile
            ' stay fixed, and each write only changes MeshZ, CalcID and Value.
            ReDim CalculationInfo(1)

            CalculationInfo(1).MeshT = Analysis_Period
            CalculationInfo(1).MethodID = M1
            CalculationInfo(1).XYID = tResultID
            CalculationInfo(1).GroupID = PileID


            For ZLID = 1 To d2_Z

                CalculationInfo(1).MeshZ = MeshInfo(ZLID).Z

                ' Zero values are skipped for every per-depth code except 306, which is always
                ' written.
                If Eff_Stress(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 301
                    CalculationInfo(1).Value = Eff_Stress(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If


                If ay1_Length(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 302
                    CalculationInfo(1).Value = ay1_Length(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If


                If ay2_Length(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 303
                    CalculationInfo(1).Value = ay2_Length(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If

                If csrs(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 305
                    CalculationInfo(1).Value = csrs(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If

                If Sum_Rt_Rst(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 307
                    CalculationInfo(1).Value = Sum_Rt_Rst(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If

                If ay3_Length(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 304
                    CalculationInfo(1).Value = ay3_Length(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If


                If Total_qs(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 309
                    CalculationInfo(1).Value = Total_qs(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If

                If Calced_Cs_Unit_Rst(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 310
                    CalculationInfo(1).Value = Calced_Cs_Unit_Rst(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If


                CalculationInfo(1).CalcID = 306
                CalculationInfo(1).Value = Total_H_Stress(ZLID)

                Call cUser_Results.Set_Data_To_tResults(1)

                If RuRs(ZLID) <> 0 Then
                    CalculationInfo(1).CalcID = 308
                    CalculationInfo(1).Value = RuRs(ZLID)

                    Call cUser_Results.Set_Data_To_tResults(1)

                End If

            Next ZLID

            ' Summary codes are written with MeshZ still holding the deepest zone's depth.
            CalculationInfo(1).CalcID = 412
            CalculationInfo(1).Value = Pile_Embedment
            Call cUser_Results.Set_Data_To_tResults(1)

            ' PileW reads the same base variable 807 as the dead load, and 808 adds the top load.
            PileW = CDbl(cVariables.Get_Base_Variable(807, PileID, 0, 1))
            PileT_Load = CDbl(cVariables.Get_Base_Variable(808, PileID, 0, 1))

            Tot_BaseU_Load = PileW + PileT_Load

            CalculationInfo(1).CalcID = 415
            CalculationInfo(1).Value = Tot_BaseU_Load
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 418
            CalculationInfo(1).Value = Neutral_Plane
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 419
            CalculationInfo(1).Value = Neutral_Line_Load
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 420
            CalculationInfo(1).Value = PileW + Neutral_Line_Load
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 421
            CalculationInfo(1).Value = Total_Skin(0)
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 422
            CalculationInfo(1).Value = Total_Base(0)
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 423
            CalculationInfo(1).Value = Total_Rs(0)
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 424
            CalculationInfo(1).Value = Total_Rt(0)
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 425
            CalculationInfo(1).Value = Total_Ru(0)
            Call cUser_Results.Set_Data_To_tResults(1)


            CalculationInfo(1).CalcID = 426
            CalculationInfo(1).Value = Pile_Tip_Level_Rt
            Call cUser_Results.Set_Data_To_tResults(1)

            CalculationInfo(1).CalcID = 427
            CalculationInfo(1).Value = Pile_Base_Area
            Call cUser_Results.Set_Data_To_tResults(1)

            ' A zero load is replaced by 0.0001 so the division is defined; for example, Ru 1500
            ' over 500 gives a factor of 3.
            If Tot_BaseU_Load = 0 Then Tot_BaseU_Load = 0.0001
            UserDefined_SF = Total_Ru(0) / Tot_BaseU_Load

            CalculationInfo(1).CalcID = 428
            CalculationInfo(1).Value = UserDefined_SF
            Call cUser_Results.Set_Data_To_tResults(1)

        End If

    End Sub

End Class
