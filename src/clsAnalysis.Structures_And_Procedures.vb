' Holds a bidirectional pile load-test simulation, helpers that build the group list and send
' load, excavation and pile-group shapes to the cMath integration routines, a stress calculation
' for one point under the integrated regions, and a switch of every layer to the Static method.
' The load-test routine reads its settings through cVariables, builds a load mesh, gets tip and
' shaft responses from the t-z and q-z curves, and writes the combined curves to cUser_Results.
' The integration functions call a cMath routine for the chosen shape, or reset IntgInfo when the
' shape is not recognised. zCalc_Shape_Stress reads IntgInfo, so an integration call has to come
' before it. Depths are held as integers scaled by 100000 so that they can be compared with
' MeshInfo Z values.
Partial Public Class clsAnalysis

#Region "Structures"
    ''' <summary>
    ''' Record for one data item. Integrate_Load_Excv reads the same field names, Type and GroupID,
    ''' from DataInfo entries.
    ''' </summary>
    Friend Structure strDataInfo
        Dim Count As Integer
        Dim GroupID As Integer
        Dim Type As Integer
        Dim Name As String
        Dim Text As String
        Dim Time As Double
    End Structure

    ''' <summary>
    ''' One mesh node as integer coordinates plus layer references. The same names are read from
    ''' MeshInfo below, where Z is a depth scaled by 100000 and ZLn indexes LayerInfo.
    ''' </summary>
    Friend Structure strMeshInfo
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim T As Integer
        Dim ZLn As Integer
        Dim ZLID As Integer
    End Structure

#End Region 'Structures

#Region "Variables"

#End Region 'Variables

