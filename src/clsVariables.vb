Option Strict Off
Option Explicit On


Public Class clsVariables

    '##################################
    ' Variable Management Calculations
    '##################################

#Region "After Edit Actions"

    ''' <summary>
    ''' The VarID step runs first. The FormID steps at the end run for every edit, whether or not
    ''' the VarID matched a case.
    ''' </summary>
    Friend Sub AfterEdit_Action(VarID As Integer, GroupID As Integer, ArrayID As Integer, Optional FormID As Integer = 0)

        'This is a module for specific actions that need to be performed when a variable is edited.  Here you have access to
        'both the old value and the new value, but note that the new value may not be validated yet.  You should use Get_Validated_Variable 
        'to obtain the validated value, and Get_Base_Variable to retrieve that old value, which is already validated.  This
        'old value can be safely re-set by using Set_Base_Variable.

        Select Case VarID
            Case 56
                Dim Message As String = "You must restart application for this change to take effect."
                MsgBox(Message, MsgBoxStyle.Information, "Change Format")

            Case 101
                'Project name shown on the status bar.
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID, ArrayID)
                cStatusbar.Set_Statusbar_Label(1, "Project: " & Question, True)

            Case 126, 127
                'Selecting toe or tip location will determine where the screens for pile toe/tip are shown.
                cForm_Action.Refresh_Forms("Water", 0)

            Case 841
                'Including residual load will divert some unit skin friction directly to the pile tip at a load equal to Rhres.
                'Some soils exhibit higher unit skin friction because of the initial pile settlement as the pile is loaded from zero to 
                'the ultimate load.  In contrast, a jacked pile will already be under preload, so there is no extra residual load.

                'Refresh the Option form.
                frmSettings.Refresh_Form(True)
                ' Compares the stored text, so only the exact value "Include" shows the warning.
                If cVariables.Get_Base_Variable(841, GroupID, 0) = "Include" Then
                    Dim Message As String = "Warning!  False resistance will be used in the loading test simulation."
                    MsgBox(Message, MsgBoxStyle.Information, "Residual Load Included")
                End If
                ' Focus is set after the refresh so that it lands on the redrawn control; the
                ' other Refresh_Form and Set_Focus pairs keep the same order.
                frmSettings.Set_Focus(841, 0)

            Case 201
                'Name of the layer must appear on the Node.  Also changes the Form Title.
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID, ArrayID)
                frmTreeGrid.Update_Node_Text(GroupID, Question)
                frmLayer.Text = "Soil Layer: " & Question

                'The t-z/q-z functions are selecteed by name from the Treeview, so any changes in the name
                'must be updated here and then revised in the cFunction_Action cell definitions.
                frmTreeGrid.Update_LayerInfo_Array()

            Case 206
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(206, 0)
            Case 133
                'Selecting the soil layer correlation will determine whether we ask for input of blows, pressure, or friction.
                'Also add an Su input if that is required.
                frmLayer.Refresh_Form(True)
                frmPile.Refresh_Form(True)
                frmSettings.Refresh_Form(True)
                ' The three forms are redrawn before the warnings, so the inputs the messages
                ' refer to are already on screen.
                Inform_User(133)
                frmSettings.Set_Focus(133, 0)
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID, ArrayID)
                cStatusbar.Set_Statusbar_Label(3, "Method: " & Question, True)
            Case 135
                'Selecting the friction angle correlation will determine whether we ask for input of Su.
                frmLayer.Refresh_Form(True)
                frmSettings.Refresh_Form(True)
                Inform_User(135)
                frmSettings.Set_Focus(135, 0)

            Case 232
                'Change in initial or final condition affects Layer form
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(232, 0)

            ' The refresh runs only for GroupID above 1.
            Case 701
                'Soil Type will determine which methods appear as possible choices.
                If GroupID > 1 Then
                    frmLayer.Refresh_Form(True)
                    frmLayer.Set_Focus(701, 0)
                End If
            Case 703
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(703, 0)
            Case 704
                'Refresh Soil parameters, since method may affect which items are shown
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(704, 0)

            Case 291, 292
                'Units for PPT changed.  Update all t-z function titles and resort values if necessary.
                cSoil_Action.Update_All_tz_Names(VarID, GroupID)

            Case 501, 502
                'Name of the pore pressure profile must reflect change in units
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID, ArrayID)
                frmTreeGrid.Update_Node_Text(GroupID, Question)
                frmPore.Text = "Pore Pressure: " & Question

            Case 507
                'Change in initial or final condition affects Layer form
                frmPore.Refresh_Form(True)
                frmPore.Set_Focus(VarID, 0)

            Case 517
                'PPT Profile data may change depth order
                Dim Depth_Ordered_NewIndex As Integer
                Depth_Ordered_NewIndex = cPore_Action.Sort_Profile_By_Depth(ArrayID, GroupID)
                ' A returned index of 0 or less means no reorder to show. Only a positive index
                ' redraws the form and moves focus to the row's new position. The pile and MeshZ
                ' sorts follow the same rule.
                If Depth_Ordered_NewIndex > 0 Then
                    frmPore.Refresh_Form(True)
                    frmPore.Set_Focus(VarID, Depth_Ordered_NewIndex)
                End If

            Case 518, 519
                'Change in pressure versus Equivalent Pressure
                Call cPore_Action.Calculate_Equivalent_Pressure(VarID, GroupID, ArrayID)

                'Display the new equivalent pressure here.  The cVariables method will not do that.
                If VarID = 518 Then
                    ' Each edit recalculates the partner column, so the other cell is the one
                    ' refreshed.
                    Dim Equivalent As String = cVariables.Get_Validated_Variable(519, GroupID, ArrayID)
                    frmPore.Refresh_Value(Equivalent, 519, ArrayID)
                End If
                If VarID = 519 Then
                    Dim Actual As String = cVariables.Get_Validated_Variable(518, GroupID, ArrayID)
                    frmPore.Refresh_Value(Actual, 518, ArrayID)
                End If

            Case 601
                'Excavation.  Must change node text on treeview according to variable edit.  Also change Form Title.
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID)
                frmTreeGrid.Update_Node_Text(GroupID, Question)
                frmExcv.Text = "Excavation: " & Question

            Case 602
                'Load.  Must change node text on treeview according to variable edit. Also change Form Title.
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID)
                frmTreeGrid.Update_Node_Text(GroupID, Question)
                frmLoad.Text = "Load: " & Question

            Case 605
                'Enable or disable the Load
                Dim Status As String = cVariables.Get_Base_Variable(605, GroupID)
                'Fix the picture and menu item corresponding to the Status label
                frmTreeGrid.Enable_Disable_Node(GroupID, Status)

            Case 606
                'Excavation has changed material or height; change other lines
                'OR, we've deleted the excavation and associated pressure
                frmExcv.Refresh_Form(True)
                frmExcv.Set_Focus(606, 0)

            Case 607
                'Load has changed magnitude or area; Force has changed X, Y, or Magnitude, Moment has changed Z coordinate
                'OR, we've deleted the load and associated pressure/unit skin friction
                frmLoad.Refresh_Form(True)
                frmLoad.Set_Focus(607, 0)
            Case 645, 646, 632
                'Corner or Side has changed
                'Possibly the user chose the polygon option, in which case we need to fix the 4th corner the user failed to specify.
                Dim Change_Row As Integer = 0
                ' The fourth corner is only completed for edits from FormID 10. A Change_Row above
                ' 0 is the row that was rewritten.
                If FormID = 10 Then
                    Change_Row = cLoad_Action.Update_Polygon_4th_Corner(VarID, GroupID, ArrayID)
                    If Change_Row > 0 Then
                        Dim Corner As String = cVariables.Get_Validated_Variable(632, GroupID, Change_Row)
                        frmLoad.Refresh_Value(Corner, 632, Change_Row)
                    End If
                End If

            Case 801
                'Name of the Pile must appear on the Node.  Also changes the Form Title.
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID)
                frmTreeGrid.Update_Node_Text(GroupID, Question)
                frmPile.Text = "Pile: " & Question

            Case 813
                'Need to update the areas after changing the pile shape
                Dim Profile As String = cVariables.Get_Base_Variable(801, GroupID)
                Dim Shape As String = cVariables.Get_Base_Variable(813, GroupID)
                'Recalculate all of the areas and perimeters
                Dim Order_Not_Changed As Boolean
                Order_Not_Changed = cPile_Action.Re_Calculate_All_Areas(GroupID)
                'Also need to redraw all of the variables associated with Dimension, since we've deleted all the lines
                frmPile.Refresh_Form(True)
                frmPile.Set_Focus(813, 0)

            Case 816
                'Changing the Outer Dimension D1, D1x, or D1y input, or the Inner Dimension D2, D2x, or D2y
                'will redraw the area and perimeter values.
                Dim Area_Done As Boolean
                Area_Done = cPile_Action.Calculate_Areas(VarID, GroupID, ArrayID)
                If Area_Done Then
                    Dim Column_Value(2) As String
                    Dim Column_VarID(2) As Integer
                    Dim j As Integer

                    Column_VarID(0) = 817
                    Column_VarID(1) = 818
                    Column_VarID(2) = 819

                    'No need to identify a row number, these values are constant
                    For j = 0 To 2
                        ' The outputs 817–819 are single values at ArrayID 0, while the Stickup
                        ' outputs 827–829 below are per row.
                        Column_Value(j) = cVariables.Get_Validated_Variable(Column_VarID(j), GroupID)
                        frmPile.Refresh_Value(Column_Value(j), Column_VarID(j), 0)
                    Next j
                End If

            Case 826
                'Changing the Stickup input will redraw the area and perimeter values.
                Dim Area_Done As Boolean
                Area_Done = cPile_Action.Calculate_Areas(VarID, GroupID, ArrayID)
                If Area_Done Then
                    Dim Column_Value(2) As String
                    Dim Column_VarID(2) As Integer
                    Dim j As Integer

                    Column_VarID(0) = 827
                    Column_VarID(1) = 828
                    Column_VarID(2) = 829

                    For j = 0 To 2
                        Column_Value(j) = cVariables.Get_Validated_Variable(Column_VarID(j), GroupID, ArrayID)
                        frmPile.Refresh_Value(Column_Value(j), Column_VarID(j), ArrayID)
                    Next j
                End If

            Case 815
                'Change in the pile toe or tip requires an update of the pile embedment in the status bar.
                Dim Embedment As String = cPile_Action.Get_Pile_Embedment_Label()
                cStatusbar.Set_Statusbar_Label(4, "Embedment: " & Embedment, True)

            Case 825
                'Pile profile data may change depth order.  Check the added or changed row number with the sorted row number.
                Dim Depth_Ordered_NewIndex As Integer
                Depth_Ordered_NewIndex = cPile_Action.Sort_Profile_By_Depth(ArrayID, GroupID)
                If Depth_Ordered_NewIndex > 0 Then
                    frmPile.Refresh_Form(True)
                    frmPile.Set_Focus(825, Depth_Ordered_NewIndex)
                End If

                'Change in the pile toe or tip requires an update of the pile embedment in the status bar.
                Dim Embedment As String = cPile_Action.Get_Pile_Embedment_Label()
                ' The embedment label is refreshed whether or not the sort changed the order.
                cStatusbar.Set_Statusbar_Label(4, "Embedment: " & Embedment, True)
            Case 814
                'Change in initial or final condition pertinent to the pile; 
                '   need to redraw form with new initial or final labels
                '   need to change statusbar for Final cases
                frmPile.Refresh_Form(True)
                frmPile.Set_Focus(814, 0)

                'Change in the pile toe or tip requires an update of the pile embedment in the status bar.
                Dim Embedment As String = cPile_Action.Get_Pile_Embedment_Label()
                cStatusbar.Set_Statusbar_Label(4, "Embedment: " & Embedment, True)

            Case 876
                'Pile Group name must reflect change in units
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID)
                frmTreeGrid.Update_Node_Text(GroupID, Question)
                frmPile_Group.Text = "Pile Group: " & Question

            Case 884
                'Pile group Initial / Final Condition; re-draw site plan
                frmPile_Group.Refresh_Form(True)
                frmPile_Group.Set_Focus(884, 0)

            Case 883
                'Changed the pile spacing layout; re-draw site plan
                frmPile_Group.Refresh_Form(True)
                frmPile_Group.Set_Focus(883, 0)

            Case 851
                'Function name must reflect change in depth units
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID)
                frmTreeGrid.Update_Node_Text(GroupID, Question)
                frmFunction.Text = "t-z/q-z Function: " & Question

                'The t-z/q-z functions are selecteed by name from the Treeview, so any changes in the name
                'must be updated here and then revised in the cFunction_Action cell definitions.
                frmTreeGrid.Update_tzInfo_Array(Question)
                'Update the t-z graph, in case Reference Pile was renamed
                frmTZGraph.Refresh_Form(False)

            Case 853
                'Selecting a new method from the list, changes the form.
                Dim Correlation1 As Boolean
                ' The method change is synchronised through VarID 855. The form is redrawn whether
                ' or not that reports a change.
                Correlation1 = cFunction_Action.Synchronize_Input(855, GroupID)

                'Re-draw the form
                frmFunction.Refresh_Form(True)
                frmFunction.Set_Focus(853, 0)
                'Update the t-z graph, now that we know what design units are obtained
                frmTZGraph.Refresh_Form(False)

            Case 867, 866
                'Update the t-z graph
                frmTZGraph.Refresh_Form(False)

            Case 855, 862, 860, 861, 857
                'If the t-z function is re-selected and the solving options change, we need
                'to re-draw the form.
                Dim Correlation1 As Boolean
                Correlation1 = cFunction_Action.Synchronize_Input(VarID, GroupID)
                ' Here the form is redrawn only when Synchronize_Input reports a change; the graph
                ' is always refreshed.
                If Correlation1 Then
                    frmFunction.Refresh_Form(True)
                    frmFunction.Set_Focus(VarID, 0)
                End If
                'Update the t-z graph, in case input, method, or output format changed
                frmTZGraph.Refresh_Form(False)

            Case 856, 858
                'Update the t-z graph, in case input, method, or output format changed
                frmTZGraph.Refresh_Form(False)

            Case 924
                'MeshZ Profile data sorted by Depth.  Check the added or changed row number with the sorted row number.
                Dim Depth_Ordered_NewIndex As Integer
                Depth_Ordered_NewIndex = cMesh_Action.Sort_MeshZ_By_Depth(ArrayID, GroupID)
                If Depth_Ordered_NewIndex > 0 Then
                    frmMeshZ.Refresh_Form(True)
                    frmMeshZ.Set_Focus(924, Depth_Ordered_NewIndex)
                End If


            Case 151
                'Name of the CPT must appear on the Node.  Also changes the Form Title.
                Dim Question As String = cVariables.Get_Base_Variable(VarID, GroupID)
                frmTreeGrid.Update_Node_Text(GroupID, Question)
                ' The CPT form title is the name alone, with no prefix.
                frmCone.Text = Question
                frmCone.Set_Focus(VarID, 0)

        End Select


        '#############################################
        'Some additional actions perhaps for all items
        '#############################################

        'Site plan needs to be updated
        If FormID = 10 Then Site_Plan_Marker = True

        ' Site_Plan_Marker is only ever set here, never cleared, and only for edits from FormIDs
        ' 9, 10, 11 and 16.
        If FormID = 9 Then Site_Plan_Marker = True
        If FormID = 11 Then Site_Plan_Marker = True
        If FormID = 16 Then Site_Plan_Marker = True


        'If variable is editable on the layer form, then there may be complexity caused by the layered table
        'We need to re-calculate everything in the layer group and record the validated value to the row set.
        'Otherwise the table shows a blank when the form is activated again, and a prompt to unsaved data appears.

        If FormID = 6 Then
            Dim Input_Row As String = ""
            Dim Input_ID As String = ""

            ' Layer_Action fills Input_Row and Input_ID as "|"-separated lists in matching order.
            ' An empty Input_Row means there is nothing to refresh.
            cSoil_Action.Layer_Action(VarID, GroupID, Input_Row, Input_ID)

            If Len(Input_Row) > 0 Then
                'Layer row is not missing, update the value on the Layer form
                Dim RowArray() As String = Input_Row.Split("|")
                Dim IDArray() As String = Input_ID.Split("|")

                For i As Integer = 0 To RowArray.Count - 1
                    ' Empty entries, such as one left by a trailing "|", are skipped.
                    If Len(RowArray(i)) > 0 Then
                        ' Each Input_Row entry is used as the variable ID to refresh. The Input_ID
                        ' entry at the same position is its value in calculation units, converted
                        ' here to design units. Input_ID needs at least as many entries as
                        ' Input_Row.
                        Dim Row As Integer = RowArray(i)
                        Dim New_Layer_Value As String = cVariables.xConvert_Double(IDArray(i), Row, 2)
                        frmLayer.Refresh_Value(New_Layer_Value, Row, 0)
                    End If
                Next
            End If
        End If


    End Sub
