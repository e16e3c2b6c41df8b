' Stores stresses at one plan point for each mesh depth, then combines the stored rows into total
' and bearing stresses for each depth and time step. b08 integrates each type-4 data increment,
' and b09 integrates the pile group once on the final loop. Each keeps the nonzero M1 stress at
' every depth as a result row, with CalcID 103 from b08 and 105 from b09. b10 reads these rows
' back with other stored rows (CalcID 101, 102, 104) and writes CalcIDs 200 to 203. All three
' reuse the single scratch record CalculationInfo(1) for every write, so b08 and b09 must run
' before b10 for their stresses to be included.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Partial Public Class clsAnalysis

#Region "Compute Stresses"

    Private Sub b08_Compute_Load_Stresses()
        '******************************************************************************
        '   Function Compute_Load_Stresses
        '
        '
        '******************************************************************************

        AppLog.Add("...Compute_Load_Stresses()")

        ' The progress form is refreshed and its returned flag is kept in the shared Cancel field;
        ' this routine does not read it.
        Cancel = frmProgress.Update_Progress(False)

        '---------------------------------------------------------------------------

        Dim IncrID As Integer

        Dim ExcvSuccess As Boolean
        Dim Success As String

        ' The bounds 0 to 3 allow the array to be indexed by the M1 method index.
        Dim Stress(3) As Double

        ' Element 0 of DataInfo holds the entry count, so real entries start at 1.
        For IncrID = 1 To DataInfo(0).Count

            If DataInfo(IncrID).Type = 4 Then

                Dim ExcvID As Integer
                ExcvID = DataInfo(IncrID).GroupID
                ' An empty string from the integration means this increment has nothing to store,
                ' and it is skipped.
                Success = Integrate_Load_Excv(ExcvID, IncrID, True, 0)

                If Success <> "" Then

                    Dim MeshT As Integer
                    Dim MeshX As Integer
                    Dim MeshY As Integer
                    Dim MeshZ As Integer
                    Dim ZIndex As Integer

                    Dim XYID As Integer

                    ' ReDim rebuilds the scratch record, so no field from the previous increment
                    ' carries over.
                    ReDim CalculationInfo(1)

                    CalculationInfo(1).CalcID = 103
                    CalculationInfo(1).GroupID = ExcvID

                    ' CInt rounds to the nearest integer, with halves going to the even value, so
                    ' a time of 2.5 becomes 2.
                    MeshT = CInt(DataInfo(IncrID).Time)
                    CalculationInfo(1).MeshT = MeshT
                    Update_GroupInfo_Array(DataInfo(IncrID).Text, ExcvID, 103, MeshT, 0)

                    XYID = 1
                    CalculationInfo(1).XYID = XYID

                    ' Only the single point in XYCoord is evaluated, and it is always stored under
                    ' XYID 1.
                    MeshX = XYCoord(1)
                    MeshY = XYCoord(2)

                    ' MeshInfo(0).Z holds the number of depths, and each later element holds one
                    ' depth value.
                    For ZIndex = 1 To MeshInfo(0).Z

                        MeshZ = MeshInfo(ZIndex).Z
                        CalculationInfo(1).MeshZ = MeshZ
                        Stress = zCalc_Shape_Stress(MeshX, MeshY, MeshZ, ExcvSuccess, 0)

                        ' Zero stresses are not written, and b10 starts its sums at zero, so a
                        ' missing row has the same effect as a stored zero.
                        If Not (Stress(M1) = 0) Then

                            CalculationInfo(1).MethodID = M1
                            CalculationInfo(1).Value = Stress(M1)
                            cUser_Results.Set_Data_To_tResults(1)

                        End If

                    Next ZIndex

                    ' The footprint is recorded only when ExcvSuccess is True after the loop over
                    ' all depths; b10 reads it back to decide whether load stress counts at the
                    ' excavation level itself.
                    If ExcvSuccess Then
                        cUser_Results.Set_Data_To_tFootprint(ExcvID, XYID, ExcvSuccess)
                    End If

                End If

            End If

        Next IncrID

    End Sub

    ''' <summary>
    ''' Does the same work as b08 for the pile group, but does it once and records the results under
    ''' CalcID 105.
    ''' </summary>
    Private Sub b09_Compute_Pile_Group_Stresses(ByVal LoopID As Integer)
        '******************************************************************************
        '   Function Compute_Pile_Group_Stresses
        '
        '
        '******************************************************************************

        AppLog.Add("...Compute_Pile_Group_Stresses()")

        Cancel = frmProgress.Update_Progress(False)

        '---------------------------------------------------------------------------

        '   Make sure that this is the last loop (put first for MEX cable casing and Ground water in Kulhawy)...

        If LoopID < nLoops Then Exit Sub

        Dim Pile_Group_Text As String
        Dim PileGroupSuccess As Boolean
        Dim PGLID As Integer
        Dim Success As String

        Dim Stress(3) As Double

        PGLID = 105
        ' The text fetched here is used only as the label when the group is registered.
        Pile_Group_Text = cVariables.Get_Base_Variable(876, PileGroupID, 0, 1)

        Success = Integrate_Pile_Group(PileGroupID, True, Pile_Group_Depth)

        If Success <> "" Then

            Dim MeshX As Integer
            Dim MeshY As Integer
            Dim MeshZ As Integer
            Dim ZIndex As Integer

            Dim XYID As Integer

            ReDim CalculationInfo(1)

            CalculationInfo(1).CalcID = PGLID
            CalculationInfo(1).GroupID = PileGroupID

            ' A fixed MeshT is used for both the result rows and the group registration. b10
            ' counts CalcID 105 rows only at a time step equal to their MeshT, so these rows
            ' contribute only at a mesh time equal to this value.
            CalculationInfo(1).MeshT = 3650001
            Update_GroupInfo_Array(Pile_Group_Text, PileGroupID, PGLID, 3650001, 0)

            XYID = 1
            CalculationInfo(1).XYID = XYID

            MeshX = XYCoord(1)
            MeshY = XYCoord(2)

            For ZIndex = 1 To MeshInfo(0).Z

                MeshZ = MeshInfo(ZIndex).Z
                CalculationInfo(1).MeshZ = MeshZ
                Stress = zCalc_Shape_Stress(MeshX, MeshY, MeshZ, PileGroupSuccess, 0)

                If Not (Stress(M1) = 0) Then

                    CalculationInfo(1).MethodID = M1
                    CalculationInfo(1).Value = Stress(M1)
                    cUser_Results.Set_Data_To_tResults(1)

                End If

            Next ZIndex

            Cancel = frmProgress.Update_Progress(False)

            If PileGroupSuccess Then
                cUser_Results.Set_Data_To_tFootprint(PileGroupID, XYID, PileGroupSuccess)
            End If

        End If

    End Sub

