' Builds the shared calculation mesh of depths, times and one plan point, then fills it with
' per-depth soil, pore-pressure and excavation stress results that are written out through
' cUser_Results. The mesh builder gathers candidate depths, times and coordinates into temporary
' lists, then sorts and de-duplicates them into MeshInfo and the Coord_X/Y/Z/T arrays, with each
' count held at index 0. Depths are stored as integers equal to depth × 100000, so one unit is a
' 0.00001 step and nodes can sit one unit either side of a boundary. The later routines all read
' MeshInfo(0).Z and MeshInfo(0).T, so they depend on the mesh being built first. The excavation
' routines also need the XYCoord values cached by the coordinates-table routine, and the
' pore-pressure routine leaves the water-table group IDs in PoreT.
Option Strict Off
Option Explicit On

Partial Public Class clsAnalysis

    ''' <summary>
    ''' Turns the pile group's total load (variable 880) into a load per unit area in variable 632,
    ''' with the shape taken from variable 884. For "Rectangle" the area is width × length. For
    ''' "Polygon" it comes from four vertices. Any other shape value writes nothing.
    ''' </summary>
    Private Sub a7_Convert_Pile_Group_To_Load()

        Cancel = frmProgress.Update_Progress(False)

        Dim Total_Load As Double
        Total_Load = cVariables.Get_Base_Variable(880, PileGroupID, 0, 1)

        Dim PileType As String
        PileType = cVariables.Get_Base_Variable(884, PileGroupID, 0, 1)

        Dim Length As Double
        Dim Width As Double
        Dim Area As Double

        Select Case PileType

            Case "Rectangle"

                Width = cVariables.Get_Base_Variable(624, PileGroupID, 0, 1)
                Length = cVariables.Get_Base_Variable(627, PileGroupID, 0, 1)

                Area = Width * Length
                ' Clamping to 0.01 keeps the division finite; a zero-size rectangle carrying 50
                ' therefore yields 5000 rather than an error.
                If Area <= 0.0 Then Area = 0.01

                Dim Load As Double
                Load = Total_Load / Area

                cVariables.Set_Base_Variable(Load, 632, PileGroupID, 1, 1)

            Case "Polygon"

                Dim xx(4) As Integer
                Dim yy(4) As Integer
                For i = 1 To 4
                    ' Vertex coordinates are scaled by 1000 and converted to Integer, so the area
                    ' routine works to a resolution of 0.001; for example, 2.5 becomes 2500.
                    xx(i) = cVariables.Get_Base_Variable(645, PileGroupID, i, 1) * 1000.0
                    yy(i) = cVariables.Get_Base_Variable(646, PileGroupID, i, 1) * 1000.0
                Next i
                Area = cMath.zCalc_Polygon_Area_CInt(xx, yy)
                If Area <= 0.0 Then Area = 0.01

                Dim Load As Double
                ' The area comes from coordinates scaled by 1000, so multiplying by 1e6 removes
                ' the squared scale. A 2 × 2 square gives an area of 4,000,000, so a total of 100
                ' yields 100 / 4e6 × 1e6 = 25.
                Load = Total_Load / Area * 1000000.0

                For i = 1 To 4
                    ' The same load is written into each of the four vertex slots of variable 632.
                    cVariables.Set_Base_Variable(Load, 632, PileGroupID, i, 1)
                Next i

        End Select

    End Sub
    ''' <summary>
    ''' Collects every depth, time and plan point the analysis needs, then sorts and de-duplicates
    ''' each list into MeshInfo. Depth nodes beyond the bottom of the last layer are discarded. Each
    ''' depth node is also tagged with the layer that contains it.
    ''' </summary>
    Private Sub b02_Build_MeshInfo_Array()

        cAdmin.AppLog.Add("...Build_MeshInfo_Array()")

        Cancel = frmProgress.Update_Progress(False)

        Dim XYValueTotal As Integer
        Dim IncludeRNP As Boolean

        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim ZMesh As Integer
        Dim ZMesh0 As Integer
        Dim TMesh As Integer
        Dim Z_Pile As Integer

        Dim i As Integer
        Dim iLayer As Integer


        Dim MeshXYTemp As New ArrayList
        Dim MeshZTemp As New ArrayList
        Dim MeshTTemp As New ArrayList

        MeshXYTemp.Clear()
        MeshZTemp.Clear()
        MeshTTemp.Clear()

        ' The time list always starts with these two fixed values, so MeshInfo(0).T is at least 2
        ' even with no timed data blocks.
        MeshTTemp.Add(0)                                    'Add a value at time = 0
        MeshTTemp.Add(3650001)

        '   Add limits of LayerInfo() ................................................................................
        MeshZTemp.Add(0)                                    'Add a value at depth = 0.0

        ' LayerInfo(0).Count is used as the index of the last layer, so Z_Pile is the scaled
        ' bottom of the deepest layer and acts as the maximum depth kept in the mesh.
        ZMesh = LayerInfo(0).Count                          'Depth at bottom of LayerInfo()
        Z_Pile = LayerInfo(ZMesh).Depth_Bot * 100000.0

        For i = 1 To LayerInfo(0).Count                     'Add a value at bottom of each layer
            If LayerInfo(i).Thickness > 0.0 Then
                ZMesh = LayerInfo(i).Depth_Bot * 100000.0
                MeshZTemp.Add(ZMesh)
                ' Adding a node one unit below each layer bottom gives a pair of nodes straddling
                ' the boundary. This extra node is skipped when it would fall below the mesh
                ' bottom.
                ZMesh = ZMesh + 1
                If ZMesh < Z_Pile Then MeshZTemp.Add(ZMesh)
            End If
        Next i

        '   Add the mesh interval values for each layer ..............................................................
        For i = 1 To LayerInfo(0).Count
            If LayerInfo(i).Thickness > 0.0 Then
                iLayer = LayerInfo(i).GroupID
                ' The layer's mesh interval (variable 921) is scaled like the depths, and a zero
                ' or negative interval adds no nodes. For a layer from 0 to 2.5 with an interval
                ' of 1, the loop adds 0, 100000 and 200000; the bottom at 250000 came from the
                ' earlier loop.
                Y = cVariables.Get_Base_Variable(921, iLayer, 0, 1) * 100000.0
                If Y > 0 Then
                    ZMesh0 = LayerInfo(i).Depth_Top * 100000.0
                    ZMesh = LayerInfo(i).Depth_Bot * 100000.0
                    For Z = ZMesh0 To ZMesh Step Y      'Loop through the layer intervals
                        MeshZTemp.Add(Z)
                    Next Z
                End If
            End If
        Next i

        '   Add the mesh values for GroupID 402 ........................................................................
        Cancel = frmProgress.Update_Progress(False)

        iLayer = 402
        ' Group 402 supplies an extra list of user depths, and only those above the mesh bottom
        ' are kept.
        XYValueTotal = cVariables.Get_Base_Variable(923, iLayer, 0, 1)
        For i = 1 To XYValueTotal
            Y = cVariables.Get_Base_Variable(924, iLayer, i, 1) * 100000.0
            If Y < Z_Pile Then MeshZTemp.Add(Y)
        Next i


        '   Add the mesh values for the Data Intervals ..........................................................................
        For iDataLines = 1 To DataInfo(0).Count
            If DataInfo(iDataLines).Type = 2 Then

                iLayer = DataInfo(iDataLines).GroupID

                Dim Calc_Method As String
                Calc_Method = cVariables.Get_Base_Variable(507, iLayer, 0, 1)

                Select Case Calc_Method

                    Case "Hydrostatic"

                        ' For a hydrostatic block, the water-table depth (variable 511) becomes a
                        ' node.
                        Z = cVariables.Get_Base_Variable(511, iLayer, 0, 1) * 100000.0
                        MeshZTemp.Add(Z)

                    Case "Non-Hydrostatic"

                        'Loop though input array
                        Dim nPts As Integer
                        nPts = cVariables.Get_Base_Variable(516, iLayer, 0, 1)

                        Dim PrevZ As Integer
                        PrevZ = -1
                        For i = 1 To nPts
                            Z = cVariables.Get_Base_Variable(517, iLayer, i, 1) * 100000.0
                            MeshZTemp.Add(Z)
                            ' A repeated nonzero depth in the pore-pressure profile also adds a
                            ' node one unit deeper, so the profile's step has a node on each side.
                            If Z = PrevZ And Z <> 0 Then MeshZTemp.Add(Z + 1)
                            PrevZ = Z
                        Next i

                End Select

            End If
        Next iDataLines
        Cancel = frmProgress.Update_Progress(False)

        '   Add the mesh values for the pile location and the Pile Embedment .......................................
        iLayer = PileID

        Dim PileCoord As Double
        ' The pile's plan coordinates are scaled by 1000, rounded and formatted with an explicit
        ' sign, then joined as "X_Y". For example, 1.25 and -0.5 give "+1250_-500". This string
        ' form lets duplicates be removed by a plain sort.
        PileCoord = cVariables.Get_Base_Variable(804, iLayer, 0, 1) * 1000.0
        Dim strX As String = PileCoord.ToString("+0;-0")
        PileCoord = cVariables.Get_Base_Variable(805, iLayer, 0, 1) * 1000.0
        Dim strY As String = PileCoord.ToString("+0;-0")
        MeshXYTemp.Add(strX & "_" & strY)

        Z = Pile_Embedment * 100000.0
        MeshZTemp.Add(Z)


        '   Add Neutral_Plane, include_transition, pile_group_depth and O-cell test depths..............................
        Z = Neutral_Plane * 100000.0
        MeshZTemp.Add(Z)

        ' The extra node one unit below the neutral plane is added only when the transition is
        ' included and the neutral plane is not at zero depth.
        If Include_Transition = True And Z <> 0 Then
            Z = Z + 1
            MeshZTemp.Add(Z)
        End If

        ' The pile group depth gets a node at that depth and another one unit above it.
        Z = Pile_Group_Depth * 100000.0 : MeshZTemp.Add(Z)
        Z = Z - 1 : MeshZTemp.Add(Z)

        Z = Transition_Zone_DepthA * 100000.0 : MeshZTemp.Add(Z)
        Z = Transition_Zone_DepthB * 100000.0 : MeshZTemp.Add(Z)

        Dim Test_Depth_O_Cell As Double
        Test_Depth_O_Cell = cVariables.Get_Base_Variable(165, 110, 0, 1)
        Z = Test_Depth_O_Cell * 100000.0 : MeshZTemp.Add(Z)

        IncludeRNP = True
        ' The RNP and transition depths join the mesh unless variable 841 of group 110 is
        ' "Disregard".
        If cVariables.Get_Base_Variable(841, 110, 0, 1) = "Disregard" Then
            IncludeRNP = False
        End If

        If IncludeRNP Then
            Z = RNP_Depth * 100000.0 : MeshZTemp.Add(Z)
            Z = Transition_Depth * 100000.0 : MeshZTemp.Add(Z)
        End If

        '   Add the depth values for a non-uniform pile ..........................................................
        iLayer = PileID
        Dim pType As String
        pType = cVariables.Get_Base_Variable(814, iLayer, 0, 1)

        ' For a non-uniform pile, each material change depth (variable 825) becomes a node. A
        ' repeated depth adds a node one unit deeper, as in the pore-pressure profile.
        If pType <> "Uniform" Then

            Dim nPts As Integer
            nPts = cVariables.Get_Base_Variable(824, iLayer, 0, 1)

            Dim PrevZ As Integer
            PrevZ = -1
            For i = 1 To nPts
                Dim zMatl As Double
                zMatl = cVariables.Get_Base_Variable(825, iLayer, i, 1)
                Z = zMatl * 100000.0 : MeshZTemp.Add(Z)
                If Z = PrevZ Then
                    Z = Z + 1 : MeshZTemp.Add(Z)
                End If
                PrevZ = Z
            Next i

        End If

        '   Add the mesh values for the remaining data blocks .......................................
        Cancel = frmProgress.Update_Progress(False)

        For i = 1 To DataInfo(0).Count
            iLayer = DataInfo(i).GroupID
            Select Case DataInfo(i).Type
                ' Type 4 blocks add their depth (variable 623) and the node one unit above it.
                ' Type 3 blocks add their depth (variable 622), and their start time is converted
                ' to Integer and added to the time list, so each excavation time is a mesh time.
                Case 4
                    Z = cVariables.Get_Base_Variable(623, iLayer, 0, 1) * 100000.0
                    MeshZTemp.Add(Z - 1)
                    MeshZTemp.Add(Z)
                Case 3
                    Z = cVariables.Get_Base_Variable(622, iLayer, 0, 1) * 100000.0
                    MeshZTemp.Add(Z)
                    MeshTTemp.Add(CInt(DataInfo(i).Time))
            End Select
        Next i
        Cancel = frmProgress.Update_Progress(False)

        '   Size the MeshInfo array ..........................................
        XYValueTotal = MeshXYTemp.Count

        ' MeshInfo is sized to the longest of the three lists before de-duplication, so a single
        ' array holds the XY, Z and T entries in parallel at shared indices.
        If XYValueTotal < 1 Then
            XYValueTotal = 1
            MeshXYTemp.Add("0_0")
        End If
        If XYValueTotal < MeshZTemp.Count Then XYValueTotal = MeshZTemp.Count
        If XYValueTotal < MeshTTemp.Count Then XYValueTotal = MeshTTemp.Count

        ReDim MeshInfo(XYValueTotal)


        ' After sorting, identical "X_Y" strings are adjacent, so comparing each with the previous
        ' one removes duplicates. The split parts are assigned back to numeric fields through
        ' implicit conversion, so "+1250" becomes 1250.
        MeshXYTemp.Sort()
        Dim LastX As String = ""
        Dim NewX As String = ""
        Dim NewValue As Integer = 0
        For Each XYValue In MeshXYTemp
            NewX = XYValue
            If NewX <> LastX Then
                NewValue = NewValue + 1
                Dim strCoord() As String = NewX.Split("_"c)
                MeshInfo(NewValue).X = strCoord(0)
                MeshInfo(NewValue).Y = strCoord(1)
                LastX = NewX
            End If
        Next XYValue
        ' The number of distinct plan points is kept at index 0 of MeshInfo and of both coordinate
        ' arrays, and in XYID_Count.
        MeshInfo(0).X = NewValue
        MeshInfo(0).Y = NewValue
        XYID_Count = MeshInfo(0).X

        ReDim Coord_X(NewValue)
        ReDim Coord_Y(NewValue)

        Coord_X(0) = NewValue
        Coord_Y(0) = NewValue
        For i = 1 To NewValue
            Coord_X(i) = MeshInfo(i).X
            Coord_Y(i) = MeshInfo(i).Y
        Next i

        '   Build PileList Array ......................................................
        ReDim PileList(1)
        X = cVariables.Get_Base_Variable(804, PileID, 0, 1) * 1000.0
        Y = cVariables.Get_Base_Variable(805, PileID, 0, 1) * 1000.0
        ' Only one pile is listed, and it always refers to XY point 1.
        PileList(1).XYID = 1
        PileList(1).GroupID = PileID
        PileList(1).Text = cVariables.Get_Base_Variable(801, PileID, 0, 1)
        PileList(0).Count = 1
        Cancel = frmProgress.Update_Progress(False)

        '   Build MeshInfo(0).Z array ................................................................................
        MeshZTemp.Sort()

        ' The sorted depths are filtered to the range 0 to Z_Pile, and repeats are dropped; the
        ' starting value of LastZ lies below any kept depth. For example, [-5, 0, 0, 100000,
        ' 100001, 300000] with Z_Pile = 250000 gives the nodes 0, 100000 and 100001.
        Dim LastZ As Integer = -999999999
        Dim NewnZ As Integer = 0
        NewValue = 0
        For Each ZValue In MeshZTemp
            NewnZ = ZValue
            If NewnZ <= Z_Pile Then
                If NewnZ <> LastZ And NewnZ >= 0 Then
                    NewValue = NewValue + 1
                    MeshInfo(NewValue).Z = NewnZ
                    LastZ = NewnZ
                End If
            End If
        Next ZValue

        MeshInfo(0).Z = NewValue
        ReDim Coord_Z(NewValue)
        Coord_Z(0) = NewValue
        For ZMesh = 1 To NewValue
            Coord_Z(ZMesh) = MeshInfo(ZMesh).Z
        Next ZMesh

        Cancel = frmProgress.Update_Progress(False)

        Dim StartiLayer As Integer
        StartiLayer = 1
        ' Each depth node is assigned to the first layer with positive thickness whose bottom is
        ' at or below it. Because the nodes are sorted, the search resumes from the last matched
        ' layer. A node exactly on a layer bottom belongs to the upper layer, while the node one
        ' unit below belongs to the next layer. A node with no matching layer keeps its earlier
        ' ZLID and ZLn.
        For iLayerMesh = 1 To MeshInfo(0).Z                         'Loop through all layers in MeshInfo(0).Z array..

            For i = StartiLayer To LayerInfo(0).Count               'Get current LayerInfo(i) group for the Mesh.Z
                If LayerInfo(i).Thickness > 0.0 Then
                    Z = LayerInfo(i).Depth_Bot * 100000.0
                    If MeshInfo(iLayerMesh).Z <= Z Then
                        MeshInfo(iLayerMesh).ZLID = LayerInfo(i).GroupID
                        MeshInfo(iLayerMesh).ZLn = i
                        StartiLayer = i
                        Exit For
                    End If
                End If
            Next i

        Next iLayerMesh

        '   Build MeshInfo(0).T array ..................................................................................
        MeshTTemp.Sort()

        ' Times are de-duplicated the same way as depths but without range filtering, so
        ' MeshInfo(n).T ascends from 0.
        Dim LastT As Integer = -999999999
        Dim NewnT As Integer = 0
        NewValue = 0
        For Each TValue In MeshTTemp
            NewnT = TValue
            If NewnT <> LastT Then
                NewValue = NewValue + 1
                MeshInfo(NewValue).T = NewnT
                LastT = NewnT
            End If
        Next TValue

        MeshInfo(0).T = NewValue
        ReDim Coord_T(NewValue)
        Coord_T(0) = NewValue
        For TMesh = 1 To NewValue
            Coord_T(TMesh) = MeshInfo(TMesh).T
        Next TMesh

    End Sub
    ''' <summary>
    ''' Records the single plan point (XYID 1) in the tCoordinates table and caches its X and Y in
    ''' XYCoord(1) and XYCoord(2). The excavation routines read the pile position from this cache.
    ''' </summary>
    Private Sub b03_Build_Coordinates_Table()

        Cancel = frmProgress.Update_Progress(False)

        '   Build tCoordinates table
        Dim iXYID As Integer
        iXYID = 1
        cUser_Results.Set_Data_To_tCoordinates(iXYID, MeshInfo(iXYID).X, MeshInfo(iXYID).Y, "")

        '   Save current values in XYCoord() array..................................................
        XYCoord(1) = MeshInfo(iXYID).X
        XYCoord(2) = MeshInfo(iXYID).Y

    End Sub
    ''' <summary>
    ''' For each type 3 (excavation) block, Integrate_Load_Excv returns a non-empty string when the
    ''' block applies and fills IntgInfo(0, …) with the block's outline. Then, for every mesh time
    ''' at or after the block's start, the cached pile point is tested against the outline. When the
    ''' point is accepted, one row is written for every depth node. An nXY of 0 accepts the point
    ''' unconditionally, and 2 means a circle whose centre is point 1 and whose second parameter is
    ''' point 2's X. Any other count is treated as a polygon.
    ''' </summary>
    Private Sub b04_Build_Excavations_Table()


        cAdmin.AppLog.Add("...Build_Excavations_Table()")

        Cancel = frmProgress.Update_Progress(False)

        '   Build tExcavations table
        '   go through the data array to find each excavation block...

        Dim iLayer As Integer
        Dim Exc_Time As Double
        Dim Exc_MThk As String

        Dim GoodXY As Boolean
        Dim nXY As Integer

        Dim j As Integer        'loop on time array
        Dim k As Integer        'loop on depth array
        Dim iPolySide As Integer
        Dim InsidePolygon As Integer
        Dim iList As Integer

        Dim ArrX() As Integer
        Dim ArrY() As Integer

        For iDataLines = 1 To DataInfo(0).Count
            If DataInfo(iDataLines).Type = 3 Then

                iLayer = DataInfo(iDataLines).GroupID
                Exc_Time = DataInfo(iDataLines).Time
                Exc_MThk = Integrate_Load_Excv(iLayer, iDataLines, False, 0)

                If Exc_MThk <> "" Then

                    For j = 1 To MeshInfo(0).T
                        If MeshInfo(j).T >= Exc_Time Then

                            ' iList stays 1 for every row written here.
                            iList = 1
                            GoodXY = False
                            Select Case IntgInfo(0, 0).nXY
                                Case 0
                                    GoodXY = True
                                Case 2
                                    InsidePolygon = cMath.Check_XY_Inside_Circle(XYCoord(1), XYCoord(2), IntgInfo(0, 1).X, IntgInfo(0, 1).Y, IntgInfo(0, 2).X)
                                    ' Any non-negative result from the shape test counts as a
                                    ' match.
                                    If InsidePolygon >= 0 Then GoodXY = True
                                Case Else
                                    nXY = IntgInfo(0, 0).nXY
                                    ReDim ArrX(nXY)
                                    ReDim ArrY(nXY)
                                    For iPolySide = 1 To nXY
                                        ArrX(iPolySide) = IntgInfo(0, iPolySide).X
                                        ArrY(iPolySide) = IntgInfo(0, iPolySide).Y
                                    Next iPolySide
                                    InsidePolygon = cMath.Check_XY_Inside_Polygon(XYCoord(1), XYCoord(2), ArrX, ArrY)
                                    If InsidePolygon >= 0 Then GoodXY = True
                            End Select

                            If GoodXY = True Then
                                For k = 1 To MeshInfo(0).Z
                                    ' Each row carries the depth node, the mesh time and the Z
                                    ' value that Integrate_Load_Excv left in IntgInfo(0, 0).
                                    cUser_Results.Set_Data_To_tExcavations(iList, MeshInfo(k).Z, MeshInfo(j).T, IntgInfo(0, 0).Z)
                                Next k
                            End If

                        End If
                    Next j

                End If
            End If

        Next iDataLines

    End Sub
    ''' <summary>
    ''' Builds the vertical soil stress at every depth node from each type 1 (soil) block. Each
    ''' block's own contribution is written as CalcID 100 and also summed into Soil_Stress.
    ''' Afterwards the summed profile is written under group 120 as CalcID 101.
    ''' </summary>
    Private Sub b05_Compute_Soil_Stresses()

        cAdmin.AppLog.Add("...Compute_Soil_Stresses()")

        Cancel = frmProgress.Update_Progress(False)

        Dim Z1 As Double
        Dim Z2 As Double
        Dim iLayer As Integer
        Dim ZLeft As Double
        Dim ZVar As Double
        Dim ZRite As Double

        Dim ZMesh As Double
        Dim iLayerMesh As Integer

        Dim Load As Double
        Dim dZ As Double
        Dim Slope As Double
        Dim PVar As Double

        Dim UseLinear As Boolean

        ' Soil_Stress is recreated with one slot per depth node, so totals start from zero on
        ' every call.
        ReDim Soil_Stress(MeshInfo(0).Z)
        Update_GroupInfo_Array("All Layers", 120, 101, 0, 1)

        For iLayer = 1 To DataInfo(0).Count        'Get the Soil Stress Gradient from the DataInfo...

            If DataInfo(iLayer).Type = 1 Then

                Dim Thk As Double
                Dim iGroupID As Integer
                iGroupID = DataInfo(iLayer).GroupID
                Thk = cVariables.Get_Base_Variable(203, iGroupID, 0, 1)

                ' A block with negative thickness is skipped entirely.
                If Thk >= 0.0 Then
                    ReDim CalculationInfo(1)
                    CalculationInfo(1).GroupID = iGroupID
                    CalculationInfo(1).CalcID = 100
                    CalculationInfo(1).MethodID = 123
                    CalculationInfo(1).XYID = 0
                    CalculationInfo(1).MeshT = 0
                    Update_GroupInfo_Array(DataInfo(iLayer).Text, iGroupID, 100, 0, 1)
                    UseLinear = False
                    If cVariables.Get_Base_Variable(206, iGroupID, 0, 1) = "Interpolate between top and bottom" Then
                        UseLinear = True
                    End If
                    ' In linear mode the density varies from Z1 at the top to Z2 at the bottom.
                    ' ZVar is then the full-layer stress (mean density × thickness × Gravity), and
                    ' Slope is the density change per unit depth. Otherwise the density is
                    ' constant at Z1.
                    If UseLinear = True Then
                        Z1 = cVariables.Get_Base_Variable(207, iGroupID, 0, 1)
                        Z2 = cVariables.Get_Base_Variable(208, iGroupID, 0, 1)
                        ZVar = (Z1 + Z2) / 2.0 * Thk * Gravity
                        Slope = (Z2 - Z1) / Thk
                    Else
                        Z1 = cVariables.Get_Base_Variable(207, iGroupID, 0, 1)
                        ZVar = Z1 * Thk * Gravity
                        Slope = 0.0
                    End If
                    ZLeft = cVariables.Get_Base_Variable(204, iGroupID, 0, 1)
                    ZRite = cVariables.Get_Base_Variable(205, iGroupID, 0, 1)

                    For iLayerMesh = 1 To MeshInfo(0).Z   'Add Soil Stress to each Mesh.Z interval that is between ZLeft and ZRite...
                        ZMesh = MeshInfo(iLayerMesh).Z / 100000.0
                        ' Depths at or above ZLeft receive nothing, and depths below ZRite receive
                        ' the full layer weight. Depths between them receive the weight of the
                        ' part above, as a trapezoid in linear mode. For example, with Z1 = 1.8,
                        ' Z2 = 2.2, Thk = 2 and ZLeft = 1, a node at depth 2 gives dZ = 1 and PVar
                        ' = 2.0, so Load = (1.8 + 2.0) × 1 / 2 × Gravity = 1.9 × Gravity, while
                        ' the full value is 4 × Gravity.
                        Select Case ZMesh
                            Case Is <= ZLeft
                                Load = 0.0
                            Case Is > ZRite
                                Load = ZVar
                            Case Else
                                dZ = ZMesh - ZLeft
                                If UseLinear = True Then
                                    PVar = Z1 + dZ * Slope
                                    Load = (Z1 + PVar) * dZ / 2.0 * Gravity
                                Else
                                    Load = dZ / Thk * ZVar
                                End If
                        End Select
                        ' Only nonzero contributions are written as rows, but every value, zero
                        ' included, is added to the running total.
                        If Load <> 0.0 Then
                            CalculationInfo(1).MeshZ = MeshInfo(iLayerMesh).Z
                            CalculationInfo(1).Value = Load
                            cUser_Results.Set_Data_To_tResults(1)
                        End If
                        Soil_Stress(iLayerMesh) = Soil_Stress(iLayerMesh) + Load
                    Next iLayerMesh
                End If

            End If

        Next iLayer
        Cancel = frmProgress.Update_Progress(False)

        '   Save the summed Soil_Stress over the full mesh domain in GroupID = 120 .........
        ReDim CalculationInfo(1)
        CalculationInfo(1).GroupID = 120
        CalculationInfo(1).CalcID = 101
        CalculationInfo(1).MethodID = 123
        CalculationInfo(1).XYID = 0
        CalculationInfo(1).MeshT = 0

        For iLayerMesh = 1 To MeshInfo(0).Z
            If Soil_Stress(iLayerMesh) <> 0.0 Then
                CalculationInfo(1).MeshZ = MeshInfo(iLayerMesh).Z
                CalculationInfo(1).Value = Soil_Stress(iLayerMesh)
                cUser_Results.Set_Data_To_tResults(1)
            End If
        Next iLayerMesh
    End Sub
    ''' <summary>
    ''' Computes the pore pressure at every depth node for each type 2 (water) block. Nonzero values
    ''' are written as CalcID 102 rows. The routine then records which blocks are the water tables
    ''' in PoreT.
    ''' </summary>
    Private Sub b06_Compute_Pore_Pressures()

        cAdmin.AppLog.Add("...Compute_Pore_Pressures()")

        Cancel = frmProgress.Update_Progress(False)

        Dim P1 As Double
        Dim ZMesh As Double

        Dim J1 As Integer
        Dim J2 As Integer
        Dim iZ As Integer

        Dim iLayer As Integer
        Dim iLayerMesh As Integer

        Dim PVar As Double
        Dim dZ As Double
        Dim dP As Double
        Dim PStress As Double

        Dim Calc_Method As String

        Dim Mesh_Pore() As Double

        For iLayer = 1 To DataInfo(0).Count                         'Add Pore Pressures for each block in the Info Array...

            If DataInfo(iLayer).Type = 2 Then

                ' Mesh_Pore is recreated for each block, so pressures from different blocks are
                ' reported separately rather than summed.
                ReDim Mesh_Pore(MeshInfo(0).Z)
                J2 = DataInfo(iLayer).GroupID
                Calc_Method = cVariables.Get_Base_Variable(507, J2, 0, 1)

                Select Case Calc_Method

                    Case "Hydrostatic"

                        ' For a hydrostatic block, pressure is zero down to the water-table depth
                        ' and rises linearly below it. With the table at 2, a node at depth 5 gets
                        ' 3 × Water_Density × Gravity.
                        P1 = Water_Density
                        PVar = cVariables.Get_Base_Variable(511, J2, 0, 1)
                        For iLayerMesh = 1 To MeshInfo(0).Z
                            ZMesh = MeshInfo(iLayerMesh).Z / 100000.0
                            Select Case ZMesh
                                Case Is <= PVar
                                    PStress = 0.0
                                Case Is > PVar
                                    dZ = ZMesh - PVar
                                    PStress = dZ * P1 * Gravity
                            End Select
                            Mesh_Pore(iLayerMesh) = PStress
                        Next iLayerMesh

                    Case "Non-Hydrostatic"

                        ' For a non-hydrostatic block, each input value (variable 518) is
                        ' multiplied by Water_Density × Gravity at its depth (variable 517). Nodes
                        ' above the first depth or below the last take the end values. Nodes in
                        ' between are linearly interpolated, which assumes the input depths
                        ' ascend.
                        J1 = cVariables.Get_Base_Variable(516, J2, 0, 1)
                        Dim ArrZ(J1) As Double
                        Dim ArrP(J1) As Double
                        Dim Arr1(J1) As Double
                        For iZ = 1 To J1                'Loop through input array
                            ArrZ(iZ) = cVariables.Get_Base_Variable(517, J2, iZ, 1)
                            ArrP(iZ) = cVariables.Get_Base_Variable(518, J2, iZ, 1)
                            Arr1(iZ) = ArrP(iZ) * Water_Density * Gravity
                        Next iZ
                        For iLayerMesh = 1 To MeshInfo(0).Z
                            ZMesh = MeshInfo(iLayerMesh).Z / 100000.0
                            Select Case ZMesh
                                Case Is <= ArrZ(1) 'Simply use the 1st pore pressure input value
                                    PStress = Arr1(1)
                                Case Is >= ArrZ(J1)   'Simply use the last input value
                                    PStress = Arr1(J1)
                                Case Else
                                    ' The node is matched against the bracketing pair of input
                                    ' points. For example, with input depths 2 and 6 carrying 10
                                    ' and 30, a node at 3 gets 10 + 1 × 5 = 15.
                                    For iZ = 1 To J1 - 1
                                        Select Case ZMesh
                                            Case ArrZ(iZ)
                                                PStress = Arr1(iZ)
                                                Exit For
                                            Case Is > ArrZ(iZ)
                                                If ZMesh < ArrZ(iZ + 1) Then
                                                    dZ = ZMesh - ArrZ(iZ)
                                                    dP = (Arr1(iZ + 1) - Arr1(iZ)) / (ArrZ(iZ + 1) - ArrZ(iZ))
                                                    PStress = Arr1(iZ) + dZ * dP
                                                    Exit For
                                                End If
                                        End Select
                                    Next iZ
                            End Select
                            Mesh_Pore(iLayerMesh) = PStress
                        Next iLayerMesh

                End Select

                ' ReDim without Preserve resets the entry, so MeshT is left at its default here.
                ReDim CalculationInfo(1)
                CalculationInfo(1).GroupID = J2
                CalculationInfo(1).CalcID = 102
                CalculationInfo(1).MethodID = 123
                CalculationInfo(1).XYID = 0
                For iLayerMesh = 1 To MeshInfo(0).Z
                    If Mesh_Pore(iLayerMesh) <> 0.0 Then
                        CalculationInfo(1).MeshZ = MeshInfo(iLayerMesh).Z
                        CalculationInfo(1).Value = Mesh_Pore(iLayerMesh)
                        cUser_Results.Set_Data_To_tResults(1)
                    End If
                Next iLayerMesh

            End If
        Next iLayer
        Cancel = frmProgress.Update_Progress(False)

        '   Find the water table GroupIDs ................................................................................
        ReDim PoreT(2)
        For Z = 1 To DataInfo(0).Count
            If DataInfo(Z).Type = 2 Then
                J2 = DataInfo(Z).GroupID
                iZ = 2
                If J2 = 131 Then iZ = 1
                PoreT(iZ) = DataInfo(Z).GroupID
            End If
        Next Z

    End Sub
    ''' <summary>
    ''' For each mesh time, every type 3 block that has started by that time is integrated by
    ''' Integrate_Load_Excv for that time step. The stress it causes is then evaluated at the pile
    ''' point for each depth node by zCalc_Shape_Stress. The component at index M1 is written as a
    ''' CalcID 104 row when nonzero.
    ''' </summary>
    Private Sub b07_Compute_Excavation_Stresses()

        cAdmin.AppLog.Add("...Compute_Excavation_Stresses()")

        Cancel = frmProgress.Update_Progress(False)

        Dim J1 As Integer
        Dim J2 As Integer
        Dim Z1 As Integer
        Dim Thk As String
        Dim X(3) As Double
        Dim Neg_Value As Boolean

        For iTime = 1 To MeshInfo(0).T

            For iLayer = 1 To DataInfo(0).Count

                If DataInfo(iLayer).Type = 3 Then

                    J1 = DataInfo(iLayer).GroupID
                    ' The block's start time is converted to Integer here, matching how it was
                    ' added to the time list, so the equality test below can find its own time
                    ' step.
                    J2 = DataInfo(iLayer).Time

                    If J2 <= MeshInfo(iTime).T Then

                        Thk = Integrate_Load_Excv(J1, iLayer, True, iTime)

                        If Thk <> "" Then

                            ReDim CalculationInfo(1)
                            CalculationInfo(1).MeshT = MeshInfo(iTime).T
                            CalculationInfo(1).CalcID = 104
                            CalculationInfo(1).GroupID = DataInfo(iLayer).GroupID
                            ' The group information is updated only at the time step where the
                            ' excavation starts, so each block is recorded once rather than at
                            ' every later time.
                            If J2 = MeshInfo(iTime).T Then Update_GroupInfo_Array(DataInfo(iLayer).Text, J1, 104, J2, 0)

                            Dim J3 As Integer
                            Dim J4 As Integer
                            Dim J5 As Integer
                            J3 = 1

                            CalculationInfo(1).XYID = J3
                            ' The pile position comes from the XYCoord cache, so the
                            ' coordinates-table routine must have filled it first.
                            J4 = XYCoord(1)
                            J5 = XYCoord(2)

                            For iLayerMesh = 1 To MeshInfo(0).Z
                                Z1 = MeshInfo(iLayerMesh).Z
                                CalculationInfo(1).MeshZ = Z1
                                ' X is replaced by the array returned for this depth. Neg_Value
                                ' and the node index are passed along with the scaled integer
                                ' depth.
                                X = zCalc_Shape_Stress(J4, J5, Z1, Neg_Value, iLayerMesh)
                                If X(M1) <> 0.0 Then
                                    CalculationInfo(1).MethodID = M1
                                    CalculationInfo(1).Value = X(M1)
                                    cUser_Results.Set_Data_To_tResults(1)
                                End If
                            Next iLayerMesh

                        End If

                    End If
                End If
            Next iLayer

        Next iTime

    End Sub

End Class