#End Region

    ''' <summary>
    ''' Both methods are read from group 110, not from the group that was edited.
    ''' </summary>
    Friend Sub Inform_User(VarID As Integer)

        'This is a module for informing the User that the analysis methods have specific input requirements that are 
        'not immediately apparent.
        Dim Message As String = ""
        Select Case VarID
            Case 133, 135
                'Selecting the soil layer correlation will determine whether we ask for input of blows, pressure, or friction.
                'Selecting the friction angle correlation will determine whether we ask for input of Su.
                Dim Soil_Method, Phi_Method As String
                Dim Change_Soil_Type, Change_Pile_Properties As Boolean
                Change_Soil_Type = False
                Change_Pile_Properties = False
                Soil_Method = cVariables.Get_Base_Variable(133, 110)
                Phi_Method = cVariables.Get_Base_Variable(135, 110)

                'All of these methods use the soil_Type provided by the User.
                '    Static, 
                '    Eslami & Fellenius (CPTu), 
                '    Meyerhof (SPT), 
                '    N-Index (SPT),
                '    Schmertmann & Nottingham (CPT), 
                '    deRuiter & Beringen - Dutch (CPT), 
                '    Bustamente - LCPC (CPT), 
                '    Decourt (SPT), 
                '    O'Neill & Reese (SPT) 

                Select Case Soil_Method
                    ' "Static" and any method not listed here show no message.
                    Case "Static"
                    Case "Eslami & Fellenius (CPTu)", "Meyerhof (SPT)", "N-Index (SPT)"
                        Change_Pile_Properties = True
                    ' For these three CPT methods the soil-type warning is skipped when the
                    ' friction angle method is "As per Eslami-Fellenius".
                    Case "Schmertmann & Nottingham (CPT)", "deRuiter & Beringen - Dutch (CPT)",
                        "Bustamente - LCPC (CPT)"
                        Change_Pile_Properties = True
                        'Prompt for soil type change if active
                        If Phi_Method = "As per Eslami-Fellenius" Then
                        Else
                            Change_Soil_Type = True
                        End If
                    Case "Decourt (SPT)"
                        Change_Pile_Properties = True
                        Change_Soil_Type = True
                    Case "O'Neill & Reese (SPT)"
                        Change_Pile_Properties = True
                End Select

                If Change_Soil_Type Then
                    Message = "Important:  Review all soil layers and set the Soil Type accordingly."
                    MsgBox(Message, MsgBoxStyle.Information, "Soil Type Required")
                End If

                ' The pile message appears only when the soil method itself changed. A change of
                ' VarID 135 can show only the soil-type message.
                If VarID = 133 Then
                    'Route to the pile properties if friction correlations were changed
                    If Change_Pile_Properties Then
                        Message = "Important:  Review pile data and set the resistance parameters."
                        MsgBox(Message, MsgBoxStyle.Information, "Pile Resistance Parameters")
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Only VarID 11 opens a dialog. Every other VarID, and a cancelled dialog, returns OldValue.
    ''' </summary>
    Friend Function Get_Variable_By_Form(ByVal OldValue As String, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer, ByVal DatasetID As Integer) As String

        Dim Variable As String = OldValue
        Select Case VarID
            Case 11
                'Project Folder will ask for and use the selected directory
                Dim dlgFolder As New FolderBrowserDialog
                dlgFolder.Description = "Select Folder"
                dlgFolder.SelectedPath = OldValue
                dlgFolder.ShowNewFolderButton = True
                If dlgFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Variable = dlgFolder.SelectedPath
                    ' Saved at once to group 1, array 0 of DatasetID, whatever GroupID was passed.
                    cVariables.Set_Base_Variable(Variable, VarID, 1, 0, DatasetID)
                End If

        End Select

        Get_Variable_By_Form = Variable

    End Function

