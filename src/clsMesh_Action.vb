''' <summary>
''' Keeps an editable list of mesh depths and labels for one group in the shared cVariables store.
''' Variable 923 at index 0 holds the record count, and variables 924 and 925 hold each record's
''' depth and label at slots 1 through that count. Adding and deleting shift records up or down to
''' open or close a slot and then rewrite the count. Resetting blanks every slot after two
''' confirmations, and sorting reorders records by depth. Every method reads the count first, so it
''' must match the filled slots.
''' </summary>
Public Class clsMesh_Action

#Region " Add_New_Record_MeshZ - Friend, Sub "
    Friend Sub Add_New_Record_MeshZ(ByVal ArrayID As Integer, ByVal Where As String, ByVal GroupID As Integer)

        '////////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Purpose: Adds a record to the mesh depth array before or after the current record
        '// Requires:
        '// Returns: Nothing
        '////////////////////////////////////////////////////////////////////////////////////////////////////////////

        Dim MeshZ As Double = 0
        Dim MeshLabel As String
        MeshLabel = ""
        Dim i As Integer

        ' i is the current record count, so slot i is the last filled one and the list grows into
        ' slot i + 1.
        i = cVariables.Get_Base_Variable(923, GroupID, 0, 1)

        Dim DefaultZ As Double = 0
        Dim DefaultLabel As String
        DefaultLabel = ""
        Dim iStart As Integer = ArrayID

        ' Above inserts at ArrayID and Below inserts after it; e.g. count 3, ArrayID 2, Below:
        ' iStart is 3, record 3 moves to slot 4, slot 3 becomes blank and the count becomes 4.
        If Where = "Below" Then
            iStart = iStart + 1
        End If

        Dim J As Integer
        ' Copies from the top down so each slot is vacated before it is overwritten. When iStart
        ' exceeds i (Below on the last record) no iteration runs and the blank record is appended.
        For J = i To iStart Step -1
            MeshZ = cVariables.Get_Base_Variable(924, GroupID, J, 1)
            MeshLabel = cVariables.Get_Base_Variable(925, GroupID, J, 1)
            cVariables.Set_Base_Variable(MeshZ, 924, GroupID, J + 1, 1)
            cVariables.Set_Base_Variable(MeshLabel, 925, GroupID, J + 1, 1)
        Next J

        'Set the element at iStart to defaults
        cVariables.Set_Base_Variable(DefaultZ, 924, GroupID, iStart, 1)
        cVariables.Set_Base_Variable(DefaultLabel, 925, GroupID, iStart, 1)

        'Increase the number of elements
        cVariables.Set_Base_Variable(i + 1, 923, GroupID, 0, 1)

    End Sub
#End Region

