''' <summary>
''' Computes the axial shaft and toe resistance of one pile and its axial strain, either from layer
''' coefficients (the beta design method) or from cone or SPT soundings (every other design method).
''' Initialize_SPT_CPT_CPTu_Data loads the sounding data and sizes the result tables.
''' Calc_Pile_Geometry_iz sets geometry at mesh nodes and stores the profile and shape that
''' Calc_Pile_Geometry_CPT reuses at sounding depths cut off at the embedment. The matching
''' Calc_Pile_Resistance_k sub fills CPT_Rsh, CPT_Rsv and CPT_Rt. Calc_Pile_Resistance_iz, called
''' per node from iz = 1, maps those onto the mesh and caches layer coefficients by layer id.
''' </summary>
Public Class clsPile_Resistance

  'Modify: 05 December 2014

  '-----------------------------------------------------
  ' Module Level Variables
  '-----------------------------------------------------
  'Pile specifications: z coordinate values
  Dim Last_LayerID As Integer
  ''' <summary>
  ''' True only when the layer's bottom-method combo holds the exact interpolation text; otherwise
  ''' every coefficient keeps its top value through the whole layer.
  ''' </summary>
  Dim Interpolate As Boolean = False

  ''' <summary>
  ''' Origin for interpolation: Calc_Pile_Resistance_iz measures the distance below this depth
  ''' before applying any Slope_ field.
  ''' </summary>
  Dim Top_Depth As Double
  Dim Bot_Depth As Double
  ''' <summary>
  ''' Divisor of every Slope_ field, so each slope is a change per unit depth across the layer.
  ''' </summary>
  Dim Thickness As Double

  Dim Top_Beta As Double
  Dim Bot_Beta As Double
  ''' <summary>
  ''' Change of beta per unit depth, zero when interpolation is off.
  ''' </summary>
  Dim Slope_Beta As Double

  ''' <summary>
  ''' Filled from the layer's grain-size entries and used as the additive term cu of unit skin
  ''' friction in the beta branch.
  ''' </summary>
  Dim Top_Cohesion As Double
  Dim Bot_Cohesion As Double
  Dim Slope_Cohesion As Double

  ''' <summary>
  ''' Nt and rt are mutually exclusive within a layer: Get_Pile_Layers_Parameters loads one of them
  ''' and zeroes the other.
  ''' </summary>
  Dim Top_Nt As Double
  Dim Bot_Nt As Double
  Dim Slope_Nt As Double

  ''' <summary>
  ''' Additive term of the unit toe resistance Nt * effective stress + rt used for step and toe
  ''' areas.
  ''' </summary>
  Dim Top_rt As Double
  Dim Bot_rt As Double
  Dim Slope_rt As Double

  Dim Top_Su As Double
  Dim Bot_Su As Double
  Dim Slope_Su As Double
  Dim Shaft_Su_Fact As Double
  Dim Toe_Su_Fact As Double

  'From pile geometry profile
  Dim nPileZ As Integer
  ''' <summary>
  ''' Set by Calc_Pile_Geometry_iz and reused by Calc_Pile_Geometry_CPT; values other than "Uniform"
  ''' or "User defined" leave every geometry array at zero.
  ''' </summary>
  Dim PileProfile As String
  ''' <summary>
  ''' "User defined" means areas are taken directly from input; any other shape derives areas from a
  ''' diameter through Calc_Pile_Shape_Areas.
  ''' </summary>
  Dim PileShape As String
  ''' <summary>
  ''' Per mesh node, indices 1..nPileZ; index 0 stays zero and is read as the node above the first
  ''' when step areas are derived.
  ''' </summary>
  Dim PileDiam() As Double
  ''' <summary>
  ''' Side area per node; Calc_Pile_Resistance_iz multiplies unit friction by it and divides
  ''' cumulative friction by it.
  ''' </summary>
  Dim PileAs() As Double
  ''' <summary>
  ''' Area used both for step areas (its drop between nodes) and for axial stiffness in
  ''' Calc_Pile_Compression.
  ''' </summary>
  Dim PileAsx() As Double
  ''' <summary>
  ''' Positive drop of PileAsx from the node above, or zero when holes are excluded or the section
  ''' grows.
  ''' </summary>
  Dim PileAst() As Double
  ''' <summary>
  ''' Toe bearing area; every node except nPileZ is zeroed, so only the bottom node carries it.
  ''' </summary>
  Dim PileAt() As Double
  ''' <summary>
  ''' Modulus per node, multiplied by 1000 and PileAsx to give axial stiffness.
  ''' </summary>
  Dim PileE() As Double

  'Pile geometry interpolated at CPT points
  Dim PileDepth_CPT() As Double
  ''' <summary>
  ''' Geometry at the sounding depths in PileDepth_CPT, indices 1..i1 as returned by
  ''' Calc_Pile_Geometry_CPT.
  ''' </summary>
  Dim PileDiam_CPT() As Double
  Dim PileAs_CPT() As Double
  Dim PileAsx_CPT() As Double
  ''' <summary>
  ''' Sum of positive profile area drops whose segment contains the sounding depth.
  ''' </summary>
  Dim PileAst_CPT() As Double
  ''' <summary>
  ''' Toe area is kept only at the last point i1, the one cut to the embedment.
  ''' </summary>
  Dim PileAt_CPT() As Double
  Dim PileE_CPT() As Double

  'Pile effective geometry
  Dim Toe_Diam As Double

  'From cone penetration data
  Dim Cone_Ratio_Correction As Double

  ''' <summary>
  ''' Chooses how Cs is found: derived from qt and qE for "As per Eslami-Fellenius", read from
  ''' layers for "As defined in soil layers".
  ''' </summary>
  Dim Classification_Method As String = ""
  ''' <summary>
  ''' Investigation zone above and below the toe in depth units, set per method in
  ''' Initialize_SPT_CPT_CPTu_Data from the toe diameter.
  ''' </summary>
  Dim Zone_Above As Double
  Dim Zone_Below As Double

  ''' <summary>
  ''' Number of sounding points used, from the surface down to the first point at or below the
  ''' embedment plus Zone_Below.
  ''' </summary>
  Dim nCPT As Integer
  ''' <summary>
  ''' Sounding depths 1..nCPTMax; index 0 stays zero and acts as the surface point whenever code
  ''' interpolates between i-1 and i.
  ''' </summary>
  Dim CPT_Depth() As Double
  'CPT\CPT-u classification
  Dim CPT_LayerInfo() As Integer
  Dim CPT_Soil_Type() As Integer
  Dim CPT_Soil_Class() As Integer
  Dim CPT_Class() As String

  ''' <summary>
  ''' Cone readings and derived values sized 0..nCPT; index 0 is zero and serves as the surface
  ''' value in interpolation.
  ''' </summary>
  Dim CPT_qc() As Double
  Dim CPT_fs() As Double
  Dim CPT_U2() As Double
  ''' <summary>
  ''' Filled only when Classification_Method is the cone-derived one; otherwise left at zero.
  ''' </summary>
  Dim CPT_qt() As Double
  Dim CPT_qE() As Double
  ''' <summary>
  ''' Classification ratio per point, compared against thresholds such as 0.02 in
  ''' Calc_Pile_Resistance_kDutch.
  ''' </summary>
  Dim CPT_Cs() As Double
  Dim CPT_Kf() As Double

  'SPT data
  Dim SPT_Stress() As Double
  ''' <summary>
  ''' SPT blow counts per sounding point, filled only for the three SPT-based methods.
  ''' </summary>
  Dim SPT_Nx() As Double

  'Pile resistance from CPT,CPTu
  Dim CPT_Rsh() As Double
  ''' <summary>
  ''' Cumulative resistance of step (section drop) areas down to each point, summed like CPT_Rsh.
  ''' </summary>
  Dim CPT_Rsv() As Double
  ''' <summary>
  ''' Single slot holding the whole toe resistance computed by the active method.
  ''' </summary>
  Dim CPT_Rt() As Double

  'Pile resistance
  Dim Pile_Rsh() As Double
  ''' <summary>
  ''' Cumulative step resistance mapped to mesh nodes; Calc_Pile_Resistance_iz uses the difference
  ''' between consecutive nodes.
  ''' </summary>
  Dim Pile_Rsv() As Double
  ''' <summary>
  ''' Toe resistance copied from CPT_Rt(1) and returned unchanged at every node.
  ''' </summary>
  Dim Pile_Rt() As Double

  '-----------------------------------------------------
  'Initialization
  '-----------------------------------------------------
  Friend Sub Initialize_Layer_Parameters()
    ' Sets the cache key to -1 so the next Calc_Pile_Resistance_iz call rereads layer parameters
    ' for any LayerID other than -1.
    Last_LayerID = -1
  End Sub

  ''' <summary>
  ''' Reads one layer's depths and coefficients into the module fields used by
  ''' Calc_Pile_Resistance_iz. Non-beta methods get zero coefficients, since only the beta branch of
  ''' Calc_Pile_Resistance_iz reads them.
  ''' </summary>
  Private Sub Get_Pile_Layers_Parameters(ByVal GroupID As Integer)
    Interpolate = False
    ' Only this exact combo text turns interpolation on; any other text keeps constant top values.
    Select Case xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_Method_InterpBotCombo, GroupID, 0, 1)
      Case "Interpolate between top and bottom"
        Interpolate = True
    End Select
    Top_Depth = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlD_Top, GroupID, 0, 1))
    Bot_Depth = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlD_Bot, GroupID, 0, 1))
    Thickness = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlD_Thickness, GroupID, 0, 1))

    ' Beta is loaded only for the beta design method; other methods take resistance from
    ' soundings, so zero is stored.
    Select Case xDeclare.Pile_Design_Method
      Case xDeclare.xlPile_Resistance1_Beta
        Top_Beta = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_Beta_Top, GroupID, 0, 1))
        If Interpolate Then
          Bot_Beta = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_Beta_Bot, GroupID, 0, 1))
          ' Example: top 0.3, bottom 0.5 and thickness 4 give 0.05 per unit depth, so a point 2
          ' below the layer top gets 0.3 + 0.05 * 2 = 0.4.
          Slope_Beta = (Bot_Beta - Top_Beta) / Thickness
        Else
          ' Without interpolation the bottom mirrors the top and the slope is zero, giving a
          ' constant value through the layer.
          Bot_Beta = Top_Beta
          Slope_Beta = 0
        End If
      Case Else
        Top_Beta = 0
        Bot_Beta = 0
        Slope_Beta = 0
    End Select

    Select Case xDeclare.Pile_Design_Method
      Case xDeclare.xlPile_Resistance1_Beta
        ' Cohesion comes from the grain-size top entry and, like beta, varies linearly when
        ' interpolation is on.
        Top_Cohesion = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_Grainsize_Top, GroupID, 0, 1))
        If Interpolate Then
          Bot_Cohesion = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_Grainsize_Bot, GroupID, 0, 1))
          Slope_Cohesion = (Bot_Cohesion - Top_Cohesion) / Thickness
        Else
          Bot_Cohesion = Top_Cohesion
          Slope_Cohesion = 0
        End If
      Case Else
        Top_Cohesion = 0
        Bot_Cohesion = 0
        Slope_Cohesion = 0
    End Select

    Select Case xDeclare.Pile_Design_Method
      Case xDeclare.xlPile_Resistance1_Beta
        '-----------------------------------------------------------------
        'Resistance coefficients
        '-----------------------------------------------------------------
        Dim sAns As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Rsc_Method, GroupID, 0, 1)
        ' The exact text "Use resistance coefficient, Nt" loads Nt and zeroes rt; any other text
        ' loads rt and zeroes Nt, so unit toe resistance reduces to one of its two terms.
        Select Case sAns
          Case "Use resistance coefficient, Nt"
            Top_rt = 0
            Bot_rt = 0
            Slope_rt = 0
            Top_Nt = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_Nt_Top, GroupID, 0, 1))
            If Interpolate Then
              Bot_Nt = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_Nt_Bot, GroupID, 0, 1))
              Slope_Nt = (Bot_Nt - Top_Nt) / Thickness
            Else
              Bot_Nt = Top_Nt
              Slope_Nt = 0
            End If
          Case Else
            Top_Nt = 0
            Bot_Nt = 0
            Slope_Nt = 0
            Top_rt = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_rt_Top, GroupID, 0, 1))
            If Interpolate Then
              Bot_rt = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPl_rt_Bot, GroupID, 0, 1))
              Slope_rt = (Bot_rt - Top_rt) / Thickness
            Else
              Bot_rt = Top_rt
              Slope_rt = 0
            End If
        End Select
      Case Else
        Top_rt = 0
        Bot_rt = 0
        Slope_rt = 0
        Top_Nt = 0
        Bot_Nt = 0
        Slope_Nt = 0
    End Select

    ' Set after all fields are loaded, so a later call with the same id skips the reread and uses
    ' these cached values.
    Last_LayerID = GroupID
  End Sub

  ''' <summary>
  ''' Loads sounding depths and readings for the active method, sets the toe zones and sizes
  ''' RsResults and RtResults. Returns True when any depth does not exceed the one before it; the
  ''' data is still loaded in that case.
  ''' </summary>
  Friend Function Initialize_SPT_CPT_CPTu_Data() As Boolean
    'Arrays cells 1..n
    Dim iRet As Boolean = False

    ' Cone data is pulled from the batch only when none is loaded, so repeated calls reuse what is
    ' there.
    If Not xDeclare.cUniCone.Cone_Data_Exist Then
      xDeclare.cUniCone.Get_Cone_Data_From_Batch()
    End If

    'Set up CPT penetration indicies z=1...
    Dim nCPTMax As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iU1_z, 191, 0, 1))
    ReDim CPT_Depth(nCPTMax)
    For i As Integer = 1 To nCPTMax
      CPT_Depth(i) = xDeclare.cUniCone.Cone_Depth_z(i)
      If i > 1 Then
        ' A repeated or decreasing depth sets the return flag but does not stop loading.
        If (CPT_Depth(i) - CPT_Depth(i - 1)) <= 0 Then
          iRet = True
        End If
      End If
    Next

    'Normalized pile diameter
    Toe_Diam = Get_Pile_Toe_Diameter()
    ' A non-positive toe diameter becomes 1, keeping the depth-to-diameter ratio finite; zones
    ' then shrink to thousandths, e.g. 8 * 1 / 1000 = 0.008.
    If Toe_Diam <= 0 Then Toe_Diam = 1

    'Set the zone of investigation
    Dim Embedment As Double
    Dim ib As Integer
    Dim soil_class As String
    ' Zones are multiples of the toe diameter divided by 1000. Example: Toe_Diam 400 with an 8/4
    ' rule gives Zone_Above 3.2 and Zone_Below 1.6. The beta method has no case, so its zones keep
    ' whatever values they held.
    Select Case xDeclare.Pile_Design_Method
      Case xDeclare.xlPile_Resistance2_Eslami
        soil_class = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Rs_Cone, xDeclare.PileID, 0, 1)
        If soil_class = "Weak/Dense (8b/4b)" Then
          Zone_Above = 8 * Toe_Diam / 1000
          Zone_Below = 4 * Toe_Diam / 1000
        Else
          Zone_Above = 2 * Toe_Diam / 1000
          Zone_Below = 4 * Toe_Diam / 1000
        End If
      Case xDeclare.xlPile_Resistance3_Schmertmann
        Zone_Above = 8 * Toe_Diam / 1000
        Zone_Below = 4 * Toe_Diam / 1000
      Case xDeclare.xlPile_Resistance4_Dutch
        Zone_Above = 8 * Toe_Diam / 1000
        Zone_Below = 4 * Toe_Diam / 1000
      Case xDeclare.xlPile_Resistance5_LCPC
        Zone_Above = 1.5 * Toe_Diam / 1000
        Zone_Below = 1.5 * Toe_Diam / 1000
      Case xDeclare.xlPile_Resistance6_Meyerhof
        Zone_Above = 0
        Zone_Below = 0
      Case xDeclare.xlPile_Resistance7_D
        Zone_Above = 0
        Zone_Below = 0
      Case xDeclare.xlPile_Resistance8_ONeill
        Zone_Above = 0
        Zone_Below = 2 * Toe_Diam / 1000
    End Select

    nCPT = 0
    ' nCPT becomes the first index whose depth reaches embedment plus Zone_Below, or nCPTMax when
    ' none does. Example: embedment 10 and Zone_Below 1.6 stop at the first depth of at least
    ' 11.6.
    Embedment = xDeclare.Pile_Embedment + Zone_Below
    For ib = 1 To nCPTMax
      nCPT = ib
      If CPT_Depth(ib) >= Embedment Then
        Exit For
      End If
    Next

    'Get embedment index and tip index
    Dim i1 As Integer = 0
    ' i1 is the first point at or below the embedment, which is the point where the resistance
    ' loops stop, so RsResults gets one row per point down to it.
    For ib = 1 To nCPTMax
      i1 = ib
      If CPT_Depth(ib) >= xDeclare.Pile_Embedment Then
        Exit For
      End If
    Next
    ' Kept at least 1 so RsResults has a row even when no sounding depth exists.
    If i1 < 1 Then i1 = 1
    ReDim xDeclare.RsResults(i1)
    'Get average value of fs*qE in the zone of interest
    Dim ntry As Integer = 0
    ' Counts points inside the toe zone using the same bounds the resistance subs use when saving
    ' RtResults rows, so the table size matches the rows written.
    For ib = 1 To nCPTMax
      If CPT_Depth(ib) >= (xDeclare.Pile_Embedment - Zone_Above) AndAlso CPT_Depth(ib) <= (xDeclare.Pile_Embedment + Zone_Below) Then
        ntry += 1
      End If
      If CPT_Depth(ib) > (xDeclare.Pile_Embedment + Zone_Below) Then
        Exit For
      End If
    Next
    If ntry < 1 Then ntry = 1
    ReDim xDeclare.RtResults(ntry)

    'Classification method used in CPTu only
    Classification_Method = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iCPTq_elambda, xVariables.DataBlockEn.iCPT, 0, 1)
    ' A design method value of 2 forces the cone-derived classification whatever the CPT block
    ' selects.
    If xDeclare.Pile_Design_Method = 2 Then Classification_Method = "As per Eslami-Fellenius"

    'Redimension arrays from 0...ncpt
    ReDim CPT_qc(nCPT)
    ReDim CPT_fs(nCPT)
    ReDim CPT_U2(nCPT)
    ReDim CPT_qt(nCPT)
    ReDim CPT_qE(nCPT)
    ReDim CPT_Cs(nCPT)
    ReDim CPT_Soil_Class(nCPT)
    ReDim SPT_Nx(nCPT)

    'Get CPT/CPTu data and interpolate or extrapolate pile geometry.
    Select Case xDeclare.Pile_Design_Method
      ' Cone-based methods read qc, fs and U2 for points 1..nCPT; SPT-based methods leave these
      ' arrays at zero.
      Case xDeclare.xlPile_Resistance2_Eslami, xDeclare.xlPile_Resistance3_Schmertmann, xDeclare.xlPile_Resistance4_Dutch, xDeclare.xlPile_Resistance5_LCPC
        For ib = 1 To nCPT
          CPT_qc(ib) = xDeclare.cUniCone.Cone_qc_z(ib)
          CPT_fs(ib) = xDeclare.cUniCone.Cone_fs_z(ib)
          CPT_U2(ib) = xDeclare.cUniCone.Cone_U2_z(ib)
        Next
        soil_class = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iCPTq_U2_Method, xVariables.DataBlockEn.iCPT, 0, 1)
        ' With a user pore-pressure profile and cone-derived classification,
        ' Calc_Pore_Pressure_Model overwrites the measured U2 values before qt is derived from
        ' them.
        If soil_class = "From user profile" Then
          If Classification_Method = "As per Eslami-Fellenius" Then
            Call Calc_Pore_Pressure_Model()
          End If
        End If
        'Compute Soil Type and Rf
        Cone_Ratio_Correction = CDbl(xDeclare.cVariables.Get_Validated_Variable(xVariables.GeotechVariablesEn.iU21q_Apha3, xVariables.DataBlockEn.iUniBatchStab, 0, 1))
        If Cone_Ratio_Correction < 0 Then
          Cone_Ratio_Correction = 0
        End If
        If Cone_Ratio_Correction > 1.0 Then
          Cone_Ratio_Correction = 1.0
        End If

        ' qt depends on qc, U2 and the correction, qE on qt and U2, and Cs on qE and fs, so the
        ' three calls run in this order per point.
        If Classification_Method = "As per Eslami-Fellenius" Then
          For ib = 1 To nCPT
            CPT_qt(ib) = xDeclare.cUniCone.Get_Eslami_Fellenius_qt(CPT_qc(ib), CPT_U2(ib), Cone_Ratio_Correction)
            CPT_qE(ib) = xDeclare.cUniCone.Get_Eslami_Fellenius_qE(CPT_qt(ib), CPT_U2(ib))
            CPT_Cs(ib) = xDeclare.cUniCone.Get_Eslami_Fellenius_Cs(CPT_qE(ib), CPT_fs(ib))
          Next
        End If
        ' Layer-defined Cs depends only on depth; qt and qE stay zero in this case.
        If Classification_Method = "As defined in soil layers" Then
          For ib = 1 To nCPT
            CPT_Cs(ib) = xDeclare.cUniCone.Get_User_Defined_Cs(CPT_Depth(ib))
          Next
        End If
      Case xDeclare.xlPile_Resistance6_Meyerhof
        ' SPT-based methods only need blow counts; each of the three branches fills SPT_Nx the
        ' same way.
        For ib = 1 To nCPT
          SPT_Nx(ib) = xDeclare.cUniCone.Cone_N_z(ib)
        Next
      Case xDeclare.xlPile_Resistance7_D
        For ib = 1 To nCPT
          SPT_Nx(ib) = xDeclare.cUniCone.Cone_N_z(ib)
        Next
      Case xDeclare.xlPile_Resistance8_ONeill
        For ib = 1 To nCPT
          SPT_Nx(ib) = xDeclare.cUniCone.Cone_N_z(ib)
        Next
    End Select

    '-------------------------------------------------------------------------------
    Initialize_SPT_CPT_CPTu_Data = iRet
  End Function

  '----------------------------------------------------------------------------------------
  ' Pile Resistance Calculation
  '----------------------------------------------------------------------------------------
  Friend Function Calc_Pile_Resistance_iz(ByVal iz As Integer, ByVal LayerID As Integer, ByVal Effective_Stress As Double) As Double()
    ' Returns a 13-slot array (slot 0 unused) of resistance values at mesh node iz. The beta
    ' method builds them from layer coefficients and Effective_Stress; other methods take
    ' differences of cumulative sounding resistances mapped to nodes, so Calc_Pile_Geometry_iz,
    ' Calc_Pile_Geometry_CPT and the matching Calc_Pile_Resistance_k sub must run first.
    Dim Depth As Double
    Dim Beta As Double
    Dim Nt As Double
    Dim rt As Double
    Dim cu As Double

    Dim rpoint(12) As Double

    ' Layer coefficients are reread only when the layer changes between calls; consecutive nodes
    ' in one layer reuse the cached fields.
    If LayerID <> Last_LayerID Then
      Call Get_Pile_Layers_Parameters(LayerID)
    End If

    'Set up elevation and coefficients relative top of layer
    Depth = xDeclare.Coord_Z(iz) / 100000

    Beta = Top_Beta
    cu = Top_Cohesion
    If Interpolate Then
      ' Linear interpolation from the layer top; example: Top_Beta 0.3, Slope_Beta 0.05 and Depth
      ' 2 below Top_Depth give 0.4.
      Beta = Top_Beta + Slope_Beta * (Depth - Top_Depth)
      cu = Top_Cohesion + Slope_Cohesion * (Depth - Top_Depth)
    End If

    If xDeclare.Pile_Design_Method = xDeclare.xlPile_Resistance1_Beta Then
      '-----------------------------------------------------------------
      'Resistance coefficients
      '-----------------------------------------------------------------
      Nt = Top_Nt
      rt = Top_rt
      If Interpolate Then
        Nt = Top_Nt + Slope_Nt * (Depth - Top_Depth)
        rt = Top_rt + Slope_rt * (Depth - Top_Depth)
      End If
      'rpoint()
      'Section,
      'Unit ultimate skin friction along pile segment, Rof,
      'Ultimate adhesion along pile segment, Qbar,
      'Ultimate bulb resistance, Qct,
      'Ultimate point resistance, Qpt,
      'Area of pile segment, A(z)s,
      'Beta, Top Cohesion, Nt, rt, Pile surface and Toe areas, Resistance coefficient
      rpoint(1) = cu + (Beta * Effective_Stress)
      ' Segment shaft resistance is the unit value times side area scaled by 1/1000; 35 with
      ' PileAs 2 gives 0.07.
      rpoint(2) = rpoint(1) * PileAs(iz) / 1000
      ' Step and toe terms share the unit toe resistance Nt * effective stress + rt; Nt 30 and
      ' stress 200 give 6000, times PileAt 0.1 / 1000 gives 0.6. PileAt is zero above the bottom
      ' node, so slot 4 is zero there.
      rpoint(3) = (Nt * Effective_Stress + rt) * PileAst(iz) / 1000
      rpoint(4) = (Nt * Effective_Stress + rt) * PileAt(iz) / 1000
      rpoint(5) = PileAs(iz)
      rpoint(6) = Beta
      rpoint(7) = cu
      rpoint(8) = Nt
      rpoint(9) = rt
      rpoint(10) = PileAst(iz)
      rpoint(11) = PileAt(iz)
      rpoint(12) = Nt * Effective_Stress + rt
    End If
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance1_Beta Then
      'rpoint()
      'Section,
      'Unit ultimate skin friction along pile segment, Rof,
      'Ultimate adhesion along pile segment, Qbar,
      'Ultimate bulb resistance, Qct,
      'Ultimate point resistance, Qpt,
      'Area of pile segment, A(z)s,
      If iz = 1 Then
        Call Convert_CPT_Resistance()
      End If
      ' Shaft resistance per unit depth is the increase in cumulative resistance over the node
      ' spacing; example: 1200 to 1500 over dz 0.5 gives 600 / 1000 = 0.6. A non-positive spacing
      ' leaves slot 2 at zero.
      Dim dz As Double = (xDeclare.Coord_Z(iz) - xDeclare.Coord_Z(iz - 1)) / 100000
      If dz > 0 Then
        rpoint(2) = (Pile_Rsh(iz) - Pile_Rsh(iz - 1)) / dz / 1000
      End If
      ' Recovers unit skin friction from slot 2; continuing the example with PileAs 1.2 gives 0.6
      ' / 1.2 * 1000 = 500.
      rpoint(1) = rpoint(2) / PileAs(iz) * 1000
      ' Step resistance is the plain increase of the cumulative value between nodes, not divided
      ' by spacing.
      rpoint(3) = (Pile_Rsv(iz) - Pile_Rsv(iz - 1)) / 1000
      ' The whole toe resistance is reported at every node; it is not split by node.
      rpoint(4) = Pile_Rt(1) / 1000
      rpoint(5) = PileAs(iz)
    End If
    '-----------------------------------------------------------------
    Calc_Pile_Resistance_iz = rpoint
  End Function

  '----------------------------------------------------------------------------------------
  ' Pile Compression Calculation
  '----------------------------------------------------------------------------------------
  Friend Function Calc_Pile_Compression(ByVal iz As Integer, ByVal Load_Q As Double) As Double
    ' Returns axial strain as load over stiffness E * 1000 * Asx at node iz; example: Load_Q 500,
    ' E 30 and Asx 0.1 give 500 / 3000 ≈ 0.167.
    Dim Depth As Double
    Dim DeltaEA As Double
    Dim eps As Double

    'Set up elevation and coefficients relative top of layer
    Depth = xDeclare.Coord_Z(iz) / 100000

    DeltaEA = PileE(iz) * 1000 * PileAsx(iz)

    'Does E = 0.0? If so, add a small amount.
    If DeltaEA = 0 Then DeltaEA = 1.0E-20

    ' Zero stiffness was replaced by 1e-20 just above, so a node without area or modulus yields a
    ' very large strain rather than a division error.
    eps = Load_Q / DeltaEA
    'Settlement = eps * segment length
    '-----------------------------------------------------------------
    Calc_Pile_Compression = eps
  End Function

  '----------------------------------------------------------------------------------------
  ' Pile Geometry Calculations from Mesh
  '----------------------------------------------------------------------------------------
  Friend Function Calc_Pile_Geometry_iz(ByVal Embedment As Double, Optional ByVal Save_In_Dataset As Boolean = False) As Integer
    'Get pile geometry properties using pile geometry
    PileProfile = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_ProfileMethod, xDeclare.PileID, 0, 1)
    ' Builds per-node geometry for mesh nodes 1..nPileZ down to the embedment and returns nPileZ.
    ' PileProfile and PileShape set here are reused by Calc_Pile_Geometry_CPT, and the arrays feed
    ' Calc_Pile_Resistance_iz, Calc_Pile_Compression and the Get_Pile_ accessors.
    PileShape = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_XsecShape, xDeclare.PileID, 0, 1)
    ' Embedment is moved to the integer mesh scale; 12.345 becomes 1234500 so it compares directly
    ' with Coord_Z.
    Embedment = CInt(Embedment * 100000)

    'Calculate number of pile elements, set up arrays sized 1..nPileZ
    nPileZ = 0
    ' Coord_Z(0) bounds the node indices; counting stops at the first node deeper than the
    ' embedment, so nodes are taken to run downward in order.
    For i As Integer = 1 To xDeclare.Coord_Z(0)
      If xDeclare.Coord_Z(i) <= Embedment Then
        nPileZ += 1
      Else
        Exit For
      End If
    Next

    'Set up arrays 1..nPileZ for geotechnical variables
    ReDim PileDiam(nPileZ)
    ReDim PileAs(nPileZ)
    ReDim PileAsx(nPileZ)
    ReDim PileAst(nPileZ)
    ReDim PileAt(nPileZ)
    ReDim PileE(nPileZ)
    'Loop through pile elements and assign properties
    If PileProfile = "Uniform" Then
      Dim PDiam As Double
      Dim As1 As Double
      Dim As2 As Double
      Dim At As Double
      Dim E_P As Double
      Select Case PileShape
        ' Directly entered areas come with PDiam 0, so no diameter rows are saved for this shape.
        Case "User defined"
          PDiam = 0
          As1 = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_As, xDeclare.PileID, 0, 1))
          As2 = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Asx, xDeclare.PileID, 0, 1))
          At = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_At, xDeclare.PileID, 0, 1))
          E_P = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_E, xDeclare.PileID, 0, 1))
        Case Else
          PDiam = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Diam, xDeclare.PileID, 0, 1))
          ' The first returned area becomes the side area PileAs and the second becomes PileAsx.
          Dim AA() As Double = xDeclare.cMath.Calc_Pile_Shape_Areas(PileShape, PDiam)
          As1 = AA(1)
          As2 = AA(2)
          At = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_At, xDeclare.PileID, 0, 1))
          E_P = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_E, xDeclare.PileID, 0, 1))
      End Select
      For i As Integer = 1 To nPileZ
        PileDiam(i) = PDiam
        PileAs(i) = As1
        PileAsx(i) = As2
        PileAst(i) = 0
        PileAt(i) = 0
        PileE(i) = E_P
        ' Uniform piles have no step areas, and the toe area sits only on the bottom node.
        If i = nPileZ Then
          PileAt(i) = At
        End If
      Next
    End If

    ' Each profile row gives a depth, diameter, areas and modulus; arrays start at index 0, which
    ' stays zero and acts as a surface row during interpolation.
    If PileProfile = "User defined" Then
      'Read the profile
      Dim n As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_nPat_Ax, xDeclare.PileID, 0, 1))
      Dim D0() As Integer
      ReDim D0(n)
      Dim D() As Double
      ReDim D(n)
      Dim As1() As Double
      ReDim As1(n)
      Dim As2() As Double
      ReDim As2(n)
      Dim At() As Double
      ReDim At(n)
      Dim E_P() As Double
      ReDim E_P(n)
      For i As Integer = 1 To n
        ' Profile depths are scaled by 100000 and rounded to integers to match Coord_Z.
        D0(i) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Zc, xDeclare.PileID, i, 1)) * 100000)
        D(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Diam_Ax, xDeclare.PileID, i, 1))
        As1(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_As_Ax, xDeclare.PileID, i, 1))
        As2(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Asx_Ax, xDeclare.PileID, i, 1))
        At(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_At_Ax, xDeclare.PileID, i, 1))
        E_P(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_E_Ax, xDeclare.PileID, i, 1))
      Next

      'Update z values for user specified top of pile
      Dim ic As Integer = D0(n) - CInt(Embedment)

      ' When the deepest profile point lies below the embedment, every profile depth moves up by
      ' the excess so the last row lands on the embedment. Example: rows at 0, 5 and 15 with
      ' embedment 12 move to -3, 2 and 12. A shorter profile is not moved.
      If ic > 0 Then
        For i As Integer = 1 To n
          D0(i) = D0(i) - ic
        Next
      End If

      'Interpolate position
      If PileShape = "User defined" Then
        ' Each node takes exact profile values at a matching depth, or values interpolated
        ' linearly between the bracketing rows. The first bracket runs from the zero row 0, and a
        ' node outside every bracket keeps zeros.
        For ih As Integer = 1 To nPileZ
          For i As Integer = 1 To n
            If xDeclare.Coord_Z(ih) = D0(i) Then
              PileDiam(ih) = 0
              PileAs(ih) = As1(i)
              PileAsx(ih) = As2(i)
              PileAt(ih) = At(i)
              PileE(ih) = E_P(i)
              Exit For
            ElseIf (xDeclare.Coord_Z(ih) > D0(i - 1) And xDeclare.Coord_Z(ih) < D0(i)) Then
              ' Values are taken back from the deeper row by dz2 times the slope; example: As1 1.0
              ' at 0 and 2.0 at 1000000 give 1.75 at 750000.
              Dim dz1 As Integer = D0(i) - D0(i - 1)
              Dim dz2 As Integer = D0(i) - xDeclare.Coord_Z(ih)
              Dim Slope As Double
              PileDiam(ih) = 0
              Slope = (As1(i) - As1(i - 1)) / dz1
              PileAs(ih) = As1(i) - dz2 * Slope
              Slope = (As2(i) - As2(i - 1)) / dz1
              PileAsx(ih) = As2(i) - dz2 * Slope
              Slope = (At(i) - At(i - 1)) / dz1
              PileAt(ih) = At(i) - dz2 * Slope
              Slope = (E_P(i) - E_P(i - 1)) / dz1
              PileE(ih) = E_P(i) - dz2 * Slope
              Exit For
            End If
          Next
        Next
      Else
        'Interpolate diameter and get other pile properties
        'sAnswer: Are pile side areas in contact with soil?
        For ih As Integer = 1 To nPileZ
          ' Non-user shapes interpolate only diameter and modulus, then derive areas from the
          ' diameter.
          For i As Integer = 1 To n
            If xDeclare.Coord_Z(ih) = D0(i) Then
              PileDiam(ih) = D(i)
              PileE(ih) = E_P(i)
              Exit For
            ElseIf (xDeclare.Coord_Z(ih) > D0(i - 1) And xDeclare.Coord_Z(ih) < D0(i)) Then
              'Calculate pile diameter and pile modulus at pile element ih
              Dim DZ As Integer = D0(i) - D0(i - 1)
              Dim dz2 As Integer = D0(i) - xDeclare.Coord_Z(ih)
              Dim Slope As Double
              Slope = (D(i) - D(i - 1)) / DZ
              PileDiam(ih) = D(i) - dz2 * Slope
              Slope = (E_P(i) - E_P(i - 1)) / DZ
              PileE(ih) = E_P(i) - dz2 * Slope
              Exit For
            End If
          Next
          ' Areas are recomputed from the interpolated diameter, and PileAt gets the second area,
          ' trimmed below to the bottom node.
          Dim AA() As Double = xDeclare.cMath.Calc_Pile_Shape_Areas(PileShape, PileDiam(ih))
          PileAs(ih) = AA(1)
          PileAsx(ih) = AA(2)
          PileAt(ih) = AA(2)
        Next
      End If

      'Exclude the possibility of triugnular holes
      Dim sAns As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_nExclude_Holes, xDeclare.PileID, 0, 1)
      ' Answer "No" gives zero step areas; any other answer derives them from how much PileAsx
      ' shrinks between nodes.
      If sAns = "No" Then
        For i As Integer = 1 To nPileZ
          PileAst(i) = 0
        Next
      Else
        For i As Integer = 1 To nPileZ
          ' Example: PileAsx 0.20 at the node above and 0.15 here give 0.05; at node 1 the zero
          ' index 0 makes the drop negative, so it becomes 0.
          PileAst(i) = PileAsx(i - 1) - PileAsx(i)
          If PileAst(i) < 0 Then PileAst(i) = 0
        Next
      End If

      'Set bearing areas at the pile toe to zero except the bottom node.
      'Base of pile element has bearing area
      For i As Integer = 1 To nPileZ
        ' Only the bottom node keeps a toe area, whatever the profile supplied for upper nodes.
        If i <> nPileZ Then
          PileAt(i) = 0
        End If
      Next
    End If

    'Save calculations in UniStratum.mdb
    If Save_In_Dataset Then
      ' One CalculationInfo record is reused: MeshZ and CalcID change per value and each call to
      ' Set_Data_To_tResults writes the current state.
      ReDim xDeclare.CalculationInfo(1)
      xDeclare.CalculationInfo(1).MethodID = 0
      xDeclare.CalculationInfo(1).MeshT = 0
      xDeclare.CalculationInfo(1).XYID = 1
      xDeclare.CalculationInfo(1).GroupID = xDeclare.PileID
      For i As Integer = 1 To nPileZ
        xDeclare.CalculationInfo(1).MeshZ = xDeclare.Coord_Z(i)
        ' Zero values are not written, so a missing row means zero for that property at that node.
        If PileDiam(i) <> 0 Then
          xDeclare.CalculationInfo(1).CalcID = xVariables.ConesEn.Calc_Pile_Diameter
          xDeclare.CalculationInfo(1).Value = PileDiam(i)
          xDeclare.cUser_Results.Set_Data_To_tResults(1)
        End If
        If PileAs(i) <> 0 Then
          xDeclare.CalculationInfo(1).CalcID = xVariables.ConesEn.Calc_Pile_As
          xDeclare.CalculationInfo(1).Value = PileAs(i)
          xDeclare.cUser_Results.Set_Data_To_tResults(1)
        End If
        If PileAsx(i) <> 0 Then
          xDeclare.CalculationInfo(1).CalcID = xVariables.ConesEn.Calc_Pile_Asx
          xDeclare.CalculationInfo(1).Value = PileAsx(i)
          xDeclare.cUser_Results.Set_Data_To_tResults(1)
        End If
        If PileAst(i) <> 0 Then
          xDeclare.CalculationInfo(1).CalcID = xVariables.ConesEn.Calc_Pile_Ast
          xDeclare.CalculationInfo(1).Value = PileAst(i)
          xDeclare.cUser_Results.Set_Data_To_tResults(1)
        End If
        If PileAt(i) <> 0 Then
          xDeclare.CalculationInfo(1).CalcID = xVariables.ConesEn.Calc_Pile_At
          xDeclare.CalculationInfo(1).Value = PileAt(i)
          xDeclare.cUser_Results.Set_Data_To_tResults(1)
        End If
        If PileE(i) <> 0 Then
          xDeclare.CalculationInfo(1).CalcID = xVariables.ConesEn.Calc_Pile_E
          xDeclare.CalculationInfo(1).Value = PileE(i)
          xDeclare.cUser_Results.Set_Data_To_tResults(1)
        End If
      Next
    End If
    '-----------------------------------------------------------------
    Calc_Pile_Geometry_iz = nPileZ
  End Function

  '----------------------------------------------------------------------------------------
  ' Pile Geometry Calculations at CPT points
  '----------------------------------------------------------------------------------------
  Friend Function Calc_Pile_Geometry_CPT(ByVal Embedment As Double) As Integer
    'Prepare pile geometry properties at CPT points
    If xDeclare.Pile_Design_Method = xDeclare.xlPile_Resistance1_Beta Then
      ' The beta method takes no sounding geometry; it returns 0 and leaves the _CPT arrays
      ' untouched.
      Calc_Pile_Geometry_CPT = 0
      Exit Function
    End If

    ' PileDepth_CPT copies sounding depths above the embedment, and the first depth at or beyond
    ' it is replaced by the embedment itself, so the last used entry matches the loop exit test in
    ' the resistance subs. Example: depths 9.5 and 10.5 with embedment 10.2 give 9.5 and 10.2.
    ' Entries after it stay zero.
    ReDim PileDepth_CPT(nCPT)

    Dim i1 As Integer = 0
    ' i1 counts the points kept; when no depth reaches the embedment it equals nCPT and no point
    ' equals the embedment.
    For i As Integer = 1 To nCPT
      i1 += 1
      If CPT_Depth(i) < Embedment Then
        PileDepth_CPT(i) = CPT_Depth(i)
      ElseIf CPT_Depth(i) = Embedment Then
        PileDepth_CPT(i) = CPT_Depth(i)
        Exit For
      Else
        PileDepth_CPT(i) = Embedment
        Exit For
      End If
    Next

    'Set up arrays from 1...n
    ReDim PileDiam_CPT(i1)
    ' Arrays sized 0..i1; entry 0 stays zero and serves as the surface point for interpolation and
    ' step areas.
    ReDim PileAs_CPT(i1)
    ReDim PileAsx_CPT(i1)
    ReDim PileAst_CPT(i1)
    ReDim PileAt_CPT(i1)
    ReDim PileE_CPT(i1)
    'Loop through pile elements and assign properties
    If PileProfile = "Uniform" Then
      ' Uniform geometry repeats at every point, with the toe area only at a point whose depth
      ' equals the embedment.
      Dim PDiam As Double
      Dim As1 As Double
      Dim As2 As Double
      Dim At As Double
      Dim E_P As Double
      Select Case PileShape
        Case "User defined"
          PDiam = 0
          As1 = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_As, xDeclare.PileID, 0, 1))
          As2 = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Asx, xDeclare.PileID, 0, 1))
          At = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_At, xDeclare.PileID, 0, 1))
          E_P = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_E, xDeclare.PileID, 0, 1))
        Case Else
          PDiam = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Diam, xDeclare.PileID, 0, 1))
          Dim AA() As Double = xDeclare.cMath.Calc_Pile_Shape_Areas(PileShape, PDiam)
          As1 = AA(1)
          As2 = AA(2)
          At = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_At, xDeclare.PileID, 0, 1))
          E_P = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_E, xDeclare.PileID, 0, 1))
      End Select
      For i As Integer = 1 To i1
        PileDiam_CPT(i) = PDiam
        PileAs_CPT(i) = As1
        PileAsx_CPT(i) = As2
        PileAst_CPT(i) = 0
        PileE_CPT(i) = E_P
        PileAt_CPT(i) = 0
        If PileDepth_CPT(i) = Embedment Then
          PileAt_CPT(i) = At
        End If
      Next
    End If

    ' Unlike the mesh version, profile depths here stay in depth units, matching PileDepth_CPT.
    If PileProfile = "User defined" Then
      'Read the profile
      Dim n As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_nPat_Ax, xDeclare.PileID, 0, 1))
      Dim D0(n) As Double
      Dim D(n) As Double
      Dim As1(n) As Double
      Dim As2(n) As Double
      Dim At(n) As Double
      Dim E_P(n) As Double
      For i As Integer = 1 To n
        D0(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Zc, xDeclare.PileID, i, 1))
        D(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Diam_Ax, xDeclare.PileID, i, 1))
        As1(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_As_Ax, xDeclare.PileID, i, 1))
        As2(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Asx_Ax, xDeclare.PileID, i, 1))
        At(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_At_Ax, xDeclare.PileID, i, 1))
        E_P(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_E_Ax, xDeclare.PileID, i, 1))
      Next

      'Update z values for user specified top of pile
      Dim ic As Double = D0(n) - Embedment

      ' After the shift, depths are rounded to 1/100000 so the exact equality tests below can
      ' match the cut depths; for example 2.0000000001 becomes 2.0.
      If ic > 0 Then
        For i As Integer = 1 To n
          D0(i) = D0(i) - ic
          D0(i) = CInt(D0(i) * 100000)
          D0(i) = D0(i) / 100000
        Next
      End If
      'Interpolate position
      If PileShape = "User defined" Then
        ' Matching and bracketing work as in Calc_Pile_Geometry_iz, but against sounding depths
        ' instead of mesh nodes.
        For ih As Integer = 1 To i1
          For i As Integer = 1 To n
            If PileDepth_CPT(ih) = D0(i) Then
              PileDiam_CPT(ih) = 0
              PileAs_CPT(ih) = As1(i)
              PileAsx_CPT(ih) = As2(i)
              PileAt_CPT(ih) = At(i)
              PileE_CPT(ih) = E_P(i)
              Exit For
            ElseIf (PileDepth_CPT(ih) > D0(i - 1) And PileDepth_CPT(ih) < D0(i)) Then
              Dim dz1 As Double = D0(i) - D0(i - 1)
              Dim dz2 As Double = D0(i) - PileDepth_CPT(ih)
              Dim Slope As Double
              PileDiam_CPT(ih) = 0
              Slope = (As1(i) - As1(i - 1)) / dz1
              PileAs_CPT(ih) = As1(i) - dz2 * Slope
              Slope = (As2(i) - As2(i - 1)) / dz1
              PileAsx_CPT(ih) = As2(i) - dz2 * Slope
              Slope = (At(i) - At(i - 1)) / dz1
              PileAt_CPT(ih) = At(i) - dz2 * Slope
              Slope = (E_P(i) - E_P(i - 1)) / dz1
              PileE_CPT(ih) = E_P(i) - dz2 * Slope
              Exit For
            End If
          Next
        Next
      Else
        'Interpolate diameter and get other pile properties
        'sAnswer: Are pile side areas in contact with soil?
        For ih As Integer = 1 To i1
          For i As Integer = 1 To n
            ' Diameter, toe area and modulus come from the profile rows, exact or interpolated;
            ' side areas are then derived from the diameter.
            If PileDepth_CPT(ih) = D0(i) Then
              PileDiam_CPT(ih) = D(i)
              PileAt_CPT(ih) = At(i)
              PileE_CPT(ih) = E_P(i)
              Exit For
            ElseIf (PileDepth_CPT(ih) > D0(i - 1) And PileDepth_CPT(ih) < D0(i)) Then
              Dim dz1 As Double = D0(i) - D0(i - 1)
              Dim dz2 As Double = D0(i) - PileDepth_CPT(ih)
              Dim Slope As Double
              Slope = (D(i) - D(i - 1)) / dz1
              PileDiam_CPT(ih) = D(i) - dz2 * Slope
              Slope = (At(i) - At(i - 1)) / dz1
              PileAt_CPT(ih) = At(i) - dz2 * Slope
              Slope = (E_P(i) - E_P(i - 1)) / dz1
              PileE_CPT(ih) = E_P(i) - dz2 * Slope
              Exit For
            End If
          Next
          Dim AA() As Double = xDeclare.cMath.Calc_Pile_Shape_Areas(PileShape, PileDiam_CPT(ih))
          PileAs_CPT(ih) = AA(1)
          PileAsx_CPT(ih) = AA(2)
        Next
      End If

      'Exclude the possibility of triugnular holes
      Dim sAnswer As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_nExclude_Holes, xDeclare.PileID, 0, 1)
      If sAnswer = "No" Then
        For ih As Integer = 1 To i1
          PileAst_CPT(ih) = 0
        Next
      Else
        ' Every profile segment whose closed range contains the depth adds its positive area drop,
        ' so a point on a shared row collects both neighbours' drops; drops of 0.05 and 0.02 give
        ' 0.07.
        For ih As Integer = 1 To i1
          For i As Integer = 1 To n
            If PileDepth_CPT(ih) >= D0(i - 1) And PileDepth_CPT(ih) <= D0(i) Then
              Dim WW As Double
              WW = As2(i - 1) - As2(i)
              If WW > 0 Then PileAst_CPT(ih) += WW
            End If
          Next
        Next

      End If

      'Set bearing areas at the pile toe to zero except the bottom node.
      'Base of pile element has bearing area
      For i As Integer = 1 To i1
        If i <> i1 Then
          PileAt_CPT(i) = 0
        End If
      Next
    End If
    '-----------------------------------------------------------------
    Calc_Pile_Geometry_CPT = i1
  End Function

  '----------------------------------------------------------------------------------------
  ' SPT effective stress equation parameters
  '----------------------------------------------------------------------------------------
  Friend Function Calc_SPT_Eff_Stress(ByVal Embedment As Double, ByVal Eff_Stress() As Double) As Integer
    ' Only the SPT method that needs effective stress runs this; others return 0 without touching
    ' SPT_Stress.
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance8_ONeill Then
      Calc_SPT_Eff_Stress = 0
      Exit Function
    End If

    'Get SPT Nx values
    ReDim SPT_Stress(nCPT)

    Dim i1 As Integer = 0
    ' Effective stress given per mesh node is interpolated to each sounding depth, and the count
    ' of points visited is returned.
    For i As Integer = 1 To nCPT
      i1 += 1
      ' Nodes up to nPileZ + 1 are scanned so a sounding depth just below the last pile node can
      ' still be bracketed; Eff_Stress and Coord_Z need that extra entry.
      For j As Integer = 1 To nPileZ + 1
        Dim Depth As Double = CDbl(xDeclare.Coord_Z(j) / 100000)
        If Depth < CPT_Depth(i) Then
          Continue For
        ElseIf Depth = CPT_Depth(i) Then
          SPT_Stress(i) = Eff_Stress(j)
          Exit For
        Else
          Dim a(2) As Double
          Dim b(2) As Double
          ' Bracketing pairs are passed as (value, depth) with the target depth, the same
          ' convention used with zCalc_Interpolate throughout.
          a(1) = Eff_Stress(j - 1)
          a(2) = xDeclare.Coord_Z(j - 1) / 100000
          b(1) = Eff_Stress(j)
          b(2) = xDeclare.Coord_Z(j) / 100000
          SPT_Stress(i) = xDeclare.cMath.zCalc_Interpolate(a, b, CPT_Depth(i))
          Exit For
        End If
      Next
      ' The scan stops after the first point deeper than the embedment, and that point is included
      ' in the returned count.
      If CPT_Depth(i) > Embedment Then Exit For
    Next

    '-------------------------------------------------------------------------------
    Calc_SPT_Eff_Stress = i1
  End Function

  '----------------------------------------------------------------------------------------
  ' Pile Resistance Calculations using Eslami-Fellenius (Ref. 27)
  '----------------------------------------------------------------------------------------
  Friend Sub Calc_Pile_Resistance_kEslami(ByVal Embedment As Double, ByVal Save As Boolean)
    'Output
    'rt = ultimate unit end bearing capacity associated with averaging procedure
    'fs = mobilized skin friction
    'Rsz = skin friction from the ground surface up to depth z
    'Rs = total skin friction along entire pile shaft
    'Rst = toe resistance at the end of the pile
    '-------------------------------------------------------------------------------
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance2_Eslami Then
      Exit Sub
    End If

    ' Builds shaft and step resistance point by point down to the embedment, then toe resistance
    ' from qE averaged over the toe zone. The other sounding methods reuse this loop shape and
    ' differ in the unit resistance formulas.
    Dim Ct As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Ct, xDeclare.PileID, 0, 1))
    Dim r0 As Double
    Dim Ntry As Integer
    Dim U2ave As Double
    Dim Rt_Toe As Double = 0
    Dim fave As Double

    ReDim CPT_Rsh(nCPT)
    ReDim CPT_Rsv(nCPT)
    ReDim CPT_Rt(1)

    Dim rs0 As Double = 0
    For i As Integer = 1 To nCPT
      ' Segment length from the previous point; PileDepth_CPT(0) is zero, so the first segment
      ' starts at the surface.
      Dim sz As Double = PileDepth_CPT(i) - PileDepth_CPT(i - 1)
      Dim qc As Double = 0
      Dim fs As Double = 0
      Dim Usts As Double = 0
      Dim qt As Double = 0
      Dim qE As Double = 0
      Dim Cs As Double = 0
      ' Depths match for every kept point except possibly the last, which was cut to the embedment
      ' and needs interpolated readings.
      If PileDepth_CPT(i) = CPT_Depth(i) Then
        qc = CPT_qc(i)
        fs = CPT_fs(i)
        Usts = CPT_U2(i)
        qt = CPT_qt(i)
        qE = CPT_qE(i)
        Cs = CPT_Cs(i)
      Else
        ' At i = 1 the bracket starts from the zero surface entries at index 0.
        Dim a(2) As Double
        Dim b(2) As Double
        a(1) = CPT_qc(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_qc(i)
        b(2) = CPT_Depth(i)
        qc = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        a(1) = CPT_fs(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_fs(i)
        b(2) = CPT_Depth(i)
        fs = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        a(1) = CPT_U2(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_U2(i)
        b(2) = CPT_Depth(i)
        Usts = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))

        qt = xDeclare.cUniCone.Get_Eslami_Fellenius_qt(qc, Usts, Cone_Ratio_Correction)
        qE = xDeclare.cUniCone.Get_Eslami_Fellenius_qE(qt, Usts)
        Cs = xDeclare.cUniCone.Get_Eslami_Fellenius_Cs(qE, fs)
      End If

      'Compute skin friction rs(z) and toe resistance
      Dim fave1 As Double = Cs * qE
      Dim rs1 As Double = (fave1 + rs0) / 2 * PileAs_CPT(i) * sz
      CPT_Rsh(i) = CPT_Rsh(i - 1) + rs1
      rs0 = fave1
      ' Step areas resist with Ct * qE, summed without any length factor.
      Dim fave2 As Double = Ct * qE
      Dim Rst1 As Double = fave2 * PileAst_CPT(i)
      CPT_Rsv(i) = CPT_Rsv(i - 1) + Rst1

      ' Saved cumulative columns add to row i-1, so row 0 of RsResults is the zero baseline;
      ' forces are divided by 1000.
      If Save Then
        xDeclare.RsResults(i).Depth = PileDepth_CPT(i) * 100000
        xDeclare.RsResults(i).qc = qc
        xDeclare.RsResults(i).fs = fs
        xDeclare.RsResults(i).U2 = Usts
        xDeclare.RsResults(i).qt = qt
        xDeclare.RsResults(i).qE = qE
        xDeclare.RsResults(i).Cs = Cs
        xDeclare.RsResults(i).Ct = Ct
        xDeclare.RsResults(i).rs = fave1
        xDeclare.RsResults(i).Ass = PileAs_CPT(i)
        xDeclare.RsResults(i).rs_Ass = xDeclare.RsResults(i - 1).rs_Ass + rs1 / 1000
        xDeclare.RsResults(i).rst = fave2
        xDeclare.RsResults(i).Asst = PileAst_CPT(i)
        xDeclare.RsResults(i).rst_Asst = xDeclare.RsResults(i - 1).rst_Asst + Rst1 / 1000
        xDeclare.RsResults(i).Total_Rs = xDeclare.RsResults(i).rs_Ass + xDeclare.RsResults(i).rst_Asst
      End If
      ' Reaching the embedment ends the loop and captures the toe area; if no point equals it,
      ' Rt_Toe stays zero and so does the toe resistance.
      If PileDepth_CPT(i) = Embedment Then
        Rt_Toe = PileAt_CPT(i)
        Exit For
      End If
    Next

    ' Toe zone runs from Zone_Above above the embedment to Zone_Below below it, using the raw
    ' sounding points.
    Dim D1 As Double = Embedment - Zone_Above
    Dim D2 As Double = Embedment + Zone_Below
    fave = 0
    Ntry = 0
    For i As Integer = 1 To nCPT
      If CPT_Depth(i) >= D1 AndAlso CPT_Depth(i) <= D2 Then
        'Average qc from z = D1...D2
        Ntry += 1
        If CPT_qE(i) <> 0 Then
          ' qE is averaged on a log scale, giving a geometric mean; zero values count toward Ntry
          ' but add nothing to the sum.
          fave += Math.Log10(CPT_qE(i))
        End If
      End If
      If CPT_Depth(i) >= D2 Then
        Exit For
      End If
    Next

    U2ave = 0
    If Ntry > 0 Then
      ' Example: qE 1000 and 10000 give logs 3 and 4, mean 3.5, and 10^3.5 ≈ 3162.
      U2ave = 10 ^ (fave / Ntry)
    Else
      U2ave = 0
    End If
    ' Unit toe resistance is Ct times the mean qE, and total toe resistance multiplies it by the
    ' toe area.
    r0 = Ct * U2ave
    CPT_Rt(1) = r0 * Rt_Toe

    If Save Then
      ' Each zone point gets a row repeating the same averages; rows count with the same bounds
      ' used to size RtResults.
      Ntry = 0
      For i As Integer = 1 To nCPT
        If CPT_Depth(i) >= D1 AndAlso CPT_Depth(i) <= D2 Then
          'Average qc from z = D1...D2
          Ntry += 1
          xDeclare.RtResults(Ntry).Depth = CPT_Depth(i) * 100000
          xDeclare.RtResults(Ntry).qc = CPT_qc(i)
          xDeclare.RtResults(Ntry).U2 = CPT_U2(i)
          xDeclare.RtResults(Ntry).qt = CPT_qt(i)
          xDeclare.RtResults(Ntry).qE = CPT_qE(i)
          xDeclare.RtResults(Ntry).qEg = U2ave
          xDeclare.RtResults(Ntry).Ct = Ct
          xDeclare.RtResults(Ntry).rt = r0
          xDeclare.RtResults(Ntry).At = Rt_Toe
          xDeclare.RtResults(Ntry).Total_Rt = CPT_Rt(1) / 1000
        End If
        If CPT_Depth(i) > D2 Then
          Exit For
        End If
      Next
    End If
  End Sub

  '----------------------------------------------------------------------------------------
  ' Pile Resistance Calculations using Schmertmann (Ref. 47)
  '----------------------------------------------------------------------------------------
  Friend Sub Calc_Pile_Resistance_kSchmertmann(ByVal Embedment As Double, ByVal Save As Boolean)
    'Output
    'rt = ultimate unit end bearing capacity associated with averaging procedure
    'fs = mobilized skin friction
    'Rsz = skin friction from the ground surface up to depth z
    'Rs = total skin friction along entire pile shaft
    'Rst = toe resistance at the end of the pile
    '-------------------------------------------------------------------------------
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance3_Schmertmann Then
      Exit Sub
    End If

    ' Skin friction is fs scaled by a Kf coefficient that depends on depth over toe diameter; toe
    ' resistance averages qc minima below and above the toe.
    Dim Ct As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Ct_Schmertmann, xDeclare.PileID, 0, 1))

    Dim f As Double
    Dim Number() As Double
    Dim Kf_NTry() As Integer
    Dim qave() As Double
    Dim rs0 As Double = 0
    Dim Soil_Type As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Kf_cone_type, xDeclare.PileID, 0, 1)

    ReDim CPT_Rsh(nCPT)
    ReDim CPT_Rsv(nCPT)
    ReDim CPT_Rt(1)
    For i As Integer = 1 To nCPT
      Dim sz As Double = PileDepth_CPT(i) - PileDepth_CPT(i - 1)
      Dim qc As Double = 0
      Dim fs As Double = 0
      Dim Kf As Double = 0
      Dim Cs As Double = 0
      Dim D2 As Double = 0
      Dim Usts As Double = 0
      If PileDepth_CPT(i) = CPT_Depth(i) Then
        qc = CPT_qc(i)
        fs = CPT_fs(i)
        Cs = CPT_Cs(i)
        ' Depth is multiplied by 1000 before dividing by the toe diameter; depth 10 with Toe_Diam
        ' 400 gives 25.
        D2 = (CPT_Depth(i) * 1000) / Toe_Diam
        Kf = xDeclare.cUniCone.Get_Schmertmann_Kf_Coefficient(D2, Soil_Type, Cs, fs)
      Else
        Dim a(2) As Double
        Dim b(2) As Double
        a(1) = CPT_qc(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_qc(i)
        b(2) = CPT_Depth(i)
        qc = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        a(1) = CPT_fs(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_fs(i)
        b(2) = CPT_Depth(i)
        fs = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        'CPT-u only
        a(1) = CPT_U2(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_U2(i)
        b(2) = CPT_Depth(i)
        Usts = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))

        ' At an interpolated point Cs is recomputed from the interpolated readings, or read from
        ' layers for the other classification.
        If Classification_Method = "As per Eslami-Fellenius" Then
          Dim qt As Double = xDeclare.cUniCone.Get_Eslami_Fellenius_qt(qc, Usts, Cone_Ratio_Correction)
          Dim qE As Double = xDeclare.cUniCone.Get_Eslami_Fellenius_qE(qt, Usts)
          Cs = xDeclare.cUniCone.Get_Eslami_Fellenius_Cs(qE, fs)
        Else
          Cs = xDeclare.cUniCone.Get_User_Defined_Cs(PileDepth_CPT(i))
        End If
        'Compute reduction factor
        D2 = (PileDepth_CPT(i) * 1000) / Toe_Diam           'Embedment /Toe_Diam in mm/mm
        Kf = xDeclare.cUniCone.Get_Schmertmann_Kf_Coefficient(D2, Soil_Type, Cs, fs)
      End If

      'Skin friction
      Dim fx As Double = Kf * fs
      ' Unit skin friction is capped at 120000 and unit step resistance at 15000000 before the
      ' area products.
      If fx > 120000 Then fx = 120000
      'Toe resistance
      Dim fz As Double = Ct * qc
      If fz > 15000000 Then fz = 15000000

      Dim rs1 As Double = (fx + rs0) / 2 * PileAs_CPT(i) * sz
      CPT_Rsh(i) = CPT_Rsh(i - 1) + rs1
      rs0 = fx
      Dim Rst1 As Double = fz * PileAst_CPT(i)
      CPT_Rsv(i) = CPT_Rsv(i - 1) + Rst1

      If Save Then
        xDeclare.RsResults(i).Depth = PileDepth_CPT(i) * 100000
        xDeclare.RsResults(i).qc = qc
        xDeclare.RsResults(i).fs = fs
        xDeclare.RsResults(i).Cs = Cs
        xDeclare.RsResults(i).Kf = Kf
        xDeclare.RsResults(i).Ct = Ct
        xDeclare.RsResults(i).rs = fx
        xDeclare.RsResults(i).Ass = PileAs_CPT(i)
        xDeclare.RsResults(i).rs_Ass = xDeclare.RsResults(i - 1).rs_Ass + rs1 / 1000
        xDeclare.RsResults(i).rst = fz
        xDeclare.RsResults(i).Asst = PileAst_CPT(i)
        xDeclare.RsResults(i).rst_Asst = xDeclare.RsResults(i - 1).rst_Asst + Rst1 / 1000
        xDeclare.RsResults(i).Total_Rs = xDeclare.RsResults(i).rs_Ass + xDeclare.RsResults(i).rst_Asst
      End If

      'End of pile embedment
      If PileDepth_CPT(i) = Embedment Then
        ' The toe area is captured at the embedment point; if none matches, f stays zero and so
        ' does the toe resistance.
        f = PileAt_CPT(i)
        Exit For
      End If
    Next

    Dim D11 As Double = Embedment - Zone_Above
    Dim D12 As Double = Embedment + Zone_Below
    ' A shorter zone below the toe, 0.175 of Zone_Below; Zone_Below 1.6 gives 0.28.
    Dim D13 As Double = Embedment + 0.175 * Zone_Below
    Dim MinValue(2) As Double
    ReDim Number(4)
    ReDim Kf_NTry(4)
    ReDim qave(4)

    ' A large start value lets the first qc in range become the minimum.
    MinValue(1) = 10 ^ 25
    'H1: 0.35D-D below the pile toe (D11-D12 values)
    For i As Integer = 1 To nCPT
      ' Averages qc and tracks its minimum from the toe down to the full zone bottom.
      If CPT_Depth(i) >= Embedment AndAlso CPT_Depth(i) <= D12 Then
        Kf_NTry(1) += 1
        Number(1) += CPT_qc(i)
        If MinValue(1) > CPT_qc(i) Then
          MinValue(1) = CPT_qc(i)
        End If
      End If
      If CPT_Depth(i) >= D12 Then
        Exit For
      End If
    Next
    qave(1) = 0.0#
    If Kf_NTry(1) > 0 Then qave(1) = Number(1) / Kf_NTry(1)

    MinValue(2) = 10 ^ 25
    'H2:b/3 or 1.2m below pile toe (Embedment - D13)
    For i As Integer = 1 To nCPT
      If CPT_Depth(i) >= Embedment AndAlso CPT_Depth(i) <= D13 Then
        Kf_NTry(2) += 1
        Number(2) += CPT_qc(i)
        If MinValue(2) > CPT_qc(i) Then
          MinValue(2) = CPT_qc(i)
        End If
      End If
      If CPT_Depth(i) >= D13 Then
        Exit For
      End If
    Next
    qave(2) = 0
    If Kf_NTry(2) > 0 Then qave(2) = Number(2) / Kf_NTry(2)

    ' The smaller of the two averages is kept, with the minimum from the same range, and qmaxo is
    ' their mean. Example: averages 8000 and 7000 with minimum 5000 in the second give qmino 7000
    ' and qmaxo 6000.
    Dim qmino As Double = 0
    If qave(1) <= qave(2) Then qmino = qave(1) Else qmino = qave(2)
    Dim Location As Double = 0
    If qave(1) <= qave(2) Then Location = MinValue(1) Else Location = MinValue(2)
    Dim qmaxo As Double = (qmino + Location) / 2
    Dim Dmino As Double = Location

    Dim qmin As Double = 0
    'H3:0.7D-4D above the pile toe (D11-Embedment)
    For i As Integer = 1 To nCPT
      ' Above the toe a running minimum, started from Location, is summed at each point and
      ' averaged. Example: start 5000 with qc 6000, 4000 and 4500 gives 5000, 4000 and 4000,
      ' averaging about 4333.
      If CPT_Depth(i) >= D11 AndAlso CPT_Depth(i) <= Embedment Then
        If Dmino > CPT_qc(i) Then
          Dmino = CPT_qc(i)
        End If
        Kf_NTry(4) += 1
        Number(4) += Dmino
      End If
      If CPT_Depth(i) >= Embedment Then
        Exit For
      End If
    Next
    qave(4) = 0.0#
    If Kf_NTry(4) > 0 Then qave(4) = Number(4) / Kf_NTry(4)
    qmin = qave(4)

    'Pile toe resistance
    Dim qct As Double = (qmaxo + qmin) / 2
    Dim rt As Double = Ct * qct
    If rt > 15000000 Then rt = 15000000
    CPT_Rt(1) = rt * f

    'Save to dataset
    If Save Then
      ' Rows cover the whole zone from D11 to D12, matching the RtResults size set in
      ' Initialize_SPT_CPT_CPTu_Data.
      Dim ntry As Integer = 0
      For i As Integer = 1 To nCPT
        If CPT_Depth(i) >= D11 AndAlso CPT_Depth(i) <= D12 Then
          'Average qc from z = D11...D12
          ntry += 1
          xDeclare.RtResults(ntry).Depth = CPT_Depth(i) * 100000
          xDeclare.RtResults(ntry).qc = CPT_qc(i)
          xDeclare.RtResults(ntry).Ct = Ct
          xDeclare.RtResults(ntry).qca = qct
          xDeclare.RtResults(ntry).rt = rt
          xDeclare.RtResults(ntry).At = f
          xDeclare.RtResults(ntry).Total_Rt = CPT_Rt(1) / 1000
        End If
        If CPT_Depth(i) > D12 Then
          Exit For
        End If
      Next
    End If
  End Sub

  '----------------------------------------------------------------------------------------
  ' Pile Resistance Calculations using Dutch Method (Ref 48) - Deep Foundation Institute (US)
  '----------------------------------------------------------------------------------------
  Friend Sub Calc_Pile_Resistance_kDutch(ByVal Embedment As Double, ByVal Save As Boolean)
    'Output
    'rt = ultimate unit end bearing capacity associated with averaging procedure
    'fs = mobilized skin friction
    'Rsz = skin friction from the ground surface up to depth z
    'Rs = total skin friction along entire pile shaft
    'Rst = toe resistance at the end of the pile
    '-------------------------------------------------------------------------------
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance4_Dutch Then
      Exit Sub
    End If

    ' Skin friction switches on Cs between an fs-based limit and an adhesion term; toe resistance
    ' uses 5 * qc / Nk when Cs at the toe exceeds 0.02, otherwise the averaging of
    ' Calc_Pile_Resistance_kSchmertmann.
    Dim Ct As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Ct_Schmertmann, xDeclare.PileID, 0, 1))
    Dim Nk As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Nk, xDeclare.PileID, 0, 1))
    Dim Adhesion As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Adhesion, xDeclare.PileID, 0, 1))

    Dim Number() As Double
    Dim Nk_NTry() As Integer
    Dim qave() As Double
    Dim f As Double = 0
    Dim qc_center As Double = 0
    Dim qc_toe As Double
    Dim rs0 As Double = 0

    ReDim CPT_Rsh(nCPT)
    ReDim CPT_Rsv(nCPT)
    ReDim CPT_Rt(1)

    For i As Integer = 1 To nCPT
      Dim sz As Double = PileDepth_CPT(i) - PileDepth_CPT(i - 1)
      Dim qc As Double = 0
      Dim fs As Double = 0
      Dim Cs As Double = 0
      Dim Usts As Double = 0
      Dim qt As Double = 0
      Dim qE As Double = 0
      If PileDepth_CPT(i) = CPT_Depth(i) Then
        qc = CPT_qc(i)
        fs = CPT_fs(i)
        Cs = CPT_Cs(i)
      Else
        Dim a(2) As Double
        Dim b(2) As Double
        a(1) = CPT_qc(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_qc(i)
        b(2) = CPT_Depth(i)
        qc = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        a(1) = CPT_fs(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_fs(i)
        b(2) = CPT_Depth(i)
        fs = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        'CPT-u only
        a(1) = CPT_U2(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_U2(i)
        b(2) = CPT_Depth(i)
        Usts = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))

        If Classification_Method = "As per Eslami-Fellenius" Then
          qt = xDeclare.cUniCone.Get_Eslami_Fellenius_qt(qc, Usts, Cone_Ratio_Correction)
          qE = xDeclare.cUniCone.Get_Eslami_Fellenius_qE(qt, Usts)
          Cs = xDeclare.cUniCone.Get_Eslami_Fellenius_Cs(qE, fs)
        Else
          Cs = xDeclare.cUniCone.Get_User_Defined_Cs(PileDepth_CPT(i))
        End If
      End If
      Dim fac As Double = 0
      ' For Cs up to 0.02 unit friction is fs capped by qc / 300; example: fs 80 and qc 30000 give
      ' min(80, 100) = 80.
      If Cs <= 0.02 Then
        Dim fs_kpa As Double = fs
        Dim qc_kpa As Double = qc / 300
        fac = fs_kpa
        If fac > qc_kpa Then fac = qc_kpa
      Else
        ' Larger Cs uses Adhesion * qc / Nk; Adhesion 0.5, qc 30000 and Nk 15 give 1000.
        fac = (Adhesion * qc / Nk)
      End If
      If fac > 120000 Then fac = 120000
      Dim rs1 As Double = (fac + rs0) / 2 * PileAs_CPT(i) * sz
      CPT_Rsh(i) = CPT_Rsh(i - 1) + rs1
      rs0 = fac

      'Compute toe resistance
      Dim Rst As Double = (5 * qc / Nk)
      ' Step resistance 5 * qc / Nk, capped; qc 30000 with Nk 15 gives 10000.
      If Rst > 15000000 Then Rst = 15000000
      Dim Rst1 As Double = Rst * PileAst_CPT(i)
      CPT_Rsv(i) = CPT_Rsv(i - 1) + Rst1

      If Save Then
        xDeclare.RsResults(i).Depth = PileDepth_CPT(i) * 100000
        xDeclare.RsResults(i).qc = qc
        xDeclare.RsResults(i).fs = fs
        xDeclare.RsResults(i).Cs = Cs
        xDeclare.RsResults(i).Nk = Nk
        xDeclare.RsResults(i).Adhesion = Adhesion
        xDeclare.RsResults(i).Ct = Ct
        xDeclare.RsResults(i).rs = fac
        xDeclare.RsResults(i).Ass = PileAs_CPT(i)
        xDeclare.RsResults(i).rs_Ass = xDeclare.RsResults(i - 1).rs_Ass + rs1 / 1000
        xDeclare.RsResults(i).rst = Rst
        xDeclare.RsResults(i).Asst = PileAst_CPT(i)
        xDeclare.RsResults(i).rst_Asst = xDeclare.RsResults(i - 1).rst_Asst + Rst1 / 1000
        xDeclare.RsResults(i).Total_Rs = xDeclare.RsResults(i).rs_Ass + xDeclare.RsResults(i).rst_Asst
      End If

      If PileDepth_CPT(i) = Embedment Then
        f = PileAt_CPT(i)
        ' qc_toe holds Cs at the toe and qc_center holds qc there; Cs picks the toe branch below.
        qc_toe = Cs
        qc_center = qc
        Exit For
      End If
    Next

    Dim rt As Double
    ' Above 0.02 the toe uses only the reading at the embedment, with no zone averaging.
    If qc_toe > 0.02 Then
      'sand
      rt = (5 * qc_center / Nk)
      If rt > 15000000 Then rt = 15000000
      CPT_Rt(1) = rt * f
      If Save Then
        ' RtResults is resized to a single row, replacing the zone-sized table.
        ReDim xDeclare.RtResults(1)
        xDeclare.RtResults(1).Depth = Embedment * 100000
        xDeclare.RtResults(1).qc = qc_center
        xDeclare.RtResults(1).Ct = 0
        xDeclare.RtResults(1).Nk = Nk
        xDeclare.RtResults(1).qca = 0
        xDeclare.RtResults(1).rt = rt
        xDeclare.RtResults(1).At = f
        xDeclare.RtResults(1).Total_Rt = CPT_Rt(1) / 1000
      End If
    Else
      'clay
      Dim D1 As Double = Embedment - Zone_Above
      ' The clay branch repeats the minimum-averaging of Calc_Pile_Resistance_kSchmertmann with Ct
      ' as multiplier.
      Dim D2 As Double = Embedment + Zone_Below
      Dim D3 As Double = Embedment + 0.175 * Zone_Below
      Dim MinValue(2) As Double
      ReDim Number(4)
      ReDim Nk_NTry(4)
      ReDim qave(4)

      MinValue(1) = 10 ^ 25
      'H1: 0.35D-D below pile toe (D1-D2 values)
      For i As Integer = 1 To nCPT
        If CPT_Depth(i) >= Embedment AndAlso CPT_Depth(i) <= D2 Then
          Nk_NTry(1) += 1
          Number(1) += CPT_qc(i)
          If MinValue(1) > CPT_qc(i) Then
            MinValue(1) = CPT_qc(i)
          End If
        End If
        If CPT_Depth(i) >= D2 Then
          Exit For
        End If
      Next
      qave(1) = 0.0#
      If Nk_NTry(1) > 0 Then qave(1) = Number(1) / Nk_NTry(1)

      MinValue(2) = 10 ^ 25
      'H2:hb/3 or 1.2m below pile toe (Embedment-D3)
      For i As Integer = 1 To nCPT
        If CPT_Depth(i) >= Embedment AndAlso CPT_Depth(i) <= D3 Then
          Nk_NTry(2) += 1
          Number(2) += CPT_qc(i)
          If MinValue(2) > CPT_qc(i) Then
            MinValue(2) = CPT_qc(i)
          End If
        End If
        If CPT_Depth(i) >= D3 Then
          Exit For
        End If
      Next
      qave(2) = 0

      If Nk_NTry(2) > 0 Then qave(2) = Number(2) / Nk_NTry(2)
      Dim qmino As Double = 0
      If qave(1) <= qave(2) Then qmino = qave(1) Else qmino = qave(2)
      Dim Location As Double = 0

      If qave(1) <= qave(2) Then Location = MinValue(1) Else Location = MinValue(2)
      Dim qmaxo As Double = (qmino + Location) / 2
      Dim Dmino As Double = Location

      Dim qmin As Double = 0
      'H3:0.7D-4D above the pile toe (D1-Embedment)
      For i As Integer = 1 To nCPT
        If CPT_Depth(i) >= D1 AndAlso CPT_Depth(i) <= Embedment Then
          If Dmino > CPT_qc(i) Then
            Dmino = CPT_qc(i)
          End If
          Nk_NTry(4) += 1
          Number(4) += Dmino
        End If
        If CPT_Depth(i) >= Embedment Then
          Exit For
        End If
      Next
      qave(4) = 0.0#
      If Nk_NTry(4) > 0 Then qave(4) = Number(4) / Nk_NTry(4)
      qmin = qave(4)

      'Pile toe resistance
      Dim qct As Double = (qmaxo + qmin) / 2
      rt = Ct * qct
      If rt > 15000000 Then rt = 15000000
      CPT_Rt(1) = rt * f

      'Save to dataset
      If Save Then
        Dim ntry1 As Integer = 0
        For i As Integer = 1 To nCPT
          If CPT_Depth(i) >= D1 AndAlso CPT_Depth(i) <= D2 Then
            'Average qc from z = D1...D2
            ntry1 += 1
            xDeclare.RtResults(ntry1).Depth = CPT_Depth(i) * 100000
            xDeclare.RtResults(ntry1).qc = CPT_qc(i)
            xDeclare.RtResults(ntry1).Ct = Ct
            ' Nk is written as 0 here since this branch does not use it.
            xDeclare.RtResults(ntry1).Nk = 0
            xDeclare.RtResults(ntry1).qca = qct
            xDeclare.RtResults(ntry1).rt = rt
            xDeclare.RtResults(ntry1).At = f
            xDeclare.RtResults(ntry1).Total_Rt = CPT_Rt(1) / 1000
          End If
          If CPT_Depth(i) > D2 Then
            Exit For
          End If
        Next
      End If
    End If
  End Sub

  '----------------------------------------------------------------------------------------
  ' Pile Resistance Calculations using LCPC Method (Ref. 27)
  '----------------------------------------------------------------------------------------
  Friend Sub Calc_Pile_Resistance_kLCPC(ByVal Embedment As Double, ByVal Save As Boolean)
    'Output
    'rt = ultimate unit end bearing capacity associated with averaging procedure
    'fs = mobilized skin friction
    'Rsz = skin friction from the ground surface up to depth z
    'Rs = total skin friction along entire pile shaft
    'Rst = toe resistance at the end of the pile
    'Input
    'Rsz = pile skin resistance up to depth z
    'Rst = pile end resistance at depth z=L
    'z1 = depth in meters to end of last considered layer
    '-------------------------------------------------------------------------------
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance5_LCPC Then
      Exit Sub
    End If

    ' Unit skin friction is Klcpc * qc capped by qc_max; toe resistance uses qc averaged over the
    ' toe zone after clipping each value to 0.7..1.3 of the plain average.
    Dim soil_class As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Kf_cone_type, xDeclare.PileID, 0, 1)
    Dim Soil_Type As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Rt_Cone, xDeclare.PileID, 0, 1)
    'Local variables
    Dim nc As Integer
    Dim qca As Double
    Dim nca As Integer
    Dim qcaa As Double
    Dim Sum_qc As Double
    Dim qcmin As Double
    Dim qcmax As Double
    Dim qcx As Double
    Dim Alw As Double
    Dim Klcpc As Double
    Dim Clcpc As Double
    Dim rt As Double

    Dim Ax As Double = 0
    Dim Rt_toe As Double = 0
    Dim fave As Double = 0
    Dim fcon As Double = 0
    Clcpc = 0
    Klcpc = 0

    ReDim CPT_Rsh(nCPT)
    ReDim CPT_Rsv(nCPT)
    ReDim CPT_Rt(1)

    For i As Integer = 1 To nCPT
      Dim sz As Double = PileDepth_CPT(i) - PileDepth_CPT(i - 1)
      Dim qc As Double = 0
      Dim fs As Double = 0
      Dim U2 As Double = 0
      Dim qt As Double = 0
      Dim qE As Double = 0
      Dim Cs As Double = 0
      If PileDepth_CPT(i) = CPT_Depth(i) Then
        qc = CPT_qc(i)
        fs = CPT_fs(i)
        Cs = CPT_Cs(i)
      Else
        Dim a(2) As Double
        Dim b(2) As Double
        a(1) = CPT_qc(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_qc(i)
        b(2) = CPT_Depth(i)
        qc = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        a(1) = CPT_fs(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_fs(i)
        b(2) = CPT_Depth(i)
        fs = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        a(1) = CPT_U2(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = CPT_U2(i)
        b(2) = CPT_Depth(i)
        U2 = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))

        If Classification_Method = "As per Eslami-Fellenius" Then
          qt = xDeclare.cUniCone.Get_Eslami_Fellenius_qt(qc, U2, Cone_Ratio_Correction)
          qE = xDeclare.cUniCone.Get_Eslami_Fellenius_qE(qt, U2)
          Cs = xDeclare.cUniCone.Get_Eslami_Fellenius_Cs(qE, fs)
        Else
          Cs = xDeclare.cUniCone.Get_User_Defined_Cs(PileDepth_CPT(i))
        End If
      End If

      Dim qc_max As Double = 0.0#
      ' qc_max enters as 0.0, and whatever value it holds after the call caps the unit friction
      ' below.
      Klcpc = xDeclare.cUniCone.Get_LCPC_Klcpc_Coefficient(qc, Cs, soil_class, Soil_Type, qc_max)
      'Latch qc to qc(max) using kLCPC
      Dim limit As Double = Klcpc * qc
      If limit > qc_max Then limit = qc_max
      Dim Rsz As Double = (limit + Ax) / 2 * PileAs_CPT(i) * sz
      CPT_Rsh(i) = CPT_Rsh(i - 1) + Rsz
      Ax = limit

      'Calculate toe resistance
      Dim Rst As Double = 0
      ' Clcpc is looked up only where a step area exists; otherwise it keeps its previous value,
      ' which is also what gets saved.
      If PileAst_CPT(i) > 0 Then
        Clcpc = xDeclare.cUniCone.Get_LCPC_Clcpc_Coefficient(qc, Cs, Soil_Type)
        Rst = Clcpc * qc
        If Rst > 1.5E+07 Then
          Rst = 1.5E+07
        End If
      End If
      Dim Rst1 As Double = Rst * PileAst_CPT(i)
      CPT_Rsv(i) = CPT_Rsv(i - 1) + Rst1

      If Save Then
        xDeclare.RsResults(i).Depth = PileDepth_CPT(i) * 100000
        xDeclare.RsResults(i).qc = qc
        xDeclare.RsResults(i).Cs = Cs
        xDeclare.RsResults(i).Klcpc = Klcpc
        xDeclare.RsResults(i).Clcpc = Clcpc
        xDeclare.RsResults(i).rs = limit
        xDeclare.RsResults(i).Ass = PileAs_CPT(i)
        xDeclare.RsResults(i).rs_Ass = xDeclare.RsResults(i - 1).rs_Ass + Rsz / 1000
        xDeclare.RsResults(i).rst = Rst
        xDeclare.RsResults(i).Asst = PileAst_CPT(i)
        xDeclare.RsResults(i).rst_Asst = xDeclare.RsResults(i - 1).rst_Asst + Rst1 / 1000
        xDeclare.RsResults(i).Total_Rs = xDeclare.RsResults(i).rs_Ass + xDeclare.RsResults(i).rst_Asst
      End If
      If PileDepth_CPT(i) = Embedment Then
        ' Captures toe area, Cs and qc at the embedment; qc is the fallback average when the zone
        ' holds no points.
        Rt_toe = PileAt_CPT(i)
        fcon = Cs
        fave = qc
        Exit For
      End If
    Next

    Dim z1 As Double = Embedment - Zone_Above
    Dim z2 As Double = Embedment + Zone_Below
    Sum_qc = 0
    nc = 0
    ' This average scans every point without an early exit, with the same zone bounds as the save
    ' loop.
    For i As Integer = 1 To nCPT
      If CPT_Depth(i) >= z1 AndAlso CPT_Depth(i) <= z2 Then
        'Average qc from z = z1...z2
        nc += 1
        Sum_qc += CPT_qc(i)
      End If
    Next
    qca = fave
    If nc > 0 Then
      qca = Sum_qc / nc
    End If
    ' Each zone value is clipped before averaging; qca 10000 gives 7000..13000, so 5000, 10000 and
    ' 15000 become 7000, 10000 and 13000, averaging 10000.
    qcmin = 0.7 * qca
    qcmax = 1.3 * qca
    nca = 0
    Sum_qc = 0
    For i As Integer = 1 To nCPT
      If CPT_Depth(i) >= z1 AndAlso CPT_Depth(i) <= z2 Then
        qcx = CPT_qc(i)
        'Bound qc
        If qcx < qcmin Then qcx = qcmin
        If qcx > qcmax Then qcx = qcmax
        nca += 1
        Sum_qc += qcx
      End If
    Next
    qcaa = fave
    If nca > 0 Then qcaa = Sum_qc / nca
    ' The toe coefficient uses the clipped average and Cs at the embedment, then the product is
    ' capped at 1.5e7.
    Clcpc = xDeclare.cUniCone.Get_LCPC_Clcpc_Coefficient(qcaa, fcon, Soil_Type)
    Alw = Clcpc * qcaa
    If Alw > 1.5E+07 Then
      Alw = 1.5E+07
    End If
    rt = Alw
    CPT_Rt(1) = rt * Rt_toe

    ' Zone rows repeat the same averages and coefficient for every point in z1..z2.
    If Save Then
      Dim ntry As Integer = 0
      For i As Integer = 1 To nCPT
        If CPT_Depth(i) >= z1 AndAlso CPT_Depth(i) <= z2 Then
          'Average qc from z = z1...z2
          ntry += 1
          xDeclare.RtResults(ntry).Depth = CPT_Depth(i) * 100000
          xDeclare.RtResults(ntry).qc = CPT_qc(i)
          xDeclare.RtResults(ntry).Clcpc = Clcpc
          xDeclare.RtResults(ntry).qca = qca
          xDeclare.RtResults(ntry).qcaa = qcaa
          xDeclare.RtResults(ntry).rt = rt
          xDeclare.RtResults(ntry).At = Rt_toe
          xDeclare.RtResults(ntry).Total_Rt = CPT_Rt(1) / 1000
        End If
        If CPT_Depth(i) > z2 Then
          Exit For
        End If
      Next
    End If
  End Sub
  '----------------------------------------------------------------------------------------
  ' Pile Resistance Calculations using Meyerhof (Ref. 41)
  '----------------------------------------------------------------------------------------
  Friend Sub Calc_Pile_Resistance_kMeyerhof(ByVal Embedment As Double, ByVal Save As Boolean)
    'Output
    'rt = ultimate unit end bearing capacity associated with averaging procedure
    'fs = mobilized skin friction
    'Rsz = skin friction from the ground surface up to depth z
    'Rs = total skin friction along entire pile shaft
    'Rst = toe resistance at the end of the pile
    '-------------------------------------------------------------------------------
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance6_Meyerhof Then
      Exit Sub
    End If

    ' Shaft and toe resistance are blow count times fixed factors chosen by pile type and scaled
    ' by Ce.
    Dim f, fcon As Double
    Dim Ce As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Ce, xDeclare.PileID, 0, 1))
    Dim Pile_Type As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Rt_Cone, xDeclare.PileID, 0, 1)

    Dim n0 As Double
    Dim m0 As Double
    ' "Driven" or "Screwed" piles take the larger factors 2000 and 400000; any other type takes
    ' 1000 and 120000.
    Select Case Pile_Type
      Case "Driven", "Screwed"
        n0 = 2000
        m0 = 400000
      Case Else
        n0 = 1000
        m0 = 120000
    End Select
    Dim n1 As Double = Ce * n0
    Dim m1 As Double = Ce * m0

    ReDim CPT_Rsh(nCPT)
    ReDim CPT_Rsv(nCPT)
    ReDim CPT_Rt(1)

    Dim rs0 As Double = 0
    For i As Integer = 1 To nCPT
      Dim sz As Double = PileDepth_CPT(i) - PileDepth_CPT(i - 1)

      'Compute skin friction rs(z)
      Dim Nn As Double = 0
      If PileDepth_CPT(i) = CPT_Depth(i) Then
        Nn = SPT_Nx(i)
      Else
        Dim a(2) As Double
        Dim b(2) As Double
        a(1) = SPT_Nx(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = SPT_Nx(i)
        b(2) = CPT_Depth(i)
        Nn = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
      End If
      ' Blow counts are rounded with CLng, which rounds halves to even: 12.5 becomes 12 and 13.5
      ' becomes 14.
      Nn = CLng(Nn)
      ' Example: Ce 1, a driven pile and N 20 give unit friction 40000 and unit step resistance
      ' 8000000.
      Dim fx As Double = n1 * Nn
      Dim rs1 As Double = (fx + rs0) / 2 * PileAs_CPT(i) * sz
      CPT_Rsh(i) = CPT_Rsh(i - 1) + rs1
      rs0 = fx

      'Compute toe resistance
      Dim fz As Double = m1 * Nn
      Dim Rst1 As Double = fz * PileAst_CPT(i)
      CPT_Rsv(i) = CPT_Rsv(i - 1) + Rst1

      If Save Then
        xDeclare.RsResults(i).Depth = PileDepth_CPT(i) * 100000
        xDeclare.RsResults(i).SPT_Nindex = Nn
        xDeclare.RsResults(i).SPT_Ce = Ce
        xDeclare.RsResults(i).Meyerhof_n = n0
        xDeclare.RsResults(i).Meyerhof_m = m0
        xDeclare.RsResults(i).rs = fx
        xDeclare.RsResults(i).Ass = PileAs_CPT(i)
        xDeclare.RsResults(i).rs_Ass = xDeclare.RsResults(i - 1).rs_Ass + rs1 / 1000
        xDeclare.RsResults(i).rst = fz
        xDeclare.RsResults(i).Asst = PileAst_CPT(i)
        xDeclare.RsResults(i).rst_Asst = xDeclare.RsResults(i - 1).rst_Asst + Rst1 / 1000
        xDeclare.RsResults(i).Total_Rs = xDeclare.RsResults(i).rs_Ass + xDeclare.RsResults(i).rst_Asst
        xDeclare.RsResults(i).Cs = 0
      End If
      If PileDepth_CPT(i) = Embedment Then
        f = PileAt_CPT(i)
        fcon = Nn
        Exit For
      End If
    Next

    ' Toe resistance uses the blow count at the embedment point; without a match fcon and f stay
    ' zero.
    Dim rt As Double = m1 * fcon
    CPT_Rt(1) = rt * f
    If Save Then
      ReDim xDeclare.RtResults(1)
      xDeclare.RtResults(1).Depth = Embedment * 100000
      xDeclare.RtResults(1).SPT_Nindex = fcon
      xDeclare.RtResults(1).SPT_Ce = Ce
      xDeclare.RtResults(1).Meyerhof_m = m0
      xDeclare.RtResults(1).rt = rt
      xDeclare.RtResults(1).At = f
      xDeclare.RtResults(1).Total_Rt = CPT_Rt(1) / 1000
    End If
  End Sub

  '----------------------------------------------------------------------------------------
  ' Pile Resistance Calculations using Decourt (Ref. 42)
  '----------------------------------------------------------------------------------------
  Friend Sub Calc_Pile_Resistance_kDecourt(ByVal Embedment As Double, ByVal Save As Boolean)
    'Output
    'rt = ultimate unit end bearing capacity associated with averaging procedure
    'fs = mobilized skin friction
    'Rsz = skin friction from the ground surface up to depth z
    'Rs = total skin friction along entire pile shaft
    'Rst = toe resistance at the end of the pile
    '-------------------------------------------------------------------------------
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance7_D Then
      Exit Sub
    End If

    ' Shaft friction is alpha * (2.8 * Ce * N + 10) and toe resistance K * Ce * N, with alpha and
    ' K looked up by depth and soil type.
    Dim Soil_Type As String
    Dim Ce As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Ce, xDeclare.PileID, 0, 1))
    Soil_Type = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Rt_Cone, xDeclare.PileID, 0, 1)

    Dim Cs As Double = 0
    Dim Soil_Class As Double = 0

    Dim f, rs0 As Double
    rs0 = 0
    ReDim CPT_Rsh(nCPT)
    ReDim CPT_Rsv(nCPT)
    ReDim CPT_Rt(1)

    For i As Integer = 1 To nCPT
      Dim sz As Double = PileDepth_CPT(i) - PileDepth_CPT(i - 1)

      Dim Nn As Double = 0
      If PileDepth_CPT(i) = CPT_Depth(i) Then
        Nn = SPT_Nx(i)
      Else
        Dim a(2) As Double
        Dim b(2) As Double
        a(1) = SPT_Nx(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = SPT_Nx(i)
        b(2) = CPT_Depth(i)
        Nn = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
      End If
      Nn = CLng(Nn)
      Dim Alphax As Double = 0
      Dim alpha As Double = xDeclare.cUniCone.Get_Decourt_Shaft_Alpha(PileDepth_CPT(i), Soil_Type, Alphax)

      ' Example: alpha 1, Ce 1 and N 10 give 2.8 * 10 + 10 = 38.
      Dim fx As Double = alpha * (Ce * 2.8 * Nn + 10)
      Dim rs1 As Double = (fx + rs0) / 2 * PileAs_CPT(i) * sz
      CPT_Rsh(i) = CPT_Rsh(i - 1) + rs1
      rs0 = fx
      ' K is looked up at each point, but the toe value below uses only the K at the embedment.
      Dim K As Double = xDeclare.cUniCone.Get_Decourt_Toe_K(PileDepth_CPT(i), Soil_Type)

      Dim fz As Double = K * Ce * Nn
      Dim Rst1 As Double = fz * PileAst_CPT(i)
      CPT_Rsv(i) = CPT_Rsv(i - 1) + Rst1

      If Save Then
        xDeclare.RsResults(i).Depth = PileDepth_CPT(i) * 100000
        xDeclare.RsResults(i).SPT_Nindex = Nn
        xDeclare.RsResults(i).SPT_Ce = Ce
        xDeclare.RsResults(i).Decourt_Alpha = alpha
        xDeclare.RsResults(i).Decourt_Toe_K = K
        xDeclare.RsResults(i).rs = fx
        xDeclare.RsResults(i).Ass = PileAs_CPT(i)
        xDeclare.RsResults(i).rs_Ass = xDeclare.RsResults(i - 1).rs_Ass + rs1 / 1000
        xDeclare.RsResults(i).rst = fz
        xDeclare.RsResults(i).Asst = PileAst_CPT(i)
        xDeclare.RsResults(i).rst_Asst = xDeclare.RsResults(i - 1).rst_Asst + Rst1 / 1000
        xDeclare.RsResults(i).Total_Rs = xDeclare.RsResults(i).rs_Ass + xDeclare.RsResults(i).rst_Asst
        ' The Alphax value left by the alpha lookup is stored in the Cs column.
        xDeclare.RsResults(i).Cs = Alphax
      End If

      If PileDepth_CPT(i) = Embedment Then
        f = PileAt_CPT(i)
        ' Cs and Soil_Class are reused to hold the blow count and K at the toe.
        Cs = Nn
        Soil_Class = K
        Exit For
      End If
    Next

    Dim rt As Double = Soil_Class * Ce * Cs
    CPT_Rt(1) = rt * f
    If Save Then
      ReDim xDeclare.RtResults(1)
      xDeclare.RtResults(1).Depth = Embedment * 100000
      xDeclare.RtResults(1).SPT_Nindex = Cs
      xDeclare.RtResults(1).SPT_Ce = Ce
      xDeclare.RtResults(1).Decourt_Toe_K = Soil_Class
      xDeclare.RtResults(1).rt = rt
      xDeclare.RtResults(1).At = f
      xDeclare.RtResults(1).Total_Rt = CPT_Rt(1) / 1000
    End If
  End Sub

  '----------------------------------------------------------------------------------------
  ' Pile Resistance Calculations using O'Neill & Reese
  '----------------------------------------------------------------------------------------
  Friend Sub Calc_Pile_Resistance_kONeill(ByVal Embedment As Double, ByVal Save As Boolean)
    'Output
    'rt = ultimate unit end bearing capacity associated with averaging procedure
    'fs = mobilized skin friction
    'Rsz = skin friction from the ground surface up to depth z
    'Rs = total skin friction along entire pile shaft
    'Rst = toe resistance at the end of the pile
    '-------------------------------------------------------------------------------
    If xDeclare.Pile_Design_Method <> xDeclare.xlPile_Resistance8_ONeill Then
      Exit Sub
    End If

    ' Skin friction is a depth-dependent beta times effective stress; toe resistance follows a
    ' power law in blow count over stress, reduced for diameters above 1270. SPT_Stress must be
    ' filled first by Calc_SPT_Eff_Stress.
    Dim Ce As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_Ce, xDeclare.PileID, 0, 1))
    Const pa As Double = 101000   'atmospheric pressure
    Dim sp As Double
    Dim r As Double = 0
    Dim f, rs As Double
    Dim ftb As Double = 0
    Dim spt_stress As Double = 0
    ReDim CPT_Rsh(nCPT)
    ReDim CPT_Rsv(nCPT)
    ReDim CPT_Rt(1)
    rs = 0
    For i As Integer = 1 To nCPT
      Dim sz As Double = PileDepth_CPT(i) - PileDepth_CPT(i - 1)
      Dim Nn As Double = 0
      If PileDepth_CPT(i) = CPT_Depth(i) Then
        Nn = SPT_Nx(i)
        ' Effective stress comes from SPT_Stress at matching depths and is interpolated at the cut
        ' point like the blow count.
        sp = Me.SPT_Stress(i)
      Else
        Dim a(2) As Double
        Dim b(2) As Double
        a(1) = SPT_Nx(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = SPT_Nx(i)
        b(2) = CPT_Depth(i)
        Nn = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
        a(1) = Me.SPT_Stress(i - 1)
        a(2) = CPT_Depth(i - 1)
        b(1) = Me.SPT_Stress(i)
        b(2) = CPT_Depth(i)
        sp = xDeclare.cMath.zCalc_Interpolate(a, b, PileDepth_CPT(i))
      End If
      Nn = CLng(Nn)
      Dim beta As Double = 0
      ' Beta falls with the square root of depth and scales down linearly below Ce * N = 15.
      ' Example: depth 9 gives 1.5 - 0.245 * 3 = 0.765; with Ce * N 7.5 it halves to about 0.383.
      If Ce * Nn < 15 Then
        beta = (Ce * Nn / 15) * (1.5 - 0.245 * CPT_Depth(i) ^ 0.5)
      Else
        beta = 1.5 - 0.245 * CPT_Depth(i) ^ 0.5
      End If
      Dim fx As Double = beta * sp
      Dim rs1 As Double = (fx + rs) / 2 * PileAs_CPT(i) * sz
      CPT_Rsh(i) = CPT_Rsh(i - 1) + rs1
      rs = fx
      Dim cft As Double = 1
      ' Diameters above 1270 reduce the toe term by 1270 / diameter; 1500 gives about 0.847.
      If PileDiam_CPT(i) > 1270 Then
        cft = 1270 / (PileDiam_CPT(i))
      End If

      Dim fz As Double = 0
      If sp > 0 Then
        ' Example: Ce * N 10 and sp equal to pa give 10^0.8 ≈ 6.31, so 0.59 * 6.31 * 101000 ≈
        ' 376000. Zero stress leaves the term at zero.
        fz = 0.59 * ((Ce * Nn * pa / sp) ^ 0.8) * sp * cft
      End If
      Dim Rst1 As Double = fz * PileAst_CPT(i)
      CPT_Rsv(i) = CPT_Rsv(i - 1) + Rst1

      If Save Then
        xDeclare.RsResults(i).Depth = PileDepth_CPT(i) * 100000
        xDeclare.RsResults(i).SPT_Nindex = Nn
        xDeclare.RsResults(i).SPT_Ce = Ce
        xDeclare.RsResults(i).EffStress = sp
        xDeclare.RsResults(i).ONeill_Beta = beta
        xDeclare.RsResults(i).ONeill_ft = cft
        xDeclare.RsResults(i).rs = fx
        xDeclare.RsResults(i).Ass = PileAs_CPT(i)
        xDeclare.RsResults(i).rs_Ass = xDeclare.RsResults(i - 1).rs_Ass + rs1 / 1000
        xDeclare.RsResults(i).rst = fz
        xDeclare.RsResults(i).Asst = PileAst_CPT(i)
        xDeclare.RsResults(i).rst_Asst = xDeclare.RsResults(i - 1).rst_Asst + Rst1 / 1000
        xDeclare.RsResults(i).Total_Rs = xDeclare.RsResults(i).rs_Ass + xDeclare.RsResults(i).rst_Asst
      End If

      If PileDepth_CPT(i) = Embedment Then
        f = PileAt_CPT(i)
        spt_stress = Nn
        ftb = cft
        r = sp
        Exit For
      End If
    Next

    Dim rt As Double = 0
    ' Toe resistance repeats the step formula using values captured at the embedment; without a
    ' match r is zero and so is the result.
    If r > 0 Then
      rt = 0.59 * ((Ce * spt_stress * pa / r) ^ 0.8) * r * ftb
    End If

    CPT_Rt(1) = rt * f
    If Save Then
      ReDim xDeclare.RtResults(1)
      xDeclare.RtResults(1).Depth = Embedment * 100000
      xDeclare.RtResults(1).SPT_Nindex = spt_stress
      xDeclare.RtResults(1).SPT_Ce = Ce
      xDeclare.RtResults(1).ONeill_ft = ftb
      xDeclare.RtResults(1).EffStress = r
      xDeclare.RtResults(1).rt = rt
      xDeclare.RtResults(1).At = f
      xDeclare.RtResults(1).Total_Rt = CPT_Rt(1) / 1000
    End If

  End Sub

  '-----------------------------------------------------------
  ' Save Pile Resistance Results
  '-----------------------------------------------------------
  Private Function Convert_CPT_Resistance() As Boolean
    ' Maps cumulative resistances from sounding depths onto mesh nodes 1..nPileZ by exact match or
    ' linear interpolation, and copies the toe value. Returns True on this path.
    ReDim Pile_Rsh(nPileZ)
    ReDim Pile_Rsv(nPileZ)
    ReDim Pile_Rt(1)
    Dim Depth As Double
    Dim DZ() As Double
    Dim RZ() As Double

    'Elements 1...nz
    For i As Integer = 1 To nPileZ
      Depth = xDeclare.Coord_Z(i) / 100000
      For j As Integer = 1 To nCPT
        ' Scans for the first cut depth at or below the node; entry 0 is zero, so a node above the
        ' first point interpolates from the surface.
        If PileDepth_CPT(j) < Depth Then Continue For
        If PileDepth_CPT(j) = Depth Then
          Pile_Rsh(i) = CPT_Rsh(j)
          Pile_Rsv(i) = CPT_Rsv(j)
          Exit For
        Else
          ReDim DZ(2)
          ReDim RZ(2)

          ' Pairs follow the (value, depth) convention; cumulative values at index 0 are zero.
          DZ(1) = CPT_Rsh(j - 1)
          DZ(2) = PileDepth_CPT(j - 1)

          RZ(1) = CPT_Rsh(j)
          RZ(2) = PileDepth_CPT(j)
          Pile_Rsh(i) = xDeclare.cMath.zCalc_Interpolate(DZ, RZ, Depth)

          DZ(1) = CPT_Rsv(j - 1)
          DZ(2) = PileDepth_CPT(j - 1)

          RZ(1) = CPT_Rsv(j)
          RZ(2) = PileDepth_CPT(j)
          Pile_Rsv(i) = xDeclare.cMath.zCalc_Interpolate(DZ, RZ, Depth)
          Exit For
        End If
      Next
    Next

    'Toe resistance
    Pile_Rt(1) = CPT_Rt(1)

    Convert_CPT_Resistance = True
  End Function

  ''' <summary>
  ''' Returns the stiffness area at mesh node iz as filled by Calc_Pile_Geometry_iz.
  ''' </summary>
  Friend Function Get_Pile_Asx(ByVal iz As Integer) As Double
    Get_Pile_Asx = PileAsx(iz)
  End Function

  ''' <summary>
  ''' Returns the toe area of the bottom node, the only node where PileAt is kept.
  ''' </summary>
  Friend Function Get_Pile_At() As Double
    Get_Pile_At = PileAt(nPileZ)
  End Function

  '-----------------------------------------------------------
  ' Get pile geometry properties
  '-----------------------------------------------------------
  Friend Function Get_Pile_Toe_Diameter() As Double
    'Get pile geometry properties using pile geometry
    Dim Answer As Double = 0
    ' Directly entered shapes take iPlG_Diam; other shapes take the diameter of the last profile
    ' row for a user-defined geometry, or the uniform diameter otherwise.
    Dim sPile_Geom_Method As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_Method, xDeclare.PileID, 0, 1)
    Dim sPile_Shape As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlS_XsecShape, xDeclare.PileID, 0, 1)
    Select Case sPile_Shape
      Case "User defined"
        Answer = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_Diam, xDeclare.PileID, 0, 1))
      Case Else
        If sPile_Geom_Method = "User defined" Then
          Dim n As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_nPat_Ax, xDeclare.PileID, 0, 1))
          Answer = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Diam_Ax, xDeclare.PileID, n, 1))
        Else
          Answer = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Diam, xDeclare.PileID, 0, 1))
        End If
    End Select

    Get_Pile_Toe_Diameter = Answer
  End Function

  ''' <summary>
  ''' Replaces CPT_U2 with pore pressure from the selected model. The hydrostatic model grows
  ''' linearly below a given depth; the non-hydrostatic model interpolates between entered points
  ''' and holds end values beyond them. Both multiply by the unit weight and its factor.
  ''' </summary>
  Private Sub Calc_Pore_Pressure_Model()
    Const iZone As Integer = xVariables.DataBlockEn.iCPT
    Dim index As Integer = 132
    Dim Assume_Hydrostatic_Pressure As Integer
    Dim sAns As String
    Dim VUnitWt As Double
    Dim Unitwt_Factor As Double

    ' A flag of 0 switches the data index that supplies the pore pressure model.
    Assume_Hydrostatic_Pressure = CInt(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iCPT_u2, iZone, 0, 1))
    If Assume_Hydrostatic_Pressure = 0 Then
      index = 131
    End If

    VUnitWt = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iU21q_UnitWt, iZone, 0, 1))
    Unitwt_Factor = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iU21q_UnitWt_C, iZone, 0, 1))

    sAns = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iUOP_Method, index, 0, 1)
    Select Case sAns
      Case "Hydrostatic"
        'Interpolate linearly between 2 points-top, bottom portions of layer
        Dim Zwt As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iUOP_Depth, index, 0, 1))
        Dim i As Integer
        Dim z As Double
        Dim dz As Double
        For i = 1 To nCPT
          z = CPT_Depth(i)
          Select Case z
            ' Points at or above Zwt get zero; below it, depth beyond Zwt times unit weight times
            ' factor, e.g. (5 - 2) * 9.81 * 1 = 29.43.
            Case Is <= Zwt
              CPT_U2(i) = 0
            Case Is > Zwt
              dz = z - Zwt
              CPT_U2(i) = dz * VUnitWt * Unitwt_Factor
          End Select
        Next

      Case "Non-Hydrostatic"
        'Interpolate linearly between 2 points-top, bottom portions of layer
        Dim nh As Integer
        Dim z() As Double
        Dim z1() As Double
        Dim u() As Double
        Dim i As Integer
        Dim j As Integer
        Dim dz1 As Double
        Dim dudz As Double
        Dim z2 As Double
        ' Entered values are multiplied by unit weight and factor, then interpolated over depth.
        nh = CInt(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iUOP_nPts, index, 0, 1))
        ReDim z(nh)
        ReDim z1(nh)
        ReDim u(nh)

        For i = 1 To nh
          z(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iUOP_Z, index, i, 1))
          z1(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iUOP_U, index, i, 1))
          u(i) = z1(i) * VUnitWt * Unitwt_Factor
        Next
        For j = 1 To nCPT
          z2 = CPT_Depth(j)
          Select Case z2
            ' Depths outside the entered range take the nearest end value.
            Case Is <= z(1)
              CPT_U2(j) = u(1)
            Case Is >= z(nh)
              CPT_U2(j) = u(nh)
            Case Else
              For i = 1 To nh - 1
                If z2 = z(i) Then
                  CPT_U2(j) = u(i)
                  Exit For
                ElseIf z2 > z(i) AndAlso z2 < z(i + 1) Then
                  ' Linear between bracketing points; values 10 at depth 2 and 30 at depth 4 give
                  ' 20 at depth 3.
                  dz1 = z2 - z(i)
                  dudz = (u(i + 1) - u(i)) / (z(i + 1) - z(i))
                  CPT_U2(j) = u(i) + dz1 * dudz
                  Exit For
                End If
              Next
          End Select
        Next
    End Select
  End Sub

  Private Function Get_Soil_Classification(ByVal Soil_Classification As String, ByVal nCPT As Integer) As Integer
    Dim qr As Integer
    If Soil_Classification = "As per Eslami-Fellenius" Then
      CPT_qt(nCPT) = xDeclare.cUniCone.Get_Eslami_Fellenius_qt(CPT_qc(nCPT), CPT_U2(nCPT), Cone_Ratio_Correction)
      CPT_qE(nCPT) = xDeclare.cUniCone.Get_Eslami_Fellenius_qE(CPT_qt(nCPT), CPT_U2(nCPT))
      CPT_Cs(nCPT) = xDeclare.cUniCone.Get_Eslami_Fellenius_Cs(CPT_qE(nCPT), CPT_fs(nCPT))
    Else
      Dim Depth As Double = CPT_Depth(nCPT)
      Dim LayerBot As Double
      Dim LayerTop As Double
      Dim i As Integer
      Dim GroupID As Integer
      Dim sAns2 As String
      For i = 1 To xDeclare.LayerInfo(0).Count
        If xDeclare.LayerInfo(i).Thickness > 0 Then
          LayerTop = xDeclare.LayerInfo(i).Depth_Top
          LayerBot = xDeclare.LayerInfo(i).Depth_Bot
          If Depth <= LayerBot Then
            GroupID = xDeclare.LayerInfo(i).GroupID
            sAns2 = xDeclare.cVariables.Get_Base_Variable(xVariables.LayerInfoEn.sSoilName, GroupID, 0, 1)
            Select Case sAns2
              Case "Sand", "Sandy Silt"
                CPT_Cs(nCPT) = 0.005
              Case Else
                CPT_Cs(nCPT) = 0.05
            End Select
            Exit For
          End If
        End If
      Next
    End If

    Dim QR100 As Integer = CInt(CPT_Cs(nCPT) * 1000)
    Select Case QR100
      Case 80
        qr = 1
      Case 50
        qr = 2
      Case 25
        qr = 3
      Case 15
        qr = 4
      Case 10
        qr = 5
      Case 4
        qr = 6
      Case 5
        qr = 7
    End Select

    Get_Soil_Classification = qr
  End Function

  '-----------------------------------------------------------
  ' Embedment of deepest segment (m)
  '-----------------------------------------------------------
  Friend Function Get_Pile_Embedment() As Double
    'Embedment of most deeply embedded pile element
    Dim GroupID As Integer = 0
    ' Finds the first tree entry named "frmPile" for its group. A "Uniform" geometry returns its
    ' embedment; otherwise it returns the largest profile depth, or -1 when the profile has no
    ' rows.
    Dim deepest_elevation As Double = -1.0#
    For i As Integer = 1 To xDeclare.TreeInfo(0).Count
      If xDeclare.TreeInfo(i).Name = "frmPile" Then
        GroupID = xDeclare.TreeInfo(i).GroupID
        Exit For
      End If
    Next
    Dim sAns As String = xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_Method, GroupID, 0, 1)
    If sAns = "Uniform" Then
      deepest_elevation = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_Embedment, GroupID, 0, 1))
    Else
      Dim nz As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_nPat_Ax, GroupID, 0, 1))
      For i As Integer = 1 To nz
        Dim elevation As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(xVariables.GeotechVariablesEn.iPlG_u_Zc, GroupID, i, 1))
        ' Ties also replace the kept value; ordering of profile rows does not matter for the
        ' maximum.
        If deepest_elevation <= elevation Then
          deepest_elevation = elevation
        End If
      Next
    End If

    Get_Pile_Embedment = deepest_elevation
  End Function

End Class
