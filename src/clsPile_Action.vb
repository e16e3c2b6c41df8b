' Edits and derives pile profile data stored through cVariables. Each profile row is six values,
' variables 825 to 830, indexed by ArrayID from 1. Variable 824 at ArrayID 0 holds the row count.
' Insert, delete and sort move whole rows and depend on 824 being correct when they start, and
' insert, delete and clear rewrite 824 when they finish. Calculate_Areas derives area values from
' a dimension, and Re_Calculate_All_Areas runs it over the single set and then every row, while
' Set_Visibility adjusts form 11's grid through the shared InputInfo, VariableInfo and RevVarID
' tables.
Option Explicit On

Public Class clsPile_Action

    ''' <summary>
    ''' Shows every field named in the first column of form 11's rows, then builds a pipe-delimited
    ''' list of IDs to hide. The list comes from values read for this group and for the fixed group
    ''' 110, and the fields are hidden in one pass at the end, so each call starts from a fully
    ''' visible grid.
    ''' </summary>
    Friend Sub Set_Visibility(GroupID As Integer)

        Dim BaseCondition, PCondition, ReferenceType As String
        Dim HideVariables As String = ""
        Dim FormInd As Integer = 11

        For Ind = 1 To InputInfo(FormInd, 0).Count
            Dim VarID1 As Integer = InputInfo(FormInd, Ind).VarID1
            Dim FieldInd As Integer = RevVarID(VarID1)
            VariableInfo(FieldInd).Visible = True
        Next

        BaseCondition = cVariables.Get_Base_Variable(VariableID:=814, GroupID:=GroupID, ArrayID:=0, CBID:=1)

        ReferenceType = cVariables.Get_Base_Variable(VariableID:=813, GroupID:=GroupID, ArrayID:=0, CBID:=1)


        ' When the 814 value is "User defined", rows whose first column is 1825 or 825 get their
        ' column variables rewritten. The 813 value picks a five-column set (827 to 830, or 1827
        ' to 1830) or a four-column set that includes 826 or 1826, and unused columns are set to
        ' 0. Otherwise no row is rewritten and the layout stays as an earlier call left it.
        If BaseCondition = "User defined" Then
            For i2 = 1 To InputInfo(FormInd, 0).Count
                Dim VarID1 As Integer = InputInfo(FormInd, i2).VarID1

                Select Case VarID1
                    Case 1825
                        If ReferenceType = "User defined" Then
                            InputInfo(FormInd, i2).VarID1 = 1825
                            InputInfo(FormInd, i2).VarID2 = 1827
                            InputInfo(FormInd, i2).VarID3 = 1828
                            InputInfo(FormInd, i2).VarID4 = 1829
                            InputInfo(FormInd, i2).VarID5 = 1830
                            InputInfo(FormInd, i2).VarID6 = 0
                            InputInfo(FormInd, i2).VarID7 = 0
                        Else
                            InputInfo(FormInd, i2).VarID1 = 1825
                            InputInfo(FormInd, i2).VarID2 = 1826
                            InputInfo(FormInd, i2).VarID3 = 1829
                            InputInfo(FormInd, i2).VarID4 = 1830
                            InputInfo(FormInd, i2).VarID5 = 0
                            InputInfo(FormInd, i2).VarID6 = 0
                            InputInfo(FormInd, i2).VarID7 = 0
                        End If
                    Case 825
                        If ReferenceType = "User defined" Then
                            InputInfo(FormInd, i2).VarID1 = 825
                            InputInfo(FormInd, i2).VarID2 = 827
                            InputInfo(FormInd, i2).VarID3 = 828
                            InputInfo(FormInd, i2).VarID4 = 829
                            InputInfo(FormInd, i2).VarID5 = 830
                            InputInfo(FormInd, i2).VarID6 = 0
                            InputInfo(FormInd, i2).VarID7 = 0
                        Else
                            InputInfo(FormInd, i2).VarID1 = 825
                            InputInfo(FormInd, i2).VarID2 = 826
                            InputInfo(FormInd, i2).VarID3 = 829
                            InputInfo(FormInd, i2).VarID4 = 830
                            InputInfo(FormInd, i2).VarID5 = 0
                            InputInfo(FormInd, i2).VarID6 = 0
                            InputInfo(FormInd, i2).VarID7 = 0
                        End If
                End Select
            Next
        End If


        ' The method choice is read from group 110 whatever GroupID was passed. Each case relabels
        ' field 1770 and hides the parameter fields it does not use; an unlisted value leaves the
        ' label unchanged and hides none of 1770 to 1778.
        PCondition = cVariables.Get_Base_Variable(VariableID:=133, GroupID:=110, ArrayID:=0, CBID:=1)

        Select Case PCondition
            Case "Static"
                VariableInfo(RevVarID(1770)).Definition = "Resistance Parameters"
                HideVariables = HideVariables & "1770|1771|1772|1773|1774|1775|1776|1777|1778|"

            Case "Eslami & Fellenius (CPTu)"
                VariableInfo(RevVarID(1770)).Definition = "Resistance Parameters: Eslami-Fellenius (CPTu)"
                HideVariables = HideVariables & "1771|1772|1775|1776|1777|1778|"
            Case "Schmertmann & Nottingham (CPT)"
                VariableInfo(RevVarID(1770)).Definition = "Resistance Parameters: Schmertmann-Nottingham (CPT)"
                HideVariables = HideVariables & "1772|1773|1774|1776|1777|1778|"
            Case "deRuiter & Beringen - Dutch (CPT)"
                VariableInfo(RevVarID(1770)).Definition = "Resistance Parameters: deRuiter-Beringen, Dutch (CPT)"
                HideVariables = HideVariables & "1771|1772|1773|1774|1778|"
            Case "Bustamente - LCPC (CPT)"
                VariableInfo(RevVarID(1770)).Definition = "Resistance Parameters: Bustamente, LCPC (CPT)"
                HideVariables = HideVariables & "1773|1774|1775|1776|1777|1778|"


            ' Both SPT names get the same label and hide the same fields.
            Case "Meyerhof (SPT)", "N-Index (SPT)"
                VariableInfo(RevVarID(1770)).Definition = "Resistance Parameters: Meyerhof (SPT)"
                HideVariables = HideVariables & "1771|1773|1774|1775|1776|1777|"


            Case "Decourt (SPT)"
                VariableInfo(RevVarID(1770)).Definition = "Resistance Parameters: Decourt (SPT)"
                HideVariables = HideVariables & "1771|1773|1774|1775|1776|1777|"


            Case "O'Neill & Reese (SPT)"
                VariableInfo(RevVarID(1770)).Definition = "Resistance Parameters: O'Neill & Reese (SPT)"
                HideVariables = HideVariables & "1771|1772|1773|1774|1775|1776|1777|"


        End Select


        ' Only one of two field sets is hidden. With "User defined" the 1815 to 1820 fields go;
        ' otherwise 1821, 1824, 1825 and 825 go, plus 1816 or 1817 and 1818 depending on the 813
        ' value.
        If BaseCondition = "User defined" Then
            HideVariables = HideVariables & "1815" & "|"
            HideVariables = HideVariables & "1816" & "|"
            HideVariables = HideVariables & "1817" & "|"
            HideVariables = HideVariables & "1818" & "|"
            HideVariables = HideVariables & "1819" & "|"
            HideVariables = HideVariables & "1820" & "|"

        Else
            HideVariables = HideVariables & "1821" & "|"
            HideVariables = HideVariables & "1824" & "|"
            HideVariables = HideVariables & "1825" & "|"
            HideVariables = HideVariables & "825" & "|"
            Select Case ReferenceType
                Case "User defined"
                    HideVariables = HideVariables & "1816" & "|"
                Case Else
                    HideVariables = HideVariables & "1817" & "|"
                    HideVariables = HideVariables & "1818" & "|"
            End Select
        End If

        ' The empty "User defined" case keeps 1812 visible; every other value hides it.
        Select Case ReferenceType
            Case "User defined"
            Case Else
                HideVariables = HideVariables & "1812" & "|"

        End Select

        ' Each ID is appended with a trailing pipe, so Split yields an empty last element, e.g.
        ' "1812|" gives "1812" and "". The length check skips such entries before CInt.
        If Len(HideVariables) > 0 Then
            Dim AID() As String = HideVariables.Split("|")
            For i3 = 0 To AID.Count - 1
                If Len(AID(i3)) > 0 Then
                    Dim TempID As Integer = CInt(AID(i3))
                    Dim FieldInd = RevVarID(TempID)
                    VariableInfo(FieldInd).Visible = False
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Inserts a zeroed row at ArrayID for any Where other than "Below", or at ArrayID + 1 for
    ''' "Below", shifting later rows up one and incrementing the count. Example: 3 rows, ArrayID 2,
    ''' "Below": StartArray is 3, row 3 moves to 4, row 3 is zeroed and the count becomes 4.
    ''' </summary>
    Friend Sub Add_New_Record(ArrayID As Integer, Where As String, GroupID As Integer)
        Dim VariableIDs() As Integer = {825, 826, 827, 828, 829, 830}
        Dim GroupVariables(5) As Double
        Dim NumberArrays As Integer = cVariables.Get_Base_Variable(VariableID:=824, GroupID:=GroupID, ArrayID:=0, CBID:=1)


        Dim StartArray As Integer = ArrayID
        If Where = "Below" Then StartArray = StartArray + 1

        ' Copies from the last row backwards so each row is moved before its target slot is
        ' overwritten; copying forwards would repeat one row into every later slot.
        For i1 = NumberArrays To StartArray Step -1
            For i2 = 0 To 5
                GroupVariables(i2) = cVariables.Get_Base_Variable(VariableID:=VariableIDs(i2), GroupID:=GroupID, ArrayID:=i1, CBID:=1)
            Next
            For i2 = 0 To 5
                Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=GroupVariables(i2), VariableID:=VariableIDs(i2), GroupID:=GroupID, ArrayID:=i1 + 1, CBID:=1)
            Next
        Next
        For i2 = 0 To 5
            Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=0, VariableID:=VariableIDs(i2), GroupID:=GroupID, ArrayID:=StartArray, CBID:=1)
        Next
        Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=NumberArrays + 1, VariableID:=824, GroupID:=GroupID, ArrayID:=0, CBID:=1)

    End Sub


    ''' <summary>
    ''' Removes row ArrayID by shifting later rows down, zeroing the freed last slot and
    ''' decrementing the count, and returns the row to select afterwards. With one row it zeroes
    ''' that row, keeps the count at 1 and returns 1, so the profile never reaches zero rows.
    ''' Example: 4 rows, delete row 4: the shift loop does nothing, slot 4 is zeroed, the count
    ''' becomes 3 and the returned 4 is clamped to 3.
    ''' </summary>
    Friend Function Delete_Record(ArrayID As Integer, GroupID As Integer) As Integer
        Dim VariableIDs() As Integer = {825, 826, 827, 828, 829, 830}

        Dim GroupVariables(5) As Double
        Dim NumberArrays As Integer = cVariables.Get_Base_Variable(VariableID:=824, GroupID:=GroupID, ArrayID:=0, CBID:=1)

        Delete_Record = 0

        If NumberArrays = 1 Then
            For i2 = 0 To 5
                Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=0, VariableID:=VariableIDs(i2), GroupID:=GroupID, ArrayID:=NumberArrays, CBID:=1)
            Next
            Delete_Record = 1
            Exit Function
        End If

        For i1 = ArrayID To NumberArrays - 1
            For i2 = 0 To 5
                GroupVariables(i2) = cVariables.Get_Base_Variable(VariableID:=VariableIDs(i2), GroupID:=GroupID, ArrayID:=i1 + 1, CBID:=1)
            Next
            For i2 = 0 To 5
                Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=GroupVariables(i2), VariableID:=VariableIDs(i2), GroupID:=GroupID, ArrayID:=i1, CBID:=1)
            Next
        Next


        For i2 = 0 To 5
            Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=0, VariableID:=VariableIDs(i2), GroupID:=GroupID, ArrayID:=NumberArrays, CBID:=1)
        Next

        Dim NewNumberArrays As Integer = NumberArrays - 1
        Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=NewNumberArrays, VariableID:=824, GroupID:=GroupID, ArrayID:=0, CBID:=1)

        Delete_Record = ArrayID
        If Delete_Record > NewNumberArrays Then Delete_Record = NewNumberArrays

    End Function

    ''' <summary>
    ''' Asks twice and returns False on the first No without touching data. GroupVariables is never
    ''' filled, so its elements keep the Double default of 0 and every row up to the old count is
    ''' zeroed. The count is then set to 1, leaving one empty row.
    ''' </summary>
    Friend Function Delete_All_Records(GroupID As Integer) As Boolean
        Delete_All_Records = False
        Dim VariableIDs() As Integer = {825, 826, 827, 828, 829, 830}
        Dim GroupVariables(5) As Double

        Dim msg As String = ""

        msg = msg & "Do you want to reset pile profile?"
        Dim R1 As MsgBoxResult = MsgBox(msg, MsgBoxStyle.YesNo, "Reset Pile Profile")
        If R1 = vbNo Then Exit Function

        msg = "Are you sure?  This action cannot be undone."
        R1 = MsgBox(msg, MsgBoxStyle.YesNo, "Reset Pile Profile")
        If R1 = vbNo Then Exit Function

        Dim NumberArrays As Integer = cVariables.Get_Base_Variable(VariableID:=824, GroupID:=GroupID, ArrayID:=0, CBID:=1)

        For i1 = 1 To NumberArrays
            For i2 = 0 To 5
                Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=GroupVariables(i2), VariableID:=VariableIDs(i2), GroupID:=GroupID, ArrayID:=i1, CBID:=1)
            Next
        Next

        Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=1, VariableID:=824, GroupID:=GroupID, ArrayID:=0, CBID:=1)

        Delete_All_Records = True

    End Function

    ''' <summary>
    ''' Reorders rows by ascending 825 value and returns the new position of the row that was at
    ''' ArrayID. Returns 0 when there are fewer than two rows or when ArrayID matches no original
    ''' row.
    ''' </summary>
    Friend Function Sort_Profile_By_Depth(ArrayID As Integer, GroupID As Integer) As Integer

        Dim JD As Double = 0
        Dim DepthP As Double = 0

        Dim DiameterP As Double = 0

        Dim dimSA As Double = 0
        Dim dimArea As Double

        Dim dimPerimeter As Double
        Dim dimToeArea As Double

        Dim i1 As Integer
        Dim i3 As Integer

        Sort_Profile_By_Depth = 0

        i1 = Global.UniPile5.cVariables.Get_Base_Variable(VariableID:=824, GroupID:=GroupID, ArrayID:=0, CBID:=1)

        If i1 < 2 Then Exit Function


        Dim SL As New ArrayList


        Dim L1 As New ArrayList
        Dim L2 As New ArrayList
        Dim L3 As New ArrayList
        Dim L4 As New ArrayList
        Dim L5 As New ArrayList
        Dim L6 As New ArrayList


        For i2 = 1 To i1

            DepthP = cVariables.Get_Base_Variable(VariableID:=825, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            DiameterP = cVariables.Get_Base_Variable(VariableID:=826, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            dimSA = cVariables.Get_Base_Variable(VariableID:=827, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            dimPerimeter = cVariables.Get_Base_Variable(VariableID:=828, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            dimArea = cVariables.Get_Base_Variable(VariableID:=829, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            dimToeArea = cVariables.Get_Base_Variable(VariableID:=830, GroupID:=GroupID, ArrayID:=i2, CBID:=1)

            '1001 limit is the number of arrays (1000) + 1
            JD = (CLng(DepthP * 1000)) + (i2 / 1000)
            ' Each key packs the depth scaled by 1000 and rounded to a whole number with the
            ' original row number divided by 1000 as a fraction. Example: row 3 at depth 2.5 gives
            ' 2500.003. Equal depths then sort by original row, so ties keep their order.
            SL.Add(JD)

            L1.Add(DepthP)
            L2.Add(DiameterP)
            L3.Add(dimSA)
            L4.Add(dimPerimeter)
            L5.Add(dimArea)
            L6.Add(dimToeArea)


        Next


        SL.Sort()


        ' Rows are rewritten in place from the L1 to L6 snapshots taken before any write, so no
        ' source value is lost when a slot is overwritten.
        For i2 = 1 To i1 'pile array size

            JD = SL(i2 - 1)

            ' Truncation recovers the scaled depth, and the fraction times 1000, rounded by CInt,
            ' recovers the original row. Example: 2500.003 gives 2500 and row 3, so element 2 of
            ' each list supplies that row's values.
            DepthP = Math.Truncate(JD)
            i3 = CInt((JD - DepthP) * 1000)

            cVariables.Set_Base_Variable(New_Value:=L1(i3 - 1), VariableID:=825, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            cVariables.Set_Base_Variable(New_Value:=L2(i3 - 1), VariableID:=826, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            cVariables.Set_Base_Variable(New_Value:=L3(i3 - 1), VariableID:=827, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            cVariables.Set_Base_Variable(New_Value:=L4(i3 - 1), VariableID:=828, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            cVariables.Set_Base_Variable(New_Value:=L5(i3 - 1), VariableID:=829, GroupID:=GroupID, ArrayID:=i2, CBID:=1)
            cVariables.Set_Base_Variable(New_Value:=L6(i3 - 1), VariableID:=830, GroupID:=GroupID, ArrayID:=i2, CBID:=1)

            ' Tracks where the caller's row ended up, e.g. if original row 3 sorts first, an
            ' ArrayID of 3 returns 1.
            If ArrayID = i3 Then Sort_Profile_By_Depth = i2

        Next


        Exit Function

    End Function

    ''' <summary>
    ''' Derives side, area and toe values from the dimension in variable VarID, divided by 1000 to
    ''' match the m2 comments. VarID 816 writes 817 to 819 at ArrayID 0, and 826 writes 827 to 829
    ''' at the given row. Returns False without writing when the 813 value is "User defined". Any
    ''' other VarID computes but writes nothing yet still returns True, and an unlisted shape writes
    ''' zeros.
    ''' </summary>
    Friend Function Calculate_Areas(VarID As Integer, GroupID As Integer, ArrayID As Integer) As Boolean
        Dim DiaA, DimArea, DimSideArea, DimToeArea As Double
        Dim TotalShape As String


        Calculate_Areas = False

        TotalShape = Global.UniPile5.cVariables.Get_Base_Variable(VariableID:=813, GroupID:=GroupID, ArrayID:=0, CBID:=1)


        If TotalShape = "User defined" Then
            Exit Function
        Else


            DiaA = CDbl(Global.UniPile5.cVariables.Get_Base_Variable(VariableID:=VarID, GroupID:=GroupID, ArrayID:=ArrayID, CBID:=1))
            DimSideArea = 0
            DimArea = 0
            DimToeArea = 0

            Dim Angle1a As Double
            Dim Angle2a As Double

            Select Case TotalShape

                Case "Round"
                    DimSideArea = (DiaA / 1000) * Math.PI   'Area Dimension in M2 for the depth of the pile
                    DimArea = ((DiaA / 1000) ^ 2 * Math.PI) / 4    'Area Dimension in M2 for the depth of the pile
                    DimToeArea = ((DiaA / 1000) ^ 2 * Math.PI) / 4   'Toe Area Dimension in M2 for the depth of the pile


                Case "Square"
                    DimSideArea = 4 * DiaA / 1000  'Area Dimension in M2 for the depth of the pile
                    DimArea = (DiaA / 1000) ^ 2  'Area Dimension in M2 for the depth of the pile
                    DimToeArea = (DiaA / 1000) ^ 2  'Toe Area Dimension in M2 for the depth of the pile


                ' Numb is 12 for "Hexagonal" and 16 for both octagonal spellings. TR is Rad times
                ' sin over sin of the complementary angle, a2 = TR*Rad/2, and both scale by Numb.
                ' Example: DiaA 600, Numb 12: Rad 0.3, TR = 0.3*0.5/0.866 ≈ 0.1732, side ≈ 2.078,
                ' area ≈ 0.026*12 ≈ 0.312.
                Case "Hexagonal", "Octagonal", "Octogonal"

                    Dim Numb As Integer = 0
                    If TotalShape = "Hexagonal" Then
                        Numb = 12
                    Else : Numb = 16
                    End If

                    Dim Rad As Double
                    Dim TR As Double
                    Dim a2 As Double

                    Rad = ((DiaA / 2) / 1000)
                    Angle1a = (360 / Numb) * Math.PI / 180
                    Angle2a = (90 - (360 / Numb)) * Math.PI / 180

                    TR = (Rad * (Math.Sin(Angle1a))) / Math.Sin(Angle2a)
                    a2 = (TR * Rad) / 2
                    DimSideArea = TR * Numb
                    DimArea = a2 * Numb
                    DimToeArea = a2 * Numb

            End Select

            Select Case VarID
                Case 816
                    Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=DimSideArea, VariableID:=817, GroupID:=GroupID, ArrayID:=0, CBID:=1)
                    Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=DimArea, VariableID:=818, GroupID:=GroupID, ArrayID:=0, CBID:=1)
                    Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=DimToeArea, VariableID:=819, GroupID:=GroupID, ArrayID:=0, CBID:=1)

                Case 826

                    Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=DimSideArea, VariableID:=827, GroupID:=GroupID, ArrayID:=ArrayID, CBID:=1)
                    Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=DimArea, VariableID:=828, GroupID:=GroupID, ArrayID:=ArrayID, CBID:=1)
                    Global.UniPile5.cVariables.Set_Base_Variable(New_Value:=DimToeArea, VariableID:=829, GroupID:=GroupID, ArrayID:=ArrayID, CBID:=1)

            End Select

            Calculate_Areas = True

        End If

    End Function

    ''' <summary>
    ''' Returns False with no writes when the 813 value is "User defined" or the user answers No.
    ''' Otherwise it recalculates the single 816 set, then each row from 1 to the 824 count,
    ''' ignoring each Calculate_Areas result.
    ''' </summary>
    Friend Function Re_Calculate_All_Areas(GroupID As Integer) As Boolean
        Dim Type As String
        Dim PArraySize As Integer
        Dim msg As String
        Dim FlagSeries As Integer


        Re_Calculate_All_Areas = False
        Type = Global.UniPile5.cVariables.Get_Base_Variable(VariableID:=813, GroupID:=GroupID, ArrayID:=0, CBID:=1)
        If Type = "User defined" Then Exit Function

        msg = ""
        msg = msg & "Change in pile shape.  Do you want to re-calculate pile toe area based on pile diameter?"
        Dim R1 As MsgBoxResult = MsgBox(msg, MsgBoxStyle.YesNo, "Pile shape")
        If R1 = vbNo Then Exit Function

        Calculate_Areas(VarID:=816, GroupID:=GroupID, ArrayID:=0)

        PArraySize = cVariables.Get_Base_Variable(VariableID:=824, GroupID:=GroupID, ArrayID:=0, CBID:=1)

        For FlagSeries = 1 To PArraySize
            Calculate_Areas(VarID:=826, GroupID:=GroupID, ArrayID:=FlagSeries)

        Next

        Re_Calculate_All_Areas = True
    End Function

    ''' <summary>
    ''' Builds the embedment text from a validated value plus a unit label. For an 814 value of
    ''' "Uniform" the value comes from 815; otherwise it is the 825 value of the deepest row.
    ''' </summary>
    Friend Function Get_Pile_Embedment_Label() As String
        Dim ReturnValue As String
        Dim Shape As String
        Dim ArraySize As Integer
        Dim WDepth As Double

        ' PileID is shared state. When it is 0 it is set from the first TreeInfo entry named
        ' "frmPile" and stays set for later calls; if no entry matches it stays 0 and group 0 is
        ' read.
        If PileID = 0 Then
            For FIndex = 1 To TreeInfo(0).Count
                If TreeInfo(FIndex).Name = "frmPile" Then
                    PileID = TreeInfo(FIndex).GroupID
                    Exit For
                End If
            Next
        End If

        ReturnValue = ""
        Shape = Global.UniPile5.cVariables.Get_Base_Variable(VariableID:=814, GroupID:=PileID, ArrayID:=0, CBID:=1)

        If Shape = "Uniform" Then
            ReturnValue = Global.UniPile5.cVariables.Get_Validated_Variable(815, PileID, 0, 1)
        Else
            ArraySize = cVariables.Get_Base_Variable(VariableID:=824, GroupID:=PileID, ArrayID:=0, CBID:=1)
            Dim MaxDepth As Double = -1
            Dim MaxID As Integer = 1
            ' The strict comparison keeps the first row when depths are equal. MaxDepth starts at
            ' -1, so if no depth exceeds -1, MaxID stays 1.
            For AID = 1 To ArraySize
                WDepth = cVariables.Get_Base_Variable(VariableID:=825, GroupID:=PileID, ArrayID:=AID, CBID:=1)
                If MaxDepth < WDepth Then
                    MaxDepth = WDepth
                    MaxID = AID
                End If

            Next

            ReturnValue = Global.UniPile5.cVariables.Get_Validated_Variable(825, PileID, MaxID, 1)

        End If

        ' The unit always comes from field 815, even when the value was taken from 825.
        ReturnValue = ReturnValue & " " & Global.UniPile5.cVariables.Get_Units_Info(VariableInfo(RevVarID(815)).UnitID, False)
        Get_Pile_Embedment_Label = ReturnValue
    End Function
End Class
