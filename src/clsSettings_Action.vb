' Decides which fields of one group's settings form are shown. Every variable on control 5 is made
' visible, and then a pipe-separated list of variable IDs is hidden. That list is built from
' variable 841 of the group and from settings 133 and 135 of group 110. Option Strict Off allows
' values from Get_Base_Variable to be compared with strings directly.
Option Strict Off
Option Explicit On

Public Class clsSettings_Action
	
	Friend Sub Set_Visibility(ByVal GroupID As Integer)
' ************************************************************
' ************************************************************
' ************************************************************
		
		Dim Form_Visible As Boolean
		Dim Field As String
		Dim Field_Text As String
		Dim Construction_Method As String
		Dim Static_Correlation As String
		Dim ControlNo As Integer
		Dim VarID As Integer
		Dim Array_Row As Integer
		Dim Field_Split() As String
		
		Field_Text = ""
		
		ControlNo = 5
		
		For Counter As Integer = 1 To InputInfo(ControlNo, 0).Count
			VarID = (InputInfo(ControlNo, Counter).VarID1)
			Array_Row = RevVarID(VarID)
			VariableInfo(Array_Row).Visible = True
		Next Counter

PF1:
' ******************************************************************************
' * Disable Shaft Interface Settings Control when Shaft Interface Fields are present
' ******************************************************************************
		Form_Visible = True
		' Only the exact text "Disregard" hides 1843, 1844 and 1846.
		If cVariables.Get_Base_Variable(841, GroupID, 0, 1) = "Disregard" Then
			' 5.0.0.57
			Form_Visible = False
		End If
		If Form_Visible = False Then
			Field_Text = Field_Text & "1843|" & "1844|" & "1846|"
		End If
		
' ******************************************************************************
' * Disable Static Correlation if not applicable
' ******************************************************************************
		
PF2:
		Field = cVariables.Get_Base_Variable(133, 110, 0, 1)
		Static_Correlation = cVariables.Get_Base_Variable(135, 110, 0, 1)
		Construction_Method = cVariables.Get_Base_Variable(136, 110, 0, 1)
		
		Select Case Field
			Case Is = "Eslami & Fellenius (CPTu)"
				' Overwriting the local copy of setting 135 stops the check below from adding
				' 1136, so with this choice 1136 stays visible. The stored setting is not changed.
				Static_Correlation = "As per Eslami-Fellenius"
				Field_Text = Field_Text & "1135|"
			Case Is = "Static", "Meyerhof (SPT)", "N-Index (SPT)", "Decourt (SPT)", "O'Neill & Reese (SPT)"
				Field_Text = Field_Text & "1135|" & "1136|"
			Case Else
		End Select
		
		' An ID may appear in the list twice, and hiding it twice is harmless.
		If Static_Correlation = "As defined in soil layers" Then
			Field_Text = Field_Text & "1136|"
		End If
		
		If Len(Field_Text) > 0 Then
			' The trailing pipe leaves an empty last piece, which the length check skips.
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
End Class
