' Stores cone penetration profiles and supplies coefficients for pile capacity methods.
' Get_Cone_Data_From_Batch must run first: it sizes and fills the per-point arrays that
' Get_Array_Value later returns as strings. The Eslami-Fellenius functions form a chain: qt is
' built from qc and U2, qE from qt, and Cs from qE and fs. A Cs value, from that chain or from
' Get_User_Defined_Cs, picks the low or high branch in the Schmertmann and LCPC functions at the
' 0.02 threshold. The Decourt functions and Get_User_Defined_Cs find the soil layer containing a
' depth in LayerInfo and read its soil name through cVariables variable 213.
Imports System.Threading

Public Class clsUniCone

    ''' <summary>
    ''' Set to True only after a batch load has finished.
    ''' </summary>
    Friend Cone_Data_Exist As Boolean = False
    ''' <summary>
    ''' Five parallel arrays indexed by the point number read from the batch text, not by reading
    ''' order. ReDim to the stored capacity k gives indices 0 through k.
    ''' </summary>
    Friend Cone_Depth_z() As Double
    Friend Cone_qc_z() As Double
    Friend Cone_fs_z() As Double
    Friend Cone_U2_z() As Double
    Friend Cone_N_z() As Double
    ''' <summary>
    ''' Base-10 logs of the fs values (3, 5, 8, 10) where the Cs zone boundaries pass qE = 1; 20 and
    ''' 30 are not used in this class.
    ''' </summary>
    Private Const Log3 As Double = 0.477121254719662 'Math.Log10(3)
    Private Const Log5 As Double = 0.698970004336019 'Math.Log10(5)
    Private Const Log8 As Double = 0.903089986991944 'Math.Log10(8)
    Private Const Log10 As Double = 1 'Math.Log10(10)
    Private Const Log20 As Double = 1.30102999566398 'Math.Log10(20)
    Private Const Log30 As Double = 1.47712125471966 'Math.Log10(30)

    Friend Function Get_Cone_Data_From_Batch() As Boolean
        Dim sDecimal As String
        Dim sGroup As String
        Dim i As Integer, n As Integer
        Dim vSplit() As String
        Dim s As String
        Dim j As Integer, k As Integer
        Dim bTmp As Boolean = False

        ' n is the number of stored batch rows. k is the array capacity and is raised to at least
        ' 1.
        n = CInt(cVariables.Get_Base_Variable(181, 191, 0, 1))
        k = CInt(cVariables.Get_Base_Variable(183, 191, 0, 1))
        If k < 1 Then
            k = 1
        End If
        ' ReDim discards earlier contents, so any point index a row never names stays at zero.
        ReDim Cone_Depth_z(k)
        ReDim Cone_qc_z(k)
        ReDim Cone_fs_z(k)
        ReDim Cone_U2_z(k)
        ReDim Cone_N_z(k)
        sGroup = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator
        sDecimal = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        For j = 1 To n
            s = cVariables.Get_Base_Variable(182, 191, j, 1)
            'adapt the stored decimal separator to the current culture
            Select Case sDecimal
                ' Every comma or dot becomes the culture's decimal separator, so stored numbers
                ' must carry no group separators. For example, "1,5" becomes "1.5" under a dot
                ' culture.
                Case "."
                    s = s.Replace(",", ".")
                Case ","
                    s = s.Replace(".", ",")
            End Select
            ' Each row holds repeated six-field records: index|depth|qc|fs|U2|N. The loop stops
            ' when the field after an N is empty, so a row must end with "|"; "1|0.5|2|3|4|5|"
            ' splits with a trailing empty field.
            vSplit = s.Split("|"c)
            i = 0
            Do
                ' The record's own index chooses the slot, so it must lie within 0 to the capacity
                ' read above.
                k = CInt(vSplit(i))
                i = i + 1
                Cone_Depth_z(k) = CDbl(vSplit(i))
                i = i + 1
                Cone_qc_z(k) = CDbl(vSplit(i))
                i = i + 1
                Cone_fs_z(k) = CDbl(vSplit(i))
                i = i + 1
                Cone_U2_z(k) = CDbl(vSplit(i))
                i = i + 1
                Cone_N_z(k) = CDbl(vSplit(i))
                i = i + 1
                If vSplit(i) = "" Then
                    Exit Do
                End If
            Loop
        Next j
        ' The result is True once parsing finishes; a bad number throws from CDbl or CInt before
        ' this point.
        bTmp = True
        Cone_Data_Exist = True
        Return bTmp
    End Function
    ''' <summary>
    ''' Adds pore pressure weighted by one minus the area ratio; qc = 5000, U2 = 200, Ratio_a = 0.8
    ''' gives 5040, and Ratio_a = 1 returns qc unchanged.
    ''' </summary>
    Friend Function Get_Eslami_Fellenius_qt(qc As Double, U2 As Double, Ratio_a As Double) As Double
        Dim Y As Double
        'Ratio_a can be between 0. and 1.
        'Get_Eslami_Fellenius_qt=qt in kPa
        Y = qc + U2 * (1 - Ratio_a)
        Return Y
    End Function
    Friend Function Get_Eslami_Fellenius_qE(qt As Double, U2 As Double) As Double
        'Get_Eslami_Fellenius_qE= qE in kPa
        Dim Y As Double
        ' Effective cone resistance, clamped so a U2 larger than qt yields zero.
        Y = qt - U2
        If Y < 0 Then
            Y = 0.0#
        End If
        Return Y
    End Function
    Friend Function Get_Eslami_Fellenius_Cs(qE As Double, fs As Double) As Double
        Dim Y As Double = 0.0#
        Dim Log_fs As Double, A0 As Double, A1 As Double, A3 As Double, A4 As Double
        ' qE is divided by 1,000,000 and fs by 1,000 before the zone tests, so the thresholds
        ' below apply to those scaled values.
        qE = qE / 1000000.0#
        fs = fs / 1000.0#
        ' A non-positive qE returns the top class at once, before any logarithm is taken.
        If qE <= 0.0# Then
            Y = 0.08
            Return Y
        End If
        If fs <= 12.0# And qE <= 1.0# Then
            Y = 0.08
            Return Y
        End If
        ' Each later test is qE <= (fs/x0)^slope, a straight line on log-log axes through qE = 1
        ' at fs = x0. Tests run in order and the first that passes wins, so Cs falls from 0.05 to
        ' 0.004. Example: fs = 20 gives A0 = 0.2386*0.301 = 0.0718, a bound of 1.18, so qE = 1.1
        ' returns 0.05.
        Log_fs = Math.Log10(fs)
        A0 = 0.238560627359831 * (Log_fs - Log10)
        If qE <= Math.Pow(10.0#, A0) Then
            Y = 0.05
            Return Y
        End If
        A1 = 0.47689218602446437 * (Log_fs - Log8)
        If qE <= Math.Pow(10.0#, A1) Then
            Y = 0.025
            Return Y
        End If
        A3 = 0.56541201032390587 * (Log_fs - Log5)
        If qE <= Math.Pow(10.0#, A3) Then
            Y = 0.015
            Return Y
        End If
        A4 = 0.5854903877100621 * (Log_fs - Log3)
        If qE <= Math.Pow(10.0#, A4) Then
            Y = 0.01
            Return Y
        End If
        Y = 0.004
        Return Y
    End Function
    ''' <summary>
    ''' Cs at or below 0.02 gives a factor that depends only on the depth-to-width ratio. Above
    ''' that, the factor is interpolated from fs using a table chosen by pile type.
    ''' </summary>
    Friend Function Get_Schmertmann_Kf_Coefficient(D_b_Ratio As Double, Pile_Type As String, Cs As Double, fs As Double) As Double
        'Khi_F(D_b_Ratio As Double) for 3 % <= Cs <= 6%
        Dim Y As Double = 1.0#
        If Cs <= 0.02 Then
            If D_b_Ratio <= 8.0# Then
                ' The two lines meet at D_b_Ratio = 8, where both give 2.5. The second line
                ' reaches 0.891 at 20, which the constant then holds.
                Y = 0.3125 * D_b_Ratio
            ElseIf D_b_Ratio > 8.0# And D_b_Ratio < 20.0# Then
                Y = 3.572666667 - D_b_Ratio * 0.134083333
            Else
                Y = 0.891
            End If
        Else
            Dim A As Double, B As Double
            Dim fs_X(2) As Double, fs_Y(2) As Double
            Select Case Pile_Type
                ' Only the exact strings "Concrete" and "Wood" use the first table; any other pile
                ' type uses the second.
                Case "Concrete", "Wood"
                    If fs <= 25000.0# Then
                        fs_X(1) = 0.0# : fs_Y(1) = 1.25
                        fs_X(2) = 25000.0# : fs_Y(2) = 1.0#
                    ElseIf fs > 25000.0# And fs <= 50000.0# Then
                        fs_X(1) = 25000.0# : fs_Y(1) = 1.0
                        fs_X(2) = 50000.0# : fs_Y(2) = 0.76
                    ElseIf fs > 50000.0# And fs <= 75000.0# Then
                        fs_X(1) = 50000.0# : fs_Y(1) = 0.76
                        fs_X(2) = 75000.0# : fs_Y(2) = 0.57
                    ElseIf fs > 75000.0# And fs <= 100000.0# Then
                        fs_X(1) = 75000.0# : fs_Y(1) = 0.57
                        fs_X(2) = 100000.0# : fs_Y(2) = 0.48
                    ElseIf fs > 100000.0# And fs <= 150000.0# Then
                        fs_X(1) = 100000.0# : fs_Y(1) = 0.48
                        fs_X(2) = 150000.0# : fs_Y(2) = 0.43
                    Else
                        fs_X(1) = 150000.0# : fs_Y(1) = 0.43
                        fs_X(2) = 200000.0# : fs_Y(2) = 0.38
                    End If
                Case Else
                    If fs <= 25000.0# Then
                        fs_X(1) = 0.0# : fs_Y(1) = 1.25
                        fs_X(2) = 25000.0# : fs_Y(2) = 0.975
                    ElseIf fs > 25000.0# And fs <= 50000.0# Then
                        fs_X(1) = 25000.0# : fs_Y(1) = 0.975
                        fs_X(2) = 50000.0# : fs_Y(2) = 0.707
                    ElseIf fs > 50000.0# And fs <= 75000.0# Then
                        fs_X(1) = 50000.0# : fs_Y(1) = 0.707
                        fs_X(2) = 75000.0# : fs_Y(2) = 0.5
                    ElseIf fs > 75000.0# And fs <= 100000.0# Then
                        fs_X(1) = 75000.0# : fs_Y(1) = 0.5
                        fs_X(2) = 100000.0# : fs_Y(2) = 0.363
                    ElseIf fs > 100000.0# And fs <= 150000.0# Then
                        fs_X(1) = 100000.0# : fs_Y(1) = 0.363
                        fs_X(2) = 150000.0# : fs_Y(2) = 0.277
                    Else
                        fs_X(1) = 150000.0# : fs_Y(1) = 0.277
                        fs_X(2) = 200000.0# : fs_Y(2) = 0.2
                    End If
            End Select
            ' Straight line through the two chosen breakpoints. For Concrete with fs = 60000: A =
            ' -0.19/25000, B = 1.14, Y = 0.684.
            A = (fs_Y(2) - fs_Y(1)) / (fs_X(2) - fs_X(1))
            B = fs_Y(1) - A * fs_X(1)
            Y = A * fs + B
            ' Extended lines can go negative at large fs, so the factor is floored at zero.
            If Y < 0 Then
                Y = 0.0#
            End If
        End If
        Return Y
    End Function
    ''' <summary>
    ''' Returns the shaft divisor factor and sets Jmax through ByRef as the matching cap. Jmax is
    ''' reset first, so the caller always receives a value from this call.
    ''' </summary>
    Friend Function Get_LCPC_Klcpc_Coefficient(qc As Double, Cs As Double, Pile_Type As String, Pile_Installation As String, ByRef Jmax As Double) As Double
        'LCPC method ... pages 30-31
        Dim Y As Double = 0.0#
        Jmax = 0.0#
        If Cs <= 0.02 Then
            ' Only the pair "Steel" with "Driven" selects these values; every other combination
            ' uses the Else table.
            If Pile_Type = "Steel" And Pile_Installation = "Driven" Then
                ' The comparisons are strict, so qc exactly at 5,000,000 or 12,000,000 falls into
                ' the middle band. The high-Cs branch below does the same at 1,000,000 and
                ' 5,000,000.
                If qc < 5000000.0# Then
                    Y = 0.008333333333333333
                    Jmax = 35000.0#
                ElseIf qc > 12000000.0# Then
                    Y = 0.005
                    Jmax = 120000.0#
                Else
                    Y = 0.005
                    Jmax = 80000.0#
                End If
            Else
                If qc < 5000000.0# Then
                    Y = 0.016666666666666666
                    Jmax = 35000.0#
                ElseIf qc > 12000000.0# Then
                    Y = 0.006666666666666667
                    Jmax = 120000.0#
                Else
                    Y = 0.01
                    Jmax = 80000.0#
                End If
            End If
        Else
            If Pile_Type = "Steel" And Pile_Installation = "Driven" Then
                If qc < 1000000.0# Then
                    Y = 0.03333333333333333
                    Jmax = 15000.0#
                ElseIf qc > 5000000.0# Then
                    Y = 0.008333333333333333
                    Jmax = 35000.0#
                Else
                    Y = 0.0125
                    Jmax = 35000.0#
                End If
            Else
                If qc < 1000000.0# Then
                    Y = 0.011111111111111112
                    Jmax = 15000.0#
                ElseIf qc > 5000000.0# Then
                    Y = 0.016666666666666666
                    Jmax = 35000.0#
                Else
                    Y = 0.025
                    Jmax = 35000.0#
                End If
            End If
        End If
        Return Y
    End Function
    Friend Function Get_LCPC_Clcpc_Coefficient(qc As Double, Cs As Double, Pile_Installation As String) As Double
        'Clcpc
        Dim Y As Double = 0.0#
        If Cs <= 0.02 Then
            'Bored
            If Pile_Installation = "Bored" Then
                If qc < 5000000.0# Then
                    Y = 0.2
                ElseIf qc > 12000000.0# Then
                    Y = 0.3
                Else
                    Y = 0.4
                End If
            Else
                If qc < 5000000.0# Then
                    Y = 0.4
                ElseIf qc > 12000000.0# Then
                    Y = 0.4
                Else
                    Y = 0.5
                End If
            End If
        Else
            'Bored
            If Pile_Installation = "Bored" Then
                If qc < 1000000.0# Then
                    Y = 0.4
                ElseIf qc > 5000000.0# Then
                    Y = 0.45
                Else
                    Y = 0.35
                End If
            Else
                If qc < 1000000.0# Then
                    Y = 0.5
                ElseIf qc > 5000000.0# Then
                    Y = 0.55
                Else
                    Y = 0.45
                End If
            End If
        End If
        Return Y
    End Function
    ''' <summary>
    ''' Returns the shaft factor for the layer containing Depth. Through ByRef Cs it also returns a
    ''' soil class code from 1 to 4, which is not a fraction like the Eslami-Fellenius Cs.
    ''' </summary>
    Friend Function Get_Decourt_Shaft_Alpha(Depth As Double, Installation As String, ByRef Cs As Double) As Double
        Dim Y As Double = 0.0#
        Cs = 0.0#
        Dim i As Integer
        ' LayerInfo(0).Count holds the layer count, and layers start at index 1. Zero-thickness
        ' layers are skipped.
        For i = 1 To LayerInfo(0).Count
            If LayerInfo(i).Thickness > 0 Then
                Dim dTop As Double, dBottom As Double
                dTop = LayerInfo(i).Depth_Top
                dBottom = LayerInfo(i).Depth_Bot
                ' Both ends are inclusive, so a depth on a shared boundary takes the lower-indexed
                ' layer because of Exit For.
                If Depth >= dTop AndAlso Depth <= dBottom Then
                    'Layer i contains the Depth
                    Dim gid As Integer
                    Dim soil As String
                    gid = LayerInfo(i).GroupID
                    soil = cVariables.Get_Base_Variable(213, gid, 0, 1)
                    ' "Driven" gives 1000 whatever the soil; for other installations an unknown
                    ' soil name gives 0.
                    Select Case Installation
                        Case "Driven"
                            Y = 1000.0#
                        Case Else
                            Select Case soil
                                Case "Sand"
                                    Y = 600.0#
                                Case "Sandy Silt"
                                    Y = 500.0#
                                Case "Clayey Silt"
                                    Y = 1000.0#
                                Case "Clay"
                                    Y = 1000.0#
                                Case Else
                                    Y = 0.0#
                            End Select
                    End Select
                    ' A soil name outside the four listed leaves Cs at the 0 set at entry.
                    Select Case soil
                        Case "Sand"
                            Cs = 1.0#
                        Case "Sandy Silt"
                            Cs = 2.0#
                        Case "Clayey Silt"
                            Cs = 3.0#
                        Case "Clay"
                            Cs = 4.0#
                    End Select
                    Exit For
                End If
            End If
        Next
        ' If no layer contains Depth, both the result and Cs stay 0.
        Return Y
    End Function
    ''' <summary>
    ''' Uses the same layer search as the shaft factor and picks a toe coefficient by installation
    ''' and soil name; an unknown soil or a depth outside every layer returns 0.
    ''' </summary>
    Friend Function Get_Decourt_Toe_K(Depth As Double, Installation As String) As Double
        Dim Y As Double = 0.0#
        Dim i As Integer
        For i = 1 To LayerInfo(0).Count
            If LayerInfo(i).Thickness > 0 Then
                Dim dTop As Double, dBottom As Double
                dTop = LayerInfo(i).Depth_Top
                dBottom = LayerInfo(i).Depth_Bot
                If Depth >= dTop AndAlso Depth <= dBottom Then
                    'Layer i contains the Depth
                    Dim gid As Integer
                    Dim soil As String
                    gid = LayerInfo(i).GroupID
                    soil = cVariables.Get_Base_Variable(213, gid, 0, 1)
                    Select Case Installation
                        Case "Driven"
                            Select Case soil
                                Case "Sand"
                                    Y = 325000.0#
                                Case "Sandy Silt"
                                    Y = 205000.0#
                                Case "Clayey Silt"
                                    Y = 165000.0#
                                Case "Clay"
                                    Y = 100000.0#
                                Case Else
                                    Y = 0.0#
                            End Select
                        Case Else
                            Select Case soil
                                Case "Sand"
                                    Y = 165000.0#
                                Case "Sandy Silt"
                                    Y = 115000.0#
                                Case "Clayey Silt"
                                    Y = 100000.0#
                                Case "Clay"
                                    Y = 80000.0#
                                Case Else
                                    Y = 0.0#
                            End Select
                    End Select
                    Exit For
                End If
            End If
        Next
        Return Y
    End Function
    ''' <summary>
    ''' Reads the shared cUniCone instance rather than this object, so it returns whatever that
    ''' instance last loaded. VarIDs 184 to 188 select depth, qc, fs, U2 and N; any other VarID
    ''' returns an empty string.
    ''' </summary>
    Friend Function Get_Array_Value(VarID As Integer, ArrayID As Integer) As String
        Dim Y As String = ""
        Select Case VarID
            Case 184
                Y = CStr(cUniCone.Cone_Depth_z(ArrayID))
            Case 185
                Y = CStr(cUniCone.Cone_qc_z(ArrayID))
            Case 186
                Y = CStr(cUniCone.Cone_fs_z(ArrayID))
            Case 187
                Y = CStr(cUniCone.Cone_U2_z(ArrayID))
            Case 188
                Y = CStr(cUniCone.Cone_N_z(ArrayID))
        End Select
        Return Y
    End Function
    ''' <summary>
    ''' Gives a Cs fraction by soil at Depth, using the same layer search; a depth outside every
    ''' layer returns 0.
    ''' </summary>
    Friend Function Get_User_Defined_Cs(Depth As Double) As Double
        Dim Y As Double = 0.0#
        Dim i As Integer
        For i = 1 To LayerInfo(0).Count
            If LayerInfo(i).Thickness > 0 Then
                Dim dTop As Double, dBottom As Double
                dTop = LayerInfo(i).Depth_Top
                dBottom = LayerInfo(i).Depth_Bot
                If Depth >= dTop AndAlso Depth <= dBottom Then
                    'Layer i contains the Depth
                    Dim gid As Integer
                    Dim soil As String
                    gid = LayerInfo(i).GroupID
                    soil = cVariables.Get_Base_Variable(213, gid, 0, 1)
                    Select Case soil
                        ' 0.005 sends the Schmertmann and LCPC functions down their Cs <= 0.02
                        ' branches, and 0.05 sends them down the other branch.
                        Case "Sand", "Sandy Silt"
                            Y = 0.005
                        Case Else
                            Y = 0.05
                    End Select
                    Exit For
                End If
            End If
        Next
        Return Y
    End Function
End Class
