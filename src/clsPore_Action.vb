''' <summary>
''' Maintains a per-group table of rows whose count is held in variable 516 and whose three columns
''' are variables 517, 518 and 519. All values are read and written through cVariables with 1-based
''' row numbers. Add_New_Record, Delete_Record, Delete_All_Records and Sort_Profile_By_Depth move or
''' clear whole rows, so the three columns stay together, and each one updates 516 to match.
''' Calculate_Equivalent_Pressure keeps 518 and 519 of one row in step, using the unit weight and
''' gravity settings of group 110. Recalc_All_Pore_Pressure applies the 518-to-519 direction to
''' every row of every tree entry named frmPore. Set_Visibility decides which of the group's fields
''' are shown.
''' </summary>
Public Class clsPore_Action
	
	
	Friend Sub Set_Visibility(ByVal GroupID As Integer)
		' ************************************************************
		
		Dim Field_Text As String
		Dim ControlNo As Integer
		Dim VarID As Integer
		Dim Array_Row As Integer
		Dim Field_Split() As String
		
		Dim Hydrostatic_Correlation As String
		
		Field_Text = ""
		
		ControlNo = 8
		
		' Slot 0 of an InputInfo row holds the entry count, so entries run from 1. Every variable
		' on control 8 is made visible first, and the list built below then hides the ones that do
		' not apply.
		For Counter As Integer = 1 To InputInfo(ControlNo, 0).Count
			VarID = (InputInfo(ControlNo, Counter).VarID1)
			' RevVarID maps a variable ID to its row in VariableInfo.
			Array_Row = RevVarID(VarID)
			VariableInfo(Array_Row).Visible = True
		Next Counter
		
