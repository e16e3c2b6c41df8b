''' <summary>
''' Variable, group and result IDs under the names clsPile_Resistance uses. Each value is the ID
''' the rest of the code reads for the same quantity (the k* constants of xDeclare).
''' </summary>
Module xVariables

    ''' <summary>VarIDs passed to cVariables.Get_Base_Variable / Get_Validated_Variable.</summary>
    Friend Enum GeotechVariablesEn
        'Layer (group of a frmLayer node)
        iPlD_Thickness = kLayer_Thickness
        iPlD_Top = kLayer_Depth_top
        iPlD_Bot = kLayer_Depth_bot
        iPl_Method_InterpBotCombo = kLayer_Display
        iPl_Beta_Top = kLayer_Beta_top
        iPl_Beta_Bot = kLayer_Beta_bot
        iPl_Grainsize_Top = kLayer_Cohesion_top
        iPl_Grainsize_Bot = kLayer_Cohesion_bot
        iPlS_Rsc_Method = kLayer_Toe_Method
        iPl_Nt_Top = kLayer_Nt_top
        iPl_Nt_Bot = kLayer_Nt_bot
        iPl_rt_Top = kLayer_rt_top
        iPl_rt_Bot = kLayer_rt_bot
        'Cone data (group 191)
        iU1_z = kCone_Z_Array_Count
        iU21q_Apha3 = kCone_a
        'Settings (group 110)
        iCPTq_elambda = kSoil_Classification
        iCPTq_U2_Method = kCone_Pore_Pressure
        iCPT_u2 = kAnalysis_Period
        iU21q_UnitWt = kWater_Density
        iU21q_UnitWt_C = kGravity
        'Pore pressure (groups 131, 132)
        iUOP_Method = kPore_Type
        iUOP_Depth = kPore_GWT
        iUOP_nPts = kPore_Array_Count
        iUOP_Z = kPore_Depth
        iUOP_U = kPore_Height
        'Pile (group of a frmPile node)
        iPlS_Kf_cone_type = kPile_Type
        iPlS_Rt_Cone = kPile_Installation
        iPlS_Rs_Cone = kEslami_Influence
        iPlS_Ct = kEslami_Ct
        iPlS_Ct_Schmertmann = kSchmertmann_Ct
        iPlS_Nk = kDutch_Nk
        iPlS_Adhesion = kDutch_Adhesion
        iPlS_Ce = kSPT_Energy_Ce
        iPlG_Diam = kPile_Toe_Diam
        iPlS_XsecShape = kPile_Shape
        iPlS_ProfileMethod = kPile_Profile
        iPlG_Method = kPile_Profile
        iPlG_Embedment = kPile_Emb
        iPlG_u_Diam = kPile_Diam
        iPlG_u_As = kPile_As
        iPlG_u_Asx = kPile_Asz
        iPlG_u_At = kPile_At
        iPlG_u_E = kPile_E
        iPlG_nExclude_Holes = kPile_Taper_Effect
        iPlG_nPat_Ax = kPile_Z_Array_Count
        iPlG_u_Zc = kPile_Emb_Z
        iPlG_u_Diam_Ax = kPile_Diam_Z
        iPlG_u_As_Ax = kPile_As_Z
        iPlG_u_Asx_Ax = kPile_Asz_Z
        iPlG_u_At_Ax = kPile_At_Z
        iPlG_u_E_Ax = kPile_E_Z
    End Enum

    ''' <summary>
    ''' tResults CalcIDs of the pile profile, the columns 2 to 7 that
    ''' cUser_Results.Get_Results_Pile_Profile reads.
    ''' </summary>
    Friend Enum ConesEn
        Calc_Pile_Diameter = 210
        Calc_Pile_As = 211
        Calc_Pile_Asx = 212
        Calc_Pile_Ast = 213
        Calc_Pile_At = 214
        Calc_Pile_E = 215
    End Enum

    ''' <summary>GroupIDs.</summary>
    Friend Enum DataBlockEn
        iCPT = kGroup_Settings
        iUniBatchStab = kGroup_Cone
    End Enum

    ''' <summary>Layer VarIDs.</summary>
    Friend Enum LayerInfoEn
        sSoilName = kLayer_Type
    End Enum

End Module
