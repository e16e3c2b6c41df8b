' Stand-in for the ComponentOne 2D chart control (C1.Win.C1Chart, commercial, not served here).
' Written from its callers frmChart and frmTZGraph. The chart model (groups of data series, axes,
' header, footer, legend) is plain objects that the callers fill; the control draws it with
' System.Drawing: XY plots as lines and symbols, bar charts as clustered bars, each axis on the
' side its compass names, auto-scaled to round steps, and a scroll bar for an axis whose ScrollBar
' shows only a share (Scale) of its range. SaveImage and PrintChart draw the same picture into a
' bitmap or onto a printed page. Mono's System.Windows.Forms.DataVisualization cannot do the
' drawing: it is a skeleton that throws NotImplementedException as soon as a chart area is added.
Namespace Global.C1.Win.C1Chart

    Public Enum SymbolShapeEnum : None : Dot : Box : Tri : Diamond : Star : VerticalLine : HorizontalLine : Cross : Circle : Square : InvertedTri : DiagCross : OpenTri : OpenDiamond : OpenInvertedTri : End Enum
    Public Enum Chart2DTypeEnum : XYPlot : Pie : Bar : Area : Polar : Radar : Bubble : HiLo : HiLoOpenClose : Candle : Gantt : [Step] : Histogram : End Enum
    Public Enum CompassEnum : North : South : East : West : Radial : Orthogonal : End Enum
    Public Enum LinePatternEnum : None : Solid : Dash : Dot : DashDot : DashDotDot : End Enum
    Public Enum FormatEnum : NumericGeneral : NumericFixed : NumericManual : NumericCurrency : NumericPercentage : NumericScientific : DateManual : End Enum
    Public Enum AnnotationMethodEnum : Values : ValueLabels : Mixed : DataLabels : End Enum
    <Flags()> Public Enum AxisScrollBarButtonFlags : NoButtons = 0 : Decrement = 1 : Increment = 2 : ScrollButtons = 3 : [Default] = 4 : All = 7 : End Enum
    Public Enum SeriesDisplayEnum : Show : Hide : Exclude : ExcludeHoles : End Enum
    Public Enum PrintScaleEnum : NoScale : ScaleToFit : Stretch : Zoom : FitToSinglePage : End Enum

    ''' <summary>Font and colours of a title or the legend; no font means the chart's font.</summary>
    Public Class ChartStyle
        Public Property Font As System.Drawing.Font
        Public Property ForeColor As System.Drawing.Color = System.Drawing.Color.Black
        Public Property BackColor As System.Drawing.Color = System.Drawing.Color.Transparent
    End Class

    ''' <summary>Header or footer: text lines split by line feeds, centred above or below the chart.</summary>
    Public Class Title
        Public Property Text As String = ""
        Public Property Visible As Boolean
        Public Property Compass As CompassEnum
        Public ReadOnly Property Style As New ChartStyle
    End Class

    ''' <summary>One entry per shown series with a label; Text is the caption above the entries.</summary>
    Public Class Legend
        Public Property Text As String = ""
        Public Property Visible As Boolean
        Public Property Compass As CompassEnum = CompassEnum.East
        Public ReadOnly Property Style As New ChartStyle
    End Class

    Public Class ChartGridStyle
        Public Property Visible As Boolean
        Public Property Color As System.Drawing.Color = System.Drawing.Color.LightGray
        Public Property Pattern As LinePatternEnum = LinePatternEnum.Solid
        Public Property Thickness As Integer = 1
    End Class

    Public Class AxisScrollBar
        Public Property Visible As Boolean
        Public Property Min As Double
        Public Property Max As Double
        Public Property Buttons As AxisScrollBarButtonFlags = AxisScrollBarButtonFlags.Default
        Public Property Alignment As System.Drawing.StringAlignment
        Public Property Size As Integer = 16
        ''' <summary>Share of the axis range in view while the bar is visible: 0.1 shows a tenth.</summary>
        Public Property Scale As Double = 1
    End Class

    Public Class Axis
        Private vMin, vMax As Double
        Public Property AnnoFormat As FormatEnum
        ''' <summary>A .NET number format for the annotations, such as "#,##0.##".</summary>
        Public Property AnnoFormatString As String = ""
        ''' <summary>ValueLabels shows no numbers (this stand-in keeps no value labels).</summary>
        Public Property AnnoMethod As AnnotationMethodEnum
        Public Property AutoMajor As Boolean = True
        Public Property AutoMinor As Boolean = True
        Public Property AutoMax As Boolean = True
        Public Property AutoMin As Boolean = True
        ''' <summary>Setting a limit turns its automatic scaling off.</summary>
        Public Property Min As Double
            Get
                Return vMin
            End Get
            Set(ByVal value As Double)
                vMin = value : AutoMin = False
            End Set
        End Property
        Public Property Max As Double
            Get
                Return vMax
            End Get
            Set(ByVal value As Double)
                vMax = value : AutoMax = False
            End Set
        End Property
        Public Property UnitMajor As Double
        Public Property UnitMinor As Double
        Public Property Text As String = ""
        Public Property Font As System.Drawing.Font
        ''' <summary>Side of the plot: North or South for the horizontal axis, West or East for the vertical one.</summary>
        Public Property Compass As CompassEnum
        Public Property Reversed As Boolean
        Public Property Visible As Boolean = True
        Public ReadOnly Property GridMajor As New ChartGridStyle
        Public ReadOnly Property GridMinor As New ChartGridStyle
        Public ReadOnly Property ScrollBar As New AxisScrollBar
    End Class

    Public Class PlotArea
        Public Property Boxed As Boolean
    End Class

    ''' <summary>The axes; Inverted draws the X axis vertically and the Y axis horizontally.</summary>
    Public Class Area
        Public ReadOnly Property AxisX As New Axis With {.Compass = CompassEnum.South}
        Public ReadOnly Property AxisY As New Axis With {.Compass = CompassEnum.West}
        Public ReadOnly Property AxisY2 As New Axis With {.Compass = CompassEnum.East, .Visible = False}
        Public Property Inverted As Boolean
        Public ReadOnly Property PlotArea As New PlotArea
    End Class

    Public Class ChartGroups
        Public ReadOnly Property Group0 As New ChartGroup
        Public ReadOnly Property Group1 As New ChartGroup
        Default Public ReadOnly Property Item(ByVal index As Integer) As ChartGroup
            Get
                Return If(index = 0, Group0, Group1)
            End Get
        End Property
    End Class

    Public Class ChartGroup
        Public Property ChartType As Chart2DTypeEnum
        Public ReadOnly Property ChartData As New ChartData
    End Class

    Public Class ChartData
        Public ReadOnly Property SeriesList As New ChartDataSeriesCollection
    End Class

    Public Class ChartDataSeriesCollection
        Friend ReadOnly Items As New List(Of ChartDataSeries)
        Public Function AddNewSeries() As ChartDataSeries
            AddNewSeries = New ChartDataSeries
            Items.Add(AddNewSeries)
        End Function
        Public Sub Clear()
            Items.Clear()
        End Sub
        Public Sub RemoveAll()
            Items.Clear()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
    End Class

    ''' <summary>Hide and Exclude leave the series out of the picture and the legend.</summary>
    Public Class ChartDataSeries
        Public Property Label As String = ""
        Public Property Display As SeriesDisplayEnum
        Public ReadOnly Property LineStyle As New ChartLineStyle
        Public ReadOnly Property SymbolStyle As New ChartSymbolStyle
        Public ReadOnly Property X As New ChartDataArray
        Public ReadOnly Property Y As New ChartDataArray
        ''' <summary>Number of points; with no X values the points are numbered 1, 2, ...</summary>
        Friend Function Count() As Integer
            Return If(X.Length = 0, Y.Length, Math.Min(X.Length, Y.Length))
        End Function
        Friend Function XAt(ByVal i As Integer) As Double
            Return If(X.Length = 0, i + 1, X.Values(i))
        End Function
    End Class

    Public Class ChartDataArray
        Friend Values As Double() = {}
        ''' <summary>Copies any array or list of numbers; an entry that is no number becomes a hole (NaN).</summary>
        Public Sub CopyDataIn(ByVal data As Object)
            Dim L As New List(Of Double)
            For Each v As Object In CType(data, System.Collections.IEnumerable)
                L.Add(If(IsNumeric(v), CDbl(v), Double.NaN))
            Next
            Values = L.ToArray()
        End Sub
        Public Property Length As Integer
            Get
                Return Values.Length
            End Get
            Set(ByVal value As Integer)
                ReDim Preserve Values(value - 1)
            End Set
        End Property
    End Class

    Public Class ChartLineStyle
        Public Property Color As System.Drawing.Color = System.Drawing.Color.Black
        ''' <summary>None draws the points only.</summary>
        Public Property Pattern As LinePatternEnum = LinePatternEnum.Solid
        Public Property Thickness As Integer = 1
    End Class

    Public Class ChartSymbolStyle
        Public Property Shape As SymbolShapeEnum = SymbolShapeEnum.Box
        ''' <summary>Width of the symbol in pixels, less two.</summary>
        Public Property Size As Integer = 5
        Public Property Color As System.Drawing.Color = System.Drawing.Color.Black
    End Class

    Public Class C1Chart
        Inherits System.Windows.Forms.UserControl
        Implements System.ComponentModel.ISupportInitialize

        Private vArea As Area, vGroups As ChartGroups, vHeader, vFooter As Title, vLegend As Legend
        ''' <summary>The model as text when last drawn; Application.Idle redraws when it differs.</summary>
        Private Drawn As String
        Private Initializing As Boolean
        ''' <summary>Scroll bars of the horizontal and the vertical axis, each running 0 to 1000.</summary>
        Private ReadOnly HBar As New HScrollBar, VBar As New VScrollBar

        ''' <summary>The designer's saved layout; kept, not read (the callers set everything in code).</summary>
        Public Property PropBag As String
        Public Property PrintDialogUsage As Boolean = True

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
            For Each b As ScrollBar In New ScrollBar() {HBar, VBar}
                b.Visible = False : b.Maximum = 1000
                AddHandler b.ValueChanged, Sub() Invalidate()
                Controls.Add(b)
            Next
            Reset()
            AddHandler Application.Idle, AddressOf Idle
        End Sub

        Public ReadOnly Property ChartArea As Area
            Get
                Return vArea
            End Get
        End Property
        Public ReadOnly Property ChartGroups As ChartGroups
            Get
                Return vGroups
            End Get
        End Property
        Public ReadOnly Property Header As Title
            Get
                Return vHeader
            End Get
        End Property
        Public ReadOnly Property Footer As Title
            Get
                Return vFooter
            End Get
        End Property
        Public ReadOnly Property Legend As Legend
            Get
                Return vLegend
            End Get
        End Property

        ''' <summary>Back to an empty chart: no series, automatic axes, no titles, no legend.</summary>
        Public Sub Reset()
            vArea = New Area : vGroups = New ChartGroups : vLegend = New Legend
            vHeader = New Title With {.Compass = CompassEnum.North}
            vFooter = New Title With {.Compass = CompassEnum.South}
            HBar.Value = 0 : VBar.Value = 0
            Invalidate()
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            Initializing = True
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            Initializing = False
            Invalidate()
        End Sub

        ''' <summary>Writes the picture as it is on screen, without scroll bars, to fileName.</summary>
        Public Sub SaveImage(ByVal fileName As String, ByVal format As System.Drawing.Imaging.ImageFormat)
            Using b As New Bitmap(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height))
                Using g As Graphics = Graphics.FromImage(b)
                    Draw(g, New Rectangle(Point.Empty, b.Size), False)
                End Using
                b.Save(fileName, format)
            End Using
        End Sub

        ''' <summary>Prints one page with the chart inside bounds (page units); see PageBounds.</summary>
        Public Sub PrintChart(ByVal scale As PrintScaleEnum, ByVal bounds As Rectangle, ByVal pageSettings As System.Drawing.Printing.PageSettings)
            Using doc As New System.Drawing.Printing.PrintDocument
                doc.PrinterSettings = pageSettings.PrinterSettings
                doc.DefaultPageSettings = pageSettings
                AddHandler doc.PrintPage, Sub(s As Object, e As System.Drawing.Printing.PrintPageEventArgs) PrintPage(e.Graphics, PageBounds(scale, bounds))
                If PrintDialogUsage Then
                    Using d As New PrintDialog With {.Document = doc}
                        If d.ShowDialog() <> DialogResult.OK Then Exit Sub
                    End Using
                End If
                doc.Print()
            End Using
        End Sub

        ''' <summary>
        ''' Draws the chart at twice the resolution of the page units into a bitmap and that into rc
        ''' (Mono's printer graphics puts text in points, out of step with the lines).
        ''' </summary>
        Private Sub PrintPage(ByVal g As Graphics, ByVal rc As Rectangle)
            Using b As New Bitmap(Math.Max(1, rc.Width * 2), Math.Max(1, rc.Height * 2))
                Using bg As Graphics = Graphics.FromImage(b)
                    bg.ScaleTransform(2, 2)
                    Draw(bg, New Rectangle(0, 0, rc.Width, rc.Height), False)
                End Using
                g.DrawImage(b, rc)
            End Using
        End Sub

        ''' <summary>Stretch fills bounds, NoScale keeps the size on screen, the others keep the shape as large as fits.</summary>
        Private Function PageBounds(ByVal scale As PrintScaleEnum, ByVal bounds As Rectangle) As Rectangle
            If scale = PrintScaleEnum.Stretch Then Return bounds
            Dim w As Integer = Math.Max(1, ClientSize.Width), h As Integer = Math.Max(1, ClientSize.Height)
            Dim f As Double = If(scale = PrintScaleEnum.NoScale, 1, Math.Min(bounds.Width / w, bounds.Height / h))
            Return New Rectangle(bounds.X, bounds.Y, CInt(w * f), CInt(h * f))
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Not Initializing Then Draw(e.Graphics, ClientRectangle, True)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            RemoveHandler Application.Idle, AddressOf Idle
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>The callers change the model without telling the control, so it compares it with the last drawing when idle.</summary>
        Private Sub Idle(ByVal sender As Object, ByVal e As EventArgs)
            If Initializing OrElse Not Visible Then Exit Sub
            Dim sb As New System.Text.StringBuilder
            Sign(New Object() {vArea, vGroups, vHeader, vFooter, vLegend}, sb)
            If sb.ToString() <> Drawn Then Drawn = sb.ToString() : Invalidate()
        End Sub

        ''' <summary>Writes every field of the model objects (this namespace's classes), lists and values.</summary>
        Private Shared Sub Sign(ByVal o As Object, ByVal sb As System.Text.StringBuilder)
            If o Is Nothing Then
                sb.Append("~;")
            ElseIf TypeOf o Is Font Then
                Dim f As Font = o
                sb.Append(f.Name).Append(f.SizeInPoints).Append(f.Style).Append(";")
            ElseIf o.GetType().Namespace = GetType(C1Chart).Namespace AndAlso o.GetType().IsClass Then
                For Each fi In o.GetType().GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)
                    Sign(fi.GetValue(o), sb)
                Next
            ElseIf TypeOf o Is System.Collections.IEnumerable AndAlso Not TypeOf o Is String Then
                For Each x As Object In CType(o, System.Collections.IEnumerable)
                    Sign(x, sb)
                Next
                sb.Append("|")
            Else
                sb.Append(o).Append(";")
            End If
        End Sub

        ''' <summary>Axis range: Lo to Hi in all, ViewLo to ViewHi in view, and the step of the major and minor ticks.</summary>
        Private Class Span
            Public Lo, Hi, ViewLo, ViewHi, Major, Minor As Double
        End Class

        Private Shared Function Ok(ByVal v As Double) As Boolean
            Return Not (Double.IsNaN(v) OrElse Double.IsInfinity(v))
        End Function

        Private Shared Function Zoomed(ByVal m As Axis) As Boolean
            Return m.ScrollBar.Visible AndAlso m.ScrollBar.Scale > 0 AndAlso m.ScrollBar.Scale < 1
        End Function

        ''' <summary>A round step (1, 2, 2.5 or 5 times a power of ten) giving a tick every 70 pixels or so.</summary>
        Private Shared Function NiceStep(ByVal span As Double, ByVal pixels As Single) As Double
            Dim raw As Double = span / Math.Max(2, Math.Min(10, pixels / 70))
            Dim p As Double = 10 ^ Math.Floor(Math.Log10(raw)), f As Double = raw / p
            Return p * If(f <= 1, 1, If(f <= 2, 2, If(f <= 2.5, 2.5, If(f <= 5, 5, 10))))
        End Function

        ''' <summary>
        ''' Range of axis m for data lo to hi: automatic ends are rounded out to a step, set ends kept.
        ''' When zoomed, bar's position picks the part in view; the bar runs down the screen for a
        ''' vertical axis, so low values are at its end unless the axis is reversed.
        ''' </summary>
        Private Shared Function MakeScale(ByVal m As Axis, ByVal lo As Double, ByVal hi As Double, ByVal pixels As Single, ByVal bar As ScrollBar, ByVal zoom As Boolean, ByVal vertical As Boolean) As Span
            If lo > hi Then lo = 0 : hi = 1
            If Not m.AutoMin Then lo = m.Min
            If Not m.AutoMax Then hi = m.Max
            If hi <= lo Then
                Dim d As Double = If(lo = 0, 1, Math.Abs(lo) / 10)
                lo -= d : hi = lo + 2 * d
            End If
            Dim s As New Span With {.Major = NiceStep(hi - lo, pixels)}
            s.Lo = If(m.AutoMin, Math.Floor(lo / s.Major) * s.Major, lo)
            s.Hi = If(m.AutoMax, Math.Ceiling(hi / s.Major) * s.Major, hi)
            s.ViewLo = s.Lo : s.ViewHi = s.Hi
            If zoom Then
                bar.LargeChange = Math.Max(1, CInt(1000 * m.ScrollBar.Scale))
                Dim f As Double = Math.Min(1, bar.Value / Math.Max(1, bar.Maximum - bar.LargeChange + 1))
                If vertical <> m.Reversed Then f = 1 - f
                Dim w As Double = (s.Hi - s.Lo) * m.ScrollBar.Scale
                s.ViewLo = s.Lo + (s.Hi - s.Lo - w) * f : s.ViewHi = s.ViewLo + w
                s.Major = NiceStep(w, pixels)
            End If
            If Not m.AutoMajor AndAlso m.UnitMajor > 0 Then s.Major = m.UnitMajor
            s.Minor = If(Not m.AutoMinor AndAlso m.UnitMinor > 0, m.UnitMinor, s.Major / 5)
            Return s
        End Function

        Private Shared Function Ticks(ByVal s As Span, ByVal st As Double) As List(Of Double)
            Ticks = New List(Of Double)
            If st <= 0 OrElse (s.ViewHi - s.ViewLo) / st > 500 Then Exit Function
            For k As Long = CLng(Math.Ceiling(s.ViewLo / st - 0.000001)) To CLng(Math.Floor(s.ViewHi / st + 0.000001))
                Ticks.Add(k * st)
            Next
        End Function

        ''' <summary>Pixel of value v on an axis running from pixel a (low end) to pixel b.</summary>
        Private Shared Function Pos(ByVal v As Double, ByVal s As Span, ByVal a As Single, ByVal b As Single, ByVal rev As Boolean) As Single
            If rev Then Return Pos(v, s, b, a, False)
            Return CSng(a + (v - s.ViewLo) / (s.ViewHi - s.ViewLo) * (b - a))
        End Function

        Private Shared Function Anno(ByVal m As Axis, ByVal v As Double) As String
            If m.AnnoMethod = AnnotationMethodEnum.ValueLabels Then Return ""
            Return v.ToString(If(Len(m.AnnoFormatString) > 0, m.AnnoFormatString, "G"))
        End Function

        Private Shared Function NewPen(ByVal c As Color, ByVal width As Integer, ByVal p As LinePatternEnum) As Pen
            NewPen = New Pen(c, Math.Max(1, width))
            NewPen.DashStyle = CType(Math.Max(0, p - 1), Drawing2D.DashStyle)
        End Function

        Private Shared Sub DrawSymbol(ByVal g As Graphics, ByVal st As ChartSymbolStyle, ByVal p As PointF)
            Dim r As Single = st.Size / 2.0F + 1, x As Single = p.X, y As Single = p.Y
            Dim tri() As PointF = {New PointF(x, y - r), New PointF(x + r, y + r), New PointF(x - r, y + r)}
            Dim inv() As PointF = {New PointF(x, y + r), New PointF(x + r, y - r), New PointF(x - r, y - r)}
            Dim dia() As PointF = {New PointF(x, y - r), New PointF(x + r, y), New PointF(x, y + r), New PointF(x - r, y)}
            Using b As New SolidBrush(st.Color), pn As New Pen(st.Color)
                Select Case st.Shape
                    Case SymbolShapeEnum.Dot : g.FillEllipse(b, x - r / 2, y - r / 2, r, r)
                    Case SymbolShapeEnum.Box : g.FillRectangle(b, x - r, y - r, 2 * r, 2 * r)
                    Case SymbolShapeEnum.Square : g.DrawRectangle(pn, x - r, y - r, 2 * r, 2 * r)
                    Case SymbolShapeEnum.Circle : g.DrawEllipse(pn, x - r, y - r, 2 * r, 2 * r)
                    Case SymbolShapeEnum.Tri : g.FillPolygon(b, tri)
                    Case SymbolShapeEnum.OpenTri : g.DrawPolygon(pn, tri)
                    Case SymbolShapeEnum.InvertedTri : g.FillPolygon(b, inv)
                    Case SymbolShapeEnum.OpenInvertedTri : g.DrawPolygon(pn, inv)
                    Case SymbolShapeEnum.Diamond : g.FillPolygon(b, dia)
                    Case SymbolShapeEnum.OpenDiamond : g.DrawPolygon(pn, dia)
                    Case SymbolShapeEnum.None
                    Case Else
                        If st.Shape <> SymbolShapeEnum.HorizontalLine AndAlso st.Shape <> SymbolShapeEnum.DiagCross Then g.DrawLine(pn, x, y - r, x, y + r)
                        If st.Shape <> SymbolShapeEnum.VerticalLine AndAlso st.Shape <> SymbolShapeEnum.DiagCross Then g.DrawLine(pn, x - r, y, x + r, y)
                        If st.Shape = SymbolShapeEnum.DiagCross OrElse st.Shape = SymbolShapeEnum.Star Then
                            g.DrawLine(pn, x - r, y - r, x + r, y + r) : g.DrawLine(pn, x - r, y + r, x + r, y - r)
                        End If
                End Select
            End Using
        End Sub

        ''' <summary>Draws a title at the top (or the bottom, for South) of box and takes its room.</summary>
        Private Sub PlaceTitle(ByVal g As Graphics, ByVal t As Title, ByRef box As RectangleF)
            If Not t.Visible OrElse Len(t.Text) = 0 Then Exit Sub
            Dim f As Font = If(t.Style.Font, Font)
            Dim sf As New StringFormat With {.Alignment = StringAlignment.Center}
            Dim h As Single = g.MeasureString(t.Text, f, CInt(box.Width), sf).Height
            Dim south As Boolean = t.Compass = CompassEnum.South
            Using b As New SolidBrush(t.Style.ForeColor)
                g.DrawString(t.Text, f, b, New RectangleF(box.X, If(south, box.Bottom - h, box.Y), box.Width, h), sf)
            End Using
            If Not south Then box.Y += h + 4
            box.Height -= h + 4
        End Sub

        ''' <summary>Draws the legend beside (East, West) or above/below (North, South) box and takes its room.</summary>
        Private Sub PlaceLegend(ByVal g As Graphics, ByRef box As RectangleF, ByVal shown As List(Of ChartDataSeries), ByVal bars As List(Of ChartDataSeries))
            Dim items As List(Of ChartDataSeries) = shown.Where(Function(s) Len(s.Label) > 0).ToList()
            If Not vLegend.Visible OrElse (items.Count = 0 AndAlso Len(vLegend.Text) = 0) Then Exit Sub
            Dim f As Font = If(vLegend.Style.Font, Font), lh As Single = f.GetHeight(g) + 2
            Dim cap As SizeF = If(Len(vLegend.Text) > 0, g.MeasureString(vLegend.Text, f), SizeF.Empty)
            Dim cw As Single = 8 + items.Select(Function(s) 30 + g.MeasureString(s.Label, f).Width).DefaultIfEmpty(0).Max()
            Dim side As Boolean = vLegend.Compass = CompassEnum.East OrElse vLegend.Compass = CompassEnum.West
            Dim perRow As Integer = If(side, 1, Math.Max(1, CInt(Math.Floor(box.Width / cw))))
            Dim w As Single = Math.Max(cap.Width + 8, Math.Min(items.Count, perRow) * cw)
            Dim h As Single = cap.Height + Math.Ceiling(items.Count / perRow) * lh + 8
            Dim rc As RectangleF
            Select Case vLegend.Compass
                Case CompassEnum.East : rc = New RectangleF(box.Right - w, box.Y + (box.Height - h) / 2, w, h) : box.Width -= w + 6
                Case CompassEnum.West : rc = New RectangleF(box.X, box.Y + (box.Height - h) / 2, w, h) : box.X += w + 6 : box.Width -= w + 6
                Case CompassEnum.North : rc = New RectangleF(box.X + (box.Width - w) / 2, box.Y, w, h) : box.Y += h + 4 : box.Height -= h + 4
                Case Else : rc = New RectangleF(box.X + (box.Width - w) / 2, box.Bottom - h, w, h) : box.Height -= h + 4
            End Select
            Using tb As New SolidBrush(vLegend.Style.ForeColor), bb As New SolidBrush(vLegend.Style.BackColor)
                g.FillRectangle(bb, rc)
                g.DrawString(vLegend.Text, f, tb, rc.X + (rc.Width - cap.Width) / 2, rc.Y + 4)
                For j As Integer = 0 To items.Count - 1
                    Dim s As ChartDataSeries = items(j)
                    Dim x As Single = rc.X + 4 + (j Mod perRow) * cw, y As Single = rc.Y + 4 + cap.Height + (j \ perRow) * lh
                    If bars.Contains(s) Then
                        Using b As New SolidBrush(s.LineStyle.Color) : g.FillRectangle(b, x, y + 2, 22, lh - 6) : End Using
                        g.DrawRectangle(Pens.Black, x, y + 2, 22, lh - 6)
                    Else
                        If s.LineStyle.Pattern <> LinePatternEnum.None Then
                            Using pn As Pen = NewPen(s.LineStyle.Color, s.LineStyle.Thickness, s.LineStyle.Pattern) : g.DrawLine(pn, x, y + lh / 2, x + 22, y + lh / 2) : End Using
                        End If
                        DrawSymbol(g, s.SymbolStyle, New PointF(x + 11, y + lh / 2))
                    End If
                    g.DrawString(s.Label, f, tb, x + 28, y)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Draws the chart into r: titles, legend, then the plot with its grid, axes, annotations
        ''' and series. OnScreen also places the scroll bars of zoomed axes beside the plot.
        ''' </summary>
        Private Sub Draw(ByVal g As Graphics, ByVal r As Rectangle, ByVal OnScreen As Boolean)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Using b As New SolidBrush(BackColor) : g.FillRectangle(b, r) : End Using
            Dim box As RectangleF = RectangleF.Inflate(r, -6, -6)

            ' Series to draw, the bar series among them, and the range of their data
            Dim shown As New List(Of ChartDataSeries), bars As New List(Of ChartDataSeries), barX As New List(Of Double)
            Dim xlo As Double = Double.MaxValue, ylo As Double = Double.MaxValue, xhi As Double = Double.MinValue, yhi As Double = Double.MinValue
            For Each grp As ChartGroup In New ChartGroup() {vGroups.Group0, vGroups.Group1}
                For Each s As ChartDataSeries In grp.ChartData.SeriesList.Items
                    If s.Display = SeriesDisplayEnum.Hide OrElse s.Display = SeriesDisplayEnum.Exclude Then Continue For
                    shown.Add(s)
                    If grp.ChartType = Chart2DTypeEnum.Bar Then bars.Add(s)
                    For i As Integer = 0 To s.Count - 1
                        Dim x As Double = s.XAt(i), y As Double = s.Y.Values(i)
                        If Not (Ok(x) AndAlso Ok(y)) Then Continue For
                        If bars.Contains(s) Then barX.Add(x) : ylo = Math.Min(ylo, 0) : yhi = Math.Max(yhi, 0)
                        xlo = Math.Min(xlo, x) : xhi = Math.Max(xhi, x) : ylo = Math.Min(ylo, y) : yhi = Math.Max(yhi, y)
                    Next
                Next
            Next
            ' Bars take 80 % of the smallest gap between their X values (1 when there is one X value)
            barX = barX.Distinct().OrderBy(Function(v) v).ToList()
            Dim spacing As Double = If(barX.Count > 1, Enumerable.Range(1, barX.Count - 1).Min(Function(k) barX(k) - barX(k - 1)), 1)
            If bars.Count > 0 AndAlso xlo <= xhi Then xlo -= spacing / 2 : xhi += spacing / 2

            PlaceTitle(g, vHeader, box) : PlaceTitle(g, vFooter, box)
            PlaceLegend(g, box, shown, bars)

            ' The axes drawn across (h) and up (v); Inverted swaps the data's X and Y
            Dim inv As Boolean = vArea.Inverted
            Dim hAx As Axis = If(inv, vArea.AxisY, vArea.AxisX), vAx As Axis = If(inv, vArea.AxisX, vArea.AxisY)
            Dim hlo As Double = If(inv, ylo, xlo), hhi As Double = If(inv, yhi, xhi), vlo As Double = If(inv, xlo, ylo), vhi As Double = If(inv, xhi, yhi)
            Dim fh As Font = If(hAx.Font, Font), fv As Font = If(vAx.Font, Font), lh As Single = fh.GetHeight(g)
            Dim zoomH As Boolean = OnScreen AndAlso Zoomed(hAx), zoomV As Boolean = OnScreen AndAlso Zoomed(vAx)
            Dim top As Boolean = hAx.Compass = CompassEnum.North, right As Boolean = vAx.Compass = CompassEnum.East
            Dim sbH As Integer = If(zoomH, hAx.ScrollBar.Size, 0), sbV As Integer = If(zoomV, vAx.ScrollBar.Size, 0)
            Dim vs As Span = MakeScale(vAx, vlo, vhi, box.Height, VBar, zoomV, True), vw As Single = 0
            For Each t As Double In Ticks(vs, vs.Major)
                vw = Math.Max(vw, g.MeasureString(Anno(vAx, t), fv).Width)
            Next
            Dim hNeed As Single = sbH + If(hAx.Visible, 8 + lh * If(Len(hAx.Text) > 0, 2.2, 1.1), lh / 2)
            Dim vNeed As Single = sbV + If(vAx.Visible, 10 + vw + If(Len(vAx.Text) > 0, fv.GetHeight(g) * 1.3, 0), lh)
            Dim plot As New RectangleF(box.X + If(right, lh, vNeed), box.Y + If(top, hNeed, lh / 2), box.Width - vNeed - lh, box.Height - hNeed - lh / 2)
            If plot.Width < 10 OrElse plot.Height < 10 Then Exit Sub
            Dim hs As Span = MakeScale(hAx, hlo, hhi, plot.Width, HBar, zoomH, False)
            vs = MakeScale(vAx, vlo, vhi, plot.Height, VBar, zoomV, True)
            If OnScreen Then
                PlaceBar(HBar, zoomH, New Rectangle(CInt(plot.X), CInt(If(top, plot.Y - sbH, plot.Bottom)), CInt(plot.Width), sbH))
                PlaceBar(VBar, zoomV, New Rectangle(CInt(If(right, plot.Right, plot.X - sbV)), CInt(plot.Y), sbV, CInt(plot.Height)))
            End If
            Dim PX As Func(Of Double, Single) = Function(v) Pos(v, hs, plot.Left, plot.Right, hAx.Reversed)
            Dim PY As Func(Of Double, Single) = Function(v) Pos(v, vs, plot.Bottom, plot.Top, vAx.Reversed)
            Dim ToPx As Func(Of Double, Double, PointF) = Function(x, y) If(inv, New PointF(PX(y), PY(x)), New PointF(PX(x), PY(y)))

            ' Grid lines
            For Each gs As Tuple(Of ChartGridStyle, Span, Double, Boolean) In {Tuple.Create(hAx.GridMinor, hs, hs.Minor, True), Tuple.Create(vAx.GridMinor, vs, vs.Minor, False), Tuple.Create(hAx.GridMajor, hs, hs.Major, True), Tuple.Create(vAx.GridMajor, vs, vs.Major, False)}
                If Not gs.Item1.Visible Then Continue For
                Using pn As Pen = NewPen(gs.Item1.Color, gs.Item1.Thickness, gs.Item1.Pattern)
                    For Each t As Double In Ticks(gs.Item2, gs.Item3)
                        If gs.Item4 Then g.DrawLine(pn, PX(t), plot.Top, PX(t), plot.Bottom) Else g.DrawLine(pn, plot.Left, PY(t), plot.Right, PY(t))
                    Next
                End Using
            Next

            ' Axes with their ticks, annotations and titles
            Using pn As New Pen(ForeColor), tb As New SolidBrush(ForeColor)
                If vArea.PlotArea.Boxed Then g.DrawRectangle(pn, plot.X, plot.Y, plot.Width, plot.Height)
                If hAx.Visible Then
                    Dim y0 As Single = If(top, plot.Top, plot.Bottom), d As Single = If(top, -1, 1)
                    Dim sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = If(top, StringAlignment.Far, StringAlignment.Near)}
                    g.DrawLine(pn, plot.Left, y0, plot.Right, y0)
                    For Each t As Double In Ticks(hs, hs.Major)
                        g.DrawLine(pn, PX(t), y0, PX(t), y0 + d * 4)
                        g.DrawString(Anno(hAx, t), fh, tb, PX(t), y0 + d * (sbH + 5), sf)
                    Next
                    g.DrawString(hAx.Text, fh, tb, plot.X + plot.Width / 2, y0 + d * (sbH + 7 + lh), sf)
                End If
                If vAx.Visible Then
                    Dim x0 As Single = If(right, plot.Right, plot.Left), d As Single = If(right, 1, -1)
                    Dim sf As New StringFormat With {.Alignment = If(right, StringAlignment.Near, StringAlignment.Far), .LineAlignment = StringAlignment.Center}
                    g.DrawLine(pn, x0, plot.Top, x0, plot.Bottom)
                    For Each t As Double In Ticks(vs, vs.Major)
                        g.DrawLine(pn, x0, PY(t), x0 + d * 4, PY(t))
                        g.DrawString(Anno(vAx, t), fv, tb, x0 + d * (sbV + 6), PY(t), sf)
                    Next
                    Dim st As Drawing2D.GraphicsState = g.Save()
                    g.TranslateTransform(x0 + d * (sbV + 10 + vw + fv.GetHeight(g) / 2), plot.Y + plot.Height / 2)
                    g.RotateTransform(If(right, 90, -90))
                    g.DrawString(vAx.Text, fv, tb, 0, 0, New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center})
                    g.Restore(st)
                End If
            End Using

            ' Series: bars side by side around their X value, lines broken at holes, then symbols
            Dim clip As Drawing2D.GraphicsState = g.Save()
            g.SetClip(plot)
            For Each s As ChartDataSeries In shown
                If bars.Contains(s) Then
                    Dim w As Double = spacing * 0.8 / bars.Count, x0 As Double = -spacing * 0.4 + bars.IndexOf(s) * w
                    Using b As New SolidBrush(s.LineStyle.Color)
                        For i As Integer = 0 To s.Count - 1
                            If Not (Ok(s.XAt(i)) AndAlso Ok(s.Y.Values(i))) Then Continue For
                            Dim p1 As PointF = ToPx(s.XAt(i) + x0, 0), p2 As PointF = ToPx(s.XAt(i) + x0 + w, s.Y.Values(i))
                            Dim rc As RectangleF = RectangleF.FromLTRB(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y))
                            g.FillRectangle(b, rc) : g.DrawRectangle(Pens.Black, rc.X, rc.Y, rc.Width, rc.Height)
                        Next
                    End Using
                Else
                    Dim pts As New List(Of PointF)
                    Using pn As Pen = NewPen(s.LineStyle.Color, s.LineStyle.Thickness, s.LineStyle.Pattern)
                        For i As Integer = 0 To s.Count
                            If i < s.Count AndAlso Ok(s.XAt(i)) AndAlso Ok(s.Y.Values(i)) Then
                                pts.Add(ToPx(s.XAt(i), s.Y.Values(i)))
                            Else
                                If pts.Count > 1 AndAlso s.LineStyle.Pattern <> LinePatternEnum.None Then g.DrawLines(pn, pts.ToArray())
                                For Each p As PointF In pts : DrawSymbol(g, s.SymbolStyle, p) : Next
                                pts.Clear()
                            End If
                        Next
                    End Using
                End If
            Next
            g.Restore(clip)
        End Sub

        Private Shared Sub PlaceBar(ByVal bar As ScrollBar, ByVal shown As Boolean, ByVal rc As Rectangle)
            If shown AndAlso bar.Bounds <> rc Then bar.Bounds = rc
            If bar.Visible <> shown Then bar.Visible = shown
        End Sub

    End Class

End Namespace
