''' <summary>
''' Fills the four output combo boxes on the toolbar and keeps their choices in the cVariables
''' store: pile (box 52, variable 351), method (54, 352), group (56, 353) and period (58, 354).
''' Stored choices are 1-based while each box's SelectedIndex is 0-based, so every fill subtracts
''' one and Validate_Output_Options adds one when a choice comes back. Each fill clamps an
''' out-of-range stored choice to 1 and restores Save_Marker to its value on entry.
''' Initialize_All_Output_Options runs all four fills with Initializing_Output set, and
''' Enable_Output_Options passes each box's settings to Modify_Toolbar_Combobox according to the
''' form name.
''' </summary>
Public Class clsOutput_Options

#Region " Initialize_All_Output_Options - Friend, Sub "
    Friend Sub Initialize_All_Output_Options()

        AppLog.Add("...Initialize_Output_Options()")

        ' Initializing_Output is True only while the four boxes are being refilled and is cleared
        ' after the last one.
        Initializing_Output = True
        Initialize_Output_cboPile()
        Initialize_Output_cboMethod()
        Initialize_Output_cboGroup()
        Initialize_Output_cboPeriod()
        Initializing_Output = False

    End Sub
#End Region

#Region " Initialize_Output_cboPile - Friend, Sub "
    Friend Sub Initialize_Output_cboPile()

        '////////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Purpose: Initializes the comboBox to select string name of available Pile names
        '// Requires: 
        '// Returns: Nothing
        '////////////////////////////////////////////////////////////////////////////////////////////////////////////

        Dim SaveMarker As Boolean = Save_Marker
        Dim CurrentIndex As Integer
        ' Sized to the pile count so Pile(1) through Pile(Count) mirror the list entries; index 0
        ' stays empty, matching PileList, whose entry 0 supplies the count.
        Dim Pile(PileList(0).Count) As String

        cToolbar.myComboBox(52).Items.Clear()

        Dim i As Integer
        For i = 1 To PileList(0).Count
            Pile(i) = PileList(i).Text
            cToolbar.myComboBox(52).Items.Add(Pile(i))
        Next i

        CurrentIndex = cVariables.Get_Base_Variable(351, 0, 0, 1)

        ' A stored pile below 1 or past the end of the list falls back to the first pile and is written back.
        If CurrentIndex < 1 Or CurrentIndex > PileList(0).Count Then CurrentIndex = 1
        ' Unlike the group and period boxes, the pile choice is written back even when it was
        ' already valid.
        cVariables.Set_Base_Variable(CurrentIndex, 351, 0, 0, 1)

        ' Stored pile 1 selects the first item, SelectedIndex 0.
        cToolbar.myComboBox(52).SelectedIndex = CurrentIndex - 1

        ' Restores the flag to its value on entry, so refilling the box and writing variable 351
        ' leave Save_Marker unchanged overall.
        Save_Marker = SaveMarker

    End Sub
#End Region

#Region " Initialize_Output_cboMethod - Friend, Sub "
    Friend Sub Initialize_Output_cboMethod()

        '////////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Purpose: Initializes the comboBox to select string name of output method options
        '// Requires: 
        '// Returns: Nothing
        '////////////////////////////////////////////////////////////////////////////////////////////////////////////

        Dim SaveMarker As Boolean = Save_Marker

        Dim CurrentIndex As Integer

        cToolbar.myComboBox(54).Items.Clear()

        cToolbar.myComboBox(54).Items.Add("Stress")
        cToolbar.myComboBox(54).Items.Add("CPT")

        CurrentIndex = cVariables.Get_Base_Variable(352, 0, 0, 1)
        ' Only two methods are listed, so any stored value outside 1 to 2 becomes 1 (Stress); the
        ' value is rewritten every time, as for the pile box.
        If CurrentIndex < 1 Or CurrentIndex > 2 Then CurrentIndex = 1
        cVariables.Set_Base_Variable(CurrentIndex, 352, 0, 0, 1)

        cToolbar.myComboBox(54).SelectedIndex = CurrentIndex - 1


        Save_Marker = SaveMarker


    End Sub
#End Region

#Region " Initialize_Output_cboGroup - Private, Sub "
    Private Sub Initialize_Output_cboGroup()

        '////////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Purpose: Initializes the comboBox to select string name of Group options
        '// Requires: 
        '// Returns: Nothing
        '////////////////////////////////////////////////////////////////////////////////////////////////////////////

        Dim SaveMarker As Boolean = Save_Marker

        Dim CurrentIndex As Integer, i As Integer


        cToolbar.myComboBox(56).Items.Clear()

        'Add the list of options
        For i = 1 To GroupList(0).Count
            cToolbar.myComboBox(56).Items.Add(GroupList(i).Text)
        Next i

        CurrentIndex = cVariables.Get_Base_Variable(353, 0, 0, 1)

        ' A stored group outside the current list, e.g. 4 after the list shrinks to 3, falls back
        ' to the first group, and only then is the store rewritten.
        If CurrentIndex < 1 Or CurrentIndex > GroupList(0).Count Then
            CurrentIndex = 1
            cVariables.Set_Base_Variable(CurrentIndex, 353, 0, 0, 1)
        End If

        'Set the current index
        cToolbar.myComboBox(56).SelectedIndex = CurrentIndex - 1

        Save_Marker = SaveMarker

    End Sub