#Region "Get and Set Variable Values"
    ''' <summary>
    ''' CBID 0 reads user defaults and 1 reads project data; any other value returns the text
    ''' "NULL".
    ''' </summary>
    Friend Function Get_Base_Variable(VariableID As Integer, GroupID As Integer, Optional ArrayID As Integer = 0, Optional CBID As Integer = 1) As String

        'This assumes that tData.Group = GroupID, and that tData.ArrayID = ArrayID
        Dim Base_Value As String = "NULL"
        Select Case CBID
            Case 0
                Base_Value = cUser_Defaults.Get_Data_From_tData(VariableID, GroupID, ArrayID)
            Case 1
                Select Case VariableID
                    ' These VarIDs are read from cUniCone by ArrayID alone; GroupID is ignored for
                    ' them.
                    Case 184, 185, 186, 187, 188
                        'Data duplicated in Parent dataset
                        Base_Value = cUniCone.Get_Array_Value(VariableID, ArrayID)
                    Case Else
                        Base_Value = cUser_Data.Get_Data_From_tData(VariableID, GroupID, ArrayID)
                End Select
        End Select
        Get_Base_Variable = Base_Value

    End Function


    Friend Function Set_Base_Variable(New_Value As Object, VariableID As Integer, GroupID As Integer, Optional ArrayID As Integer = 0, Optional CBID As Integer = 1) As Boolean
        Dim Success As Boolean = False
        'This assumes that tData.Group = GroupID, and that tData.ArrayID = ArrayID
        Select Case CBID
            Case 0
                Success = cUser_Defaults.Set_Data_To_tData(New_Value, VariableID, GroupID, ArrayID)
            Case 1
                Success = cUser_Data.Set_Data_To_tData(New_Value, VariableID, GroupID, ArrayID)
        End Select
        Set_Base_Variable = Success

    End Function


    ''' <summary>
    ''' Returns display text in design units, or "Error!" when the value is missing or cannot be
    ''' read. A stored value is clamped again on the way out, so a value outside BaseMin..BaseMax in
    ''' the data still shows within range.
    ''' </summary>
    Friend Function Get_Validated_Variable(VarID As Integer, GroupID As Integer, Optional ArrayID As Integer = 0, Optional DatasetID As Integer = 1) As String
        Dim Value_Out, BaseValue, Label As String
        Dim Base_Value, Formatted_Value As String
        Dim VariableRow As Integer

        Value_Out = ""
        Base_Value = ""
        Label = ""


        ' This lookup sits outside the Try, so anything it raises reaches the caller instead of
        ' becoming "Error!".
        VariableRow = RevVarID(VarID) 'Find the row
        Try
            ' A VarType outside 0 to 4 returns an empty string.
            Select Case VariableInfo(VariableRow).VarType
                Case 0
                    'Process Labels
                    Value_Out = VariableInfo(VariableRow).Definition
                    Base_Value = xConvert_Label(Value_Out, VarID) 'Add units if necessary
                    Label = xValidate_Label(Base_Value, GroupID)  'Fix any labels for specific formats
                Case 1, 2
                    'Process numerical values
                    'Just retrieve the value
                    BaseValue = Get_Base_Variable(VarID, GroupID, ArrayID, DatasetID)
                    ' "NULL" is the text Get_Base_Variable returns for an unknown DatasetID.
                    ' Throwing sends it to the "Error!" branch below.
                    If BaseValue = "NULL" Then
                        Throw New Exception
                    Else
                        Base_Value = xValidate_Double(BaseValue, VarID, GroupID, ArrayID) 'Correct only if the value is beyond range
                        Formatted_Value = xConvert_Double(Base_Value, VarID, 2)  'Convert to USCustomary units if necessary
                        Label = xValidate_Special(Formatted_Value, VarID, GroupID, ArrayID, True) 'Validate special cases and then format the value
                    End If
                Case 3, 4
                    'Process string values
                    '   Project folder
                    BaseValue = Get_Base_Variable(VarID, GroupID, ArrayID, DatasetID)
                    If BaseValue = "NULL" Then
                        Throw New Exception
                    Else
                        Label = xValidate_Special(BaseValue, VarID, GroupID, ArrayID, True) 'Doesn't need conversion
                    End If
            End Select
        Catch ex As Exception
            'If anything went wrong, display an error marker.
            Label = "Error!"
        End Try

        Get_Validated_Variable = Label
    End Function


#End Region

#Region "Set Validated Variable"
    ''' <summary>
    ''' Returns newValue unchanged when it converts to Double; otherwise returns iniValue with a
    ''' message. An empty entry counts as non-numeric. Message is cleared on success.
    ''' </summary>
    Friend Function xString_To_Numerical(ByVal iniValue As String, ByVal newValue As String, ByRef Message As String) As String
        '   Verify that the new value is not a string.
        '   If it cannot be converted, keep the initial value and report the problem.
        Dim Numeric_Value As String
        Dim Numeric_Result As Double 'Convert to standard calculation units
        Numeric_Value = ""
        Numeric_Result = 0

        Try
            'Test if value is convertable to Double
            Numeric_Result = newValue
            ' The original text is returned, not the parsed Double, so formatting is left to the
            ' later steps.
            Numeric_Value = newValue
            Message = ""
        Catch Ex As Exception
            'Non numeric value found
            Numeric_Value = iniValue
            Message = newValue & " is beyond the input range.  Try again."
        End Try
        xString_To_Numerical = Numeric_Value

    End Function

    ''' <summary>
    ''' Returns the text to show in the cell, not the stored value. The steps run in a fixed order:
    ''' special pre-parse, numeric check, design to calculation units, clamp, store, back to design
    ''' units, display format. Clamping must follow the conversion because BaseMin and BaseMax are
    ''' in calculation units.
    ''' </summary>
    Friend Function Set_Validated_Variable(iniValue As String, newValue As String, VarID As Integer, GroupID As Integer,
                                           ArrayID As Integer, DatasetID As Integer, ByRef Error_Message As String) As String
        'The value was just changed, but it will need to go to validation for processing, specifically if the value is outside
        ' the particular range.

        'This is the main method for setting a variable.  This performs the data validation to ensure the value is appropriate.  It calls 
        'to Set_Base_Variable to set the value to the database.

        'The only type of variable that should appear in this method are those type 1 (double), 2 (integer), and 3 (string).  All other tyoes should be 
        'handled under AfterEdit_Action.
        Dim VariableRow As Integer
        Dim Output_Value, Base_Value, Formatted_Value, Validated_Value As String
        Dim Database_Updated, Value_Preserved As Boolean

        ' Set first so that the DEMO exit below returns the value the cell already had.
        Set_Validated_Variable = iniValue

        If Application_Mode = "DEMO" Then
            '*** Disable Function
            Dim Feature_Available As Boolean = False
            Select Case VarID
                ' These three VarIDs are the edits blocked in DEMO mode; every other edit goes
                ' through.
                Case 203, 207, 208
                    Feature_Available = True
            End Select
            If Feature_Available Then
                Dim Message As String = ""
                Message = Message & "Editing of this value is disabled in " & Application_Mode & " mode."
                MsgBox(Message, MsgBoxStyle.Information, "Feature Disabled")
                Exit Function
            End If
            '***
        End If

        Output_Value = ""
        Base_Value = ""
        Formatted_Value = ""
        Validated_Value = ""
        Error_Message = ""

        Database_Updated = True

        VariableRow = RevVarID(VarID) 'Find the row
        Select Case VariableInfo(VariableRow).VarType
            Case 3
                'String variable.  Defer to Validate_String.
                Base_Value = xValidate_Special(newValue, VarID, GroupID, ArrayID, False)

                'Data validation.
                Validated_Value = xValidate_String(Base_Value, VarID, GroupID, ArrayID, Error_Message)
                Database_Updated = Set_Base_Variable(Validated_Value, VarID, GroupID, ArrayID, DatasetID)

                'No need to edit for units or special conditions (limits on number of decimal places etc) or limits for display
                Formatted_Value = xValidate_Special(Validated_Value, VarID, GroupID, ArrayID, True)

            Case 1, 2
                'Numerical variables.  Convert input string to numerical value.
                Base_Value = xValidate_Special(newValue, VarID, GroupID, ArrayID, False)
                ' Text that does not convert to a number is replaced by iniValue. That value then
                ' goes through the same conversion and clamp as new input. Error_Message carries
                ' the rejection text back to the caller.
                Output_Value = xString_To_Numerical(iniValue, Base_Value, Error_Message)

                'Convert to Calc_Units and enforce rules about the row and column value range
                Base_Value = xConvert_Double(Output_Value, VarID, 1)
                'Data validation.
                Validated_Value = xValidate_Double(Base_Value, VarID, GroupID, ArrayID)
                Database_Updated = Set_Base_Variable(Validated_Value, VarID, GroupID, ArrayID, DatasetID)

                'Now convert the Calc_Units to the unit system that the User is working in
                Base_Value = xConvert_Double(Validated_Value, VarID, 2)
                Formatted_Value = xValidate_Special(Base_Value, VarID, GroupID, ArrayID, True)

            ' Labels and the other non-editable types store nothing and return an empty string.
            Case 0, 4

        End Select

        Value_Preserved = True
        If Not Database_Updated Then Value_Preserved = False

        ' When the store reports failure, the cell shows iniValue again even though a validated
        ' value was computed.
        If Not Value_Preserved Then
            '   If database not updated, the change does not propogate == restore to the original value.
            Formatted_Value = iniValue
        End If

        Set_Validated_Variable = Formatted_Value
    End Function
#End Region

    Public Function Get_Option_Variable(VarID As Integer, GroupID As Integer, Optional ArrayID As Integer = 0, Optional DatasetID As Integer = 1) As Boolean
        Dim Variable, Value_In As String
        Dim Value_Out As Boolean
        Variable = Get_Base_Variable(VarID, GroupID, ArrayID, DatasetID)
        Value_In = Variable
        'Set only the "Option" variables
        Select Case Value_In
            ' Only the stored texts "0" and "10" are False. Anything else, including "NULL" and an
            ' empty string, reads as True.
            Case "0", "10"
                Value_Out = False
            Case Else
                Value_Out = True
        End Select

        Get_Option_Variable = Value_Out
    End Function

#Region "xConvert/xValidate Double Routines"
    ''' <summary>
    ''' Calculation units are what is stored and clamped; design units are what the user sees. With
    ''' a conversion factor of 2, entering 10 stores 20, and a stored 20 displays as 10. Variables
    ''' with UnitID 0 come back unchanged and unrounded.
    ''' </summary>
    Public Function xConvert_Double(Value As String, VarID As Integer, ConvertTo As Integer) As String
        'Convert numerical value according to calculation units and display units
        'Calc_Units are in the base units that are used in any calculations.  Design Units are the unit system chosen by the user at that moment.
        'ConvertTo = 1: numerical string corresponds to design_units and is converted to Calc_Units
        'ConvertTo = 2: numerical string corresponds to Calc_Units and is converted to Design_Units

        Dim Value_In, Value_Out As String
        Dim Conversion As Double
        Dim TempValue As Double
        Dim VariableRow, UnitID As Integer
        Value_In = Value                                        'Returned unchanged if no action is taken
        VariableRow = RevVarID(VarID)                           'Find the model row for that variable
        UnitID = VariableInfo(VariableRow).UnitID               'Units ID for the variable (related to the units table)
        If VariableInfo(VariableRow).UnitID > 0 Then
            'Determine the conversion to use based on the Design_Units Name
            Select Case Design_Units.Name
                Case "SI" : Conversion = UnitsInfo(UnitID).SIConversion
                Case "Customary US" : Conversion = UnitsInfo(UnitID).USHardConversion
                ' Any unit system other than SI or Customary US, such as "Base", converts with
                ' factor 1 and is only reformatted.
                Case Else : Conversion = 1.0
            End Select

            'Convert the value
            If ConvertTo = 2 Then   'To Design_Units
                'Convert from Calc_Units to Design_Units
                TempValue = Value / Conversion
            Else                    'To Calc_Units
                'Convert from Design_Units to Calc_Units
                TempValue = Value * Conversion
            End If

            'Set and save the temporary convert value
            Value_Out = ""
            ' Stored values are formatted with BasePrecision and displayed ones with the precision
            ' of the active unit system. A value can therefore carry more places in storage than
            ' on screen.
            If ConvertTo = 1 Then   'To Calc_Units
                Value_Out = yFormat_Double(TempValue, VarID, "Base")
            Else
                Value_Out = yFormat_Double(TempValue, VarID, Design_Units.Name)
            End If

            Value_In = Value_Out    'Prepare to return the converted and rounded double
        End If

        xConvert_Double = Value_In

    End Function

    Public Function xConvert_Label(Value As String, VarID As Integer) As String
        'Add units to the end of the label
        Dim Value_In, Value_Out As String
        Dim VariableRow, UnitID As Integer
        Value_In = Value                                        'Returned unchanged if no action is taken
        VariableRow = RevVarID(VarID)                           'Find the model row for that variable
        UnitID = VariableInfo(VariableRow).UnitID               'Units ID for the variable
        Value_Out = cVariables.Get_Units_Info(UnitID, False)    'Lookup the units
        If Len(Value_Out) > 0 Then
            Value_In = Value_In & " (" & Value_Out & ")"        'Add units to the end of the label
        End If
        xConvert_Label = Value_In
    End Function


    ''' <summary>
    ''' Works in calculation units and clamps to the unit's BaseMin..BaseMax. With limits 0 and 100,
    ''' -5 stores as 0 and 250 as 100. Non-numeric text becomes 0 before clamping. With UnitID 0 the
    ''' input is returned unchecked.
    ''' </summary>
    Public Function xValidate_Double(Value As String, VarID As Integer, GroupID As Integer, ArrayID As Integer) As String
        Dim Value_In, Value_Out As String
        Dim UnitID, VariableRow As Integer
        Dim Numeric_Value As Double 'Convert to standard calculation units
        Value_In = Value 'Returned unchanged if no action is taken
        VariableRow = RevVarID(VarID) 'Find the row
        UnitID = VariableInfo(VariableRow).UnitID
        'If the variable contains units, then test for static bounding values
        Numeric_Value = 0
        Try
            'Adjust base value to make it fit into acceptable range
            Numeric_Value = Value
        Catch Ex As Exception
            'Control should never come here
            Numeric_Value = 0
        End Try
        If UnitID > 0 Then
            'Do the data validation here
            If Numeric_Value < UnitsInfo(UnitID).BaseMin Then
                Numeric_Value = UnitsInfo(UnitID).BaseMin
            End If
            If Numeric_Value > UnitsInfo(UnitID).BaseMax Then
                Numeric_Value = UnitsInfo(UnitID).BaseMax
            End If

            ' Plain ToString without rounding; precision is applied later by xConvert_Double.
            Value_Out = Numeric_Value.ToString()
            Value_In = Value_Out
        End If

        xValidate_Double = Value_In
    End Function


    ''' <summary>
    ''' These VarIDs are the names AfterEdit_Action copies into tree node text and form titles,
    ''' capped at 50 characters; everything else is capped at 75. Text at or under the limit is kept
    ''' as typed, spaces included. Longer text is trimmed, cut and trimmed again. Message is only
    ''' written when text is cut.
    ''' </summary>
    Public Function xValidate_String(Value As String, VarID As Integer, GroupID As Integer, ArrayID As Integer, ByRef Message As String) As String
        Select Case VarID
            Case 801, 876, 201, 501, 502, 601, 602, 151, 851
                'Set the new string value TO THE VALIDATED VALUE
                If Len(Value) > 50 Then
                    Value = Trim(Value)
                    Value = Left(Value, 50)
                    Value = Trim(Value)
                    Message = "This entry can only accept a maximum of 50 characters. "
                    Message = Message & "Your value has been truncated accordingly."
                End If
            Case Else
                If Len(Value) > 75 Then
                    Value = Trim(Value)
                    Value = Left(Value, 75)
                    Value = Trim(Value)
                    Message = "This entry can only accept a maximum of 75 characters. "
                    Message = Message & "Your value has been truncated accordingly."
                End If
        End Select
        xValidate_String = Value
    End Function

    ''' <summary>
    ''' Called with Format False on raw input before parsing, and with Format True to build the
    ''' display text. VarIDs not listed pass through unchanged.
    ''' </summary>
    Public Function xValidate_Special(Value As String, VarID As Integer, GroupID As Integer, ArrayID As Integer, Format As Boolean) As String

        'Validation of a value according to specific cases and expected behavior
        'This handles unusual case that need to be undertaken before the general formatting and conversion s are applied

        Dim Value_In As String = Value
        Dim Numeric_Value As Single

        Select Case VarID
            Case 134, 525, 526, 604
                Value_In = yValidate_Time_Period(Value, VarID, Format)
            Case 702
                'Smoothing factor must be between 0 to 1.
                Numeric_Value = 1.0
                Value_In = yValidate_Janbu_j(Value, Format)
            Case 11
                'Project folder
                Value_In = yValidate_Project_Folder(Value)
            Case 921, 906, 907
                Value_In = yValidate_Mesh_Spacing(Value, VarID, Format)
                '---------------------------
                'Build dynamic label for Pile(s) Relevant.  Display the pile label ("P1", "G1P3") rather than the ID integer.
            Case 961  'Data Type "P|4|13"
                ' The 961–967 cases ignore Value and rebuild the label from the current pile
                ' selection every time.
                Value_In = Build_Calc_Pile()
            Case 962  'Data Type "P|4|16"
                Value_In = Build_Calc_Group_Pile()
            Case 963  'Data Type "P|4|21"
                Value_In = Build_Calc_Pile_Period()
            Case 966  'Data Type "P|4|52"
                Value_In = Build_Calc_Pile_Period_Method()
            Case 964  'Data Type "P|4|25"
                Value_In = Build_Calc_Pile_O_Cell()
            Case 965  'Data Type "P|4|22"
                Value_In = Build_Calc_Pile_Profile()
            Case 967  'Data Type "P|4|53"
                Value_In = Build_Calc_Pile_Residual()
        End Select


        xValidate_Special = Value_In
    End Function
#End Region

#Region "Formatting routine for the display"
    ''' <summary>
    ''' Only variables with a unit are reformatted; UnitID 0 returns the input text untouched.
    ''' </summary>
    Public Function yFormat_Double(Value As String, VarID As Integer, Units_Name As String) As String
        'Round and/or truncate the value for display on the form
        Dim Value_In, Value_Out As String
        Dim VariableRow, UnitID, Places As Integer
        Value_In = Value
        VariableRow = RevVarID(VarID)
        'Format the display number according to the rounding policy and display precision as specified by the user
        If VariableInfo(VariableRow).UnitID > 0 Then
            Dim Rounding As Double
            Dim TempValue As Double

            UnitID = VariableInfo(VariableRow).UnitID
            'Number of decimal places
            Select Case Units_Name
                ' SI and Customary US use their own precision. Any other name, including the
                ' "Base" used when storing, takes BasePrecision.
                Case "SI" : Places = UnitsInfo(UnitID).SIPrecision
                Case "Customary US" : Places = UnitsInfo(UnitID).USPrecision
                Case Else : Places = UnitsInfo(UnitID).BasePrecision
            End Select

            'Determine rounding policy
            TempValue = Value
            Select Case UnitsInfo(UnitID).Rounding
                Case -1
                    ' Rounding -1 subtracts half a unit of the next digit and Rounding 1 adds it.
                    ' With Places = 2 the offset is 0.005, so 1.234 becomes 1.239 before "N"
                    ' rounds it to 1.24. A Rounding code other than -1, 0 or 1 leaves the offset
                    ' at 0.
                    Rounding = -5 / (10 ^ (1 + Places)) 'Extra 5 decimals before cutoff, to mimic Excel
                Case 0
                    Rounding = 0
                Case 1
                    Rounding = 5 / (10 ^ (1 + Places))  'Extra 5 decimals before cutoff, to mimic Excel
            End Select
            TempValue = TempValue + Rounding

            'Set the format
            System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalDigits = Places
            ' "N" takes its decimal count from the culture's NumberDecimalDigits set just above.
            ' Every later "N" format on this thread, such as mesh spacing and Janbu j, therefore
            ' uses the places of the last value formatted here. The text also carries the
            ' culture's group separator: 12345.678 with 2 places gives "12,345.68" under an
            ' English culture.
            Value_Out = TempValue.ToString("N")

            Value_In = Value_Out
        End If

        yFormat_Double = Value_In
    End Function
