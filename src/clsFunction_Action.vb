' Maintains the per-group settings of a t-z/q-z function in xDeclare.cVariables, keyed by numeric
' variable IDs. Variable 853 holds the method name and the method parameters sit at array index 0.
' A user-defined table keeps its row count in 865 at index 0 and its rows 1..count in 866 and 867.
' Set_Visibility and Synchronize_Input react to the chosen method by hiding inputs and re-deriving
' linked parameters, and Calc_tz_qz_Resistance evaluates the chosen curve for one movement. The
' record methods edit the table in place, and most of them refresh frmTZGraph afterwards;
' Update_In_Soil_Layers checks each layer's function names against the current list.
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.VisualBasic

''' <summary>
''' Holds no state of its own; every method reads and writes through xDeclare, so each call acts on
''' the group ID its caller passes.
''' </summary>
Public Class clsFunction_Action

#Region "Private Variable Declaration"
#End Region

#Region "Private Function Define"
#End Region

#Region "Private Sub Define"
#End Region

    ''' <summary>
    ''' Makes every variable listed under input-info entry 15 visible first, then hides the IDs
    ''' listed for the group's current method, so switching methods never leaves an input hidden by
    ''' an earlier choice.
    ''' </summary>
    Friend Sub Set_Visibility(ByVal GroupID As Integer)
        Dim VarID As Integer
        Dim U As String
        Dim Removed As String
        Dim M() As String
        Dim F As Integer
        Dim VariableID1 As Integer
        Dim i As Integer

        'This function sets the visibility of input parameters

        Removed = ""

        VarID = 15       'kind of function
        ' InputInfo(15, 0).Count holds the entry count, with entries at 1..Count; RevVarID maps a
        ' variable ID to its VariableInfo index.
        For i = 1 To xDeclare.InputInfo(VarID, 0).Count
            VariableID1 = xDeclare.InputInfo(VarID, i).VarID1
            F = xDeclare.RevVarID(VariableID1)
            xDeclare.VariableInfo(F).Visible = True
        Next
        U = xDeclare.cVariables.Get_Base_Variable(853, GroupID, 0, 1)

        ' Names must match exactly, case included; an unlisted name hides nothing, so all inputs
        ' stay visible. ID 867, a column of the user-defined table, is hidden for every listed
        ' method except User defined.
        Select Case U
            Case "Ratio"
                Removed = Removed & "1857|1858|1860|1861|1865|1867|867|"
            Case "Chin-Kondner Hyperbolic"
                Removed = Removed & "1856|1857|1858|1865|1867|867|"
            Case "Exponential"
                Removed = Removed & "1855|1856|1857|1860|1861|1865|1867|867|"
            Case "Hansen 80%"
                Removed = Removed & "1856|1857|1858|1865|1867|867|"
            Case "Zhang"
                Removed = Removed & "1856|1858|1860|1861|1865|1867|867|"
            Case "User defined"
                Removed = Removed & "1855|1856|1857|1858|1860|1861|1862|"
        End Select

        If Len(Removed) > 0 Then
            ' Each list ends with a separator, so the split also yields a trailing empty element,
            ' which the length check skips; the Ratio list gives seven IDs plus one empty string.
            M = Removed.Split("|"c)
            For i = 0 To M.Count - 1
                If Len(M(i)) > 0 Then
                    VarID = CInt(M(i))
                    F = xDeclare.RevVarID(VarID)
                    xDeclare.VariableInfo(F).Visible = False
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Inserts a zeroed row into the table of columns 866 and 867: with Where = "Below" the row
    ''' goes after ArrayID, and with any other value it takes ArrayID's place and pushes that row
    ''' down. Example: count 3, ArrayID 2, "Below" gives target 3, row 3 moves to 4, row 3 is zeroed
    ''' and the count becomes 4.
    ''' </summary>
    Friend Sub Add_New_Record(ByVal ArrayID As Integer, ByVal Where As String, ByVal GroupID As Integer)
        Dim NoPt As Integer       'database of t-z/q-z function
        Dim tempArrayID As Integer
        Dim VarID(1) As Integer
        Dim VarValue(1) As Double
        Dim i As Integer, j As Integer
        Dim F As Integer

        'This function adds a new record in tz graph
        VarValue(0) = 0.0#
        VarValue(1) = 0.0#

        VarID(0) = 866     'movement(mm)
        VarID(1) = 867     'resistance(kN/m)

        NoPt = xDeclare.cVariables.Get_Base_Variable(865, GroupID, 0, 1)
        tempArrayID = ArrayID
        If Where = "Below" Then
            tempArrayID = tempArrayID + 1
        End If
        'Move all records down
        For j = NoPt To tempArrayID Step -1
            For i = 0 To 1
                VarValue(i) = xDeclare.cVariables.Get_Base_Variable(VarID(i), GroupID, j, 1)
            Next
            For i = 0 To 1
                xDeclare.cVariables.Set_Base_Variable(VarValue(i), VarID(i), GroupID, j + 1, 1)
            Next
        Next
        'Add the new record
        For i = 0 To 1
            xDeclare.cVariables.Set_Base_Variable(0, VarID(i), GroupID, tempArrayID, 1)
        Next
        'Update No of records
        xDeclare.cVariables.Set_Base_Variable(NoPt + 1, 865, GroupID, 0, 1)
        'Refresh Grahp
        frmTZGraph.Refresh_Form(False)
    End Sub

    ''' <summary>
    ''' Removes row ArrayID and returns the row to select next. A one-row table is never shrunk: its
    ''' row is zeroed, the count stays 1, no refresh happens and 1 is returned. Otherwise later rows
    ''' shift up, the last slot is zeroed, the count drops by one and ArrayID is returned clamped to
    ''' the new count. Example: count 4 and ArrayID 2 moves rows 3 and 4 up and returns 2; ArrayID 4
    ''' shifts nothing and returns 3.
    ''' </summary>
    Friend Function Delete_Record(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
        Dim tempArrayID As Integer
        Dim VarID(1) As Integer
        Dim VarValue(1) As Double
        Dim NoPt As Integer       'database of t-z/q-z function
        Dim i As Integer, j As Integer
        Dim NewNoPt As Integer

        'This function deletes a record in tz or qz graph

        VarValue(0) = 0.0#
        VarValue(1) = 0.0#

        VarID(0) = 866     'movement(mm)
        VarID(1) = 867     'resistance(kN/m)

        tempArrayID = 0
        NoPt = xDeclare.cVariables.Get_Base_Variable(865, GroupID, 0, 1)

        'At least 2 records
        If NoPt = 1 Then
            For i = 0 To 1
                xDeclare.cVariables.Set_Base_Variable(0, VarID(i), GroupID, NoPt, 1)
            Next
            tempArrayID = 1
        Else
            'Move all records up
            For j = ArrayID To (NoPt - 1)
                For i = 0 To 1
                    VarValue(i) = xDeclare.cVariables.Get_Base_Variable(VarID(i), GroupID, j + 1, 1)
                Next
                For i = 0 To 1
                    xDeclare.cVariables.Set_Base_Variable(VarValue(i), VarID(i), GroupID, j, 1)
                Next
            Next

            'Delete the last record
            For i = 0 To 1
                xDeclare.cVariables.Set_Base_Variable(0, VarID(i), GroupID, NoPt, 1)
            Next

            'Update No of records
            NewNoPt = NoPt - 1
            xDeclare.cVariables.Set_Base_Variable(NewNoPt, 865, GroupID, 0, 1)

            'Refresh Grahp
            frmTZGraph.Refresh_Form(False)

            'does the next points exist?
            tempArrayID = ArrayID
            ' When the last row was removed its position no longer exists, so the new last row is
            ' returned.
            If tempArrayID > NewNoPt Then
                tempArrayID = NewNoPt
            End If

            Return tempArrayID

        End If
        Return tempArrayID
    End Function

    ''' <summary>
    ''' Returns False and changes nothing if either confirmation is answered No. Otherwise it zeroes
    ''' 866 and 867 in rows 1..count, sets the count to 2, refreshes the graph and returns True.
    ''' </summary>
    Friend Function Delete_All_Records(ByVal GroupID As Integer) As Boolean
        Dim MyAns As MsgBoxResult
        Dim VarID(1) As Integer
        Dim VarValue(1) As Double
        Dim NoPt As Integer       'database of t-z/q-z function
        Dim i As Integer, j As Integer
        Delete_All_Records = False
        Dim U As String

        'This function deletes all records in tz or qz graph
        U = ""
        U = U & "Do you want to reset user defined t-z/q-z function?"
        MyAns = MsgBox(U, MsgBoxStyle.YesNo, "Reset t-z/q-z Function")
        If MyAns = MsgBoxResult.No Then
            Exit Function
        End If

        U = "Are you sure?  This action cannot be undone."
        MyAns = MsgBox(U, MsgBoxStyle.YesNo, "Reset t-z/q-z Function")
        If MyAns = MsgBoxResult.No Then
            Exit Function
        End If

        'Apply changes
        VarValue(0) = 0.0#
        VarValue(1) = 0.0#

        VarID(0) = 866     'movement(mm)
        VarID(1) = 867     'resistance(kN/m)

        NoPt = xDeclare.cVariables.Get_Base_Variable(865, GroupID, 0, 1)

        'Reset all values
        For j = 1 To NoPt
            For i = 0 To 1
                xDeclare.cVariables.Set_Base_Variable(VarValue(i), VarID(i), GroupID, j, 1)
            Next
        Next

        'Update No of records
        xDeclare.cVariables.Set_Base_Variable(2, 865, GroupID, 0, 1)

        'Refresh Grahp
        frmTZGraph.Refresh_Form(False)

        Delete_All_Records = True
    End Function

    ''' <summary>
    ''' Reorders rows by ascending column-866 value, carrying each 867 value along, and returns the
    ''' new position of row ArrayID. It returns 0 when the table has fewer than two rows or ArrayID
    ''' is not a row. The graph is not refreshed here.
    ''' </summary>
    Friend Function Sort_QW_By_Resistance(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
        Dim Add_Value As Double, MyKey As Double
        Dim tempW As Double
        Dim idx As Integer
        Dim ResistIdx As Integer
        Dim No_Pt As Integer
        Dim i As Integer
        Dim TempR As Double
        Dim Resistance As System.Collections.ArrayList      'resistance array
        Dim TempQ As Double
        Dim Q As System.Collections.ArrayList        'q array
        Dim W As System.Collections.ArrayList        'w array
        Dim l As Integer
        Dim TempID As Integer
        Dim TempKey As Integer
        Dim DecPart As Integer

        'this function sort q/w based on increasing value of resistance

        '# of pts
        No_Pt = xDeclare.cVariables.Get_Base_Variable(865, GroupID, 0, 1)
        TempID = 0
        If No_Pt < 2 Then
            Return TempID
        End If

        'data keys
        Dim MyKeys As New System.Collections.ArrayList      'keys
        Q = New System.Collections.ArrayList        'add q
        W = New System.Collections.ArrayList        'add w
        For i = 1 To No_Pt     'read data
            TempR = xDeclare.cVariables.Get_Base_Variable(866, GroupID, i, 1)
            tempW = xDeclare.cVariables.Get_Base_Variable(867, GroupID, i, 1)
            'form key=resistance+percent/1000
            Add_Value = CLng(TempR * 1000) + i / 1000
            MyKeys.Add(Add_Value)       'add key
            Q.Add(TempR)        'add q value
            W.Add(tempW)      'add w value
        Next

        'sort keys
        MyKeys.Sort()

        'Look for data
        For i = 1 To No_Pt
            Add_Value = MyKeys.Item(i - 1)      'KEY
            MyKey = Fix(Add_Value)    'int part of KEY
            ' Decoding needs a non-negative integer part and row numbers below 1000, so that Fix
            ' strips exactly the row fraction. In the example, 1200.002 sorts first and decodes to
            ' row 2, whose values go to row 1.
            DecPart = CInt((Add_Value - MyKey) * 1000)        'dec part of key
            ' Values come from the Q and W copies taken before any write, so overwriting a row
            ' never loses data still needed.
            xDeclare.cVariables.Set_Base_Variable(Q.Item(DecPart - 1), 866, GroupID, i, 1)
            xDeclare.cVariables.Set_Base_Variable(W.Item(DecPart - 1), 867, GroupID, i, 1)
            'update returned value
            If ArrayID = DecPart Then
                TempID = i
            End If
        Next

        'Return the new arrayID
        Return TempID
    End Function

    ''' <summary>
    ''' Makes each layer's q-z (291) and t-z (292) selection name a current function. A value
    ''' already in the list is kept, and a value that matches a function only when case is ignored
    ''' is rewritten with the exact name. Any other value becomes Force_Name, or the first
    ''' function's name when Force_Name is empty, and only this last case raises the notice below.
    ''' </summary>
    Friend Sub Update_In_Soil_Layers(Optional ByVal Force_Name As String = "")
        Dim Running As Boolean
        Dim Changed As Boolean
        Dim VarID As Integer
        Dim idx As Integer
        Dim ListID As Integer
        Dim Item As String
        Dim GroupID As Integer
        Dim Updated As Boolean
        Dim Prt As String
        Dim X As String
        Dim i As Integer
        Dim VarID_List(1) As Integer
        Dim k As Integer
        Dim j As Integer
        Dim m As Integer
        Dim VarID_Helper As Integer
        Dim Removed As String
        Dim Helper_Item As String

        'velocity model/shear strength correlations of rock(289)
        'ultimate side cohesion/friction fraction of rock(314)
        'use t-z/q-z function of the layer

        Changed = False
        VarID = 0

        'update t-z/q-z function of the soil layers
        VarID = xDeclare.RevVarID(291)          'q-z function
        xDeclare.VariableInfo(VarID).DefValue = xDeclare.FunctionInfo(1).Text
        VarID = xDeclare.RevVarID(292)          't-z function
        xDeclare.VariableInfo(VarID).DefValue = xDeclare.FunctionInfo(1).Text

        ' VarID still holds variable 292's index here, so 292's list validates both 291 and 292.
        idx = xDeclare.VariableInfo(VarID).ListID
        Item = xDeclare.ListInfo(idx).List
        Updated = False
        VarID_List(0) = 291
        VarID_List(1) = 292

        For k = 0 To 1
            For j = 1 To xDeclare.LayerInfo(0).Count
                GroupID = xDeclare.LayerInfo(j).GroupID
                Helper_Item = xDeclare.cVariables.Get_Validated_Variable(VarID_List(k), GroupID, 0, 1)
                ' The list text is split at "|", so only a whole function name is left unchanged.
                If Not Item.Split("|"c).Contains(Helper_Item) Then
                    VarID_Helper = -1
                    For m = 1 To xDeclare.FunctionInfo(0).Count
                        If Helper_Item.ToUpperInvariant = xDeclare.FunctionInfo(m).Text.ToUpperInvariant Then
                            VarID_Helper = m
                            Exit For
                        End If
                    Next
                    If VarID_Helper > 0 Then
                        Helper_Item = xDeclare.FunctionInfo(VarID_Helper).Text
                    Else
                        If Len(Force_Name) < 1 Then
                            Changed = True
                            Helper_Item = xDeclare.FunctionInfo(1).Text
                        Else
                            Changed = True
                            Helper_Item = Force_Name
                        End If
                    End If
                    ' Any value not in the list is written back, even after a case-only fix, so
                    ' Updated can trigger the refresh while Changed stays False.
                    xDeclare.cVariables.Set_Base_Variable(Helper_Item, VarID_List(k), GroupID, 0, 1)
                    Updated = True
                End If
            Next
        Next

        ' The notice is skipped while xDeclare.Importing_Marker is set.
        If Changed = True AndAlso xDeclare.Importing_Marker = False Then
            X = ""
            X = X & "This change affects the t-z/q-z functions specified in your soil layers.  "
            X = X & "Review soil properties accordingly."
            MsgBox(X, MsgBoxStyle.Information, "t-z/q-z Functions")
        End If

        If Updated = True Then
            'refresh window
            xDeclare.frmLayer.Refresh_Form(True)
        End If

    End Sub
    ''' <summary>
    ''' Each branch reads its parameters, clamps them, and computes T in percent; the last line
    ''' divides by 100, so 1 means full resistance. An unknown method, or an empty user table, gives
    ''' 0.
    ''' </summary>
    Friend Function Calc_tz_qz_Resistance(ByVal GroupID As Integer, ByVal Movement As Double) As Double
        Dim method As String
        Dim T As Double
        Dim ratio_a As Double        'user-defined variable
        Dim ratio_b As Double        'user-defined variable
        Dim Chin_Kondner_Hyperbolic_a As Double  'user-defined variable
        Dim Chin_Kondner_Hyperbolic_b As Double  'user-defined variable
        Dim Exponential_a As Double  'user-defined variable
        Dim Hansen_80_A As Double        'user-defined variable
        Dim Hansen_80_B As Double        'user-defined variable
        Dim Hansen_80_A1 As Double       'user-defined variable
        Dim Hansen_80_B1 As Double       'user-defined variable
        Dim Zhang_Constant_G As Double   'user-defined variable
        Dim Zhang_Constant_D As Double   'user-defined variable
        Dim Zhang_Constant_D1 As Double  'user-defined variable
        Dim Zhang_Constant_G1 As Double  'user-defined variable
        Dim NoPt As Integer           'user-defined variable
        Dim i As Integer
        Dim Ri() As Double
        Dim R_Step() As Double
        Dim temp As Double

        T = 0.0#
        'get method
        method = xDeclare.cVariables.Get_Base_Variable(853, GroupID, 0, 1)

        Select Case method
            Case "Ratio"
                ratio_a = xDeclare.cVariables.Get_Base_Variable(855, GroupID, 0, 1)
                ratio_b = xDeclare.cVariables.Get_Base_Variable(856, GroupID, 0, 1)
                ' T = 100·(Movement/a)^b with a at least 0.001 and b in 0..1. For a = 2, b = 0.5
                ' and Movement = 0.5, √0.25 = 0.5, so T = 50 and 0.5 is returned. Movement equal
                ' to a gives 100 for every b.
                If ratio_a <= 0.0# Then ratio_a = 0.001
                If ratio_b < 0.0# Then ratio_b = 0.0#
                If ratio_b > 1.0# Then ratio_b = 1.0#
                T = 100.0# * Math.Pow(Movement / ratio_a, ratio_b)
            Case "Chin-Kondner Hyperbolic"
                Chin_Kondner_Hyperbolic_b = xDeclare.cVariables.Get_Base_Variable(855, GroupID, 0, 1)
                Chin_Kondner_Hyperbolic_a = xDeclare.cVariables.Get_Base_Variable(860, GroupID, 0, 1)
                If Chin_Kondner_Hyperbolic_b <= 0.0# Then Chin_Kondner_Hyperbolic_b = 0.001
                If Chin_Kondner_Hyperbolic_a < 0.000001 Then Chin_Kondner_Hyperbolic_a = 0.000001
                If Chin_Kondner_Hyperbolic_a > 0.01 Then Chin_Kondner_Hyperbolic_a = 0.01
                ' The intercept b·(0.01 − a) makes T reach 100 at Movement = b. Example: b = 5 and
                ' a = 0.005 give an intercept of 0.025 and T(5) = 5/0.05 = 100. The intercept is
                ' zero only when a sits at its 0.01 cap.
                Hansen_80_B1 = Chin_Kondner_Hyperbolic_b * (0.01 - Chin_Kondner_Hyperbolic_a)
                If Hansen_80_B1 <= 0.0# Then Chin_Kondner_Hyperbolic_a = 0.01 : Hansen_80_B1 = 0.0#
                T = Movement / (Chin_Kondner_Hyperbolic_a * Movement + Hansen_80_B1)
            Case "Exponential"
                Exponential_a = xDeclare.cVariables.Get_Base_Variable(858, GroupID, 0, 1)
                If Exponential_a < 0.0# Then Exponential_a = 0.0#
                If Exponential_a > 10.0# Then Exponential_a = 10.0#
                ' 2.718281828 is e to nine decimals, so T rises from 0 toward 100; a = 1 and
                ' Movement = 1 give about 63.2.
                T = 100.0# * (1 - Math.Pow(2.718281828, -Exponential_a * Movement))
            Case "Hansen 80%"
                Hansen_80_A = xDeclare.cVariables.Get_Base_Variable(855, GroupID, 0, 1)
                Hansen_80_A1 = 0.0#
                Hansen_80_B1 = 0.0#
                If Hansen_80_A <= 0.0# Then Hansen_80_A = 0.001
                If Hansen_80_A > 1000.0# Then Hansen_80_A = 1000.0#
                ' A1 = 0.005/√A and B1 = √A/200 put the peak T = 100 at Movement = A and give T =
                ' 80 at Movement = A/4. Example: A = 4 gives A1 = 0.0025 and B1 = 0.01, so T(4) =
                ' 2/0.02 = 100 and T(1) = 1/0.0125 = 80.
                Hansen_80_A1 = 0.005 / Math.Pow(Hansen_80_A, 0.5)
                Hansen_80_B1 = Math.Pow(Hansen_80_A, 0.5) / 200.0#
                T = Math.Pow(Movement, 0.5) / (Hansen_80_A1 * Movement + Hansen_80_B1)
            Case "Zhang"
                Zhang_Constant_D = xDeclare.cVariables.Get_Base_Variable(855, GroupID, 0, 1)
                Zhang_Constant_G = xDeclare.cVariables.Get_Base_Variable(857, GroupID, 0, 1)
                If Zhang_Constant_D <= 0.0# Then Zhang_Constant_D = 1.0E-20
                If Zhang_Constant_G < 0.0# Then Zhang_Constant_G = 0.0#
                ' D1 = 0.005 − G/D and G1 = 0.0025 − G/D make T = 100 at Movement = D. The checks
                ' cap G at 0.0025·D, leaving G1 = 0 and D1 = 0.0025. Example: D = 10 and G = 0.01
                ' give D1 = 0.004 and G1 = 0.0015, so T(10) = 10·0.025/0.0025 = 100.
                Zhang_Constant_D1 = 0.005 - Zhang_Constant_G / Zhang_Constant_D
                If Zhang_Constant_D1 <= 0.0# Then Zhang_Constant_D1 = 0.0# : Zhang_Constant_G = 0.005 * Zhang_Constant_D
                Zhang_Constant_G1 = 0.0025 - Zhang_Constant_G / Zhang_Constant_D
                If Zhang_Constant_G1 <= 0.0# Then Zhang_Constant_G1 = 0.0# : Zhang_Constant_G = 0.0025 * Zhang_Constant_D : Zhang_Constant_D1 = 0.005 - Zhang_Constant_G / Zhang_Constant_D
                T = Movement * (Zhang_Constant_G + Zhang_Constant_G1 * Movement) / Math.Pow((Zhang_Constant_G + Zhang_Constant_D1 * Movement), 2)
            Case "User defined"
                'Find the value in table
                NoPt = xDeclare.cVariables.Get_Base_Variable(865, GroupID, 0, 1)
                temp = 0.0#
                For i = 1 To NoPt
                    temp = xDeclare.cVariables.Get_Base_Variable(867, GroupID, i, 1)
                    If temp < Movement Then
                        If i = NoPt Then
                            T = xDeclare.cVariables.Get_Base_Variable(866, GroupID, i, 1)
                            Exit For
                        End If
                    ElseIf temp = Movement Then
                        T = xDeclare.cVariables.Get_Base_Variable(866, GroupID, i, 1)
                        Exit For
                    Else
                        ' Index 1 of each array holds the 866 value and index 2 the 867 value;
                        ' index 0 is not used.
                        ReDim Ri(2)
                        ReDim R_Step(2)
                        Ri(1) = xDeclare.cVariables.Get_Base_Variable(866, GroupID, i - 1, 1)
                        Ri(2) = xDeclare.cVariables.Get_Base_Variable(867, GroupID, i - 1, 1)
                        R_Step(1) = xDeclare.cVariables.Get_Base_Variable(866, GroupID, i, 1)
                        R_Step(2) = xDeclare.cVariables.Get_Base_Variable(867, GroupID, i, 1)
                        T = xDeclare.cMath.zCalc_Interpolate(Ri, R_Step, Movement)
                        Exit For
                    End If
                Next i
            Case Else
                T = 0.0#
        End Select
        Calc_tz_qz_Resistance = T / 100.0#
    End Function

    ''' <summary>
    ''' Runs after input VarID changes and re-derives the method's linked parameters to match
    ''' Calc_tz_qz_Resistance. It writes the clamped values back and returns True for the three
    ''' methods handled. For any other method it writes nothing and returns False. A VarID that no
    ''' inner case handles still stores its method's clamped values.
    ''' </summary>
    Friend Function Synchronize_Input(ByVal VarID As Integer, ByVal GroupID As Integer) As Boolean
        Dim method As String
        Synchronize_Input = False
        method = xDeclare.cVariables.Get_Base_Variable(853, GroupID, 0, 1)
        Dim Hansen_80_B As Double
        Dim Zhang_Constant_D As Double
        Dim Hansen_80_A As Double
        Dim Hansen_80_B1 As Double
        Dim Chin_Kondner_Hyperbolic_a As Double
        Dim Zhang_Constant_G1 As Double
        Dim Zhang_Constant_G As Double
        Dim Chin_Kondner_Hyperbolic_b As Double
        Dim Hansen_80_A1 As Double
        Dim Zhang_Constant_D1 As Double
        Dim Zhang_constant_m As Double
        Dim X As String

        Select Case method
            Case "Chin-Kondner Hyperbolic"
                Chin_Kondner_Hyperbolic_b = xDeclare.cVariables.Get_Base_Variable(855, GroupID, 0, 1)
                Chin_Kondner_Hyperbolic_a = xDeclare.cVariables.Get_Base_Variable(860, GroupID, 0, 1)
                Hansen_80_B1 = xDeclare.cVariables.Get_Base_Variable(861, GroupID, 0, 1)
                If Chin_Kondner_Hyperbolic_b <= 0.0# Then Chin_Kondner_Hyperbolic_b = 0.001
                If Chin_Kondner_Hyperbolic_a < 0.000001 Then Chin_Kondner_Hyperbolic_a = 0.000001
                If Chin_Kondner_Hyperbolic_a > 0.01 Then Chin_Kondner_Hyperbolic_a = 0.01
                If Hansen_80_B1 < 0.0# Then Hansen_80_B1 = 0.0#
                ' Editing b or a recomputes the intercept. Editing the intercept solves a = 0.01 −
                ' intercept/b, clamps it, then recomputes the intercept so both reflect the clamp;
                ' intercept 0.025 with b = 5 gives a = 0.005.
                Select Case VarID
                    Case 855, 860
                        Hansen_80_B1 = Chin_Kondner_Hyperbolic_b * (0.01 - Chin_Kondner_Hyperbolic_a)
                        If Hansen_80_B1 <= 0.0# Then Chin_Kondner_Hyperbolic_a = 0.01 : Hansen_80_B1 = 0.0#
                    Case 861
                        Chin_Kondner_Hyperbolic_a = 0.01 - Hansen_80_B1 / Chin_Kondner_Hyperbolic_b
                        If Chin_Kondner_Hyperbolic_a < 0.000001 Then Chin_Kondner_Hyperbolic_a = 0.000001
                        If Chin_Kondner_Hyperbolic_a > 0.01 Then Chin_Kondner_Hyperbolic_a = 0.01
                        Hansen_80_B1 = Chin_Kondner_Hyperbolic_b * (0.01 - Chin_Kondner_Hyperbolic_a)
                End Select
                'Set values
                xDeclare.cVariables.Set_Base_Variable(Chin_Kondner_Hyperbolic_b, 855, GroupID, 0, 1)
                xDeclare.cVariables.Set_Base_Variable(Chin_Kondner_Hyperbolic_a, 860, GroupID, 0, 1)
                xDeclare.cVariables.Set_Base_Variable(Hansen_80_B1, 861, GroupID, 0, 1)
                Synchronize_Input = True
            Case "Hansen 80%"
                Hansen_80_A = xDeclare.cVariables.Get_Base_Variable(855, GroupID, 0, 1)
                Hansen_80_A1 = xDeclare.cVariables.Get_Base_Variable(860, GroupID, 0, 1)
                Hansen_80_B = xDeclare.cVariables.Get_Base_Variable(861, GroupID, 0, 1)
                If Hansen_80_A <= 0.0# Then Hansen_80_A = 0.001
                If Hansen_80_A1 <= 0.0# Then Hansen_80_A1 = 0.0001
                If Hansen_80_B <= 0.0# Then Hansen_80_B = 0.0001
                ' The edited one of A, A1 and B drives the other two through A1 = 0.005/√A and B =
                ' √A/200; editing A1 to 0.0025 gives A = 4 and B = 0.01.
                Select Case VarID
                    Case 855
                        Hansen_80_A1 = 0.005 / Math.Pow(Hansen_80_A, 0.5)
                        Hansen_80_B = Math.Pow(Hansen_80_A, 0.5) / 200.0#
                    Case 860
                        Hansen_80_A = Math.Pow((0.005 / Hansen_80_A1), 2.0#)
                        Hansen_80_B = Math.Pow(Hansen_80_A, 0.5) / 200.0#
                    Case 861
                        Hansen_80_A = Math.Pow((200.0# * Hansen_80_B), 2.0#)
                        Hansen_80_A1 = 0.005 / Math.Pow(Hansen_80_A, 0.5)
                End Select
                'Set values
                xDeclare.cVariables.Set_Base_Variable(Hansen_80_A, 855, GroupID, 0, 1)
                xDeclare.cVariables.Set_Base_Variable(Hansen_80_A1, 860, GroupID, 0, 1)
                xDeclare.cVariables.Set_Base_Variable(Hansen_80_B, 861, GroupID, 0, 1)
                Synchronize_Input = True
            Case "Zhang"
                Zhang_Constant_D = xDeclare.cVariables.Get_Base_Variable(855, GroupID, 0, 1)
                Zhang_Constant_G = xDeclare.cVariables.Get_Base_Variable(857, GroupID, 0, 1)
                Zhang_Constant_D1 = 0.0#
                Zhang_Constant_G1 = 0.0#
                If Zhang_Constant_D <= 0.0# Then Zhang_Constant_D = 0.001
                If Zhang_Constant_G < 0.0# Then Zhang_Constant_G = 0.0#
                ' Editing D adjusts G as Calc_tz_qz_Resistance does. Editing G instead sets D to
                ' G/0.0025 once G/D reaches 0.0025. Only D and G are stored.
                Select Case VarID
                    Case 855
                        Zhang_Constant_D1 = 0.005 - Zhang_Constant_G / Zhang_Constant_D
                        If Zhang_Constant_D1 <= 0.0# Then Zhang_Constant_D1 = 0.0# : Zhang_Constant_G = 0.005 * Zhang_Constant_D
                        Zhang_Constant_G1 = 0.0025 - Zhang_Constant_G / Zhang_Constant_D
                        If Zhang_Constant_G1 <= 0.0# Then Zhang_Constant_G1 = 0.0# : Zhang_Constant_G = 0.0025 * Zhang_Constant_D : Zhang_Constant_D1 = 0.005 - Zhang_Constant_G / Zhang_Constant_D
                    Case 857
                        Zhang_Constant_D1 = 0.005 - Zhang_Constant_G / Zhang_Constant_D
                        If Zhang_Constant_D1 <= 0.0# Then Zhang_Constant_D1 = 0.0# : Zhang_Constant_D = Zhang_Constant_G / 0.005
                        Zhang_Constant_G1 = 0.0025 - Zhang_Constant_G / Zhang_Constant_D
                        If Zhang_Constant_G1 <= 0.0# Then Zhang_Constant_G1 = 0.0# : Zhang_Constant_D = Zhang_Constant_G / 0.0025 : Zhang_Constant_D1 = 0.005 - Zhang_Constant_G / Zhang_Constant_D
                End Select
                ' This avoids dividing by zero, which would also arise for other VarIDs, where D1
                ' and G1 stay 0.
                If Zhang_Constant_D1 = 0.0# Then Zhang_Constant_D1 = 0.0000001
                Zhang_constant_m = (4.0# * (Zhang_Constant_G1) * (Zhang_Constant_D1 - Zhang_Constant_G1)) / (Zhang_Constant_D1 * Zhang_Constant_D1)
                ' The adjusted D and G are saved regardless; the message only warns.
                If Zhang_constant_m < 0.0# Then
                    X = ""
                    X = X & "WARNING! Your selection returns Gamma(Γ) < 0.  "
                    X = X & "Please revise your input accordingly"
                    MsgBox(X, MsgBoxStyle.Information, "Invalid Input")
                End If
                xDeclare.cVariables.Set_Base_Variable(Zhang_Constant_D, 855, GroupID, 0, 1)
                xDeclare.cVariables.Set_Base_Variable(Zhang_Constant_G, 857, GroupID, 0, 1)
                Synchronize_Input = True
        End Select

    End Function

#Region "Event Procedures"
#End Region

End Class
