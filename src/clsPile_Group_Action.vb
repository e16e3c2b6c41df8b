' Resets every field listed in form 16's first column to visible, then hides fields chosen by the
' group's 884 and 883 values. It also stores a code in variable 640: 1 for "Rectangle" and 4 for
' any other 884 value.
Option Explicit On

Public Class clsPile_Group_Action
    Friend Sub Set_Visibility(GroupID As Integer)
        Dim BaseCondition As Integer = 1
        Dim PileCapCritical As Boolean
        Dim HeadCondition As String
        Dim HideVariables As String = ""
        Dim FormInd As Integer = 16

        For Ind = 1 To InputInfo(FormInd, 0).Count
            Dim VarID1 As Integer = InputInfo(FormInd, Ind).VarID1
            Dim FieldInd As Integer = RevVarID(VarID1)
            VariableInfo(FieldInd).Visible = True
        Next

        HeadCondition = cVariables.Get_Base_Variable(VariableID:=884, GroupID:=GroupID, ArrayID:=0, CBID:=1)

        Select Case HeadCondition
            Case "Rectangle"
                BaseCondition = 1
                HideVariables = HideVariables & "1615|1616|1617|"

            Case Else
                BaseCondition = 4
                HideVariables = HideVariables & "1624|1627|"

        End Select


        Dim PileDefinition As String = cVariables.Get_Base_Variable(VariableID:=883, GroupID:=GroupID, ArrayID:=0, CBID:=1)
        If PileDefinition <> "User defined" Then
            HideVariables = HideVariables & "1881" & "|"
        End If

        ' Save_Marker is captured before the write to 640 and restored after it, so whatever that
        ' write does to Save_Marker is undone by this visibility update.
        PileCapCritical = Save_Marker
        cVariables.Set_Base_Variable(New_Value:=BaseCondition, VariableID:=640, GroupID:=GroupID, ArrayID:=0, CBID:=1)
        Save_Marker = PileCapCritical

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

End Class
