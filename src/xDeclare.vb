''' <summary>
''' Holds the program's shared state in one place: one instance of each form and helper class, the
''' integer codes that name menu items, toolbar buttons, combo boxes, windows, stored variables,
''' groups and calculations, and the structures and arrays other code fills and reads. Every
''' declaration is Friend and module-level, so any code in the assembly sees the same objects and
''' values without passing them around. The As New fields are created when the module is first used.
''' Some fields and arrays start empty and must be assigned or sized by other code before anything
''' reads them. Codes from different lists reuse the same integers, and only the constant's name
''' says which list a number belongs to.
''' </summary>
Module xDeclare

    'Declare new forms
    Friend frmImages As New frmImages
    ''' <summary>
    ''' Each form field holds one shared instance made with New when the module initializes, so code
    ''' that uses the field always reaches that same window object rather than a fresh one.
    ''' </summary>
    Friend frmTreeGrid As New frmTreeGrid
    ''' <summary>
    ''' In Visual Basic each name in a list declared As New gets its own instance. These four are
    ''' therefore separate frmInput objects, not one form under four names, and the same holds for
    ''' the frmInput lists on the next two lines.
    ''' </summary>
    Friend frmPreferences, frmInfo, frmSettings, frmMeshZ As New frmInput
    Friend frmLayer, frmPore, frmExcv As New frmInput
    Friend frmLoad, frmPile, frmPile_Group, frmFunction, frmCone As New frmInput
    Friend frmTZGraph As New frmTZGraph
    ''' <summary>
    ''' When one Friend line has several As New clauses, each clause names its own type, so frmCad,
    ''' frmChart and frmProgress are three objects of three different form classes.
    ''' </summary>
    Friend frmCad As New frmCad, frmChart As New frmChart, frmProgress As New frmProgress
    ''' <summary>
    ''' The thirteen frmOutput instances on this and the next four lines have names that match the
    ''' kfrm constants 31 to 43, for example frmStressEff and kfrmStressEff (31), thirteen numbers
    ''' for thirteen windows.
    ''' </summary>
    Friend frmStressEff As New frmOutput, frmStressTotal As New frmOutput, frmSummary As New frmOutput
    Friend frmShaft_Resistance As New frmOutput, frmToe_Resistance As New frmOutput, frmPile_Resistance As New frmOutput
    Friend frmResidual As New frmOutput, frmHead_Down_Test As New frmOutput, frmO_Cell_Test As New frmOutput
    Friend frmSettlement As New frmOutput, frmEmbedment As New frmOutput, frmNeutral_Plane As New frmOutput
    Friend frmPile_Profile As New frmOutput

    'Declare new classes
    Friend cFile_Action As New clsFile_Action, cDatabase As New clsDatabase
    ''' <summary>
    ''' The four store helpers on this and the next line are named in the same order as DBType and
    ''' the DB_ arrays: application data, user defaults, user data, user results.
    ''' </summary>
    Friend cApplication_Data As New clsApplication_Data, cUser_Defaults As New clsUser_Defaults
    ''' <summary>
    ''' Unlike its neighbours this field has no New, so it stays Nothing until something assigns it.
    ''' No member of cUser_Data can be reached before then.
    ''' </summary>
    Friend cUser_Data As clsUser_Data, cUser_Results As New clsUser_Results
    Friend cVariables As New clsVariables
    Friend cToolbar As New clsToolBars, cMainMenu As New clsMainMenu
    Friend cStatusbar As New clsStatusBar, cForm_Action As New clsForm_Action
    Friend cActivation As New clsActivation, cData_Action As New clsData_Action
    Friend cHelp_Action As New clsHelp_Action
    Friend cSettings_Action As New clsSettings_Action
    Friend cSoil_Action As New clsSoil_Action, cPore_Action As New clsPore_Action
    Friend cLoad_Action As New clsLoad_Action
    Friend cPile_Action As New clsPile_Action, cPile_Group_Action As New clsPile_Group_Action
    Friend cFunction_Action As New clsFunction_Action, cCone_Action As New clsCone_Action
    Friend cMesh_Action As New clsMesh_Action, cRTF As New clsRTF
    Friend cOutput_Options As New clsOutput_Options
    Friend cAnalysis As New clsAnalysis, cPile_Resistance As New clsPile_Resistance
    Friend cSettlement As New clsSettlement, cMath As New clsMath
    Friend cPrinting As New clsPrinting
    Friend cCad As New clsCad, cUniCone As New clsUniCone


    'Declare New Constants
    Friend Const mnuExport_All_Results As Integer = 24
    Friend Const mnuExport_Results As Integer = 25
    Friend Const mnuExport_Chart As Integer = 26
    Friend Const mnuPrint As Integer = 30
    Friend Const mnuData As Integer = 33
    Friend Const mnuEdit As Integer = 34
    Friend Const mnuPrevious As Integer = 36
    Friend Const mnuNext As Integer = 37
    Friend Const mnuAdd As Integer = 39
    Friend Const mnuDelete As Integer = 40
    Friend Const mnuCopy As Integer = 42
    Friend Const mnuPaste As Integer = 43
    Friend Const mnuMoveUp As Integer = 45
    Friend Const mnuMoveDn As Integer = 46
    Friend Const mnuExpand As Integer = 48
    Friend Const mnuCollapse As Integer = 49
    Friend Const mnuAnalyze As Integer = 53
    Friend Const mnuConvert_Static As Integer = 54
    Friend Const mnuResults As Integer = 55
    Friend Const mnuSummary As Integer = 56
    Friend Const mnuPile_Resistance As Integer = 58
    Friend Const mnuShaft_Resistance As Integer = 59
    Friend Const mnuToe_Resistance As Integer = 60
    Friend Const mnuEmbedment As Integer = 62
    Friend Const mnuNeutral_Plane As Integer = 63
    Friend Const mnuSettlement As Integer = 65
    Friend Const mnuResidual_Load As Integer = 67
    Friend Const mnuHead_Down_Test As Integer = 68
    Friend Const mnuO_Cell_Test As Integer = 69
    Friend Const mnuStress_Eff As Integer = 71
    Friend Const mnuStress_Total As Integer = 72
    Friend Const mnuPile_Profile As Integer = 73
    Friend Const mnuChart_Results As Integer = 75

    ''' <summary>
    ''' An action has a different number as a button than as a menu item: print is 6 here and
    ''' mnuPrint is 30. The two ranges also overlap (24 is both btnSettlement and
    ''' mnuExport_All_Results), so a menu number cannot stand in for a button number.
    ''' </summary>
    Friend Const btnPrint As Integer = 6
    Friend Const btnAnalyze As Integer = 13
    ''' <summary>
    ''' For every result item from Summary to Chart_Results the button number is the menu number
    ''' minus 41: mnuSummary 56 gives btnSummary 15, and mnuChart_Results 75 gives btnChart_Results
    ''' 34.
    ''' </summary>
    Friend Const btnSummary As Integer = 15
    Friend Const btnPile_Resistance As Integer = 17
    Friend Const btnShaft_Resistance As Integer = 18
    Friend Const btnToe_Resistance As Integer = 19
    Friend Const btnEmbedment As Integer = 21
    Friend Const btnNeural_Plane As Integer = 22
    Friend Const btnSettlement As Integer = 24
    Friend Const btnResidual_Load As Integer = 26
    Friend Const btnHead_Down_Test As Integer = 27
    Friend Const btnO_Cell_Test As Integer = 28
    Friend Const btnStress_Eff As Integer = 30
    Friend Const btnStress_Total As Integer = 31
    Friend Const btnPile_Profile As Integer = 32
    Friend Const btnChart_Results As Integer = 34
    ''' <summary>
    ''' From Edit to MoveDn the button number is the menu number plus 2 (mnuEdit 34 gives btnEdit
    ''' 36, mnuMoveDn 46 gives btnMoveDn 48), so no single offset maps every menu item to its
    ''' button.
    ''' </summary>
    Friend Const btnEdit As Integer = 36
    Friend Const btnPrevious As Integer = 38
    Friend Const btnNext As Integer = 39
    Friend Const btnAdd As Integer = 41
    Friend Const btnDelete As Integer = 42
    Friend Const btnCopy As Integer = 44
    Friend Const btnPaste As Integer = 45
    Friend Const btnMoveUp As Integer = 47
    Friend Const btnMoveDn As Integer = 48

    ''' <summary>
    ''' Combo-box numbers continue past the last button number, 48, in steps of two. Their order,
    ''' pile, method, group, period, matches kOpt_Pile (351) to kOpt_Period (354).
    ''' </summary>
    Friend Const cboPile As Integer = 52
    Friend Const cboMethod As Integer = 54
    Friend Const cboGroup As Integer = 56
    Friend Const cboPeriod As Integer = 58

    '############################


    Friend Enum cUnits
        ''' <summary>
        ''' The enum has only English, with value 0, which is also the value of a cUnits variable
        ''' that has never been assigned.
        ''' </summary>
        English = 0
    End Enum
    Friend Enum clsVariable
        ''' <summary>
        ''' Each member takes its value from a kType constant declared further down, which a module
        ''' allows, so Jet_Int32 is 1 through Jet_Memo 4. kType_Label (0) has no member here.
        ''' </summary>
        Jet_Int32 = kType_Int32
        Jet_Double = kType_Double
        Jet_String = kType_String
        Jet_Memo = kType_Memo
    End Enum
    ''' <summary>Indices into DB_Name, DB_File_Name, DB_Reset_File and DB_Max_Version.</summary>
    Friend Enum DBType
        ''' <summary>
        ''' Worked example: index 0 selects "Application Data", file "Application.Data", reset flag
        ''' False, and version 8 in both version arrays.
        ''' </summary>
        ApplicationData = 0
        UserDefaults = 1
        UserData = 2
        UserResults = 3
    End Enum
    ''' <summary>fStyle of tMainMenu rows.</summary>
    Friend Enum MenuStyles
        mnuItem = 0
        mnuSeparator = 1
    End Enum
    ''' <summary>fStyle of tToolbars rows.</summary>
    Friend Enum ButtonStyle
        PushButton = 0
        Separator = 1
        ComboBox = 2
        label = 3
        UnitsCombobox = 4
    End Enum
    Friend Enum tile_item
        ''' <summary>
        ''' The only member equals kGroup_Settings (110), so a tile_item value compares equal to
        ''' that group number.
        ''' </summary>
        Eslami_based_item_group = kGroup_Settings
    End Enum

    'Enumeration constants
    Friend Const kfrmMain As Integer = 1
    Friend Const kfrmTreeGrid As Integer = 2
    Friend Const kfrmPreferences As Integer = 3
    Friend Const kfrmInfo As Integer = 4
    Friend Const kfrmSettings As Integer = 5
    Friend Const kfrmLayer As Integer = 6
    Friend Const kfrmCone As Integer = 7
    Friend Const kfrmPore As Integer = 8
    Friend Const kfrmExcv As Integer = 9
    Friend Const kfrmLoad As Integer = 10
    Friend Const kfrmPile As Integer = 11
    Friend Const kfrmMeshZ As Integer = 13
    Friend Const kfrmTZGraph As Integer = 14
    Friend Const kfrmTZFunction As Integer = 15
    Friend Const kfrmPile_Group As Integer = 16
    Friend Const kfrmCad As Integer = 28
    Friend Const kfrmChart As Integer = 29
    Friend Const kfrmProgress As Integer = 30
    Friend Const kfrmStressEff As Integer = 31
    Friend Const kfrmStressTotal As Integer = 32
    Friend Const kfrmShaft_Resistance As Integer = 33
    Friend Const kfrmPile_Resistance As Integer = 34
    Friend Const kfrmSummary As Integer = 35
    Friend Const kfrmSettlement As Integer = 36
    Friend Const kfrmResidual As Integer = 37
    Friend Const kfrmEmbedment As Integer = 38
    Friend Const kfrmNeutral_Plane As Integer = 39
    Friend Const kfrmPile_Profile As Integer = 40
    Friend Const kfrmHead_Down_Test As Integer = 41
    Friend Const kfrmO_Cell_Test As Integer = 42
    Friend Const kfrmToe_Resistance As Integer = 43

    'Enumerate User Datasets
    Friend Const kDefaults_Dataset As Integer = 0
    Friend Const kData_Dataset As Integer = 1

    'Enumerate Units
    Friend Const kUnits_SI As String = "SI"
    Friend Const kUnits_US As String = "Customary US"
    Friend Const kUnits_BASE As String = "Base"

    'Enumerate Data Type
    Friend Const kType_Label As Integer = 0
    Friend Const kType_Int32 As Integer = 1
    Friend Const kType_Double As Integer = 2
    Friend Const kType_String As Integer = 3
    Friend Const kType_Memo As Integer = 4

    'Enumerate VariableGroup for application
    Friend Const kGroup_Info As Integer = 100
    Friend Const kGroup_Settings As Integer = 110
    Friend Const kGroup_Soil_Profile As Integer = 120
    Friend Const kGroup_Pore_Profile As Integer = 130
    Friend Const kGroup_Initial_Pore As Integer = 131
    Friend Const kGroup_Final_Pore As Integer = 132
    Friend Const kGroup_Loads As Integer = 140
    Friend Const kGroup_Excavations As Integer = 150
    Friend Const kGroup_Piles As Integer = 160
    Friend Const kGroup_Pile_Groups As Integer = 170
    Friend Const kGroup_Functions As Integer = 180
    Friend Const kGroup_Cone As Integer = 191
    Friend Const kGroup_MeshXY As Integer = 401
    Friend Const kGroup_MeshZ As Integer = 402
    Friend Const kGroup_MeshT As Integer = 403

    'Enumerate System Variables
    Friend Const kDB_Version As Integer = 3
    Friend Const kRelease_Version As Integer = 5        'Use for beta (0= gamma release)
    Friend Const kDemo_Switch As Integer = 13

    Friend Const kPeriod_Validation As Integer = 19

    ''' <summary>
    ''' These numbers fall between 10 and 15 around kDemo_Switch (13), which is declared above them,
    ''' so 13 is taken even though it does not appear in this run.
    ''' </summary>
    Friend Const kDesign_Units As Integer = 10
    Friend Const kProj_Folder As Integer = 11
    Friend Const kNext_GroupID As Integer = 12
    Friend Const kActivation_Info As Integer = 14
    Friend Const kCulture_Info As Integer = 15

    ''' <summary>
    ''' Page setup uses 40 to 47 and window placement uses 50 to 57. Each block is contiguous, which
    ''' leaves 48 and 49 free between them.
    ''' </summary>
    Friend Const kLeft_Margin As Integer = 40
    Friend Const kRight_Margin As Integer = 41
    Friend Const kTop_Margin As Integer = 42
    Friend Const kBot_Margin As Integer = 43
    Friend Const kLandscape As Integer = 44
    Friend Const kPrinter_Name As Integer = 45
    Friend Const kPaper_Name As Integer = 46
    Friend Const kPaper_Source As Integer = 47

    Friend Const kForm_Width As Integer = 50
    Friend Const kForm_Height As Integer = 51
    Friend Const kForm_Left As Integer = 52
    Friend Const kForm_Top As Integer = 53
    Friend Const kForm_State As Integer = 54
    Friend Const kShow_About As Integer = 55
    Friend Const kNum_Format As Integer = 56
    Friend Const kShow_Recent As Integer = 57

    ''' <summary>
    ''' Each plan item kind takes three numbers in a row, the bare name, _Name and _XY: load 60 to
    ''' 62, excavation 63 to 65, pile 66 to 68 and group 69 to 71. The origin follows at 72.
    ''' </summary>
    Friend Const kCad_Load As Integer = 60
    Friend Const kCad_Load_Name As Integer = 61
    Friend Const kCad_Load_XY As Integer = 62
    Friend Const kCad_Excv As Integer = 63
    Friend Const kCad_Excv_Name As Integer = 64
    Friend Const kCad_Excv_XY As Integer = 65
    Friend Const kCad_Pile As Integer = 66
    Friend Const kCad_Pile_Name As Integer = 67
    Friend Const kCad_Pile_XY As Integer = 68
    Friend Const kCad_Group As Integer = 69
    Friend Const kCad_Group_Name As Integer = 70
    Friend Const kCad_Group_XY As Integer = 71
    Friend Const kCad_Origin As Integer = 72

    Friend Const kChart_Quadrant As Integer = 75
    Friend Const kChart_Series As Integer = 76
    Friend Const kChart_Points As Integer = 77

    'Enumerate Project Info Variables
    Friend Const kProj_Name As Integer = 101
    Friend Const kProj_Number As Integer = 102
    Friend Const kProj_Description As Integer = 103
    Friend Const kProj_Date As Integer = 104
    Friend Const kProj_Address As Integer = 105
    Friend Const kClient_Name As Integer = 107
    Friend Const kClient_Contact As Integer = 108
    Friend Const kClient_Address As Integer = 109

    'Enumerate Site Variables
    'Site_X1 = 900 - 919
    'Site_X2 = 920 - 939

    'Enumerate Settings Variables
    Friend Const kWater_Density As Integer = 126
    Friend Const kGravity As Integer = 127
    Friend Const kStress_Distribution As Integer = 131
    Friend Const kLimit_Ss As Integer = 132
    ''' <summary>
    ''' Variable 133 is the one the note on the xlPile_Resistance constants gives as the source of
    ''' Pile_Design_Method.
    ''' </summary>
    Friend Const kResistance_Method As Integer = 133
    Friend Const kAnalysis_Period As Integer = 134
    Friend Const kSoil_Classification As Integer = 135
    Friend Const kCone_Pore_Pressure As Integer = 136
    ''' <summary>
    ''' The analysis options take five consecutive numbers, 141 to 145, each paired by name with a
    ''' result window: embedment, neutral plane, settlement, head-down test and O-cell test.
    ''' </summary>
    Friend Const kOpt_Emb_Ana As Integer = 141
    Friend Const kOpt_NP_Ana As Integer = 142
    Friend Const kOpt_Settle_Ana As Integer = 143
    Friend Const kOpt_Head_Down_Ana As Integer = 144
    Friend Const kOpt_O_Cell_Ana As Integer = 145
    Friend Const kTest_Mvmt_Toe As Integer = 162
    Friend Const kTest_Depth_O_Cell As Integer = 165
    Friend Const kTest_Buoyant As Integer = 166

    'Enumerate Cone Variables
    Friend Const kCone_Name As Integer = 151
    Friend Const kCone_Description As Integer = 152
    Friend Const kCone_a As Integer = 153
    Friend Const kCone_Batch_Data_Count As Integer = 181 'Number of batch Cone files used 
    Friend Const kCone_Batch_Data As Integer = 182       'Text information on batch files
    ''' <summary>
    ''' A _Z_Array_Count number comes directly before the per-depth series numbers, here 184 to 188.
    ''' The pore, pile, QW, mesh and load blocks use the same count-then-series layout.
    ''' </summary>
    Friend Const kCone_Z_Array_Count As Integer = 183
    Friend Const kCone_Depth_z As Integer = 184
    Friend Const kCone_qc_z As Integer = 185
    Friend Const kCone_fs_z As Integer = 186
    Friend Const kCone_U2_z As Integer = 187
    Friend Const kCone_N_z As Integer = 188

    'Soil Profile Groups
    'Layer = 200 - 299

    'Layer Variables
    'Enumerate Layer Variables
    Friend Const kLayer_Name As Integer = 201
    'Thickness = 202
    Friend Const kLayer_Thickness As Integer = 203
    Friend Const kLayer_Depth_top As Integer = 204
    Friend Const kLayer_Depth_bot As Integer = 205
    Friend Const kLayer_Display As Integer = 206
    Friend Const kLayer_Density_top As Integer = 207
    Friend Const kLayer_Density_bot As Integer = 208
    Friend Const kLayer_e0_top As Integer = 209
    Friend Const kLayer_e0_bot As Integer = 210
    ''' <summary>
    ''' 212 is skipped between kLayer_Label (211) and kLayer_Type (213).
    ''' </summary>
    Friend Const kLayer_Label As Integer = 211
    Friend Const kLayer_Type As Integer = 213
    'cu = 214
    'cc_Ratio = 219
    'Cr = 224
    'ocr_top = 225
    'ocr_bot = 226
    'Eu = 227
    Friend Const kLayer_Beta_top As Integer = 228
    Friend Const kLayer_Beta_bot As Integer = 229
    Friend Const kLayer_Cohesion_top As Integer = 230
    Friend Const kLayer_Cohesion_bot As Integer = 231
    Friend Const kLayer_Toe_Method As Integer = 232
    Friend Const kLayer_Nt_top As Integer = 233
    Friend Const kLayer_Nt_bot As Integer = 234
    Friend Const kLayer_rt_top As Integer = 235
    Friend Const kLayer_rt_bot As Integer = 236

    'API/UBC Method groups
    Friend Const kLayer_tz As Integer = 291
    Friend Const kLayer_qz As Integer = 292

    Friend Const kOpt_Pile As Integer = 351
    Friend Const kOpt_Method As Integer = 352
    Friend Const kOpt_Group As Integer = 353
    Friend Const kOpt_Period As Integer = 354

    'Pore Profile Groups
    Friend Const kPore_Name_Initial As Integer = 501
    Friend Const kPore_Name_Final As Integer = 502
    Friend Const kPore_Type As Integer = 507
    Friend Const kPore_GWT As Integer = 511
    ''' <summary>
    ''' The pore count (516) is followed by three series: depth, height and pressure (517 to 519).
    ''' </summary>
    Friend Const kPore_Array_Count As Integer = 516
    Friend Const kPore_Depth As Integer = 517
    Friend Const kPore_Height As Integer = 518
    Friend Const kPore_Pressure As Integer = 519
    '   Stress_Ref  = 520
    Friend Const kPore_Period_Initial As Integer = 525
    Friend Const kPore_Period_Final As Integer = 526

    'Load Variables
    Friend Const kExcv_Name As Integer = 601
    Friend Const kLoad_Name As Integer = 602
    Friend Const kLoad_Period As Integer = 604
    Friend Const kLoad_Status As Integer = 605
    Friend Const kExcv_Shape As Integer = 606
    Friend Const kLoad_Shape As Integer = 607
    Friend Const kLoad_Add_XY As Integer = 608
    Friend Const kLoad_dX_Steps As Integer = 616
    Friend Const kLoad_dY_Steps As Integer = 617
    Friend Const kLoad_dL_Steps As Integer = 618
    '   Embed_Ratio = 619
    '   XY_Array_Count = 620
    Friend Const kExcv_Z As Integer = 622
    Friend Const kLoad_Z As Integer = 623
    Friend Const kLoad_W As Integer = 624
    Friend Const kLoad_Bb As Integer = 625
    Friend Const kLoad_Bt As Integer = 626
    Friend Const kLoad_L As Integer = 627
    Friend Const kLoad_Bh As Integer = 628
    Friend Const kLoad_Radius As Integer = 629
    Friend Const kLoad_Area As Integer = 630
    Friend Const kLoad_P As Integer = 631
    Friend Const kLoad_Ppr As Integer = 632
    Friend Const kLoad_Plr As Integer = 633
    Friend Const kLoad_Density As Integer = 634
    Friend Const kLoad_Pprcst As Integer = 635
    ''' <summary>
    ''' One count, 640, is followed by four X/Y pairs for Point, Line, Surface and Embk. In each
    ''' pair X is the odd number: 641, 643, 645 and 647.
    ''' </summary>
    Friend Const kLoad_XY_Array_Count As Integer = 640
    Friend Const kLoad_Point_X As Integer = 641
    Friend Const kLoad_Point_Y As Integer = 642
    Friend Const kLoad_Line_X As Integer = 643
    Friend Const kLoad_Line_Y As Integer = 644
    Friend Const kLoad_Surface_X As Integer = 645
    Friend Const kLoad_Surface_Y As Integer = 646
    Friend Const kLoad_Embk_X As Integer = 647
    Friend Const kLoad_Embk_Y As Integer = 648

    'Additional Soil Profile Variables
    Friend Const kLayer_Method As Integer = 701
    Friend Const kLayer_Janbu_j As Integer = 702
    Friend Const kLayer_Response As Integer = 703
    Friend Const kLayer_Preconsolidation As Integer = 704
    Friend Const kLayer_OCR_top As Integer = 705
    Friend Const kLayer_OCR_bot As Integer = 706
    Friend Const kLayer_Margin_top As Integer = 707
    Friend Const kLayer_Margin_bot As Integer = 708
    Friend Const kLayer_mi_top As Integer = 709
    Friend Const kLayer_mi_bot As Integer = 710
    ''' <summary>
    ''' The numbers in this block are not in ascending order (740 to 743 sit among 709 to 720).
    ''' Check the whole block, not just the neighbouring lines, before taking a number for a new
    ''' variable.
    ''' </summary>
    Friend Const kLayer_mir_top As Integer = 740
    Friend Const kLayer_mir_bot As Integer = 741
    Friend Const kLayer_mc_top As Integer = 711
    Friend Const kLayer_mc_bot As Integer = 712
    Friend Const kLayer_mr_top As Integer = 713
    Friend Const kLayer_mr_bot As Integer = 714
    Friend Const kLayer_Ei_top As Integer = 715
    Friend Const kLayer_Ei_bot As Integer = 716
    Friend Const kLayer_Eir_top As Integer = 742
    Friend Const kLayer_Eir_bot As Integer = 743
    Friend Const kLayer_Ec_top As Integer = 717
    Friend Const kLayer_Ec_bot As Integer = 718
    Friend Const kLayer_Er_top As Integer = 719
    Friend Const kLayer_Er_bot As Integer = 720
    Friend Const kLayer_Index_Cc_top As Integer = 723
    Friend Const kLayer_Index_Cc_bot As Integer = 724
    Friend Const kLayer_Index_Ccr_top As Integer = 725
    Friend Const kLayer_Index_Ccr_bot As Integer = 726

    'Additional Soil Profile Variables
    Friend Const kPile_Type As Integer = 771
    Friend Const kPile_Installation As Integer = 772
    Friend Const kEslami_Influence As Integer = 773
    Friend Const kEslami_Ct As Integer = 774
    Friend Const kSchmertmann_Ct As Integer = 775
    Friend Const kDutch_Nk As Integer = 776
    Friend Const kDutch_Adhesion As Integer = 777
    Friend Const kSPT_Energy_Ce As Integer = 778

    'Pile Group Variables
    Friend Const kPile_Name As Integer = 801
    Friend Const kPile_Description As Integer = 802
    Friend Const kPile_X As Integer = 804
    Friend Const kPile_Y As Integer = 805
    Friend Const kPile_DL As Integer = 807
    Friend Const kPile_LL As Integer = 808
    Friend Const kPile_Transition As Integer = 810
    Friend Const kPile_Density As Integer = 811
    Friend Const kPile_Toe_Diam As Integer = 812
    Friend Const kPile_Shape As Integer = 813
    Friend Const kPile_Profile As Integer = 814
    Friend Const kPile_Emb As Integer = 815
    Friend Const kPile_Diam As Integer = 816
    Friend Const kPile_As As Integer = 817
    Friend Const kPile_Asz As Integer = 818
    Friend Const kPile_At As Integer = 819
    Friend Const kPile_E As Integer = 820
    Friend Const kPile_Taper_Effect As Integer = 821
    Friend Const kPile_Z_Array_Count As Integer = 824
    ''' <summary>
    ''' Each _Z series number is its scalar number plus 10: kPile_Emb 815 gives kPile_Emb_Z 825, and
    ''' kPile_E 820 gives kPile_E_Z 830.
    ''' </summary>
    Friend Const kPile_Emb_Z As Integer = 825
    Friend Const kPile_Diam_Z As Integer = 826
    Friend Const kPile_As_Z As Integer = 827
    Friend Const kPile_Asz_Z As Integer = 828
    Friend Const kPile_At_Z As Integer = 829
    Friend Const kPile_E_Z As Integer = 830

    'Residual Variables
    Friend Const kResidual_Status As Integer = 841
    Friend Const kResidual_Toe As Integer = 843
    Friend Const kResidual_Shaft As Integer = 844
    Friend Const kResidual_Transition As Integer = 846

    ' QW and QS Variables for head down and O_Cell tests
    Friend Const kQW_Name As Integer = 851
    Friend Const kQW_Description As Integer = 852
    Friend Const kQW_Model As Integer = 853
    Friend Const kQW_Mvmt_Ru As Integer = 855
    Friend Const kQW_Ratio_Exp As Integer = 856
    Friend Const kQW_Zhang_a As Integer = 857
    Friend Const kQW_Exp_b As Integer = 858
    Friend Const kQW_Hyp_C1 As Integer = 860
    Friend Const kQW_Hyp_C2 As Integer = 861
    Friend Const kQW_Mvmt_Limit As Integer = 862
    Friend Const kQW_Z_Array_Count As Integer = 865
    Friend Const kQW_Force_Z As Integer = 866
    Friend Const kQW_Mvmt_Z As Integer = 867

    'Pile Group Variables
    Friend Const kPGroup_Name As Integer = 876
    Friend Const kPGroup_Description As Integer = 877
    Friend Const kPGroup_DL As Integer = 880
    Friend Const kPGroup_Depth As Integer = 881
    Friend Const kPGroup_Raft As Integer = 883
    Friend Const kPGroup_Shape As Integer = 884

    'Enumerate Mesh Variables
    Friend Const kSite_X1 As Integer = 901
    Friend Const kSite_Y1 As Integer = 902
    Friend Const kSite_X2 As Integer = 903
    Friend Const kSite_Y2 As Integer = 904
    Friend Const kMesh_X_Step As Integer = 906
    Friend Const kMesh_Y_Step As Integer = 907
    Friend Const kMesh_XY_Array_Count As Integer = 911
    Friend Const kMesh_X As Integer = 912
    Friend Const kMesh_Y As Integer = 913
    Friend Const kMesh_XY_Name As Integer = 914
    Friend Const kMesh_XY_State As Integer = 915
    Friend Const kMesh_Z_Step As Integer = 921
    Friend Const kMesh_Z_Array_Count As Integer = 923
    Friend Const kMesh_Z As Integer = 924
    Friend Const kMesh_Z_Name As Integer = 925

    'Results Variables
    Friend Const kRes_MeshXY As Integer = 950
    Friend Const kRes_MeshZ As Integer = 951
    Friend Const kRes_Pile_Sum_Settl As Integer = 952
    Friend Const kRes_Pile_FS As Integer = 953
    Friend Const kRes_Resistance As Integer = 954
    Friend Const kRes_Stress As Integer = 955
    Friend Const kRes_Pile_Incr_Comp As Integer = 956
    Friend Const kRes_Pile_Sum_Comp As Integer = 957
    Friend Const kRes_Soil_Incr_Settl As Integer = 958
    Friend Const kRes_Soil_Sum_Settl As Integer = 959
    Friend Const kRes_Small_Settl As Integer = 960
    Friend Const kRes_Pile As Integer = 961
    Friend Const kRes_Group_Pile As Integer = 962
    Friend Const kRes_Pile_Period As Integer = 963
    Friend Const kRes_Pile_O_Cell As Integer = 964
    Friend Const kRes_Pile_Profile As Integer = 965
    Friend Const kRes_Pile_Period_Method As Integer = 966
    Friend Const kRes_Pile_Residual As Integer = 967


    Friend Const kCalc_Boussinesq As Integer = 1
    Friend Const kCalc_Westergaard As Integer = 2
    Friend Const kCalc_2To1 As Integer = 3
    ''' <summary>
    ''' This value lies outside the 0 to 3 range of Method_Info, so it cannot be used to look up a
    ''' method name there.
    ''' </summary>
    Friend Const kCalc_All_Methods As Integer = 123


    ' Results from the frmStress method are derived earlier
    Friend Const kCalc_Layer_Stress As Integer = 100
    Friend Const kCalc_Soil_Stress As Integer = 101
    Friend Const kCalc_Pore_Stress As Integer = 102
    Friend Const kCalc_Load_Stress As Integer = 103
    Friend Const kCalc_Excv_Stress As Integer = 104
    Friend Const kCalc_Pile_Group_Stress As Integer = 105
    Friend Const kCalc_Total_Stress As Integer = 200
    Friend Const kCalc_Pore_Pressure As Integer = 201
    Friend Const kCalc_Effective_Stress_Capacity As Integer = 202
    Friend Const kCalc_Effective_Stress_Settlement As Integer = 203

    ''' <summary>
    ''' Apart from kCalc_Ast, these names repeat the pile geometry series kPile_Diam_Z to kPile_E_Z,
    ''' but their numbers (210 to 215) are calculation codes, not variable numbers.
    ''' </summary>
    Friend Const kCalc_Diam As Integer = 210
    Friend Const kCalc_As As Integer = 211
    Friend Const kCalc_Asz As Integer = 212
    Friend Const kCalc_Ast As Integer = 213
    Friend Const kCalc_At As Integer = 214
    Friend Const kCalc_E As Integer = 215

    Friend Const kCalc_Rs_Eff_Stress As Integer = 301
    Friend Const kCalc_Unit_qn As Integer = 302
    Friend Const kCalc_Unit_rs As Integer = 303
    Friend Const kCalc_Unit_tn As Integer = 304
    Friend Const kCalc_Sum_Qn As Integer = 305
    Friend Const kCalc_QdQn As Integer = 306
    Friend Const kCalc_Sum_Rs As Integer = 307
    Friend Const kCalc_RuRs As Integer = 308
    Friend Const kCalc_Total_Avg_rs As Integer = 309
    Friend Const kCalc_Eqv_Beta As Integer = 310
    Friend Const kCalc_Residual As Integer = 311
    Friend Const kCalc_False_RuRs As Integer = 312

    Friend Const kCalc_Rs As Integer = 313
    Friend Const kCalc_Rt As Integer = 314
    Friend Const kCalc_Ru As Integer = 315
    Friend Const kCalc_FS1 As Integer = 316
    Friend Const kCalc_DL As Integer = 317
    Friend Const kCalc_TL As Integer = 318
    Friend Const kCalc_FS2 As Integer = 319
    Friend Const kCalc_Soil_Incr_Settl As Integer = 320
    Friend Const kCalc_Soil_Sum_Settl As Integer = 321
    Friend Const kCalc_Pile_Incr_Comp As Integer = 322
    Friend Const kCalc_Pile_Sum_Comp As Integer = 323
    Friend Const kCalc_Pile_Sum_Settl As Integer = 324

    ''' <summary>
    ''' Each test block opens with a _Row code (330, 340). Its load and movement codes follow in
    ''' order, so the O-cell block is the upward values 341 to 345, then the downward values 346 to
    ''' 350.
    ''' </summary>
    Friend Const kCalc_Head_Down_Row As Integer = 330
    Friend Const kCalc_Head_Down_Total_Load As Integer = 331
    Friend Const kCalc_Head_Down_Shaft_Load As Integer = 332
    Friend Const kCalc_Head_Down_Head_Mvmt As Integer = 333
    Friend Const kCalc_Head_Down_Toe_Load As Integer = 334
    Friend Const kCalc_Head_Down_Toe_Mvmt As Integer = 335
    Friend Const kCalc_Head_Down_Pile_Comp As Integer = 336

    Friend Const kCalc_O_Cell_Row As Integer = 340
    Friend Const kCalc_O_Cell_Up_Load As Integer = 341
    Friend Const kCalc_O_Cell_Up_Mvmt As Integer = 342
    Friend Const kCalc_O_Cell_Up_Buoyant As Integer = 343
    Friend Const kCalc_O_Cell_Up_Shaft_Comp As Integer = 344
    Friend Const kCalc_O_Cell_Up_Head_Mvmt As Integer = 345
    Friend Const kCalc_O_Cell_Dn_Load As Integer = 346
    Friend Const kCalc_O_Cell_Dn_Mvmt As Integer = 347
    Friend Const kCalc_O_Cell_Dn_Shaft_Comp As Integer = 348
    Friend Const kCalc_O_Cell_Dn_Toe_Mvmt As Integer = 349
    Friend Const kCalc_O_Cell_Dn_Rt As Integer = 350

    'Layer_Label, Load_Label, and Pile_Label are determined from PileList
    '###########################################################################

    'Enumerate Program Constants
    Friend Const kMaxLayers As Integer = 25
    Friend Const kMaxFunctions As Integer = 25

    ''' <summary>
    ''' The two values name opposite directions of unit conversion. A caller passes one of them, and
    ''' 0 matches neither.
    ''' </summary>
    Friend Const kConvert_To_Base As Integer = 1
    Friend Const kConvert_To_User As Integer = 2

    Friend Const kRef_Stress As Integer = 100
    ''' <summary>
    ''' kTime_Initial and kTime_Final are plain Integer constants. kTime_Final, 3650001, is well
    ''' inside the Integer range.
    ''' </summary>
    Friend Const kTime_Initial As Integer = 0
    Friend Const kTime_Final As Integer = 3650001
    ''' <summary>
    ''' This is the time factor for 90 % consolidation in one-dimensional consolidation theory.
    ''' </summary>
    Friend Const kTv90_Factor As Double = 0.848
    ''' <summary>
    ''' A factor of 1000 turns a plan value into whole thousandths, so 12.345 becomes 12345. If the
    ''' result is held in an Integer, such as Coord_X or the strDrwgInfo fields, the largest value
    ''' that fits is about 2,147,483 before scaling; anything larger overflows.
    ''' </summary>
    Friend Const kFact_XY As Integer = 1000   'convert to mm
    ''' <summary>
    ''' With a factor of 100000, 1.23456 becomes 123456. Held in an Integer such as Coord_Z or
    ''' Pile_Z, the largest value that fits is about 21,474 before scaling.
    ''' </summary>
    Friend Const kFact_Z As Integer = 100000
    ''' <summary>
    ''' The separator is a comma followed by a space. Text split on a bare comma instead keeps a
    ''' leading space in every part after the first.
    ''' </summary>
    Friend Const kVBc As String = ", "
    ''' <summary>
    ''' Pile_Design_Method takes one of the values 1 to 8. Both kStatic to kONeill below and the
    ''' xlPile_Resistance constants at the end use those same eight values, and until it is assigned
    ''' it is 0, which matches none of them.
    ''' </summary>
    Friend Pile_Design_Method As Integer

    Friend Const kStatic As Integer = 1
    Friend Const kEslami As Integer = 2
    Friend Const kSchmertmann As Integer = 3
    Friend Const kDutch As Integer = 4
    Friend Const kLCPC As Integer = 5
    Friend Const kMeyerhof As Integer = 6
    Friend Const kDecourt As Integer = 7
    Friend Const kONeill As Integer = 8

    'Declare Global Variables
    Friend Structure strDesignUnits
        ''' <summary>
        ''' Design_Units is the only field of this type. Because it is a structure, assigning it to
        ''' another variable copies both the ID and the Name.
        ''' </summary>
        Dim ID As Integer
        Dim Name As String
    End Structure

    ''' <summary>
    ''' Structures are value types, so copying an element of ToolButtonInfo into a local and
    ''' changing the local leaves the array unchanged. The change has to be written back through the
    ''' array index.
    ''' </summary>
    Friend Structure StrToolButtonInfo
        Dim Count As Integer
        Dim ID As Integer
        Dim Rank As Integer
        Dim ToolbarID As Integer
        Dim Style As Integer
        Dim Text As String
        Dim Name As String
        Dim ImageID As Integer
        Dim Mode As String
        Dim ToolTipText As String
        Dim Enabled As Boolean
        Dim Checked As Boolean
        Dim Visible As Boolean
    End Structure

    ''' <summary>
    ''' TreeInfo holds these entries. Level and GroupID are plain Integers, so no rule between a
    ''' node and its parent is enforced here.
    ''' </summary>
    Friend Structure StrTreeInfo
        Dim Count As Integer
        Dim ID As Integer
        Dim Name As String
        Dim Text As String
        Dim Level As Integer
        Dim GroupID As Integer
        Dim Mode As String
        Dim Expand As Boolean
        Dim Disable As Boolean
        Dim ImageID As Integer
        Dim Edit As Boolean
    End Structure

    ''' <summary>
    ''' Each entry can name up to seven variable numbers. They are separate fields VarID1 to VarID7
    ''' rather than an array, so code must pick them by name, not by loop index.
    ''' </summary>
    Friend Structure strInputInfo    'xSeparate 1
        Dim Count As Integer
        Dim Level As Integer
        Dim ArrayRef As Integer
        Dim VarID1 As Integer
        Dim VarID2 As Integer
        Dim VarID3 As Integer
        Dim VarID4 As Integer
        Dim VarID5 As Integer
        Dim VarID6 As Integer
        Dim VarID7 As Integer
    End Structure

    ''' <summary>
    ''' Row, Col1 and Col2 place an entry in a grid, while VarID, ResultID and UnitID say what fills
    ''' it. Entries live in OutputInfo by window number.
    ''' </summary>
    Friend Structure strOutputInfo
        Dim Count As Integer
        Dim Row As Integer
        Dim Col1 As Integer
        Dim Col2 As Integer
        Dim VarID As Integer
        Dim ResultID As Integer
        Dim UnitID As Integer
        Dim Text As String
        Dim Style As Integer
    End Structure

    ''' <summary>
    ''' DefValue is a String whatever VarType holds, so a numeric default has to be converted before
    ''' arithmetic. VarType carries one of the kType codes.
    ''' </summary>
    Friend Structure strVariablesInfo
        'Account Variables
        Dim VarID As Integer
        Dim LabelID As Integer
        Dim Rank As Integer
        Dim Name As String
        Dim Definition As String  'Database Table definition
        Dim Description As String
        Dim Mode As String
        Dim VarType As Integer     'Database type
        Dim DefValue As String
        Dim UnitID As Integer
        Dim ListID As Integer
        Dim Editable As Boolean
        Dim Style As Integer
        Dim Visible As Boolean
    End Structure

    ''' <summary>
    ''' Each unit row carries a base unit with its allowed range BaseMin to BaseMax and precisions
    ''' for base, SI and US display. US units have separate soft and hard conversion factors, where
    ''' SI has a single factor.
    ''' </summary>
    Friend Structure strUnitsInfo
        Dim Count As Integer
        Dim UnitID As Integer
        Dim Description As String
        Dim BaseUnit As String
        Dim BaseMin As Double
        Dim BaseMax As Double
        Dim BasePrecision As Integer
        Dim Rounding As Integer
        Dim SIUnit As String
        Dim SIPrecision As Integer
        Dim SIConversion As Double
        Dim USUnit As String
        Dim USPrecision As Integer
        Dim USSoftConversion As Double
        Dim USHardConversion As Double
    End Structure

    Friend Structure strListInfo
        Dim ID As Integer
        Dim List As String
        Dim Count As Integer
    End Structure

    ''' <summary>
    ''' Both LayerInfo and LayerLabel are arrays of this structure. Converted_Beta and Converted_rt
    ''' sit beside the layer's depths, so one entry describes a layer and its derived values
    ''' together.
    ''' </summary>
    Friend Structure strLayerInfo
        Dim Count As Integer
        Dim GroupID As Integer
        Dim Name As String
        Dim Text As String
        Dim Thickness As Double
        Dim Depth_Top As Double
        Dim Depth_Bot As Double
        Dim Settl_Info As String
        Dim Resistance_Info As String
        Dim tzGroup As Integer
        Dim qzGroup As Integer
        Dim Converted_Beta As Double
        Dim Converted_rt As Double
    End Structure

    Friend Structure strGroupList
        Dim Count As Integer
        Dim Text As String
        Dim GroupID As Integer
        Dim CalcID As Integer
        Dim Period As Integer
        Dim nLayer As Integer
    End Structure

    ''' <summary>
    ''' CalculationInfo and ResultsInfo both use this shape. Each entry keys one Double Value by
    ''' CalcID, GroupID, XYID, MeshZ, MeshT and MethodID.
    ''' </summary>
    Friend Structure strCalculationInfo
        Dim CalcID As Integer
        Dim GroupID As Integer
        Dim XYID As Integer
        Dim MeshZ As Integer
        Dim MeshT As Integer
        Dim MethodID As Integer
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' PileList entries hold a pile's GroupID together with an XYID and a DepthID, and Embedment as
    ''' a Double.
    ''' </summary>
    Friend Structure strPileList
        Dim Count As Integer
        Dim GroupID As Integer
        Dim Text As String
        Dim XYID As Integer
        Dim DepthID As Integer
        Dim Embedment As Double
    End Structure

    ''' <summary>
    ''' Every field is a Double, so an array element created by ReDim starts with all values 0 until
    ''' the computation fills it.
    ''' </summary>
    Friend Structure strRsResults
        Dim Depth As Double
        Dim EffStress As Double
        Dim Beta As Double
        Dim Cohesion As Double
        Dim Nt As Double
        Dim rt As Double
        Dim qc As Double
        Dim U2 As Double
        Dim fs As Double
        Dim qt As Double
        Dim qE As Double
        Dim Cs As Double
        Dim Kf As Double
        Dim Nk As Double
        Dim Adhesion As Double
        Dim Ct As Double
        Dim Klcpc As Double
        Dim Clcpc As Double
        Dim SPT_Nindex As Double
        Dim SPT_Ce As Double
        Dim Meyerhof_n As Double
        Dim Meyerhof_m As Double
        Dim Decourt_Alpha As Double
        Dim Decourt_Toe_K As Double
        Dim ONeill_Beta As Double
        Dim ONeill_ft As Double
        Dim rs As Double
        Dim Ass As Double
        Dim rs_Ass As Double
        Dim rst As Double
        Dim Asst As Double
        Dim rst_Asst As Double
        Dim Total_Rs As Double
    End Structure

    ''' <summary>
    ''' This structure shares many field names with strRsResults, such as Depth, EffStress, qc and
    ''' rt, but it is a separate type, so an entry of one cannot be assigned to the other as a
    ''' whole.
    ''' </summary>
    Friend Structure strRtResults
        Dim Depth As Double
        Dim EffStress As Double
        Dim Nt As Double
        Dim qc As Double
        Dim U2 As Double
        Dim qt As Double
        Dim qE As Double
        Dim qEg As Double
        Dim qca As Double
        Dim qcaa As Double
        Dim Ct As Double
        Dim Nk As Double
        Dim Clcpc As Double
        Dim SPT_Nindex As Double
        Dim SPT_Ce As Double
        Dim Meyerhof_m As Double
        Dim Decourt_Toe_K As Double
        Dim ONeill_ft As Double
        Dim rt As Double
        Dim At As Double
        Dim Total_Rt As Double
    End Structure

    Friend Structure strInfo
        Dim Count As Integer
        Dim GroupID As Integer
        Dim Text As String
    End Structure

    ''' <summary>
    ''' The fields match StrToolButtonInfo except that Level and shortcut data replace ToolbarID.
    ''' The two structures are separate types all the same.
    ''' </summary>
    Friend Structure strMenuInfo
        Dim Count As Integer
        Dim ID As Integer
        Dim Rank As Integer
        Dim Level As Integer
        Dim Style As Integer
        Dim Text As String
        Dim Name As String
        Dim ImageID As Integer
        Dim Mode As String
        Dim ToolTipText As String
        Dim Enabled As Boolean
        Dim Checked As Boolean
        Dim ShortCutCode As Integer
        Dim ShortCutText As String
        Dim Visible As Boolean
    End Structure

    ''' <summary>
    ''' Progress is an array of these, so each entry carries its own Minimum, Maximum, Count and
    ''' Cancel flag.
    ''' </summary>
    Friend Structure strProgressInfo
        Dim Process As String
        Dim Minimum As Integer
        Dim Maximum As Integer
        Dim Count As Integer
        Dim Cancel As Boolean
    End Structure

    Friend Structure strPrintInfo
        Dim Form As String
        Dim Topic As String
        Dim Export_Text As String
        Dim Export_Image As String
    End Structure

    ''' <summary>
    ''' All fields are Integers, so plan values must already be scaled to whole numbers before they
    ''' are stored here.
    ''' </summary>
    Friend Structure strDrwgInfo
        Dim nXY As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim W As Integer
        Dim L As Integer
        Dim Xtop As Integer
        Dim Ytop As Integer
        Dim R As Integer
    End Structure

    ''' <summary>
    ''' Only Qo is a Double. The geometry fields are Integers like those of strDrwgInfo.
    ''' </summary>
    Friend Structure strIntgInfo
        Dim nInt As Integer
        Dim nXY As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim W As Integer
        Dim L As Integer
        Dim R As Integer
        Dim Qo As Double
    End Structure

    'Define Global Variables
    Friend Application_Release_Date As Long = 0
    Friend Application_Mode As String = ""
    ''' <summary>
    ''' The blank-project file name uses the .Data extension, as the DB_File_Name entries do, while
    ''' Temp_Data_File uses .tmp.
    ''' </summary>
    Friend New_Data_File As String = "New Data.Data"
    Friend Temp_Data_File As String = "Temp Data.tmp"

    Friend Copy_Data_Sound As String = "Copy.wav"
    Friend Paste_Data_Sound As String = "Paste.wav"


    ''' <summary>
    ''' All five paths start as empty strings and must be filled before files are opened through
    ''' them.
    ''' </summary>
    Friend Application_Data_Path As String = ""
    Friend New_Data_Path As String = ""
    Friend User_Defaults_Path As String = ""
    Friend User_Data_Path As String = ""
    Friend User_Results_Path As String = ""

    ''' <summary>
    ''' These start empty, and Decimal_Separator is a String, so it can hold a separator of any
    ''' length.
    ''' </summary>
    Friend User_Culture As String = ""
    Friend Numerical_Format As String = ""
    Friend Decimal_Separator As String = ""

    'Define Database Variables
    Friend DB_App_Name As String = "UniPile 5.0"
    ''' <summary>
    ''' DB_Name, DB_File_Name, DB_Reset_File, DB_Max_Version and DB_Min_Version are parallel arrays.
    ''' The same index in each describes the same store, from 0 (Application Data) to 3 (User
    ''' Results), so adding, removing or reordering a store means changing all five together.
    ''' </summary>
    Friend DB_Name() As String = {"Application Data", "User Defaults", "User Data", "User Results"}
    Friend DB_File_Name() As String = {"Application.Data", "User Defaults.Data", "User Data.Data", "User Results.Data"}
    ''' <summary>
    ''' Only index 3, User Results, is flagged True.
    ''' </summary>
    Friend DB_Reset_File() As Boolean = {False, False, False, True}
    ''' <summary>
    ''' Maximum and minimum are equal for every store, so a range between them admits exactly one
    ''' version number.
    ''' </summary>
    Friend DB_Max_Version() As Integer = {8, 1, 1, 1}
    Friend DB_Min_Version() As Integer = {8, 1, 1, 1}

    ''' <summary>
    ''' This stays Nothing until assigned, so no culture settings can be read from it before then.
    ''' </summary>
    Friend CurrentCulture As System.Globalization.CultureInfo


    ''' <summary>
    ''' Analysis_Marker is a Double, not a Boolean like its neighbours, and it has no initializer,
    ''' so it starts at 0.
    ''' </summary>
    Friend Save_Marker As Boolean = False
    Friend Analysis_Marker As Double
    Friend Result_Marker As Boolean = False
    Friend Site_Plan_Marker As Boolean = False
    Friend Importing_Marker As Boolean = False

    'Define Array Variables
    Friend All_Forms As New ArrayList
    ''' <summary>
    ''' Design_Units is a structure, not an array, so its fields can be read at once. Name starts as
    ''' Nothing and ID as 0.
    ''' </summary>
    Friend Design_Units As strDesignUnits
    ''' <summary>
    ''' Arrays declared with empty parentheses start as Nothing, so UBound or For Each on them
    ''' throws until they are given a size with ReDim.
    ''' </summary>
    Friend ToolButtonInfo() As StrToolButtonInfo
    Friend MenuInfo() As strMenuInfo
    Friend TreeInfo() As StrTreeInfo
    ''' <summary>
    ''' The bounds are upper indexes: 0 to 31 by 0 to 75, which is 32 by 76 entries.
    ''' </summary>
    Friend InputInfo(31, 75) As strInputInfo
    ''' <summary>
    ''' The bounds run 0 to 43 by 0 to 75; 43 is also the highest window number above,
    ''' kfrmToe_Resistance. ReDim Preserve can change only the last dimension of a two-dimensional
    ''' array, so growing the first one discards the contents.
    ''' </summary>
    Friend OutputInfo(43, 75) As strOutputInfo
    Friend VariableInfo() As strVariablesInfo
    ''' <summary>
    ''' The bound is an upper index, not a count, so there are 2001 entries from 0 to 2000. Every
    ''' variable number declared in this module is below 1000.
    ''' </summary>
    Friend RevVarID(2000) As Integer
    Friend UnitsInfo() As strUnitsInfo
    Friend ListInfo() As strListInfo
    Friend LayerInfo() As strLayerInfo
    Friend FunctionInfo() As strInfo
    ''' <summary>
    ''' PrintInfo is a single structure, not an array, so it exists from the start. Its four Strings
    ''' are Nothing until they are set.
    ''' </summary>
    Friend PrintInfo As strPrintInfo
    Friend RsResults() As strRsResults
    Friend RtResults() As strRtResults
    Friend Progress() As strProgressInfo
    Friend LayerLabel() As strLayerInfo
    Friend CalculationInfo() As strCalculationInfo
    Friend ResultsInfo() As strCalculationInfo

    ''' <summary>
    ''' Entry 0 is blank so that kCalc_Boussinesq (1), kCalc_Westergaard (2) and kCalc_2To1 (3)
    ''' index their own names directly.
    ''' </summary>
    Friend Method_Info() As String = {"", "Boussinesq", "Westergaard", "2:1 Distribution"}
    ''' <summary>
    ''' Method_Analysis starts at 0, which selects the blank Method_Info entry if it is used as an
    ''' index before being assigned.
    ''' </summary>
    Friend Method_Analysis As Integer
    ''' <summary>
    ''' The flag starts False and nothing in this module sets it.
    ''' </summary>
    Friend Initializing_Output As Boolean = False

    ''' <summary>
    ''' The four coordinate arrays are separate and declared without size. Their lengths are kept in
    ''' step only by the code that ReDims them.
    ''' </summary>
    Friend Coord_X() As Integer, Coord_Y() As Integer, Coord_Z() As Integer, Coord_T() As Integer
    Friend GroupList() As strGroupList
    ''' <summary>
    ''' Pile_Embedment is a Double, while Pile_Z holds Integers. A depth copied between them passes
    ''' through the kFact_Z scaling rather than being stored as it is.
    ''' </summary>
    Friend PileID As Integer, Pile_Embedment As Double, Pile_Z() As Integer
    Friend PileList() As strPileList
    ''' <summary>
    ''' Results and IntgInfo start sized 0 to 1 in each dimension, four entries each. Unlike the
    ''' empty-bracket arrays above, they can be measured before their first ReDim.
    ''' </summary>
    Friend Results(,) As String = New String(1, 1) {}
    Friend IntgInfo(,) As strIntgInfo = New strIntgInfo(1, 1) {}
    ''' <summary>
    ''' Two entries, indexes 0 and 1.
    ''' </summary>
    Friend DrwgInfo(1) As strDrwgInfo
    ''' <summary>
    ''' An ArrayList holds Object items, so entries read back need a cast, and any value type added
    ''' is boxed.
    ''' </summary>
    Friend Cone_Data As New ArrayList
    ''' <summary>Pile_Design_Method values (a3_Initialize_Computation sets them from variable 133).</summary>
    Friend Const xlPile_Resistance1_Beta As Integer = 1
    Friend Const xlPile_Resistance2_Eslami As Integer = 2
    Friend Const xlPile_Resistance3_Schmertmann As Integer = 3
    Friend Const xlPile_Resistance4_Dutch As Integer = 4
    Friend Const xlPile_Resistance5_LCPC As Integer = 5
    Friend Const xlPile_Resistance6_Meyerhof As Integer = 6
    Friend Const xlPile_Resistance7_D As Integer = 7
    Friend Const xlPile_Resistance8_ONeill As Integer = 8
End Module