#End Region

#Region "Compute Effective Stresses"

    Private Sub b10_Compute_Effective_Stresses()
        '******************************************************************************
        '   Compute_Effective_Stresses
        '******************************************************************************

        AppLog.Add("...Compute_Effective_Stresses()")

        Cancel = frmProgress.Update_Progress(False)

        '---------------------------------------------------------------------------

        Dim Result As Integer
        Dim XYID As Integer
        Dim GID As Integer
        Dim TID As Integer
        Dim ZIndex As Integer
        Dim TIndex As Integer

        Dim MeshT As Integer

        Dim TIndex2 As Integer

        Dim Count As Integer = 0
        Dim Total_Stress(,) As Double

        Dim Pore_Pressure() As Double
        Dim Varied_Stress() As Double
        Dim Load_Stress() As Double
        Dim Pile_Stress() As Double
        Dim PGL_Stress() As Double

        Dim Total_Bearing(1, 3) As Double
        Dim Effective_Bearing() As Double

        Dim Excavated As Boolean
        Dim LastZID As Integer
        Dim Filled As Boolean

        ' XYID is set once on the scratch record. GroupID and MeshZ change for each depth, MeshT
        ' changes for each time step, and the method, calc and value fields are set before each
        ' write.
        ReDim CalculationInfo(1)
        XYID = 1
        CalculationInfo(1).XYID = XYID

        For ZIndex = 1 To MeshInfo(0).Z

            CalculationInfo(1).GroupID = MeshInfo(ZIndex).ZLID
            CalculationInfo(1).MeshZ = MeshInfo(ZIndex).Z
            ' The stored rows for this point and depth are loaded into ResultsInfo once, and Count
            ' of them are reused for every time step below.
            Count = cUser_Results.Get_Stresses_From_tResults(XYID, MeshInfo(ZIndex).Z)

            For TIndex = 1 To MeshInfo(0).T

                CalculationInfo(1).MeshT = MeshInfo(TIndex).T

                Excavated = False
                ' A positive LastZID means the point is excavated at this time. Depths are then
                ' compared against it: depths at or above it lose most of their stresses, and
                ' depths below it keep them.
                LastZID = cUser_Results.Get_Data_From_tExcavations(XYID, MeshInfo(ZIndex).Z, MeshInfo(TIndex).T)
                If LastZID > 0 Then Excavated = True

                ' These arrays are rebuilt at every time step, so the sums restart at zero.
                ReDim Total_Stress(1, 3)

                ReDim Varied_Stress(0)
                ReDim Pore_Pressure(0)
                ReDim Pile_Stress(0)
                ReDim Load_Stress(0)
                ReDim PGL_Stress(0)

                '   Now compute effective stresses...

                For Result = 1 To Count
                    With ResultsInfo(Result)
                        TID = .MeshT
                        GID = .GroupID
                        MeshT = .MeshT
                    End With
                    Select Case ResultsInfo(Result).CalcID

                        Case 101        'Ko stress...

                            ' If several Ko rows are present, the last one replaces the others.
                            ' The Ko stress is cleared at excavated depths.
                            Varied_Stress(0) = ResultsInfo(Result).Value
                            If MeshInfo(ZIndex).Z <= LastZID Then Varied_Stress(0) = 0

                        Case 103    'Load stress...

                            ' Load stress is cumulative: a row with MeshT 10 is counted at time
                            ' steps 10, 20 and later. When the point is excavated, rows below
                            ' LastZID are always counted, rows at LastZID are counted only if the
                            ' footprint was filled, and rows above it are dropped.
                            If MeshInfo(TIndex).T >= TID Then
                                If Not Excavated Then
                                    Pile_Stress(0) += ResultsInfo(Result).Value
                                Else
                                    If MeshInfo(ZIndex).Z >= LastZID Then        'This also pertains to values on the same Z increment...
                                        If MeshInfo(ZIndex).Z = LastZID Then
                                            Filled = cUser_Results.Get_Data_From_tFootprint(GID, XYID)
                                            If Filled Then Pile_Stress(0) += ResultsInfo(Result).Value
                                        Else
                                            Pile_Stress(0) += ResultsInfo(Result).Value
                                        End If
                                    End If
                                End If
                            End If

                        Case 104

                            ' These rows count only at their own time step. When the depth is at
                            ' or above LastZID, the running sum is zeroed, so for Z 3 and LastZID
                            ' 5 the sum is 0.
                            If MeshInfo(TIndex).T = MeshT Then
                                Load_Stress(0) += ResultsInfo(Result).Value
                                If MeshInfo(ZIndex).Z <= LastZID Then Load_Stress(0) = 0
                            End If

                        Case 105

                            If MeshInfo(TIndex).T = MeshT Then
                                PGL_Stress(0) += ResultsInfo(Result).Value
                                If MeshInfo(ZIndex).Z <= LastZID Then PGL_Stress(0) = 0
                            End If

                    End Select
                Next Result

                ' Pore pressure is looked up for this time step's PoreT key at depth 0. The actual
                ' depth is passed only when the depth is excavated (Z at or above a positive
                ' LastZID).
                If LastZID <= 0 Then
                    Pore_Pressure(0) = cUser_Results.Get_Pore_From_tResults(PoreT(TIndex), 0)
                Else
                    If MeshInfo(ZIndex).Z <= LastZID Then
                        Pore_Pressure(0) = cUser_Results.Get_Pore_From_tResults(PoreT(TIndex), MeshInfo(ZIndex).Z)
                    Else
                        Pore_Pressure(0) = cUser_Results.Get_Pore_From_tResults(PoreT(TIndex), 0)
                    End If
                End If

                ' Index 0 of Total_Stress excludes the CalcID 105 stress and index 1 includes it,
                ' and only the M1 column is used.
                Total_Stress(0, M1) = Varied_Stress(0) + Pore_Pressure(0) + Pile_Stress(0) + Load_Stress(0)
                Total_Stress(1, M1) = Varied_Stress(0) + Pore_Pressure(0) + Pile_Stress(0) + Load_Stress(0) + PGL_Stress(0)

                ' Only the total without the pile group stress is stored, as CalcID 200.
                If Not (Total_Stress(0, M1) = 0) Then
                    CalculationInfo(1).MethodID = M1
                    CalculationInfo(1).CalcID = 200
                    CalculationInfo(1).Value = Total_Stress(0, M1)
                    cUser_Results.Set_Data_To_tResults(1)
                End If

                '   Compute bearing stress...

                ReDim Effective_Bearing(0)
                ' The last CalcID 102 row whose GroupID equals this step's PoreT key supplies the
                ' bearing value. If no row matches, the value stays 0.
                For TIndex2 = 1 To Count
                    If ResultsInfo(TIndex2).CalcID = 102 Then
                        If ResultsInfo(TIndex2).GroupID = PoreT(TIndex) Then
                            Effective_Bearing(0) = ResultsInfo(TIndex2).Value
                        End If
                    End If
                Next TIndex2

                If Not (Effective_Bearing(0) = 0) Then
                    CalculationInfo(1).MethodID = 123
                    CalculationInfo(1).CalcID = 201
                    CalculationInfo(1).Value = Effective_Bearing(0)
                    cUser_Results.Set_Data_To_tResults(1)
                End If

                ' CalcID 202 is the total minus the bearing, so a total of 150 and a bearing of 40
                ' give 110. It is stored even when CalcID 200 was not, because a zero total with a
                ' bearing of 40 still stores -40.
                Total_Bearing(0, M1) = Total_Stress(0, M1) - Effective_Bearing(0)
                If Not (Total_Bearing(0, M1) = 0) Then
                    CalculationInfo(1).MethodID = M1
                    CalculationInfo(1).CalcID = 202
                    CalculationInfo(1).Value = Total_Bearing(0, M1)
                    cUser_Results.Set_Data_To_tResults(1)
                End If

                ' CalcID 203 is the same subtraction applied to the total that includes the pile
                ' group stress.
                Total_Bearing(1, M1) = Total_Stress(1, M1) - Effective_Bearing(0)
                If Not (Total_Bearing(1, M1) = 0) Then
                    CalculationInfo(1).MethodID = M1
                    CalculationInfo(1).CalcID = 203
                    CalculationInfo(1).Value = Total_Bearing(1, M1)
                    cUser_Results.Set_Data_To_tResults(1)
                End If

            Next TIndex
        Next ZIndex

    End Sub

#End Region

End Class