#End Region

#Region "Validation for Layered and Special values"
    Friend Function xValidate_Label(Value As String, GroupID As Integer) As String
        'Value contains <x:1> && <x:2> embedded from the Document Variables routine
        'This is only for variables that contain labels that are reporting for layered variables
        Dim Value_In, Value_Out As String
        Dim New_Value(), Text_Value() As String
        Value_In = Value
        ' Only definitions containing "<x:" are rewritten, and the match is case-sensitive.
        If InStr(Value, "<x:", CompareMethod.Binary) >= 1 Then
            ReDim New_Value(2), Text_Value(2)
            New_Value(1) = "<x:1>"
            New_Value(2) = "<x:2>"
            ' With VarID 206 set to "Interpolate between top and bottom", "<x:1>" becomes " (top)"
            ' and "<x:2>" becomes " at the top of the layer". Any other setting drops "<x:1>" and
            ' uses " averaged over layer".
            If cVariables.Get_Base_Variable(206, GroupID) = "Interpolate between top and bottom" Then
                Text_Value(1) = " (top)"
                Text_Value(2) = " at the top of the layer"
            Else
                Text_Value(1) = ""
                Text_Value(2) = " averaged over layer"
            End If

            Dim i As Integer
            For i = 1 To 2
                'Make the swap for the values embedded in the definition (tData.Label for VarID)
                Value_In = Value_In.Replace(New_Value(i), Text_Value(i))
            Next i

            Value_Out = Value_In
        Else
            Value_Out = Value
        End If
        xValidate_Label = Value_Out
    End Function

    ''' <summary>
    ''' With Format True the value passes through unchanged. On input, a spacing below 0.03 (SI and
    ''' other systems) or below 0.1 (Customary US) is set to 0, and so are negative and non-numeric
    ''' input. These limits apply in design units because this runs before conversion: 0.02 in SI
    ''' becomes 0, while 0.05 is kept.
    ''' </summary>
    Private Function yValidate_Mesh_Spacing(Value As String, VarID As Integer, Format As Boolean) As String
        'Set the minimum mesh spacing to be about 3 cm 
        '(this applies to MeshX.Max, MeshY.Max, and MeshZ.Spacing
        Dim Value_In As String = Value
        Dim Value_Out As Double
        If Format Then
        Else
            'Value_In is the current double value
            Value_Out = 0
            Try
                'Adjust base value to make it fit into acceptable range
                Value_Out = Value
            Catch ex As Exception
                'Control should never come here
                Value_Out = 0
            End Try
            Select Case Design_Units.Name
                Case "SI"
                    If Value_Out < 0.03 Then Value_Out = 0
                Case "Customary US"
                    If Value_Out < 0.1 Then Value_Out = 0
                Case Else
                    If Value_Out < 0.03 Then Value_Out = 0
            End Select
            Value_In = Value_Out.ToString()
        End If

        yValidate_Mesh_Spacing = Value_In
    End Function

    Private Function yValidate_Time_Period(Month As String, VarID As Integer, Format As Boolean) As String
        'Rounding to nearest day (calculations will be in months)
        'The month can be in any integer or decimal number of months, e.g., 1.3 months = 39 days
        'Therefore I need to convert both ways even though the month (Period) must be in months
        'If VarID = 525, set at Initial. Format = True means that the
        'numerical value is shown as Initial or Final
        Dim Value_In, Value_Out As String
        Dim Numeric_Value, Temp_Double As Double
        ' "initial" and "final" are matched in any case and become 0 and 1 month. VarID 525 is
        ' forced to 0 whatever was typed.
        Month = Month.ToLowerInvariant()
        If Month = "initial" Then Month = "0"
        If Month = "final" Then Month = "1"
        If VarID = 525 Then Month = "0"
        Value_In = Month
        'Value_In is the current double value as a string
        Numeric_Value = 0
        Try
            'Adjust base value to make it fit into acceptable range
            Temp_Double = Month
        Catch Ex As Exception
            'Control should never come here
            Temp_Double = 0
        End Try

        ' Rounds a period to whole days. 1.3 months is 39.54 days, rounded to 40, and returned as
        ' 40 × 12 / 365 = 1.315 months.
        Numeric_Value = Temp_Double * 365.0 / 12.0
        Numeric_Value = CInt(Numeric_Value) / 365.0 * 12.0
        ' For display only two labels exist: under 0.01 months shows "Initial", and any other
        ' period shows "Final". Non-numeric text counts as 0 and so shows "Initial".
        If Format Then
            Month = "Final"
            If Numeric_Value < 0.01 Then
                Month = "Initial"
            End If
        Else
            Month = Numeric_Value.ToString()
        End If
        Value_Out = Month
        yValidate_Time_Period = Value_Out
    End Function

    Private Function yValidate_Project_Folder(Project_Folder As String) As String
        'Validate that the Project Folder exists
        'If not, use the Documents folder as the default folder
        If IO.Directory.Exists(Project_Folder) = False Then
            ' A folder that does not exist is replaced by the user's Documents folder.
            Dim Documents_Directory As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Project_Folder = Documents_Directory
        End If
        yValidate_Project_Folder = Project_Folder
    End Function
#End Region

#Region "Special Input Value Forms"

    Friend Function yValidate_Janbu_j(Janbu_j As String, Format As Boolean) As String
        'UniPile IV has two different definitions of j.  One uses the settlement of the toe
        'divided by the pile diameter (Janbu) to maintain consistency with the Elastic Step
        'Method, while the original Janbu method uses the ratio of the smoothing distance
        'to the pile perimeter.  The values are identical in deep cohesionless soil, but
        'differ for all other conditions.  For UniPile V, the unit Janbu smoothing distance
        'was dropped in favor of the Elastic Step Method smoothing ratio.
        Dim Value_In, Value_Out As String
        Dim Numeric_Value As Double = 0
        Dim Values() As String
        Try
            ' Only the text before the first space is parsed, so a displayed "0.50 - Intermediate
            ' soils" re-enters as 0.50. Non-numeric input becomes 0.
            Values = Janbu_j.Split(" ")
            Numeric_Value = Values(0)
        Catch ex As Exception
            'Non numeric value found
            Numeric_Value = 0
        End Try
        If Format Then
            Janbu_j = Numeric_Value.ToString("N")
            ' Descriptions are appended only for exactly 0, 0.5 and 1; other values show the
            ' number alone.
            If Numeric_Value = 0.0 Then
                Janbu_j = Numeric_Value.ToString("N") & " - Peat, clay, and silt"
            End If
            If Numeric_Value = 0.5 Then
                Janbu_j = Numeric_Value.ToString("N") & " - Intermediate soils"
            End If
            If Numeric_Value = 1.0 Then
                Janbu_j = Numeric_Value.ToString("N") & " - Elastic response soils"
            End If
        Else
            Janbu_j = Numeric_Value.ToString()
        End If

        Value_In = Janbu_j
        Value_Out = Value_In
        yValidate_Janbu_j = Value_Out
    End Function


    Friend Function Build_Calc_Pile() As String
        'VarTypes: 
        '"P|4|13"

        '   Check which pile is selected, return its label
        Dim Pile_Name As String = ""
        Dim Result_ID As Integer

        ' VarID 351 of group 0 is the index of the selected pile in PileList.
        Result_ID = cVariables.Get_Base_Variable(351, 0)
        Pile_Name = PileList(Result_ID).Text

        Build_Calc_Pile = Pile_Name

    End Function

    Friend Function Build_Calc_Pile_Period() As String

        '   Return the ID and Settlement condition (Initial versus Final)
        'VarTypes: 
        '"P|4|21"
        Dim Pile_ID, Pile_Condition, XY_ID As Integer
        Dim Pile_Name, Time_Name As String

        Pile_ID = cVariables.Get_Base_Variable(351, 0)
        XY_ID = PileList(Pile_ID).XYID          'returns 0 initial, 1 final
        Pile_Name = PileList(Pile_ID).Text

        Pile_Condition = cVariables.Get_Base_Variable(354, 0)
        'Condition = {0,2,3] == initial
        Time_Name = "Initial Condition"
        ' Only condition 2 reads "Final Condition"; every other value reads "Initial Condition".
        If Pile_Condition = 2 Then Time_Name = "Final Condition"

        Build_Calc_Pile_Period = Pile_Name & " at " & Time_Name
    End Function

    Friend Function Build_Calc_Pile_Residual() As String
        Dim Residual As String = "(Residual Load Included)"
        ' Only the exact text "Disregard" gives "Not Included". Any other stored text reports the
        ' load as included.
        If cVariables.Get_Base_Variable(841, 110) = "Disregard" Then
            Residual = "(Residual Load Not Included)"
        End If
        Build_Calc_Pile_Residual = Residual
    End Function

    Friend Function Build_Calc_Pile_Period_Method() As String
        Dim Pile_ID, Pile_Condition, XY_ID As Integer
        Dim Pile_Name, Time_Name As String
        Dim Method As String


        '   Return the ID and Settlement condition (Initial versus Final)
        'VarTypes: 
        '"P|4|52"
        Pile_ID = cVariables.Get_Base_Variable(351, 0)
        XY_ID = PileList(Pile_ID).XYID          'returns 0 initial, 1 final
        Pile_Name = PileList(Pile_ID).Text

        Pile_Condition = cVariables.Get_Base_Variable(354, 0)
        'Condition = {0,2,3] == initial
        Time_Name = "Initial Condition"
        If Pile_Condition = 2 Then Time_Name = "Final Condition"

        Method = cVariables.Get_Base_Variable(133, 110)

        Build_Calc_Pile_Period_Method = Pile_Name & " at " & Time_Name & ": " & Method
    End Function

    Friend Function Build_Calc_Pile_O_Cell() As String
        '   Check which pile is selected, return its label and cell depth
        'VarTypes: 
        '"P|4|25"
        Dim Pile_ID As Integer

        Dim Pile_Name, Time_Name As String
        Dim Cell_Depth As String
        Dim Pile_Condition, XY_ID As Integer

        Pile_ID = cVariables.Get_Base_Variable(351, 0)
        XY_ID = PileList(Pile_ID).XYID          'returns 0 initial, 1 final
        Pile_Name = PileList(Pile_ID).Text

        Pile_Condition = cVariables.Get_Base_Variable(354, 0)
        'Condition = {0,2,3] == initial
        Time_Name = "Initial Condition"
        If Pile_Condition = 2 Then Time_Name = "Final Condition"

        Cell_Depth = cVariables.Get_Validated_Variable(165, 110)
        ' The depth from VarID 165 of group 110 is already in design units and is labelled with
        ' the units of unit 13.
        Cell_Depth = " (Cell Depth " & Cell_Depth & " " & cVariables.Get_Units_Info(13) & ")"

        Build_Calc_Pile_O_Cell = Pile_Name & " at " & Time_Name & Cell_Depth

    End Function

    Friend Function Build_Calc_Pile_Profile() As String
        'Provide the label for this uniquely defined profile and shape
        'VarTypes: 
        '"P|4|22"
        Dim Pile_ID, Group_ID As Integer
        Dim Pile_Name, Group_Name, Shape_Name As String

        Pile_ID = cVariables.Get_Base_Variable(351, 0)
        Pile_Name = PileList(Pile_ID).Text            'pile label
        ' Profile and shape are read from the pile's own group, not from group 0.
        Group_ID = PileList(Pile_ID).GroupID          'group holding the pile data

        Group_Name = cVariables.Get_Base_Variable(814, Group_ID)    'Pile profile name
        Shape_Name = cVariables.Get_Base_Variable(813, Group_ID)    'Pile Shape name

        Build_Calc_Pile_Profile = Pile_Name & " (Profile: " & Group_Name & ", Shape: " & Shape_Name & ")"
    End Function

    Friend Function Build_Calc_Group_Pile() As String
        Dim Group_ID, Pile_ID As Integer
        Dim Pile_Name As String

        ' VarID 353 of group 0 is the index into GroupList.
        Group_ID = cVariables.Get_Base_Variable(353, 0)
        Pile_ID = cVariables.Get_Base_Variable(351, 0)

        Dim XY_ID As Integer
        XY_ID = PileList(Pile_ID).XYID
        Pile_Name = PileList(Pile_ID).Text

        Build_Calc_Group_Pile = GroupList(Group_ID).Text & " at " & Pile_Name

    End Function
#End Region

#Region "Units Information and Conversion"

    Friend Function Get_Units_Info(UnitsID As Integer, Optional AddBrackets As Boolean = False) As String

        Dim Unit_Name As String = Nothing
        ' Customary US and "Base" have their own labels; every other name, SI included, gets the
        ' SI label. Brackets are added only to a non-empty name.
        Select Case Design_Units.Name
            Case "Customary US" : Unit_Name = UnitsInfo(UnitsID).USUnit
            Case "Base" : Unit_Name = UnitsInfo(UnitsID).BaseUnit
            Case Else : Unit_Name = UnitsInfo(UnitsID).SIUnit
        End Select
        If AddBrackets Then
            If Len(Unit_Name) > 0 Then
                Unit_Name = "(" & Unit_Name & ")"
            End If
        End If
        Get_Units_Info = Unit_Name

    End Function

    ''' <summary>
    ''' "Initial" is 0 days and "Final" is the marker 3650001. Any other text must be a number of
    ''' months and converts to days, at least 1. For example, 2 months gives 60.83, rounded to 61
    ''' days, and 0.01 months gives 1 day.
    ''' </summary>
    Friend Function yPeriod_To_Numerical(Period As String) As Integer
        'Integer value of condition
        '   {0,2,3}
        'or the number of days stored in each unit pile settlement
        Dim Days As Integer
        Dim Years As Double
        Select Case Period.ToUpperInvariant
            Case "INITIAL"
                Days = 0
            Case "FINAL"
                Days = 3650001
            Case Else
                'Numerical value must be at least 1 day
                'Period is given in months
                Years = Period * 365.0 / 12.0
                If Years < 1 Then Years = 1
                Days = CInt(Years)
        End Select

        yPeriod_To_Numerical = Days

    End Function

    Friend Function yNumerical_To_Period(Period_Days As Double) As String
        'Interprete Initial and Final conditions
        'Really just a formatted display.
        If Period_Days < 0 Then Period_Days = 0
        ' Clamping to 0..3650001 makes the two markers map back to "Initial" and "Final". Values
        ' in between convert with the units of VarID 19 into design units.
        If Period_Days > 3650001 Then Period_Days = 3650001
        Select Case Period_Days
            Case 0
                yNumerical_To_Period = "Initial"
            Case 3650001
                yNumerical_To_Period = "Final"
            Case Else
                'Use standard conversion routine
                'Labels are not saved, but rather generated dynamically on the graphs
                yNumerical_To_Period = cVariables.xConvert_Double(Period_Days, 19, 2)
                ' The formatted text is compared as a number, so exactly 1 reads "month" and 1.5
                ' reads "months".
                If yNumerical_To_Period > 1 Then
                    yNumerical_To_Period = yNumerical_To_Period & " months"
                Else
                    yNumerical_To_Period = yNumerical_To_Period & " month"
                End If
        End Select

    End Function
#End Region

End Class