#Region " Delete_Record_MeshZ - Friend, Function "
    Friend Function Delete_Record_MeshZ(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer

        '////////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Purpose: Deletes a mesh depth record from the array
        '// Requires:
        '// Returns: The ArrayID of the record to set the position
        '////////////////////////////////////////////////////////////////////////////////////////////////////////////

        Dim MeshZ As Double = 0
        Dim MeshLabel As String
        MeshLabel = ""
        Dim RecordSet As Integer
        RecordSet = 0

        Dim i As Integer
        i = cVariables.Get_Base_Variable(923, GroupID, 0, 1)

        ' With a single record nothing is removed and 0 is returned, so the list never drops below
        ' one record.
        If i <> 1 Then
            Dim J As Integer
            ' Each later record moves down one slot, overwriting ArrayID; deleting the last record
            ' runs no iterations.
            For J = ArrayID To i - 1
                MeshZ = cVariables.Get_Base_Variable(924, GroupID, J + 1, 1)
                MeshLabel = cVariables.Get_Base_Variable(925, GroupID, J + 1, 1)
                cVariables.Set_Base_Variable(MeshZ, 924, GroupID, J, 1)
                cVariables.Set_Base_Variable(MeshLabel, 925, GroupID, J, 1)
            Next J

            ' The old last slot still holds a copy of the record that moved down, so it is
            ' blanked.
            cVariables.Set_Base_Variable(0, 924, GroupID, i, 1)
            cVariables.Set_Base_Variable("", 925, GroupID, i, 1)
            'Decrease the number of elements by one
            Dim Last As Integer = i - 1
            cVariables.Set_Base_Variable(Last, 923, GroupID, 0, 1)
            RecordSet = ArrayID
            ' The returned position stays on the same slot unless it was the last; e.g. count 3,
            ' delete 3 gives Last 2 and returns 2.
            If RecordSet > Last Then
                RecordSet = Last
            End If

            Return RecordSet

        End If

        Return RecordSet

    End Function
#End Region

#Region " Delete_All_Records - Friend, Function "
    Friend Function Delete_All_Records(ByVal GroupID As Integer) As Boolean

        '////////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Purpose: Resets the mesh depth array to all zeros
        '// Sub/Fx Requires: 
        '// Returns: True if the array was reset
        '////////////////////////////////////////////////////////////////////////////////////////////////////////////

        Dim MsgText As String = Nothing

        Dim MsgResult As MsgBoxResult

        Dim iLast As Integer, J As Integer

        Delete_All_Records = False

        MsgText = ""


        MsgText = MsgText & "Do you want to reset user defined depths?"

        MsgResult = MsgBox(MsgText, vbYesNo, "Reset Depths")

        If MsgResult = vbNo Then Exit Function

        MsgText = "Are you sure?  This action cannot be undone."

        MsgResult = MsgBox(MsgText, vbYesNo, "Reset Depths")

        If MsgResult = vbNo Then Exit Function

        iLast = cVariables.Get_Base_Variable(923, GroupID, 0, 1)
        'Loop thru array and delete non-defualt elements
        For J = 1 To iLast
            cVariables.Set_Base_Variable(0, 924, GroupID, J, 1)
            cVariables.Set_Base_Variable("", 925, GroupID, J, 1)

        Next J

        'Arrays only (not defaults)
        cVariables.Set_Base_Variable(1, 923, GroupID, 0, 1)
        Delete_All_Records = True

    End Function
#End Region

    Friend Function Sort_MeshZ_By_Depth(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer

        Dim DepthDbl As Double = 0
        Dim MeshZ As Double = 0
        Dim MeshLabel As String = ""

        Dim MeshZTemp As ArrayList
        Dim MeshZTemp2 As ArrayList
        Dim MeshLabelTemp As ArrayList
        Dim i As Integer

        Dim iLast As Integer = cVariables.Get_Base_Variable(923, GroupID, 0, 1)
        ' With zero or one record the function returns its default 0 instead of a position.
        If iLast < 2 Then Exit Function 'Do not need to sort, continue

        MeshZTemp = New ArrayList : MeshZTemp2 = New ArrayList : MeshLabelTemp = New ArrayList

        'Sort the array by converting to an INT

        For i = 1 To iLast
            MeshZ = cVariables.Get_Base_Variable(924, GroupID, i, 1)
            MeshLabel = cVariables.Get_Base_Variable(925, GroupID, i, 1)
            ' Packs the depth, rounded to thousandths and scaled to a whole number, with the slot
            ' number as a fraction, so one numeric sort orders by depth and breaks ties by
            ' original slot; e.g. 5.0 in slot 1 gives 5000.001 and 2.5 in slot 2 gives 2500.002.
            ' The slot decodes back only while it stays below 1000.
            DepthDbl = CLng(MeshZ * 1000) + (i / 1000)
            MeshZTemp.Add(DepthDbl)
            MeshZTemp2.Add(MeshZ)
            MeshLabelTemp.Add(MeshLabel)
        Next i

        ' Only the keys are sorted; the depth and label lists keep their original order so they
        ' can be read back by slot.
        MeshZTemp.Sort()

        For i = 1 To iLast
            DepthDbl = MeshZTemp(i - 1)

            Dim Whole As Double, [Decimal] As Integer
            Whole = System.Math.Floor(DepthDbl)
            ' The fraction times 1000, rounded by CInt, recovers the original slot: 2500.002
            ' yields 2, so slot 1 receives the 2.5 record. Floor works for negative depths too,
            ' e.g. -2499.998 floors to -2500, leaving 0.002.
            [Decimal] = CInt((DepthDbl - Whole) * 1000)

            cVariables.Set_Base_Variable(MeshZTemp2([Decimal] - 1), 924, GroupID, i, 1)
            cVariables.Set_Base_Variable(MeshLabelTemp([Decimal] - 1), 925, GroupID, i, 1)
            ' Returns the new slot of the record first at ArrayID; if ArrayID is outside 1 to the
            ' count the result stays 0.
            If ArrayID = [Decimal] Then
                Sort_MeshZ_By_Depth = i
            End If

        Next i

    End Function


End Class
