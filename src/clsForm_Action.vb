Option Strict Off
Option Explicit On


''' <summary>
''' Handles show, hide, refresh, print and export requests for the program's forms by name. The
''' names used as keys are the same strings given to each form's Name property in
''' Initialize_All_Forms.
''' </summary>
Public Class clsForm_Action

    ''' <summary>
    ''' Each form gets its Tag, Name and caption before Initialize_Form is called. FormID values do
    ''' not follow the order of the calls (frmLoad, 10, comes before frmExcv, 9), so a form should
    ''' be identified by its ID, not by its position here.
    ''' </summary>
    Friend Sub Initialize_All_Forms()
        AppLog.Add("Initialize_All_Forms()...")

        'This routine initializes all the forms in order for the program to load them.
        'The variable size is not used any more, as it was in the old LE5, instead these
        'arrays contain sizing information about the cells that might be used to resize the
        'form later (ex: kFS_Width_Cell, kFS_Height_Cell, kFS_Width_Cell2, kFS_Height_Cell2...):
        Dim FormID As Integer
        ' Declared as Object because the literals below mix Integer and Boolean values.
        Dim MyCellArray() As Object

        ' frmTreeGrid receives no Tag and no cell array, unlike the other forms.
        FormID = 2 'Main tree grid (invisible):
        frmTreeGrid.Name = "frmTreeGrid"
        frmTreeGrid.Text = ""
        frmTreeGrid.Initialize_Form(FormID)

        'Preferences:
        FormID = 3
        '              Width Height MargLeft MargTop MargRight MargBottom MatrixRows HasStatic
        MyCellArray = {150, 200, 0, 0, 0, 0, 0, False}
        frmPreferences.Tag = FormID
        frmPreferences.Name = "frmPreferences"
        frmPreferences.Text = "User Preferences"
        frmPreferences.Initialize_Form(FormID, MyCellArray)

        'Project Information:
        FormID = 4
        MyCellArray = {100, 200, 0, 0, 0, 0, 0, False}
        frmInfo.Tag = FormID
        frmInfo.Name = "frmInfo"
        frmInfo.Text = "Project Information"
        frmInfo.Initialize_Form(FormID, MyCellArray)

        'Settings:
        FormID = 5
        MyCellArray = {200, 100, 0, 0, 0, 0, 0, False}
        frmSettings.Tag = FormID
        frmSettings.Name = "frmSettings"
        frmSettings.Text = "Settings"
        frmSettings.Initialize_Form(FormID, MyCellArray)

        'Soil Layers:
        FormID = 6
        MyCellArray = {250, 120, 0, 0, 0, 0, 0, False}
        frmLayer.Tag = FormID
        frmLayer.Name = "frmLayer"
        frmLayer.Text = "Soil Layer"
        frmLayer.Initialize_Form(FormID, MyCellArray)

        'Pore Pressures:
        FormID = 8
        MyCellArray = {130, 100, 100, 0, 0, 0, 0, True}
        frmPore.Tag = FormID
        frmPore.Name = "frmPore"
        frmPore.Text = "Pore Pressure"
        frmPore.Initialize_Form(FormID, MyCellArray)

        'Loads:
        FormID = 10
        ' Read against the column header above: width 160, height 80, left margin 80, other
        ' margins 0, MatrixRows 265, HasStatic False. frmExcv below uses the same 265 rows.
        MyCellArray = {160, 80, 80, 0, 0, 0, 265, False}
        frmLoad.Tag = FormID
        frmLoad.Name = "frmLoad"
        frmLoad.Text = "Load"
        frmLoad.Initialize_Form(FormID, MyCellArray)

        'Excavation:
        FormID = 9
        MyCellArray = {160, 100, 0, 0, 0, 0, 265, False}
        frmExcv.Tag = FormID
        frmExcv.Name = "frmExcv"
        frmExcv.Text = "Excavation"
        frmExcv.Initialize_Form(FormID, MyCellArray)

        'Pile:
        FormID = 11
        MyCellArray = {170, 110, 110, 110, 110, 0, 0, True}
        frmPile.Tag = FormID
        frmPile.Name = "frmPile"
        frmPile.Text = "Pile"
        frmPile.Initialize_Form(FormID, MyCellArray)

        'Pile Group:
        FormID = 16
        MyCellArray = {165, 130, 0, 0, 0, 0, 0, False}
        frmPile_Group.Tag = FormID
        frmPile_Group.Name = "frmPile_Group"
        frmPile_Group.Text = "Pile Groups"
        frmPile_Group.Initialize_Form(FormID, MyCellArray)

        'Function Data:
        FormID = 15
        MyCellArray = {170, 130, 80, 0, 0, 0, 0, True}
        frmFunction.Tag = FormID
        frmFunction.Name = "frmFunction"
        frmFunction.Text = "t-z/q-z Functions"
        frmFunction.Initialize_Form(FormID, MyCellArray)

        'Function Graph:
        FormID = 14
        ' frmTZGraph, frmCad and frmChart pass a single 0 instead of the eight-value row.
        MyCellArray = {0}
        frmTZGraph.Tag = FormID
        frmTZGraph.Name = "frmTZGraph"
        frmTZGraph.Text = "TZGraph"
        frmTZGraph.Initialize_Form(FormID, MyCellArray)

        'Cone Penetration:
        FormID = 7
        MyCellArray = {150, 100, 100, 100, 110, 0, 0, True}
        frmCone.Tag = FormID
        frmCone.Name = "frmCone"
        frmCone.Text = "Cone Penetration"
        frmCone.Initialize_Form(FormID, MyCellArray)

        'Depth Points:
        FormID = 13
        MyCellArray = {130, 130, 0, 0, 0, 0, 0, True}
        frmMeshZ.Tag = FormID
        frmMeshZ.Name = "frmMeshZ"
        frmMeshZ.Text = "Depth Points"
        frmMeshZ.Initialize_Form(FormID, MyCellArray)

        'CAD site plan:
        FormID = 28
        MyCellArray = {0}
        frmCad.Tag = FormID
        frmCad.Name = "frmCad"
        frmCad.Text = "Site Plan"
        frmCad.Initialize_Form(FormID, MyCellArray)

        'Chart forms:
        FormID = 29
        MyCellArray = {0}
        frmChart.Tag = FormID
        frmChart.Name = "frmChart"
        frmChart.Text = "Chart"
        frmChart.Initialize_Form(FormID, MyCellArray)

        'Progress report:
        FormID = 30
        ' frmProgress is tagged but, like frmTreeGrid, is initialized without a cell array.
        frmProgress.Tag = FormID
        frmProgress.Name = "frmProgress"
        frmProgress.Text = "Computing...  Please wait!"
        frmProgress.Initialize_Form(FormID)

        'Stress Distribution:
        FormID = 31
        ' The output forms pass four values, a layout different from the eight-column header used
        ' for the input forms above.
        MyCellArray = {5, 7, False, False}
        frmStressEff.Tag = FormID
        frmStressEff.Name = "frmStressEff"
        frmStressEff.Text = "Stress Distribution"
        frmStressEff.Initialize_Form(FormID, MyCellArray)

        'Total Stresses:
        FormID = 32
        MyCellArray = {4, 2, False, False}
        frmStressTotal.Tag = FormID
        frmStressTotal.Name = "frmStressTotal"
        frmStressTotal.Text = "Total Stresses"
        frmStressTotal.Initialize_Form(FormID, MyCellArray)

        'Summary:
        FormID = 35
        MyCellArray = {1, 2, False, False}
        frmSummary.Tag = FormID
        frmSummary.Name = "frmSummary"
        frmSummary.Text = "Analysis Summary"
        frmSummary.Initialize_Form(FormID, MyCellArray)

        'Shaft Resistance:
        FormID = 33
        MyCellArray = {4, 34, False, False}
        frmShaft_Resistance.Tag = FormID
        frmShaft_Resistance.Name = "frmShaft_Resistance"
        frmShaft_Resistance.Text = "Shaft Resistance"
        frmShaft_Resistance.Initialize_Form(FormID, MyCellArray)

        'Toe Resistance:
        FormID = 43
        MyCellArray = {4, 21, False, False}
        frmToe_Resistance.Tag = FormID
        frmToe_Resistance.Name = "frmToe_Resistance"
        frmToe_Resistance.Text = "Toe Resistance"
        frmToe_Resistance.Initialize_Form(FormID, MyCellArray)

        'Pile Resistance:
        FormID = 34
        MyCellArray = {4, 8, False, False}
        frmPile_Resistance.Tag = FormID
        frmPile_Resistance.Name = "frmPile_Resistance"
        frmPile_Resistance.Text = "Pile Resistance"
        frmPile_Resistance.Initialize_Form(FormID, MyCellArray)

        'Residual Load:
        FormID = 37
        MyCellArray = {4, 4, False, False}
        frmResidual.Tag = FormID
        frmResidual.Name = "frmResidual"
        frmResidual.Text = "Residual Load"
        frmResidual.Initialize_Form(FormID, MyCellArray)

        'Head-Down Loading Test:
        FormID = 41
        MyCellArray = {4, 6, False, False}
        frmHead_Down_Test.Tag = FormID
        frmHead_Down_Test.Name = "frmHead_Down_Test"
        frmHead_Down_Test.Text = "Head-Down Loading Test Simulation"
        frmHead_Down_Test.Initialize_Form(FormID, MyCellArray)

        'O-Cell Test :
        FormID = 42
        MyCellArray = {5, 10, False, False}
        frmO_Cell_Test.Tag = FormID
        frmO_Cell_Test.Name = "frmO_Cell_Test"
        frmO_Cell_Test.Text = "Bidirectional Loading Test Simulation"
        frmO_Cell_Test.Initialize_Form(FormID, MyCellArray)

        'Settlement Analysis:
        FormID = 36
        MyCellArray = {4, 9, False, False}
        frmSettlement.Tag = FormID
        frmSettlement.Name = "frmSettlement"
        frmSettlement.Text = "Pile Group Settlement"
        frmSettlement.Initialize_Form(FormID, MyCellArray)

        'Embedment Analysis :
        FormID = 38
        MyCellArray = {4, 5, False, False}
        frmEmbedment.Tag = FormID
        frmEmbedment.Name = "frmEmbedment"
        frmEmbedment.Text = "Embedment Analysis"
        frmEmbedment.Initialize_Form(FormID, MyCellArray)

        'Neutral Plane Analysis:
        FormID = 39
        MyCellArray = {3, 5, False, False}
        frmNeutral_Plane.Tag = FormID
        frmNeutral_Plane.Name = "frmNeutral_Plane"
        frmNeutral_Plane.Text = "Neutral Plane Analysis"
        frmNeutral_Plane.Initialize_Form(FormID, MyCellArray)

        'Pile Profile:
        FormID = 40
        MyCellArray = {4, 7, False, False}
        frmPile_Profile.Tag = FormID
        frmPile_Profile.Name = "frmPile_Profile"
        frmPile_Profile.Text = "Pile Profile"
        frmPile_Profile.Initialize_Form(FormID, MyCellArray)

    End Sub

    ''' <summary>
    ''' Action is compared as an exact, case-sensitive string, because Option Compare defaults to
    ''' Binary. An Action matching no case does nothing. ActionID is read only by "cboPile" and
    ''' "cboGroup".
    ''' </summary>
    Friend Sub Refresh_Forms(ByVal Action As String, Optional ByVal ActionID As Integer = 0)
        Dim StrPile As String
        Dim Returnv As Boolean

        'This routine rereads the appropriate variables for each open form. Aka - if a change of units
        'is triggered, then all forms should be "refreshed" to reflect the new units. When a specific
        'nodeID is changed, only the refevant form (like frmPile or frmSpread) is refreshed.

        Select Case Action

            Case "Units"    '(change of units in preferences)
                'Refresh all forms to check for correct units:

                'We can simply refresh the forms at all times (with all the If statements we used 
                'in LE4, we could forget to refresh the form sometime that it's needed.
                'But the important part is to optimize each form individually (only update cells that 
                'need updating - in order to reduce performance hits as much as possible):
                frmPreferences.Refresh_Form(True)
                frmSettings.Refresh_Form(True)
                frmMeshZ.Refresh_Form(True)
                frmLayer.Refresh_Form(True)
                frmPore.Refresh_Form(True)
                frmExcv.Refresh_Form(True)
                frmLoad.Refresh_Form(True)
                frmPile.Refresh_Form(True)
                frmPile_Group.Refresh_Form(True)
                frmFunction.Refresh_Form(True)
                frmTZGraph.Refresh_Form(True)
                frmCone.Refresh_Form(True)

                'Reset the embedment label for the statusbar (in case the new length units 
                'changes after a change of units - the embedment will also need to 
                'recalculated in the new units):
                StrPile = cPile_Action.Get_Pile_Embedment_Label()
                cStatusbar.Set_Statusbar_Label(4, "Embedment: " & StrPile, True)

                'If we have analysis results, change the units in these forms:
                If Analysis_Marker > 0 Then 'All Output Forms
                    frmStressEff.Refresh_Form(True)
                    frmStressTotal.Refresh_Form(True)
                    frmSummary.Refresh_Form(True)
                    frmShaft_Resistance.Refresh_Form(True)
                    frmToe_Resistance.Refresh_Form(True)
                    frmPile_Resistance.Refresh_Form(True)
                    frmResidual.Refresh_Form(True)
                    frmHead_Down_Test.Refresh_Form(True)
                    frmO_Cell_Test.Refresh_Form(True)
                    frmSettlement.Refresh_Form(True)
                    frmEmbedment.Refresh_Form(True)
                    frmNeutral_Plane.Refresh_Form(True)
                    frmPile_Profile.Refresh_Form(True)
                    frmChart.Refresh_Form(True)

                    ' Runs only when results exist, and only after the output forms have been
                    ' redrawn in the new units.
                    Call cOutput_Options.Initialize_Output_cboPile()

                End If

            Case "New File"

                'Refresh all forms to check for correct units:
                frmPreferences.Refresh_Form(True)
                frmInfo.Refresh_Form(True)
                frmSettings.Refresh_Form(True)
                frmMeshZ.Refresh_Form(True)
                frmLayer.Refresh_Form(True)
                frmPore.Refresh_Form(True)
                frmExcv.Refresh_Form(True)
                frmLoad.Refresh_Form(True)
                frmPile.Refresh_Form(True)
                frmPile_Group.Refresh_Form(True)
                frmFunction.Refresh_Form(True)
                frmTZGraph.Refresh_Form(True)
                frmCone.Refresh_Form(True)

                frmCad.Refresh_Form(True)
                frmCad.Cad_Period = 100000

                ' With the marker at 0, a later "Units" refresh skips the output forms, which hold
                ' no results for the new project.
                Analysis_Marker = 0

                'Hide any output form that might have been visible:
                frmStressEff.Visible = False
                frmStressTotal.Visible = False
                frmSummary.Visible = False
                frmShaft_Resistance.Visible = False
                frmToe_Resistance.Visible = False
                frmPile_Resistance.Visible = False
                frmResidual.Visible = False
                frmHead_Down_Test.Visible = False
                frmO_Cell_Test.Visible = False
                frmSettlement.Visible = False
                frmEmbedment.Visible = False
                frmNeutral_Plane.Visible = False
                frmPile_Profile.Visible = False
                frmChart.Visible = False

                'Disable all the results toolbar and the menu items:
                cToolbar.Disable_All_Results_Buttons()
                cMainMenu.Disable_All_Results_Menus()

            ' The pore pressures are recalculated before frmPore is refreshed, so the form redraws
            ' the new values and not the old ones.
            Case "Water"
                'No need to refresh all, just the pore pressure form, if a new water table is changed
                'in the project information. Aka - if we refresh all the input forms, they take a while
                'to redraw the form - since too many cells are refreshed.
                'If there are any cells in the pore pressure that rely on frmInfo, then this would need
                'to be evaluated each time a different value is changed in frmInfo!!!:
                cPore_Action.Recalc_All_Pore_Pressure()
                frmPore.Refresh_Form(True)

            Case "Begin Analysis"
                ' "Begin Analysis" and "End Analysis" work as a pair. This case disables the tree
                ' grid, main menu and toolbars and shows the wait cursor, and nothing else in this
                ' class restores them. It also clears Analysis_Marker, so a "Units" refresh during
                ' or after a failed run skips the output forms.
                frmMain.Cursor = Cursors.WaitCursor

                'If we have analysis results, reset them
                'to empty now that a new analysis has begun:
                Analysis_Marker = 0

                'Hide any output form that might have been visible:
                frmStressEff.Visible = False
                frmStressTotal.Visible = False
                frmSummary.Visible = False
                frmShaft_Resistance.Visible = False
                frmToe_Resistance.Visible = False
                frmPile_Resistance.Visible = False
                frmResidual.Visible = False
                frmHead_Down_Test.Visible = False
                frmO_Cell_Test.Visible = False
                frmSettlement.Visible = False
                frmEmbedment.Visible = False
                frmNeutral_Plane.Visible = False
                frmPile_Profile.Visible = False
                frmChart.Visible = False

                'Disable any menu that might have been turned to enable:
                frmTreeGrid.Enabled = False
                cMainMenu.Enable_Disable(False)

                'Disable all the toolbars and the menu:
                cToolbar.Enable_Disable_Toolbars(False)

                ' "End Analysis" does not turn the results buttons and menus back on. Each
                ' completed stage ("Stress Analysis", "Resistance Analysis", "Loading Test",
                ' "Settlement Analysis") enables its own items instead.
                cToolbar.Disable_All_Results_Buttons()
                cMainMenu.Disable_All_Results_Menus()

            ' This leaves Analysis_Marker and the results menus untouched; only the tree grid,
            ' menus, toolbars and cursor are restored.
            Case "End Analysis"
                'Re-enable form, menu, and toolbar after 
                'analysis is complete (this is done when a
                'message box is selected to continue):
                frmTreeGrid.Enabled = True
                cMainMenu.Enable_Disable(True)
                cToolbar.Enable_Disable_Toolbars(True)

                'Mouse defaults:
                frmMain.Cursor = Cursors.Default

            Case "Convert_To_Static"
                'Convert To Static was done in frmLoad_T:
                'Extra code in cut/paste group is in each frmXXX module.
                'Refresh needed only for TreeGrid node name change
                'Refresh for Soil Layers to reflect new soil property insertion (N- and
                'c-values, Cc and Cr, k, etc...). Also refresh eff. unit weight in piles in case
                'any of these properties have changed in specific layer the load was dropped:
                frmSettings.Refresh_Form(True) 'was needed for Analysis Settings > cohesion > copy values
                frmLayer.Refresh_Form(True)
                frmPile.Refresh_Form(True)

            ' Menu 24 is the only item given a caption here; every other Modify_Menu_Item call in
            ' this class passes an empty caption.
            Case "Stress Analysis"
                frmStressEff.Refresh_Form(True)
                frmStressTotal.Refresh_Form(True)

                'Enable Output Menu for Stress Effective Analysis:
                cMainMenu.Modify_Menu_Item(24, "All Results to Excel...", True, True, False)

                'Enable the graph/chart menus:
                cMainMenu.Modify_Menu_Item(71, "", True, True, False)
                cMainMenu.Modify_Menu_Item(72, "", True, True, False)
                cMainMenu.Modify_Menu_Item(75, "", True, True, False)
                'we can't enable these exports yet because we don't know which pile is selected
                'in the cboPile_tstb that will give us the embedment (and shaft option)
                'so that the boxArray() can be rebuilt...
                'worse, we don't even know what toe distribution (strain wedge option) is initially
                'used by default for the newly selected stressEff_total selection...

                'Toolbar:
                cToolbar.Modify_Toolbar_Button(30, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(31, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(34, "", 0, True, True, False)

            Case "Resistance Analysis"
                frmSummary.Refresh_Form(True)
                frmShaft_Resistance.Refresh_Form(True)
                frmToe_Resistance.Refresh_Form(True)
                frmPile_Resistance.Refresh_Form(True)
                frmResidual.Refresh_Form(True)
                frmEmbedment.Refresh_Form(True)
                frmNeutral_Plane.Refresh_Form(True)
                frmPile_Profile.Refresh_Form(True)

                'Enable the graph/chart menus:
                cMainMenu.Modify_Menu_Item(56, "", True, True, False)
                cMainMenu.Modify_Menu_Item(58, "", True, True, False)
                cMainMenu.Modify_Menu_Item(59, "", True, True, False)
                cMainMenu.Modify_Menu_Item(60, "", True, True, False)
                cMainMenu.Modify_Menu_Item(67, "", True, True, False)
                cMainMenu.Modify_Menu_Item(73, "", True, True, False)

                'Toolbar:
                cToolbar.Modify_Toolbar_Button(15, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(17, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(18, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(19, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(26, "", 0, True, True, False)

                ' The value must equal "Yes" exactly. Any other value, including an empty one,
                ' leaves menu 63 and button 22 as they were. Flags 141 and 142 also decide whether
                ' frmEmbedment and frmNeutral_Plane are included in Export_All_Results_To_Excel.
                If cVariables.Get_Base_Variable(142, 110, 0, 1) = "Yes" Then
                    cMainMenu.Modify_Menu_Item(63, "", True, True, False)
                    cToolbar.Modify_Toolbar_Button(22, "", 0, True, True, False)
                End If
                If cVariables.Get_Base_Variable(141, 110, 0, 1) = "Yes" Then
                    cMainMenu.Modify_Menu_Item(62, "", True, True, False)
                    cToolbar.Modify_Toolbar_Button(21, "", 0, True, True, False)
                End If
                cToolbar.Modify_Toolbar_Button(32, "", 0, True, True, False)

                ' Menu item 54 is enabled for every Pile_Design_Method except 1. With method 1 it
                ' keeps whatever state it already had.
                If Pile_Design_Method <> 1 Then
                    cMainMenu.Modify_Menu_Item(54, "", True, True, False)
                End If

            Case "Loading Test"
                ' Flags 144 and 145 below also gate frmHead_Down_Test and frmO_Cell_Test in
                ' Export_All_Results_To_Excel.
                frmHead_Down_Test.Refresh_Form(True)
                frmO_Cell_Test.Refresh_Form(True)

                'Enable the custom messages for the simulation conditions
                '(piles are tested):
                If cVariables.Get_Base_Variable(144, 110, 0, 1) = "Yes" Then
                    cMainMenu.Modify_Menu_Item(68, "", True, True, False)
                    cToolbar.Modify_Toolbar_Button(27, "", 0, True, True, False)
                End If
                If cVariables.Get_Base_Variable(145, 110, 0, 1) = "Yes" Then
                    cMainMenu.Modify_Menu_Item(69, "", True, True, False)
                    cToolbar.Modify_Toolbar_Button(28, "", 0, True, True, False)
                End If

            Case "Settlement Analysis"
                ' Flag 143 below also gates frmSettlement in Export_All_Results_To_Excel.
                frmSettlement.Refresh_Form(True)

                'Enable the custom message box for the settlement Analysis
                '(piles are checked):
                If cVariables.Get_Base_Variable(143, 110, 0, 1) = "Yes" Then
                    cMainMenu.Modify_Menu_Item(65, "", True, True, False)
                    cToolbar.Modify_Toolbar_Button(24, "", 0, True, True, False)
                End If

            ' The output forms are redrawn only when Validate_Output_Options returns True. On
            ' False, nothing on screen changes.
            Case "cboPile"
                'This is initiated by:
                'make_active_pile
                '  Find_Previous_Next_Pile
                '
                'These variables:
                '  Pile_ID
                '  Column_pileID
                'need ActionID
                'ActionID = .Col: MSFlexGrid CellClick > cOutput_Options.Validate_Output_Options(Action, .Col)
                'ActionID = gSelPile.ID: change of Selected Node
                Returnv = cOutput_Options.Validate_Output_Options(Action, ActionID)
                If Returnv Then
                    'As long as the pile is different than current, 
                    'refresh the options cboPile_tsp and lblCurrent_tsr:
                    frmStressEff.Refresh_Form(True)
                    frmStressTotal.Refresh_Form(True)
                    frmSummary.Refresh_Form(True)
                    frmShaft_Resistance.Refresh_Form(True)
                    frmToe_Resistance.Refresh_Form(True)
                    frmPile_Resistance.Refresh_Form(True)
                    frmResidual.Refresh_Form(True)
                    frmHead_Down_Test.Refresh_Form(True)
                    frmO_Cell_Test.Refresh_Form(True)
                    frmSettlement.Refresh_Form(True)
                    frmEmbedment.Refresh_Form(True)
                    frmNeutral_Plane.Refresh_Form(True)
                    frmPile_Profile.Refresh_Form(True)
                    frmChart.Refresh_Form(True)
                End If

            ' Only frmStressTotal and frmChart are redrawn for a group change. The other output
            ' forms keep their current content.
            Case "cboGroup"
                'make_active_group > cOutput_Options.Validate_Output_Options(Action, ActionID) > 
                '                    cSettlement_Action.Find_Previous_Next_Group or
                '                    cResults_Action.Find_Previous_Next_Group:
                'In LE4, there was no check that the pile and groups forms were actually designed to
                'produce results - so it worked in versions 4.xxx even if the group and pile combo
                '(gVariables.get_base_variable(Column_pileID, Row_Pile_Type) or gGroup_Action.groupExists() or
                '(gVariables.get_base_variable(movAxis_pileID, Current_Group_ID) was not yet calculated...)
                'This is not the case in LEAP 5, where we can't change the pile and change the group without
                'having any results perviously calculated:
                Returnv = cOutput_Options.Validate_Output_Options(Action, ActionID)
                If Returnv Then
                    frmStressTotal.Refresh_Form(True)
                    frmChart.Refresh_Form(True)
                End If
        End Select

    End Sub

    ''' <summary>
    ''' frmTreeGrid and frmProgress are not hidden here.
    ''' </summary>
    Friend Sub Hide_All_Forms()
        'This routine hides all the forms that can be active (either from frmTreeGrid
        'or frmData, or frmResults.

        frmPreferences.Visible = False
        frmInfo.Visible = False
        frmSettings.Visible = False
        frmMeshZ.Visible = False
        frmLayer.Visible = False
        frmPore.Visible = False
        frmExcv.Visible = False
        frmLoad.Visible = False
        frmPile.Visible = False
        frmPile_Group.Visible = False
        frmFunction.Visible = False
        frmTZGraph.Visible = False
        frmCone.Visible = False
        frmCad.Visible = False

        frmChart.Visible = False
        frmStressEff.Visible = False
        frmStressTotal.Visible = False
        frmSummary.Visible = False
        frmShaft_Resistance.Visible = False
        frmToe_Resistance.Visible = False
        frmPile_Resistance.Visible = False
        frmResidual.Visible = False
        frmHead_Down_Test.Visible = False
        frmO_Cell_Test.Visible = False
        frmSettlement.Visible = False
        frmEmbedment.Visible = False
        frmNeutral_Plane.Visible = False
        frmPile_Profile.Visible = False

    End Sub

    ''' <summary>
    ''' Only the forms listed here can be hidden by name, and any other name is ignored.
    ''' </summary>
    Friend Sub Hide_Specific_Form(ByVal frmName As String)
        'Hides the specific frmName form, if visible (necessary to see the form under the new form, which
        'is what happens with more than one floatable form!):

        Select Case frmName

            Case "frmLayer" : frmLayer.Visible = False
            Case "frmPore" : frmPore.Visible = False
            Case "frmExcv" : frmExcv.Visible = False
            Case "frmLoad" : frmLoad.Visible = False
            Case "frmPile" : frmPile.Visible = False
            Case "frmPile_Group" : frmPile_Group.Visible = False
            ' frmFunction hides frmTZGraph along with it, matching Show_Specific_Form, which
            ' displays both.
            Case "frmFunction"
                frmFunction.Visible = False
                frmTZGraph.Visible = False
            Case "frmTZGraph" : frmTZGraph.Visible = False
            Case "frmPile_Profile" : frmPile_Profile.Visible = False

        End Select

    End Sub

    ''' <summary>
    ''' frmTZGraph and frmChart print through Print_Chart, frmCad through Print_Site_Plan, and the
    ''' rest through Print_Form. frmPreferences and frmProgress have no print case, and unknown
    ''' names print nothing.
    ''' </summary>
    Friend Sub Print_Specific_Form(ByVal frmName As String)
        'Prints the specific frmName form, if visible:

        Select Case frmName

            'Prefdata:
            Case "frmInfo" : frmInfo.Print_Form()
            Case "frmSettings" : frmSettings.Print_Form()
            Case "frmMeshZ" : frmMeshZ.Print_Form()
            'soils
            Case "frmLayer" : frmLayer.Print_Form()
            Case "frmPore" : frmPore.Print_Form()
            Case "frmExcv" : frmExcv.Print_Form()
            Case "frmLoad" : frmLoad.Print_Form()
            Case "frmPile" : frmPile.Print_Form()
            Case "frmPile_Group" : frmPile_Group.Print_Form()
            Case "frmFunction" : frmFunction.Print_Form()
            Case "frmTZGraph" : frmTZGraph.Print_Chart()
            Case "frmCone" : frmCone.Print_Form()
            'others
            Case "frmCad" : frmCad.Print_Site_Plan()

            'Output: charts, graphs, tables
            Case "frmSummary" : frmSummary.Print_Form()
            Case "frmShaft_Resistance" : frmShaft_Resistance.Print_Form()
            Case "frmToe_Resistance" : frmToe_Resistance.Print_Form()
            Case "frmPile_Resistance" : frmPile_Resistance.Print_Form()
            Case "frmResidual" : frmResidual.Print_Form()
            Case "frmHead_Down_Test" : frmHead_Down_Test.Print_Form()
            Case "frmO_Cell_Test" : frmO_Cell_Test.Print_Form()
            Case "frmEmbedment" : frmEmbedment.Print_Form()
            Case "frmNeutral_Plane" : frmNeutral_Plane.Print_Form()
            Case "frmPile_Profile" : frmPile_Profile.Print_Form()
            Case "frmSettlement" : frmSettlement.Print_Form()
            Case "frmStressEff" : frmStressEff.Print_Form()

            Case "frmStressTotal" : frmStressTotal.Print_Form() 'they now respond to cbo for a print tstb combo
            Case "frmChart" : frmChart.Print_Chart()
        End Select

    End Sub

    ''' <summary>
    ''' The form to export comes from PrintInfo.Export_Text, not from an argument. A value that
    ''' matches none of the cases exports nothing and still returns True.
    ''' </summary>
    Friend Function Export_Results_To_Text(ByVal Filepath As String) As Boolean
        'Export the frmName form, if visible.
        Dim ReturnV As Boolean = True

        Select Case PrintInfo.Export_Text
            Case "frmSummary" : ReturnV = frmSummary.Export_Form_To_Text(Filepath)
            Case "frmShaft_Resistance" : ReturnV = frmShaft_Resistance.Export_Form_To_Text(Filepath)
            Case "frmToe_Resistance" : ReturnV = frmToe_Resistance.Export_Form_To_Text(Filepath)
            Case "frmPile_Resistance" : ReturnV = frmPile_Resistance.Export_Form_To_Text(Filepath)
            Case "frmResidual" : ReturnV = frmResidual.Export_Form_To_Text(Filepath)
            Case "frmHead_Down_Test" : ReturnV = frmHead_Down_Test.Export_Form_To_Text(Filepath)
            Case "frmO_Cell_Test" : ReturnV = frmO_Cell_Test.Export_Form_To_Text(Filepath)
            Case "frmEmbedment" : ReturnV = frmEmbedment.Export_Form_To_Text(Filepath)
            Case "frmNeutral_Plane" : ReturnV = frmNeutral_Plane.Export_Form_To_Text(Filepath)
            Case "frmPile_Profile" : ReturnV = frmPile_Profile.Export_Form_To_Text(Filepath)
            Case "frmSettlement" : ReturnV = frmSettlement.Export_Form_To_Text(Filepath)
            Case "frmStressEff" : ReturnV = frmStressEff.Export_Form_To_Text(Filepath)
            Case "frmStressTotal" : ReturnV = frmStressTotal.Export_Form_To_Text(Filepath)
        End Select

        Export_Results_To_Text = ReturnV

    End Function

    Friend Function Export_All_Results_To_Excel(ByVal Filepath As String) As Boolean
        'Exports all forms to Excel sequentially. It returns all
        'true if all outputs were exported successfully.

        Dim i As Integer
        Dim Index As Integer
        Dim ReturnV() As Boolean
        ' Slots 0 to 15 exist and slot 0 is never used. At most 13 forms are exported: 8
        ' unconditional ones plus 5 gated by flags. Adding more than two further forms needs a
        ' larger array.
        ReDim ReturnV(15)
        Index = 0

        ' Forms are written one after another to the same Filepath, in this order.
        Index += 1 : ReturnV(Index) = frmSummary.Export_Form_To_Excel(Filepath)
        Index += 1 : ReturnV(Index) = frmShaft_Resistance.Export_Form_To_Excel(Filepath)
        Index += 1 : ReturnV(Index) = frmToe_Resistance.Export_Form_To_Excel(Filepath)
        Index += 1 : ReturnV(Index) = frmPile_Resistance.Export_Form_To_Excel(Filepath)
        If cVariables.Get_Base_Variable(141, 110, 0, 1) = "Yes" Then
            Index += 1 : ReturnV(Index) = frmEmbedment.Export_Form_To_Excel(Filepath)
        End If
        If cVariables.Get_Base_Variable(142, 110, 0, 1) = "Yes" Then
            Index += 1 : ReturnV(Index) = frmNeutral_Plane.Export_Form_To_Excel(Filepath)
        End If
        If cVariables.Get_Base_Variable(143, 110, 0, 1) = "Yes" Then
            Index += 1 : ReturnV(Index) = frmSettlement.Export_Form_To_Excel(Filepath)
        End If

        Index += 1 : ReturnV(Index) = frmResidual.Export_Form_To_Excel(Filepath)

        ' In a single-line If, everything after Then runs only when the flag is "Yes", including
        ' the statement after the colon. Index therefore advances only for forms that were
        ' actually exported, so the check loop below never reads an unfilled slot.
        If cVariables.Get_Base_Variable(144, 110, 0, 1) = "Yes" Then Index += 1 : ReturnV(Index) = frmHead_Down_Test.Export_Form_To_Excel(Filepath)
        If cVariables.Get_Base_Variable(145, 110, 0, 1) = "Yes" Then Index += 1 : ReturnV(Index) = frmO_Cell_Test.Export_Form_To_Excel(Filepath)

        Index += 1 : ReturnV(Index) = frmStressEff.Export_Form_To_Excel(Filepath)
        Index += 1 : ReturnV(Index) = frmStressTotal.Export_Form_To_Excel(Filepath)
        Index += 1 : ReturnV(Index) = frmPile_Profile.Export_Form_To_Excel(Filepath)

        'Check if all the forms have been exported correctly:
        Export_All_Results_To_Excel = True
        ' Only slots 1 to Index are checked. With every flag "No", Index ends at 8. With only
        ' flags 141 and 144 set to "Yes", it ends at 10. Every export is attempted even after an
        ' earlier one fails, and a single False makes the whole result False.
        For i = 1 To Index
            If ReturnV(i) = False Then Export_All_Results_To_Excel = False
        Next

    End Function

    ''' <summary>
    ''' An empty frmName means "show what the tree grid has selected". The node's form name and
    ''' Nodeid replace the arguments, and Ntype is not used.
    ''' </summary>
    Friend Sub Show_Specific_Form(ByVal frmName As String, Optional ByVal GroupID As Integer = 0)
        'Displays the frmName form, provided that it exists:

        If frmName = "" Then
            Dim Nodeid As Integer = 0
            Dim Ntype As String = ""
            frmName = frmTreeGrid.Get_Selected_Node_Info(Nodeid, Ntype)
            GroupID = Nodeid
        End If

        Select Case frmName
            ' A "Hide_Data" name displays nothing.
            Case "Hide_Data"

            ' Input forms and frmPreferences receive GroupID. Output, chart and progress forms are
            ' displayed without it, so GroupID has no effect for them.
            Case "frmInfo" : frmInfo.Display_Form(GroupID)
            Case "frmSettings" : frmSettings.Display_Form(GroupID)
            Case "frmMeshZ" : frmMeshZ.Display_Form(GroupID)
            Case "frmLayer" : frmLayer.Display_Form(GroupID)
            Case "frmPore" : frmPore.Display_Form(GroupID)
            Case "frmExcv" : frmExcv.Display_Form(GroupID)
            Case "frmLoad" : frmLoad.Display_Form(GroupID)
            Case "frmPile"
                frmPile.Display_Form(GroupID)
                Hide_Specific_Form("frmPile_Profile")
            Case "frmPile_Group" : frmPile_Group.Display_Form(GroupID)

            ' frmTZGraph is displayed before frmFunction.
            Case "frmFunction"
                frmTZGraph.Display_Form(GroupID)
                frmFunction.Display_Form(GroupID)
            Case "frmTZGraph" : frmTZGraph.Display_Form(GroupID)

            Case "frmCone" : frmCone.Display_Form(GroupID)

            Case "frmCad" : frmCad.Display_Form()
            Case "frmChart" : frmChart.Display_Form()
            Case "frmProgress" : frmProgress.Display_Form()
            Case "frmSummary" : frmSummary.Display_Form()
            Case "frmShaft_Resistance" : frmShaft_Resistance.Display_Form()
            Case "frmToe_Resistance" : frmToe_Resistance.Display_Form()
            Case "frmPile_Resistance" : frmPile_Resistance.Display_Form()
            Case "frmResidual" : frmResidual.Display_Form()
            Case "frmHead_Down_Test" : frmHead_Down_Test.Display_Form()
            Case "frmO_Cell_Test" : frmO_Cell_Test.Display_Form()
            Case "frmSettlement" : frmSettlement.Display_Form()
            Case "frmEmbedment" : frmEmbedment.Display_Form()
            Case "frmNeutral_Plane" : frmNeutral_Plane.Display_Form()
            Case "frmPile_Profile" : frmPile_Profile.Display_Form()
            Case "frmStressEff" : frmStressEff.Display_Form()
            Case "frmStressTotal" : frmStressTotal.Display_Form()

                'preferences
            Case "frmPreferences" : frmPreferences.Display_Form(GroupID)
        End Select

    End Sub

End Class
