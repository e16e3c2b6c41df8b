' Validates the project input before an analysis run and fills the shared fields the analysis
' reads. a3_Initialize_Computation checks entry limits, the soil profile, settlement parameters,
' pile embedment and geometry, the design and analysis settings and the t-z/q-z links, and along
' the way sets Pile_Embedment, Include_Taper_Effect, Pile_Group_Depth, Pile_Design_Method,
' Method_Analysis and related flags. a4_Check_Excavations_Overlap tests each pair of excavations
' for intersecting outlines and lets the user cancel. a5_Initialize_Progress sizes the progress
' bar from a fixed step budget, and a6_Build_LayerLabel_Array packs the layers with thickness into
' display labels. The arrays used here keep their entry count in element 0 and their data from
' index 1.
Partial Public Class clsAnalysis

    ''' <summary>
    ''' Runs its checks in a fixed order and stops at the first one that fails. That failure is
    ''' logged, shown in a message box and returned as False, so the user sees only one problem per
    ''' attempt. Later steps depend on earlier ones: Pile_Group_Depth can copy Pile_Embedment, so
    ''' the embedment must be worked out first.
    ''' </summary>
    Private Function a3_Initialize_Computation() As Boolean

        ' Adopted:      09/03/2006
        ' Revised:      02/09/2009

        cAdmin.AppLog.Add("...Initialize_Computation()")

        ' Starts as True, and each failing check overwrites it with False just before Exit
        ' Function. Reaching the end therefore returns True.
        a3_Initialize_Computation = True
        ' 0) Loads/Excavations/PorePressure Input for Trial Version

        Dim PileHeadType() As Double
        Dim Warning As String
        Dim LayerInfoCount As Integer
        Dim PileHead_Datum As String
        Dim Project_Angle As String
        Dim UserDefinedCount As Integer
        Dim Pile_Embedment_2nd As Double
        Dim Settlement_GroupID As Integer

        Dim Load_Count As Integer = 0
        Dim Excavation_Count As Integer = 0
        Dim PorePressure_Count As Integer = 0

        Dim Check_Similar_Conditions As Boolean

        ' Counts the tree entries by form name against the limits of this version. The first entry
        ' that pushes a count past its limit aborts the run, even if later entries would also
        ' exceed theirs.
        For i = 1 To TreeInfo(0).Count

            Select Case TreeInfo(i).Name

                Case "frmLoad"
                    Load_Count = Load_Count + 1
                    ' The limit is a strict greater-than. With nMaxLoads = 3, the third load
                    ' passes and the fourth aborts.
                    If Load_Count > nMaxLoads Then
                        Warning = ""
                        Warning = Warning & "This version of the software is limited to "
                        Warning = Warning & nMaxLoads & " loads.  "
                        Warning = Warning & "Please revise data accordingly."
                        cAdmin.AppLog.Add(Warning)
                        MsgBox(Warning, vbInformation, "Limits Exceeded")
                        a3_Initialize_Computation = False
                        Exit Function
                    End If

                Case "frmExcv"
                    Excavation_Count = Excavation_Count + 1

                    If Excavation_Count > nMaxExcvs Then
                        Warning = ""
                        Warning = Warning & "This version of the software is limited to "
                        Warning = Warning & nMaxExcvs & " excavations.  "
                        Warning = Warning & "Please revise data accordingly."
                        cAdmin.AppLog.Add(Warning)
                        MsgBox(Warning, vbInformation, "Limits Exceeded")
                        a3_Initialize_Computation = False
                        Exit Function
                    End If

                Case "frmPore"
                    PorePressure_Count = PorePressure_Count + 1
                    ' Pore pressure profiles have a fixed limit of 2 rather than a variable like
                    ' the loads and excavations.
                    If PorePressure_Count > 2 Then
                        Warning = ""
                        Warning = Warning & "This version of the software is limited to "
                        Warning = Warning & " 2 pore pressure profiles.  "
                        Warning = Warning & "Please revise data accordingly."
                        cAdmin.AppLog.Add(Warning)
                        MsgBox(Warning, vbInformation, "Limits Exceeded")
                        a3_Initialize_Computation = False
                        Exit Function
                    End If

            End Select
        Next

        ' 1) Soil Layers Info (At least one layer must be defined with thickness larger than zero)

        LayerInfoCount = LayerInfo(0).Count
        ' The last layer's bottom depth is taken as the depth of the whole profile. Anything below
        ' 0.002 counts as having no layer with real thickness.
        If LayerInfo(LayerInfoCount).Depth_Bot < 0.002 Then
            Warning = "Invalid soil profile.  At least one soil layer with a thickness > 0 must be defined.  "
            Warning = Warning & "Please visit soil layers and revise data accordingly."
            cAdmin.AppLog.Add(Warning)
            MsgBox(Warning, vbInformation, "Invalid Soil Profile")
            a3_Initialize_Computation = False
            Exit Function
        End If

        ' Only type 1 entries have their settlement parameters validated, by group ID. The
        ' validator returns text, and any non-empty text is treated as the error message.
        For i = 1 To DataInfo(0).Count
            If DataInfo(i).Type = 1 Then
                Settlement_GroupID = DataInfo(i).GroupID
                Warning = cSettlement.Validate_Settlement_Parameters(Settlement_GroupID)
                If Len(Warning) > 0 Then
                    cAdmin.AppLog.Add(Warning)
                    MsgBox(Warning, vbInformation, "Invalid Consolidation Parameters")
                    a3_Initialize_Computation = False
                    Exit Function
                End If

            End If
        Next

        ' 2) Pile Embedment Check

        'Calculate And Check Pile Embedment, (--- TOE DEPTH ---, --- Batter Angle ---) for all Pile Points

        Pile_Embedment = 0
        ' Both values are reset here so a previous run cannot leak into this one. In the "Uniform"
        ' case the taper flag stays False.
        Include_Taper_Effect = False
        PileHead_Datum = cVariables.Get_Base_Variable(814, PileID, 0, 1)
        If PileHead_Datum = "Uniform" Then
            Pile_Embedment = cVariables.Get_Base_Variable(815, PileID, 0, 1)
        Else
            Project_Angle = cVariables.Get_Base_Variable(821, PileID, 0, 1)
            If Project_Angle = "Yes" Then
                Include_Taper_Effect = True
            End If

            ' For non-uniform pile heads, the embedment is the largest of the user-defined depths.
            ' It stays 0 when the count is zero. Example: depths 0, 6.5 and 4 give Pile_Embedment
            ' = 6.5.
            UserDefinedCount = cVariables.Get_Base_Variable(824, PileID, 0, 1)
            For j = 1 To UserDefinedCount

                Pile_Embedment_2nd = cVariables.Get_Base_Variable(825, PileID, j, 1)
                If Pile_Embedment < Pile_Embedment_2nd Then Pile_Embedment = Pile_Embedment_2nd

            Next j
        End If

        LayerInfoCount = LayerInfo(0).Count
        ' The embedment may not go below the bottom of the soil profile. A pile toe exactly at the
        ' profile bottom is still accepted.
        If Pile_Embedment > LayerInfo(LayerInfoCount).Depth_Bot Then
            Warning = "Pile embedment is deeper than soil profile.  "
            Warning = Warning & "Please revise data accordingly."
            cAdmin.AppLog.Add(Warning)
            MsgBox(Warning, vbInformation, "Invalid Pile Embedment")

            a3_Initialize_Computation = False
            Exit Function
        End If

        'Checking pile embedment depth is deeper than the last user-defined depth
        If PileHead_Datum <> "Uniform" Then
            ' Reads the user-defined depths again to check their order. The first one must be
            ' exactly 0, and each later one must be greater than or equal to the one before.
            ' Example: 0, 3, 3, 8 passes; 2, 5 fails on the first value; 0, 8, 6 fails at the
            ' third. A count below 1 also fails.
            UserDefinedCount = cVariables.Get_Base_Variable(824, PileID, 0, 1)
            ReDim PileHeadType(UserDefinedCount)

            Check_Similar_Conditions = True
            If UserDefinedCount < 1 Then
                Check_Similar_Conditions = False
            Else
                PileHeadType(1) = cVariables.Get_Base_Variable(825, PileID, 1, 1)
                If PileHeadType(1) <> 0 Then Check_Similar_Conditions = False
            End If

            ' When the count is 1 or less, this loop does not run, and the result comes only from
            ' the first-value test.
            For j = 2 To UserDefinedCount
                PileHeadType(j) = cVariables.Get_Base_Variable(825, PileID, j, 1)
                If PileHeadType(j) < PileHeadType(j - 1) Then
                    Check_Similar_Conditions = False
                End If
            Next j

            If Check_Similar_Conditions = False Then
                Warning = "Invalid pile geometry.  Revise depth of user defined pile."
                cAdmin.AppLog.Add(Warning)
                MsgBox(Warning, vbInformation, "Invalid Pile Depth")
                a3_Initialize_Computation = False
                Exit Function
            End If
        End If


        ' 3) Initialize Parameters

        ' 3.1) Neutral Plance Depth
        Neutral_Plane = 0

        ' 3.2) Transition zone
        ' A) Included in Analysis with specific value
        Transition_Height_A = cVariables.Get_Base_Variable(810, PileID, 0, 1)
        ' Any positive transition height turns the transition zone on. Zero or a negative value
        ' leaves it off.
        Include_Transition = False
        If Transition_Height_A > 0 Then Include_Transition = True

        Transition_Zone_DepthA = 0
        Transition_Zone_DepthB = 0

        ' 4) Defining the Depth of Pile Group

        Pile_Group_Depth = 0

        Dim PileGroup_DepthDefine As String
        ' With "Pile toe", the group depth copies the Pile_Embedment worked out above. Any setting
        ' other than the two named ones gives a group depth of 0.
        PileGroup_DepthDefine = cVariables.Get_Base_Variable(883, PileGroupID, 0, 1)
        Select Case PileGroup_DepthDefine
            Case "User defined"
                Pile_Group_Depth = cVariables.Get_Base_Variable(881, PileGroupID, 0, 1)
            Case "Pile toe"
                Pile_Group_Depth = Pile_Embedment
            Case Else
                Pile_Group_Depth = 0
        End Select

        '-------------------------------------------------------------------------------------
        ' 5) Excavation Shape (If all are not rectange or circle or entirsite, we will have message)
        Shape_Warning = False

        Dim ShapeName As String
        Dim GroupID As Integer

        ' Scans every data entry for its shape name, reading a different base variable for types
        ' 6, 4 and 3. Other types leave the name empty, which is accepted. An unrecognised shape
        ' only sets Shape_Warning and does not stop the computation.
        For i = 1 To DataInfo(0).Count

            ShapeName = ""
            GroupID = DataInfo(i).GroupID

            Select Case DataInfo(i).Type
                Case 6
                    ShapeName = cVariables.Get_Base_Variable(884, GroupID, 0, 1)
                Case 4
                    ShapeName = cVariables.Get_Base_Variable(607, GroupID, 0, 1)
                Case 3
                    ShapeName = cVariables.Get_Base_Variable(606, GroupID, 0, 1)
            End Select

            Select Case ShapeName
                Case ""
                Case "Rectangle"
                Case "Circle"
                Case "Entire Site"
                Case Else
                    Shape_Warning = True
            End Select
        Next

        '-------------------------------------------------------------------------------------
        ' 6) Pile Coordinates (If inside the pile group area)
        Dim Pile_X, Pile_Y As Integer
        Dim PGroup_Shape_Name As String
        Dim PGroup_Rectangle_XDepth, PGroup_Rectangle_YDepth As Integer
        Dim PGroupXY_Polygon() As Integer
        Dim PGroup_XY() As Integer
        Dim MsgBOXResultBool As Microsoft.VisualBasic.MsgBoxResult
        Dim Message As String
        Dim PolygonInside As Integer

        ReDim PGroupXY_Polygon(4)
        ReDim PGroup_XY(4)

        ' Coordinates are multiplied by 1000 and stored as Integer, so the geometry tests work on
        ' whole numbers that keep three decimal places. The Double-to-Integer conversion rounds to
        ' the nearest integer.
        Pile_X = cVariables.Get_Base_Variable(804, PileID, 0, 1) * 1000
        Pile_Y = cVariables.Get_Base_Variable(805, PileID, 0, 1) * 1000

        PGroup_Shape_Name = cVariables.Get_Base_Variable(884, PileGroupID, 0, 1)
        Select Case PGroup_Shape_Name
            Case "Rectangle"

                PGroup_Rectangle_XDepth = cVariables.Get_Base_Variable(624, PileGroupID, 0, 1) * 1000
                PGroup_Rectangle_YDepth = cVariables.Get_Base_Variable(627, PileGroupID, 0, 1) * 1000

                ' For a rectangle, element 0 holds the centre and elements 1 to 4 hold the
                ' corners. Because \ binds tighter than -, each edge is centre minus half the
                ' size. Example: centre X 2500 with width 4000 gives X1 = X2 = 500 and X3 = X4 =
                ' 4500. The Y values run bottom, top, top, bottom, so the corners are visited
                ' around the rectangle.
                PGroupXY_Polygon(0) = cVariables.Get_Base_Variable(645, PileGroupID, 1, 1) * 1000
                PGroup_XY(0) = cVariables.Get_Base_Variable(646, PileGroupID, 1, 1) * 1000

                PGroupXY_Polygon(1) = PGroupXY_Polygon(0) - PGroup_Rectangle_XDepth \ 2
                PGroupXY_Polygon(2) = PGroupXY_Polygon(1)
                PGroupXY_Polygon(3) = PGroupXY_Polygon(0) + PGroup_Rectangle_XDepth \ 2
                PGroupXY_Polygon(4) = PGroupXY_Polygon(3)

                PGroup_XY(1) = PGroup_XY(0) - PGroup_Rectangle_YDepth \ 2
                PGroup_XY(4) = PGroup_XY(1)
                PGroup_XY(2) = PGroup_XY(0) + PGroup_Rectangle_YDepth \ 2
                PGroup_XY(3) = PGroup_XY(2)

            Case "Polygon"

                ' A polygon group reads exactly four vertices, entries 1 to 4. Any other shape
                ' name leaves both arrays at zero before the inside test.
                For i = 1 To 4
                    PGroupXY_Polygon(i) = cVariables.Get_Base_Variable(645, PileGroupID, i, 1) * 1000
                    PGroup_XY(i) = cVariables.Get_Base_Variable(646, PileGroupID, i, 1) * 1000
                Next i

        End Select

        ' A negative result is treated as the pile lying outside the group area. The user can
        ' still go on; only Cancel aborts.
        PolygonInside = cMath.Check_XY_Inside_Polygon(Pile_X, Pile_Y, PGroupXY_Polygon, PGroup_XY)
        If PolygonInside < 0 Then
            Message = "Pile (X,Y) coordinates are located outside the pile group area.  "
            Message = Message & "Do you want to proceed with analysis?"
            MsgBOXResultBool = MsgBox(Message, vbOKCancel, "Pile Coordinates")
            If MsgBOXResultBool = vbCancel Then
                a3_Initialize_Computation = False
                Exit Function
            End If
        End If

        '7) Design Method
        Dim PileMethod As String
        ' Turns the resistance method setting into the numeric code used by later stages. Two SPT
        ' labels share code 6, and an unrecognised setting aborts.
        PileMethod = cVariables.Get_Base_Variable(133, 110, 0, 1)
        Select Case PileMethod
            Case "Static"
                Pile_Design_Method = 1
            Case "Eslami & Fellenius (CPTu)"
                Pile_Design_Method = 2
            Case "Schmertmann & Nottingham (CPT)"
                Pile_Design_Method = 3
            Case "deRuiter & Beringen - Dutch (CPT)"
                Pile_Design_Method = 4
            Case "Bustamente - LCPC (CPT)"
                Pile_Design_Method = 5
            Case "Meyerhof (SPT)", "N-Index (SPT)"
                Pile_Design_Method = 6
            Case "Decourt (SPT)"
                Pile_Design_Method = 7
            Case "O'Neill & Reese (SPT)"
                Pile_Design_Method = 8
            Case Else
                Warning = "Invalid pile resistance method.  "
                Warning = Warning & "Access settings and select valid value."
                cAdmin.AppLog.Add(Warning)
                MsgBox(Warning, vbInformation, "Invalid Settings")
                a3_Initialize_Computation = False
                Exit Function
        End Select

        ' Every code except 1 reads the imported sounding data. The result of that setup is kept
        ' in SPT_CPTu_Warning rather than checked here.
        Select Case Pile_Design_Method
            Case 2, 3, 4, 5, 6, 7, 8
                SPT_CPTu_Warning = cPile_Resistance.Initialize_SPT_CPT_CPTu_Data()

                ' Check Pile Embedment for SPT and CPT methods
                ' Revised:   05/17/2011
                Dim sngDepth As Double
                Dim intDepth As Integer

                ' Looks up the depth at the index held in base variable 183. The pile must not
                ' reach deeper than that depth of the imported SPT/CPT/CPTu data.
                intDepth = cVariables.Get_Base_Variable(183, 191, 0, 1)
                sngDepth = cUniCone.Cone_Depth_z(intDepth)
                If sngDepth < Pile_Embedment Then
                    Warning = "Pile embedment is deeper than SPT/CPT/CPTu imported data.  "
                    Warning = Warning & "Please revise pile embedment or import new SPT/CPT/CPTu data."
                    cAdmin.AppLog.Add(Warning)
                    MsgBox(Warning, vbInformation, "Invalid Pile Embedment")
                    a3_Initialize_Computation = False
                    Exit Function
                End If
        End Select

        '8) Pile Resistance - 2 Methods (Schmertmann & Nottingham (CPT), deRuiter & Beringen - Dutch (CPT), Bustamente - LCPC (CPT))
        Dim Check_SandClay As Boolean
        Dim Check_Combinations As Boolean
        Dim Friction As String
        Dim SoilType As String

        Check_SandClay = True
        Check_Combinations = False
        ' The soil type check applies only to codes 3, 4 and 5, and only when the friction setting
        ' is not "As per Eslami-Fellenius".
        Select Case Pile_Design_Method
            Case 3, 4, 5
                Friction = cVariables.Get_Base_Variable(135, 110, 0, 1)
                Select Case Friction
                    Case "As per Eslami-Fellenius"
                    Case Else
                        Check_Combinations = True
                End Select
        End Select

        If Check_Combinations = True Then
            ' Layers with zero thickness are skipped. Each remaining layer must be one of the four
            ' listed soil types. A single layer with any other value, including an empty one,
            ' fails the check.
            For LayerID = 1 To LayerInfo(0).Count
                If LayerInfo(LayerID).Thickness > 0 Then
                    GroupID = LayerInfo(LayerID).GroupID
                    SoilType = cVariables.Get_Base_Variable(213, GroupID, 0, 1)

                    Select Case SoilType
                        Case "Sand"
                        Case "Sandy Silt"
                        Case "Clayey Silt"
                        Case "Clay"
                        Case Else
                            Check_SandClay = False
                    End Select
                End If
            Next
        End If

        If Check_SandClay = False Then
            Warning = "Selecting the Schmertmann, Dutch, LCPC, or Decourt method requires the input of the Soil Type (Sand or Clay).  "
            Warning = Warning & "Please review all soil layers and specify the soil type accordingly."
            cAdmin.AppLog.Add(Warning)
            MsgBox(Warning, vbInformation, "Invalid Soil Type")
            a3_Initialize_Computation = False
            Exit Function

        End If
        '9) t & q vs z Function
        Dim LayerTCount, LayerQCount As Integer
        Dim LayerGroupID As Integer
        Dim FunctionText_Temp As String

        ' Both converted values are cleared for every layer before the function links are
        ' resolved, so the analysis starts from zero.
        For LayerID = 1 To LayerInfo(0).Count
            LayerInfo(LayerID).Converted_Beta = 0 'Initialize Converted_Beta
            LayerInfo(LayerID).Converted_rt = 0 'Initialize Converted_rt
        Next

        For LayerID = 1 To LayerInfo(0).Count
            LayerGroupID = LayerInfo(LayerID).GroupID

            'Specify t Function Text (Defined Previously for each layer)
            LayerInfo(LayerID).tzGroup = -1
            ' Links the layer to a function by matching the stored text against FunctionInfo
            ' entries, and the first match wins. The -1 set just above stays when nothing matches,
            ' and the check below treats that as an error.
            FunctionText_Temp = cVariables.Get_Base_Variable(291, LayerGroupID, 0, 1)
            For LayerTCount = 1 To FunctionInfo(0).Count
                If FunctionText_Temp = FunctionInfo(LayerTCount).Text Then
                    LayerInfo(LayerID).tzGroup = FunctionInfo(LayerTCount).GroupID
                    Exit For
                End If
            Next

            'Specify q Function Text (Defined Previously for each layer)
            LayerInfo(LayerID).qzGroup = -1
            FunctionText_Temp = cVariables.Get_Base_Variable(292, LayerGroupID, 0, 1)
            For LayerQCount = 1 To FunctionInfo(0).Count
                If FunctionText_Temp = FunctionInfo(LayerQCount).Text Then
                    LayerInfo(LayerID).qzGroup = FunctionInfo(LayerQCount).GroupID
                    Exit For
                End If
            Next

            ' The t-z link is checked before the q-z link, so a layer with both missing reports
            ' only the t-z problem.
            If LayerInfo(LayerID).tzGroup < 0 Then
                Warning = "t-z function incompatibility.  "
                Warning = Warning & "Please revise soil layer parameters and synchronize t-z function accordingly."
                cAdmin.AppLog.Add(Warning)
                MsgBox(Warning, vbInformation, "Invalid t-z Function")
                a3_Initialize_Computation = False
                Exit Function
            End If

            If LayerInfo(LayerID).qzGroup < 0 Then
                Warning = "q-z function incompatibility.  "
                Warning = Warning & "Please revise soil layer parameters and synchronize q-z function accordingly."
                cAdmin.AppLog.Add(Warning)
                MsgBox(Warning, vbInformation, "Invalid q-z Function")
                a3_Initialize_Computation = False
                Exit Function
            End If

        Next

        '9) Analysis Method

        Include_Boussinesq = False
        Include_Westergaard = False
        Include_2to1 = False

        ' Westergaard and 2:1 are matched by exact text. Any other value, including an empty one,
        ' falls back to Boussinesq with code 1. M1 and M2 always get the same code as
        ' Method_Analysis.
        Select Case cVariables.Get_Base_Variable(131, 110, 0, 1)
            Case "Westergaard"
                Method_Analysis = 2
                Include_Westergaard = True
                M1 = 2 : M2 = 2
            Case "2:1 Distribution"
                Method_Analysis = 3
                Include_2to1 = True
                M1 = 3 : M2 = 3
            Case Else
                Method_Analysis = 1
                Include_Boussinesq = True
                M1 = 1 : M2 = 1

        End Select


        ' Initialize Pile Group Information
        GroupInfo_Count = 0


        ' Initialize(Define) strCalcultaionInfo Type 
        ReDim CalculationInfo(1)


        ' CalculationInfo has just been redimensioned without Preserve, which drops any earlier
        ' content. The function now returns the True set at the start.
        Exit Function


    End Function


    ''' <summary>
    ''' Returns True unless an overlap is found and the user cancels. Overlap_Flag starts at -1, so
    ''' with fewer than two excavations no comparison runs and the result stays True.
    ''' </summary>
    Private Function a4_Check_Excavations_Overlap() As Boolean

        ' Adopted:      09/15/2006
        ' Revised:      10/02/2007

        cAdmin.AppLog.Add("...Check_Excavations_Overlap()")

        a4_Check_Excavations_Overlap = True

        Dim Overlap_Flag As Integer = -1
        Dim Excv_Count As Integer
        Dim Excv_Count_2nd As Integer
        Dim Check_Excv_Count As Integer
        Dim XY(,), XY_Polygon(,) As Integer
        Dim Point_Count() As Integer
        Dim Excv_First_ID As Integer
        Dim Point As Integer
        Dim Message As String
        Dim MsgBOXResultBool As Microsoft.VisualBasic.MsgBoxResult

        ' Compares each excavation with every later excavation, so each unordered pair is tested
        ' once. Both loops stop at the first pair reported as intersecting.
        For Excv_Count = 1 To DataInfo(0).Count
            If DataInfo(Excv_Count).Name = "frmExcv" Then
                For Excv_Count_2nd = Excv_Count + 1 To DataInfo(0).Count
                    If DataInfo(Excv_Count_2nd).Name = "frmExcv" Then

                        ' The arrays are rebuilt for every pair so no points remain from the
                        ' previous pair. Row 1 holds the first excavation and row 2 the second.
                        ' Each outline must fit within points 1 to 4.
                        ReDim XY_Polygon(2, 4), XY(2, 4)
                        ReDim Point_Count(2)

                        For Check_Excv_Count = 1 To 2

                            Excv_First_ID = Excv_Count
                            If Check_Excv_Count = 2 Then Excv_First_ID = Excv_Count_2nd

                            ' Integrate_Load_Excv fills row 0 of IntgInfo with the outline of the
                            ' given entry. It must run before the point count and coordinates are
                            ' read from IntgInfo(0, 0) and IntgInfo(0, Point).
                            Integrate_Load_Excv(DataInfo(Excv_First_ID).GroupID, Excv_First_ID, False, 0)

                            Point_Count(Check_Excv_Count) = IntgInfo(0, 0).nXY
                            For Point = 1 To IntgInfo(0, 0).nXY
                                XY_Polygon(Check_Excv_Count, Point) = IntgInfo(0, Point).X
                                XY(Check_Excv_Count, Point) = IntgInfo(0, Point).Y
                            Next Point
                        Next Check_Excv_Count
                        Overlap_Flag = cMath.Check_Shapes_Intersect(Point_Count, XY_Polygon, XY)

                    End If
                    ' This sits after End If, so it is also evaluated for entries that are not
                    ' excavations. It only acts once an earlier pair has set the flag positive.
                    If Overlap_Flag > 0 Then Exit For
                Next Excv_Count_2nd
            End If
            If Overlap_Flag > 0 Then Exit For
        Next Excv_Count

        If Overlap_Flag > 0 Then
            Message = ""
            Message = Message & "Two or more excavations overlap.  "
            Message = Message & "Do you want to continue with analysis?"
            MsgBOXResultBool = MsgBox(Message, vbOKCancel, "Excavations Overlap")
            If MsgBOXResultBool = vbCancel Then Return False
        End If


    End Function

    ''' <summary>
    ''' Sets a progress maximum based on the estimated number of update calls. Part_A counts 2 steps
    ''' and Part_C counts 33 steps once each, while Part_B's 33 steps repeat for every one of nLoops
    ''' loops.
    ''' </summary>
    Private Sub a5_Initialize_Progress(ByVal nLoops As Integer)

        ' Adopted:      02/03/2007
        ' Revised:      12/02/2010

        ReDim Progress(1)

        cForm_Action.Show_Specific_Form("frmProgress", 0)

        ' 1- Initialize_Computation Section
        Dim Part_A As Integer = 0
        ' Each Part_* addition is the number of progress updates the named stage is expected to
        ' make. If a stage changes its number of updates, the matching figure here should change
        ' too, or the bar will stop short of or run past its maximum.
        Part_A = Part_A + 1 ' 0) Check_Inputs()

        Part_A = Part_A + 1 ' 1) Initialize_Computation()

        ' 2 - Main_Analysis Section

        ' A) nLoop Loops
        Dim Part_B As Integer = 0
        Part_B = Part_B + 7 ' 1) Built_Layer_Array() & Initialize Depth Increment (5 functions)
        Part_B = Part_B + 1 ' 2) Calculate_Geostatic_Vertical_Stress()
        Part_B = Part_B + 1 ' 3) Specify_SlopeZone(Geostatic_Stress)
        Part_B = Part_B + 2 ' 4) Side_Shear_Stress_Func_fz & Tip_Pile_Unit_Resistanc_Func_qz
        Part_B = Part_B + 2 ' 5) Re_Built_Side_Shear_Stress_Tip_Unit_Resistance
        Part_B = Part_B + 1 ' 6) Check_Pile_Pullout (Static, Optimun, Non-Optimum)
        Part_B = Part_B + 1 ' 7) Calculate_Bitumen_Zone_Pull_Out_Force
        Part_B = Part_B + 2 ' 8) Calculate_Geostatic_Stress_Pile
        Part_B = Part_B + 1 ' 9) Calculate_Taper_Effect
        Part_B = Part_B + 9 ' 11) Calcu Reduction_Factor + Calculat_External_Displacement()
        Part_B = Part_B + 6 ' 12) Find Strain Results


        ' B) Final Calcultions Section
        Dim Part_C As Integer = 0
        Part_C = Part_C + 2 ' Initialize_UBC_Structure functions
        Part_C = Part_C + 3 ' 4) Load_Bisymmetry()
        Part_C = Part_C + 8 ' 5) Draw_Pile_Features (Excavation, Pore Pressure, Line Load, Boreholes, etc.)
        Part_C = Part_C + 11 ' 6) Calculate_Settlement_Profile (Also Includes Transition Zone)
        Part_C = Part_C + 9 ' 7) Unfactored/Factored Dimension Output

        Dim MaximumSteps As Integer

        MaximumSteps = 0
        MaximumSteps = MaximumSteps + Part_A
        MaximumSteps = MaximumSteps + Part_B * nLoops
        MaximumSteps = MaximumSteps + Part_C
        ' Adds 2% headroom. MaximumSteps is an Integer, so the product is rounded back to a whole
        ' number. Example: nLoops = 3 gives 2 + 99 + 33 = 134, and 134 * 1.02 = 136.68 is stored
        ' as 137.
        MaximumSteps = MaximumSteps * 1.02 '1 step for updating progress

        Progress(1).Process = "Computing... Please wait."
        Progress(1).Count = 0
        Progress(1).Minimum = 0
        Progress(1).Maximum = MaximumSteps
        frmProgress.Reset_Progress()

        ' The progress form is reset before the first update. The value Update_Progress returns is
        ' stored in the shared Cancel field.
        Cancel = frmProgress.Update_Progress(False)

    End Sub

    ''' <summary>
    ''' Builds LayerLabel from LayerInfo entries 1 to 25, skipping any entry with zero thickness, so
    ''' the labels are packed without gaps. The number of labels built ends up in
    ''' LayerLabel(0).Count.
    ''' </summary>
    Private Sub a6_Build_LayerLabel_Array()

        ' Adopted:      01/16/2008
        ' Revised:      10/29/2011

        cAdmin.AppLog.Add("...Build_LayerLabel_Array()")

        Cancel = frmProgress.Update_Progress(False)

        Dim LayerID As Integer
        Dim GroupID As Integer

        ' Built LayerLabel Array (Prepare for Computation)
        ReDim LayerLabel(25)
        Dim LayerLabelCount As Integer = 0
        For LayerID = 1 To 25
            If LayerInfo(LayerID).Thickness > 0 Then
                LayerLabelCount = LayerLabelCount + 1

                ' 1) Depth of Top Of Layer
                LayerLabel(LayerLabelCount).Depth_Top = LayerInfo(LayerID).Depth_Top

                ' 2) Name - Thickness - Remark
                GroupID = LayerInfo(LayerID).GroupID
                LayerLabel(LayerLabelCount).GroupID = GroupID

                LayerLabel(LayerLabelCount).Name = cVariables.Get_Base_Variable(201, GroupID, 0, 1)
                LayerLabel(LayerLabelCount).Thickness = LayerInfo(LayerID).Thickness

                '5) Short Descripition
                Dim SoilDesc As String = cVariables.Get_Base_Variable(211, GroupID, 0, 1)
                ' A trimmed non-empty soil description is used as the label text, and the
                ' settlement suffix is then cleared. Resistance_Info is only filled in the other
                ' branch, so a described layer keeps the default from the ReDim.
                SoilDesc = Trim(SoilDesc)

                If Len(SoilDesc) > 0 Then
                    LayerLabel(LayerLabelCount).Text = SoilDesc
                    LayerLabel(LayerLabelCount).Settl_Info = ""
                Else
                    ' The fallback text uses the original LayerID, not the packed label index. If
                    ' layer 2 has zero thickness, layer 3 becomes label 2 but is still shown as
                    ' "Layer 3".
                    LayerLabel(LayerLabelCount).Text = "Layer " & LayerID & ": " & LayerInfo(LayerID).Text

                    ' Settlement Information
                    Dim Settlement_Method As String

                    Dim LayerLabel_GroupID As Integer

                    LayerLabel_GroupID = GroupID

                    Settlement_Method = cVariables.Get_Base_Variable(701, LayerLabel_GroupID, 0, 1)

                    ' Only the two named settlement methods add a suffix. For any other method,
                    ' Settl_Info keeps its default.
                    Select Case Settlement_Method
                        Case "Janbu j and modulus number"
                            Dim Janbu_J As String
                            Janbu_J = cVariables.Get_Base_Variable(702, LayerLabel_GroupID, 0, 1)
                            LayerLabel(LayerLabelCount).Settl_Info = " (Janbu j = " & Janbu_J & ")"

                        Case "Conventional E, e0, Cc, Cr"
                            Dim OC_Modulus As String
                            OC_Modulus = cVariables.Get_Base_Variable(703, LayerLabel_GroupID, 0, 1)
                            If OC_Modulus = "Linear" Then
                                LayerLabel(LayerLabelCount).Settl_Info = " (Conventional, Linear)"
                            Else
                                LayerLabel(LayerLabelCount).Settl_Info = " (Conventional, Non-Linear)"
                            End If
                    End Select

                    ' Skin Friction and Bearing Capacity Information
                    Dim Pile_Design_Method As String
                    Dim SandClay As String
                    Pile_Design_Method = cVariables.Get_Base_Variable(133, 110, 0, 1)
                    SandClay = cVariables.Get_Base_Variable(206, LayerLabel_GroupID, 0, 1)

                    Dim vCheck As Boolean
                    vCheck = False
                    ' When the layer interpolates between top and bottom, both values are shown.
                    ' Example: angles 0.25 and 0.35 give "Beta=0.25/0.35"; otherwise only the top
                    ' value is shown.
                    If SandClay = "Interpolate between top and bottom" Then vCheck = True

                    ' Only the "Static" method fills Resistance_Info. Every other method leaves it
                    ' at its default.
                    Select Case Pile_Design_Method
                        Case "Static"
                            Dim Angle(2), Cohesion(2) As String
                            Angle(1) = cVariables.Get_Validated_Variable(228, LayerLabel_GroupID, 0, 1)
                            Angle(2) = cVariables.Get_Validated_Variable(229, LayerLabel_GroupID, 0, 1)
                            Cohesion(1) = cVariables.Get_Validated_Variable(230, LayerLabel_GroupID, 0, 1)
                            Cohesion(2) = cVariables.Get_Validated_Variable(231, LayerLabel_GroupID, 0, 1)
                            If vCheck = True Then
                                Angle(0) = "Beta=" & Angle(1) & "/" & Angle(2)
                                Cohesion(0) = "c'=" & Cohesion(1) & "/" & Cohesion(2)
                            Else
                                Angle(0) = "Beta=" & Angle(1)
                                Cohesion(0) = "c'=" & Cohesion(1)
                            End If
                            LayerLabel(LayerLabelCount).Resistance_Info = " (" & Angle(0) & ", " & Cohesion(0) & ")"
                    End Select

                End If
            End If
        Next LayerID
        ' The count goes into element 0, following the same convention the other arrays use for
        ' their totals.
        LayerLabel(0).Count = LayerLabelCount
    End Sub

End Class