#End Region

#Region " Initialize_Output_cboPeriod - Private, Sub "
    Private Sub Initialize_Output_cboPeriod()

        '////////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Purpose: Initializes the comboBox to select string name of Period options
        '// Requires: 
        '// Returns: Nothing
        '////////////////////////////////////////////////////////////////////////////////////////////////////////////

        Dim SaveMarker As Boolean = Save_Marker

        Dim CurrentIndex As Integer

        cToolbar.myComboBox(58).Items.Clear()

        cToolbar.myComboBox(58).Items.Add("Initial")
        cToolbar.myComboBox(58).Items.Add("Final")

        CurrentIndex = cVariables.Get_Base_Variable(354, 0, 0, 1)

        ' Periods are fixed at two, Initial and Final; an out-of-range value resets to Initial.
        If CurrentIndex < 1 Or CurrentIndex > 2 Then
            CurrentIndex = 1
            cVariables.Set_Base_Variable(CurrentIndex, 354, 0, 0, 1)
        End If

        cToolbar.myComboBox(58).SelectedIndex = CurrentIndex - 1

        Save_Marker = SaveMarker

    End Sub
#End Region


    Friend Function Validate_Output_Options(ByVal Name As String, ByVal Selected As Integer) As Boolean

        '////////////////////////////////////////////////////////////////////////////////////////////////////////////
        '// Purpose: Validates that the output options are still valid (The input arrays may have changed thru the
        '//          ..Wizard Option Control)
        '// Requires: Name of the Selection calling this function
        '//           The index in the combobox of the that name
        '// Returns: True if valid changes were made
        '////////////////////////////////////////////////////////////////////////////////////////////////////////////

        Validate_Output_Options = False
        ' Before an analysis exists (Analysis_Marker below 1) no choice is recorded and False is
        ' returned.
        If Analysis_Marker < 1 Then Exit Function

        ' Converts the box's 0-based index to the stored 1-based value; e.g. picking Final, index
        ' 1, stores 2.
        Selected = Selected + 1

        Dim PileID, MethodID, GroupID, PeriodID As Integer

        ' Each box writes only its own variable, and only when the choice differs, so True means a
        ' stored option actually changed; an unrecognized Name returns False.
        Select Case Name
            Case "cboPile"
                PileID = cVariables.Get_Base_Variable(351, 0, 0, 1)
                If PileID <> Selected Then
                    PileID = Selected
                    cVariables.Set_Base_Variable(PileID, 351, 0, 0, 1)
                    Validate_Output_Options = True
                End If
            Case "cboMethod"
                MethodID = cVariables.Get_Base_Variable(352, 0, 0, 1)
                If MethodID <> Selected Then
                    MethodID = Selected
                    cVariables.Set_Base_Variable(MethodID, 352, 0, 0, 1)
                    Validate_Output_Options = True
                End If
            Case "cboGroup"
                GroupID = cVariables.Get_Base_Variable(353, 0, 0, 1)
                If GroupID <> Selected Then
                    GroupID = Selected
                    cVariables.Set_Base_Variable(GroupID, 353, 0, 0, 1)
                    Validate_Output_Options = True
                End If
            Case "cboPeriod"
                PeriodID = cVariables.Get_Base_Variable(354, 0, 0, 1)
                If PeriodID <> Selected Then
                    PeriodID = Selected
                    cVariables.Set_Base_Variable(PeriodID, 354, 0, 0, 1)
                    Validate_Output_Options = True
                End If
        End Select

    End Function


    Friend Sub Enable_Output_Options(ByVal frmName As String)

        ' Every box is first passed False, False, so a form not named below leaves all four in
        ' that state.
        cToolbar.Modify_Toolbar_Combobox(52, False, False)
        cToolbar.Modify_Toolbar_Combobox(54, False, False)
        cToolbar.Modify_Toolbar_Combobox(56, False, False)
        cToolbar.Modify_Toolbar_Combobox(58, False, False)


        Select Case frmName
            Case "frmStressTotal"
                ' Only frmStressTotal gets True, True, and only for the group box.
                cToolbar.Modify_Toolbar_Combobox(56, True, True)
        End Select

    End Sub

End Class
