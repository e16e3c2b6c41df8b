''' <summary>
''' Computes the one-dimensional consolidation settlement of a depth slice within a soil layer,
''' using one of three compressibility models chosen per layer. Get_Layers_Parameters reads a
''' layer's inputs through cVariables.Get_Base_Variable into the class fields and records the layer
''' in Last_LayerID, so Calc_All_Settlements rereads inputs only when the layer changes.
''' Initialize_Layer_Parameters clears that record so the next call reloads. For each slice
''' Calc_All_Settlements derives the preconsolidation stress, adjusts the two stresses, gets a
''' strain from Calc_Strain_Consolidation_sc and scales it by the slice size.
''' Validate_Settlement_Parameters loads the same fields to check the ordering of moduli and
''' indices, which also replaces the cached layer.
''' </summary>
Public Class clsSettlement

#Region " Declarations "

    ''' <summary>
    ''' Layer whose parameters are loaded; -1 means none, so the next Calc_All_Settlements call
    ''' reloads unless it is passed LayerID -1.
    ''' </summary>
    Dim Last_LayerID As Integer
    Dim Interpolate As Boolean
    ''' <summary>
    ''' Top_Depth is the origin of every interpolation offset d = Depth_m - Top_Depth.
    ''' </summary>
    Dim Top_Depth, Bot_Depth As Double
    ''' <summary>
    ''' Thickness divides each Bot - Top difference into a per-depth slope, e.g. Top_mc 10 and
    ''' Bot_mc 20 over Thickness 5 give Slope_mc 2, so at d = 2.5 the modulus number is 15.
    ''' </summary>
    Dim Thickness As Double
    ''' <summary>
    ''' One of the k constants below, or 0 when the layer's method text matches none of them, in
    ''' which case every strain is 0 and validation reports nothing.
    ''' </summary>
    Dim Method As Integer
    ''' <summary>
    ''' Janbu stress exponent, read only for the Janbu method: 0 selects the logarithmic form, 1 the
    ''' linear form and any other value the power form.
    ''' </summary>
    Dim jj As Double
    ''' <summary>
    ''' Set when OCR exceeds 1 or the margin exceeds 0 at either end; when False the
    ''' preconsolidation stress equals the initial stress.
    ''' </summary>
    Dim Preconsolidation As Boolean
    Dim Use_OCR As Boolean
    Dim Top_OCR, Bot_OCR, Slope_OCR As Double
    ''' <summary>
    ''' Left True unless OCR is chosen, so after loading exactly one of Use_OCR and Use_Margin is
    ''' on.
    ''' </summary>
    Dim Use_Margin As Boolean
    Dim Top_Margin, Bot_Margin, Slope_Margin As Double
    Dim Top_mc, Bot_mc, Slope_mc As Double
    Dim Top_mr, Bot_mr, Slope_mr As Double
    Dim Top_Ec, Bot_Ec, Slope_Ec As Double
    Dim Top_Er, Bot_Er, Slope_Er As Double
    Dim Top_e0, Bot_e0, Slope_e0 As Double
    ''' <summary>
    ''' Cc and Ccr have no slope fields because they are turned into the ratios CR and RR, whose
    ''' slopes are used instead.
    ''' </summary>
    Dim Top_Cc, Bot_Cc As Double
    Dim Top_Ccr, Bot_Ccr As Double
    Dim Top_CR, Bot_CR, Slope_CR As Double
    Dim Top_RR, Bot_RR, Slope_RR As Double

    ''' <summary>
    ''' Values stored in Method.
    ''' </summary>
    Const kJanbu As Integer = 1
    Const kConv_Non_Linear As Integer = 2
    Const kConv_Linear As Integer = 3

#End Region

#Region " Layer Parameters "

    Friend Sub Initialize_Layer_Parameters()
        Last_LayerID = -1
    End Sub

    Private Sub Get_Layers_Parameters(ByVal GroupID As Integer)
        'Retrieves the strain parameters from the base simulation variables.
        Dim d As String

        ' Flags are reset because fields persist from the previous layer; parameters not reloaded
        ' for the new method keep old numbers, but that method never reads them.
        Method = 0
        Interpolate = False
        Preconsolidation = False
        Use_OCR = False
        Use_Margin = True

        ' Without interpolation each Bot value below is set to its Top value with slope 0, so the
        ' parameter is constant through the layer.
        If cVariables.Get_Base_Variable(206, GroupID, 0, 1) = "Interpolate between top and bottom" Then
            Interpolate = True
        End If

        Top_Depth = cVariables.Get_Base_Variable(204, GroupID, 0, 1)
        Bot_Depth = cVariables.Get_Base_Variable(205, GroupID, 0, 1)
        Thickness = cVariables.Get_Base_Variable(203, GroupID, 0, 1)

        Select Case cVariables.Get_Base_Variable(701, GroupID, 0, 1)
            Case "Janbu j and modulus number"
                Method = kJanbu
            Case "Conventional E, e0, Cc, Cr"
                Method = kConv_Non_Linear
                ' The conventional method uses the logarithmic index form unless 703 reads
                ' "Linear", which switches to constant moduli.
                If cVariables.Get_Base_Variable(703, GroupID, 0, 1) = "Linear" Then
                    Method = kConv_Linear
                End If
        End Select

        If Method = kJanbu Then
            d = cVariables.Get_Base_Variable(702, GroupID, 0, 1)
            ' CDbl raises an exception if the text is not numeric.
            jj = CDbl(d)
        End If

        'Get OCR if applicable.
        If cVariables.Get_Base_Variable(704, GroupID, 0, 1) = "Use overconsolidation ratio, OCR" Then
            ' Choosing OCR turns off the margin, so the two preconsolidation inputs are never
            ' combined.
            Use_OCR = True
            Use_Margin = False
        End If

        If Use_OCR = True Then
            Top_OCR = cVariables.Get_Base_Variable(705, GroupID, 0, 1)
            If Interpolate = True Then
                Bot_OCR = cVariables.Get_Base_Variable(706, GroupID, 0, 1)
                Slope_OCR = (Bot_OCR - Top_OCR) / Thickness
            Else
                Bot_OCR = Top_OCR
                Slope_OCR = 0
            End If

            ' Either end being overconsolidated is enough, so a layer with OCR 1 at the top and 2
            ' at the bottom still gets the interpolated OCR along its depth.
            If Top_OCR > 1 Then
                Preconsolidation = True
            End If
            If Bot_OCR > 1 Then
                Preconsolidation = True
            End If

        End If

        'Get Preconsolidation Stress if applicable.  
        'Preconsolidation margin is expressed as an additional stress 
        'over present stress.
        If Use_Margin = True Then
            Top_Margin = cVariables.Get_Base_Variable(707, GroupID, 0, 1)
            If Interpolate = True Then
                Bot_Margin = cVariables.Get_Base_Variable(708, GroupID, 0, 1)
                Slope_Margin = (Bot_Margin - Top_Margin) / Thickness
            Else
                Bot_Margin = Top_Margin
                Slope_Margin = 0
            End If
            If Top_Margin > 0 Then
                Preconsolidation = True
            End If
            If Bot_Margin > 0 Then
                Preconsolidation = True
            End If

        End If

        'Get virgin modulus number if applicable
        If Method = kJanbu Then
            Top_mc = cVariables.Get_Base_Variable(711, GroupID, 0, 1)
            If Interpolate = True Then
                Bot_mc = cVariables.Get_Base_Variable(712, GroupID, 0, 1)
                Slope_mc = (Bot_mc - Top_mc) / Thickness
            Else
                Bot_mc = Top_mc
                Slope_mc = 0
            End If
        End If

        'Get recompression modulus number if applicable
        If Method = kJanbu Then
            Top_mr = cVariables.Get_Base_Variable(713, GroupID, 0, 1)
            If Interpolate = True Then
                Bot_mr = cVariables.Get_Base_Variable(714, GroupID, 0, 1)
                Slope_mr = (Bot_mr - Top_mr) / Thickness
            Else
                Bot_mr = Top_mr
                Slope_mr = 0
            End If
        End If

        'Get virgin modulus if applicable
        If Method = kConv_Linear Then
            Top_Ec = cVariables.Get_Base_Variable(717, GroupID, 0, 1)
            If Interpolate = True Then
                Bot_Ec = cVariables.Get_Base_Variable(718, GroupID, 0, 1)
                Slope_Ec = (Bot_Ec - Top_Ec) / Thickness
            Else
                Bot_Ec = Top_Ec
                Slope_Ec = 0
            End If
        End If

        'Get recompression modulus if applicable
        If Method = kConv_Linear Then
            Top_Er = cVariables.Get_Base_Variable(719, GroupID, 0, 1)
            If Interpolate = True Then
                Bot_Er = cVariables.Get_Base_Variable(720, GroupID, 0, 1)
                Slope_Er = (Bot_Er - Top_Er) / Thickness
            Else
                Bot_Er = Top_Er
                Slope_Er = 0
            End If
        End If

        ' e0 is read for every method because the non-linear method needs it to turn indices into
        ' ratios.
        Top_e0 = cVariables.Get_Base_Variable(209, GroupID, 0, 1)
        If Interpolate = True Then
            Bot_e0 = cVariables.Get_Base_Variable(210, GroupID, 0, 1)
            Slope_e0 = (Bot_e0 - Top_e0) / Thickness
        Else
            Bot_e0 = Top_e0
            Slope_e0 = 0
        End If

        'Get virgin compression ratio if applicable
        If Method = kConv_Non_Linear Then
            Top_Cc = cVariables.Get_Base_Variable(723, GroupID, 0, 1)
            Bot_Cc = cVariables.Get_Base_Variable(724, GroupID, 0, 1)
            If Interpolate = True Then
                ' CR = Cc / (1 + e0), e.g. Cc 0.3 with e0 0.5 gives 0.2; when interpolating, the
                ' ratio is interpolated between the two end ratios, not rebuilt from interpolated
                ' Cc and e0.
                Top_CR = Top_Cc / (1 + Top_e0)
                Bot_CR = Bot_Cc / (1 + Bot_e0)
                Slope_CR = (Bot_CR - Top_CR) / Thickness
            Else
                ' Here only the top Cc and e0 define the constant ratio, although Bot_Cc has been
                ' read.
                Top_CR = Top_Cc / (1 + Top_e0)
                Bot_CR = Top_CR
                Slope_CR = 0
            End If
        End If

        'Get recompression ratio if applicable
        If Method = kConv_Non_Linear Then
            Top_Ccr = cVariables.Get_Base_Variable(725, GroupID, 0, 1)
            Bot_Ccr = cVariables.Get_Base_Variable(726, GroupID, 0, 1)
            If Interpolate = True Then
                Top_RR = Top_Ccr / (1 + Top_e0)
                Bot_RR = Bot_Ccr / (1 + Bot_e0)
                Slope_RR = (Bot_RR - Top_RR) / Thickness
            Else
                Top_RR = Top_Ccr / (1 + Top_e0)
                Bot_RR = Top_RR
                Slope_RR = 0
            End If
        End If

        ' Recorded last, after every field is filled, so the cache key matches the loaded values.
        Last_LayerID = GroupID

    End Sub

#End Region

#Region " Strain Calculators and Subroutines"


    ''' <summary>
    ''' Returns the settlement of one slice as the model's strain times dDepth / 100, where FES
    ''' above IES means loading and below means unloading.
    ''' </summary>
    Friend Function Calc_All_Settlements( _
      ByVal LayerID As Integer, _
      ByVal Depth_m As Double, _
      ByVal IES As Double, _
      ByVal FES As Double, _
      ByVal dDepth As Integer) As Double


        Dim Layer_Settlement, Depth_Settlement, PS As Double
        Dim Fails(3) As Double
        Const kSetTot As Integer = 2


        ' Caching by layer lets successive slices of one layer skip rereading every input.
        If LayerID <> Last_LayerID Then
            Get_Layers_Parameters(LayerID)
        End If

        ' PS is derived from the IES passed in, before the shifts below alter it.
        PS = Calculate_Preconsolidation_Stress(Depth_m, IES)

        ' A negative stress is moved to 0 and the other shifted by the same amount, keeping the
        ' increment: IES -5 and FES 20 become 0 and 25, then 0.001 and 25.001 below.
        If IES < 0 Then
            FES = FES - IES
            IES = 0
        End If
        If FES < 0 Then
            IES = IES - FES
            FES = 0
        End If
        ' Zero stresses become 0.001 because the logarithmic forms take logs of stress ratios and
        ' divide by IES or PCS.
        If IES = 0 Then
            IES = 0.001
            FES = FES + 0.001
        End If
        If FES = 0 Then
            FES = 0.001
            IES = IES + 0.001
        End If
        ' Clamping PS between IES and FES splits loading into recompression from IES to PS and
        ' virgin compression from PS to FES; PS below IES gives pure virgin loading, above FES
        ' pure recompression. When unloading the clamp always ends at FES, and the unloading
        ' branches ignore PS anyway.
        If PS < IES Then
            PS = IES
        End If
        If PS > FES Then
            PS = FES
        End If

        Dim StressIncrement As Double = FES - IES
        ' Equal stresses, e.g. both 0, which became 0.001 each, settle nothing.
        If StressIncrement = 0 Then Return 0

        Fails(kSetTot) = Calc_Strain_Consolidation_sc(Depth_m, IES, FES, PS)

        ' E.g. a strain of 0.0125 with dDepth 10 gives 0.00125.
        Depth_Settlement = (Fails(kSetTot) * dDepth) / 100.0


        'Return final settlement.

        Layer_Settlement = Depth_Settlement

        Return Layer_Settlement
    End Function

    Private Function Calc_Strain_Immediate_si( _
     ByVal Depth_m As Double, _
     ByVal IES As Double, _
     ByVal FES As Double, _
     ByVal PS As Double) As Double

        'This routine is not used, but is included for future reference.

        Dim StrainImmediate As Double
        StrainImmediate = 0
        Return StrainImmediate
    End Function

    ''' <summary>
    ''' Strain is positive for loading and negative for unloading, with each parameter taken at
    ''' depth d below Top_Depth when interpolating.
    ''' </summary>
    Private Function Calc_Strain_Consolidation_sc( _
     ByVal Depth_m As Double, _
     ByVal IES As Double, _
     ByVal FES As Double, _
     ByVal PCS As Double) As Double


        Dim StrainConsolidation As Double = 0D
        ' The Janbu linear and power forms divide stresses by Units; the log form needs no scaling
        ' because it uses only ratios.
        Dim Units As Integer = 100000
        Dim d As Double

        d = Depth_m - Top_Depth

        If Method = kJanbu Then
            Dim Virgin_mc, Recom_mr As Double

            Virgin_mc = Top_mc
            Recom_mr = Top_mr
            If Interpolate = True Then
                ' Interpolated values, e.g. Top_mc 10 and Slope_mc 2 at d 2.5 give 15.
                Virgin_mc = (d * Slope_mc) + Top_mc
                Recom_mr = (d * Slope_mr) + Top_mr
            End If

            'NOTE: all stresses and layer units must be consistent.
            'Both are in meters.
            '   mi or mr = kPa or Tnef/m ^ (2/j)

            Select Case jj
                ' Log form: strain = ln(FES/PCS)/mc + ln(PCS/IES)/mr, and a modulus number of zero
                ' or less drops its term.
                Case 0
                    'mc and mr in terms of pressure in log domain
                    'both loading and reloading contribute in strain
                    If FES > IES Then
                        'Loading to higher stress
                        If Virgin_mc > 0 Then
                            StrainConsolidation = Math.Log(FES / PCS) / Virgin_mc
                        End If
                        If Recom_mr > 0 Then
                            StrainConsolidation = StrainConsolidation + Math.Log(PCS / IES) / Recom_mr
                        End If
                    ElseIf FES < IES Then
                        'Unloading
                        If Recom_mr > 0 Then
                            StrainConsolidation = Math.Log(FES / IES) / Recom_mr
                        End If
                    Else
                        StrainConsolidation = 0
                    End If

                Case 1
                    If FES > IES Then
                        'Loading to higher stress
                        If Virgin_mc > 0 Then
                            ' E.g. FES 200, PCS 150, IES 100: strain is (50/mc + 50/mr) / 100000.
                            StrainConsolidation = ((FES - PCS) / Virgin_mc) / Units
                        End If
                        If Recom_mr > 0 Then
                            StrainConsolidation = StrainConsolidation + ((PCS - IES) / Recom_mr) / Units
                        End If
                    ElseIf FES < IES Then
                        'Unloading
                        If Recom_mr > 0 Then
                            StrainConsolidation = ((FES - IES) / Recom_mr) / Units
                        End If
                    Else
                        StrainConsolidation = 0
                    End If
                Case Else
                    If FES > IES Then
                        'Loading to higher stress
                        If Virgin_mc > 0 Then
                            ' Power form: ((FES/Units)^j - (PCS/Units)^j)/(mc*j) plus the same
                            ' with PCS, IES and mr, i.e. the linear form's increments generalized
                            ' to exponent j.
                            StrainConsolidation = (((FES / Units) ^ jj) - ((PCS / Units) ^ jj)) / (Virgin_mc * jj)
                        End If
                        If Recom_mr > 0 Then
                            StrainConsolidation = StrainConsolidation + (((PCS / Units) ^ jj) - ((IES / Units) ^ jj)) / (Recom_mr * jj)
                        End If
                    ElseIf FES < IES Then
                        'Unloading
                        If Recom_mr > 0 Then
                            StrainConsolidation = (((FES / Units) ^ jj) - ((IES / Units) ^ jj)) / (Recom_mr * jj)
                        End If
                    Else
                        StrainConsolidation = 0
                    End If
            End Select

        End If

        If Method = kConv_Linear Then
            Dim Virgin_Eo, Recom_Er As Double

            Virgin_Eo = Top_Ec
            Recom_Er = Top_Er
            If Interpolate = True Then
                Virgin_Eo = (d * Slope_Ec) + Top_Ec
                Recom_Er = (d * Slope_Er) + Top_Er
            End If

            'NOTE: all stresses and layer units must be consistent.
            'Both are in meters.
            'Virgin_Eo = kPa

            If FES > IES Then
                'Loading to higher stress
                If Virgin_Eo > 0 Then
                    ' E.g. FES 200, PCS 150, IES 100, Ec 5000, Er 20000: 50/5000 + 50/20000 =
                    ' 0.0125.
                    StrainConsolidation = (FES - PCS) / Virgin_Eo
                End If
                If Recom_Er > 0 Then
                    StrainConsolidation = StrainConsolidation + ((PCS - IES) / Recom_Er)
                End If
            ElseIf FES < IES Then
                'Unloading
                If Recom_Er > 0 Then
                    StrainConsolidation = (FES - IES) / Recom_Er
                End If
            Else
                StrainConsolidation = 0
            End If

        End If

        ' Unlike the other methods the ratios aren't tested for being positive; e.g. CR 0.2, IES
        ' 100, PCS 100, FES 200 give 0.2*log10(2) + 0, about 0.0602.
        If Method = kConv_Non_Linear Then
            Dim Virgin_CR, Recom_RR As Double

            Virgin_CR = Top_CR
            Recom_RR = Top_RR
            If Interpolate = True Then
                Virgin_CR = (d * Slope_CR) + Top_CR
                Recom_RR = (d * Slope_RR) + Top_RR
            End If

            'NOTE: all stresses and layer units must be consistent.
            'Both are in meters.

            If FES > IES Then
                'Loading to higher stress
                StrainConsolidation = Virgin_CR * Math.Log10(FES / PCS)
                StrainConsolidation = StrainConsolidation + Recom_RR * Math.Log10(PCS / IES)
            ElseIf FES < IES Then
                'Unloading
                StrainConsolidation = Recom_RR * Math.Log10(FES / IES)
            Else
                StrainConsolidation = 0
            End If

        End If

        Return StrainConsolidation
    End Function

    Private Function Calc_Strain_Secondary_ss( _
     ByVal Depth_m As Double) As Double

        Dim StrainSecondary As Double
        'This subroutine is not used.  It is included
        'for future reference.

        StrainSecondary = 0
        Return StrainSecondary
    End Function

    ''' <summary>
    ''' Returns the stress the soil is treated as already having carried: IES times OCR, or IES plus
    ''' the margin, e.g. IES 100 with OCR 1.5 gives 150, with margin 30 gives 130.
    ''' </summary>
    Private Function Calculate_Preconsolidation_Stress( _
        ByVal Depth_m As Double, _
        ByVal IES As Double) As Double

        Dim StressPreConsolidation As Double
        StressPreConsolidation = IES
        If Preconsolidation = False Then Return StressPreConsolidation
        Dim StressOCR As Double = 0D
        Dim StressMargin As Double = 0D
        Dim d As Double


        d = Depth_m - Top_Depth

        ' Only one of StressOCR and StressMargin is computed, because loading sets exactly one of
        ' the two flags.
        If Use_OCR = True Then
            If Interpolate = False Then
                StressOCR = (Top_OCR * IES)
            Else
                Dim OCR As Double
                OCR = (d * Slope_OCR) + Top_OCR
                StressOCR = (OCR * IES)
            End If
        End If

        If Use_Margin = True Then
            If Interpolate = False Then
                StressMargin = Top_Margin + IES
            Else
                Dim margin As Double
                margin = (d * Slope_Margin) + Top_Margin
                StressMargin = margin + IES
            End If
        End If

        If Use_Margin = True Then
            StressPreConsolidation = StressMargin
        Else
            StressPreConsolidation = StressOCR
        End If
        Return StressPreConsolidation
    End Function

    ''' <summary>
    ''' Returns "" when the checks pass or the layer has no positive Thickness, otherwise a message
    ''' naming the layer from variable 201; since the method codes exclude each other, at most one
    ''' check can fire.
    ''' </summary>
    Friend Function Validate_Settlement_Parameters(ByVal GroupID As Integer) As String
        Dim s, LayerText, GroupName As String

        'Validates the strain parameters of the selected Base simulation layer.
        'Returns any error message to be evaluated by the caller

        s = ""
        LayerText = ""
        GroupName = ""
        ' Loading here also sets Last_LayerID, so the cache then holds this group for later
        ' settlement calls.
        Call Get_Layers_Parameters(GroupID)
        If Thickness <= 0 Then Return s

        GroupName = "'" & cVariables.Get_Base_Variable(201, GroupID, 0, 1) & "'"

        LayerText = ""
        LayerText = LayerText & "Invalid compressibility parameters in layer " & GroupName & ".  "
        ' Top and bottom are both tested. Without interpolation the bottom values equal the top
        ' ones, except Bot_Cc and Bot_Ccr, which are then unused and so tested only when interpolating.
        If Method = kJanbu AndAlso (Top_mr < Top_mc Or Bot_mr < Bot_mc) Then
            s = LayerText
            s = s & "The recompression modulus number can't be smaller than the virgin modulus number.  "
            s = s & "Revise soil parameters before proceding."
        End If
        If Method = kConv_Linear AndAlso (Top_Er < Top_Ec Or Bot_Er < Bot_Ec) Then
            s = LayerText
            s = s & "The recompression modulus can't be smaller than the compression modulus.  "
            s = s & "Revise soil parameters before proceding."
        End If
        If Method = kConv_Non_Linear AndAlso (Top_Ccr > Top_Cc Or (Interpolate AndAlso Bot_Ccr > Bot_Cc)) Then
            s = LayerText
            s = s & "The recompression index can't be larger than the compression index.  "
            s = s & "Revise soil parameters before proceding."
        End If

        Return s
    End Function

#End Region


End Class
