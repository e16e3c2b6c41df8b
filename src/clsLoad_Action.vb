''' <summary>
''' Sets up the input form for a group from its stored shape name, and keeps the closure corner of a
''' four-point polygon in step with edits. Set_Visibility hides every variable listed for the form
''' and shows only the IDs in a pipe-delimited list built from the form number and shape. It also
''' stores the sequence count in variable 640 and returns a group-type code.
''' Update_Polygon_4th_Corner reads variable 640, which Set_Visibility writes, and acts only when it
''' holds 4. Both methods read and write through cVariables, and variables are found through
''' RevVarID into VariableInfo.
''' </summary>
Public Class clsLoad_Action
    Friend Function Set_Visibility(ByVal FormID As Integer, ByVal GroupID As Integer) As Integer
        ' PURPOSE: This procedure changes the visibility of the variables of the specified form

        ' Variables need to be un-marked

        Dim GroupType As Integer
        Dim xSave As Boolean
        Dim ProcessType, VarList As String
        Dim NumSeqVars As Integer
        Dim SeqVarNums() As String
        Dim L As Integer
        Dim J, K As Integer
        Dim ii1 As Integer

        'Unmark variables
        For K = 1 To InputInfo(FormID, 0).Count
            ii1 = InputInfo(FormID, K).VarID1
            ' RevVarID turns a variable number into its position in VariableInfo; the show loop
            ' below uses the same lookup.
            J = RevVarID(ii1)
            With VariableInfo(J)
                .Visible = False
            End With
        Next

        ProcessType = ""
        ' Form 9 reads its shape name from base variable 606 and starts from its own list, while
        ' every other form uses 607 and a second list; both lists share 1600, 1603, 1604, 1605 and
        ' 1620.
        If FormID = 9 Then
            ProcessType = cVariables.Get_Base_Variable(606, GroupID, 0, 1)
            VarList = "1600|1601|1603|1604|1605|1606|1620|1622|"
        Else
            ProcessType = cVariables.Get_Base_Variable(607, GroupID, 0, 1)
            VarList = "1600|1602|1603|1604|1605|1607|1620|1623|"
        End If

        'Get Number of Sequence Variables
        NumSeqVars = 1
        ' Every ID ends with a pipe, so each case below can append more IDs by plain
        ' concatenation; 1640 is added for all shapes.
        VarList = VarList & "1640|"

        ' Each shape sets its sequence count, its extra IDs and a return code. Form 9 moves
        ' Rectangle, Triangle, Circle, Polygon and Entire Site to codes 10 to 14, while Point,
        ' Line and both embankments return the same code on every form. A name that matches no
        ' case leaves NumSeqVars at 1 and GroupType at its default of 0.
        Select Case ProcessType
            Case "Point"
                NumSeqVars = 1
                VarList = VarList & "1608|"
                VarList = VarList & "1630|"
                VarList = VarList & "1641|641|"
                GroupType = 1

            Case "Line"
                NumSeqVars = 2
                VarList = VarList & "1608|"
                VarList = VarList & "1615|1618|"
                VarList = VarList & "1624|"
                VarList = VarList & "1643|643|"
                GroupType = 2

            Case "Rectangle"
                NumSeqVars = 1
                VarList = VarList & "1608|"
                VarList = VarList & "1624|1627|"
                VarList = VarList & "1645|645|"
                GroupType = 3

                If FormID = 9 Then
                    GroupType = 10
                End If

            Case "Triangle"
                NumSeqVars = 3
                VarList = VarList & "1608|"
                VarList = VarList & "1615|1616|1617|"
                VarList = VarList & "1645|645|"
                GroupType = 4

                If FormID = 9 Then
                    GroupType = 11
                End If

            Case "Circle"
                NumSeqVars = 1
                VarList = VarList & "1608|"
                VarList = VarList & "1615|1616|1617|"
                VarList = VarList & "1629|"
                VarList = VarList & "1645|645|"
                GroupType = 5

                If FormID = 9 Then
                    GroupType = 12
                End If

            Case "Polygon"
                NumSeqVars = 4
                VarList = VarList & "1608|"
                VarList = VarList & "1615|1616|1617|"
                VarList = VarList & "1645|645|"
                GroupType = 6

                If FormID = 9 Then
                    GroupType = 13
                End If

            Case "Embankment - Symmetrical"
                NumSeqVars = 2
                VarList = VarList & "1608|"
                VarList = VarList & "1615|1616|1617|"
                VarList = VarList & "1625|1626|1628|"
                VarList = VarList & "1634|"
                VarList = VarList & "1647|647|"
                GroupType = 7

            Case "Embankment - Half"
                NumSeqVars = 2
                VarList = VarList & "1608|"
                VarList = VarList & "1615|1616|1617|"
                VarList = VarList & "1625|1626|1628|"
                VarList = VarList & "1634|"
                VarList = VarList & "1647|647|"
                GroupType = 8

            Case "Entire Site"
                ' Entire Site stores a count of 0 and adds only 1635, so the 1608 and paired
                ' 164x/64x IDs that the other shapes add stay hidden.
                NumSeqVars = 0
                VarList = VarList & "1635|"
                GroupType = 9

                If FormID = 9 Then
                    GroupType = 14
                End If

        End Select

        'Save value of SaveMarker
        xSave = Save_Marker

        'This is a MARKING variable
        cVariables.Set_Base_Variable(NumSeqVars, 640, GroupID, 0, 1)
        ' Putting back the value copied before the write leaves Save_Marker as it was, whatever
        ' Set_Base_Variable did to it.
        Save_Marker = xSave

        If Len(VarList) > 0 Then
            ' The trailing pipe makes Split return an empty last element. For example,
            ' "1600|1635|" gives "1600", "1635" and "", and the length check skips the empty one
            ' before CInt.
            SeqVarNums = VarList.Split("|"c)

            For K = 0 To SeqVarNums.Count - 1
                If Len(SeqVarNums(K)) > 0 Then
                    L = CInt(SeqVarNums(K))
                    J = RevVarID(L)
                    With VariableInfo(J)
                        .Visible = True
                    End With
                End If
            Next

        End If

        Set_Visibility = GroupType
    End Function

    ''' <summary>
    ''' Returns the array index it wrote into variable 632, or 0 when variable 640 does not hold 4.
    ''' A change to the coordinate variables, or to entries 1 to 3 of 632, recomputes entry 4. A
    ''' change to entry 4 of 632 recomputes entry 1 from entries 2 to 4.
    ''' </summary>
    Friend Function Update_Polygon_4th_Corner(ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Integer
        'UPDATE ONLY if NumCoords = 4

        Dim NumSeqVars As Integer
        Dim Index As Integer
        Dim NumCoords As Integer
        Dim xDelta() As Double
        Dim xX() As Integer
        Dim xY() As Integer
        Dim XX1 As Integer
        Dim YY1 As Integer
        Dim xReturn As Double
        Dim xWasHex As String

        'Double  632 - GC_XX (FEET)
        'Integer 645 - GC_XX_X (FEET)  (Hex or Deci)
        'Integer 646 - GC_XX_Y (FEET (Hex or Deci)

        'ONLY compute the Closure Corner if there were 4 coordinates in the original file

        Update_Polygon_4th_Corner = 0

        NumCoords = CInt(cVariables.Get_Base_Variable(640, GroupID, 0, 1))

        If NumCoords = 4 Then
            ' The arrays are sized 0 to 4, but each branch fills only slots 1 to 3 and leaves slot
            ' 0 untouched.
            ReDim xDelta(4)
            ReDim xX(4)
            ReDim xY(4)

            Select Case VarID
                Case 645, 646
                    NumSeqVars = 4

                    'Starts with 1.  Zero used later
                    For Index = 1 To 3
                        ' Coordinates are scaled to integer thousandths by CInt, which rounds to
                        ' nearest, so 12.3456 becomes 12346. A value beyond about 2,147,483.647
                        ' before scaling makes CInt throw an OverflowException.
                        xX(Index) = CInt(cVariables.Get_Base_Variable(645, GroupID, Index, 1) * 1000)
                        xY(Index) = CInt(cVariables.Get_Base_Variable(646, GroupID, Index, 1) * 1000)
                        xDelta(Index) = CDbl(cVariables.Get_Base_Variable(632, GroupID, Index, 1))
                    Next

                    ' The current coordinates of the corner being computed are passed on their own
                    ' as XX1 and YY1 rather than in the arrays.
                    XX1 = CInt(cVariables.Get_Base_Variable(645, GroupID, NumSeqVars, 1) * 1000)
                    YY1 = CInt(cVariables.Get_Base_Variable(646, GroupID, NumSeqVars, 1) * 1000)

                    xReturn = cMath.zCalc_4th_Corner_Pr(xX, xY, xDelta, XX1, YY1)

                Case 632
                    Select Case ArrayID
                        Case 1, 2, 3
                            NumSeqVars = 4

                            'Starts with 1.  Zero used later
                            For Index = 1 To 3
                                xX(Index) = CInt(cVariables.Get_Base_Variable(645, GroupID, Index, 1) * 1000)
                                xY(Index) = CInt(cVariables.Get_Base_Variable(646, GroupID, Index, 1) * 1000)
                                xDelta(Index) = CDbl(cVariables.Get_Base_Variable(632, GroupID, Index, 1))
                            Next

                            XX1 = CInt(cVariables.Get_Base_Variable(645, GroupID, NumSeqVars, 1) * 1000)
                            YY1 = CInt(cVariables.Get_Base_Variable(646, GroupID, NumSeqVars, 1) * 1000)

                            xReturn = cMath.zCalc_4th_Corner_Pr(xX, xY, xDelta, XX1, YY1)

                        ' When entry 4 of 632 was edited the roles flip. Entries 2 to 4 fill slots
                        ' 1 to 3 and entry 1 becomes the computed corner, so the edited value is
                        ' kept and entry 1 is overwritten.
                        Case 4
                            NumSeqVars = 1

                            'Starts with 2.  Zero used later
                            For Index = 2 To 4
                                xX(Index - 1) = CInt(cVariables.Get_Base_Variable(645, GroupID, Index, 1) * 1000)
                                xY(Index - 1) = CInt(cVariables.Get_Base_Variable(646, GroupID, Index, 1) * 1000)
                                xDelta(Index - 1) = CDbl(cVariables.Get_Base_Variable(632, GroupID, Index, 1))
                            Next

                            XX1 = CInt(cVariables.Get_Base_Variable(645, GroupID, NumSeqVars, 1) * 1000)
                            YY1 = CInt(cVariables.Get_Base_Variable(646, GroupID, NumSeqVars, 1) * 1000)

                            xReturn = cMath.zCalc_4th_Corner_Pr(xX, xY, xDelta, XX1, YY1)

                     End Select
            End Select

            'Variable 632
            xWasHex = CStr(xReturn)
            ' The result is turned to text and checked by xValidate_Double for variable 632 at the
            ' chosen index, and the returned string is what gets stored.
            xWasHex = cVariables.xValidate_Double(xWasHex, 632, GroupID, NumSeqVars)
            cVariables.Set_Base_Variable(xWasHex, 632, GroupID, NumSeqVars, 1)

            Update_Polygon_4th_Corner = NumSeqVars

        End If

    End Function

End Class