#Region "Pile Analysis"

    ''' <summary>
    ''' Simulates a bidirectional test at one depth. The part of the pile below the test depth is
    ''' loaded against the toe q-z curve and the shaft t-z curves beneath it. The part above is
    ''' loaded against its shaft plus segment weights. The shorter of the two curves is padded to
    ''' the length of the longer, and each point is written under CalcIDs 340 to 350.
    ''' </summary>
    Private Sub c05_Load_Test_Simulation_O_Cell_OLD()
        ' Load test simulation (bidirectional)
        Dim Atop As Double
        Dim GoTo_Exit_Sub As Boolean
        Dim GoTo_Pore_Pressure As Boolean
        Dim i As Integer
        Dim k As Integer
        Dim Length_To_Load As Double
        Dim Max_Load As Double
        Dim Load_Test_Depth_Z As Double
        Dim Side_Slip() As Double
        Dim Side_Total() As Double
        Dim Skin_Friction() As Double
        Dim Tip_Length As Double
        Dim Tip_Resistance() As Double
        Dim Tip_Slip() As Double
        Dim Tip_Total() As Double
        Dim Tip_Movement() As Double
        Dim Toe() As Double
        Dim Toe_Length As Double
        Dim Total_Loads() As Double
        Dim Total_Movement() As Double
        Dim Top() As Double

        Dim Load_Test_Mesh() As Double
        Dim Shaft_Ru() As Double
        Dim Toe_Ru As Double

        Dim Load_Test_Points As Integer
        Dim Load_Test_Step As Integer
        Dim Unload_Step As Integer

        Dim Pile_Weight As Double
        Dim Segment_Weight() As Double
        Dim Axial_Load_Side() As Double
        Dim Pore_Uplift As Double
        Dim Pile_Density As Double
        Dim PoreID As Integer
        Dim Pore_Pressure As Double
        Dim Effective_Density As Double
        Dim Pile_Area As Double
        Dim Segment_Length As Double
        Dim Segment_Load As Double

        Dim Ln As Integer
        Dim Final_Load As Double
        Dim Tz_qz_Group As Integer
        Dim Tz_Group As Integer
        Dim Qz_Resistance As Double
        Dim Pile_Resistance As Double
        Dim Shaft_Load As Double
        Dim Shaft_Resistance As Double
        Dim ELoad As Double
        Dim Cumulative_Compression As Double
        Dim DZ As Double
        Dim CZ As Double

        Dim DepthID As Integer
        Dim Zb As Integer

        cAdmin.AppLog.Add("...Load_Test_Simulation_O_Cell()")

        Progress(1).Process = "Loading Test Simulation (Bidirectional)..."
        Cancel = frmProgress.Update_Progress

        Load_Test_Step = 0
        Unload_Step = 0

        ' A non-positive final load falls back to 25 and anything above 1000 is capped at 1000.
        ' The test depth is kept between 0 and Pile_Embedment.
        Final_Load = cVariables.Get_Base_Variable(162, 110)
        Load_Test_Depth_Z = cVariables.Get_Base_Variable(165, 110)
        If Final_Load <= 0# Then
            Final_Load = 25
        End If
        If Final_Load > 1000 Then
            Final_Load = 1000
        End If
        If Load_Test_Depth_Z <= 0# Then
            Load_Test_Depth_Z = 0
        End If
        If Load_Test_Depth_Z > Pile_Embedment Then
            Load_Test_Depth_Z = Pile_Embedment
        End If
        ' Scaled so that it can be compared exactly with MeshInfo Z. For example, 12.5 becomes
        ' 1250000.
        Load_Test_Depth_Z = Math.Round(Load_Test_Depth_Z * 100000)

        GoTo_Exit_Sub = False
        ' When this setting reads "Include", the shaft and toe ratios come from False_RuRs instead
        ' of RuRs.
        If cVariables.Get_Base_Variable(841, 110) = "Include" Then GoTo_Exit_Sub = True
        'Include Pore Pressure
        GoTo_Pore_Pressure = False
        If cVariables.Get_Base_Variable(166, 110) = "Include" Then GoTo_Pore_Pressure = True

        Cancel = frmProgress.Update_Progress

        ' Zb is the deepest mesh index of the first pile. Each shaft ratio is the drop in the
        ' cumulative ratio between two neighbouring nodes, and the toe keeps what remains at Zb.
        ' For example, a ratio of 0.8 at k-1 and 0.6 at k gives Shaft_Ru(k) = 0.2. Shaft_Ru(1)
        ' stays 0.
        Zb = PileList(1).DepthID
        ReDim Shaft_Ru(Zb)
        Toe_Ru = 0
        If GoTo_Exit_Sub Then
            For k = 2 To Zb
                Shaft_Ru(k) = False_RuRs(k - 1) - False_RuRs(k)
            Next k
            Toe_Ru = False_RuRs(Zb)
        Else
            For k = 2 To Zb
                Shaft_Ru(k) = RuRs(k - 1) - RuRs(k)
            Next k
            Toe_Ru = RuRs(Zb)
        End If

        Cancel = frmProgress.Update_Progress

        'Find Load Test Depth
        DepthID = Zb
        ' Searches upward from the toe for a node whose Z equals the scaled depth exactly. With no
        ' exact match, DepthID stays at Zb and the test point falls at the toe.
        For k = Zb To 1 Step -1
            If MeshInfo(k).Z = Load_Test_Depth_Z Then
                DepthID = k
                Exit For
            End If
        Next k

        Cancel = frmProgress.Update_Progress

        'Pile weight, buoyant below the water
        Pile_Weight = 0
        ReDim Segment_Weight(DepthID)
        Pore_Uplift = 0
        ' Weights and uplift are computed only when pore pressure is included. Otherwise
        ' Pile_Weight, every Segment_Weight and Pore_Uplift stay zero, so the upper stage adds no
        ' weight.
        If GoTo_Pore_Pressure Then
            PoreID = 2
            ' Analysis_Period 0 reads the pore pressures stored under PoreT(1). Any other period
            ' reads those under PoreT(2).
            If Analysis_Period = 0 Then
                PoreID = 1
            End If
            Pile_Density = cVariables.Get_Base_Variable(811, PileID)
            For k = 2 To DepthID
                Effective_Density = 0
                Pore_Pressure = cUser_Results.Get_Pore_From_tResults(PoreT(PoreID), MeshInfo(k).Z)
                ' A segment with no positive pore pressure takes the full density. A segment with
                ' positive pore pressure is buoyant and takes density minus Water_Density.
                If Pore_Pressure <= 0# Then
                    Effective_Density = Pile_Density
                Else
                    Effective_Density = Pile_Density - Water_Density
                End If
                Pile_Area = cPile_Resistance.Get_Pile_Asx(k)
                ' Z values are scaled by 100000, so nodes at 0 and 100000 give a length of 1. For
                ' example, with density 2400, Gravity 9.81, area 0.1 and length 1, the load is
                ' 2354.4 / 1000 = 2.3544.
                Segment_Length = (MeshInfo(k).Z - MeshInfo(k - 1).Z) / 100000
                Segment_Load = Effective_Density * Gravity * Pile_Area * Segment_Length
                Segment_Load /= 1000
                Pile_Weight += Segment_Load
                Segment_Weight(k) = Segment_Load
                ' Uplift comes only from the pore pressure at the test-depth node, acting on that
                ' node's area.
                If k = DepthID AndAlso Pore_Pressure > 0# Then
                    Pore_Uplift = Pore_Pressure * Pile_Area / 1000
                End If
            Next k
        End If

        Cancel = frmProgress.Update_Progress

        'Find Load_Test_Points
        Length_To_Load = 1000
        Atop = 1
        Load_Test_Points = CInt(Length_To_Load / Atop) + 15
        ReDim Load_Test_Mesh(Load_Test_Points)
        Load_Test_Mesh(1) = 0
        For i = 2 To 4
            Load_Test_Mesh(i) = Load_Test_Mesh(i - 1) + Atop / 45
        Next i
        For i = 5 To 6
            Load_Test_Mesh(i) = Load_Test_Mesh(i - 1) + Atop / 15
        Next i
        For i = 7 To 9
            Load_Test_Mesh(i) = Load_Test_Mesh(i - 1) + Atop / 5
        Next i
        Load_Test_Mesh(10) = Atop
        i = 11
        Do
            Load_Test_Mesh(i) = Load_Test_Mesh(i - 1) + Atop
            ' Exit Do comes before the increment, so Load_Test_Points ends as the index of the
            ' first value that reaches 1000.
            If Load_Test_Mesh(i) >= Length_To_Load Then Exit Do
            If Load_Test_Mesh(i) >= 30 Then Atop = 2
            If Load_Test_Mesh(i) >= 40 Then Atop = 2.5
            If Load_Test_Mesh(i) >= 50 Then Atop = 5
            If Load_Test_Mesh(i) >= 70 Then Atop = 10
            If Load_Test_Mesh(i) >= 100 Then Atop = 25
            If Load_Test_Mesh(i) >= 200 Then Atop = 50
            If Load_Test_Mesh(i) >= 300 Then Atop = 100
            If Load_Test_Mesh(i) >= 500 Then Atop = 250
            i += 1
            Load_Test_Points = i
        Loop
        ' Cuts the mesh at the first value that reaches Final_Load and replaces that value with
        ' Final_Load itself. For example, 27.5 cuts at index 28, where 28 becomes 27.5. Final_Load
        ' is capped at 1000, so a cut is always found.
        For i = 1 To Load_Test_Points
            If Load_Test_Mesh(i) < Final_Load Then GoTo L17
            If Load_Test_Mesh(i) >= Final_Load Then
                Load_Test_Mesh(i) = Final_Load
                Load_Test_Points = i
                Exit For
            End If
