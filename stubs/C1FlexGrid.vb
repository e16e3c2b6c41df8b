' Stand-in for ComponentOne C1FlexGrid (C1.Win.C1FlexGrid, a commercial grid control that is not
' served here). Written from its callers frmTreeGrid, frmRecent_Projects and frmOutput: a control
' that draws its own cells (fixed rows and columns, named styles, merged ranges, an outline tree,
' selection, scrolling), prints through PrintParameters.PrintDocument, saves comma text, and saves
' .xls sheets through the NuGet package NPOI (HSSF).
Namespace Global.C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum : None : FixedSingle : Fixed3D : Light3D : XpThemes : End Enum
End Namespace

Namespace Global.C1.Win.C1FlexGrid

    Public Enum AllowMergingEnum : None : Free : RestrictRows : RestrictCols : RestrictAll : FixedOnly : Spill : Nodes : Custom : End Enum
    Public Enum AllowResizingEnum : None : Columns : Rows : Both : End Enum
    Public Enum AllowSortingEnum : None : SingleColumn : MultiColumn : End Enum
    Public Enum SelectionModeEnum : [Default] : Cell : CellRange : Row : RowRange : Column : ColumnRange : ListBox : End Enum
    Public Enum HighLightEnum : Never : Always : WithFocus : End Enum
    Public Enum FocusRectEnum : None : Light : Heavy : Solid : Raised : Inset : End Enum
    Public Enum KeyActionEnum : None : MoveDown : MoveAcross : MoveAcrossOut : End Enum
    ''' <summary>Value \ 3 is the horizontal part (left, center, right, general), value Mod 3 the vertical.</summary>
    Public Enum TextAlignEnum : LeftTop : LeftCenter : LeftBottom : CenterTop : CenterCenter : CenterBottom : RightTop : RightCenter : RightBottom : GeneralTop : GeneralCenter : GeneralBottom : End Enum
    Public Enum BorderDirEnum : Both : Horizontal : Vertical : End Enum
    <Flags()> Public Enum TreeStyleFlags : None = 0 : Lines = 1 : Symbols = 2 : ButtonBar = 4 : Leaf = 8 : Complete = 15 : End Enum
    Public Enum NodeMoveEnum : Out : [In] : Up : Down : First : Last : ChildOf : End Enum
    Public Enum NodeTypeEnum : Root : Parent : FirstChild : LastChild : FirstSibling : LastSibling : PreviousSibling : NextSibling : End Enum
    Public Enum FileFormatEnum : TextComma : TextTab : TextCustom : Binary : Excel : Xml : End Enum
    <Flags()> Public Enum ScrollFlags : None = 0 : AlwaysVisible = 1 : End Enum
    Public Enum CellStyleEnum : Normal : Alternate : Fixed : Highlight : Focus : Editor : Search : Frozen : NewRow : EmptyArea : SelectedColumnHeader : SelectedRowHeader : GrandTotal : Subtotal0 : End Enum

    Public Class RangeEventArgs
        Inherits EventArgs
        Public ReadOnly Property OldRange As CellRange
        Public ReadOnly Property NewRange As CellRange
        Public Sub New(ByVal oldRange As CellRange, ByVal newRange As CellRange)
            Me.OldRange = oldRange
            Me.NewRange = newRange
        End Sub
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs
        Public Property Row As Integer
        Public Property Col As Integer
        Public Property Cancel As Boolean
        Public Sub New(ByVal r As Integer, ByVal c As Integer)
            Row = r
            Col = c
        End Sub
    End Class

    ''' <summary>A block of cells (r1, c1)-(r2, c2). Setting Style styles every cell in it.</summary>
    Public Class CellRange
        Private ReadOnly g As C1FlexGrid
        Public Property r1 As Integer
        Public Property c1 As Integer
        Public Property r2 As Integer
        Public Property c2 As Integer
        Friend Sub New(ByVal grid As C1FlexGrid, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            g = grid : r1 = row1 : c1 = col1 : r2 = row2 : c2 = col2
        End Sub
        Public Property Style As CellStyle
            Get
                Dim s As CellStyle = Nothing
                g.Rows(Math.Min(r1, r2)).Sty.TryGetValue(Math.Min(c1, c2), s)
                Return s
            End Get
            Set(ByVal value As CellStyle)
                For r As Integer = Math.Min(r1, r2) To Math.Max(r1, r2)
                    For c As Integer = Math.Min(c1, c2) To Math.Max(c1, c2)
                        g.Rows(r).Sty(c) = value
                    Next
                Next
                g.Changed(False)
            End Set
        End Property
        Friend Function Contains(ByVal r As Integer, ByVal c As Integer) As Boolean
            Return r >= Math.Min(r1, r2) AndAlso r <= Math.Max(r1, r2) AndAlso c >= Math.Min(c1, c2) AndAlso c <= Math.Max(c1, c2)
        End Function
        Friend Function Same(ByVal o As CellRange) As Boolean
            Return o.r1 = r1 AndAlso o.c1 = c1 AndAlso o.r2 = r2 AndAlso o.c2 = c2
        End Function
    End Class

    Public Class CellRangeCollection
        Inherits System.Collections.ObjectModel.Collection(Of CellRange)
        Private ReadOnly g As C1FlexGrid
        Friend Sub New(ByVal grid As C1FlexGrid)
            g = grid
        End Sub
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As CellRange)
            MyBase.InsertItem(index, item) : g.Changed(False)
        End Sub
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index) : g.Changed(False)
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems() : g.Changed(False)
        End Sub
    End Class

    Public Class CellBorder
        Public Property Direction As BorderDirEnum = BorderDirEnum.Both
        Public Property Color As Color = Color.Silver
        Public Property Width As Integer = 1
    End Class

    ''' <summary>
    ''' A set of cell looks. A property left unset (Nothing in V) is taken from the next style in the
    ''' cell's chain: cell, row, column, then Fixed or Normal, then Normal, then the grid's defaults.
    ''' </summary>
    Public Class CellStyle
        Friend ReadOnly V(4) As Object ' Font, ForeColor, BackColor, TextAlign, WordWrap
        Friend ReadOnly g As C1FlexGrid
        Friend mBorder As CellBorder
        Public Property Name As String
        Friend Sub New(ByVal grid As C1FlexGrid, ByVal styleName As String)
            g = grid : Name = styleName
        End Sub
        ''' <summary>Made when first asked for: only then does it win over the base style's border.</summary>
        Public ReadOnly Property Border As CellBorder
            Get
                If mBorder Is Nothing Then mBorder = New CellBorder
                Return mBorder
            End Get
        End Property
        Private Sub Put(ByVal i As Integer, ByVal value As Object)
            V(i) = value : g.Changed(False)
        End Sub
        Public Property Font As Font
            Get
                Return CType(g.Look({Me}, 0), Font)
            End Get
            Set(ByVal value As Font)
                Put(0, value)
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return CType(g.Look({Me}, 1), Color)
            End Get
            Set(ByVal value As Color)
                Put(1, value)
            End Set
        End Property
        Public Property BackColor As Color
            Get
                Return CType(g.Look({Me}, 2), Color)
            End Get
            Set(ByVal value As Color)
                Put(2, value)
            End Set
        End Property
        Public Property TextAlign As TextAlignEnum
            Get
                Return CType(g.Look({Me}, 3), TextAlignEnum)
            End Get
            Set(ByVal value As TextAlignEnum)
                Put(3, value)
            End Set
        End Property
        Public Property WordWrap As Boolean
            Get
                Return CBool(g.Look({Me}, 4))
            End Get
            Set(ByVal value As Boolean)
                Put(4, value)
            End Set
        End Property
    End Class

    ''' <summary>The built-in styles (by their CellStyleEnum names) and the named ones added by Add.</summary>
    Public Class CellStyleCollection
        Private ReadOnly g As C1FlexGrid
        Private ReadOnly d As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)
        Friend Sub New(ByVal grid As C1FlexGrid)
            g = grid
            For Each n As String In [Enum].GetNames(GetType(CellStyleEnum))
                d(n) = New CellStyle(grid, n)
            Next
            Fixed.V(1) = SystemColors.ControlText : Fixed.V(2) = SystemColors.Control
            Fixed.Border.Color = SystemColors.ControlDark
            Highlight.V(1) = SystemColors.HighlightText : Highlight.V(2) = SystemColors.Highlight
            EmptyArea.V(2) = SystemColors.AppWorkspace
            EmptyArea.Border.Color = SystemColors.ControlDark
        End Sub
        Public Function Add(ByVal name As String) As CellStyle
            If Not d.ContainsKey(name) Then d(name) = New CellStyle(g, name)
            Return d(name)
        End Function
        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                Dim s As CellStyle = Nothing
                d.TryGetValue(name, s)
                Return s
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal style As CellStyleEnum) As CellStyle
            Get
                Return d(style.ToString())
            End Get
        End Property
        Public ReadOnly Property Normal As CellStyle
            Get
                Return d("Normal")
            End Get
        End Property
        Public ReadOnly Property Fixed As CellStyle
            Get
                Return d("Fixed")
            End Get
        End Property
        Public ReadOnly Property Highlight As CellStyle
            Get
                Return d("Highlight")
            End Get
        End Property
        Public ReadOnly Property EmptyArea As CellStyle
            Get
                Return d("EmptyArea")
            End Get
        End Property
    End Class

    Public Class Column
        Private ReadOnly g As C1FlexGrid
        Friend mW As Integer = -1, mVis As Boolean = True, mIdx As Integer
        Friend Sub New(ByVal grid As C1FlexGrid, ByVal index As Integer)
            g = grid : mIdx = index
        End Sub
        Public Property Name As String
        Public Property TextAlign As TextAlignEnum = TextAlignEnum.GeneralCenter
        Public Property TextAlignFixed As TextAlignEnum = TextAlignEnum.GeneralCenter
        Public Property Style As CellStyle
        ''' <summary>The text of the column's cell in the first fixed row.</summary>
        Public Property Caption As String
            Get
                Return If(g.Rows.Fixed > 0 AndAlso g.Rows.Count > 0, C1FlexGrid.CellText(g(0, mIdx)), "")
            End Get
            Set(ByVal value As String)
                g(0, mIdx) = value
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return If(mW < 0, C1FlexGrid.DefW, mW)
            End Get
            Set(ByVal value As Integer)
                mW = value : g.Changed(True)
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return mVis
            End Get
            Set(ByVal value As Boolean)
                mVis = value : g.Changed(True)
            End Set
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return mIdx
            End Get
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly g As C1FlexGrid
        Friend ReadOnly L As New List(Of Column)
        Private mFixed As Integer
        Friend Sub New(ByVal grid As C1FlexGrid)
            g = grid
        End Sub
        ''' <summary>Columns are added or cut at the end; the cut columns' cells go with them.</summary>
        Public Property Count As Integer
            Get
                Return L.Count
            End Get
            Set(ByVal value As Integer)
                While L.Count < value
                    L.Add(New Column(g, L.Count))
                End While
                If L.Count > value Then
                    L.RemoveRange(value, L.Count - value)
                    For Each x As Row In g.Rows.L
                        For Each k As Integer In x.Vals.Keys.Where(Function(c) c >= value).ToList() : x.Vals.Remove(k) : Next
                        For Each k As Integer In x.Sty.Keys.Where(Function(c) c >= value).ToList() : x.Sty.Remove(k) : Next
                    Next
                End If
                g.FixCols()
            End Set
        End Property
        Public Property Fixed As Integer
            Get
                Return mFixed
            End Get
            Set(ByVal value As Integer)
                mFixed = value : g.FixCols()
            End Set
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return L(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal name As String) As Column
            Get
                Return L(IndexOf(name))
            End Get
        End Property
        Friend Function IndexOf(ByVal name As String) As Integer
            Dim i As Integer = L.FindIndex(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New ArgumentException("No column named '" & name & "'.")
            Return i
        End Function
    End Class

    ''' <summary>A row: its cells' values and styles, height, visibility and outline-node state.</summary>
    Public Class Row
        Friend ReadOnly g As C1FlexGrid
        Friend ReadOnly Vals As New Dictionary(Of Integer, Object)
        Friend ReadOnly Sty As New Dictionary(Of Integer, CellStyle)
        Friend mH As Integer = -1, mVis As Boolean = True, mIdx As Integer
        Friend mNode As Boolean, mLevel As Integer, mExp As Boolean = True
        Friend Hid As Boolean ' hidden under a collapsed node (C1FlexGrid.Lay)
        Private mStyle As CellStyle
        Private mNodeObj As Node
        Friend Sub New(ByVal grid As C1FlexGrid)
            g = grid
        End Sub
        Public Property Height As Integer
            Get
                Return If(mH < 0, g.DefH, mH)
            End Get
            Set(ByVal value As Integer)
                mH = value : g.Changed(True)
            End Set
        End Property
        ''' <summary>False when hidden by the code or under a collapsed node.</summary>
        Public Property Visible As Boolean
            Get
                g.Lay()
                Return mVis AndAlso Not Hid
            End Get
            Set(ByVal value As Boolean)
                mVis = value : g.Changed(True)
            End Set
        End Property
        Public Property Style As CellStyle
            Get
                Return mStyle
            End Get
            Set(ByVal value As CellStyle)
                mStyle = value : g.Changed(False)
            End Set
        End Property
        Public Property UserData As Object
        Public Property IsNode As Boolean
            Get
                Return mNode
            End Get
            Set(ByVal value As Boolean)
                mNode = value : g.Changed(True)
            End Set
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return mIdx
            End Get
        End Property
        ''' <summary>The row's outline node, or Nothing when the row is not a node.</summary>
        Public ReadOnly Property Node As Node
            Get
                If Not mNode Then Return Nothing
                If mNodeObj Is Nothing Then mNodeObj = New Node(Me)
                Return mNodeObj
            End Get
        End Property
        Friend Function Val(ByVal c As Integer) As Object
            Dim v As Object = Nothing
            Vals.TryGetValue(c, v)
            Return v
        End Function
    End Class

    Public Class RowCollection
        Private ReadOnly g As C1FlexGrid
        Friend ReadOnly L As New List(Of Row)
        Private mFixed As Integer
        Friend Sub New(ByVal grid As C1FlexGrid)
            g = grid
        End Sub
        ''' <summary>Rows are added or cut at the end.</summary>
        Public Property Count As Integer
            Get
                Return L.Count
            End Get
            Set(ByVal value As Integer)
                g.Reshape(Sub()
                              While L.Count < value
                                  L.Add(New Row(g))
                              End While
                              If L.Count > value Then L.RemoveRange(value, L.Count - value)
                          End Sub)
            End Set
        End Property
        Public Property Fixed As Integer
            Get
                Return mFixed
            End Get
            Set(ByVal value As Integer)
                mFixed = value : g.FixRows()
            End Set
        End Property
        Public Function Add() As Row
            Return Insert(L.Count)
        End Function
        Friend Function Insert(ByVal index As Integer) As Row
            Dim x As New Row(g)
            g.Reshape(Sub() L.Insert(index, x))
            Return x
        End Function
        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                Return L(index)
            End Get
        End Property
        Friend Sub Renumber()
            For i As Integer = 0 To L.Count - 1
                L(i).mIdx = i
            Next
        End Sub
    End Class

    ''' <summary>
    ''' An outline node: a node row and the rows after it that are deeper (its children), up to the
    ''' next row at its level or above.
    ''' </summary>
    Public Class Node
        Private ReadOnly r As Global.C1.Win.C1FlexGrid.Row
        Friend Sub New(ByVal x As Global.C1.Win.C1FlexGrid.Row)
            r = x
        End Sub
        Public ReadOnly Property Row As Global.C1.Win.C1FlexGrid.Row
            Get
                Return r
            End Get
        End Property
        Public Property Level As Integer
            Get
                Return r.mLevel
            End Get
            Set(ByVal value As Integer)
                r.mLevel = value : r.g.Changed(True)
            End Set
        End Property
        ''' <summary>Collapsing hides the node's children; expanding shows them again.</summary>
        Public Property Expanded As Boolean
            Get
                Return r.mExp
            End Get
            Set(ByVal value As Boolean)
                r.mExp = value : r.g.Changed(True)
            End Set
        End Property
        Public Property Collapsed As Boolean
            Get
                Return Not r.mExp
            End Get
            Set(ByVal value As Boolean)
                Expanded = Not value
            End Set
        End Property
        ''' <summary>The value in the tree column.</summary>
        Public Property Data As Object
            Get
                Return r.Val(r.g.TreeCol)
            End Get
            Set(ByVal value As Object)
                r.g(r.mIdx, r.g.TreeCol) = value
            End Set
        End Property
        Public Property Key As Object
        Public Function GetNode(ByVal nodeType As NodeTypeEnum) As Node
            Dim k As Integer = r.g.Kin(r.mIdx, nodeType)
            Return If(k < 0, Nothing, r.g.Rows(k).Node)
        End Function
        ''' <summary>Moves the node with its children; False when there is nowhere to go.</summary>
        Public Function Move(ByVal moveTo As NodeMoveEnum) As Boolean
            ' C1FlexGrid also has a Move overload that takes the target node for ChildOf. This
            ' stub has only this overload, so ChildOf always reaches the Case Else and throws.
            Dim g As C1FlexGrid = r.g, i As Integer = r.mIdx, k As Integer, dest As Integer = -1, dl As Integer = 0
            Select Case moveTo
                Case NodeMoveEnum.Up
                    dest = g.Kin(i, NodeTypeEnum.PreviousSibling)
                Case NodeMoveEnum.Down
                    k = g.Kin(i, NodeTypeEnum.NextSibling)
                    If k >= 0 Then dest = g.BlockEnd(k) + 1
                Case NodeMoveEnum.First
                    k = g.Kin(i, NodeTypeEnum.FirstSibling)
                    If k <> i Then dest = k
                Case NodeMoveEnum.Last
                    k = g.Kin(i, NodeTypeEnum.LastSibling)
                    If k <> i Then dest = g.BlockEnd(k) + 1
                Case NodeMoveEnum.Out
                    k = g.Kin(i, NodeTypeEnum.Parent)
                    If k >= 0 Then dest = g.BlockEnd(k) + 1 : dl = -1
                Case NodeMoveEnum.In
                    If g.Kin(i, NodeTypeEnum.PreviousSibling) >= 0 Then dest = i : dl = 1
                Case Else
                    Throw New ArgumentException("ChildOf needs a target node.", NameOf(moveTo))
            End Select
            If dest < 0 Then Return False
            Dim e As Integer = g.BlockEnd(i)
            g.Reshape(Sub()
                          Dim blk As List(Of Global.C1.Win.C1FlexGrid.Row) = g.Rows.L.GetRange(i, e - i + 1)
                          For Each x As Global.C1.Win.C1FlexGrid.Row In blk
                              If x.mNode Then x.mLevel += dl
                          Next
                          g.Rows.L.RemoveRange(i, blk.Count)
                          g.Rows.L.InsertRange(If(dest > i, dest - blk.Count, dest), blk)
                      End Sub)
            Return True
        End Function
        ''' <summary>Adds a node row where position says, with data in the tree column.</summary>
        Public Function AddNode(ByVal position As NodeTypeEnum, ByVal data As Object) As Node
            Dim g As C1FlexGrid = r.g, i As Integer = r.mIdx, at As Integer, lv As Integer = r.mLevel
            Select Case position
                Case NodeTypeEnum.PreviousSibling : at = i
                Case NodeTypeEnum.NextSibling : at = g.BlockEnd(i) + 1
                Case NodeTypeEnum.FirstChild : at = i + 1 : lv += 1
                Case NodeTypeEnum.LastChild : at = g.BlockEnd(i) + 1 : lv += 1
                Case NodeTypeEnum.FirstSibling : at = g.Kin(i, NodeTypeEnum.FirstSibling)
                Case NodeTypeEnum.LastSibling : at = g.BlockEnd(g.Kin(i, NodeTypeEnum.LastSibling)) + 1
                Case NodeTypeEnum.Root : at = g.Rows.Count : lv = 0
                Case Else : Throw New ArgumentException("A node cannot be added as a parent.", NameOf(position))
            End Select
            Dim x As Global.C1.Win.C1FlexGrid.Row = g.Rows.Insert(at)
            x.mNode = True : x.mLevel = lv
            If g.TreeCol < g.Cols.Count Then g(x.mIdx, g.TreeCol) = data
            g.Changed(True)
            Return x.Node
        End Function
        ''' <summary>Removes the node with its children.</summary>
        Public Sub RemoveNode()
            Dim g As C1FlexGrid = r.g, i As Integer = r.mIdx, e As Integer = g.BlockEnd(i)
            g.Reshape(Sub() g.Rows.L.RemoveRange(i, e - i + 1))
        End Sub
    End Class

    Public Class GridTree
        ''' <summary>The column that shows the outline (-1: none).</summary>
        Public Property Column As Integer = -1
        Public Property Style As TreeStyleFlags = TreeStyleFlags.Complete
        Public Property Indent As Integer = 16
    End Class

    ''' <summary>
    ''' Print settings. Header and Footer are split at tabs into left, centre and right parts; {0} is
    ''' the page number and {1} the page count.
    ''' </summary>
    Public Class GridPrinter
        Public Property Footer As String = ""
        Public Property FooterFont As Font
        Public Property Header As String = ""
        Public Property HeaderFont As Font
        Public ReadOnly Property PrintDocument As New System.Drawing.Printing.PrintDocument
    End Class

    ''' <summary>Screen or page positions of rows and columns; a size of 0 means not shown.</summary>
    Friend Class Geo
        Public Y(), H(), X(), W() As Integer
        Public Sub New(ByVal nr As Integer, ByVal nc As Integer)
            ReDim Y(nr - 1), H(nr - 1), X(nc - 1), W(nc - 1)
        End Sub
    End Class

    Public Class C1FlexGrid
        Inherits Control

        Public Event AfterRowColChange(ByVal sender As Object, ByVal e As RangeEventArgs)
        Public Event AfterSelChange(ByVal sender As Object, ByVal e As RangeEventArgs)
        Public Event BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs)

        Friend Const DefW As Integer = 64
        Public ReadOnly Property Cols As ColumnCollection
        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Styles As CellStyleCollection
        Public ReadOnly Property Tree As GridTree
        Public ReadOnly Property MergedRanges As CellRangeCollection
        Public ReadOnly Property PrintParameters As New GridPrinter
        Public Property AllowEditing As Boolean = True
        Public Property AllowMerging As AllowMergingEnum = AllowMergingEnum.None
        ''' <summary>
        ''' C1FlexGrid defaults to Columns and lets the user drag column edges to resize them. This
        ''' stub defaults to None and never reads the property, so the mouse resizes nothing
        ''' whatever value is set.
        ''' </summary>
        Public Property AllowResizing As AllowResizingEnum = AllowResizingEnum.None ' sizes are set by code only
        ''' <summary>
        ''' C1FlexGrid defaults to SingleColumn and sorts when a column header is clicked. This stub
        ''' defaults to None and never reads the property, so rows are never sorted whatever value
        ''' is set.
        ''' </summary>
        Public Property AllowSorting As AllowSortingEnum = AllowSortingEnum.None ' rows keep the code's order
        Public Property SelectionMode As SelectionModeEnum = SelectionModeEnum.Default
        Public Property HighLight As HighLightEnum = HighLightEnum.Always
        Public Property FocusRect As FocusRectEnum = FocusRectEnum.Light
        Public Property KeyActionEnter As KeyActionEnum = KeyActionEnum.MoveDown
        Public Property ExtendLastCol As Boolean

        Private mRow, mCol, mRowSel, mColSel As Integer
        Private mUpd As Integer, mTree As Boolean
        Private ReadOnly vBar As New VScrollBar, hBar As New HScrollBar
        Private geo As New Geo(0, 0), area As Rectangle, fixH, fixW As Integer
        Private ed As TextBox, edR, edC As Integer

        ''' <summary>
        ''' This stub starts with no rows, no columns and no fixed rows or columns, while C1FlexGrid
        ''' starts with one fixed row and one fixed column, so code that relies on those defaults
        ''' must set Rows.Fixed and Cols.Fixed itself here.
        ''' </summary>
        Public Sub New()
            Cols = New ColumnCollection(Me)
            Rows = New RowCollection(Me)
            Styles = New CellStyleCollection(Me)
            Tree = New GridTree
            MergedRanges = New CellRangeCollection(Me)
            mRow = -1 : mCol = -1 : mRowSel = -1 : mColSel = -1
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            vBar.Visible = False : hBar.Visible = False
            AddHandler vBar.ValueChanged, Sub() Invalidate()
            AddHandler hBar.ValueChanged, Sub() Invalidate()
            Controls.Add(vBar) : Controls.Add(hBar)
        End Sub

#Region " Cells, rows and styles "

        Default Public Property Item(ByVal r As Integer, ByVal c As Integer) As Object
            Get
                If c < 0 OrElse c >= Cols.Count Then Throw New ArgumentOutOfRangeException(NameOf(c))
                Return Rows(r).Val(c)
            End Get
            Set(ByVal value As Object)
                If c < 0 OrElse c >= Cols.Count Then Throw New ArgumentOutOfRangeException(NameOf(c))
                Rows(r).Vals(c) = value
                Changed(False)
            End Set
        End Property
        Default Public Property Item(ByVal r As Integer, ByVal colName As String) As Object
            Get
                Return Item(r, Cols.IndexOf(colName))
            End Get
            Set(ByVal value As Object)
                Item(r, Cols.IndexOf(colName)) = value
            End Set
        End Property

        Public Function GetCellRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As CellRange
            Return New CellRange(Me, r1, c1, r2, c2)
        End Function
        Public Function GetCellRange(ByVal r As Integer, ByVal c As Integer) As CellRange
            Return New CellRange(Me, r, c, r, c)
        End Function

        Public Sub RemoveItem(ByVal index As Integer)
            Reshape(Sub() Rows.L.RemoveAt(index))
        End Sub
        Public Sub RemoveItem()
            RemoveItem(Rows.Count - 1)
        End Sub

        Public Sub BeginUpdate()
            mUpd += 1
        End Sub
        Public Sub EndUpdate()
            mUpd = Math.Max(0, mUpd - 1)
            If mUpd = 0 Then Invalidate()
        End Sub

        ''' <summary>Every change ends here: a layout change also redoes the outline visibility.</summary>
        Friend Sub Changed(ByVal layout As Boolean)
            If layout Then mTree = True
            If mUpd = 0 Then Invalidate()
        End Sub

        ''' <summary>Runs a change to the row list; the cursor and selection stay on the same rows.</summary>
        Friend Sub Reshape(ByVal act As Action)
            Dim a As Row = RowAt(mRow), b As Row = RowAt(mRowSel)
            act()
            Rows.Renumber()
            mRow = Track(a, mRow) : mRowSel = Track(b, mRowSel)
            Changed(True)
        End Sub
        Private Function RowAt(ByVal i As Integer) As Row
            Return If(i >= 0 AndAlso i < Rows.Count, Rows.L(i), Nothing)
        End Function
        Private Function Track(ByVal x As Row, ByVal old As Integer) As Integer
            Dim n As Integer = Rows.Count
            If x IsNot Nothing AndAlso x.mIdx < n AndAlso Rows.L(x.mIdx) Is x Then Return x.mIdx
            If old >= n Then old = n - 1
            If old < 0 AndAlso n > Rows.Fixed Then old = Rows.Fixed
            Return old
        End Function
        Friend Sub FixRows()
            If mRow >= 0 AndAlso mRow < Rows.Fixed Then mRow = If(Rows.Count > Rows.Fixed, Rows.Fixed, -1)
            mRowSel = mRow
            Changed(True)
        End Sub
        Friend Sub FixCols()
            Dim n As Integer = Cols.Count
            If mCol >= n Then mCol = n - 1
            If mCol < Cols.Fixed Then mCol = If(n > Cols.Fixed, Cols.Fixed, -1)
            mColSel = mCol
            Changed(True)
        End Sub

        ''' <summary>The first set value of property i (see CellStyle.V) along a style chain.</summary>
        Friend Function Look(ByVal chain As CellStyle(), ByVal i As Integer) As Object
            For Each s As CellStyle In chain
                If s IsNot Nothing AndAlso s.V(i) IsNot Nothing Then Return s.V(i)
            Next
            If Styles.Normal.V(i) IsNot Nothing Then Return Styles.Normal.V(i)
            Select Case i
                Case 0 : Return Font
                Case 1 : Return SystemColors.WindowText
                Case 2 : Return SystemColors.Window
                Case 3 : Return TextAlignEnum.GeneralCenter
                Case Else : Return False
            End Select
        End Function
        Private Function Chain(ByVal r As Integer, ByVal c As Integer) As CellStyle()
            Dim cs As CellStyle = Nothing
            Rows.L(r).Sty.TryGetValue(c, cs)
            ' The chain never includes Styles.Alternate, so alternate rows look like all the
            ' others in this stub. C1FlexGrid paints alternate scrollable rows with that style.
            Return {cs, Rows.L(r).Style, Cols.L(c).Style, If(IsFixed(r, c), Styles.Fixed, Styles.Normal)}
        End Function
        Private Function IsFixed(ByVal r As Integer, ByVal c As Integer) As Boolean
            Return r < Rows.Fixed OrElse c < Cols.Fixed
        End Function
        Friend Shared Function CellText(ByVal v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            Return Convert.ToString(v)
        End Function
        Friend ReadOnly Property DefH As Integer
            Get
                Return Font.Height + 4
            End Get
        End Property
        Friend ReadOnly Property TreeCol As Integer
            Get
                Return Math.Max(0, Tree.Column)
            End Get
        End Property
        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e) : Changed(True)
        End Sub

#End Region

#Region " Outline tree "

        ''' <summary>Works out which rows are hidden under collapsed nodes.</summary>
        Friend Sub Lay()
            If Not mTree Then Return
            mTree = False
            Dim hb As Integer = Integer.MaxValue
            For Each x As Row In Rows.L
                If x.mNode AndAlso x.mLevel <= hb Then hb = Integer.MaxValue
                x.Hid = hb <> Integer.MaxValue
                If x.mNode AndAlso Not x.Hid AndAlso Not x.mExp Then hb = x.mLevel
            Next
        End Sub
        ''' <summary>A row's outline level; rows that are not nodes belong to the node above them.</summary>
        Private Function Lvl(ByVal i As Integer) As Integer
            Return If(Rows.L(i).mNode, Rows.L(i).mLevel, Integer.MaxValue)
        End Function
        ''' <summary>The last row of node i's block (the node and its children).</summary>
        Friend Function BlockEnd(ByVal i As Integer) As Integer
            Dim j As Integer = i
            While j + 1 < Rows.Count AndAlso Lvl(j + 1) > Lvl(i)
                j += 1
            End While
            Return j
        End Function
        ''' <summary>The row of node i's relative of the given kind, or -1.</summary>
        Friend Function Kin(ByVal i As Integer, ByVal kind As NodeTypeEnum) As Integer
            Dim lv As Integer = Lvl(i), j As Integer, k As Integer = -1
            Select Case kind
                Case NodeTypeEnum.Parent
                    For j = i - 1 To 0 Step -1
                        If Lvl(j) < lv Then Return j
                    Next
                    Return -1
                Case NodeTypeEnum.PreviousSibling
                    For j = i - 1 To 0 Step -1
                        If Lvl(j) < lv Then Return -1
                        If Lvl(j) = lv Then Return j
                    Next
                    Return -1
                Case NodeTypeEnum.NextSibling
                    j = BlockEnd(i) + 1
                    Return If(j < Rows.Count AndAlso Lvl(j) = lv, j, -1)
                Case NodeTypeEnum.FirstChild
                    Return If(i < BlockEnd(i) AndAlso Rows.L(i + 1).mNode, i + 1, -1)
                Case NodeTypeEnum.LastChild
                    j = Kin(i, NodeTypeEnum.FirstChild)
                    While j >= 0
                        k = j : j = Kin(j, NodeTypeEnum.NextSibling)
                    End While
                    Return k
                Case Else
                    Dim st As NodeTypeEnum = If(kind = NodeTypeEnum.Root, NodeTypeEnum.Parent,
                                                If(kind = NodeTypeEnum.FirstSibling, NodeTypeEnum.PreviousSibling, NodeTypeEnum.NextSibling))
                    j = i
                    Do
                        k = Kin(j, st)
                        If k < 0 Then Return j
                        j = k
                    Loop
            End Select
        End Function
        Private Sub DrawTree(ByVal g As Graphics, ByVal r As Integer, ByVal rc As Rectangle)
            Dim ind As Integer = Tree.Indent, lv As Integer = Rows.L(r).mLevel, mid As Integer = rc.Y + rc.Height \ 2
            Dim cx As Integer = rc.X + lv * ind + ind \ 2, kids As Boolean = r < BlockEnd(r)
            If (Tree.Style And TreeStyleFlags.Lines) <> 0 Then
                Using p As New Pen(Color.Gray) With {.DashStyle = Drawing2D.DashStyle.Dot}
                    If lv > 0 Then
                        Dim px As Integer = cx - ind
                        g.DrawLine(p, px, rc.Y, px, If(Kin(r, NodeTypeEnum.NextSibling) >= 0, rc.Bottom, mid))
                        g.DrawLine(p, px, mid, If(kids, cx - 4, cx + ind \ 2 - 2), mid)
                    End If
                    Dim a As Integer = Kin(r, NodeTypeEnum.Parent)
                    While a >= 0 AndAlso Rows.L(a).mLevel > 0
                        If Kin(a, NodeTypeEnum.NextSibling) >= 0 Then
                            Dim ax As Integer = rc.X + (Rows.L(a).mLevel - 1) * ind + ind \ 2
                            g.DrawLine(p, ax, rc.Y, ax, rc.Bottom)
                        End If
                        a = Kin(a, NodeTypeEnum.Parent)
                    End While
                End Using
            End If
            If kids AndAlso (Tree.Style And TreeStyleFlags.Symbols) <> 0 Then
                g.FillRectangle(Brushes.White, cx - 4, mid - 4, 8, 8)
                g.DrawRectangle(Pens.Gray, cx - 4, mid - 4, 8, 8)
                g.DrawLine(Pens.Black, cx - 2, mid, cx + 2, mid)
                If Not Rows.L(r).mExp Then g.DrawLine(Pens.Black, cx, mid - 2, cx, mid + 2)
            End If
        End Sub

#End Region

#Region " Cursor and selection "

        Public Property Row As Integer
            Get
                Return mRow
            End Get
            Set(ByVal value As Integer)
                SetSel(value, mCol, value, mCol)
            End Set
        End Property
        Public Property Col As Integer
            Get
                Return mCol
            End Get
            Set(ByVal value As Integer)
                SetSel(mRow, value, mRow, value)
            End Set
        End Property
        ''' <summary>The selected block as the SelectionMode shapes it (whole rows in Row mode).</summary>
        Public ReadOnly Property Selection As CellRange
            Get
                Dim a As Integer = Math.Min(mRow, mRowSel), b As Integer = Math.Max(mRow, mRowSel)
                Dim c As Integer = Math.Min(mCol, mColSel), d As Integer = Math.Max(mCol, mColSel)
                Select Case SelectionMode
                    Case SelectionModeEnum.Cell : b = a : d = c
                    Case SelectionModeEnum.Row : b = a : c = Cols.Fixed : d = Cols.Count - 1
                    Case SelectionModeEnum.RowRange, SelectionModeEnum.ListBox : c = Cols.Fixed : d = Cols.Count - 1
                    Case SelectionModeEnum.Column : d = c : a = Rows.Fixed : b = Rows.Count - 1
                    Case SelectionModeEnum.ColumnRange : a = Rows.Fixed : b = Rows.Count - 1
                End Select
                Return New CellRange(Me, a, c, b, d)
            End Get
        End Property
        Public Overloads Sub [Select](ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            SetSel(r1, c1, r2, c2)
        End Sub
        ''' <summary>Moves the cursor (r, c) and the selection's other end (rs, cs), raising the events.</summary>
        Private Sub SetSel(ByVal r As Integer, ByVal c As Integer, ByVal rs As Integer, ByVal cs As Integer)
            Dim n As Integer = Rows.Count, m As Integer = Cols.Count
            r = Math.Max(-1, Math.Min(r, n - 1)) : rs = Math.Max(-1, Math.Min(rs, n - 1))
            c = Math.Max(-1, Math.Min(c, m - 1)) : cs = Math.Max(-1, Math.Min(cs, m - 1))
            If r = mRow AndAlso c = mCol AndAlso rs = mRowSel AndAlso cs = mColSel Then Return
            Dim oldCur As New CellRange(Me, mRow, mCol, mRow, mCol), oldSel As CellRange = Selection
            Dim moved As Boolean = r <> mRow OrElse c <> mCol
            mRow = r : mCol = c : mRowSel = rs : mColSel = cs
            ShowCell(rs, cs)
            Invalidate()
            If moved Then RaiseEvent AfterRowColChange(Me, New RangeEventArgs(oldCur, New CellRange(Me, r, c, r, c)))
            Dim sel As CellRange = Selection
            If Not sel.Same(oldSel) Then RaiseEvent AfterSelChange(Me, New RangeEventArgs(oldSel, sel))
        End Sub
        Private Function Lit(ByVal r As Integer, ByVal c As Integer) As Boolean
            If mRow < 0 OrElse HighLight = HighLightEnum.Never Then Return False
            If HighLight = HighLightEnum.WithFocus AndAlso Not ContainsFocus Then Return False
            Return Selection.Contains(r, c)
        End Function

#End Region

#Region " Layout, painting and scrolling "

        Public Property ScrollBars As System.Windows.Forms.ScrollBars = System.Windows.Forms.ScrollBars.Both
        ''' <summary>AlwaysVisible keeps the allowed scroll bars shown even when all cells fit.</summary>
        Public Property ScrollOptions As ScrollFlags = ScrollFlags.None
        Public Property BorderStyle As Global.C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum = Util.BaseControls.BorderStyleEnum.Fixed3D

        ''' <summary>The drawn height of row i: 0 when hidden.</summary>
        Private Function RowH(ByVal i As Integer) As Integer
            Dim x As Row = Rows.L(i)
            Return If(x.mVis AndAlso Not x.Hid, If(x.mH < 0, DefH, x.mH), 0)
        End Function
        Private Function ColW(ByVal c As Integer) As Integer
            Return If(Cols.L(c).mVis, Cols.L(c).Width, 0)
        End Function

        ''' <summary>Works out the scroll bars and the screen position of every row and column.</summary>
        Private Sub Arrange()
            Lay()
            Dim n As Integer = Rows.Count, m As Integer = Cols.Count, sh, sw, i As Integer
            geo = New Geo(n, m) : fixH = 0 : fixW = 0
            For i = 0 To n - 1
                geo.H(i) = RowH(i)
                If i < Rows.Fixed Then fixH += geo.H(i) Else sh += geo.H(i)
            Next
            For i = 0 To m - 1
                geo.W(i) = ColW(i)
                If i < Cols.Fixed Then fixW += geo.W(i) Else sw += geo.W(i)
            Next
            Dim b As Integer = If(BorderStyle = Util.BaseControls.BorderStyleEnum.None, 0, If(BorderStyle = Util.BaseControls.BorderStyleEnum.Fixed3D, 2, 1))
            Dim full As New Rectangle(b, b, Math.Max(0, Width - 2 * b), Math.Max(0, Height - 2 * b))
            Dim okV As Boolean = (ScrollBars And System.Windows.Forms.ScrollBars.Vertical) <> 0, okH As Boolean = (ScrollBars And System.Windows.Forms.ScrollBars.Horizontal) <> 0
            Dim always As Boolean = (ScrollOptions And ScrollFlags.AlwaysVisible) <> 0
            Dim needV As Boolean = okV AndAlso (always OrElse fixH + sh > full.Height)
            Dim needH As Boolean = okH AndAlso (always OrElse fixW + sw > full.Width - If(needV, vBar.Width, 0))
            If okV AndAlso needH AndAlso fixH + sh > full.Height - hBar.Height Then needV = True
            area = New Rectangle(full.X, full.Y, full.Width - If(needV, vBar.Width, 0), full.Height - If(needH, hBar.Height, 0))
            Dim sy As Integer = Bar(vBar, needV, New Rectangle(area.Right, area.Y, vBar.Width, area.Height), sh, area.Height - fixH)
            Dim sx As Integer = Bar(hBar, needH, New Rectangle(area.X, area.Bottom, area.Width, hBar.Height), sw, area.Width - fixW)
            Dim y As Integer = area.Y, x As Integer = area.X
            For i = 0 To n - 1
                If i = Rows.Fixed Then y -= sy
                geo.Y(i) = y : y += geo.H(i)
            Next
            Dim last As Integer = -1
            For i = 0 To m - 1
                If i = Cols.Fixed Then x -= sx
                geo.X(i) = x : x += geo.W(i)
                If geo.W(i) > 0 Then last = i
            Next
            If ExtendLastCol AndAlso last >= 0 AndAlso geo.X(last) + geo.W(last) < area.Right Then geo.W(last) = area.Right - geo.X(last)
        End Sub
        ''' <summary>Sets up one scroll bar for content of size total in a page of size page; returns its offset.</summary>
        Private Function Bar(ByVal sb As ScrollBar, ByVal show As Boolean, ByVal bounds As Rectangle, ByVal total As Integer, ByVal page As Integer) As Integer
            If sb.Visible <> show Then sb.Visible = show
            If Not show Then
                If sb.Value <> 0 Then sb.Value = 0
                Return 0
            End If
            If sb.Bounds <> bounds Then sb.Bounds = bounds
            page = Math.Max(1, page)
            Dim mx As Integer = Math.Max(0, total - page)
            If sb.Value > mx Then sb.Value = mx
            If sb.Maximum <> Math.Max(0, total - 1) Then sb.Maximum = Math.Max(0, total - 1)
            If sb.LargeChange <> page Then sb.LargeChange = page
            sb.SmallChange = DefH
            sb.Enabled = mx > 0
            Return sb.Value
        End Function
        ''' <summary>Scrolls so that cell (r, c) is in view.</summary>
        Private Sub ShowCell(ByVal r As Integer, ByVal c As Integer)
            Arrange()
            If r >= Rows.Fixed AndAlso r < Rows.Count AndAlso vBar.Visible Then
                Dim top As Integer = area.Y + fixH, d As Integer = 0
                If geo.Y(r) < top Then d = geo.Y(r) - top
                If geo.Y(r) + geo.H(r) > area.Bottom Then d = Math.Min(geo.Y(r) + geo.H(r) - area.Bottom, geo.Y(r) - top)
                Scroll(vBar, d)
            End If
            If c >= Cols.Fixed AndAlso c < Cols.Count AndAlso hBar.Visible Then
                Dim lft As Integer = area.X + fixW, d As Integer = 0
                If geo.X(c) < lft Then d = geo.X(c) - lft
                If geo.X(c) + geo.W(c) > area.Right Then d = Math.Min(geo.X(c) + geo.W(c) - area.Right, geo.X(c) - lft)
                Scroll(hBar, d)
            End If
        End Sub
        Private Sub Scroll(ByVal sb As ScrollBar, ByVal d As Integer)
            sb.Value = Math.Max(0, Math.Min(sb.Value + d, sb.Maximum - sb.LargeChange + 1))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Arrange()
            Dim g As Graphics = e.Graphics, n As Integer = Rows.Count, m As Integer = Cols.Count
            Dim fr As Integer = Math.Min(Rows.Fixed, n), fc As Integer = Math.Min(Cols.Fixed, m), a As Rectangle = area
            Dim back As Color = Styles.EmptyArea.BackColor
            If back.A = 0 Then back = If(Parent IsNot Nothing, Parent.BackColor, SystemColors.Control)
            g.Clear(back)
            PaintCells(g, geo, fr, n - 1, fc, m - 1, Rectangle.FromLTRB(a.Left + fixW, a.Top + fixH, a.Right, a.Bottom), False)
            PaintCells(g, geo, 0, fr - 1, fc, m - 1, Rectangle.FromLTRB(a.Left + fixW, a.Top, a.Right, a.Top + fixH), False)
            PaintCells(g, geo, fr, n - 1, 0, fc - 1, Rectangle.FromLTRB(a.Left, a.Top + fixH, a.Left + fixW, a.Bottom), False)
            PaintCells(g, geo, 0, fr - 1, 0, fc - 1, Rectangle.FromLTRB(a.Left, a.Top, a.Left + fixW, a.Top + fixH), False)
            g.SetClip(a)
            ' The empty area's border runs along the right and bottom edges of the cells.
            Dim bd As CellBorder = Styles.EmptyArea.Border, xr As Integer = a.Left, yb As Integer = a.Top
            For i As Integer = 0 To m - 1
                If geo.W(i) > 0 Then xr = Math.Max(xr, geo.X(i) + geo.W(i))
            Next
            For i As Integer = 0 To n - 1
                If geo.H(i) > 0 Then yb = Math.Max(yb, geo.Y(i) + geo.H(i))
            Next
            If bd.Color.A > 0 AndAlso xr > a.Left AndAlso yb > a.Top Then
                Using p As New Pen(bd.Color, bd.Width)
                    If bd.Direction <> BorderDirEnum.Horizontal Then g.DrawLine(p, xr, a.Top, xr, yb)
                    If bd.Direction <> BorderDirEnum.Vertical Then g.DrawLine(p, a.Left, yb, xr, yb)
                End Using
            End If
            If FocusRect <> FocusRectEnum.None AndAlso Focused AndAlso mRow >= 0 AndAlso mCol >= 0 AndAlso geo.H(mRow) > 0 AndAlso geo.W(mCol) > 0 Then
                ControlPaint.DrawFocusRectangle(g, New Rectangle(geo.X(mCol), geo.Y(mRow), geo.W(mCol) - 1, geo.H(mRow) - 1))
            End If
            g.ResetClip()
            Select Case BorderStyle
                Case Util.BaseControls.BorderStyleEnum.Fixed3D : ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken)
                Case Util.BaseControls.BorderStyleEnum.Light3D : ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.SunkenOuter)
                Case Util.BaseControls.BorderStyleEnum.None
                Case Else : ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            End Select
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>Draws rows ra..rb by columns ca..cb inside clip; a merged range is drawn once, as one cell.</summary>
        Private Sub PaintCells(ByVal g As Graphics, ByVal p As Geo, ByVal ra As Integer, ByVal rb As Integer, ByVal ca As Integer, ByVal cb As Integer, ByVal clip As Rectangle, ByVal printing As Boolean)
            If clip.Width <= 0 OrElse clip.Height <= 0 Then Return
            If Not printing Then g.SetClip(clip) ' see PrnPage
            Dim done As New HashSet(Of CellRange)
            For r As Integer = ra To rb
                If p.H(r) = 0 OrElse p.Y(r) >= clip.Bottom OrElse p.Y(r) + p.H(r) <= clip.Top Then Continue For
                For c As Integer = ca To cb
                    If p.W(c) = 0 OrElse p.X(c) >= clip.Right OrElse p.X(c) + p.W(c) <= clip.Left Then Continue For
                    Dim rc As New Rectangle(p.X(c), p.Y(r), p.W(c), p.H(r)), cr As Integer = r, cc As Integer = c
                    Dim mr As CellRange = MergeAt(r, c)
                    If mr IsNot Nothing Then
                        If Not done.Add(mr) Then Continue For
                        ' The merged cell shows its first shown cell (a hidden first column is passed over).
                        Dim x1 As Integer = Integer.MaxValue, y1 As Integer = Integer.MaxValue, x2 As Integer = Integer.MinValue, y2 As Integer = Integer.MinValue
                        For i As Integer = Math.Max(0, Math.Min(mr.r1, mr.r2)) To Math.Min(Rows.Count - 1, Math.Max(mr.r1, mr.r2))
                            If p.H(i) = 0 Then Continue For
                            If y1 = Integer.MaxValue Then cr = i
                            y1 = Math.Min(y1, p.Y(i)) : y2 = Math.Max(y2, p.Y(i) + p.H(i))
                        Next
                        For j As Integer = Math.Max(0, Math.Min(mr.c1, mr.c2)) To Math.Min(Cols.Count - 1, Math.Max(mr.c1, mr.c2))
                            If p.W(j) = 0 Then Continue For
                            If x1 = Integer.MaxValue Then cc = j
                            x1 = Math.Min(x1, p.X(j)) : x2 = Math.Max(x2, p.X(j) + p.W(j))
                        Next
                        rc = Rectangle.FromLTRB(x1, y1, x2, y2)
                    End If
                    DrawCell(g, rc, cr, cc, printing)
                Next
            Next
            g.ResetClip()
        End Sub
        Private Function MergeAt(ByVal r As Integer, ByVal c As Integer) As CellRange
            ' Any mode other than None merges only the ranges listed in MergedRanges, and the mode
            ' itself is never looked at. In C1FlexGrid, modes such as Free or RestrictRows merge
            ' neighbouring cells with equal content, and MergedRanges is the Custom mode's source.
            If AllowMerging = AllowMergingEnum.None Then Return Nothing
            For Each m As CellRange In MergedRanges
                If m.Contains(r, c) Then Return m
            Next
            Return Nothing
        End Function

        Private Sub DrawCell(ByVal g As Graphics, ByVal rc As Rectangle, ByVal r As Integer, ByVal c As Integer, ByVal printing As Boolean)
            Dim ch As CellStyle() = Chain(r, c), fx As Boolean = IsFixed(r, c), v As Object = Rows.L(r).Val(c)
            Dim back As Color = CType(Look(ch, 2), Color), fore As Color = CType(Look(ch, 1), Color)
            If Not printing AndAlso Not fx AndAlso Lit(r, c) Then back = Styles.Highlight.BackColor : fore = Styles.Highlight.ForeColor
            If back.A > 0 Then
                Using b As New SolidBrush(back)
                    g.FillRectangle(b, rc)
                End Using
            End If
            Dim t As New Rectangle(rc.X + 2, rc.Y + 1, rc.Width - 4, rc.Height - 2)
            If c = Tree.Column AndAlso Rows.L(r).mNode Then
                DrawTree(g, r, rc)
                Dim x As Integer = rc.X + (Rows.L(r).mLevel + 1) * Tree.Indent
                t = New Rectangle(x, t.Y, rc.Right - 2 - x, t.Height)
            End If
            ' Alignment: a style's own setting, else the column's.
            Dim al As Object = Nothing
            For k As Integer = 0 To 2
                If ch(k) IsNot Nothing AndAlso ch(k).V(3) IsNot Nothing Then al = ch(k).V(3) : Exit For
            Next
            If al Is Nothing Then al = If(fx, Cols.L(c).TextAlignFixed, Cols.L(c).TextAlign)
            Dim s As String = CellText(v)
            If s <> "" AndAlso t.Width > 0 Then
                Dim h As Integer = CInt(al) \ 3, f As Font = CType(Look(ch, 0), Font)
                If h = 3 Then h = If(TypeOf v Is Double OrElse TypeOf v Is Integer OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal OrElse TypeOf v Is Long, 2, 0)
                Using br As New SolidBrush(fore)
                    If printing Then
                        Using pf As New Font(f.FontFamily, f.SizeInPoints * pScale, f.Style, GraphicsUnit.Point)
                            PrintText(g, s, pf, br, t, h, CInt(al) Mod 3)
                        End Using
                    Else
                        Using sf As New StringFormat With {.Alignment = CType(h, StringAlignment), .LineAlignment = CType(CInt(al) Mod 3, StringAlignment), .Trimming = StringTrimming.EllipsisCharacter}
                            If Not CBool(Look(ch, 4)) Then sf.FormatFlags = StringFormatFlags.NoWrap
                            g.DrawString(s, f, br, t, sf)
                        End Using
                    End If
                End Using
            End If
            Dim bd As CellBorder = ch(3).Border
            For k As Integer = 0 To 2
                If ch(k) IsNot Nothing AndAlso ch(k).mBorder IsNot Nothing Then bd = ch(k).mBorder : Exit For
            Next
            If bd.Color.A > 0 AndAlso bd.Width > 0 Then
                Using p As New Pen(bd.Color, bd.Width)
                    If bd.Direction <> BorderDirEnum.Horizontal Then g.DrawLine(p, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1)
                    If bd.Direction <> BorderDirEnum.Vertical Then g.DrawLine(p, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1)
                End Using
            End If
        End Sub

        ''' <summary>Sizes each shown column to its widest text (cells merged across columns left out).</summary>
        Public Sub AutoSizeCols()
            AutoSizeCols(0, Cols.Count - 1, 0)
        End Sub
        Public Sub AutoSizeCols(ByVal col1 As Integer, ByVal col2 As Integer, ByVal extraSpace As Integer)
            For c As Integer = Math.Max(0, col1) To Math.Min(col2, Cols.Count - 1)
                If Not Cols.L(c).mVis Then Continue For
                Dim w As Integer = 0
                For r As Integer = 0 To Rows.Count - 1
                    Dim mr As CellRange = MergeAt(r, c), s As String = CellText(Rows.L(r).Val(c))
                    If s = "" OrElse (mr IsNot Nothing AndAlso mr.c1 <> mr.c2) Then Continue For
                    Dim tw As Integer = TextRenderer.MeasureText(s, CType(Look(Chain(r, c), 0), Font)).Width
                    If c = Tree.Column AndAlso Rows.L(r).mNode Then tw += (Rows.L(r).mLevel + 1) * Tree.Indent
                    w = Math.Max(w, tw)
                Next
                If w > 0 Then Cols.L(c).mW = w + 6 + extraSpace
            Next
            Changed(True)
        End Sub

#End Region

#Region " Mouse and keyboard "

        ''' <summary>The row and column under a point, or -1.</summary>
        Private Sub HitTest(ByVal pt As Point, ByRef r As Integer, ByRef c As Integer)
            Arrange()
            r = Find(pt.Y, geo.Y, geo.H, Rows.Fixed, area.Top + fixH, area.Bottom)
            c = Find(pt.X, geo.X, geo.W, Cols.Fixed, area.Left + fixW, area.Right)
        End Sub
        Private Shared Function Find(ByVal v As Integer, ByVal pos() As Integer, ByVal size() As Integer, ByVal fixedCount As Integer, ByVal fixedEnd As Integer, ByVal limit As Integer) As Integer
            If v >= limit Then Return -1
            For i As Integer = 0 To pos.Length - 1
                If (i < fixedCount OrElse v >= fixedEnd) AndAlso size(i) > 0 AndAlso v >= pos(i) AndAlso v < pos(i) + size(i) Then Return i
            Next
            Return -1
        End Function
        Private Function RangeMode() As Boolean
            Return SelectionMode = SelectionModeEnum.Default OrElse SelectionMode = SelectionModeEnum.CellRange OrElse
                SelectionMode = SelectionModeEnum.RowRange OrElse SelectionMode = SelectionModeEnum.ColumnRange OrElse SelectionMode = SelectionModeEnum.ListBox
        End Function

        ''' <summary>
        ''' Only a click or a Shift+click sets the selection in this stub, because no mouse-move
        ''' handling is done. In C1FlexGrid, dragging the mouse also extends the selection.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            EndEdit(True)
            Focus()
            If e.Button <> MouseButtons.Left Then Return
            Dim r, c As Integer
            HitTest(e.Location, r, c)
            If r < Rows.Fixed OrElse c < 0 Then Return
            If c = Tree.Column AndAlso Rows.L(r).mNode AndAlso r < BlockEnd(r) Then
                Dim x As Integer = geo.X(c) + Rows.L(r).mLevel * Tree.Indent
                If e.X >= x AndAlso e.X < x + Tree.Indent Then
                    Rows.L(r).mExp = Not Rows.L(r).mExp : Changed(True)
                    Return
                End If
            End If
            If c < Cols.Fixed Then c = Math.Min(Cols.Fixed, Cols.Count - 1)
            If (ModifierKeys And Keys.Shift) <> 0 AndAlso RangeMode() Then SetSel(mRow, mCol, r, c) Else SetSel(r, c, r, c)
        End Sub
        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim r, c As Integer
            HitTest(e.Location, r, c)
            If r = mRow AndAlso c = mCol Then StartEdit()
        End Sub
        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If vBar.Visible Then Scroll(vBar, -e.Delta \ 120 * 3 * DefH)
        End Sub
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e) : Invalidate()
        End Sub
        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e) : Invalidate()
        End Sub
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End : Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function
        ''' <summary>Arrow, page, Home/End (and Enter, as KeyActionEnter says) keys move the cursor over shown cells (Shift extends); F2 edits.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Arrange()
            Dim r As Integer = If(e.Shift, mRowSel, mRow), c As Integer = If(e.Shift, mColSel, mCol)
            Dim page As Integer = Math.Max(1, (area.Height - fixH) \ Math.Max(1, DefH))
            Select Case e.KeyCode
                Case Keys.Up : r = Stepped(r, -1, 1, geo.H, Rows.Fixed)
                Case Keys.Down : r = Stepped(r, 1, 1, geo.H, Rows.Fixed)
                Case Keys.PageUp : r = Stepped(r, -1, page, geo.H, Rows.Fixed)
                Case Keys.PageDown : r = Stepped(r, 1, page, geo.H, Rows.Fixed)
                Case Keys.Home : r = Stepped(Rows.Fixed - 1, 1, 1, geo.H, Rows.Fixed)
                Case Keys.End : r = Stepped(Rows.Count, -1, 1, geo.H, Rows.Fixed)
                Case Keys.Left : c = Stepped(c, -1, 1, geo.W, Cols.Fixed)
                Case Keys.Right : c = Stepped(c, 1, 1, geo.W, Cols.Fixed)
                Case Keys.Enter
                    If KeyActionEnter = KeyActionEnum.None Then Return
                    If KeyActionEnter = KeyActionEnum.MoveDown Then r = Stepped(r, 1, 1, geo.H, Rows.Fixed) Else c = Stepped(c, 1, 1, geo.W, Cols.Fixed)
                Case Keys.F2 : StartEdit() : Return
                Case Else : Return
            End Select
            e.Handled = True
            If e.Shift AndAlso RangeMode() Then SetSel(mRow, mCol, r, c) Else SetSel(r, c, r, c)
        End Sub
        ''' <summary>From index i, steps count shown items in direction d (stopping at the last one).</summary>
        Private Shared Function Stepped(ByVal i As Integer, ByVal d As Integer, ByVal count As Integer, ByVal size() As Integer, ByVal first As Integer) As Integer
            Dim best As Integer = i, j As Integer = i
            While count > 0
                j += d
                If j < first OrElse j >= size.Length Then Exit While
                If size(j) > 0 Then best = j : count -= 1
            End While
            Return best
        End Function

        ''' <summary>Edits the cursor cell in a text box, after BeforeEdit lets it.</summary>
        Private Sub StartEdit()
            If Not AllowEditing OrElse mRow < Rows.Fixed OrElse mCol < Cols.Fixed OrElse mRow < 0 OrElse mCol < 0 Then Return
            Dim e As New RowColEventArgs(mRow, mCol)
            RaiseEvent BeforeEdit(Me, e)
            If e.Cancel Then Return
            ' The editor is always a plain borderless text box. C1FlexGrid picks its editor from
            ' the column's settings, for example a drop-down for a column with a ComboList.
            If ed Is Nothing Then
                ed = New TextBox With {.BorderStyle = System.Windows.Forms.BorderStyle.None, .Visible = False}
                Controls.Add(ed)
                AddHandler ed.KeyDown, Sub(s, k)
                                           If k.KeyCode = Keys.Enter OrElse k.KeyCode = Keys.Escape Then EndEdit(k.KeyCode = Keys.Enter) : Focus()
                                       End Sub
                AddHandler ed.LostFocus, Sub() EndEdit(True)
            End If
            ShowCell(mRow, mCol)
            edR = mRow : edC = mCol
            ed.Bounds = New Rectangle(geo.X(mCol) + 1, geo.Y(mRow) + 1, geo.W(mCol) - 2, geo.H(mRow) - 2)
            ed.Font = CType(Look(Chain(mRow, mCol), 0), Font)
            ed.Text = CellText(Me(mRow, mCol))
            ed.Visible = True
            ed.Focus()
            ed.SelectAll()
        End Sub
        Private Sub EndEdit(ByVal save As Boolean)
            If ed Is Nothing OrElse Not ed.Visible Then Return
            ed.Visible = False
            ' The edited value is stored as the text box's String, with no conversion and no later
            ' event. C1FlexGrid converts it to the column's DataType, which this stub's Column
            ' does not have, and raises ValidateEdit and AfterEdit around the store.
            If save AndAlso edR < Rows.Count AndAlso edC < Cols.Count Then Me(edR, edC) = ed.Text
        End Sub

