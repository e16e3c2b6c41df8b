''' <summary>
''' Keeps the soil layer input variables of one group consistent after an edit, and decides which of
''' them the input page shows. Layer_Action handles a single changed VarID. It rewrites dependent
''' variables through cVariables.Set_Base_Variable and appends each rewritten ID and its new value
''' to the caller's pipe-separated lists. Set_Visibility rebuilds the Visible flags in VariableInfo
''' from the group's mode settings, such as 206, 701, 703 and 704. Update_All_tz_Names copies a t-z
''' or q-z function name from one group to every layer.
''' </summary>
Public Class clsSoil_Action
    Const kFrom_m As Integer = 1
    Const kTo_m As Integer = 2
    Dim Transfer_Case As Integer = kFrom_m
    ''' <summary>
    ''' Each report adds the target ID plus "|" to VarIDList and its value plus "|" to ValueList, so
    ''' the two lists grow in step. The lists are appended to, not cleared. The Select blocks are
    ''' independent and run in order, so one VarID can trigger a bound adjustment first and a
    ''' top-to-bottom copy after it.
    ''' </summary>
    Friend Sub Layer_Action(ByVal VarID As Integer, ByVal GroupID As Integer, ByRef VarIDList As String, ByRef ValueList As String)
        ' A VarID of zero or below returns at once and leaves both lists untouched.
        If VarID <= 0 Then Exit Sub

        Dim Var1, ValueStr As String
        Dim Value As Double
        Dim Sep As String : Sep = "|"
        Dim Temp As String = ""
        Dim Update1 As Boolean = False
        ' Update1 is True only in interpolation mode. When it is False, the block further down
        ' forces the bottom value of each top/bottom pair to equal the top value.
        If cVariables.Get_Base_Variable(206, GroupID, 0, 1) = "Interpolate between top and bottom" Then Update1 = True

        Dim SM_Method As Boolean = True
        If cVariables.Get_Base_Variable(701, GroupID, 0, 1) <> "Janbu j and modulus number" Then
            SM_Method = False
        End If
        Var1 = cVariables.Get_Base_Variable(702, GroupID, 0, 1)
        ' Variable 702 is parsed whatever VarID is, so it must hold text that CDbl can read. Value
        ' is used only in the VarID = 702 branch.
        Value = CDbl(Var1)

        Dim Linear As Boolean = False
        ' Any setting other than exactly "Non-Linear" counts as linear.
        If cVariables.Get_Base_Variable(703, GroupID, 0, 1) <> "Non-Linear" Then Linear = True

        ' The following blocks tie each ID to a partner at a fixed offset and move the partner so
        ' the edited value wins. Here 740/741 (VarID + 31) may not fall below 709/710. For
        ' example, if 709 is set to 5 while 740 holds 3, then 740 becomes 5 and "740|" and "5|"
        ' are reported.
        Select Case VarID
            Case 709, 710 'ck_c and ck_q
                ValueStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                Var1 = cVariables.Get_Base_Variable(VarID + 31, GroupID, 0, 1)
                If CDbl(Var1) < CDbl(ValueStr) Then
                    Temp = ValueStr
                    cVariables.Set_Base_Variable(Temp, VarID + 31, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID + 31) & Sep
                    ValueList = ValueList & Temp & Sep
                    ' Without interpolation, a 709 edit also forces 741 to the same value; a 710
                    ' edit has no such extra step.
                    If Update1 = False And VarID = 709 Then
                        cVariables.Set_Base_Variable(Temp, VarID + 32, GroupID, 0, 1)
                        VarIDList = VarIDList & (VarID + 32) & Sep
                        ValueList = ValueList & Temp & Sep
                    End If
                End If
        End Select
        Select Case VarID
            ' Mirror of the block above: dropping 740/741 below 709/710 pulls 709/710 down, so 709
            ' <= 740 and 710 <= 741 hold whichever side is edited.
            Case 740, 741 'Emod_c and Emod_q
                ValueStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                Var1 = cVariables.Get_Base_Variable(VarID - 31, GroupID, 0, 1)
                If CDbl(ValueStr) < CDbl(Var1) Then
                    Temp = ValueStr
                    cVariables.Set_Base_Variable(Temp, VarID - 31, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID - 31) & Sep
                    ValueList = ValueList & Temp & Sep
                End If
        End Select

        ' Same lower-bound rule with offset 27: 742/743 are raised to at least 715/716, and the
        ' next block lowers 715/716 when 742/743 drop below them.
        Select Case VarID
            Case 715, 716 'to_ck_c and to_ck_q
                ValueStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                Var1 = cVariables.Get_Base_Variable(VarID + 27, GroupID, 0, 1)
                If CDbl(Var1) < CDbl(ValueStr) Then
                    Temp = ValueStr
                    cVariables.Set_Base_Variable(Temp, VarID + 27, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID + 27) & Sep
                    ValueList = ValueList & Temp & Sep
                End If
        End Select
        Select Case VarID
            Case 742, 743 'to_Emod_c and to_Emod_q
                ValueStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                Var1 = cVariables.Get_Base_Variable(VarID - 27, GroupID, 0, 1)
                If CDbl(ValueStr) < CDbl(Var1) Then
                    Temp = ValueStr
                    cVariables.Set_Base_Variable(Temp, VarID - 27, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID - 27) & Sep
                    ValueList = ValueList & Temp & Sep
                End If
        End Select

        ' Offset-2 pairs: 713/714/719/720 are kept at or above 711/712/717/718. For example, 717 =
        ' 8 with 719 = 6 raises 719 to 8, and the next block lowers 717 when 719 goes below it.
        Select Case VarID
            Case 711, 712, 717, 718 'xfer_ck_c, xfer_ck_q, end_ck_c and end_ck_q
                ValueStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                Var1 = cVariables.Get_Base_Variable(VarID + 2, GroupID, 0, 1)
                If CDbl(Var1) < CDbl(ValueStr) Then
                    Temp = ValueStr
                    cVariables.Set_Base_Variable(Temp, VarID + 2, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID + 2) & Sep
                    ValueList = ValueList & Temp & Sep
                End If
        End Select
        Select Case VarID
            Case 713, 714, 719, 720 'xfer_Emod_c, xfer_Emod_q, end_Emod_c, end_Emod_q 
                ValueStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                Var1 = cVariables.Get_Base_Variable(VarID - 2, GroupID, 0, 1)
                If CDbl(Var1) > CDbl(ValueStr) Then
                    Temp = ValueStr
                    cVariables.Set_Base_Variable(Temp, VarID - 2, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID - 2) & Sep
                    ValueList = ValueList & Temp & Sep
                End If
        End Select

        ' This pair runs the other way: 725/726 are capped at 723/724. So 723 = 4 with 725 = 6
        ' lowers 725 to 4, and the following block raises 723/724 when 725/726 exceed them.
        Select Case VarID
            Case 723, 724 'to_xfer_ck_c and to_xfer_ck_q
                ValueStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                Var1 = cVariables.Get_Base_Variable(VarID + 2, GroupID, 0, 1)
                If CDbl(Var1) > CDbl(ValueStr) Then
                    Temp = ValueStr
                    cVariables.Set_Base_Variable(Temp, VarID + 2, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID + 2) & Sep
                    ValueList = ValueList & Temp & Sep
                End If
        End Select
        Select Case VarID
            Case 725, 726 'to_xfer_Emod_c, to_xfer_Emod_q 
                ValueStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                Var1 = cVariables.Get_Base_Variable(VarID - 2, GroupID, 0, 1)
                If CDbl(Var1) < CDbl(ValueStr) Then
                    Temp = ValueStr
                    cVariables.Set_Base_Variable(Temp, VarID - 2, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID - 2) & Sep
                    ValueList = ValueList & Temp & Sep
                End If
        End Select

        ' When not interpolating, the edited top ID copies its value to the next ID; for example,
        ' 207 = 2.5 sets 208 to 2.5. Only the edited ID is copied here.
        If Update1 = False Then
            Select Case VarID
                Case 207, 209 'top_m and bottom_m
                    Temp = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                    cVariables.Set_Base_Variable(Temp, VarID + 1, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID + 1) & Sep
                    ValueList = ValueList & Temp & Sep
                Case 228, 230, 233, 235, 237 'c_su_m, c_kzma_m, q_su_m, q_kzma_m and SM_E_modulus_m
                    Temp = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                    cVariables.Set_Base_Variable(Temp, VarID + 1, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID + 1) & Sep
                    ValueList = ValueList & Temp & Sep
                Case 705, 707, 709, 711, 713, 715, 717, 719, 723, 725, 740, 742 'xfer_c_m, to_xfer_c_m, ck_c_m, xfer_ck_c_m, xfer_Emod_c_m, to_ck_c_m, end_ck_c_m, end_Emod_c_m, to_xfer_ck_c_m, to_xfer_Emod_c_m, Emod_c_m and to_Emod_c_m
                    Temp = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                    cVariables.Set_Base_Variable(Temp, VarID + 1, GroupID, 0, 1)
                    VarIDList = VarIDList & (VarID + 1) & Sep
                    ValueList = ValueList & Temp & Sep
            End Select
        End If
        ' Changing 203 refreshes the layer array first and then reports the current 204 and 205
        ' values. Neither value is set in this method.
        If VarID = 203 Then
            frmTreeGrid.Update_LayerInfo_Array()
            Temp = cVariables.Get_Base_Variable(204, GroupID, 0, 1)
            VarIDList = VarIDList & 204 & Sep
            ValueList = ValueList & Temp & Sep
            Temp = cVariables.Get_Base_Variable(205, GroupID, 0, 1)
            VarIDList = VarIDList & 205 & Sep
            ValueList = ValueList & Temp & Sep
        End If
        ' The thickness stored in 203 is 205 minus 204, clamped at zero: 204 = 3.5 and 205 = 8
        ' give 4.5, while 205 = 2 gives 0. The layer array is refreshed after 203 is stored, so
        ' the three values reported next are read back after that refresh.
        If VarID = 205 Then
            Dim To_m_Val, Xfer_m_Val, Thickness_Val As Double
            To_m_Val = cVariables.Get_Base_Variable(204, GroupID, 0, 1)
            Xfer_m_Val = cVariables.Get_Base_Variable(205, GroupID, 0, 1)
            Thickness_Val = Xfer_m_Val - To_m_Val
            If Thickness_Val < 0.0# Then Thickness_Val = 0.0#
            cVariables.Set_Base_Variable(Thickness_Val, 203, GroupID, 0, 1)
            frmTreeGrid.Update_LayerInfo_Array()
            Temp = cVariables.Get_Base_Variable(203, GroupID, 0, 1)
            VarIDList = VarIDList & 203 & Sep
            ValueList = ValueList & Temp & Sep
            Temp = cVariables.Get_Base_Variable(204, GroupID, 0, 1)
            VarIDList = VarIDList & 204 & Sep
            ValueList = ValueList & Temp & Sep
            Temp = cVariables.Get_Base_Variable(205, GroupID, 0, 1)
            VarIDList = VarIDList & 205 & Sep
            ValueList = ValueList & Temp & Sep
        End If
        ' Only an exact 1.0 selects "Linear"; any other number, such as 1.5 or 0, selects
        ' "Non-Linear".
        If VarID = 702 Then
            Temp = "Non-Linear"
            If Value = 1.0# Then Temp = "Linear"
            cVariables.Set_Base_Variable(Temp, 703, GroupID, 0, 1)
            VarIDList = VarIDList & 703 & Sep
            ValueList = ValueList & Temp & Sep
        End If
        ' Reverse sync: 702 becomes "1" for a linear setting and "0" otherwise. Linear was read
        ' from 703 before anything in this call changed.
        If VarID = 703 Then
            Temp = 0
            If Linear = True Then Temp = 1
            cVariables.Set_Base_Variable(Temp, 702, GroupID, 0, 1)
            VarIDList = VarIDList & 702 & Sep
            ValueList = ValueList & Temp & Sep
        End If
    End Sub
    ''' <summary>
    ''' Visibility is rebuilt from scratch. Every variable on input page 6 is made visible, then the
    ''' IDs collected in ShortList are hidden, so the final loop decides. The IDs collected here lie
    ''' in the 1000 range, such as 1208 and 1706, and are looked up through RevVarID like any other.
    ''' </summary>
    Friend Sub Set_Visibility(ByVal GroupID As Integer)
        Dim GroupPage, k, m, VarID2 As Integer
        Dim SM_Method As Boolean
        Dim ShortList As String = ""
        Dim ZZ As String
        GroupPage = 6

        ' InputInfo(page, 0).Count holds the page's entry count, and the entries start at 1.
        For k = 1 To InputInfo(GroupPage, 0).Count
            VarID2 = InputInfo(GroupPage, k).VarID1
            m = RevVarID(VarID2)
            VariableInfo(m).Visible = True
        Next k

        ' Without interpolation, these IDs are 1000 more than the bottom IDs that Layer_Action
        ' fills by copying (208, 210, 706, 741, 229 and so on), so those counterparts are hidden.
        If cVariables.Get_Base_Variable(206, GroupID, 0, 1) <> "Interpolate between top and bottom" Then
            ShortList = ShortList & "1208|1210|"
            ShortList = ShortList & "1706|1708|"
            ShortList = ShortList & "1710|1712|1714|1741|"
            ShortList = ShortList & "1716|1718|1720|1743|"
            ShortList = ShortList & "1724|1726|"
            'c_su & c_kzma, q_su & q_kzma
            ShortList = ShortList & "1229|1231|1234|1236|"
        End If

        ' The method is read from the group tile_item.Eslami_based_item_group, not from GroupID,
        ' so every layer gets the same choice.
        ZZ = cVariables.Get_Base_Variable(133, tile_item.Eslami_based_item_group, 0, 1)

        ' With "Static", only one of the 1233/1234 and 1235/1236 pairs is hidden, chosen by
        ' variable 232. Any other value hides 1225 and all of 1228 to 1236. Each branch also
        ' rewrites the 1225 definition text.
        Select Case ZZ
            Case "Static"
                VariableInfo(RevVarID(1225)).Definition = "Resistance Parameters: Static"
                Select Case cVariables.Get_Base_Variable(232, GroupID, 0, 1)
                    Case "Use resistance coefficient, Nt"
                        ShortList = ShortList & "1235|1236|"
                    Case Else
                        ShortList = ShortList & "1233|1234|"
                End Select
            Case Else
                VariableInfo(RevVarID(1225)).Definition = "Resistance Parameters"
                ShortList = ShortList & "1225|"
                ShortList = ShortList & "1228|1229|"
                ShortList = ShortList & "1230|1231|"
                ShortList = ShortList & "1232|1233|1234|1235|1236|"
        End Select

        'Reverse_Direction values
        Select Case ZZ 'This refers to Unit Resistance
            ' 1213 is hidden for these five values and stays visible for "Decourt (SPT)". For any
            ' other value it is hidden only when variable 135 of that same group is "As per
            ' Eslami-Fellenius".
            Case "Static", "Eslami & Fellenius (CPTu)", "Meyerhof (SPT)", "N-Index (SPT)", "O'Neill & Reese (SPT)"
                'Reverse_Direction
                ShortList = ShortList & "1213|"
            Case "Decourt (SPT)"
            Case Else
                Select Case cVariables.Get_Base_Variable(135, tile_item.Eslami_based_item_group, 0, 1) 'DS_SOIL_MODEL
                    Case "As per Eslami-Fellenius"
                        'Reverse_Direction
                        ShortList = ShortList & "1213|"
                End Select
        End Select

        'Eslami-Fellenius Based Item
        Select Case cVariables.Get_Base_Variable(701, GroupID, 0, 1)
            ' Each branch of 701 hides the other branch's inputs. In the non-Janbu branch, 703
            ' then hides the 1723 to 1726 set when linear and the 1717 to 1720 set otherwise.
            Case "Janbu j and modulus number"
                SM_Method = True
                ShortList = ShortList & "1703|"
                ShortList = ShortList & "1715|1716|1717|1718|1719|1720|1742|1743|"
                ShortList = ShortList & "1723|1724|1725|1726|"
            Case Else 'Eslami-Fellenius
                SM_Method = False
                ShortList = ShortList & "1702|"
                ShortList = ShortList & "1709|1710|1711|1712|1713|1714|1740|1741|"
        End Select
        If SM_Method = False Then
            Select Case cVariables.Get_Base_Variable(703, GroupID, 0, 1)
                Case "Linear"
                    ShortList = ShortList & "1723|1724|1725|1726|"
                Case Else
                    ShortList = ShortList & "1717|1718|1719|1720|"
            End Select
        End If
        'DS_Resistance_Option
        Select Case cVariables.Get_Base_Variable(704, GroupID, 0, 1)
            ' Exactly one of the 1705/1706 and 1707/1708 pairs is hidden.
            Case "Use overconsolidation ratio, OCR"
                ShortList = ShortList & "1707|1708|"
            Case Else
                ShortList = ShortList & "1705|1706|"
        End Select

        'Toggling visibility here
        Dim SS As String()
        Dim i, j, VarID As Integer
        If Len(ShortList) > 0 Then
            ' Each ID is followed by "|", so Split leaves an empty final entry, which the length
            ' check skips. An ID listed twice, such as 1229 or 1234, is simply hidden twice.
            SS = ShortList.Split("|"c)
            For j = 0 To SS.Count - 1
                If Len(SS(j)) > 0 Then
                    VarID = CInt(SS(j))
                    i = RevVarID(VarID)
                    VariableInfo(i).Visible = False
                End If
            Next j
        End If

    End Sub
    ''' <summary>
    ''' Any VarID other than 292 is treated as the t-z name, variable 291. After a Yes, the value
    ''' held by GroupID is copied to the group of every layer in LayerInfo, entries 1 to
    ''' LayerInfo(0).Count. A No leaves all layers unchanged.
    ''' </summary>
    Friend Sub Update_All_tz_Names(ByVal VarID As Integer, ByVal GroupID As Integer)
        Dim VarID2, VarID_B As Integer
        Dim Title As String = "t-z Function"
        Dim Var1 As String
        VarID_B = 291 'tz function name
        If VarID = 292 Then
            Title = "q-z Function"
            VarID_B = 292 'qz function name
        End If

        Dim Temp As String = ""
        Temp = Temp & "Do you want this change to apply to all other layers?"
        Dim ck As MsgBoxResult = MsgBox(Temp, MsgBoxStyle.YesNo, Title)
        If ck = MsgBoxResult.No Then Exit Sub

        Dim i As Integer

        Var1 = cVariables.Get_Base_Variable(VarID_B, GroupID, 0, 1)
        For i = 1 To LayerInfo(0).Count
            VarID2 = LayerInfo(i).GroupID
            cVariables.Set_Base_Variable(Var1, VarID_B, VarID2, 0, 1)
        Next
        ' The variable's default becomes FunctionInfo(1).Text, not the value that was copied.
        VariableInfo(RevVarID(VarID_B)).DefValue = FunctionInfo(1).Text
        Play_Sound_File("Done")
    End Sub
End Class