L17:
        Next i

        Cancel = frmProgress.Update_Progress

        ReDim Tip_Resistance(Load_Test_Points)
        ReDim Total_Loads(Load_Test_Points)
        ' The toe uses the q-z group of the layer at the deepest node.
        Ln = MeshInfo(Zb).ZLn
        Tz_qz_Group = LayerInfo(Ln).qzGroup

        Tip_Resistance(1) = 0
        ' Every value left after the cut is at or below Final_Load, so Load_Test_Step ends equal
        ' to Load_Test_Points. Each value goes through the toe q-z curve, and the result is scaled
        ' by the toe ratio.
        For i = 1 To Load_Test_Points
            If Load_Test_Mesh(i) <= Final_Load Then
                Load_Test_Step = i
                Total_Loads(i) = Load_Test_Mesh(i)
                Qz_Resistance = cFunction_Action.Calc_tz_qz_Resistance(Tz_qz_Group, Total_Loads(i))
                Tip_Resistance(i) = Qz_Resistance * Toe_Ru
            Else
                Exit For
            End If
        Next i

        Cancel = frmProgress.Update_Progress

        'Tip_Slip and Tip_Total
        ReDim Tip_Slip(Load_Test_Points)
        ReDim Tip_Total(Load_Test_Points)
        ReDim Side_Slip(Load_Test_Points)
        ReDim Side_Total(Load_Test_Points)
        Tip_Slip(1) = 0
        Tip_Total(1) = 0
        Side_Slip(1) = 0
        Side_Total(1) = 0
        Max_Load = 0
        ' Lower stage. It starts at the toe with tip resistance less uplift, then walks up from Zb
        ' to just below DepthID. At each node it adds that node's t-z shaft load at the current
        ' movement and adds the segment's compression, CZ, to the movement used at the next node
        ' up.
        For i = 2 To Load_Test_Step
            Shaft_Load = 0
            Tip_Length = Total_Loads(i)
            ' Floored at zero so that uplift can never turn the starting load negative.
            Pile_Resistance = Tip_Resistance(i) - Pore_Uplift
            If Pile_Resistance < 0 Then Pile_Resistance = 0
            For k = Zb To DepthID + 1 Step -1
                Ln = MeshInfo(k).ZLn
                Tz_Group = LayerInfo(Ln).tzGroup
                ELoad = cFunction_Action.Calc_tz_qz_Resistance(Tz_Group, Tip_Length)
                Shaft_Load = Shaft_Ru(k) * ELoad
                Pile_Resistance = Pile_Resistance + Shaft_Load
                Cumulative_Compression = cPile_Resistance.Calc_Pile_Compression(k, Pile_Resistance)
                DZ = MeshInfo(k).Z - MeshInfo(k - 1).Z
                CZ = Cumulative_Compression * DZ / 100
                Tip_Length = Tip_Length + CZ
            Next k
            ' Side_Slip is the load at the top of the lower part, and Tip_Slip is the share of it
            ' carried by the shaft. Side_Total is the movement there, and Tip_Total is the growth
            ' from compression. Max_Load keeps the largest load for the upper stage to stop at.
            Side_Slip(i) = Pile_Resistance
            Tip_Slip(i) = Pile_Resistance - Tip_Resistance(i)
            Side_Total(i) = Tip_Length
            Tip_Total(i) = Tip_Length - Total_Loads(i)
            'max pile load
            If Max_Load < Pile_Resistance Then Max_Load = Pile_Resistance
        Next i

        Cancel = frmProgress.Update_Progress

        ReDim Top(Load_Test_Points)
        ReDim Skin_Friction(Load_Test_Points)
        ReDim Toe(Load_Test_Points)
        ReDim Total_Movement(Load_Test_Points)
        ReDim Tip_Movement(Load_Test_Points)
        ReDim Axial_Load_Side(Load_Test_Points)

        'unloading stage
        Skin_Friction(1) = 0
        Toe(1) = 0
        Total_Movement(1) = 0
        Tip_Movement(1) = 0
        Axial_Load_Side(1) = Pile_Weight
        ' Upper stage. It walks down from node 2 to DepthID, starting from the mesh value as
        ' movement and adding shaft load plus segment weight at each node. Top(1) stays 0.
        For i = 2 To Load_Test_Points
            Unload_Step = i
            Top(i) = Load_Test_Mesh(i)
            Shaft_Load = 0
            Toe_Length = Top(i)
            Shaft_Resistance = 0
            For k = 2 To DepthID
                Ln = MeshInfo(k).ZLn
                DZ = MeshInfo(k).Z - MeshInfo(k - 1).Z
                Tz_Group = LayerInfo(Ln).tzGroup
                ELoad = cFunction_Action.Calc_tz_qz_Resistance(Tz_Group, Toe_Length)
                Shaft_Load = Shaft_Ru(k) * ELoad
                Shaft_Resistance = Shaft_Resistance + Shaft_Load + Segment_Weight(k)
                Cumulative_Compression = cPile_Resistance.Calc_Pile_Compression(k, Shaft_Resistance)
                CZ = Cumulative_Compression * DZ / 100
                Toe_Length = Toe_Length + CZ
            Next k

            Total_Movement(i) = Shaft_Resistance
            ' Axial_Load_Side holds the same Pile_Weight at every step.
            Axial_Load_Side(i) = Pile_Weight
            Skin_Friction(i) = Shaft_Resistance
            Tip_Movement(i) = Toe_Length
            Toe(i) = Toe_Length - Top(i)

            ' Stops once the upper part carries at least the largest lower load. If the resistance
            ' stops changing, it also stops and steps back to the last changing point.
            If Total_Movement(i) >= Max_Load Then Exit For
            If Total_Movement(i) = Total_Movement(i - 1) Then
                Unload_Step = i - 1
                Exit For
            End If
        Next i

        Cancel = frmProgress.Update_Progress

        'combined load+unload curves
        If Unload_Step >= Load_Test_Step Then
            Load_Test_Points = Unload_Step
            For i = Load_Test_Step + 1 To Unload_Step
                Side_Slip(i) = Side_Slip(Load_Test_Step)
                Side_Total(i) = Side_Total(Load_Test_Step)
                Tip_Total(i) = Tip_Total(Load_Test_Step)
                Total_Loads(i) = Total_Loads(Load_Test_Step)
                Tip_Resistance(i) = Tip_Resistance(Load_Test_Step)
            Next i
        Else
            Load_Test_Points = Load_Test_Step
            For i = Unload_Step + 1 To Load_Test_Step
                Total_Movement(i) = Total_Movement(Unload_Step)
                Tip_Movement(i) = Tip_Movement(Unload_Step)
                Axial_Load_Side(i) = Axial_Load_Side(Unload_Step)
                Toe(i) = Toe(Unload_Step)
                Top(i) = Top(Unload_Step)
            Next i
        End If

        Cancel = frmProgress.Update_Progress

        Cancel = frmProgress.Update_Progress

        ' A single CalculationInfo slot is reused. Only CalcID and Value change between the eleven
        ' writes made for each point.
        ReDim CalculationInfo(1)
        CalculationInfo(1).MethodID = M1
        CalculationInfo(1).MeshT = Analysis_Period
        CalculationInfo(1).XYID = 1
        CalculationInfo(1).GroupID = PileID
        CalculationInfo(1).MeshZ = 0
        Load_Test_Step = 0
        Unload_Step = 0
        For i = 1 To Load_Test_Points
            CalculationInfo(1).CalcID = 340
            CalculationInfo(1).Value = i
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 341
            CalculationInfo(1).Value = Total_Movement(i)
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 342
            CalculationInfo(1).Value = Tip_Movement(i)
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 343
            CalculationInfo(1).Value = Axial_Load_Side(i)
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 344
            CalculationInfo(1).Value = Toe(i)
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 345
            CalculationInfo(1).Value = Top(i)
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 346
            CalculationInfo(1).Value = Side_Slip(i)
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 347
            ' Side_Total, Tip_Total and Total_Loads are stored with their sign flipped.
            CalculationInfo(1).Value = Side_Total(i) * -1
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 348
            CalculationInfo(1).Value = Tip_Total(i) * -1
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 349
            CalculationInfo(1).Value = Total_Loads(i) * -1
            cUser_Results.Set_Data_To_tResults(1)
            CalculationInfo(1).CalcID = 350
            CalculationInfo(1).Value = Tip_Resistance(i)
            cUser_Results.Set_Data_To_tResults(1)
        Next i
    End Sub