PF2:
		' Group 131 hides a different pair of fields than every other group.
		Select Case GroupID
			Case Is = 131
				Field_Text = Field_Text & "1502|" & "1526|"
			Case Else
				Field_Text = Field_Text & "1501|" & "1525|"
		End Select
		
		Hydrostatic_Correlation = cVariables.Get_Base_Variable(507, GroupID, 0, 1)
		
		' Any value of variable 507 other than exactly "Hydrostatic", including an empty one,
		' takes the Else branch.
		Select Case Hydrostatic_Correlation
			Case Is = "Hydrostatic"
				Field_Text = Field_Text & "1515|" & "1516|" & "1517|" & "517|"
			Case Else
				Field_Text = Field_Text & "1510|" & "1511"
		End Select
		
		If Len(Field_Text) > 0 Then
			' The IDs are pipe-separated, and the trailing pipe leaves an empty last piece. The
			' length check skips that piece, so CInt never sees an empty string.
			Field_Split = Field_Text.Split("|")
			
			For Counter As Integer = 0 To Field_Split.Count - 1
				If Len(Field_Split(Counter)) > 0 Then
					VarID = CInt(Field_Split(Counter))
					Array_Row = RevVarID(VarID)
					VariableInfo(Array_Row).Visible = False
				End If
			Next
		End If
		
	End Sub
	
	
	''' <summary>
	''' Removes row ArrayID by shifting every later row up one place, zeroing the freed last row and
	''' reducing the count. Returns the row to select afterwards, which is ArrayID clamped to the
	''' new count. With a count of exactly 1, nothing is deleted and 0 is returned. Example: with a
	''' count of 4 and ArrayID 4, the shift loop does not run, row 4 is zeroed, the count becomes 3
	''' and 3 is returned.
	''' </summary>
	Friend Function Delete_Record(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
		Dim z_From As Double = 0.0R
		Dim z_To As Double = 0.0R
		Dim PP_Array As Integer = 0
		Dim ArrayCount As Integer
		Dim OutResult As Integer
		Dim PorePressure As Double = 0.0R
		
		Delete_Record = 0
		ArrayCount = cVariables.Get_Base_Variable(516, GroupID, 0, 1)
		
		If ArrayCount = 1 Then
			Exit Function
		End If
		
		' ******************************************************************
		' NOTE :
		' You have to either delete Depth_From or Depth_To.
		' If you delete Depth_From, subsequently Depth_From = Depth_To of preceding record,
		' Hydrostatic Pressure must be updated.
		' ******************************************************************
		
		For ctr As Integer = ArrayID To ArrayCount - 1
			' Row ctr+1 is copied into row ctr in ascending order, so each row is read before it
			' is overwritten.
			z_From = cVariables.Get_Base_Variable(517, GroupID, ctr + 1, 1)
			z_To = cVariables.Get_Base_Variable(518, GroupID, ctr + 1, 1)
			PorePressure = cVariables.Get_Base_Variable(519, GroupID, ctr + 1, 1)
			
			cVariables.Set_Base_Variable(z_From, 517, GroupID, ctr, 1)
			cVariables.Set_Base_Variable(z_To, 518, GroupID, ctr, 1)
			cVariables.Set_Base_Variable(PorePressure, 519, GroupID, ctr, 1)
		Next
		
		' After the shift, the old last row duplicates the row above it, so it is cleared.
		cVariables.Set_Base_Variable(PP_Array, 517, GroupID, ArrayCount, 1)
		cVariables.Set_Base_Variable(PP_Array, 518, GroupID, ArrayCount, 1)
		cVariables.Set_Base_Variable(PP_Array, 519, GroupID, ArrayCount, 1)
		
		OutResult = ArrayCount - 1
		cVariables.Set_Base_Variable(OutResult, 516, GroupID, 0, 1)
		
		Delete_Record = ArrayID
		If Delete_Record > OutResult Then
			Delete_Record = OutResult
		End If
		
	End Function
	
	
	''' <summary>
	''' Inserts an empty row at ArrayID, or just after it when Where is "Below" (any other value
	''' inserts at ArrayID). Rows at and beyond that position move down one. The new row takes
	''' column 517 from row ArrayID, with 518 and 519 zeroed. Example: with a count of 3, ArrayID 2
	''' and "Below", InsertID is 3; row 3 moves to row 4, row 3 gets row 2's 517 value, and the
	''' count becomes 4.
	''' </summary>
	Friend Sub Add_New_Record(ByVal ArrayID As Integer, ByVal Where As String, ByVal GroupID As Integer)
		Dim z_From As Double = 0.0R
		Dim z_To As Double = 0.0R
		Dim ArrayCount As Integer
		Dim PPHydroID As Double
		Dim InsertID As Integer
		Dim PorePressure As Double = 0.0R
		
		ArrayCount = cVariables.Get_Base_Variable(516, GroupID, 0, 1)
		' This is read before the shift loop, because when inserting at ArrayID that row is itself
		' moved down.
		PPHydroID = cVariables.Get_Base_Variable(517, GroupID, ArrayID, 1)
		InsertID = ArrayID
		
		If Where = "Below" Then
			InsertID = InsertID + 1
		End If
		
		' Runs from the last row backward, so each row is copied down before the row above
		' overwrites it.
		For ctr As Integer = ArrayCount To InsertID Step -1
			z_From = cVariables.Get_Base_Variable(517, GroupID, ctr, 1)
			z_To = cVariables.Get_Base_Variable(518, GroupID, ctr, 1)
			PorePressure = cVariables.Get_Base_Variable(519, GroupID, ctr, 1)
			
			cVariables.Set_Base_Variable(z_From, 517, GroupID, ctr + 1, 1)
			cVariables.Set_Base_Variable(z_To, 518, GroupID, ctr + 1, 1)
			cVariables.Set_Base_Variable(PorePressure, 519, GroupID, ctr + 1, 1)
		Next
		
		cVariables.Set_Base_Variable(PPHydroID, 517, GroupID, InsertID, 1)
		cVariables.Set_Base_Variable(0, 518, GroupID, InsertID, 1)
		cVariables.Set_Base_Variable(0, 519, GroupID, InsertID, 1)
		
		cVariables.Set_Base_Variable(ArrayCount + 1, 516, GroupID, 0, 1)
		
	End Sub
	
	
	''' <summary>
	''' Asks twice for confirmation. Only two Yes answers clear columns 517 to 519 of every row and
	''' return True.
	''' </summary>
	Friend Function Delete_All_Records(ByVal GroupID As Integer) As Boolean
		Dim Msg As MsgBoxResult
		Dim DefaultValue As Double()
		Dim DeleteField As Integer()
		Dim PromptMsg As String
		
		Delete_All_Records = False
		
		PromptMsg = ""
		PromptMsg = PromptMsg & "Do you want to reset user defined pore pressure?"
		Msg = MsgBox(PromptMsg, MsgBoxStyle.YesNo, "Reset Pore Pressure")
		
		If Msg = MsgBoxResult.No Then
			Exit Function
		End If
		
		PromptMsg = "Are you sure?  This action cannot be undone."
		Msg = MsgBox(PromptMsg, MsgBoxStyle.YesNo, "Reset Pore Pressure")
		
		If Msg = MsgBoxResult.No Then
			Exit Function
		End If
		
		' ******************************************************************************
		' Reset Pore Pressure
		' ******************************************************************************
		DefaultValue = New Double(2) {0.0R, 0.0R, 0.0R}
		'   1                    DepthID     Depth_From   Depth_To     PP_Hydrostatic
		DeleteField = {517, 518, 519}
		
		Dim Count As Integer
		Count = cVariables.Get_Base_Variable(516, GroupID, 0, 1)
		For iCtr As Integer = 1 To Count
			For iFld As Integer = 0 To 2
				cVariables.Set_Base_Variable(DefaultValue(iFld), DeleteField(iFld), GroupID, iCtr, 1)
			Next
		Next
		
		' ******************************************************************************
		' Reset Hydrostatic Pressure Array Count
		' ******************************************************************************
		cVariables.Set_Base_Variable(2, 516, GroupID, 0, 1)
		
		Delete_All_Records = True
		
	End Function
	
	''' <summary>
	''' Reorders rows by ascending column 517 and returns the new position of the row that was at
	''' ArrayID. Returns 0 when fewer than two rows exist or when ArrayID matches no row. Each sort
	''' key packs the 517 value, scaled to thousandths, into its integer part and the original row
	''' number into its fraction. One ArrayList.Sort therefore orders by 517, breaks ties by
	''' original row, and lets the row be recovered afterwards.
	''' </summary>
	Friend Function Sort_Profile_By_Depth(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
		Dim z_Merge As Double = 0.0R
		Dim z_From As Double
		Dim z_To As Double
		Dim ArrayCount As Integer
		Dim SortedList As ArrayList
		Dim Pt1_PPHydro As ArrayList
		Dim Pt2_PPHydro As ArrayList
		Dim PorePressure As Double = 0.0R
		Dim ActiveList As ArrayList
		
		Sort_Profile_By_Depth = 0
		ArrayCount = cVariables.Get_Base_Variable(516, GroupID, 0, 1)
		If ArrayCount < 2 Then
			Exit Function
		End If
		
		SortedList = New ArrayList
		Pt1_PPHydro = New ArrayList
		Pt2_PPHydro = New ArrayList
		ActiveList = New ArrayList
		
		' Copies of all three columns are kept in original order, so rows can then be rewritten in
		' place.
		For ctr As Integer = 1 To ArrayCount
			z_From = cVariables.Get_Base_Variable(517, GroupID, ctr, 1)
			z_To = cVariables.Get_Base_Variable(518, GroupID, ctr, 1)
			PorePressure = cVariables.Get_Base_Variable(519, GroupID, ctr, 1)
			
			' Example: a 517 value of 2.5 in row 3 gives 2500 + 0.003 = 2500.003. Row numbers from
			' 1 to 999 fit in the three decimal places.
			z_Merge = CLng(z_From * 1000) + ctr / 1000
			
			SortedList.Add(z_Merge)
			Pt1_PPHydro.Add(z_From)
			Pt2_PPHydro.Add(z_To)
			ActiveList.Add(PorePressure)
		Next
		
		SortedList.Sort()
		
		Dim z_Int As Double
		Dim z_Dec As Double
		Dim index As Integer
		
		For ctr As Integer = 1 To ArrayCount
			z_Merge = SortedList.Item(ctr - 1)
			z_Int = Fix(z_Merge)
			z_Dec = ((z_Merge - z_Int) * 1000)
			' Fix strips the integer part, and the fraction times 1000 gives back the original
			' row, so 2500.003 gives 3. Assigning the Double to an Integer rounds, which absorbs
			' floating-point error such as 2.9999999.
			index = z_Dec
			
			cVariables.Set_Base_Variable(Pt1_PPHydro.Item(index - 1), 517, GroupID, ctr, 1)
			cVariables.Set_Base_Variable(Pt2_PPHydro.Item(index - 1), 518, GroupID, ctr, 1)
			cVariables.Set_Base_Variable(ActiveList.Item(index - 1), 519, GroupID, ctr, 1)
			
			' The original row ArrayID has landed at position ctr, which becomes the result.
			If ArrayID = index Then
				Sort_Profile_By_Depth = ctr
			End If
		Next
		
	End Function
	
	''' <summary>
	''' Recomputes one column of row ArrayID from the other. A change to 518 gives 519 = 518 × unit
	''' weight × gravity / 1000, and a change to 519 gives the inverse; any other VarID changes
	''' nothing. Example with the defaults 1000 and 9.81: a 518 value of 10 gives 98.1 in 519, and
	''' 98.1 converts back to 10. Each result passes through xValidate_Double for its target
	''' variable before being stored.
	''' </summary>
	Friend Sub Calculate_Equivalent_Pressure(ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer)
		Dim Str_Unit_Weight As Double = cVariables.Get_Base_Variable(126, 110, 0, 1) ' Added in Version 4.0.40
		Dim Acceleration_Due_to_Gravity As Double = cVariables.Get_Base_Variable(127, 110, 0, 1)
		Dim j_Pt1_PPHydro As Double = 0.0R
		Dim Pt2_PPHydro As Double = 0.0R
		
		Dim OutResult As String = ""
		
		' ******************************************************************************
		' Check Unit Weight
		' ******************************************************************************
		If Str_Unit_Weight <= 0 Then
			' Non-positive settings are replaced, which also keeps the 519 branch from dividing by
			' zero.
			Str_Unit_Weight = 1000
		End If
		If Acceleration_Due_to_Gravity <= 0 Then
			Acceleration_Due_to_Gravity = 9.81
		End If
		
		Select Case VarID
			Case Is = 518
				j_Pt1_PPHydro = cVariables.Get_Base_Variable(518, GroupID, ArrayID, 1)
				Pt2_PPHydro = j_Pt1_PPHydro * Str_Unit_Weight * Acceleration_Due_to_Gravity / 1000
				OutResult = cVariables.xValidate_Double(CStr(Pt2_PPHydro), 519, GroupID, ArrayID)
				cVariables.Set_Base_Variable(OutResult, 519, GroupID, ArrayID, 1)
			Case Is = 519
				Pt2_PPHydro = cVariables.Get_Base_Variable(519, GroupID, ArrayID, 1)
				j_Pt1_PPHydro = Pt2_PPHydro * 1000 / Str_Unit_Weight / Acceleration_Due_to_Gravity
				OutResult = cVariables.xValidate_Double(CStr(j_Pt1_PPHydro), 518, GroupID, ArrayID)
				cVariables.Set_Base_Variable(OutResult, 518, GroupID, ArrayID, 1)
		End Select
		
	End Sub
	
	
	''' <summary>
	''' For every tree entry named frmPore, recomputes column 519 from 518 on all rows of its group.
	''' It uses the same formula as the 518 branch of Calculate_Equivalent_Pressure, with unit
	''' weight and gravity read once up front.
	''' </summary>
	Friend Sub Recalc_All_Pore_Pressure()
		' Added in Version 4.0.83 so that Pore Pressure for entire project can be recalculated
		' when Unit Weight of Water values has been changed
		' ************************************************************************************
		' * Declarations
		' ************************************************************************************
		Dim Str_Unit_Weight As Double
		Dim Acceleration_Due_to_Gravity As Double
		Dim j_Pt1_PPHydro As Double
		Dim Pt2_PPHydro As Double
		Dim Pt3_PPHydro As String
		
		Dim GroupID As Integer
		Dim PP_ArrayID As Integer
		
		Str_Unit_Weight = cVariables.Get_Base_Variable(126, 110, 0, 1)
		Acceleration_Due_to_Gravity = cVariables.Get_Base_Variable(127, 110, 0, 1)
		j_Pt1_PPHydro = 0.0R
		Pt2_PPHydro = 0.0R
		
		Pt3_PPHydro = ""
		
		' ******************************************************************************
		' Check Unit Weight
		' ******************************************************************************
		If Str_Unit_Weight <= 0 Then
			Str_Unit_Weight = 1000
		End If
		If Acceleration_Due_to_Gravity <= 0 Then
			Acceleration_Due_to_Gravity = 9.81
		End If
		
		' Slot 0 of TreeInfo supplies the entry count, so entries run from 1.
		For Forms As Integer = 1 To TreeInfo(0).Count
			If TreeInfo(Forms).Name = "frmPore" Then
				GroupID = TreeInfo(Forms).GroupID
				PP_ArrayID = cVariables.Get_Base_Variable(516, GroupID, 0, 1)
				
				For ArrayID As Integer = 1 To PP_ArrayID
					j_Pt1_PPHydro = cVariables.Get_Base_Variable(518, GroupID, ArrayID, 1)
					Pt2_PPHydro = j_Pt1_PPHydro * Str_Unit_Weight * Acceleration_Due_to_Gravity / 1000
					Pt3_PPHydro = cVariables.xValidate_Double(CStr(Pt2_PPHydro), 519, GroupID, ArrayID)
					cVariables.Set_Base_Variable(Pt3_PPHydro, 519, GroupID, ArrayID, 1)
				Next
			End If
		Next
		
	End Sub
End Class
