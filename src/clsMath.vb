Public Class clsMath

    ''' <summary>
    ''' Returns -1 when the two shapes are apart, 0 when they only touch and 1 when they overlap.
    ''' nXY(s) selects the kind of shape s (1 or 2): 0 is a drawing and always counts as
    ''' overlapping, 2 is a circle with centre X(s,1),Y(s,1) and radius X(s,2), and 3 or 4 is a
    ''' polygon with vertices 1..nXY(s).
    ''' </summary>
    Friend Function Check_Shapes_Intersect(ByVal nXY() As Integer, _
                        ByVal X(,) As Integer, ByVal Y(,) As Integer) As Integer

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer, L As Integer, M As Integer, N As Integer
        Dim Rtn As Integer, Mshp As Integer, Oshp As Integer
        Dim Dy As Integer, Dx As Integer, D As Integer, R As Integer
        Dim Ksize As Integer
        Dim Kx() As Integer, Ky() As Integer
        Dim Psx() As Integer, Psy() As Integer
        Dim C_x() As Integer, C_y() As Integer
        Dim pX As Integer, pY As Integer, pD As Integer
        Dim Mx As Integer, Myy As Integer, xx As Integer, yy As Integer
        Dim Xc As Integer, Yc As Integer, Yi As Integer, Xi As Integer
        Dim A As Single, L1 As Integer, R1 As Integer
        Dim nColsK As Integer, nRowsK As Integer
        ' Rtn is only ever replaced by a non-negative test result, so a touch (0) found early
        ' survives unless a later point test returns 1.
        Rtn = -1

        ' Runs twice with the roles of the moving shape Mshp and the other shape Oshp swapped, so
        ' the points of each shape are tested against the other; a pass that finds overlap ends
        ' the loop.
        For Mshp = 1 To 2
            If Mshp = 2 Then Oshp = 1 Else Oshp = 2

            Select Case nXY(Mshp)
                Case 0     'Drawing
                    Rtn = 1
                    Exit For
                Case 2
                    Select Case nXY(Oshp)
                        Case 0  'Drawing
                            Rtn = 1
                            Exit For
                        Case 2
                            ' The centre distance is rounded to Integer on assignment before the
                            ' comparison. Example: centres (0,0) and (3000,4000) with radii 2000
                            ' and 3000 give L = 5000 and M = 5000, so the result is 0 (touching).
                            L = Math.Sqrt((Y(Oshp, 1) - Y(Mshp, 1)) ^ 2 + (X(Oshp, 1) - X(Mshp, 1)) ^ 2)
                            M = X(Mshp, 2) + X(Oshp, 2)
                            If L = M Then
                                Rtn = 0
                                Exit For
                            ElseIf L < M Then
                                Rtn = 1
                                Exit For
                            End If
                            ' Circle against circle is symmetric, so the second pass is skipped;
                            ' reaching here means L > M and Rtn stays -1.
                            Exit For

                        Case 3, 4
                            ' The vertices are copied into 1-based arrays because
                            ' Check_XY_Inside_Polygon reads indices 1..UBound and ignores slot 0.
                            nColsK = nXY(Oshp)
                            ReDim Kx(nColsK)
                            ReDim Ky(nColsK)
                            For i = 1 To nColsK
                                Kx(i) = X(Oshp, i)
                                Ky(i) = Y(Oshp, i)
                            Next i
                            ' Tests the circle centre first; a centre inside the polygon settles
                            ' the overlap without sampling the rim.
                            k = Check_XY_Inside_Polygon(X(Mshp, 1), Y(Mshp, 1), Kx, Ky)
                            If k > -1 Then Rtn = k
                            If Rtn = 1 Then Exit For

                            ' These sign pairs mirror one quarter-arc point into all four
                            ' quadrants; the loop reads entries 1 to 4 only.
                            ReDim Psx(4), Psy(4)
                            Psx(0) = 0 : Psy(0) = 0
                            Psx(1) = 1 : Psy(1) = 1
                            Psx(2) = 1 : Psy(2) = -1
                            Psx(3) = -1 : Psy(3) = -1
                            Psx(4) = -1 : Psy(4) = 1
                            D = X(Mshp, 2)
                            A = 0
                            ' Samples the rim at angles from 0 to a quarter turn in steps of 0.05
                            ' of pi (9 degrees). Each angle gives offsets R1 = D cos and L1 = D
                            ' sin, and the four sign pairs turn them into four rim points.
                            Do While A <= 1 / 2
                                R1 = Math.Cos(A * Math.PI) * D
                                L1 = Math.Sin(A * Math.PI) * D
                                For j = 1 To 4
                                    pX = X(Mshp, 1) + R1 * Psx(j)
                                    pY = Y(Mshp, 1) + L1 * Psy(j)
                                    k = Check_XY_Inside_Polygon(pX, pY, Kx, Ky)
                                    If k > -1 Then Rtn = k
                                    If Rtn = 1 Then Exit For
                                Next j
                                ' Exit For here leaves the Mshp loop, because the Do loop is not a
                                ' For block, so an overlap ends the whole test.
                                If Rtn = 1 Then Exit For
                                A += 0.05F
                            Loop
                            If Rtn = 1 Then Exit For
                    End Select
                Case 3, 4
                    Select Case nXY(Oshp)
                        Case 0  'Drawing
                            Rtn = 1
                            Exit For
                        Case 2
                            ' Polygon against circle: each polygon vertex is tested against the
                            ' circle centre and radius.
                            For j = 1 To nXY(Mshp)
                                Mx = X(Mshp, j) : Myy = Y(Mshp, j)
                                k = Check_XY_Inside_Circle(Mx, Myy, X(Oshp, 1), Y(Oshp, 1), X(Oshp, 2))
                                If k > -1 Then Rtn = k
                                If Rtn = 1 Then Exit For
                            Next j
                            If Rtn = 1 Then Exit For
                            ' Edge midpoints catch a circle that crosses an edge between two
                            ' vertices that both lie outside it; the index wraps from the last
                            ' vertex back to vertex 1 to close the polygon.
                            For j = 1 To nXY(Mshp)
                                n = j + 1
                                If n > nXY(Mshp) Then n = 1
                                ' Integer division truncates the midpoint. Example: vertices
                                ' (1000,0) and (2001,0) give (1500,0).
                                Mx = (X(Mshp, j) + X(Mshp, n)) \ 2 : Myy = (Y(Mshp, j) + Y(Mshp, n)) \ 2
                                k = Check_XY_Inside_Circle(Mx, Myy, X(Oshp, 1), Y(Oshp, 1), X(Oshp, 2))
                                If k > -1 Then Rtn = k
                                If Rtn = 1 Then Exit For
                            Next j
                            If Rtn = 1 Then Exit For

                        Case 3, 4
                            ' Polygon against polygon: the other shape's vertices are copied into
                            ' 1-based arrays for the point-in-polygon test.
                            Ksize = nXY(Oshp)
                            ReDim C_x(Ksize)
                            ReDim C_y(Ksize)
                            'Other shape
                            For i = 1 To Ksize
                                C_x(i) = X(Oshp, i)
                                C_y(i) = Y(Oshp, i)
                            Next i
                            For i = 1 To nXY(Mshp)
                                xx = X(Mshp, i) : yy = Y(Mshp, i)
                                k = Check_XY_Inside_Polygon(xx, yy, C_x, C_y)
                                If k > -1 Then Rtn = k
                                If Rtn = 1 Then Exit For
                            Next i
                            If Rtn = 1 Then Exit For
                            ' Midpoints of the moving polygon's edges, wrapping to vertex 1, are
                            ' tested in case two edges cross while all vertices stay outside.
                            For i = 1 To nXY(Mshp)
                                j = i + 1
                                If j > nXY(Mshp) Then j = 1
                                xx = (X(Mshp, i) + X(Mshp, j)) \ 2 : yy = (Y(Mshp, i) + Y(Mshp, j)) \ 2
                                k = Check_XY_Inside_Polygon(xx, yy, C_x, C_y)
                                If k > -1 Then Rtn = k
                                If Rtn = 1 Then Exit For
                            Next i
                            If Rtn = 1 Then Exit For
                            ' As a last check, the vertex average of the moving polygon is tested.
                            ' This covers one polygon lying wholly inside the other, which the
                            ' second pass would also reach from the other side.
                            Xc = 0 : Yc = 0
                            For i = 1 To nXY(Mshp)
                                Xc += X(Mshp, i) : Yc += Y(Mshp, i)
                            Next i
                            ' Integer division truncates the average. Example: vertices (0,0),
                            ' (0,10), (10,10), (10,0) give the centre (5,5).
                            Xc \= nXY(Mshp) : Yc \= nXY(Mshp)
                            k = Check_XY_Inside_Polygon(Xc, Yc, C_x, C_y)
                            If k > -1 Then Rtn = k
                            If Rtn = 1 Then Exit For
                    End Select

            End Select
            ' Only an overlap (1) ends early; a touch (0) lets the second pass run in case it
            ' finds an overlap.
            If Rtn > 0 Then Exit For

        Next Mshp

        Check_Shapes_Intersect = Rtn
    End Function

    ''' <summary>
    ''' Returns 0 when (Xo,Yo) lies on a vertex or edge, 1 when inside and -1 when outside. It uses
    ''' a winding count along a ray toward +X over vertices 1..UBound(Xk), with the last vertex
    ''' joined back to vertex 1. Either vertex order works.
    ''' </summary>
    Friend Function Check_XY_Inside_Polygon(ByVal Xo As Integer, ByVal Yo As Integer, _
     ByVal Xk() As Integer, ByVal Yk() As Integer) As Integer

        Dim k As Integer
        Dim M As Integer, N As Integer
        Dim Dx As Integer, Dy As Integer
        Dim Xt As Integer, Yt As Integer
        Dim Nk As Integer, nCount As Integer
        Dim Bpos As Boolean, Bon As Boolean, Inside As Boolean
        Dim S As Double, Yc As Double
        nCount = 0
        Inside = False
        Nk = UBound(Xk)
        For k = 1 To Nk
            M = k + 1
            If M > Nk Then M = 1
            Bon = False : Bpos = False
            Dx = Xk(M) - Xk(k) : Dy = Yk(M) - Yk(k)
            ' A point that coincides with either end of the current edge is on the boundary, and
            ' the scan stops at once.
            If Xo = Xk(k) And Yo = Yk(k) Then
                Inside = True
            ElseIf Xo = Xk(M) And Yo = Yk(M) Then
                Inside = True
            End If
            If Inside Then Exit For
            ' A horizontal edge cannot cross the horizontal ray, so it is only checked for
            ' containing the point, whichever way it runs.
            If Dy = 0 Then
                If Yo = Yk(k) Then
                    If Dx > 0 Then
                        If Xo >= Xk(k) And Xo <= Xk(M) Then Inside = True
                    Else
                        If Xo >= Xk(M) And Xo <= Xk(k) Then Inside = True
                    End If
                End If
            End If
            If Inside Then Exit For
            ' Horizontal edges are skipped for counting; this also keeps the slope division below
            ' from dividing by a zero Dy.
            If Dy = 0 Then GoTo cont
            If Dy > 0 Then Bpos = True
            If Bpos Then
                ' The half-open range (lower end included, upper end excluded) counts a vertex
                ' shared by two edges only once, so a ray through a vertex is not counted twice.
                If Yo < Yk(M) And Yo >= Yk(k) Then
                    Bon = True
                End If
            Else
                If Yo < Yk(k) And Yo >= Yk(M) Then
                    Bon = True
                End If
            End If

            ' Xt is where the edge crosses the point's row; a vertical edge crosses at its own X.
            If Bon Then
                If Dx = 0 Then
                    Xt = Xk(k) 'If Bon = True then make sure Dx<> 0
                    Yt = Yo
                Else
                    ' Slope-intercept form of the edge. Here Dx is non-zero and Dy is non-zero, so
                    ' the division by S cannot divide by zero. Xt is rounded to the nearest
                    ' integer.
                    S = Dy / Dx
                    Yc = Yk(k) - S * Xk(k)
                    Xt = CInt((Yo - Yc) / S)
                    Yt = Yo
                End If
                ' A crossing exactly at the point's X means the point is on this edge.
                If Xt = Xo Then
                    Inside = True
                    Exit For
                ElseIf Xt > Xo Then
                    If Bpos Then
                        nCount += 1
                    Else
                        nCount -= 1
                    End If
                End If
            End If
cont:
        Next k
        ' Any non-zero winding count means inside, whatever its sign.
        Select Case nCount
            Case 0
                Check_XY_Inside_Polygon = -1
            Case Else
                Check_XY_Inside_Polygon = 1
        End Select
        ' A boundary hit overrides the count, because the loop may have stopped before all edges
        ' were counted.
        If Inside = True Then Check_XY_Inside_Polygon = 0
    End Function

    ''' <summary>
    ''' Returns -1 outside, 0 on the rim and 1 inside. The distance is rounded to the nearest
    ''' integer first, so points within about half a unit of the rim count as on it. Example: (3,4)
    ''' against centre (0,0) and radius 5 gives D = 5 and so 0.
    ''' </summary>
    Friend Function Check_XY_Inside_Circle(ByVal Xo As Integer, ByVal Yo As Integer, _
                ByVal Xc As Integer, ByVal Yc As Integer, ByVal Radius As Integer) As Integer
        Dim D As Integer
        D = CInt(Math.Sqrt((Xo - Xc) ^ 2 + (Yo - Yc) ^ 2))
        If D > Radius Then
            Check_XY_Inside_Circle = -1
        ElseIf D = Radius Then
            Check_XY_Inside_Circle = 0
        Else
            Check_XY_Inside_Circle = 1
        End If

    End Function

    ''' <summary>
    ''' Builds a single square cell for a point load and returns its area in squared thousandths, or
    ''' -1 when Full_Intg is False or the load value Q is zero. The header and drawing always
    ''' receive the point itself.
    ''' </summary>
    Friend Function Integrate_Point(ByVal GroupID As Integer, ByVal Z As Integer, _
                        ByVal Full_Intg As Boolean) As Integer

        Dim Ar As Integer
        Dim X(4) As Integer, Y(4) As Integer, Q As Double

        ReDim IntgInfo(1, 4)
        Ar = -1
        ' Coordinates are read from the group, multiplied by 1000 and rounded to Integer units, as
        ' in all the shape builders.
        X(0) = CInt(CDbl(cVariables.Get_Base_Variable(641, GroupID, 1, 1)) * 1000)
        Y(0) = CInt(CDbl(cVariables.Get_Base_Variable(642, GroupID, 1, 1)) * 1000)
        Q = CDbl(cVariables.Get_Base_Variable(631, GroupID, 1, 1)) * 1000 'Stress or Load
        If Full_Intg = True Then
            If Q <> 0 Then
                Dim A As Double, D As Double, L As Integer
                A = CDbl(cVariables.Get_Base_Variable(630, GroupID, 0, 1))
                ' The load is spread over a square whose side is the square root of the value read
                ' from 630, scaled to thousandths. Example: a value of 4 gives L = 2000, a cell
                ' from X-1000 to X+1000, D = Q/4 and Ar = 4,000,000.
                D = (Q / A)
                L = CInt(Math.Sqrt(A) * 1000)
                IntgInfo(1, 0).Z = Z
                ' Corner order 1 (min X, min Y), 2 (min X, max Y), 3 (max X, max Y), 4 (max X, min
                ' Y) is shared by every cell the builders produce.
                IntgInfo(1, 1).X = X(0) - L \ 2 : IntgInfo(1, 2).X = IntgInfo(1, 1).X
                IntgInfo(1, 3).X = X(0) + L \ 2 : IntgInfo(1, 4).X = IntgInfo(1, 3).X
                IntgInfo(1, 1).Y = Y(0) - L \ 2 : IntgInfo(1, 2).Y = Y(0) + L \ 2
                IntgInfo(1, 3).Y = IntgInfo(1, 2).Y : IntgInfo(1, 4).Y = IntgInfo(1, 1).Y
                IntgInfo(1, 0).Qo = D : IntgInfo(1, 1).Qo = D
                ' nInt is set only in this branch; otherwise the ReDim above leaves the header
                ' count at its default.
                IntgInfo(0, 0).nInt = 1
                Ar = CInt(A * 1000 * 1000)
            End If
        End If
        IntgInfo(0, 0).X = X(0) : IntgInfo(0, 0).Y = Y(0) : IntgInfo(0, 0).Z = Z
        ReDim DrwgInfo(1)

        DrwgInfo(0).nXY = 1
        DrwgInfo(1).X = X(0) : DrwgInfo(1).Y = Y(0) : DrwgInfo(1).Z = Z
        Integrate_Point = Ar

    End Function

    ''' <summary>
    ''' Builds a strip of cells along a line segment of width Q. The load on each cell varies
    ''' linearly from the first endpoint to the second. Returns the strip area L*Q, or -1 when
    ''' Full_Intg is False or the area is not positive. The header and drawing always receive the
    ''' two endpoints.
    ''' </summary>
    Friend Function Integrate_Line(ByVal GroupID As Integer, ByVal Z As Integer, _
                        ByVal Full_Intg As Boolean) As Integer

        Dim Al As Integer, M As Integer, N As Integer
        Dim X(2) As Integer, Y(2) As Integer, Q As Integer
        Dim A As Integer, Dx As Integer, Dy As Integer
        Dim b As Integer, L As Integer, k As Integer

        ReDim IntgInfo(2, 4)
        Al = -1

        ' Slot 0 of X and Y is kept free for the point on the line that each cell is centred on.
        For M = 1 To 2            '0 is Cpoint
            k = M
            X(k) = CInt(CDbl(cVariables.Get_Base_Variable(643, GroupID, k, 1)) * 1000)
            Y(k) = CInt(CDbl(cVariables.Get_Base_Variable(644, GroupID, k, 1)) * 1000)
        Next M
        ' Q is the strip width from 624, in thousandths.
        Q = CInt(CDbl(cVariables.Get_Base_Variable(624, GroupID, 0, 1)) * 1000)
        Dx = X(2) - X(1) : Dy = Y(2) - Y(1)
        ' L is the segment length rounded to Integer, and A = L*Q is the strip area used both as
        ' the return value and to size the cell bands.
        L = CInt(Math.Sqrt(Dx ^ 2 + Dy ^ 2))
        A = L * Q
        If Full_Intg = True And A > 0 Then
            Dim D(2) As Double, Meb As Double, Ieb As Double
            Dim Mln As Double, Bln As Double, Qv As Double
            Dim Xa() As Integer, Ya() As Integer, Xb() As Integer, Yb() As Integer
            Dim nXx As Integer, nYx As Integer, Dxr1 As Integer, Dyr1 As Integer
            Dim nDx As Integer, nDy As Integer

            For M = 1 To 2 : k = M
                D(k) = cVariables.Get_Base_Variable(633, GroupID, k, 1)
                ' Each endpoint value from 633 is divided by the width Q and multiplied by
                ' 1,000,000, giving the end values D(1) and D(2) that are interpolated along the
                ' strip.
                D(k) = D(k) / Q * 1000 * 1000
            Next M
            ' Meb is the change in value per unit of length. Example: D(1)=10, D(2)=30 and L=5000
            ' give Meb = 0.004, so a cell 2500 from the first endpoint gets 20.
            Meb = (D(2) - D(1)) / L
            Ieb = D(1)
            ' b is the mesh step count passed to Integrate_Mesh for both axes.
            b = cVariables.Get_Base_Variable(618, GroupID, 0, 1)

            ReDim Xa(2), Ya(2)
            'Calculate Extreme Rectangle XY Coordinates with patch of 2 mm
            Call cMath.zCalc_Extreme_Rectangle_XY(X, Y, Xa, Ya)
            Xa(1) -= 2 : Xa(2) += 2 : Ya(1) -= 2 : Ya(2) += 2
            Xb = cMath.Integrate_Mesh(Xa, b, "X")
            Yb = cMath.Integrate_Mesh(Ya, b, "Y")
            ' Element 0 of each mesh array holds its line count; the table is sized for the full
            ' grid, which is always at least the number of cells made.
            nXx = Xb(0) : nYx = Yb(0)
            nDx = nXx * nYx
            ReDim IntgInfo(nDx, 4)
            nDx = 0
            ' A vertical segment gets one column of cells of full width Q, one per interior Y grid
            ' line; the slope branches below cannot handle Dx = 0.
            If Dx = 0 Then
                Dxr1 = Q \ 2
                For nYx = 2 To Yb(0) - 1
                    nDx += 1
                    IntgInfo(nDx, 0).Z = Z
                    IntgInfo(nDx, 1).X = X(1) - Dxr1 : IntgInfo(nDx, 2).X = IntgInfo(nDx, 1).X
                    IntgInfo(nDx, 3).X = X(1) + Dxr1 : IntgInfo(nDx, 4).X = IntgInfo(nDx, 3).X
                    IntgInfo(nDx, 1).Y = (Yb(nYx - 1) + Yb(nYx)) \ 2
                    IntgInfo(nDx, 2).Y = (Yb(nYx) + Yb(nYx + 1)) \ 2
                    IntgInfo(nDx, 3).Y = IntgInfo(nDx, 2).Y : IntgInfo(nDx, 4).Y = IntgInfo(nDx, 1).Y

                    Ieb = Math.Abs(Yb(nYx) - Y(1))
                    Qv = Ieb * Meb + D(1)
                    IntgInfo(nDx, 0).Qo = Qv
                    IntgInfo(nDx, 1).Qo = Qv
                Next nYx
            ElseIf Math.Abs(Dx) > Math.Abs(Dy) Then
                Mln = Dy / Dx : Bln = Y(1) - Mln * X(1)
                ' For a mostly horizontal segment the cell height is the vertical thickness of the
                ' strip, A/|Dx| = Q/cos(angle). Example: (0,0) to (4000,3000) with Q=1000 gives
                ' L=5000, A=5,000,000 and Dxr1 = 625, so the band is 1250 high.
                Dxr1 = CInt(A / Math.Abs(Dx) / 2) 'Integration distance
                For nXx = 2 To Xb(0) - 1
                    ' Y(0) is the point on the line at this X grid line; each cell is centred on
                    ' it vertically.
                    Y(0) = CInt(Mln * Xb(nXx) + Bln)
                    nDx += 1
                    IntgInfo(nDx, 0).Z = Z
                    IntgInfo(nDx, 1).X = (Xb(nXx - 1) + Xb(nXx)) \ 2 : IntgInfo(nDx, 2).X = IntgInfo(nDx, 1).X
                    IntgInfo(nDx, 3).X = (Xb(nXx) + Xb(nXx + 1)) \ 2 : IntgInfo(nDx, 4).X = IntgInfo(nDx, 3).X
                    IntgInfo(nDx, 1).Y = Y(0) - Dxr1 : IntgInfo(nDx, 2).Y = Y(0) + Dxr1
                    IntgInfo(nDx, 3).Y = IntgInfo(nDx, 2).Y : IntgInfo(nDx, 4).Y = IntgInfo(nDx, 1).Y

                    ' The distance from the first endpoint along the line sets the interpolated
                    ' load.
                    Ieb = Math.Sqrt((Xb(nXx) - X(1)) ^ 2 + (Y(0) - Y(1)) ^ 2)
                    Qv = Ieb * Meb + D(1)
                    IntgInfo(nDx, 0).Qo = Qv
                    IntgInfo(nDx, 1).Qo = Qv
                Next nXx
            Else
                ' For a steep segment Dx is non-zero, because the vertical case came first, and
                ' |Dy| >= |Dx| > 0, so Mln is non-zero and the inverse line equation below is
                ' defined.
                Mln = Dy / Dx : Bln = Y(1) - Mln * X(1)
                ' The cell half-width is the horizontal thickness of the strip, A/|Dy|/2, which
                ' mirrors the mostly horizontal case.
                Dyr1 = CInt(A / Math.Abs(Dy) / 2)
                For nYx = 2 To Yb(0) - 1
                    X(0) = CInt((Yb(nYx) - Bln) / Mln)
                    nDx += 1
                    IntgInfo(nDx, 0).Z = Z
                    IntgInfo(nDx, 1).X = X(0) - Dyr1 : IntgInfo(nDx, 2).X = IntgInfo(nDx, 1).X
                    IntgInfo(nDx, 3).X = X(0) + Dyr1 : IntgInfo(nDx, 4).X = IntgInfo(nDx, 3).X
                    IntgInfo(nDx, 1).Y = (Yb(nYx - 1) + Yb(nYx)) \ 2
                    IntgInfo(nDx, 2).Y = (Yb(nYx) + Yb(nYx + 1)) \ 2
                    IntgInfo(nDx, 3).Y = IntgInfo(nDx, 2).Y : IntgInfo(nDx, 4).Y = IntgInfo(nDx, 1).Y

                    Ieb = Math.Sqrt((X(0) - X(1)) ^ 2 + (Yb(nYx) - Y(1)) ^ 2)
                    Qv = Ieb * Meb + D(1)
                    IntgInfo(nDx, 0).Qo = Qv
                    IntgInfo(nDx, 1).Qo = Qv
                Next nYx
            End If
            ' The header count is the number of cells actually written, not the size of the table.
            IntgInfo(0, 0).nInt = nDx
            Al = A
        End If
        IntgInfo(0, 0).Z = Z

        ' The header and drawing always receive the two endpoints, whether or not cells were
        ' built.
        For k = 1 To 2
            IntgInfo(0, k).X = X(k) : IntgInfo(0, k).Y = Y(k)
        Next k
        ReDim DrwgInfo(2)
        DrwgInfo(0).nXY = 2
        For k = 1 To 2
            DrwgInfo(k).X = X(k) : DrwgInfo(k).Y = Y(k)
        Next k

        Integrate_Line = Al

    End Function

    ''' <summary>
    ''' Builds one cell covering a rectangle centred at X,Y and returns its area W*L, or -1 when
    ''' Full_Intg is False. PrString, when not empty, overrides the group's load value.
    ''' </summary>
    Friend Function Integrate_Rectangle(ByVal GroupID As Integer, ByVal Z As Integer, _
                    ByVal PrString As String, ByVal Full_Intg As Boolean) As Double

        Dim X As Integer, Y As Integer, W As Integer, L As Integer
        Dim Q As Double, Ar As Double

        ReDim IntgInfo(1, 4)
        Ar = -1
        X = CInt(CDbl(cVariables.Get_Base_Variable(645, GroupID, 1, 1)) * 1000)
        Y = CInt(CDbl(cVariables.Get_Base_Variable(646, GroupID, 1, 1)) * 1000)
        ' Each side is lengthened by 2 units. zCalc_Influence_Factor_2To1 subtracts the 2 again
        ' when it reads W and L from the header. Example: 1.5 gives W = 1502.
        W = CInt(CDbl(cVariables.Get_Base_Variable(624, GroupID, 0, 1)) * 1000) + 2
        L = CInt(CDbl(cVariables.Get_Base_Variable(627, GroupID, 0, 1)) * 1000) + 2

        If Full_Intg = True Then
            If PrString <> "" Then
                ' CDbl parses the text using the current culture's number format.
                Q = CDbl(PrString)
            Else
                Q = CDbl(cVariables.Get_Base_Variable(632, GroupID, 1, 1))
                Q *= 1000
            End If
            IntgInfo(1, 0).Z = Z
            ' W \ 2 truncates, so an odd side loses one unit. Example: W = 1503 gives a cell from
            ' X-751 to X+751.
            IntgInfo(1, 1).X = X - W \ 2 : IntgInfo(1, 2).X = IntgInfo(1, 1).X
            IntgInfo(1, 3).X = X + W \ 2 : IntgInfo(1, 4).X = IntgInfo(1, 3).X
            IntgInfo(1, 1).Y = Y - L \ 2 : IntgInfo(1, 2).Y = Y + L \ 2
            IntgInfo(1, 3).Y = IntgInfo(1, 2).Y : IntgInfo(1, 4).Y = IntgInfo(1, 1).Y
            IntgInfo(1, 0).Qo = Q : IntgInfo(1, 1).Qo = Q

            IntgInfo(0, 0).nInt = 1
            IntgInfo(0, 0).X = X
            IntgInfo(0, 0).Y = Y
            ' R = 0 together with W and L in the header sends zCalc_Influence_Factor_2To1 into its
            ' rectangle branch.
            IntgInfo(0, 0).W = W
            IntgInfo(0, 0).L = L
            IntgInfo(0, 0).R = 0
            IntgInfo(0, 0).Qo = Q
            ' The area includes the 2-unit lengthening of both sides.
            Ar = CDbl(W) * L
        End If

        IntgInfo(0, 0).X = X
        IntgInfo(0, 0).Y = Y
        IntgInfo(0, 0).Z = Z
        ' The header outline is always written, even without a full integration, so callers can
        ' draw the rectangle.
        IntgInfo(0, 0).nXY = 4
        IntgInfo(0, 1).X = X - W \ 2 : IntgInfo(0, 2).X = X - W \ 2
        IntgInfo(0, 3).X = X + W \ 2 : IntgInfo(0, 4).X = X + W \ 2
        IntgInfo(0, 1).Y = Y - L \ 2 : IntgInfo(0, 2).Y = Y + L \ 2
        IntgInfo(0, 3).Y = Y + L \ 2 : IntgInfo(0, 4).Y = Y - L \ 2

        ReDim DrwgInfo(4)

        DrwgInfo(0).nXY = 4
        DrwgInfo(0).X = X
        DrwgInfo(0).Y = Y
        DrwgInfo(0).W = W
        DrwgInfo(0).L = L
        For k As Integer = 1 To 4
            DrwgInfo(k).X = IntgInfo(0, k).X
            DrwgInfo(k).Y = IntgInfo(0, k).Y
        Next k

        Integrate_Rectangle = Ar

    End Function

    ''' <summary>
    ''' Builds grid cells covering a circle and returns the area pi*R^2, or -1 when Full_Intg is
    ''' False or the load is zero. The header keeps centre and R for zCalc_Influence_Factor_2To1.
    ''' </summary>
    Friend Function Integrate_Circle(ByVal GroupID As Integer, ByVal Z As Integer, _
                    ByVal PrString As String, ByVal Full_Intg As Boolean) As Double

        Dim Ak As Integer, M As Integer, N As Integer, nCount As Integer
        Dim X As Integer, Y As Integer, R As Integer, k As Integer
        Dim iXm() As Integer, iYn() As Integer, Q As Double, Ar As Double
        Dim nXm As Integer, nYn As Integer
        ReDim IntgInfo(1, 4)
        Ar = -1
        k = 1
        X = CInt(CDbl(cVariables.Get_Base_Variable(645, GroupID, k, 1)) * 1000)
        Y = CInt(CDbl(cVariables.Get_Base_Variable(646, GroupID, k, 1)) * 1000)
        R = CInt(CDbl(cVariables.Get_Base_Variable(629, GroupID, 0, 1)) * 1000)
        ' The load is read even when Full_Intg is False, but it is used only inside the full
        ' branch.
        If PrString <> "" Then
            Q = CDbl(PrString)
        Else
            Q = CDbl(cVariables.Get_Base_Variable(632, GroupID, k, 1))
            Q *= 1000
        End If

        If Full_Intg = True And Q <> 0 Then
            ' Mesh step counts for X and Y come from 616 and 617.
            nXm = cVariables.Get_Base_Variable(616, GroupID, 0, 1)
            nYn = cVariables.Get_Base_Variable(617, GroupID, 0, 1)
            Dim Xab() As Integer, Yab() As Integer

            ReDim Xab(2), Yab(2)
            ' The box is the circle's bounding square widened by 2, so the outer grid lines lie
            ' just outside the rim.
            Xab(1) = X - R - 2
            Xab(2) = X + R + 2
            Yab(1) = Y - R - 2
            Yab(2) = Y + R + 2
            iXm = cMath.Integrate_Mesh(Xab, nXm, "X")
            iYn = cMath.Integrate_Mesh(Yab, nYn, "Y")
            Dim Is_Circle As Integer
            M = iXm(0) * iYn(0)
            ReDim IntgInfo(M, 4)

            For M = 2 To iXm(0) - 1
                For N = 2 To iYn(0) - 1
                    ' A node inside or on the rim (result 0 or 1) becomes a cell reaching halfway
                    ' to its neighbouring grid lines; nodes outside are dropped.
                    Ak = Check_XY_Inside_Circle(iXm(M), iYn(N), X, Y, R)
                    If Ak >= 0 Then
                        nCount += 1
                        IntgInfo(nCount, 0).Z = Z
                        IntgInfo(nCount, 1).X = (iXm(M - 1) + iXm(M)) \ 2 : IntgInfo(nCount, 2).X = IntgInfo(nCount, 1).X
                        IntgInfo(nCount, 3).X = (iXm(M) + iXm(M + 1)) \ 2 : IntgInfo(nCount, 4).X = IntgInfo(nCount, 3).X
                        IntgInfo(nCount, 1).Y = (iYn(N - 1) + iYn(N)) \ 2 : IntgInfo(nCount, 4).Y = IntgInfo(nCount, 1).Y
                        IntgInfo(nCount, 2).Y = (iYn(N) + iYn(N + 1)) \ 2 : IntgInfo(nCount, 3).Y = IntgInfo(nCount, 2).Y
                        IntgInfo(nCount, 0).Qo = Q : IntgInfo(nCount, 1).Qo = Q
                    End If
                Next N
            Next M
            ' nCount starts at its default of 0, so the header count equals the number of nodes
            ' kept.
            IntgInfo(0, 0).nInt = nCount

            IntgInfo(0, 0).X = X
            IntgInfo(0, 0).Y = Y
            ' A non-zero R in the header makes zCalc_Influence_Factor_2To1 treat the loaded area
            ' as a circle.
            IntgInfo(0, 0).R = R
            IntgInfo(0, 0).W = 0
            IntgInfo(0, 0).L = 0
            IntgInfo(0, 0).Qo = Q
            ' The returned area is the exact circle area, not the sum of the cells.
            Ar = Math.PI * R ^ 2
        End If

        IntgInfo(0, 0).X = X
        IntgInfo(0, 0).Y = Y
        IntgInfo(0, 0).Z = Z
        ' The circle's header outline has two entries: entry 1 is the centre and entry 2 holds R
        ' in both X and Y.
        IntgInfo(0, 0).nXY = 2
        IntgInfo(0, 1).X = X : IntgInfo(0, 1).Y = Y
        IntgInfo(0, 2).X = R : IntgInfo(0, 2).Y = R
        ' The drawing has five entries: the centre with R, then the corners of the bounding square
        ' in the same corner order as the cells.
        ReDim DrwgInfo(5)

        DrwgInfo(0).nXY = 5
        DrwgInfo(1).X = X
        DrwgInfo(1).Y = Y
        DrwgInfo(1).R = R
        DrwgInfo(2).X = X - R
        DrwgInfo(2).Y = Y - R
        DrwgInfo(3).X = X - R
        DrwgInfo(3).Y = Y + R
        DrwgInfo(4).X = X + R
        DrwgInfo(4).Y = Y + R
        DrwgInfo(5).X = X + R
        DrwgInfo(5).Y = Y - R

        Integrate_Circle = Ar

    End Function

    ''' <summary>
    ''' Builds grid cells covering a polygon with nSides vertices, each node's load interpolated
    ''' from the vertex loads. Returns the polygon area from the shoelace formula, or -1 when
    ''' Full_Intg is False.
    ''' </summary>
    Friend Function Integrate_Polygon(ByVal GroupID As Integer, ByVal Z As Integer, _
                    ByVal PrString As String, ByVal Full_Intg As Boolean, _
                            ByVal nSides As Integer) As Double


        Dim q As Double, Ar As Double
        Dim i As Integer
        ReDim IntgInfo(1, 4)
        Ar = -1
        Dim K As Integer, M As Integer, N As Integer
        ' Vertex arrays are 1-based; slot 0 stays 0 and is ignored by the bounding box, area and
        ' inside tests.
        Dim X(nSides) As Integer, Y(nSides) As Integer
        For K = 1 To nSides : M = K
            X(K) = CInt(CDbl(cVariables.Get_Base_Variable(645, GroupID, M, 1)) * 1000)
            Y(K) = CInt(CDbl(cVariables.Get_Base_Variable(646, GroupID, M, 1)) * 1000)
        Next K
        If Full_Intg = True Then
            Dim nAllCount As Integer, nMesh As Integer, Alln As Integer, Allk As Integer, allIn As Integer
            Dim ainXa() As Integer, ainYa() As Integer
            Dim allXa() As Integer, allYa() As Integer
            Dim allnXa As Integer, allnYa As Integer

            allnXa = cVariables.Get_Base_Variable(616, GroupID, 0, 1)
            allnYa = cVariables.Get_Base_Variable(617, GroupID, 0, 1)
            ReDim ainXa(2), ainYa(2)
            ' Bounding box over vertices 1..nSides, widened by 2 units on each side before the
            ' mesh is built.
            Call cMath.zCalc_Extreme_Rectangle_XY(X, Y, ainXa, ainYa)
            ainXa(1) -= 2 : ainXa(2) += 2 : ainYa(1) -= 2 : ainYa(2) += 2
            allXa = cMath.Integrate_Mesh(ainXa, allnXa, "X")
            allYa = cMath.Integrate_Mesh(ainYa, allnYa, "Y")

            nMesh = allXa(0) * allYa(0)
            ReDim IntgInfo(nMesh, 4)
            Dim qOk(nSides) As Double
            Dim qSk As Double
            ' A non-empty PrString gives every vertex the same load; otherwise each vertex reads
            ' its own value from 632, scaled by 1000.
            If PrString <> "" Then
                qOk(1) = CDbl(PrString)
                For i = 2 To nSides
                    qOk(i) = qOk(1)
                Next i
            Else
                For i = 1 To nSides : M = i
                    qOk(i) = CDbl(cVariables.Get_Base_Variable(632, GroupID, M, 1))
                    qOk(i) *= 1000
                Next i
            End If
            For Alln = 2 To allXa(0) - 1
                For Allk = 2 To allYa(0) - 1
                    ' Nodes inside or on the boundary become cells; outside nodes are skipped.
                    allIn = Check_XY_Inside_Polygon(allXa(Alln), allYa(Allk), X, Y)
                    If allIn >= 0 Then ' inside or on boundary
                        nAllCount += 1
                        IntgInfo(nAllCount, 0).Z = Z
                        IntgInfo(nAllCount, 1).X = (allXa(Alln - 1) + allXa(Alln)) \ 2
                        IntgInfo(nAllCount, 2).X = IntgInfo(nAllCount, 1).X
                        IntgInfo(nAllCount, 3).X = (allXa(Alln) + allXa(Alln + 1)) \ 2
                        IntgInfo(nAllCount, 4).X = IntgInfo(nAllCount, 3).X
                        IntgInfo(nAllCount, 1).Y = (allYa(Allk - 1) + allYa(Allk)) \ 2
                        IntgInfo(nAllCount, 4).Y = IntgInfo(nAllCount, 1).Y
                        IntgInfo(nAllCount, 2).Y = (allYa(Allk) + allYa(Allk + 1)) \ 2
                        IntgInfo(nAllCount, 3).Y = IntgInfo(nAllCount, 2).Y
                        ' zCalc_4th_Corner_Pr reads only the first three vertices and their loads,
                        ' so the node load is the plane through vertices 1 to 3. With a uniform
                        ' load it returns that load directly.
                        qSk = cMath.zCalc_4th_Corner_Pr(X, Y, qOk, allXa(Alln), allYa(Allk))
                        IntgInfo(nAllCount, 0).Qo = qSk : IntgInfo(nAllCount, 1).Qo = qSk
                    End If
                Next Allk
            Next Alln

            IntgInfo(0, 0).nInt = nAllCount
            ' The area comes from the exact vertices, not from summing cell areas.
            Ar = cMath.zCalc_Polygon_Area_CInt(X, Y)

        End If


        ' The header and drawing receive all vertices whether or not cells were built.
        IntgInfo(0, 0).Z = Z
        For N = 1 To nSides
            IntgInfo(0, N).X = X(N) : IntgInfo(0, N).Y = Y(N)
        Next N
        IntgInfo(0, 0).nXY = nSides

        ReDim DrwgInfo(4)

        DrwgInfo(0).nXY = nSides
        For N = 1 To nSides
            DrwgInfo(N).X = X(N) : DrwgInfo(N).Y = Y(N)
        Next N

        Integrate_Polygon = Ar

    End Function

    ''' <summary>
    ''' Builds grid cells over an embankment laid along the centreline from endpoint 1 to endpoint
    ''' 2. Cells in the inner rectangle of width B carry the full load AGc, and the two side strips
    ''' out to the outer width D ramp from 0 at the outer edge to AGc. Returns the outer rectangle's
    ''' area, or -1 when Full_Intg is False.
    ''' </summary>
    Friend Function Integrate_Embankment_Full(ByVal GroupID As Integer, ByVal Z As Integer, _
                       ByVal Full_Intg As Boolean) As Double
        Dim k As Integer, M As Integer, Ar As Double
        Dim EmbX(2) As Integer, EmbY(2) As Integer, B As Integer
        Dim cX(4) As Integer, cY(4) As Integer
        Dim D As Integer, T As Integer, X0 As Integer, Y0 As Integer
        ReDim IntgInfo(1, 4)
        Ar = -1
        For k = 1 To 2 : M = k
            EmbX(M) = CInt(CDbl(cVariables.Get_Base_Variable(647, GroupID, M, 1)) * 1000)
            EmbY(M) = CInt(CDbl(cVariables.Get_Base_Variable(648, GroupID, M, 1)) * 1000)
        Next k
        D = CInt(CDbl(cVariables.Get_Base_Variable(625, GroupID, 0, 1)) * 1000)
        B = CInt(CDbl(cVariables.Get_Base_Variable(626, GroupID, 0, 1)) * 1000)
        Dim iX0(4) As Integer, iY0(4) As Integer
        Dim iT(4) As Integer, iYT(4) As Integer
        ' Both rectangles come from zCalc_Embankment_Coordinates, so their corners share one
        ' order: 1 and 4 on one side of the centreline, 2 and 3 on the other. The strip
        ' quadrilaterals below rely on that order.
        Call cMath.zCalc_Embankment_Coordinates(EmbX, EmbY, D, iX0, iY0)
        Call cMath.zCalc_Embankment_Coordinates(EmbX, EmbY, B, iT, iYT)

        If Full_Intg = True Then
            Dim nXm As Integer, nYn As Integer, Xab() As Integer, Yab() As Integer
            Dim iXm() As Integer, iYn() As Integer, Alln As Integer, Allk As Integer
            Dim allIn As Integer, nCount As Integer, Wc As Double, AGc As Double, Aq() As Double
            Dim Qc As Double, Qo As Double, nAllCount As Integer
            Dim s As Integer, w As Integer, allS() As Integer, allW() As Integer, allQ() As Double

            nXm = cVariables.Get_Base_Variable(616, GroupID, 0, 1)
            nYn = cVariables.Get_Base_Variable(617, GroupID, 0, 1)
            ReDim Xab(2), Yab(2)
            ' The mesh covers the outer rectangle's bounding box widened by 2.
            Call cMath.zCalc_Extreme_Rectangle_XY(iX0, iY0, Xab, Yab)
            Xab(1) -= 2 : Xab(2) += 2 : Yab(1) -= 2 : Yab(2) += 2
            iXm = cMath.Integrate_Mesh(Xab, nXm, "X")
            iYn = cMath.Integrate_Mesh(Yab, nYn, "Y")
            M = iXm(0) * iYn(0)
            ReDim IntgInfo(M, 4)
            Wc = cVariables.Get_Base_Variable(127, 110, 0, 1)
            Qc = cVariables.Get_Base_Variable(628, GroupID, 0, 1)
            AGc = cVariables.Get_Base_Variable(634, GroupID, 0, 1)
            ' AGc multiplies the group's values from 634 and 628 by Wc, which is read from
            ' variable 127 of group 110 rather than from this group.
            AGc = AGc * Qc * Wc
            ReDim allS(4), allW(4), allQ(4)

            For Alln = 2 To iXm(0) - 1
                For Allk = 2 To iYn(0) - 1
                    allIn = Check_XY_Inside_Polygon(iXm(Alln), iYn(Allk), iX0, iY0)
                    If allIn >= 0 Then
                        nCount += 1
                        IntgInfo(nCount, 0).Z = Z
                        IntgInfo(nCount, 1).X = (iXm(Alln - 1) + iXm(Alln)) \ 2
                        IntgInfo(nCount, 2).X = IntgInfo(nCount, 1).X
                        IntgInfo(nCount, 3).X = (iXm(Alln) + iXm(Alln + 1)) \ 2
                        IntgInfo(nCount, 4).X = IntgInfo(nCount, 3).X
                        IntgInfo(nCount, 1).Y = (iYn(Allk - 1) + iYn(Allk)) \ 2
                        IntgInfo(nCount, 4).Y = IntgInfo(nCount, 1).Y
                        IntgInfo(nCount, 2).Y = (iYn(Allk) + iYn(Allk + 1)) \ 2
                        IntgInfo(nCount, 3).Y = IntgInfo(nCount, 2).Y
                        w = 0
                        ' Regions are tried in order: the inner rectangle, then the strip on the
                        ' 1/4 side, then the strip on the 2/3 side. The first region containing
                        ' the node decides its load.
                        For s = 1 To 3
                            Select Case s
                                Case 1
                                    allS(1) = iT(1) : allW(1) = iYT(1) : allQ(1) = AGc
                                    allS(2) = iT(2) : allW(2) = iYT(2) : allQ(2) = AGc
                                    allS(3) = iT(3) : allW(3) = iYT(3) : allQ(3) = AGc
                                    allS(4) = iT(4) : allW(4) = iYT(4) : allQ(4) = AGc
                                Case 2
                                    ' Strip on the 1/4 side: outer corner 1 (load 0), inner
                                    ' corners 1 and 4 (load AGc) and outer corner 4 (load 0). The
                                    ' interpolation uses the first three, so the load rises
                                    ' linearly across the strip.
                                    allS(1) = iX0(1) : allW(1) = iY0(1) : allQ(1) = 0
                                    allS(2) = iT(1) : allW(2) = iYT(1) : allQ(2) = AGc
                                    allS(3) = iT(4) : allW(3) = iYT(4) : allQ(3) = AGc
                                    allS(4) = iX0(4) : allW(4) = iY0(4) : allQ(4) = 0
                                Case 3
                                    ' Strip on the 2/3 side, ordered so that its first three
                                    ' corners (inner 2, outer 2, outer 3) again span the full
                                    ' ramp.
                                    allS(1) = iT(2) : allW(1) = iYT(2) : allQ(1) = AGc
                                    allS(2) = iX0(2) : allW(2) = iY0(2) : allQ(2) = 0
                                    allS(3) = iX0(3) : allW(3) = iY0(3) : allQ(3) = 0
                                    allS(4) = iT(3) : allW(4) = iYT(3) : allQ(4) = AGc
                            End Select
                            w = Check_XY_Inside_Polygon(iXm(Alln), iYn(Allk), allS, allW)
                            If w >= 0 Then
                                If s = 1 Then
                                    Qo = AGc
                                Else
                                    ' Example: with outer edge at 0, inner edge at 1000 and AGc =
                                    ' 100, a node 250 in from the outer edge gets 25.
                                    Qo = cMath.zCalc_4th_Corner_Pr(allS, allW, allQ, iXm(Alln), iYn(Allk))
                                End If
                                Exit For
                            End If
                        Next s
                        IntgInfo(nCount, 0).Qo = Qo : IntgInfo(nCount, 1).Qo = Qo
                    End If
                Next Allk
            Next Alln
            IntgInfo(0, 0).nInt = nCount
            ' Area of the outer footprint, D wide along the whole centreline.
            Ar = cMath.zCalc_Polygon_Area_CInt(iX0, iY0)
        End If

        IntgInfo(0, 0).Z = Z
        For M = 1 To 2
            IntgInfo(0, M).X = EmbX(M) : IntgInfo(0, M).Y = EmbY(M)
        Next M
        ReDim DrwgInfo(4)

        DrwgInfo(0).nXY = 4
        For M = 1 To 4
            ' Each drawing entry pairs an outer corner with the matching inner (top) corner so
            ' both outlines can be drawn.
            DrwgInfo(M).X = iX0(M) : DrwgInfo(M).Y = iY0(M) : DrwgInfo(M).Xtop = iT(M) : DrwgInfo(M).Ytop = iYT(M)
        Next M
        Integrate_Embankment_Full = Ar

    End Function


    ''' <summary>
    ''' Same cell building as Integrate_Embankment_Full, but with a slope on one side only. The
    ''' crest reaches the outer edge on the 2/3 side, so only the 1/4 side has a ramped strip.
    ''' </summary>
    Friend Function Integrate_Embankment_Half(ByVal GroupID As Integer, ByVal Z As Integer, _
                        ByVal Full_Intg As Boolean) As Double
        Dim k As Integer, M As Integer, Ar As Double
        Dim EmbX(2) As Integer, EmbY(2) As Integer, B As Integer
        Dim cX(4) As Integer, cY(4) As Integer
        Dim D As Integer, T As Integer, X0 As Integer, Y0 As Integer
        Dim TopX(4) As Integer, TopY(4) As Integer

        ReDim IntgInfo(1, 4)
        Ar = -1
        For k = 1 To 2 : M = k
            EmbX(M) = CInt(CDbl(cVariables.Get_Base_Variable(647, GroupID, M, 1)) * 1000)
            EmbY(M) = CInt(CDbl(cVariables.Get_Base_Variable(648, GroupID, M, 1)) * 1000)
        Next k
        D = CInt(CDbl(cVariables.Get_Base_Variable(625, GroupID, 0, 1)) * 1000)
        B = CInt(CDbl(cVariables.Get_Base_Variable(626, GroupID, 0, 1)) * 1000)
        Dim iX0(4) As Integer, iY0(4) As Integer
        Dim iT(4) As Integer, iYT(4) As Integer
        Call cMath.zCalc_Embankment_Coordinates(EmbX, EmbY, D, iX0, iY0)
        ' The inner rectangle is built with width 2B-D and then has corners 2 and 3 moved to the
        ' outer edge, leaving a crest B wide. Example: D=10000 and B=6000 give an inner half-width
        ' of 1000 on the 1/4 side, and the crest runs to 5000 on the other side, 6000 in total.
        Call cMath.zCalc_Embankment_Coordinates(EmbX, EmbY, (2 * B - D), iT, iYT)
        'Now adjust points for negative slope at embankment b
        'Move point 1 to 2, move point 4 to 3
        If (2 * B - D) < 0 Then
            ' A negative width still yields a rectangle of half-width |2B-D|/2, because
            ' zCalc_Embankment_Coordinates takes absolute offsets. Its 2/3-side corners become
            ' crest corners 1 and 4. Example: D=10000 and B=4000 give a crest from 1000 to 5000 on
            ' the 2/3 side, which is 4000 = B.
            iT(1) = iT(2) : iYT(1) = iYT(2)
            iT(4) = iT(3) : iYT(4) = iYT(3)
            'Adjust top points 2 and 3
            iT(2) = iX0(2) : iYT(2) = iY0(2)
            iT(3) = iX0(3) : iYT(3) = iY0(3)
        Else
            ' For a non-negative width, only corners 2 and 3 move out to the outer edge.
            iT(2) = iX0(2) : iYT(2) = iY0(2)
            iT(3) = iX0(3) : iYT(3) = iY0(3)
        End If

        If Full_Intg = True Then
            Dim nXm As Integer, nYn As Integer, Xab() As Integer, Yab() As Integer
            Dim iXm() As Integer, iYn() As Integer, Alln As Integer, Allk As Integer
            Dim allIn As Integer, nCount As Integer, Wc As Double, AGc As Double, Aq() As Double
            Dim Qc As Double, Qo As Double, nAllCount As Integer
            Dim s As Integer, w As Integer, allS() As Integer, allW() As Integer, allQ() As Double

            nXm = cVariables.Get_Base_Variable(616, GroupID, 0, 1)
            nYn = cVariables.Get_Base_Variable(617, GroupID, 0, 1)
            ReDim Xab(2), Yab(2)
            Call cMath.zCalc_Extreme_Rectangle_XY(iX0, iY0, Xab, Yab)
            Xab(1) -= 2 : Xab(2) += 2 : Yab(1) -= 2 : Yab(2) += 2
            iXm = cMath.Integrate_Mesh(Xab, nXm, "X")
            iYn = cMath.Integrate_Mesh(Yab, nYn, "Y")
            M = iXm(0) * iYn(0)
            ReDim IntgInfo(M, 4)
            Wc = cVariables.Get_Base_Variable(127, 110, 0, 1)
            Qc = cVariables.Get_Base_Variable(628, GroupID, 0, 1)
            AGc = cVariables.Get_Base_Variable(634, GroupID, 0, 1)
            AGc = AGc * Qc * Wc
            ReDim allS(4), allW(4), allQ(4)

            For Alln = 2 To iXm(0) - 1
                For Allk = 2 To iYn(0) - 1
                    allIn = Check_XY_Inside_Polygon(iXm(Alln), iYn(Allk), iX0, iY0)
                    If allIn >= 0 Then
                        nCount += 1

                        IntgInfo(nCount, 0).Z = Z
                        IntgInfo(nCount, 1).X = (iXm(Alln - 1) + iXm(Alln)) \ 2
                        IntgInfo(nCount, 2).X = IntgInfo(nCount, 1).X
                        IntgInfo(nCount, 3).X = (iXm(Alln) + iXm(Alln + 1)) \ 2
                        IntgInfo(nCount, 4).X = IntgInfo(nCount, 3).X
                        IntgInfo(nCount, 1).Y = (iYn(Allk - 1) + iYn(Allk)) \ 2
                        IntgInfo(nCount, 4).Y = IntgInfo(nCount, 1).Y
                        IntgInfo(nCount, 2).Y = (iYn(Allk) + iYn(Allk + 1)) \ 2
                        IntgInfo(nCount, 3).Y = IntgInfo(nCount, 2).Y
                        w = 0
                        ' Only two regions remain: the crest at full load and the single sloped
                        ' strip on the 1/4 side.
                        For s = 1 To 2
                            Select Case s
                                Case 1
                                    allS(1) = iT(1) : allW(1) = iYT(1) : allQ(1) = AGc
                                    allS(2) = iT(2) : allW(2) = iYT(2) : allQ(2) = AGc
                                    allS(3) = iT(3) : allW(3) = iYT(3) : allQ(3) = AGc
                                    allS(4) = iT(4) : allW(4) = iYT(4) : allQ(4) = AGc
                                    'Only one case 2
                                Case 2
                                    allS(1) = iX0(1) : allW(1) = iY0(1) : allQ(1) = 0
                                    allS(2) = iT(1) : allW(2) = iYT(1) : allQ(2) = AGc
                                    allS(3) = iT(4) : allW(3) = iYT(4) : allQ(3) = AGc
                                    allS(4) = iX0(4) : allW(4) = iY0(4) : allQ(4) = 0
                            End Select
                            w = Check_XY_Inside_Polygon(iXm(Alln), iYn(Allk), allS, allW)
                            If w >= 0 Then
                                If s = 1 Then
                                    Qo = AGc
                                Else
                                    Qo = cMath.zCalc_4th_Corner_Pr(allS, allW, allQ, iXm(Alln), iYn(Allk))
                                End If
                                Exit For
                            End If
                        Next s
                        IntgInfo(nCount, 0).Qo = Qo : IntgInfo(nCount, 1).Qo = Qo
                    End If
                Next Allk
            Next Alln
            IntgInfo(0, 0).nInt = nCount
            Ar = cMath.zCalc_Polygon_Area_CInt(iX0, iY0)
        End If

        IntgInfo(0, 0).Z = Z
        For M = 1 To 2
            IntgInfo(0, M).X = EmbX(M) : IntgInfo(0, M).Y = EmbY(M)
        Next M
        ReDim DrwgInfo(4)

        DrwgInfo(0).nXY = 4
        For M = 1 To 4
            DrwgInfo(M).X = iX0(M) : DrwgInfo(M).Y = iY0(M) : DrwgInfo(M).Xtop = iT(M) : DrwgInfo(M).Ytop = iYT(M)
        Next M
        Integrate_Embankment_Half = Ar

    End Function

    ''' <summary>
    ''' Sets up a uniform load over the whole site without cells or outline. The load goes into row
    ''' 1, while nInt and nXY stay 0.
    ''' </summary>
    Friend Sub Integrate_Entire_Site(ByVal GroupID As Integer, ByVal Z As Integer, _
                    ByVal PrString As String, ByVal Full_Intg As Boolean)
        Dim Q As Double

        ' The table is only 2 by 2 because no cell corners are stored.
        ReDim IntgInfo(1, 1)
        If Full_Intg = True Then
            If PrString <> "" Then
                Q = CDbl(PrString)
            Else
                ' Without PrString the load comes from 635, scaled by 1000.
                Q = CDbl(cVariables.Get_Base_Variable(635, GroupID, 0, 1))
                Q *= 1000
            End If
            IntgInfo(0, 0).nInt = 0
            IntgInfo(1, 0).Z = Z
            IntgInfo(1, 0).Qo = Q : IntgInfo(1, 1).Qo = Q
        End If

        IntgInfo(0, 0).nXY = 0
        IntgInfo(0, 0).Z = Z

    End Sub

    ''' <summary>
    ''' Returns sorted, distinct grid coordinates between Sxy(1) and Sxy(2). Element 0 holds the
    ''' count and elements 1..count hold the values. The array is sized to every candidate value, so
    ''' slots past the count stay 0.
    ''' </summary>
    Friend Function Integrate_Mesh(ByVal Sxy() As Integer, ByVal dxy_Steps As Integer, _
                        ByVal Direction As String) As Integer()
        Dim o As Object, x As Double, Dx As Double, X1 As Integer

        Dim M As Integer, N As Integer, i As Integer
        Dim S As New ArrayList

        Dim Rtn() As Integer, j As Integer
        ' A step count below 1 falls back to 4 intervals.
        If dxy_Steps < 1 Then dxy_Steps = 4
        ' Both ends are added explicitly because the floating-point stepping below may stop just
        ' short of Sxy(2).
        S.Add(Sxy(1))
        S.Add(Sxy(2))
        Dx = CDbl(Sxy(2) - Sxy(1)) / dxy_Steps
        ' The loop variable is the Double x (Visual Basic names are case-insensitive). Example:
        ' Sxy = (-2, 1002) with 4 steps gives Dx = 251 and the values -2, 249, 500, 751, 1002.
        For X = Sxy(1) To Sxy(2) Step Dx
            S.Add(CInt(X))
        Next X
        ' Lines from the shared Coord_X or Coord_Y lists that fall strictly inside the range are
        ' added, so the grid also passes through those coordinates.
        If Direction = "X" Then
            For M = 1 To Coord_X(0)
                If Coord_X(M) > Sxy(1) And Coord_X(M) < Sxy(2) Then S.Add(Coord_X(M))
            Next M
        Else
            For M = 1 To Coord_Y(0)
                If Coord_Y(M) > Sxy(1) And Coord_Y(M) < Sxy(2) Then S.Add(Coord_Y(M))
            Next M
        End If
        S.Sort()
        ReDim Rtn(S.Count)
        X1 = S.Item(0)
        j = 1
        Rtn(j) = X1
        N = 0
        ' After sorting, a value is kept only when it exceeds the last kept value, which removes
        ' duplicates such as the ends added twice.
        For Each o In S
            X1 = CInt(o)
            If X1 > Rtn(j) Then
                j += 1
                Rtn(j) = X1
            End If
        Next o
        Rtn(0) = j
        Integrate_Mesh = Rtn


    End Function

    ''' <summary>
    ''' Sets I2to1 to the 2:1 load-spread factor at depth Z for the point X,Y, using the rectangle
    ''' or circle left in the IntgInfo header by the latest builder. Points outside the spread
    ''' footprint get 0.
    ''' </summary>
    Friend Sub zCalc_Influence_Factor_2To1(ByVal r As Integer, ByVal X As Integer, _
                ByVal Y As Integer, ByVal Z As Integer, ByRef I2to1 As Double)

        Dim Ir As Integer, Xa As Integer, Ya As Integer, L As Integer, w As Integer
        Dim Xf As Integer, Yf As Integer, Dxg As Double, Dyg As Double, DTg As Integer
        Ir = -1

        ' A non-zero header R selects the circle branch (Integrate_Circle); R = 0 with W and L
        ' selects the rectangle branch (Integrate_Rectangle).
        If IntgInfo(0, 0).R > 0 Then
            Xf = IntgInfo(0, 0).X
            Yf = IntgInfo(0, 0).Y
            ' At depth Z the footprint grows by Z/2 on every side, so the circle's test radius
            ' becomes R + Z/2.
            DTg = CInt(IntgInfo(0, 0).R + Z / 2)
            Ir = Check_XY_Inside_Circle(X, Y, Xf, Yf, DTg)
            ' The circle is treated as a 2R by 2R square in the factor below.
            Dxg = IntgInfo(0, 0).R * 2
            Dyg = IntgInfo(0, 0).R * 2
        Else
            Dim filX(4) As Integer, filY(4) As Integer
            ' The rectangle is widened by Z/2 on each side, matching the 2:1 spread.
            filX(1) = CInt(IntgInfo(0, 0).X - IntgInfo(0, 0).W / 2 - Z / 2)
            filX(2) = filX(1)
            filX(3) = CInt(IntgInfo(0, 0).X + IntgInfo(0, 0).W / 2 + Z / 2)
            filX(4) = filX(3)
            filY(1) = CInt(IntgInfo(0, 0).Y - IntgInfo(0, 0).L / 2 - Z / 2)
            filY(2) = CInt(IntgInfo(0, 0).Y + IntgInfo(0, 0).L / 2 + Z / 2)
            filY(3) = filY(2)
            filY(4) = filY(1)

            Ir = Check_XY_Inside_Polygon(X, Y, filX, filY)
            ' The 2 units added to each side by Integrate_Rectangle are removed again here.
            Dxg = IntgInfo(0, 0).W - 2
            Dyg = IntgInfo(0, 0).L - 2
        End If
        I2to1 = 0
        If Ir >= 0 Then
            ' Load area over spread area, B*L/((B+Z)*(L+Z)). Example: Dxg = 1000, Dyg = 2000 and Z
            ' = 1000 give 2,000,000/6,000,000 = 0.333.
            I2to1 = (Dxg * Dyg) / ((Dxg + Z) * (Dyg + Z))
        End If
    End Sub

    ''' <summary>
    ''' Corner influence factors for a w by l rectangle at depth Z. IB uses the Boussinesq corner
    ''' formula in Newmark's form, and IW uses the Westergaard formula with zero Poisson's ratio.
    ''' Method 1 computes IB, 2 computes IW, and 12 or 123 compute both; any other Method leaves
    ''' both ByRef arguments unchanged.
    ''' </summary>
    Friend Sub zCalc_Influence_Factor_BW(ByVal Method As Integer, ByVal w As Integer, _
                    ByVal l As Integer, ByVal Z As Integer, ByRef IB As Double, ByRef IW As Double)
        Dim M As Double, N As Double, Calcb As Boolean, Calcw As Boolean
        Dim A As Double, X As Double, Y As Double, D As Double, E As Double
        Dim prXp As Double, prYr As Double, prP As Double, prq As Double, prr As Double
        Dim PI As Double
        Dim IM As Double, prIn As Double
        PI = 3.141592654
        Calcb = False
        Select Case Method
            Case 1
                Calcb = True
            Case 2
                Calcw = True
            Case 12, 123
                Calcb = True : Calcw = True
        End Select

        ' At Z = 0 the ratios would divide by zero, so the surface value of 0.25 is returned
        ' instead.
        If Z > 0 Then
            ' Integer operands with / give a Double, so m = w/Z and n = l/Z are not truncated.
            prXp = w / Z
            prYr = l / Z
            prP = prXp * prYr
            prq = prXp * prXp : prr = prYr * prYr
            prIn = prq * prr : IM = prq + prr
            D = IM + 1 : E = IM + 2
            'Calc Ib
            X = Math.Sqrt(D)
            If Calcb Then
                ' A is 2mn*sqrt(m^2+n^2+1)/(m^2+n^2+1+m^2n^2), and Y is (m^2+n^2+2)/(m^2+n^2+1).
                A = (2 * prP * X / (D + prIn))
                Y = E / D
                M = Math.Abs(Math.Atan(2 * prP * X / (D - prIn)))
                ' When m^2*n^2 exceeds m^2+n^2+1 the arctangent argument turns negative, so the
                ' angle is taken as pi minus its absolute value. Example: m = n = 1 takes the
                ' first branch and gives IB about 0.1752.
                If D > prIn Then
                    IB = (A * Y + M) / (4 * PI)
                Else
                    IB = (A * Y + PI - M) / (4 * PI)
                End If
            End If
            'Calc Iw
            If Calcw Then
                ' Westergaard terms 1/(2m^2), 1/(2n^2) and 1/(4m^2n^2); the arctangent of 1/N is
                ' the inverse cotangent of N. Example: m = n = 1 gives N = sqrt(1.25) and IW about
                ' 0.1161.
                A = 1 / (2 * prq)
                X = 1 / (2 * prr)
                Y = 1 / (4 * prIn)
                N = Math.Sqrt(A + X + Y)
                IW = Math.Atan(1 / N) / (2 * PI)
                IW = Math.Abs(IW)
            End If
        Else
            If Calcb Then IB = 0.25
            If Calcw Then IW = 0.25
        End If

    End Sub

    ''' <summary>
    ''' Interpolates a value at (Xo,Yo) from three points X(1..3), Y(1..3) with values Pr(1..3),
    ''' that is, on the plane through them. It intersects the line from point 2 through the target
    ''' with the line from point 1 to point 3, interpolates along 1-3 to that crossing, then
    ''' interpolates from point 2 to the crossing by distance.
    ''' </summary>
    Friend Function zCalc_4th_Corner_Pr(ByVal X() As Integer, ByVal Y() As Integer, _
                        ByVal Pr() As Double, ByVal Xo As Integer, ByVal Yo As Integer) As Double

        Dim Pr1(3) As Integer, PAvg As Double, SPt As Double
        Dim A1T As Double, B1T As Double, C_T As Double, MT As Double, M1T As Double
        Dim ST As Double, YCT As Double, XCT As Double, D1T As Double, DST As Double
        Dim A2T As Double, B2T As Double, DXT As Double, DYT As Double
        Dim B3T As Double, M3T As Double
        ' The values are compared at a resolution of 0.001; when all three match, the constant
        ' value is returned without any geometry.
        Pr1(1) = CInt(Pr(1) * 1000) : Pr1(2) = CInt(Pr(2) * 1000) : Pr1(3) = CInt(Pr(3) * 1000)
        If Pr1(1) = Pr1(2) And Pr1(1) = Pr1(3) Then
            zCalc_4th_Corner_Pr = Pr(1)
        Else
            ' Zero denominators are replaced by small constants here and below, so vertical lines
            ' and coincident points give large finite slopes rather than a division by zero.
            A1T = X(3) - X(1) : B1T = Y(3) - Y(1)
            If A1T = 0 Then A1T = 1 / 1000
            D1T = Pr(3) - Pr(1)
            M1T = B1T / A1T
            A2T = Y(1) - M1T * X(1)
            DST = Math.Sqrt(A1T ^ 2 + B1T ^ 2)
            If DST = 0 Then DST = 1 / 1000


            ' Line from point 2 through the target; MT is the target's distance from point 2.
            A1T = Xo - X(2) : B1T = Yo - Y(2)
            If A1T = 0 Then A1T = 1 / 1000
            M3T = B1T / A1T
            B2T = Y(2) - M3T * X(2)
            MT = Math.Sqrt(A1T ^ 2 + B1T ^ 2)
            If MT = 0 Then MT = 1 / 1000


            C_T = M1T - M3T
            If C_T = 0 Then C_T = 0.00001

            ' Example: points (0,0)=0, (0,1000)=0 and (1000,0)=100 with target (250,500) give the
            ' crossing (500,0), where the value is 50. The target lies halfway from point 2 to the
            ' crossing, so the result is 25.
            XCT = (B2T - A2T) / C_T 'xc, yc = point of intersection of the 2 line's
            YCT = M1T * XCT + A2T
            A1T = XCT - X(1) : B1T = YCT - Y(1)
            ST = Math.Sqrt(A1T ^ 2 + B1T ^ 2) ' st = dist. of xc, yc to 1st point
            ' PAvg is the value at the crossing, interpolated by its distance from point 1 along
            ' the 1-3 line.
            PAvg = Pr(1) + (Pr(3) - Pr(1)) / DST * ST
            A1T = XCT - X(2) : B1T = YCT - Y(2)
            SPt = Math.Sqrt(A1T ^ 2 + B1T ^ 2)
            If SPt = 0 Then SPt = 1 / 1000
            ' The value is scaled from point 2 to the crossing by the ratio of distances; the
            ' target is not required to lie between them.
            zCalc_4th_Corner_Pr = Pr(2) + (PAvg - Pr(2)) / SPt * MT
        End If

    End Function

    ''' <summary>
    ''' Fills Sx(1)/Sx(2) with the minimum and maximum X and Sy(1)/Sy(2) with the minimum and
    ''' maximum Y over indices 1..UBound, ignoring slot 0. The input needs at least element 1.
    ''' </summary>
    Private Sub zCalc_Extreme_Rectangle_XY(ByVal X() As Integer, ByVal Y() As Integer, _
                                ByRef Sx() As Integer, ByRef Sy() As Integer)
        Dim i As Integer

        Sx(1) = X(1)
        Sx(2) = X(1)
        Sy(1) = Y(1)
        Sy(2) = Y(1)
        For i = 2 To UBound(X)
            Sx(1) = Math.Min(Sx(1), X(i))
            Sx(2) = Math.Max(Sx(2), X(i))
        Next i
        For i = 2 To UBound(Y)
            Sy(1) = Math.Min(Sy(1), Y(i))
            Sy(2) = Math.Max(Sy(2), Y(i))
        Next i
    End Sub

    Friend Sub Match_Shape_Area(ByVal GroupID As Integer, ByVal Shape_Name As String, _
                    ByVal Shape_Area As Double)
        Dim S As Double, A As Double, n As Integer, D As Double

        For n = 1 To IntgInfo(0, 0).nInt
            ' Each cell's area is width (corner 4 X minus corner 1 X) times height (corner 2 Y
            ' minus corner 1 Y). Example: corners 0..1000 by 0..500 give 500,000.
            A = CDbl(IntgInfo(n, 4).X - IntgInfo(n, 1).X) * CDbl(IntgInfo(n, 2).Y - IntgInfo(n, 1).Y)
            S += A
        Next n
        If IntgInfo(0, 0).nInt > 0 Then
            ' D is the cell total as a percentage of Shape_Area. Example: S = 4,200,000 with
            ' Shape_Area = 4,000,000 gives 105.
            D = S / Shape_Area * 100
        End If
    End Sub


    ''' <summary>
    ''' Treats element 1 of each pair as the abscissa and element 2 as the ordinate, and returns the
    ''' abscissa where the line through the pairs reaches Y0. Example: (0,10) and (10,30) give slope
    ''' 2 and intercept 10, so Y0 = 20 returns 5.
    ''' </summary>
    Friend Function zCalc_Interpolate(ByVal XY1 As Double(), ByVal XY2 As Double(), _
                ByVal Y0 As Double) As Double
        Dim M As Double, b As Double, Dy As Double, Dx As Double
        Dim Rtn(2) As Double
        ' A zero run or a zero slope is replaced by 1E-20, so a degenerate line returns a very
        ' large value instead of failing.
        Dy = XY2(1) - XY1(1) : If Dy = 0 Then Dy = 0.00000000000000000001
        Dx = XY2(2) - XY1(2)
        M = Dx / Dy : b = XY1(2) - M * XY1(1)
        If M = 0 Then M = 0.00000000000000000001
        zCalc_Interpolate = (Y0 - b) / M

    End Function


    ''' <summary>
    ''' Returns the crossing of two infinite lines given by two points each: element 1 is X and
    ''' element 2 is Y, while slot 0 is left 0. Example: (0,0)-(2,2) and (0,2)-(2,0) meet at (1,1).
    ''' </summary>
    Friend Function zCalc_Lines_Intersect(ByVal L1X As Double(), ByVal L1Y As Double(), _
                    ByVal L2X As Double(), ByVal L2Y As Double()) As Double()
        Dim M(2) As Double, n(2) As Double, Dx(2) As Double, Dy(2) As Double
        Dim MN As Double, Xi As Double
        Dim Res(2) As Double
        Dim K As Double
        Dx(1) = L1X(2) - L1X(1)
        Dy(1) = L1Y(2) - L1Y(1)
        ' A vertical line gets a huge slope instead of a division by zero, so its crossing is
        ' close to, but not exactly, its X.
        If Dx(1) = 0 Then Dx(1) = 0.00000000000000000001
        M(1) = Dy(1) / Dx(1)
        n(1) = L1Y(1) - M(1) * L1X(1)

        Dx(2) = L2X(2) - L2X(1)
        Dy(2) = L2Y(2) - L2Y(1)
        If Dx(2) = 0 Then Dx(2) = 0.00000000000000000001
        M(2) = Dy(2) / Dx(2)
        n(2) = L2Y(1) - M(2) * L2X(1)

        MN = M(1) - M(2)
        ' Parallel lines give a tiny slope difference, so the result is very large and finite
        ' rather than an error.
        If MN = 0 Then MN = 0.00000000000000000001
        Xi = (n(2) - n(1)) / MN
        K = M(1) * Xi + n(1)
        Res(1) = Xi
        Res(2) = K
        zCalc_Lines_Intersect = Res

    End Function

    ''' <summary>
    ''' Shoelace area of a polygon stored in 1-based Integer arrays, with the last vertex joined
    ''' back to vertex 1. The absolute value makes the vertex direction irrelevant.
    ''' </summary>
    Friend Function zCalc_Polygon_Area_CInt(ByVal X() As Integer, ByVal Y() As Integer) As Double
        Dim G(2) As Double, Ng As Integer, K As Integer, M As Integer, N As Integer
        Dim Xg() As Double, Yg() As Double
        Ng = UBound(X)
        ReDim Xg(Ng), Yg(Ng)
        ' Coordinates are copied to Double before multiplying, because products of
        ' thousandth-scaled Integers such as 50000*50000 would overflow Integer.
        For K = 1 To Ng : Xg(K) = X(K) : Yg(K) = Y(K) : Next K
        For M = 1 To Ng - 1
            G(1) = G(1) + (Xg(M) * Yg(M + 1))
        Next M
        G(1) = G(1) + Xg(Ng) * Yg(1)

        For M = 1 To Ng - 1
            G(2) = G(2) + (Yg(M) * Xg(M + 1))
        Next M
        G(2) = G(2) + Yg(Ng) * Xg(1)
        ' Example: square (0,0),(0,2),(2,2),(2,0) gives G(1) = 0 and G(2) = 8, so the area is 4.
        zCalc_Polygon_Area_CInt = Math.Abs((G(2) - G(1)) / 2)
    End Function


    ''' <summary>
    ''' Same shoelace area as zCalc_Polygon_Area_CInt for 1-based Double arrays, which need no
    ''' conversion.
    ''' </summary>
    Friend Function zCalc_Polygon_Area_CDbl(ByVal X() As Double, ByVal Y() As Double) As Double
        Dim G(2) As Double, Ng As Integer, K As Integer, M As Integer, N As Integer

        Ng = UBound(X)
        For M = 1 To Ng - 1
            G(1) = G(1) + X(M) * Y(M + 1)
        Next M
        G(1) = G(1) + X(Ng) * Y(1)

        For M = 1 To Ng - 1
            G(2) = G(2) + Y(M) * X(M + 1)
        Next M
        G(2) = G(2) + Y(Ng) * X(1)
        zCalc_Polygon_Area_CDbl = Math.Abs((G(2) - G(1)) / 2)
    End Function

    ''' <summary>
    ''' Builds the four corners of a rectangle of width EmbB centred on the segment
    ''' EmbX/EmbY(1)-(2). Corners 1 and 2 lie at the first endpoint and 3 and 4 at the second. With
    ''' Y increasing upward, corners 1 and 4 lie to the right of the direction of travel from
    ''' endpoint 1 to endpoint 2, and 2 and 3 to the left.
    ''' </summary>
    Private Sub zCalc_Embankment_Coordinates(ByVal EmbX() As Integer, ByVal EmbY() As Integer, _
                                ByVal EmbB As Integer, ByRef X() As Integer, ByRef Y() As Integer)
        Dim q As Double, A As Double, Cq As Double, qRy As Integer, qRx As Integer, Dx As Integer, Dy As Integer

        ' A vertical centreline has no finite slope, so its angle is set directly to pi/2.
        Dy = EmbY(2) - EmbY(1) : Dx = EmbX(2) - EmbX(1)
        Select Case Dx
            Case 0
                q = (Math.PI / 2)
            Case Else
                'slope of embankment centerline and x-axis
                q = Math.Atan(Dy / Dx)
                'we want the slope of a line perpendicular to embankment centerline
                '   and the x-axis
        End Select
        ' Turning the centreline angle by a quarter turn gives the direction across the
        ' embankment.
        q = q - (Math.PI / 2)

        A = Math.Sin(q)
        Cq = Math.Cos(q)
        ' The half-width offsets are kept as positive magnitudes, and the four sign branches below
        ' pick their directions. A negative EmbB therefore gives the same corners as its absolute
        ' value.
        qRx = Math.Abs(CInt((EmbB / 2) * Cq))
        qRy = Math.Abs(CInt((EmbB / 2) * A))
        ' Build a rectangle corresponding to the embankment area
        '    parallel and perpendicular to emb centerline
        If Dy >= 0 Then
            If Dx >= 0 Then
                'Consider the case of only 1 embankment which should go through
                '   The first centerline point typically in the case of a curve
                X(1) = EmbX(1) + qRx
                ' Example: centreline (0,0) to (10000,0) with EmbB = 2000 gives qRx = 0 and qRy =
                ' 1000, so the corners are (0,-1000), (0,1000), (10000,1000) and (10000,-1000).
                Y(1) = EmbY(1) - qRy
                X(2) = EmbX(1) - qRx
                Y(2) = EmbY(1) + qRy
                X(3) = EmbX(2) - qRx
                Y(3) = EmbY(2) + qRy
                X(4) = EmbX(2) + qRx
                Y(4) = EmbY(2) - qRy
            Else
                X(1) = EmbX(1) + qRx
                Y(1) = EmbY(1) + qRy
                X(2) = EmbX(1) - qRx
                Y(2) = EmbY(1) - qRy
                X(3) = EmbX(2) - qRx
                Y(3) = EmbY(2) - qRy
                X(4) = EmbX(2) + qRx
                Y(4) = EmbY(2) + qRy
            End If
        Else
            If Dx >= 0 Then
                X(1) = EmbX(1) - qRx
                Y(1) = EmbY(1) - qRy
                X(2) = EmbX(1) + qRx
                Y(2) = EmbY(1) + qRy
                X(3) = EmbX(2) + qRx
                Y(3) = EmbY(2) + qRy
                X(4) = EmbX(2) - qRx
                Y(4) = EmbY(2) - qRy
            Else
                X(1) = EmbX(1) - qRx
                Y(1) = EmbY(1) + qRy
                X(2) = EmbX(1) + qRx
                Y(2) = EmbY(1) - qRy
                X(3) = EmbX(2) + qRx
                Y(3) = EmbY(2) - qRy
                X(4) = EmbX(2) - qRx
                Y(4) = EmbY(2) + qRy
            End If
        End If
    End Sub

    ''' <summary>
    ''' True when Xx lies between X1 and X2 inclusive, in either order, compared after rounding each
    ''' to thousandths. Example: X1 = 2, X2 = 1 and Xx = 1.0004 give 1000 &gt;= 1000, so the result
    ''' is True.
    ''' </summary>
    Friend Function Check_If_Between(ByVal X1 As Double, ByVal X2 As Double, ByVal Xx As Double) As Boolean

        Dim Xo As Long, Xa As Long, Xb As Long, t As Double, Rtn As Boolean
        If X2 < X1 Then
            t = X1 : X1 = X2 : X2 = t
        End If
        ' CLng rounds to the nearest whole number, so values within 0.0005 of an end count as on
        ' it.
        Xo = CLng(Xx * 1000) : Xa = CLng(X1 * 1000) : Xb = CLng(X2 * 1000)
        Rtn = False
        If Xo >= Xa And Xo <= Xb Then Rtn = True

        Check_If_Between = Rtn
    End Function

    ''' <summary>
    ''' Returns perimeter in element 1 and cross-section area in elements 2 and 3, from a Diameter
    ''' divided by 1000. An unmatched Pile_Shape returns all zeros.
    ''' </summary>
    Friend Function Calc_Pile_Shape_Areas(ByVal Pile_Shape As String, _
                    ByVal Diameter As Double) As Double()
        Dim Q(3) As Double, Ql As Double, Qw As Double, Qh As Double, Ns As Integer
        Dim Alpha As Double, Beta As Double, Xs As Double, Ys As Double, ns_Equi_Tri As Integer
        Dim As_Equi_Tri As Double, ns_Isos_Tri As Integer, As_Isos_Tri As Double

        Select Case Pile_Shape
            ' Example: a Diameter of 1000 gives perimeter pi and area pi/4.
            Case "Round"
                Q(1) = Diameter / 1000 * Math.PI
                Q(2) = (Diameter / 1000) ^ 2 * Math.PI / 4
                Q(3) = Q(2)
            Case "Square"
                Q(1) = 4 * Diameter / 1000
                Q(2) = (Diameter / 1000) ^ 2
                Q(3) = Q(2)
            Case "Hexagonal" 'Shape broken into triangles
                Ns = 12 'in how many triangles will you break the polygon?
                ' Diameter is taken across the flats, so Ys is the apothem, and each of the 12
                ' right triangles has a 30-degree angle at the centre. sin(Alpha)/sin(Beta) is
                ' tan(Alpha), so Xs is half a side. Example: Diameter 1000 gives perimeter 3.464
                ' and area 0.866.
                Ys = Diameter / 2 / 1000
                Alpha = (360 / Ns) * Math.PI / 180
                Beta = ((90 - 360 / Ns) * Math.PI / 180)
                Xs = Ys * Math.Sin(Alpha) / Math.Sin(Beta)
                As_Equi_Tri = Xs * Ys / 2
                Q(1) = Xs * Ns
                Q(2) = As_Equi_Tri * Ns
                Q(3) = Q(2)
            ' Both spellings are accepted. Sixteen right triangles with 22.5-degree centre angles
            ' give, for a Diameter of 1000, Xs = 0.2071, perimeter 3.314 and area 0.828.
            Case "Octagonal", "Octogonal"
                Ns = 16
                Ys = Diameter / 2 / 1000
                Alpha = (360 / Ns) * Math.PI / 180
                Beta = ((90 - 360 / Ns) * Math.PI / 180)
                Xs = Ys * Math.Sin(Alpha) / Math.Sin(Beta)
                As_Isos_Tri = Xs * Ys / 2
                Q(1) = Xs * Ns
                Q(2) = As_Isos_Tri * Ns
                Q(3) = Q(2)
        End Select
        Calc_Pile_Shape_Areas = Q
    End Function


End Class
