' Two routines for a cone data group. Set_Visibility marks as visible each variable listed under
' input mode 7. Delete_All_Records asks for two confirmations, deletes the memo subrecords, then
' resets the point counts, the cone data flag and the group's name.
Option Strict Off
Option Explicit On

Public Class clsCone_Action
    Friend Sub Set_Visibility(ByVal GroupID As Integer)
        Dim Ignored As String = ""
        Dim Mode As Integer = 7

        Dim i As Integer
        ' Entry 0 of the mode's row holds the count, so entries run from 1, and each VarID maps
        ' through RevVarID to its VariableInfo index.
        For i = 1 To InputInfo(Mode, 0).Count
            Dim VarID As Integer = InputInfo(Mode, i).VarID1
            Dim idx As Integer = RevVarID(VarID)
            VariableInfo(idx).Visible = True
        Next i

        If Len(Ignored) > 0 Then
            Dim CC() As String
            CC = Ignored.Split("|"c)
            For i = 0 To CC.Count - 1
                If Len(CC(i)) > 0 Then
                    Dim VarID As Integer = CInt(CC(i))
                    Dim idx As Integer = RevVarID(VarID)
                    VariableInfo(idx).Visible = False
                End If
            Next i
        End If
    End Sub

    Friend Function Delete_All_Records(ByVal GroupID As Integer) As Boolean
        '182 tData_Memo-   delete all subrecs
        '181 Num CPTu datapts
        '183 Num SPT datapts

        Dim Result As MsgBoxResult
        Delete_All_Records = False
        Dim Msg As String = ""

        Msg += "Do you want to reset all SPT and CPT/CPTu data?"

        Result = MsgBox(Msg, vbYesNo, "Reset data")
        ' A No at either prompt returns False with nothing deleted.
        If Result = vbNo Then Exit Function

        Msg = "Are you sure?  This action cannot be undone."
        Result = MsgBox(Msg, vbYesNo, "Reset Data")
        If Result = vbNo Then Exit Function

        Dim OK As Boolean = cUser_Data.Delete_Data_By_VarID(182, "tData_Memo")
        ' If the delete fails, the counts, flag and name are left as they were and the result
        ' stays False.
        If Not OK Then Exit Function
        cVariables.Set_Base_Variable(1, 181, GroupID, 0, 1)
        cVariables.Set_Base_Variable(1, 183, GroupID, 0, 1)
        cUniCone.Cone_Data_Exist = False
        ' The same "New Data" text goes to variable 151, the tree node and the form caption, so
        ' all three match.
        cVariables.Set_Base_Variable("New Data", 151, GroupID, 0, 1)
        frmTreeGrid.Update_Node_Text(GroupID, "New Data")
        xDeclare.frmCone.Text = "New Data"
        Delete_All_Records = True
    End Function


End Class