#End Region 'Pile Analysis

#Region "Procedures and Function"
    ''' <summary>
    ''' Text "All Layers" starts a new list. ReDim without Preserve clears GroupList, including the
    ''' nLayer total in entry 0, and resizes it to TreeInfo(0).Count. Every call appends at the next
    ''' index. Entry 0 carries the count and a running nLayer sum, so "All Layers" has to come first
    ''' to set up the array.
    ''' </summary>
    Private Sub Update_GroupInfo_Array(ByVal Text As String, ByVal GroupID As Integer, ByVal CalcID As Integer, ByVal Period As Integer, ByVal nLayer As Integer)
        If Text = "All Layers" Then
            ReDim GroupList(TreeInfo(0).Count)
            GroupInfo_Count = 0
        End If
        GroupInfo_Count += 1
        GroupList(GroupInfo_Count).Text = Text
        GroupList(GroupInfo_Count).GroupID = GroupID
        GroupList(GroupInfo_Count).CalcID = CalcID
        GroupList(GroupInfo_Count).Period = Period
        GroupList(0).nLayer += nLayer
        GroupList(0).Count = GroupInfo_Count

    End Sub

    ''' <summary>
    ''' Reads the group's shape. Rectangle and four-vertex Polygon go to cMath, and any other shape
    ''' resets IntgInfo to an empty 2 by 5 array. The shape text is returned whichever branch runs.
    ''' </summary>
    Private Function Integrate_Pile_Group(ByVal GroupID As Integer, ByVal Full_Intg As Boolean, ByVal DepthZ As Double) As String

        Dim Shape As String
        Dim zIntegrate As Double

        Shape = ""
        Integrate_Pile_Group = Shape
        Dim Var_ID As Integer
        Dim Var_Text As String

        Var_ID = 884
        Var_Text = cVariables.Get_Base_Variable(876, GroupID)

        Dim dZ As Integer
        ' Implicit conversion to Integer rounds the scaled depth. A DepthZ beyond about 21474 does
        ' not fit in an Integer and raises an OverflowException.
        dZ = DepthZ * 100000

        Dim Shape_Text As String
        Shape_Text = ""
        Shape = cVariables.Get_Base_Variable(Var_ID, GroupID)

        Select Case Shape
            Case "Rectangle"
                zIntegrate = cMath.Integrate_Rectangle(GroupID, dZ, Shape_Text, Full_Intg)
            Case "Polygon"
                zIntegrate = cMath.Integrate_Polygon(GroupID, dZ, Shape_Text, Full_Intg, 4)
            Case Else
                ReDim IntgInfo(1, 4)
        End Select

        Integrate_Pile_Group = Shape

    End Function

    ''' <summary>
    ''' A data item of Type 3 uses one set of variables and Type 4 uses another. Any other type
    ''' skips integration, leaves Shape empty, and returns an empty string.
    ''' </summary>
    Private Function Integrate_Load_Excv(ByVal GroupID As Integer, ByVal DataInfoID As Integer, ByVal Full_Intg As Boolean, Optional ByVal Period As Integer = 0) As String
        Dim Data_Correct As Boolean

        Dim Shape As String
        Dim Shape_Depth As Double
        Dim Var_ID As Integer
        Dim Var_Text As String
        Dim X_Intg As Double

        Dim dZ As Integer
        Dim ZIntegrate As String
        Dim Soil_Result_Layer As Double
        Dim Soil_Press_Layer As Double
        Dim Soil_Stress_Water As Double
        Dim Z1 As Integer
        Dim Z As Integer

        Shape = ""
        Integrate_Load_Excv = Shape

        Var_ID = 0
        Data_Correct = True
        Var_Text = ""

        Select Case DataInfo(DataInfoID).Type
            Case 3
                Var_ID = 606
                dZ = cVariables.Get_Base_Variable(622, GroupID) * 100000
                Var_Text = cVariables.Get_Base_Variable(601, GroupID)
            Case 4
                Var_ID = 607
                dZ = cVariables.Get_Base_Variable(623, GroupID) * 100000
                Var_Text = cVariables.Get_Base_Variable(602, GroupID)
            Case Else
                Data_Correct = False
        End Select

        ZIntegrate = ""
        ' Select Case True runs the first Case whose condition holds. Here only Type 3 items with
        ' full integration compute an effective-stress value.
        Select Case True
            Case Data_Correct And Var_ID = 606
                If Full_Intg Then
                    Z1 = Period
                    For Z = 1 To MeshInfo(0).Z
                        ' At the node whose Z matches dZ, the pore pressure for Period is capped
                        ' at the hydrostatic pressure from the surface. It is taken from
                        ' Soil_Stress, floored at zero and negated. For example, soil stress 150,
                        ' pore pressure 60 and a cap of 50 give 150 - 50 = 100, stored as -100.
                        If MeshInfo(Z).Z = dZ Then
                            X_Intg = cUser_Results.Get_Pore_From_tResults(PoreT(Z1), MeshInfo(Z).Z)
                            Soil_Stress_Water = MeshInfo(Z).Z * (Water_Density) * Gravity / 100000
                            If X_Intg > Soil_Stress_Water Then X_Intg = Soil_Stress_Water 'limit the pore pressure to the water above
                            Soil_Press_Layer = Soil_Stress(Z)
                            Soil_Result_Layer = Soil_Press_Layer - X_Intg
                            If Soil_Result_Layer < 0 Then Soil_Result_Layer = 0
                            Soil_Result_Layer = Soil_Result_Layer * -1
                            ' ZIntegrate is a String, so the Double is converted to text here
                            ' before being passed to cMath. If no node matches, it stays empty.
                            ZIntegrate = Soil_Result_Layer
                            Exit For
                        End If
                    Next Z 'MeshInfo(0).Z
                End If
        End Select

        If Data_Correct Then
            ' From here GroupID is the data item's group rather than the argument. dZ above was
            ' read using the argument.
            GroupID = DataInfo(DataInfoID).GroupID
            Shape = cVariables.Get_Base_Variable(Var_ID, GroupID)

            Select Case Shape
                ' Point, Line and both Embankment shapes do not receive ZIntegrate. Triangle is
                ' sent to the polygon routine with 3 vertices and Polygon with 4.
                Case "Point"
                    Shape_Depth = cMath.Integrate_Point(GroupID, dZ, Full_Intg)
                Case "Line"
                    Shape_Depth = cMath.Integrate_Line(GroupID, dZ, Full_Intg)
                Case "Rectangle"
                    Shape_Depth = cMath.Integrate_Rectangle(GroupID, dZ, ZIntegrate, Full_Intg)
                Case "Triangle"
                    Shape_Depth = cMath.Integrate_Polygon(GroupID, dZ, ZIntegrate, Full_Intg, 3)
                Case "Circle"
                    Shape_Depth = cMath.Integrate_Circle(GroupID, dZ, ZIntegrate, Full_Intg)
                Case "Polygon"
                    Shape_Depth = cMath.Integrate_Polygon(GroupID, dZ, ZIntegrate, Full_Intg, 4)
                Case "Embankment - Symmetrical"
                    Shape_Depth = cMath.Integrate_Embankment_Full(GroupID, dZ, Full_Intg)
                Case "Embankment - Half"
                    Shape_Depth = cMath.Integrate_Embankment_Half(GroupID, dZ, Full_Intg)
                Case "Entire Site"
                    cMath.Integrate_Entire_Site(GroupID, dZ, ZIntegrate, Full_Intg)
                Case Else
                    ReDim IntgInfo(1, 4)
            End Select
        End If

        Integrate_Load_Excv = Shape
    End Function

    ''' <summary>
    ''' Returns stresses in slots 1 to 3 in the order Boussinesq, Westergaard, 2:1, and leaves slot
    ''' 0 at zero. Footprint comes back true when the point lies inside a loaded region. A positive
    ''' iz turns on above-layer mode.
    ''' </summary>
    Private Function zCalc_Shape_Stress(ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer, ByRef Footprint As Boolean, Optional ByVal iz As Integer = 0) As Double()
        Dim ay As Integer
        Dim ax As Integer
        Dim Dx As Integer
        Dim Dy As Integer
        Dim Above_Layer_Direction As Boolean
        Dim DepthZ As Integer
        Dim K As Integer
        Dim Spacing As Integer
        Dim InfluPt() As Integer
        Dim Stress_Shape As Double
        Dim Stress_Shape_B As Double
        Dim Stress_Shape_O As Double
        Dim Stress_Shape_2to1 As Double
        Dim Stress_O(3) As Double
        Dim Factor_B As Double
        Dim Factor_O As Double
        Dim Influence_Factor_B As Double
        Dim Influence_Factor_O As Double
        Dim Influence_Factor_2to1 As Double
        Dim Stress_Shape_All_Vehicles As Boolean

        zCalc_Shape_Stress = Stress_O

        Footprint = False

        ' DepthZ is positive below the level in IntgInfo(1,0).Z. Outside above-layer mode, a point
        ' above that level returns all zeros.
        DepthZ = (Z - IntgInfo(1, 0).Z)
        Above_Layer_Direction = False
        Stress_Shape_All_Vehicles = True
        If iz > 0 Then Above_Layer_Direction = True    'calculations for Above_Layer_Direction
        If DepthZ > 0 Then Stress_Shape_All_Vehicles = False
        'not calculating for above base
        If Not Above_Layer_Direction And DepthZ < 0 Then Exit Function
        ' Integer division drops the remainder, so a depth difference under 100 becomes 0 and
        ' falls into the surface case.
        DepthZ = DepthZ \ 100

        If IntgInfo(0, 0).nInt > 0 Then
            'An integration region has been defined with IntgInfo(0...nInt, X, Y)
            For Spacing = 1 To IntgInfo(0, 0).nInt
                If IntgInfo(Spacing, 0).Qo = 0 Then GoTo next_region_point
                'determine which quadrant of the region X, Y is in
                If X < IntgInfo(Spacing, 1).X Then ax = -1 Else If X > IntgInfo(Spacing, 4).X Then ax = 1 Else ax = 0

                If Y < IntgInfo(Spacing, 1).Y Then ay = -1 Else If Y > IntgInfo(Spacing, 2).Y Then ay = 1 Else ay = 0

                ' Sign for each corner in the corner superposition. Inside the region all four
                ' corners add. Outside it, two corners are subtracted, chosen by the quadrant.
                ReDim InfluPt(4)
                InfluPt(0) = 1
                InfluPt(1) = 1
                InfluPt(2) = 1
                InfluPt(3) = 1
                InfluPt(4) = 1

                Select Case ax
                    Case -1
                        Select Case ay
                            Case -1
                                InfluPt(2) = -1
                                InfluPt(4) = -1
                            Case 0
                                InfluPt(1) = -1
                                InfluPt(2) = -1
                            Case 1
                                InfluPt(1) = -1
                                InfluPt(3) = -1
                        End Select
                    Case 0
                        Select Case ay
                            Case -1
                                InfluPt(1) = -1
                                InfluPt(4) = -1
                            Case 0
                                'this is directly under the point
                            Case 1
                                InfluPt(2) = -1
                                InfluPt(3) = -1
                        End Select
                    Case 1
                        Select Case ay
                            Case -1
                                InfluPt(1) = -1
                                InfluPt(3) = -1
                            Case 0
                                InfluPt(3) = -1
                                InfluPt(4) = -1
                            Case 1
                                InfluPt(2) = -1
                                InfluPt(4) = -1
                        End Select
                End Select
                ' Footprint is never reset in the loop, so once one region contains the point,
                ' later regions also take the footprint branch.
                If ax = 0 And ay = 0 Then Footprint = True

                ' The region load is copied into corner 1, which serves as the working load below.
                IntgInfo(Spacing, 1).Qo = IntgInfo(Spacing, 0).Qo

                ' In above-layer mode with the point at or above the base, the working load is
                ' zeroed. DepthZ becomes 0 inside the footprint, or half the point's Z divided by
                ' 100 outside it. That DepthZ carries over to later regions.
                If Above_Layer_Direction Then
                    If Footprint Then
                        If Stress_Shape_All_Vehicles Then IntgInfo(Spacing, 1).Qo = 0 : DepthZ = 0
                    Else
                        If Stress_Shape_All_Vehicles Then IntgInfo(Spacing, 1).Qo = 0 : DepthZ = Z \ 2 \ 100
                    End If
                End If

                If DepthZ > 0 Then
                    Influence_Factor_B = 0
                    Influence_Factor_O = 0

                    If Include_Boussinesq Or Include_Westergaard Then

                        ' For each corner, the factor from cMath at the offset to that corner is
                        ' added with its sign from InfluPt.
                        For K = 1 To 4
                            Dx = Math.Abs(X - IntgInfo(Spacing, K).X)
                            Dy = Math.Abs(Y - IntgInfo(Spacing, K).Y)

                            'influence factors for each loaded point as surface loads
                            cMath.zCalc_Influence_Factor_BW(Method_Analysis, Dx, Dy, DepthZ, Factor_B, Factor_O)
                            Influence_Factor_B += Factor_B * InfluPt(K)
                            Influence_Factor_O += Factor_O * InfluPt(K)
                        Next
                    End If

                    'convert to stress
                    Stress_Shape_B = Stress_Shape_B + IntgInfo(Spacing, 1).Qo * Influence_Factor_B
                    Stress_Shape_O = Stress_Shape_O + IntgInfo(Spacing, 1).Qo * Influence_Factor_O

                    Influence_Factor_2to1 = 0
                    ' The 2:1 stress is computed only for the first region, from the load in
                    ' IntgInfo(0,0), and replaces any earlier value rather than adding to it.
                    If Include_2to1 And Spacing = 1 Then
                        cMath.zCalc_Influence_Factor_2To1(0, X, Y, DepthZ, Influence_Factor_2to1)
                        Stress_Shape_2to1 = IntgInfo(0, 0).Qo * Influence_Factor_2to1
                    End If

                ElseIf DepthZ = 0 Then
                    'if the point is in the footprint then the answer is the load
                    If Footprint Then
                        ' At the surface inside the footprint, each included method's stress is
                        ' the load itself, and no later region is examined.
                        If Include_Boussinesq Then Stress_Shape_B = IntgInfo(Spacing, 1).Qo
                        If Include_Westergaard Then Stress_Shape_O = IntgInfo(Spacing, 1).Qo
                        If Include_2to1 Then Stress_Shape_2to1 = IntgInfo(Spacing, 1).Qo
                        Exit For
                    End If
                End If
next_region_point:
            Next
        Else
            ' With no regions defined, the load in IntgInfo(1,0) is applied directly and counts as
            ' footprint whenever it is non-zero.
            Stress_Shape = IntgInfo(1, 0).Qo
            If Stress_Shape <> 0 Then
                Footprint = True
                If Above_Layer_Direction Then
                    If Stress_Shape_All_Vehicles Then Stress_Shape = 0
                End If
                If Include_Boussinesq Then Stress_Shape_B = Stress_Shape
                If Include_Westergaard Then Stress_Shape_O = Stress_Shape
                If Include_2to1 Then Stress_Shape_2to1 = Stress_Shape
            End If
        End If

        Stress_O(1) = Stress_Shape_B
        Stress_O(2) = Stress_Shape_O
        Stress_O(3) = Stress_Shape_2to1
        Return Stress_O

    End Function

#End Region 'Procedures and Function

#Region "Updated 060109"

    ''' <summary>
    ''' Unavailable when Pile_Design_Method is 1. Otherwise, after the user confirms, it sets the
    ''' method to "Static". For every layer it writes the converted beta and converted rt values,
    ''' then refreshes the forms, the status bar and the menu.
    ''' </summary>
    Friend Sub Convert_To_Static_Method()
        Dim lTemp As MsgBoxResult
        Dim sTemp As String
        sTemp = ""
        If Pile_Design_Method = 1 Then
            sTemp = "Feature not applicable."
            MsgBox(sTemp, vbExclamation, "Convert to Static method")
            Exit Sub
        End If

        'otherwise continue
        sTemp = ""
        sTemp += "Are you sure?  "
        sTemp += "If you elect to proceed, Unipile will automatically switch to the Static method and overwrite "
        sTemp += "all existing Beta and unit toe resistance with equivalent values."
        lTemp = MsgBox(sTemp, MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "Convert to Static method")
        If lTemp = MsgBoxResult.Cancel Then Exit Sub

        'Update variables all layers
        cVariables.Set_Base_Variable("Static", 133, 110)
        Dim Layer_Counter As Integer
        Dim Beta_Static As Double
        Dim Beta_Dense_Gravel As Double
        Dim Ln As Integer
        Dim Unit_Static As Double

        ' Each layer's GroupID is the key used for its variables. The converted values come
        ' already prepared in LayerInfo.
        For Layer_Counter = 1 To LayerInfo(0).Count
            Ln = LayerInfo(Layer_Counter).GroupID
            Beta_Static = LayerInfo(Layer_Counter).Converted_Beta
            Beta_Dense_Gravel = 0#
            cVariables.Set_Base_Variable(Beta_Static, 228, Ln)
            cVariables.Set_Base_Variable(Beta_Static, 229, Ln)
            cVariables.Set_Base_Variable(Beta_Dense_Gravel, 230, Ln)
            cVariables.Set_Base_Variable(Beta_Dense_Gravel, 230, Ln)
            Unit_Static = LayerInfo(Layer_Counter).Converted_rt
            cVariables.Set_Base_Variable("Use unit resistance, rt", 232, Ln)
            cVariables.Set_Base_Variable(Unit_Static, 235, Ln)
            cVariables.Set_Base_Variable(Unit_Static, 236, Ln)
        Next Layer_Counter

        cForm_Action.Refresh_Forms("Convert_To_Static")
        cStatusbar.Set_Statusbar_Label(3, "Method: Static")
        cMainMenu.Modify_Menu_Item(54)

        ' Only the inputs are changed here, so the message asks the user to run a new analysis.
        sTemp = "Done!  Please review all soil parameters accordingly.  "
        sTemp += "A new analysis must be performed."
        MsgBox(sTemp, vbExclamation, "Convert to Static method")

    End Sub

#End Region 'Updated 060109

End Class 'clsAnalysis