#End Region

#Region " Printing and saving "

        Private pPages As List(Of List(Of Integer)), pNo, pFlags As Integer, pScale As Single

        ''' <summary>
        ''' Prints the shown rows and columns through PrintParameters.PrintDocument, the fixed rows at the
        ''' top of every page, with the header and footer. Flag 1 scales a grid wider than the page down
        ''' to fit. Returns False when printing failed.
        ''' </summary>
        Public Function PrintGrid(ByVal docName As String, ByVal flags As Integer) As Boolean
            Dim doc As System.Drawing.Printing.PrintDocument = PrintParameters.PrintDocument
            doc.DocumentName = docName
            ' Only bit 1 (fit to page width) is read from flags, and every other bit is ignored.
            ' Flags that ask C1FlexGrid for a print, page setup or preview dialog therefore show
            ' none here, and Print runs straight away.
            pFlags = flags
            AddHandler doc.BeginPrint, AddressOf PrnBegin
            AddHandler doc.PrintPage, AddressOf PrnPage
            Try
                doc.Print()
                Return True
            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine("PrintGrid: " & ex.Message)
                Return False
            Finally
                RemoveHandler doc.BeginPrint, AddressOf PrnBegin
                RemoveHandler doc.PrintPage, AddressOf PrnPage
            End Try
        End Function
        Private Sub PrnBegin(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
            pPages = Nothing : pNo = 0
        End Sub
        Private Sub PrnPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
            Lay()
            Dim g As Graphics = e.Graphics, mb As Rectangle = e.MarginBounds, pp As GridPrinter = PrintParameters
            ' Mono's printer Graphics (libgdiplus, PostScript) places text in points whatever its
            ' PageUnit, so there the page is drawn in points (k = 0.72 a hundredth of an inch). Printed
            ' text is drawn unclipped, one line a cell (PrintText).
            Dim k As Single = If(Type.GetType("Mono.Runtime") IsNot Nothing AndAlso g.DpiX > 100, 0.72F, 1.0F)
            If k < 1 Then g.PageUnit = GraphicsUnit.Point
            Dim hf As Font = If(pp.HeaderFont, Font), ff As Font = If(pp.FooterFont, Font)
            Dim hh As Integer = If(String.IsNullOrEmpty(pp.Header), 0, CInt(hf.GetHeight(100)) + 6)
            Dim fh As Integer = If(String.IsNullOrEmpty(pp.Footer), 0, CInt(ff.GetHeight(100)) + 6)
            Dim n As Integer = Rows.Count, m As Integer = Cols.Count, p As New Geo(n, m), tw As Integer = 0, fixedH As Integer = 0
            For c As Integer = 0 To m - 1
                tw += ColW(c)
            Next
            For r As Integer = 0 To Math.Min(Rows.Fixed, n) - 1
                fixedH += RowH(r)
            Next
            If pPages Is Nothing Then
                pScale = If((pFlags And 1) <> 0 AndAlso tw > mb.Width, CSng(mb.Width / tw), 1.0F)
                Dim avail As Single = (mb.Height - hh - fh) / pScale - fixedH, used As Integer = 0
                pPages = New List(Of List(Of Integer)) From {New List(Of Integer)}
                For r As Integer = Rows.Fixed To n - 1
                    If RowH(r) = 0 Then Continue For
                    If used + RowH(r) > avail AndAlso pPages.Last().Count > 0 Then pPages.Add(New List(Of Integer)) : used = 0
                    pPages.Last().Add(r) : used += RowH(r)
                Next
            End If
            Dim z As Single = k * pScale, x0 As Single = mb.Left * k, y0 As Single = (mb.Top + hh) * k, y As Integer = 0, x As Integer = 0
            For c As Integer = 0 To m - 1
                p.X(c) = CInt(x0 + x * z) : x += ColW(c) : p.W(c) = CInt(x0 + x * z) - p.X(c)
            Next
            For Each r As Integer In Enumerable.Range(0, Math.Min(Rows.Fixed, n)).Concat(pPages(pNo))
                p.Y(r) = CInt(y0 + y * z) : y += RowH(r) : p.H(r) = CInt(y0 + y * z) - p.Y(r)
            Next
            PaintCells(g, p, 0, n - 1, 0, m - 1, Rectangle.FromLTRB(CInt(x0), CInt(y0), CInt(x0 + x * z) + 1, CInt(y0 + y * z) + 1), True)
            pNo += 1
            Parts(g, pp.Header, hf, New Rectangle(CInt(x0), CInt(mb.Top * k), CInt(mb.Width * k), CInt(hh * k)))
            Parts(g, pp.Footer, ff, New Rectangle(CInt(x0), CInt((mb.Bottom - fh) * k), CInt(mb.Width * k), CInt(fh * k)))
            e.HasMorePages = pNo < pPages.Count
        End Sub
        Private Sub Parts(ByVal g As Graphics, ByVal s As String, ByVal f As Font, ByVal rc As Rectangle)
            If rc.Height = 0 Then Return
            Dim part() As String = s.Split(ChrW(9))
            For k As Integer = 0 To Math.Min(2, part.Length - 1)
                PrintText(g, part(k).Replace("{0}", CStr(pNo)).Replace("{1}", CStr(pPages.Count)), f, Brushes.Black, rc, k, 1)
            Next
        End Sub
        ''' <summary>One line of text in rc, cut with an ellipsis to fit; h and v: 0 near, 1 centre, 2 far.</summary>
        Private Shared Sub PrintText(ByVal g As Graphics, ByVal s As String, ByVal f As Font, ByVal br As Brush, ByVal rc As Rectangle, ByVal h As Integer, ByVal v As Integer)
            s = s.Split({vbCr, vbLf}, StringSplitOptions.None)(0)
            Dim sz As SizeF = g.MeasureString(s, f)
            If sz.Width > rc.Width Then
                Do While s.Length > 1 AndAlso g.MeasureString(s & ChrW(8230), f).Width > rc.Width
                    s = s.Remove(s.Length - 1)
                Loop
                s &= ChrW(8230) : sz = g.MeasureString(s, f)
            End If
            g.DrawString(s, f, br, rc.X + (rc.Width - sz.Width) * h / 2, rc.Y + (rc.Height - sz.Height) * v / 2)
        End Sub

        ''' <summary>The shown rows and columns to save; the fixed ones only with flag 1.</summary>
        Private Function OutRows(ByVal flags As Integer) As List(Of Integer)
            Lay()
            Return Enumerable.Range(0, Rows.Count).Where(Function(r) RowH(r) > 0 AndAlso (r >= Rows.Fixed OrElse (flags And 1) <> 0)).ToList()
        End Function
        Private Function OutCols(ByVal flags As Integer) As List(Of Integer)
            Return Enumerable.Range(0, Cols.Count).Where(Function(c) ColW(c) > 0 AndAlso (c >= Cols.Fixed OrElse (flags And 1) <> 0)).ToList()
        End Function

        ''' <summary>Saves the shown rows and columns as comma (or tab) separated text.</summary>
        Public Sub SaveGrid(ByVal fileName As String, ByVal format As FileFormatEnum, ByVal flags As Integer)
            If format = FileFormatEnum.Excel Then SaveExcel(fileName, "Sheet1", flags) : Return
            ' Only comma, tab and Excel output are written, and the other formats throw.
            ' C1FlexGrid also saves the TextCustom, Binary and Xml formats that FileFormatEnum
            ' names.
            If format <> FileFormatEnum.TextComma AndAlso format <> FileFormatEnum.TextTab Then Throw New NotSupportedException("Only text and Excel formats are written.")
            Dim sep As String = If(format = FileFormatEnum.TextTab, vbTab, ",")
            Dim cs As List(Of Integer) = OutCols(flags), sb As New System.Text.StringBuilder
            For Each r As Integer In OutRows(flags)
                sb.AppendLine(String.Join(sep, cs.Select(Function(c)
                                                             Dim s As String = CellText(Rows.L(r).Val(c))
                                                             If s.Contains(sep) OrElse s.Contains("""") OrElse s.Contains(vbCr) OrElse s.Contains(vbLf) Then s = """" & s.Replace("""", """""") & """"
                                                             Return s
                                                         End Function)))
            Next
            System.IO.File.WriteAllText(fileName, sb.ToString())
        End Sub

        ''' <summary>
        ''' Writes the shown rows and columns as sheet sheetName of the .xls file: an existing file keeps
        ''' its other sheets and a sheet of the same name is replaced. Numbers go in as numbers, merged
        ''' ranges as merged regions, bold cells bold.
        ''' </summary>
        Public Sub SaveExcel(ByVal fileName As String, ByVal sheetName As String, ByVal flags As Integer)
            Dim wb As NPOI.HSSF.UserModel.HSSFWorkbook
            If System.IO.File.Exists(fileName) Then
                Using fs As New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    wb = New NPOI.HSSF.UserModel.HSSFWorkbook(fs)
                End Using
            Else
                wb = New NPOI.HSSF.UserModel.HSSFWorkbook()
            End If
            Dim k As Integer = wb.GetSheetIndex(sheetName)
            If k >= 0 Then wb.RemoveSheetAt(k)
            Dim sh As NPOI.SS.UserModel.ISheet = wb.CreateSheet(sheetName)
            If k >= 0 Then wb.SetSheetOrder(sheetName, k)
            Dim bold As NPOI.SS.UserModel.ICellStyle = wb.CreateCellStyle(), bf As NPOI.SS.UserModel.IFont = wb.CreateFont()
            bf.Boldweight = CShort(NPOI.SS.UserModel.FontBoldWeight.Bold) : bold.SetFont(bf)
            Dim rs As List(Of Integer) = OutRows(flags), cs As List(Of Integer) = OutCols(flags)
            For i As Integer = 0 To rs.Count - 1
                Dim xr As NPOI.SS.UserModel.IRow = sh.CreateRow(i)
                For j As Integer = 0 To cs.Count - 1
                    Dim v As Object = Rows.L(rs(i)).Val(cs(j)), d As Double
                    If CellText(v) = "" Then Continue For
                    Dim cell As NPOI.SS.UserModel.ICell = xr.CreateCell(j)
                    If TypeOf v IsNot Boolean AndAlso Double.TryParse(CellText(v), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, d) AndAlso Not Double.IsNaN(d) AndAlso Not Double.IsInfinity(d) Then cell.SetCellValue(d) Else cell.SetCellValue(CellText(v))
                    If CType(Look(Chain(rs(i), cs(j)), 0), Font).Bold Then cell.CellStyle = bold
                Next
            Next
            For j As Integer = 0 To cs.Count - 1
                sh.SetColumnWidth(j, Math.Min(255 * 256, ColW(cs(j)) * 256 \ 7))
            Next
            If AllowMerging <> AllowMergingEnum.None Then
                For Each mr As CellRange In MergedRanges
                    Dim ri As List(Of Integer) = Enumerable.Range(0, rs.Count).Where(Function(i) mr.Contains(rs(i), Math.Min(mr.c1, mr.c2))).ToList()
                    Dim ci As List(Of Integer) = Enumerable.Range(0, cs.Count).Where(Function(j) mr.Contains(Math.Min(mr.r1, mr.r2), cs(j))).ToList()
                    If ri.Count > 0 AndAlso ci.Count > 0 AndAlso ri.Count + ci.Count > 2 Then
                        sh.AddMergedRegion(New NPOI.SS.Util.CellRangeAddress(ri.First(), ri.Last(), ci.First(), ci.Last()))
                    End If
                Next
            End If
            Using fs As New System.IO.FileStream(fileName, System.IO.FileMode.Create)
                wb.Write(fs)
            End Using
        End Sub

#End Region

    End Class

End Namespace
