' Simulates pile load tests from the shared analysis state and builds load-settlement curves from
' the per-mesh resistance values RuRs or False_RuRs, the mesh table MeshInfo and the layer t-z and
' q-z groups. Both routines first lay out a grid of toe displacements that is fine near zero and
' coarser further out. Each displacement is turned into a toe resistance, then the mesh is walked
' segment by segment, adding shaft friction and elastic shortening. The head-down routine walks
' from the toe up to the head. The bidirectional routine walks up from the toe to a cell depth and
' separately down from the head to it, then matches the two curves. Each result row is written
' through CalculationInfo(1) and Set_Data_To_tResults, so RuRs, MeshInfo and the pile list must
' already be filled before either routine is called.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class clsAnalysis

	'************************************************************************************************************************
	Private Sub c04_Load_Test_Simulation_Head_Down()
		'************************************************************************************************************************

		cAdmin.AppLog.Add("...Load_Test_Simulation_Head_Down()")

		Dim z_Max As Double
		Dim L As Double
		Dim zs() As Double
		Dim dZ As Double
		Dim Error_Offset As Double
		Dim Include_Isw As Boolean
		Dim T As Integer
		Dim q As Integer
		Dim iMesh As Integer
		Dim Imax As Integer
		Dim ntz() As Double
		Dim tz() As Double
		Dim Iload As Integer
		Dim z() As Double
		Dim Q_z() As Double
		Dim load() As Double
		Dim D() As Double

		xDeclare.Progress(1).Process = "Loading Test Simulation (Head-Down)..."
		Cancel = frmProgress.Update_Progress(False)

		' Base variable 162 bounds the displacement grid: nonpositive values fall back to 25 and
		' larger ones are capped at 1000, which also bounds the size of zs.
		z_Max = CDbl(xDeclare.cVariables.Get_Base_Variable(162, 110, 0, 1))
		If z_Max <= 0 Then z_Max = 25
		If z_Max > 1000 Then z_Max = 1000

		'//Include the ISW Effect ??...
		Include_Isw = False
		' The ISW selection switches the resistance source below from RuRs to False_RuRs.
		If (xDeclare.cVariables.Get_Base_Variable(841, 110, 0, 1) = "Include") Then
			Include_Isw = True
		End If

		'//Calculating Maximum Meshing Points from L=0 to Zmax
		Cancel = frmProgress.Update_Progress(False)
		' zs holds toe displacements, and the +30 leaves room for the fine leading entries.
		' Entries 1 to 6 are zero (2 to 6 are refilled after the main loop), then steps of 0.01,
		' 0.02, 0.04 and 0.2 give 0.01-0.03, 0.05-0.09, 0.13, 0.17 and 0.37-0.77, and entry 18 is
		' 1.
		dZ = 1
		Imax = CInt(z_Max / dZ) + 30
		ReDim zs(Imax)
		zs(1) = 0
		For T = 2 To 6
			zs(T) = 0
		Next T
		For T = 7 To 9
			zs(T) = zs(T - 1) + (dZ / 100)
		Next T
		For T = 10 To 12
			zs(T) = zs(T - 1) + (dZ / 50)
		Next T
		For T = 13 To 14
			zs(T) = zs(T - 1) + (dZ / 25)
		Next T
		For T = 15 To 17
			zs(T) = zs(T - 1) + (dZ / 5)
		Next T

		zs(18) = dZ
		q = 19
		' From entry 19 the step starts at 1 and widens at 30, 40, 50, 70, 100, 200, 300 and 500.
		' The exit test comes before the step update, so the last value can pass z_Max; with z_Max
		' = 25 the loop ends at zs(42) = 25 with Imax = 42.
		Do
			zs(q) = zs(q - 1) + dZ
			If zs(q) >= z_Max Then Exit Do
			If zs(q) >= 30 Then dZ = 2
			If zs(q) >= 40 Then dZ = 2.5
			If zs(q) >= 50 Then dZ = 5
			If zs(q) >= 70 Then dZ = 10
			If zs(q) >= 100 Then dZ = 25
			If zs(q) >= 200 Then dZ = 50
			If zs(q) >= 300 Then dZ = 100
			If zs(q) >= 500 Then dZ = 250
			q += 1
			Imax = q
		Loop

		'//Find where load point has to be...
		For T = 1 To Imax
			' The first value at or above z_Max is clamped to z_Max and becomes the last grid
			' point; for example, z_Max = 35 gives ...30, 32, 34, 36, and 36 becomes 35.
			If zs(T) >= z_Max Then
				zs(T) = z_Max
				Imax = T
				Exit For
			End If
		Next T

		Cancel = frmProgress.Update_Progress(False)
		'//Running Analysis...
		q = xDeclare.PileList(1).DepthID

		'Calculating tz at the Toe...
		ReDim tz(q)
		L = 0
		If Include_Isw Then
			' tz(T) is the resistance picked up across mesh segment T, the drop in the cumulative
			' value between nodes T-1 and T; L, the value at the toe node q, scales the toe q-z
			' curve.
			For T = 2 To q
				tz(T) = False_RuRs(T - 1) - False_RuRs(T)
			Next T
			L = False_RuRs(q)
		Else
			For T = 2 To q
				tz(T) = RuRs(T - 1) - RuRs(T)
			Next T
			L = RuRs(q)
		End If

		Cancel = frmProgress.Update_Progress(False)
		'//Calculate value of tz at Load Point
		ReDim ntz(Imax)
		' The toe layer's q-z group maps each grid displacement to a normalized toe resistance,
		' which is scaled by L into ntz.
		T = MeshInfo(q).ZLn
		Iload = xDeclare.LayerInfo(T).qzGroup
		ntz(1) = 0
		For iMesh = 1 To Imax
			Dim tmp_A As Double = xDeclare.cFunction_Action.Calc_tz_qz_Resistance(Iload, zs(iMesh))
			ntz(iMesh) = tmp_A * L
		Next iMesh

		Cancel = frmProgress.Update_Progress(False)
		ReDim z(Imax)
		ReDim load(Imax)
		ReDim Q_z(Imax)
		ReDim D(Imax)
		z(1) = 0
		load(1) = 0
		Q_z(1) = 0
		D(1) = 0

		'Calculating Pile Head Load-Settlement...
		For Iload = 2 To Imax
			Dim dtz As Double = 0
			Dim dZ1 As Double = zs(Iload)
			Dim dtz1 As Double = ntz(Iload)

			For iMesh = q To 2 Step -1
				T = MeshInfo(iMesh).ZLn
				Dim nIload As Integer = xDeclare.LayerInfo(T).tzGroup
				Dim tmp_a As Double = xDeclare.cFunction_Action.Calc_tz_qz_Resistance(nIload, dZ1)
				dtz = tz(iMesh) * tmp_a
				dtz1 = dtz1 + dtz
				Dim Qz1 As Double = xDeclare.cPile_Resistance.Calc_Pile_Compression(iMesh, dtz1)
				Dim dL As Double = MeshInfo(iMesh).Z - MeshInfo(iMesh - 1).Z
				Dim dS As Double = (Qz1 * dL) / 100
				dZ1 = dZ1 + dS
			Next iMesh
			' Q_z and D are the head load and head displacement; z keeps the friction part (head
			' load minus toe load) and load keeps the shortening part (head minus toe
			' displacement).
			Q_z(Iload) = dtz1
			D(Iload) = dZ1
			z(Iload) = Q_z(Iload) - ntz(Iload)
			load(Iload) = D(Iload) - zs(Iload)
		Next Iload

		' Rows 2 to 6 share zero toe displacement, so their friction is replaced by even steps up
		' to row 7: z(7) = 12 gives Error_Offset = 2 and z(2..6) = 2, 4, 6, 8, 10.
		Error_Offset = z(7) / 6
		For Iload = 2 To 6
			z(Iload) = z(Iload - 1) + Error_Offset
			Dim tz_Offset As Double = z(Iload)
			Dim Q_Offset As Double = load(7)

			' Walk down from node 2, removing each segment's friction, evaluated at load(7), until
			' none is left, and add the shortening under the remaining load to the load(Iload)
			' from the main loop.
			For iMesh = 2 To q
				Dim dL As Double = MeshInfo(iMesh).Z - MeshInfo(iMesh - 1).Z
				T = MeshInfo(iMesh).ZLn
				Dim nIload As Integer = xDeclare.LayerInfo(T).tzGroup
				Dim tmp_a As Double = xDeclare.cFunction_Action.Calc_tz_qz_Resistance(nIload, Q_Offset)
				tz_Offset -= tz(iMesh) * tmp_a
				If tz_Offset < 0 Then tz_Offset = 0
				Dim dQz As Double = xDeclare.cPile_Resistance.Calc_Pile_Compression(iMesh, tz_Offset)
				Dim dS As Double = (dQz * dL) / 100
				load(Iload) += dS
			Next iMesh

			' For these rows the head load and displacement become the interpolated friction and
			' the accumulated shortening.
			Q_z(Iload) = z(Iload)
			D(Iload) = load(Iload)
		Next Iload

		Cancel = frmProgress.Update_Progress(False)
		Cancel = frmProgress.Update_Progress(False)

		' A single CalculationInfo record is reused: its fixed fields are set once, and each row
		' rewrites CalcID and Value before each store.
		ReDim xDeclare.CalculationInfo(1)

		xDeclare.CalculationInfo(1).MethodID = M1
		xDeclare.CalculationInfo(1).MeshT = Analysis_Period
		xDeclare.CalculationInfo(1).XYID = 1
		xDeclare.CalculationInfo(1).GroupID = xDeclare.PileID
		xDeclare.CalculationInfo(1).MeshZ = 0

		' Each grid row stores its index and six series under result IDs 330 to 336.
		For q = 1 To Imax
			xDeclare.CalculationInfo(1).CalcID = 330 : xDeclare.CalculationInfo(1).Value = q : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 331 : xDeclare.CalculationInfo(1).Value = Q_z(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 332 : xDeclare.CalculationInfo(1).Value = z(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 334 : xDeclare.CalculationInfo(1).Value = ntz(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 335 : xDeclare.CalculationInfo(1).Value = zs(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 333 : xDeclare.CalculationInfo(1).Value = D(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 336 : xDeclare.CalculationInfo(1).Value = load(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
		Next q

	End Sub


	'************************************************************************************************************************
	Private Sub c04_Load_Test_Simulation_Head_Down_OLD()
		'************************************************************************************************************************

	End Sub


	''' <summary>
	''' Simulates a bidirectional cell test with the cell at node Iupper. The lower segment is
	''' pushed down against toe and shaft resistance, and the upper segment is pushed up against
	''' shaft resistance plus the optional pile weight; the two curves are then cut to a common
	''' length.
	''' </summary>
	Private Sub c05_Load_Test_Simulation_O_Cell()

		cAdmin.AppLog.Add("...Load_Test_Simulation_O_Cell()")

		Dim L As Double
		Dim DoNonLinear As Boolean
		Dim dZ As Double
		Dim z_Max As Double
		Dim Mesh_Max As Double
		Dim Include_Isw As Boolean
		Dim FindLoadPoint As Integer
		Dim TopLoadPoint As Integer
		Dim Iload As Integer
		Dim T As Integer
		Dim q As Integer
		Dim n As Integer
		Dim a As Double
		Dim Iupper As Integer
		Dim Ibottom As Integer
		Dim OffsetTop As Double
		Dim DepthTop As Integer
		Dim qzGroup As Integer
		Dim Max_Load As Double
		Dim tz1 As Double

		Dim tz() As Double
		Dim Pile_W() As Double
		Dim s() As Double
		Dim qz_Bottom() As Double
		Dim tz_Bottom() As Double
		Dim tz_Top() As Double
		Dim qz_Top() As Double
		Dim dS_Bottom() As Double
		Dim dtz_Bottom() As Double
		Dim Tcalc() As Double
		Dim ElasD() As Double
		Dim Wt() As Double
		Dim dS_Top() As Double
		Dim s_Top() As Double
		Dim Q_Top() As Double

		xDeclare.Progress(1).Process = "Loading Test Simulation (Bidirectional)..."
		Cancel = frmProgress.Update_Progress(False)

		FindLoadPoint = 0
		TopLoadPoint = 0
		z_Max = CDbl(xDeclare.cVariables.Get_Base_Variable(162, 110, 0, 1))
		' OffsetTop is kept between 0 and the embedment, then scaled by 100000 into the integer
		' units of MeshInfo.Z used in the depth search.
		OffsetTop = CDbl(xDeclare.cVariables.Get_Base_Variable(165, 110, 0, 1))
		If z_Max <= 0 Then z_Max = 25
		If z_Max > 1000 Then z_Max = 1000
		If OffsetTop <= 0 Then OffsetTop = 0
		If OffsetTop > xDeclare.Pile_Embedment Then OffsetTop = xDeclare.Pile_Embedment
		OffsetTop = OffsetTop * 100000
		DepthTop = CInt(OffsetTop)

		'//Include the ISW Effect ??...
		Include_Isw = False
		If (xDeclare.cVariables.Get_Base_Variable(841, 110, 0, 1) = "Include") Then
			Include_Isw = True
		End If

		DoNonLinear = False
		' Base variable 166 enables the pile-weight terms; with it off, Pile_W stays zero and Wt
		' reports 0.
		If (xDeclare.cVariables.Get_Base_Variable(166, 110, 0, 1) = "Include") Then
			DoNonLinear = True
		End If

		Cancel = frmProgress.Update_Progress(False)

		'//Find the maximum layer from where calculations start
		Ibottom = xDeclare.PileList(1).DepthID

		ReDim tz(Ibottom)
		L = 0
		If Include_Isw Then
			For T = 2 To Ibottom
				tz(T) = False_RuRs((T - 1)) - False_RuRs(T)
			Next T
			L = False_RuRs(Ibottom)
		Else
			For T = 2 To Ibottom
				tz(T) = RuRs((T - 1)) - RuRs(T)
			Next T
			L = RuRs(Ibottom)
		End If

		Cancel = frmProgress.Update_Progress(False)

		Iupper = Ibottom
		' Iupper is the deepest node at or above the cell depth; if no node qualifies, it stays at
		' Ibottom.
		For T = Ibottom To 1 Step -1
			If MeshInfo(T).Z <= DepthTop Then
				Iupper = T
				Exit For
			End If
		Next T

		Cancel = frmProgress.Update_Progress(False)

		'Calculating Pile Head Load-Settlement...
		a = 0
		ReDim Pile_W(Iupper)
		tz1 = 0

		' Each segment's weight is density times Gravity times Get_Pile_Asx times segment length
		' (Z divided back by 100000), over 1000. The density drops by Water_Density where the pore
		' value at the node is positive. n picks PoreT(1) when Analysis_Period is 0 and PoreT(2)
		' otherwise, and a sums the weights.
		If DoNonLinear Then
			n = 2
			If Analysis_Period = 0 Then n = 1

			Dim Pile_Liq_Lim As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(811, xDeclare.PileID, 0, 1))

			For Iload = 2 To Iupper

				Dim a1 As Double = 0

				Dim dPore As Double = xDeclare.cUser_Results.Get_Pore_From_tResults(PoreT(n), MeshInfo(Iload).Z)
				If dPore <= 0 Then
					a1 = Pile_Liq_Lim
				Else
					a1 = Pile_Liq_Lim - Water_Density
				End If

				Dim asx As Double = xDeclare.cPile_Resistance.Get_Pile_Asx(Iload)
				Dim AZ As Double = (MeshInfo(Iload).Z - MeshInfo(Iload - 1).Z) / 100000
				Dim dTempPore As Double = a1 * Gravity * asx * AZ
				dTempPore = dTempPore / 1000

				a += dTempPore
				Pile_W(Iload) = dTempPore
				If Iload = Iupper Then
					If dPore > 0 Then tz1 = (dPore * asx) / 1000
				End If
			Next
		End If
		Cancel = frmProgress.Update_Progress(False)

		'****************************************************************
		'//Calculating Maximum Meshing Points from L=0 to Zmax
		'****************************************************************
		Mesh_Max = 1000
		dZ = 1
		' This is the same graded grid as the head-down routine, but with steps of 1/45, 1/15 and
		' 0.2 before s(10) = 1. It is built out to 1000 and then cut at z_Max, and T ends as the
		' last index.
		T = CInt(Mesh_Max / dZ) + 15

		ReDim s(T)
		s(1) = 0

		For q = 2 To 4
			s(q) = s(q - 1) + (dZ / 45)
		Next q

		For q = 5 To 6
			s(q) = s(q - 1) + (dZ / 15)
		Next q

		For q = 7 To 9
			s(q) = s(q - 1) + (dZ / 5)
		Next q

		s(10) = dZ
		Iload = 11
		Do
			s(Iload) = s(Iload - 1) + dZ
			If s(Iload) >= Mesh_Max Then Exit Do
			If s(Iload) >= 30 Then dZ = 2
			If s(Iload) >= 40 Then dZ = 2.5
			If s(Iload) >= 50 Then dZ = 5
			If s(Iload) >= 70 Then dZ = 10
			If s(Iload) >= 100 Then dZ = 25
			If s(Iload) >= 200 Then dZ = 50
			If s(Iload) >= 300 Then dZ = 100
			If s(Iload) >= 500 Then dZ = 250
			Iload += 1
			T = Iload
		Loop

		'//Find where load point has to be...
		For Iload = 1 To T
			If s(Iload) >= z_Max Then
				s(Iload) = z_Max
				T = Iload
				Exit For
			End If
		Next Iload

		Cancel = frmProgress.Update_Progress(False)

		'//Calculating tz at the Toe...
		ReDim tz_Bottom(T)
		ReDim qz_Bottom(T)

		' Toe resistance for each grid displacement comes from the toe layer's q-z group, scaled
		' by L.
		n = MeshInfo(Ibottom).ZLn

		qzGroup = xDeclare.LayerInfo(n).qzGroup

		tz_Bottom(1) = 0
		For Iload = 1 To T

			If s(Iload) > z_Max Then
				Exit For
			End If

			FindLoadPoint = Iload
			qz_Bottom(Iload) = s(Iload)
			Dim tmp_a As Double = xDeclare.cFunction_Action.Calc_tz_qz_Resistance(qzGroup, qz_Bottom(Iload))

			tz_Bottom(Iload) = (tmp_a * L)
		Next Iload

		Cancel = frmProgress.Update_Progress(False)

		ReDim dtz_Bottom(T)
		ReDim dS_Bottom(T)
		ReDim tz_Top(T)
		ReDim qz_Top(T)

		dtz_Bottom(1) = 0
		dS_Bottom(1) = 0
		tz_Top(1) = 0
		qz_Top(1) = 0

		Max_Load = 0

		' Lower segment: starting at the toe, walk up to node Iupper+1, adding friction and
		' shortening as in the head-down routine. tz_Top is the load reaching the cell, dS_Bottom
		' the shortening, and Max_Load the largest cell load reached.
		For Iload = 2 To FindLoadPoint

			Dim dtz1 As Double = 0
			Dim loadpoint As Double = qz_Bottom(Iload)
			Dim tz_offset As Double = tz_Bottom(Iload)

			If tz_offset < 0 Then tz_offset = 0

			For q = Ibottom To Iupper + 1 Step -1
				n = MeshInfo(q).ZLn
				Dim nIload As Integer = xDeclare.LayerInfo(n).tzGroup
				Dim tmp_a As Double = xDeclare.cFunction_Action.Calc_tz_qz_Resistance(nIload, loadpoint)
				dtz1 = tz(q) * tmp_a
				tz_offset += dtz1
				Dim Qz1 As Double = xDeclare.cPile_Resistance.Calc_Pile_Compression(q, tz_offset)
				Dim Z1 As Double = MeshInfo(q).Z - MeshInfo(q - 1).Z
				Dim ds1 As Double = (Qz1 * Z1) / 100
				loadpoint += ds1
			Next q

			tz_Top(Iload) = tz_offset
			dtz_Bottom(Iload) = tz_offset - tz_Bottom(Iload)
			qz_Top(Iload) = loadpoint
			dS_Bottom(Iload) = loadpoint - qz_Bottom(Iload)
			If Max_Load < tz_offset Then Max_Load = tz_offset
		Next Iload

		Cancel = frmProgress.Update_Progress(False)

		ReDim s_Top(T)
		ReDim Q_Top(T)
		ReDim dS_Top(T)
		ReDim Tcalc(T)
		ReDim ElasD(T)
		ReDim Wt(T)

		Q_Top(1) = 0
		dS_Top(1) = 0
		Tcalc(1) = 0
		ElasD(1) = 0
		Wt(1) = a

		' Upper segment: from node 2 down to Iupper, start at the grid displacement with zero load
		' and add each segment's friction and weight. The sweep stops once the upward load reaches
		' Max_Load, or steps back one row when the load stops growing.
		For Iload = 2 To T

			TopLoadPoint = Iload
			s_Top(Iload) = s(Iload)
			Dim dtz1 As Double = 0
			Dim loadpoint As Double = s_Top(Iload)
			Dim tz_offset As Double = 0

			For q = 2 To Iupper
				n = MeshInfo(q).ZLn
				Dim Z1 As Double = MeshInfo(q).Z - MeshInfo(q - 1).Z
				Dim nIload As Integer = xDeclare.LayerInfo(n).tzGroup
				Dim tmp_a As Double = xDeclare.cFunction_Action.Calc_tz_qz_Resistance(nIload, loadpoint)
				dtz1 = tz(q) * tmp_a
				tz_offset = tz_offset + dtz1 + Pile_W(q)
				Dim Qz1 As Double = xDeclare.cPile_Resistance.Calc_Pile_Compression(q, tz_offset)
				Dim ds1 As Double = (Qz1 * Z1) / 100
				loadpoint += ds1
			Next q

			Tcalc(Iload) = tz_offset
			Wt(Iload) = a
			Q_Top(Iload) = tz_offset
			ElasD(Iload) = loadpoint
			dS_Top(Iload) = loadpoint - s_Top(Iload)

			If Tcalc(Iload) >= Max_Load Then
				Exit For
			ElseIf Tcalc(Iload) = Tcalc(Iload - 1) Then
				TopLoadPoint = Iload - 1
				Exit For
			End If
		Next Iload

		Cancel = frmProgress.Update_Progress(False)

		' Whichever curve is shorter is padded with its last row, so both series run to the same
		' T.
		If TopLoadPoint >= FindLoadPoint Then
			T = TopLoadPoint
			For q = FindLoadPoint + 1 To TopLoadPoint
				tz_Top(q) = tz_Top(FindLoadPoint)
				qz_Top(q) = qz_Top(FindLoadPoint)
				dS_Bottom(q) = dS_Bottom(FindLoadPoint)
				qz_Bottom(q) = qz_Bottom(FindLoadPoint)
				tz_Bottom(q) = tz_Bottom(FindLoadPoint)
			Next q
		Else
			T = FindLoadPoint
			For q = TopLoadPoint + 1 To FindLoadPoint
				Tcalc(q) = Tcalc(TopLoadPoint)
				ElasD(q) = ElasD(TopLoadPoint)
				Wt(q) = Wt(TopLoadPoint)
				dS_Top(q) = dS_Top(TopLoadPoint)
				s_Top(q) = s_Top(TopLoadPoint)
			Next q
		End If

		Cancel = frmProgress.Update_Progress(False)
		Cancel = frmProgress.Update_Progress(False)

		ReDim xDeclare.CalculationInfo(1)

		xDeclare.CalculationInfo(1).MethodID = M1
		xDeclare.CalculationInfo(1).MeshT = Analysis_Period
		xDeclare.CalculationInfo(1).XYID = 1
		xDeclare.CalculationInfo(1).GroupID = xDeclare.PileID
		xDeclare.CalculationInfo(1).MeshZ = 0

		FindLoadPoint = 0
		TopLoadPoint = 0
		For q = 1 To T
			' Rows go to result IDs 340 to 350, and the lower-segment displacements are stored
			' negated.
			xDeclare.CalculationInfo(1).CalcID = 340 : xDeclare.CalculationInfo(1).Value = q : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 341 : xDeclare.CalculationInfo(1).Value = Tcalc(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 342 : xDeclare.CalculationInfo(1).Value = ElasD(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 343 : xDeclare.CalculationInfo(1).Value = Wt(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 344 : xDeclare.CalculationInfo(1).Value = dS_Top(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 345 : xDeclare.CalculationInfo(1).Value = s_Top(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 346 : xDeclare.CalculationInfo(1).Value = tz_Top(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 347 : xDeclare.CalculationInfo(1).Value = qz_Top(q) * -1 : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 348 : xDeclare.CalculationInfo(1).Value = dS_Bottom(q) * -1 : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 349 : xDeclare.CalculationInfo(1).Value = qz_Bottom(q) * -1 : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
			xDeclare.CalculationInfo(1).CalcID = 350 : xDeclare.CalculationInfo(1).Value = tz_Bottom(q) : Call xDeclare.cUser_Results.Set_Data_To_tResults(1)
		Next q
	End Sub

End Class
