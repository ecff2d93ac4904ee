' Stand-in for the ComponentOne FlexGrid control (C1.Win.C1FlexGrid): outside code that can't be had.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace C1.Win.C1FlexGrid

#Region "Enums"
    ''' <summary>
    ''' Imitates a grid control whose rows and columns carry named cell styles that inherit settings
    ''' from Normal, with cell values, images and check states kept per row only for cells that have
    ''' been set. A WinForms Control draws fixed areas that stay in place and scrolling areas,
    ''' merges equal cells, offers an owner-draw hook, and handles resizing, header-click sorting,
    ''' column dragging, keyboard moves and text-box editing. Any change to sizes, visibility or
    ''' counts marks the layout dirty. The cached row and column positions are then rebuilt lazily
    ''' before the next paint or hit test.
    ''' </summary>
    Public Enum AllowSortingEnum
        None
        SingleColumn
        MultiColumn
    End Enum

    Public Enum AllowDraggingEnum
        None
        Columns
        Rows
        Both
    End Enum

    ' Checked bitwise, so an assignment of True (-1) allows both.
    <Flags()> Public Enum AllowResizingEnum
        None = 0
        Columns = 1
        Rows = 2
        Both = 3
    End Enum

    Public Enum AllowMergingEnum
        None
        Free
        RestrictRows
        RestrictCols
        RestrictAll
        FixedOnly
    End Enum

    Public Enum SelectionModeEnum
        [Default]
        Cell
        CellRange
        Row
        RowRange
        Column
        ColumnRange
        ListBox
    End Enum

    Public Enum DrawModeEnum
        Normal
        OwnerDraw
    End Enum

    <Flags()> Public Enum DrawCellFlags
        Background = 1
        Border = 2
        Content = 4
        All = 7
    End Enum

    <Flags()> Public Enum SortFlags
        None = 0
        Ascending = 1
        Descending = 2
        AsDisplayed = 4
        IgnoreCase = 8
    End Enum

    Public Enum CheckEnum
        None
        Checked
        Unchecked
    End Enum

    Public Enum ImageAlignEnum
        LeftTop
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
        Scale
        Stretch
        Tile
        Hide
        General
    End Enum

    Public Enum TextAlignEnum
        LeftTop
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
        GeneralTop
        GeneralCenter
        GeneralBottom
    End Enum

    Public Enum BorderStyleEnum
        None
        Flat
        Raised
        Inset
    End Enum

    Public Enum BorderDirEnum
        Both
        Horizontal
        Vertical
    End Enum
#End Region

#Region "Styles"
    ''' <summary>A named set of display settings. Settings not set here come from the base style
    ''' (Normal), then from built-in defaults.</summary>
    Public Class CellStyle
        Friend ReadOnly Props As New Dictionary(Of String, Object)
        Friend ReadOnly Grid As C1FlexGrid
        Friend ReadOnly BaseStyle As CellStyle
        ' False for the throw-away styles cells are drawn with: changing them repaints nothing.
        Friend Live As Boolean = True

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal name As String, ByVal baseStyle As CellStyle)
            Me.Grid = grid
            Me.Name = name
            Me.BaseStyle = baseStyle
            Border = New CellBorder(Me)
        End Sub

        Public ReadOnly Property Name() As String
        Public ReadOnly Property Border() As CellBorder

        Friend Function GetValue(ByVal key As String) As Object
            Dim s As CellStyle = Me
            Dim v As Object = Nothing
            Do While s IsNot Nothing
                If s.Props.TryGetValue(key, v) Then Return v
                s = s.BaseStyle
            Loop
            Select Case key
                Case "BackColor" : Return SystemColors.Window
                Case "ForeColor" : Return SystemColors.WindowText
                Case "Font" : Return If(Grid IsNot Nothing, Grid.Font, Control.DefaultFont)
                Case "WordWrap" : Return False
                Case "TextAlign" : Return TextAlignEnum.GeneralCenter
                Case "ImageAlign" : Return ImageAlignEnum.LeftCenter
                Case "Border.Style" : Return BorderStyleEnum.Flat
                Case "Border.Width" : Return 1
                Case "Border.Color" : Return Color.FromArgb(200, 200, 200)
                Case Else : Return BorderDirEnum.Both
            End Select
        End Function

        Friend Sub SetValue(ByVal key As String, ByVal value As Object)
            Props(key) = value
            If Live AndAlso Grid IsNot Nothing Then Grid.Invalidate()
        End Sub

        Friend Sub Overlay(ByVal src As CellStyle)
            For Each kv As KeyValuePair(Of String, Object) In src.Props
                Props(kv.Key) = kv.Value
            Next
        End Sub

        Public Property BackColor() As Color
            Get
                Return CType(GetValue("BackColor"), Color)
            End Get
            Set(ByVal value As Color)
                SetValue("BackColor", value)
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return CType(GetValue("ForeColor"), Color)
            End Get
            Set(ByVal value As Color)
                SetValue("ForeColor", value)
            End Set
        End Property

        Public Property Font() As Font
            Get
                Return CType(GetValue("Font"), Font)
            End Get
            Set(ByVal value As Font)
                SetValue("Font", value)
            End Set
        End Property

        Public Property WordWrap() As Boolean
            Get
                Return CBool(GetValue("WordWrap"))
            End Get
            Set(ByVal value As Boolean)
                SetValue("WordWrap", value)
            End Set
        End Property

        Public Property TextAlign() As TextAlignEnum
            Get
                Return CType(GetValue("TextAlign"), TextAlignEnum)
            End Get
            Set(ByVal value As TextAlignEnum)
                SetValue("TextAlign", value)
            End Set
        End Property

        Public Property ImageAlign() As ImageAlignEnum
            Get
                Return CType(GetValue("ImageAlign"), ImageAlignEnum)
            End Get
            Set(ByVal value As ImageAlignEnum)
                SetValue("ImageAlign", value)
            End Set
        End Property

        Friend Sub ParseString(ByVal text As String)
            For Each m As Match In Regex.Matches(text, "([A-Za-z]+)\s*:\s*(""[^""]*""|[^;]*);?")
                Dim key As String = m.Groups(1).Value
                Dim v As String = m.Groups(2).Value.Trim.Trim(""""c)
                ' Keys not named below are passed over without error, so settings such as Margins
                ' or Format that C1FlexGrid style strings can carry are dropped by this stub.
                Select Case key
                    Case "BackColor", "ForeColor"
                        SetValue(key, ParseColor(v))
                    Case "Font"
                        SetValue(key, TypeDescriptor.GetConverter(GetType(Font)).ConvertFromInvariantString(v))
                    Case "WordWrap"
                        SetValue(key, Boolean.Parse(v))
                    Case "TextAlign"
                        SetValue(key, [Enum].Parse(GetType(TextAlignEnum), v, True))
                    Case "ImageAlign"
                        SetValue(key, [Enum].Parse(GetType(ImageAlignEnum), v, True))
                    Case "Border"
                        ' Style, width, color (a name or "r,g,b"), direction.
                        Dim parts As New List(Of String)(v.Split(","c))
                        Border.Style = CType([Enum].Parse(GetType(BorderStyleEnum), parts(0).Trim, True), BorderStyleEnum)
                        If parts.Count > 1 Then Border.Width = CInt(parts(1).Trim)
                        If parts.Count > 2 AndAlso [Enum].IsDefined(GetType(BorderDirEnum), parts(parts.Count - 1).Trim) Then
                            Border.Direction = CType([Enum].Parse(GetType(BorderDirEnum), parts(parts.Count - 1).Trim), BorderDirEnum)
                            parts.RemoveAt(parts.Count - 1)
                        End If
                        If parts.Count > 2 Then Border.Color = ParseColor(String.Join(",", parts.GetRange(2, parts.Count - 2).ToArray))
                End Select
            Next
        End Sub

        Private Shared Function ParseColor(ByVal v As String) As Color
            Return CType(TypeDescriptor.GetConverter(GetType(Color)).ConvertFromInvariantString(v.Trim), Color)
        End Function
    End Class

    ''' <summary>The cell border settings of a style.</summary>
    Public Class CellBorder
        Private ReadOnly _s As CellStyle

        Friend Sub New(ByVal s As CellStyle)
            _s = s
        End Sub

        Public Property Style() As BorderStyleEnum
            Get
                Return CType(_s.GetValue("Border.Style"), BorderStyleEnum)
            End Get
            Set(ByVal value As BorderStyleEnum)
                _s.SetValue("Border.Style", value)
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return CInt(_s.GetValue("Border.Width"))
            End Get
            Set(ByVal value As Integer)
                _s.SetValue("Border.Width", value)
            End Set
        End Property

        Public Property Color() As Color
            Get
                Return CType(_s.GetValue("Border.Color"), Color)
            End Get
            Set(ByVal value As Color)
                _s.SetValue("Border.Color", value)
            End Set
        End Property

        Public Property Direction() As BorderDirEnum
            Get
                Return CType(_s.GetValue("Border.Direction"), BorderDirEnum)
            End Get
            Set(ByVal value As BorderDirEnum)
                _s.SetValue("Border.Direction", value)
            End Set
        End Property
    End Class

    ''' <summary>The grid's named styles: Normal, Alternate, Fixed, Highlight, Focus, EmptyArea
    ''' and any added by name.</summary>
    Public Class CellStyleCollection
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _styles As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
            ' Only Normal, Alternate, Fixed, Highlight and EmptyArea are made here, so
            ' Styles.Focus and Styles.Editor, which C1FlexGrid provides as built-in styles, do not
            ' exist in this stub and Item gives Nothing for those names.
            Normal = Add("Normal")
            Alternate = Add("Alternate")
            Fixed = Add("Fixed")
            Fixed.BackColor = SystemColors.Control
            Fixed.ForeColor = SystemColors.ControlText
            Fixed.Border.Color = SystemColors.ControlDark
            Highlight = Add("Highlight")
            Highlight.BackColor = SystemColors.Highlight
            Highlight.ForeColor = SystemColors.HighlightText
            EmptyArea = Add("EmptyArea")
            EmptyArea.BackColor = SystemColors.AppWorkspace
        End Sub

        ''' <summary>Returns the style with this name, making it (based on Normal) when there is none.</summary>
        Public Function Add(ByVal name As String) As CellStyle
            Dim s As CellStyle = Nothing
            If _styles.TryGetValue(name, s) Then Return s
            s = New CellStyle(_grid, name, If(_styles.Count = 0, Nothing, Normal))
            _styles.Add(name, s)
            Return s
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                Dim s As CellStyle = Nothing
                _styles.TryGetValue(name, s)
                Return s
            End Get
        End Property

        Public ReadOnly Property Normal() As CellStyle
        Public ReadOnly Property Alternate() As CellStyle
        Public ReadOnly Property Fixed() As CellStyle
        Public ReadOnly Property Highlight() As CellStyle
        Public ReadOnly Property EmptyArea() As CellStyle
    End Class
#End Region

#Region "Rows and columns"
    Friend Class CellData
        Public Data As Object
        Public Image As Image
        Public Check As CheckEnum
        Public Style As CellStyle
    End Class

    ''' <summary>What rows and columns share: index, visibility, style and user data.</summary>
    Public MustInherit Class RowCol
        Friend ReadOnly Grid As C1FlexGrid
        Friend _index As Integer = -1
        Friend _size As Integer = -1
        Private _visible As Boolean = True
        Private _style As CellStyle

        Friend Sub New(ByVal grid As C1FlexGrid)
            Me.Grid = grid
        End Sub

        Friend MustOverride Sub EnsureIndexed()

        Public Property UserData() As Object

        Public ReadOnly Property Index() As Integer
            Get
                EnsureIndexed()
                Return _index
            End Get
        End Property

        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                If _visible <> value Then
                    _visible = value
                    Grid.Dirty()
                End If
            End Set
        End Property

        Public ReadOnly Property IsVisible() As Boolean
            Get
                Return _visible
            End Get
        End Property

        Public Property Style() As CellStyle
            Get
                Return _style
            End Get
            Set(ByVal value As CellStyle)
                _style = value
                Grid.Dirty()
            End Set
        End Property

        ''' <summary>The row's or column's own style, made when it has none.</summary>
        Public ReadOnly Property StyleNew() As CellStyle
            Get
                If _style Is Nothing OrElse _style.Name <> "" Then
                    Dim s As New CellStyle(Grid, "", Grid.Styles.Normal)
                    If _style IsNot Nothing Then s.Overlay(_style)
                    _style = s
                End If
                Return _style
            End Get
        End Property
    End Class

    Public Class Row
        Inherits RowCol
        Friend Cells As Dictionary(Of Column, CellData)

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid)
        End Sub

        Friend Overrides Sub EnsureIndexed()
            Grid.Rows.EnsureIndexed()
        End Sub

        Friend Function Cell(ByVal col As Column, ByVal create As Boolean) As CellData
            Dim cd As CellData = Nothing
            If Cells Is Nothing Then
                If Not create Then Return Nothing
                Cells = New Dictionary(Of Column, CellData)
            End If
            If Not Cells.TryGetValue(col, cd) AndAlso create Then
                cd = New CellData
                Cells(col) = cd
            End If
            Return cd
        End Function

        ''' <summary>Set height in pixels; -1 means the default height (Rows.DefaultSize).</summary>
        Public Property Height() As Integer
            Get
                Return _size
            End Get
            Set(ByVal value As Integer)
                _size = value
                Grid.Dirty()
            End Set
        End Property

        Default Public Property Item(ByVal col As Integer) As Object
            Get
                Dim cd As CellData = Cell(Grid.Cols(col), False)
                Return If(cd Is Nothing, Nothing, cd.Data)
            End Get
            Set(ByVal value As Object)
                Cell(Grid.Cols(col), True).Data = value
                Grid.Invalidate()
            End Set
        End Property

        Default Public Property Item(ByVal colName As String) As Object
            Get
                Return Item(Grid.Cols.IndexOf(colName))
            End Get
            Set(ByVal value As Object)
                Item(Grid.Cols.IndexOf(colName)) = value
            End Set
        End Property
    End Class

    Public Class Column
        Inherits RowCol
        Private _name As String = ""
        Private _caption As String = ""

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid)
        End Sub

        Friend Overrides Sub EnsureIndexed()
            Grid.Cols.EnsureIndexed()
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property

        ''' <summary>The text of the column's cell in the first fixed row (kept on the column when
        ''' there is no fixed row).</summary>
        Public Property Caption() As String
            Get
                If Grid.Rows.FixedCount > 0 Then Return Grid.GetDataDisplay(0, Index)
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = If(value, "")
                If Grid.Rows.FixedCount > 0 Then Grid(0, Index) = _caption
            End Set
        End Property

        ''' <summary>Set width in pixels; -1 means the default width (Cols.DefaultSize).</summary>
        Public Property Width() As Integer
            Get
                Return _size
            End Get
            Set(ByVal value As Integer)
                _size = value
                Grid.Dirty()
            End Set
        End Property

        Public Property AllowMerging() As Boolean

        Public Property ImageAlign() As ImageAlignEnum
            Get
                Return If(Style Is Nothing, Grid.Styles.Normal.ImageAlign, Style.ImageAlign)
            End Get
            Set(ByVal value As ImageAlignEnum)
                StyleNew.ImageAlign = value
            End Set
        End Property

    End Class

    ''' <summary>Rows or columns: the first Fixed ones stay in place, the others scroll.</summary>
    Public MustInherit Class RowColCollection(Of T As RowCol)
        Implements IEnumerable(Of T)
        Friend ReadOnly Grid As C1FlexGrid
        Friend ReadOnly List As New List(Of T)
        Private _fixed As Integer = 1
        Private _defaultSize As Integer
        Private _indexed As Boolean = True

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal defaultSize As Integer)
            Me.Grid = grid
            _defaultSize = defaultSize
        End Sub

        Friend MustOverride Function NewItem() As T

        Public Property Count() As Integer
            Get
                Return List.Count
            End Get
            Set(ByVal value As Integer)
                Do While List.Count < value
                    Add()
                Loop
                If List.Count > value Then RemoveRange(value, List.Count - value)
            End Set
        End Property

        Public Property Fixed() As Integer
            Get
                Return _fixed
            End Get
            Set(ByVal value As Integer)
                _fixed = Math.Max(0, value)
                If List.Count < _fixed Then Count = _fixed
                Grid.Dirty()
            End Set
        End Property

        Friend ReadOnly Property FixedCount() As Integer
            Get
                Return Math.Min(_fixed, List.Count)
            End Get
        End Property

        Public Property DefaultSize() As Integer
            Get
                Return _defaultSize
            End Get
            Set(ByVal value As Integer)
                _defaultSize = value
                Grid.Dirty()
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return List(index)
            End Get
        End Property

        Public Function Add() As T
            Return Insert(List.Count)
        End Function

        ''' <summary>
        ''' Friend in this stub, so outside code can add rows or columns only at the end, through
        ''' Add or AddItem. C1FlexGrid's row and column collections expose Insert publicly.
        ''' </summary>
        Friend Function Insert(ByVal index As Integer) As T
            Dim it As T = NewItem()
            List.Insert(index, it)
            If index = List.Count - 1 AndAlso _indexed Then it._index = index Else _indexed = False
            Grid.Dirty()
            Return it
        End Function

        Public Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
            If count <= 0 Then Return
            For i As Integer = index To index + count - 1
                List(i)._index = -1
            Next
            If index < _fixed Then _fixed -= Math.Min(count, _fixed - index)
            List.RemoveRange(index, count)
            Changed()
        End Sub

        ''' <summary>Moves one row or column to another position.</summary>
        Public Sub Move(ByVal indexOld As Integer, ByVal indexNew As Integer)
            Dim it As T = List(indexOld)
            List.RemoveAt(indexOld)
            List.Insert(indexNew, it)
            Changed()
        End Sub

        Friend Sub Changed()
            _indexed = False
            Grid.Dirty()
        End Sub

        Friend Sub EnsureIndexed()
            If _indexed Then Return
            For i As Integer = 0 To List.Count - 1
                List(i)._index = i
            Next
            _indexed = True
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return List.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator
        End Function
    End Class

    Public Class RowCollection
        Inherits RowColCollection(Of Row)

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid, 20)
        End Sub

        Friend Overrides Function NewItem() As Row
            Return New Row(Grid)
        End Function
    End Class

    Public Class ColumnCollection
        Inherits RowColCollection(Of Column)

        Friend Sub New(ByVal grid As C1FlexGrid)
            MyBase.New(grid, 75)
        End Sub

        Friend Overrides Function NewItem() As Column
            Return New Column(Grid)
        End Function

        ''' <summary>The column with this Name (case-insensitive), or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Column
            Get
                Dim i As Integer = IndexOf(name)
                Return If(i < 0, Nothing, List(i))
            End Get
        End Property

        Public Function IndexOf(ByVal name As String) As Integer
            For i As Integer = 0 To List.Count - 1
                If String.Equals(List(i).Name, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

    ''' <summary>A block of cells from (r1, c1) to (r2, c2).</summary>
    Public Structure CellRange
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer
        Friend Grid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            Me.Grid = grid
            Me.r1 = r1
            Me.c1 = c1
            Me.r2 = r2
            Me.c2 = c2
        End Sub

        ''' <summary>The style all cells of the range share, or Nothing. Setting gives it to every cell.</summary>
        Public Property Style() As CellStyle
            Get
                Dim s As CellStyle = Grid.GetCellStyle(r1, c1)
                For r As Integer = r1 To r2
                    For c As Integer = c1 To c2
                        If Grid.GetCellStyle(r, c) IsNot s Then Return Nothing
                    Next
                Next
                Return s
            End Get
            Set(ByVal value As CellStyle)
                For r As Integer = r1 To r2
                    For c As Integer = c1 To c2
                        Grid.SetCellStyle(r, c, value)
                    Next
                Next
            End Set
        End Property

        ''' <summary>The range's own (unnamed) style, made from its current one when needed.</summary>
        Public ReadOnly Property StyleNew() As CellStyle
            Get
                Dim s As CellStyle = Style
                If s Is Nothing OrElse s.Name <> "" Then
                    Dim n As New CellStyle(Grid, "", Grid.Styles.Normal)
                    If s IsNot Nothing Then n.Overlay(s)
                    Style = n
                    s = n
                End If
                Return s
            End Get
        End Property

    End Structure
#End Region

#Region "Events"
    Public Class RowColEventArgs
        Inherits EventArgs

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub

        Public ReadOnly Property Row() As Integer
        Public ReadOnly Property Col() As Integer
        Public Property Cancel() As Boolean
    End Class

    Public Delegate Sub RowColEventHandler(ByVal sender As Object, ByVal e As RowColEventArgs)

    ''' <summary>Raised for each cell drawn when DrawMode is OwnerDraw. Style, Text and Image may be
    ''' changed before the grid draws the cell; Handled = True leaves the drawing to the handler.</summary>
    Public Class OwnerDrawCellEventArgs
        Inherits EventArgs
        Private ReadOnly _grid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal g As Graphics, ByVal row As Integer, ByVal col As Integer, ByVal style As CellStyle, ByVal bounds As Rectangle, ByVal text As String, ByVal image As Image)
            _grid = grid
            Graphics = g
            Me.Row = row
            Me.Col = col
            Me.Bounds = bounds
            Me.Style = style
            Me.Text = text
            Me.Image = image
        End Sub

        Public ReadOnly Property Row() As Integer
        Public ReadOnly Property Col() As Integer
        Public ReadOnly Property Graphics() As Graphics
        Public ReadOnly Property Bounds() As Rectangle
        Public Property Style() As CellStyle
        Public Property Text() As String
        Public Property Image() As Image
        Public Property Handled() As Boolean

        Public Sub DrawCell()
            DrawCell(DrawCellFlags.All)
        End Sub

        ''' <summary>Draws parts of the cell the grid's way; drawing the content marks the cell handled.</summary>
        Public Sub DrawCell(ByVal flags As DrawCellFlags)
            _grid.RenderCell(Graphics, Row, Col, Bounds, Style, Text, Image, flags)
            If (flags And DrawCellFlags.Content) <> 0 Then Handled = True
        End Sub
    End Class

    Public Delegate Sub OwnerDrawCellEventHandler(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs)
#End Region

    ''' <summary>A grid of cells with fixed (header) rows and columns that stay in place while the
    ''' others scroll.</summary>
    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Private Const CheckSize As Integer = 13
        Private ReadOnly _rows As RowCollection
        Private ReadOnly _cols As ColumnCollection
        Private ReadOnly _styles As CellStyleCollection
        Private ReadOnly _vs As New VScrollBar
        Private ReadOnly _hs As New HScrollBar
        Private _printer As GridPrinter
        Private _rowTop(), _colLeft() As Integer
        Private _layoutOk, _inLayout As Boolean
        Private _sx, _sy, _viewW, _viewH As Integer
        Private _row As Integer = -1, _col As Integer = -1, _mouseRow As Integer = -1, _mouseCol As Integer = -1
        Private _resizeCol As Integer = -1, _resizeRow As Integer = -1, _resizeStart, _resizeOrig As Integer
        Private _downCol As Integer = -1, _downPt As Point, _dragging As Boolean
        Private _sortCol As Integer = -1, _sortDesc As Boolean
        Private _editor As TextBox, _editRow, _editCol As Integer
        Private Shared ReadOnly _measureG As Graphics = Graphics.FromImage(New Bitmap(1, 1))
        Private ReadOnly _measureCache As New Dictionary(Of String, SizeF)

        Public Event OwnerDrawCell As OwnerDrawCellEventHandler
        Public Event BeforeEdit As RowColEventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            _styles = New CellStyleCollection(Me)
            _rows = New RowCollection(Me)
            _cols = New ColumnCollection(Me)
            _rows.Count = 50
            _cols.Count = 10
            _vs.Visible = False
            _hs.Visible = False
            Controls.Add(_vs)
            Controls.Add(_hs)
            AddHandler _vs.ValueChanged, Sub() If Not _inLayout Then SetScroll(_sx, _vs.Value)
            AddHandler _hs.ValueChanged, Sub() If Not _inLayout Then SetScroll(_hs.Value, _sy)
            BackColor = SystemColors.Window
            Size = New Size(240, 150)
        End Sub

#Region "Properties"
        Public ReadOnly Property Rows() As RowCollection
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Cols() As ColumnCollection
            Get
                Return _cols
            End Get
        End Property

        Public ReadOnly Property Styles() As CellStyleCollection
            Get
                Return _styles
            End Get
        End Property

        Public ReadOnly Property PrintParameters() As GridPrinter
            Get
                If _printer Is Nothing Then _printer = New GridPrinter(Me)
                Return _printer
            End Get
        End Property

        Public Property AllowEditing() As Boolean = True
        Public Property AllowSorting() As AllowSortingEnum = AllowSortingEnum.SingleColumn
        Public Property AllowDragging() As AllowDraggingEnum = AllowDraggingEnum.Columns
        Public Property AllowResizing() As AllowResizingEnum = AllowResizingEnum.Columns

        Public Property AllowMerging() As AllowMergingEnum

        Public Property SelectionMode() As SelectionModeEnum

        Public Property DrawMode() As DrawModeEnum

        Private _extendLastCol As Boolean
        Public Property ExtendLastCol() As Boolean
            Get
                Return _extendLastCol
            End Get
            Set(ByVal value As Boolean)
                _extendLastCol = value
                Dirty()
            End Set
        End Property

        Private _scrollBars As ScrollBars = ScrollBars.Both
        Public Property ScrollBars() As ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(ByVal value As ScrollBars)
                _scrollBars = value
                Dirty()
            End Set
        End Property

        ''' <summary>The cursor row (-1 for none).</summary>
        Public Property Row() As Integer
            Get
                Return _row
            End Get
            Set(ByVal value As Integer)
                _row = Math.Min(value, _rows.Count - 1)
                Invalidate()
            End Set
        End Property

        ''' <summary>The cursor column (-1 for none).</summary>
        Public Property Col() As Integer
            Get
                Return _col
            End Get
            Set(ByVal value As Integer)
                _col = Math.Min(value, _cols.Count - 1)
                Invalidate()
            End Set
        End Property

        ''' <summary>The row under the mouse at the last mouse event, -1 when over no cell.</summary>
        Public ReadOnly Property MouseRow() As Integer
            Get
                Return _mouseRow
            End Get
        End Property

        Public ReadOnly Property MouseCol() As Integer
            Get
                Return _mouseCol
            End Get
        End Property

        ''' <summary>Like the real control, the point is the negated scroll offset: (0, -100) means
        ''' scrolled down 100 pixels. Setting clamps to the scrollable range.</summary>
        Public Property ScrollPosition() As Point
            Get
                Return New Point(-_sx, -_sy)
            End Get
            Set(ByVal value As Point)
                SetScroll(-value.X, -value.Y)
            End Set
        End Property

        ''' <summary>Column layout as text: "count,fixed,0,0,0,defaultWidth,Columns:" then one
        ''' "index{Name:"..";Caption:"..";Width:n;Visible:False;AllowMerging:True;Style:".."}" per
        ''' column, separated by tabs.</summary>
        Public WriteOnly Property ColumnInfo() As String
            Set(ByVal value As String)
                ' Only a setter exists in this stub, so the column layout cannot be read back as a
                ' string, unlike C1FlexGrid, where ColumnInfo can also be read.
                Dim head As String = value
                Dim k As Integer = value.IndexOf("Columns:", StringComparison.Ordinal)
                If k >= 0 Then head = value.Substring(0, k)
                Dim f() As String = head.Split(","c)
                _cols.Count = 0
                _cols.Count = CInt(f(0))
                _cols.Fixed = CInt(f(1))
                If f.Length > 5 AndAlso f(5).Trim <> "" Then _cols.DefaultSize = CInt(f(5))
                If k < 0 Then Return
                For Each m As Match In Regex.Matches(value.Substring(k + 8), "(\d+)\{((?:[^}""]|""[^""]*"")*)\}")
                    Dim c As Column = _cols(CInt(m.Groups(1).Value))
                    For Each p As Match In Regex.Matches(m.Groups(2).Value, "(\w+):(""[^""]*""|[^;]*);?")
                        Dim v As String = p.Groups(2).Value.Trim(""""c)
                        Select Case p.Groups(1).Value
                            Case "Name" : c.Name = v
                            Case "Caption" : c.Caption = v
                            Case "Width" : c.Width = CInt(v)
                            Case "Visible" : c.Visible = Boolean.Parse(v)
                            Case "AllowMerging" : c.AllowMerging = Boolean.Parse(v)
                            Case "Style" : c.StyleNew.ParseString(v)
                        End Select
                    Next
                Next
            End Set
        End Property

        ''' <summary>Styles as text: one "Name{Key:Value;...}" per style, separated by tabs, e.g.
        ''' "Normal{WordWrap:True;}(tab)Fixed{BackColor:Control;Border:Flat,1,ControlDark,Both;}".</summary>
        Public WriteOnly Property StyleInfo() As String
            Set(ByVal value As String)
                ' Only a setter exists in this stub, so the styles cannot be read back as a
                ' string, unlike C1FlexGrid, where StyleInfo can also be read.
                For Each m As Match In Regex.Matches(value, "(\w+)\s*\{((?:[^}""]|""[^""]*"")*)\}")
                    Dim s As CellStyle = _styles.Add(m.Groups(1).Value)
                    s.Props.Clear()
                    s.ParseString(m.Groups(2).Value)
                Next
                Dirty()
            End Set
        End Property
#End Region

#Region "Cells"
        Private Function CellAt(ByVal row As Integer, ByVal col As Integer, ByVal create As Boolean) As CellData
            Return _rows(row).Cell(_cols(col), create)
        End Function

        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Dim cd As CellData = CellAt(row, col, False)
                Return If(cd Is Nothing, Nothing, cd.Data)
            End Get
            Set(ByVal value As Object)
                CellAt(row, col, True).Data = value
                Invalidate()
            End Set
        End Property

        Default Public Property Item(ByVal row As Integer, ByVal colName As String) As Object
            Get
                Return Item(row, ColByName(colName))
            End Get
            Set(ByVal value As Object)
                Item(row, ColByName(colName)) = value
            End Set
        End Property

        Private Function ColByName(ByVal name As String) As Integer
            Dim i As Integer = _cols.IndexOf(name)
            If i < 0 Then Throw New ArgumentException("Column '" & name & "' not found.")
            Return i
        End Function

        ''' <summary>The cell's value as it is shown.</summary>
        Public Function GetDataDisplay(ByVal row As Integer, ByVal col As Integer) As String
            ' Uses plain Convert.ToString in the current culture. The column Format and DataMap
            ' that C1FlexGrid applies when it builds display text play no part here.
            Dim v As Object = Item(row, col)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            Return Convert.ToString(v, CultureInfo.CurrentCulture)
        End Function

        Public Sub SetCellImage(ByVal row As Integer, ByVal col As Integer, ByVal newImage As Image)
            CellAt(row, col, True).Image = newImage
            Invalidate()
        End Sub

        Public Function GetCellImage(ByVal row As Integer, ByVal col As Integer) As Image
            Dim cd As CellData = CellAt(row, col, False)
            Return If(cd Is Nothing, Nothing, cd.Image)
        End Function

        Public Sub SetCellCheck(ByVal row As Integer, ByVal col As Integer, ByVal check As CheckEnum)
            CellAt(row, col, True).Check = check
            Invalidate()
        End Sub

        Public Function GetCellCheck(ByVal row As Integer, ByVal col As Integer) As CheckEnum
            Dim cd As CellData = CellAt(row, col, False)
            Return If(cd Is Nothing, CheckEnum.None, cd.Check)
        End Function

        Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal newStyle As CellStyle)
            CellAt(row, col, True).Style = newStyle
            Invalidate()
        End Sub

        ''' <summary>The cell's own style, Nothing when it has none.</summary>
        Public Function GetCellStyle(ByVal row As Integer, ByVal col As Integer) As CellStyle
            Dim cd As CellData = CellAt(row, col, False)
            Return If(cd Is Nothing, Nothing, cd.Style)
        End Function

        Public Function GetCellRange(ByVal row As Integer, ByVal col As Integer) As CellRange
            Return New CellRange(Me, row, col, row, col)
        End Function

        Public Function GetCellRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As CellRange
            Return New CellRange(Me, r1, c1, r2, c2)
        End Function

        ''' <summary>Adds a row at the end; the tab-separated items fill its cells from column 0.</summary>
        Public Function AddItem(ByVal item As String) As Row
            Return AddItem(item, _rows.Count)
        End Function

        Public Function AddItem(ByVal item As String, ByVal index As Integer) As Row
            Dim r As Row = _rows.Insert(index)
            Dim parts() As String = If(item, "").Split(ControlChars.Tab)
            For i As Integer = 0 To Math.Min(parts.Length, _cols.Count) - 1
                r.Cell(_cols(i), True).Data = parts(i)
            Next
            Return r
        End Function

        ''' <summary>Sorts the scrollable rows on one column, keeping the order of equal rows.</summary>
        Public Sub Sort(ByVal flags As SortFlags, ByVal col As Integer)
            FinishEditing(True)
            Dim fr As Integer = _rows.FixedCount
            Dim part As List(Of Row) = _rows.List.GetRange(fr, _rows.Count - fr)
            Dim keys As New Dictionary(Of Row, Object)
            For i As Integer = 0 To part.Count - 1
                keys(part(i)) = If((flags And SortFlags.AsDisplayed) <> 0, CObj(GetDataDisplay(fr + i, col)), Item(fr + i, col))
            Next
            Dim pos As New Dictionary(Of Row, Integer)
            For i As Integer = 0 To part.Count - 1
                pos(part(i)) = i
            Next
            Dim ignoreCase As Boolean = (flags And SortFlags.IgnoreCase) <> 0
            Dim desc As Boolean = (flags And SortFlags.Descending) <> 0
            part.Sort(Function(a As Row, b As Row)
                          Dim n As Integer = CompareValues(keys(a), keys(b), ignoreCase)
                          If desc Then n = -n
                          Return If(n <> 0, n, pos(a).CompareTo(pos(b)))
                      End Function)
            _rows.List.RemoveRange(fr, part.Count)
            _rows.List.InsertRange(fr, part)
            _rows.Changed()
        End Sub

        Private Shared Function CompareValues(ByVal a As Object, ByVal b As Object, ByVal ignoreCase As Boolean) As Integer
            Dim aNull As Boolean = a Is Nothing OrElse TypeOf a Is DBNull
            Dim bNull As Boolean = b Is Nothing OrElse TypeOf b Is DBNull
            If aNull OrElse bNull Then Return If(aNull, 0, 1) - If(bNull, 0, 1)
            If IsNumber(a) AndAlso IsNumber(b) Then Return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b))
            If a.GetType Is b.GetType AndAlso TypeOf a Is IComparable AndAlso Not TypeOf a Is String Then Return CType(a, IComparable).CompareTo(b)
            Return String.Compare(a.ToString, b.ToString, ignoreCase, CultureInfo.CurrentCulture)
        End Function

        Private Shared Function IsNumber(ByVal v As Object) As Boolean
            Return TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal
        End Function
#End Region

#Region "Merging"
        ''' <summary>The block of equal adjacent cells that (row, col) is drawn with. Cells merge down
        ''' a column whose AllowMerging is set (hidden rows are passed over, empty cells never
        ''' merge); with RestrictCols/RestrictAll the cells to the left must match too.</summary>
        Public Function GetMergedRange(ByVal row As Integer, ByVal col As Integer) As CellRange
            Dim rg As New CellRange(Me, row, col, row, col)
            If AllowMerging = AllowMergingEnum.None OrElse Not _cols(col).AllowMerging Then Return rg
            Dim fr As Integer = _rows.FixedCount
            Dim isFixed As Boolean = row < fr OrElse col < _cols.FixedCount
            If AllowMerging = AllowMergingEnum.FixedOnly AndAlso Not isFixed Then Return rg
            Dim v As String = GetDataDisplay(row, col)
            If v = "" Then Return rg
            Dim lo As Integer = If(row < fr, 0, fr), hi As Integer = If(row < fr, fr - 1, _rows.Count - 1)
            Dim r As Integer = row, prev As Integer = row
            Do While r > lo
                r -= 1
                If Not _rows(r).Visible Then Continue Do
                If Not SameRows(r, prev, col, v) Then Exit Do
                rg.r1 = r
                prev = r
            Loop
            r = row
            prev = row
            Do While r < hi
                r += 1
                If Not _rows(r).Visible Then Continue Do
                If Not SameRows(r, prev, col, v) Then Exit Do
                rg.r2 = r
                prev = r
            Loop
            Return rg
        End Function

        Private Function SameRows(ByVal r As Integer, ByVal other As Integer, ByVal col As Integer, ByVal v As String) As Boolean
            If GetDataDisplay(r, col) <> v Then Return False
            If AllowMerging = AllowMergingEnum.RestrictCols OrElse AllowMerging = AllowMergingEnum.RestrictAll Then
                For c As Integer = If(col < _cols.FixedCount, 0, _cols.FixedCount) To col - 1
                    If _cols(c).Visible AndAlso GetDataDisplay(r, c) <> GetDataDisplay(other, c) Then Return False
                Next
            End If
            Return True
        End Function
#End Region

#Region "Sizing"
        Private Function Measure(ByVal text As String, ByVal font As Font, ByVal width As Integer) As SizeF
            Dim key As String = font.ToString & "|" & width & "|" & text
            Dim sz As SizeF
            If _measureCache.TryGetValue(key, sz) Then Return sz
            If _measureCache.Count > 5000 Then _measureCache.Clear()
            If width > 0 Then
                sz = _measureG.MeasureString(text, font, width)
            Else
                sz = _measureG.MeasureString(text, font)
            End If
            _measureCache(key) = sz
            Return sz
        End Function

        ''' <summary>Sets every visible row's height to fit its text.</summary>
        Public Sub AutoSizeRows()
            EnsureLayout()
            Dim colLeft() As Integer = _colLeft
            For r As Integer = 0 To _rows.Count - 1
                If _rows(r).Visible Then AutoSizeRow(r, colLeft)
            Next
        End Sub

        ''' <summary>Sets the row's height to fit the text of its visible cells, wrapped to the
        ''' column width where the cell's style has WordWrap.</summary>
        Public Sub AutoSizeRow(ByVal row As Integer)
            EnsureLayout()
            AutoSizeRow(row, _colLeft)
        End Sub

        Private Sub AutoSizeRow(ByVal row As Integer, ByVal colLeft() As Integer)
            Dim h As Single = 0
            For c As Integer = 0 To _cols.Count - 1
                If Not _cols(c).Visible Then Continue For
                Dim st As CellStyle = EffectiveStyle(row, c, False)
                Dim text As String = GetDataDisplay(row, c)
                If text = "" Then text = "X"
                Dim w As Integer = colLeft(c + 1) - colLeft(c) - 4 - If(GetCellCheck(row, c) <> CheckEnum.None, CheckSize + 3, 0)
                h = Math.Max(h, Measure(text, st.Font, If(st.WordWrap, Math.Max(1, w), 0)).Height)
            Next
            _rows(row).Height = CInt(Math.Ceiling(h)) + 4
        End Sub

        ''' <summary>Sets the column's width to fit the text of its cells in visible rows.</summary>
        Public Sub AutoSizeCol(ByVal col As Integer)
            Dim w As Single = 0
            For r As Integer = 0 To _rows.Count - 1
                If Not _rows(r).Visible Then Continue For
                Dim text As String = GetDataDisplay(r, col)
                Dim extra As Integer = If(GetCellCheck(r, col) <> CheckEnum.None, CheckSize + 3, 0)
                If text = "" AndAlso extra = 0 Then Continue For
                w = Math.Max(w, Measure(text, EffectiveStyle(r, col, False).Font, 0).Width + extra)
            Next
            If w > 0 Then _cols(col).Width = CInt(Math.Ceiling(w)) + 6
        End Sub

        Private Function CellWidth(ByVal c As Integer) As Integer
            EnsureLayout()
            Return _colLeft(c + 1) - _colLeft(c)
        End Function
#End Region

#Region "Layout and scrolling"
        Friend Sub Dirty()
            _layoutOk = False
            Invalidate()
        End Sub

        ''' <summary>Cumulative positions of rows or columns (hidden ones take no space); the last
        ''' entry is the total size.</summary>
        Friend Shared Function Positions(Of T As RowCol)(ByVal items As RowColCollection(Of T)) As Integer()
            Dim p(items.Count) As Integer
            For i As Integer = 0 To items.Count - 1
                Dim it As RowCol = items(i)
                p(i + 1) = p(i) + If(it.Visible, Math.Max(0, If(it._size < 0, items.DefaultSize, it._size)), 0)
            Next
            Return p
        End Function

        ''' <summary>Widens the last visible column so the columns fill the given width.</summary>
        Friend Function ExtendPositions(ByVal colLeft() As Integer, ByVal width As Integer) As Integer()
            Dim n As Integer = _cols.Count
            Dim extra As Integer = width - colLeft(n)
            If extra <= 0 Then Return colLeft
            For c As Integer = n - 1 To 0 Step -1
                If colLeft(c + 1) > colLeft(c) Then
                    For i As Integer = c + 1 To n
                        colLeft(i) += extra
                    Next
                    Exit For
                End If
            Next
            Return colLeft
        End Function

        Private Sub EnsureLayout()
            If _layoutOk OrElse _inLayout Then Return
            _inLayout = True
            Try
                _rowTop = Positions(_rows)
                _colLeft = Positions(_cols)
                Dim totalH As Integer = _rowTop(_rows.Count), totalW As Integer = _colLeft(_cols.Count)
                Dim allowV As Boolean = _scrollBars = ScrollBars.Vertical OrElse _scrollBars = ScrollBars.Both
                Dim allowH As Boolean = _scrollBars = ScrollBars.Horizontal OrElse _scrollBars = ScrollBars.Both
                Dim showV, showH As Boolean
                For pass As Integer = 1 To 2
                    showV = allowV AndAlso totalH > ClientSize.Height - If(showH, _hs.Height, 0)
                    showH = allowH AndAlso totalW > ClientSize.Width - If(showV, _vs.Width, 0)
                Next
                _viewW = Math.Max(0, ClientSize.Width - If(showV, _vs.Width, 0))
                _viewH = Math.Max(0, ClientSize.Height - If(showH, _hs.Height, 0))
                If _extendLastCol Then _colLeft = ExtendPositions(_colLeft, _viewW)
                totalW = _colLeft(_cols.Count)
                Dim fh As Integer = _rowTop(_rows.FixedCount), fw As Integer = _colLeft(_cols.FixedCount)
                _sy = Math.Max(0, Math.Min(_sy, totalH - _viewH))
                _sx = Math.Max(0, Math.Min(_sx, totalW - _viewW))
                SetBar(_vs, showV, New Rectangle(_viewW, 0, _vs.Width, _viewH), totalH - fh, _viewH - fh, _sy, _rows.DefaultSize)
                SetBar(_hs, showH, New Rectangle(0, _viewH, _viewW, _hs.Height), totalW - fw, _viewW - fw, _sx, 20)
                _layoutOk = True
            Finally
                _inLayout = False
            End Try
        End Sub

        Private Shared Sub SetBar(ByVal bar As ScrollBar, ByVal show As Boolean, ByVal bounds As Rectangle, ByVal content As Integer, ByVal view As Integer, ByVal value As Integer, ByVal small As Integer)
            bar.Visible = show
            If Not show Then Return
            bar.Bounds = bounds
            bar.Minimum = 0
            bar.Maximum = Math.Max(0, content - 1)
            bar.LargeChange = Math.Max(1, view)
            bar.SmallChange = Math.Max(1, small)
            bar.Value = Math.Max(0, Math.Min(value, bar.Maximum))
        End Sub

        Private Sub SetScroll(ByVal x As Integer, ByVal y As Integer)
            EnsureLayout()
            FinishEditing(True)
            _sx = Math.Max(0, Math.Min(x, _colLeft(_cols.Count) - _viewW))
            _sy = Math.Max(0, Math.Min(y, _rowTop(_rows.Count) - _viewH))
            _inLayout = True
            Try
                If _vs.Visible Then _vs.Value = Math.Min(_sy, _vs.Maximum)
                If _hs.Visible Then _hs.Value = Math.Min(_sx, _hs.Maximum)
            Finally
                _inLayout = False
            End Try
            Invalidate()
        End Sub

        ''' <summary>Scrolls so the cell is in view.</summary>
        Private Sub ShowCell(ByVal row As Integer, ByVal col As Integer)
            EnsureLayout()
            Dim x As Integer = _sx, y As Integer = _sy
            Dim fh As Integer = _rowTop(_rows.FixedCount), fw As Integer = _colLeft(_cols.FixedCount)
            If row >= _rows.FixedCount Then
                If _rowTop(row) - y < fh Then y = _rowTop(row) - fh
                If _rowTop(row + 1) - y > _viewH Then y = _rowTop(row + 1) - _viewH
            End If
            If col >= _cols.FixedCount Then
                If _colLeft(col) - x < fw Then x = _colLeft(col) - fw
                If _colLeft(col + 1) - x > _viewW Then x = Math.Min(_colLeft(col) - fw, _colLeft(col + 1) - _viewW)
            End If
            SetScroll(x, y)
        End Sub

        Private Shared Function Find(ByVal pos() As Integer, ByVal v As Integer, ByVal lo As Integer, ByVal hi As Integer) As Integer
            If lo > hi OrElse v < pos(lo) OrElse v >= pos(hi + 1) Then Return -1
            Do While lo < hi
                Dim mid As Integer = (lo + hi + 1) \ 2
                If pos(mid) <= v Then lo = mid Else hi = mid - 1
            Loop
            Return lo
        End Function

        Private Function HitRow(ByVal y As Integer) As Integer
            EnsureLayout()
            If y < 0 OrElse y >= _viewH Then Return -1
            Dim fr As Integer = _rows.FixedCount
            If y < _rowTop(fr) Then Return Find(_rowTop, y, 0, fr - 1)
            Return Find(_rowTop, y + _sy, fr, _rows.Count - 1)
        End Function

        Private Function HitCol(ByVal x As Integer) As Integer
            EnsureLayout()
            If x < 0 OrElse x >= _viewW Then Return -1
            Dim fc As Integer = _cols.FixedCount
            If x < _colLeft(fc) Then Return Find(_colLeft, x, 0, fc - 1)
            Return Find(_colLeft, x + _sx, fc, _cols.Count - 1)
        End Function

        Private Function CellRect(ByVal row As Integer, ByVal col As Integer) As Rectangle
            EnsureLayout()
            Dim x As Integer = _colLeft(col) - If(col >= _cols.FixedCount, _sx, 0)
            Dim y As Integer = _rowTop(row) - If(row >= _rows.FixedCount, _sy, 0)
            Return New Rectangle(x, y, _colLeft(col + 1) - _colLeft(col), _rowTop(row + 1) - _rowTop(row))
        End Function

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            Dirty()
            MyBase.OnResize(e)
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            _styles.Normal.Props.Remove("Font")
            Dirty()
            MyBase.OnFontChanged(e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
            Dirty()
        End Sub
#End Region

#Region "Drawing"
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            EnsureLayout()
            Dim g As Graphics = e.Graphics
            g.Clear(_styles.EmptyArea.BackColor)
            Dim fr As Integer = _rows.FixedCount, fc As Integer = _cols.FixedCount
            Dim rs As Integer = Find(_rowTop, _rowTop(fr) + _sy, fr, _rows.Count - 1)
            Dim re As Integer = Find(_rowTop, _sy + _viewH - 1, fr, _rows.Count - 1)
            If re < 0 Then re = _rows.Count - 1
            If rs < 0 Then re = rs - 1
            Dim cs As Integer = Find(_colLeft, _colLeft(fc) + _sx, fc, _cols.Count - 1)
            Dim ce As Integer = Find(_colLeft, _sx + _viewW - 1, fc, _cols.Count - 1)
            If ce < 0 Then ce = _cols.Count - 1
            If cs < 0 Then ce = cs - 1
            PaintGrid(g, _rowTop, _colLeft, rs, re, cs, ce, -_sx, -_sy, New Rectangle(0, 0, _viewW, _viewH), False)
            If Focused AndAlso _row >= fr AndAlso _col >= fc AndAlso _row < _rows.Count AndAlso _col < _cols.Count AndAlso Not RowMode() Then
                Dim rc As Rectangle = CellRect(_row, _col)
                If rc.Width > 2 AndAlso rc.Height > 2 Then ControlPaint.DrawFocusRectangle(g, New Rectangle(rc.X + 1, rc.Y + 1, rc.Width - 3, rc.Height - 3))
            End If
            MyBase.OnPaint(e)
        End Sub

        Private Function RowMode() As Boolean
            Return SelectionMode = SelectionModeEnum.Row OrElse SelectionMode = SelectionModeEnum.RowRange OrElse SelectionMode = SelectionModeEnum.ListBox
        End Function

        ''' <summary>Paints fixed rows and columns plus the scrollable rows rs..re and columns
        ''' cs..ce, where a scrollable cell sits at its position plus (dx, dy), inside area.</summary>
        Friend Sub PaintGrid(ByVal g As Graphics, ByVal rowTop() As Integer, ByVal colLeft() As Integer, ByVal rs As Integer, ByVal re As Integer, ByVal cs As Integer, ByVal ce As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal area As Rectangle, ByVal printing As Boolean)
            Dim fr As Integer = _rows.FixedCount, fc As Integer = _cols.FixedCount
            Dim fh As Integer = rowTop(fr), fw As Integer = colLeft(fc)
            Dim state As Drawing2D.GraphicsState = g.Save()
            For q As Integer = 0 To 3
                Dim rowsFixed As Boolean = (q And 2) <> 0, colsFixed As Boolean = (q And 1) <> 0
                Dim clip As Rectangle = Rectangle.FromLTRB(area.X + If(colsFixed, 0, fw), area.Y + If(rowsFixed, 0, fh), If(colsFixed, area.X + fw, area.Right), If(rowsFixed, area.Y + fh, area.Bottom))
                If clip.Width <= 0 OrElse clip.Height <= 0 Then Continue For
                g.SetClip(clip)
                PaintCells(g, rowTop, colLeft, If(rowsFixed, 0, rs), If(rowsFixed, fr - 1, re), If(colsFixed, 0, cs), If(colsFixed, fc - 1, ce), area.X + If(colsFixed, 0, dx), area.Y + If(rowsFixed, 0, dy), printing)
            Next
            g.Restore(state)
        End Sub

        Private Sub PaintCells(ByVal g As Graphics, ByVal rowTop() As Integer, ByVal colLeft() As Integer, ByVal ra As Integer, ByVal rb As Integer, ByVal ca As Integer, ByVal cb As Integer, ByVal ox As Integer, ByVal oy As Integer, ByVal printing As Boolean)
            If ra < 0 OrElse ca < 0 Then Return
            Dim drawn As New HashSet(Of Long)
            For r As Integer = ra To rb
                If rowTop(r + 1) = rowTop(r) Then Continue For
                For c As Integer = ca To cb
                    If colLeft(c + 1) = colLeft(c) Then Continue For
                    Dim m As CellRange = GetMergedRange(r, c)
                    m.r1 = Math.Max(m.r1, ra)
                    m.r2 = Math.Min(m.r2, rb)
                    If m.r1 <> m.r2 AndAlso Not drawn.Add(CLng(m.r1) * 65536 + c) Then Continue For
                    Dim rc As Rectangle = Rectangle.FromLTRB(colLeft(c) + ox, rowTop(m.r1) + oy, colLeft(c + 1) + ox, rowTop(m.r2 + 1) + oy)
                    DrawCell(g, m.r1, c, rc, printing)
                Next
            Next
        End Sub

        Private Sub DrawCell(ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal rc As Rectangle, ByVal printing As Boolean)
            Dim highlight As Boolean = Not printing AndAlso Focused AndAlso RowMode() AndAlso r = _row AndAlso r >= _rows.FixedCount AndAlso c >= _cols.FixedCount
            Dim st As CellStyle = EffectiveStyle(r, c, highlight)
            Dim text As String = GetDataDisplay(r, c)
            Dim img As Image = GetCellImage(r, c)
            If DrawMode = DrawModeEnum.OwnerDraw Then
                Dim ev As New OwnerDrawCellEventArgs(Me, g, r, c, st, rc, text, img)
                RaiseEvent OwnerDrawCell(Me, ev)
                If ev.Handled Then Return
                st = ev.Style
                text = ev.Text
                img = ev.Image
            End If
            RenderCell(g, r, c, rc, st, text, img, DrawCellFlags.All)
        End Sub

        ''' <summary>The style a cell is drawn with: Normal, then Fixed (fixed cells) or Alternate
        ''' (every other scrollable row), column, row and cell styles, then Highlight.</summary>
        Friend Function EffectiveStyle(ByVal r As Integer, ByVal c As Integer, ByVal highlight As Boolean) As CellStyle
            Dim s As New CellStyle(Me, "", _styles.Normal)
            s.Live = False
            If r < _rows.FixedCount OrElse c < _cols.FixedCount Then
                s.Overlay(_styles.Fixed)
            Else
                If (r - _rows.FixedCount) Mod 2 = 1 Then s.Overlay(_styles.Alternate)
                If _cols(c).Style IsNot Nothing Then s.Overlay(_cols(c).Style)
                If _rows(r).Style IsNot Nothing Then s.Overlay(_rows(r).Style)
            End If
            Dim cs As CellStyle = GetCellStyle(r, c)
            If cs IsNot Nothing Then s.Overlay(cs)
            If highlight Then s.Overlay(_styles.Highlight)
            Return s
        End Function

        Friend Sub RenderCell(ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal rc As Rectangle, ByVal st As CellStyle, ByVal text As String, ByVal img As Image, ByVal flags As DrawCellFlags)
            If (flags And DrawCellFlags.Background) <> 0 Then
                Using b As New SolidBrush(st.BackColor)
                    g.FillRectangle(b, rc)
                End Using
            End If
            If (flags And DrawCellFlags.Content) <> 0 Then
                Dim inner As New Rectangle(rc.X + 2, rc.Y + 1, rc.Width - 4, rc.Height - 2)
                Dim chk As CheckEnum = GetCellCheck(r, c)
                If chk <> CheckEnum.None Then
                    DrawCheck(g, New Rectangle(inner.X, inner.Y + (inner.Height - CheckSize) \ 2, CheckSize, CheckSize), chk = CheckEnum.Checked)
                    inner.X += CheckSize + 3
                    inner.Width -= CheckSize + 3
                End If
                If img IsNot Nothing AndAlso st.ImageAlign <> ImageAlignEnum.Hide Then
                    Try
                        DrawImage(g, img, inner, st.ImageAlign)
                    Catch ex As ArgumentException
                        ' The image was disposed while the grid still holds it: nothing to draw.
                    End Try
                End If
                If Not String.IsNullOrEmpty(text) Then
                    Using sf As StringFormat = MakeFormat(st, IsNumber(Item(r, c))), b As New SolidBrush(st.ForeColor)
                        g.DrawString(text, st.Font, b, New RectangleF(inner.X, inner.Y, inner.Width, inner.Height), sf)
                    End Using
                End If
            End If
            If (flags And DrawCellFlags.Border) <> 0 Then DrawBorder(g, rc, st.Border)
        End Sub

        Private Shared Sub DrawCheck(ByVal g As Graphics, ByVal box As Rectangle, ByVal checked As Boolean)
            g.FillRectangle(Brushes.White, box)
            g.DrawRectangle(Pens.Black, box.X, box.Y, box.Width - 1, box.Height - 1)
            If checked Then
                Using p As New Pen(Color.Black, 2)
                    g.DrawLines(p, New Point() {New Point(box.X + 3, box.Y + 6), New Point(box.X + 5, box.Y + 9), New Point(box.X + 10, box.Y + 3)})
                End Using
            End If
        End Sub

        Private Shared Sub DrawImage(ByVal g As Graphics, ByVal img As Image, ByRef inner As Rectangle, ByVal align As ImageAlignEnum)
            Select Case align
                Case ImageAlignEnum.Stretch
                    g.DrawImage(img, inner)
                Case ImageAlignEnum.Scale
                    Dim f As Double = Math.Min(inner.Width / img.Width, inner.Height / img.Height)
                    Dim w As Integer = CInt(img.Width * f), h As Integer = CInt(img.Height * f)
                    g.DrawImage(img, inner.X + (inner.Width - w) \ 2, inner.Y + (inner.Height - h) \ 2, w, h)
                Case ImageAlignEnum.Tile
                    Using b As New TextureBrush(img)
                        b.TranslateTransform(inner.X, inner.Y)
                        g.FillRectangle(b, inner)
                    End Using
                Case Else
                    If align = ImageAlignEnum.General Then align = ImageAlignEnum.LeftCenter
                    Dim a As Integer = CInt(align)
                    Dim x As Integer = inner.X + (a \ 3) * (inner.Width - img.Width) \ 2
                    Dim y As Integer = inner.Y + (a Mod 3) * (inner.Height - img.Height) \ 2
                    g.DrawImage(img, x, y, img.Width, img.Height)
                    If a \ 3 = 0 Then
                        inner.X += img.Width + 2
                        inner.Width -= img.Width + 2
                    End If
            End Select
        End Sub

        Private Shared Function MakeFormat(ByVal st As CellStyle, ByVal number As Boolean) As StringFormat
            Dim sf As New StringFormat
            Dim a As Integer = CInt(st.TextAlign)
            Dim horz As Integer = If(a >= 9, If(number, 2, 0), a \ 3)
            sf.Alignment = CType(horz, StringAlignment)
            sf.LineAlignment = CType(If(a >= 9, a - 9, a Mod 3), StringAlignment)
            If Not st.WordWrap Then sf.FormatFlags = StringFormatFlags.NoWrap
            Return sf
        End Function

        Private Shared Sub DrawBorder(ByVal g As Graphics, ByVal rc As Rectangle, ByVal b As CellBorder)
            If b.Style = BorderStyleEnum.None OrElse b.Width <= 0 Then Return
            Dim dir As BorderDirEnum = b.Direction
            Dim dark As Color = b.Color, light As Color = b.Color
            If b.Style = BorderStyleEnum.Raised Then light = Color.White
            If b.Style = BorderStyleEnum.Inset Then dark = Color.White : light = b.Color
            Using p As New Pen(dark, b.Width), pl As New Pen(light, b.Width)
                Dim half As Integer = b.Width \ 2
                If dir <> BorderDirEnum.Vertical Then
                    g.DrawLine(p, rc.Left, rc.Bottom - 1 - half, rc.Right - 1, rc.Bottom - 1 - half)
                    If b.Style <> BorderStyleEnum.Flat Then g.DrawLine(pl, rc.Left, rc.Top, rc.Right - 1, rc.Top)
                End If
                If dir <> BorderDirEnum.Horizontal Then
                    g.DrawLine(p, rc.Right - 1 - half, rc.Top, rc.Right - 1 - half, rc.Bottom - 1)
                    If b.Style <> BorderStyleEnum.Flat Then g.DrawLine(pl, rc.Left, rc.Top, rc.Left, rc.Bottom - 1)
                End If
            End Using
        End Sub
#End Region

#Region "Mouse, keyboard and editing"
        Private Function ColEdgeAt(ByVal pt As Point) As Integer
            If (AllowResizing And AllowResizingEnum.Columns) = 0 OrElse pt.Y >= _rowTop(_rows.FixedCount) Then Return -1
            For c As Integer = 0 To _cols.Count - 1
                If _colLeft(c + 1) = _colLeft(c) Then Continue For
                Dim rc As Rectangle = CellRect(0, c)
                If Math.Abs(pt.X - rc.Right) <= 3 Then Return c
            Next
            Return -1
        End Function

        Private Function RowEdgeAt(ByVal pt As Point) As Integer
            If (AllowResizing And AllowResizingEnum.Rows) = 0 OrElse pt.X >= _colLeft(_cols.FixedCount) Then Return -1
            Dim r As Integer = HitRow(pt.Y - 3)
            If r >= 0 AndAlso Math.Abs(pt.Y - CellRect(r, 0).Bottom) <= 3 Then Return r
            Return -1
        End Function

        Private Function CheckRect(ByVal r As Integer, ByVal c As Integer) As Rectangle
            Dim rc As Rectangle = CellRect(r, c)
            Return New Rectangle(rc.X + 2, rc.Y + 1 + (rc.Height - 2 - CheckSize) \ 2, CheckSize, CheckSize)
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            FinishEditing(True)
            If Not Focused Then Focus()
            EnsureLayout()
            _mouseRow = HitRow(e.Y)
            _mouseCol = HitCol(e.X)
            If e.Button = MouseButtons.Left Then
                _resizeCol = ColEdgeAt(e.Location)
                _resizeRow = If(_resizeCol < 0, RowEdgeAt(e.Location), -1)
                If _resizeCol >= 0 Then
                    _resizeStart = e.X
                    _resizeOrig = CellWidth(_resizeCol)
                ElseIf _resizeRow >= 0 Then
                    _resizeStart = e.Y
                    _resizeOrig = _rowTop(_resizeRow + 1) - _rowTop(_resizeRow)
                ElseIf _mouseRow >= 0 AndAlso _mouseRow < _rows.FixedCount AndAlso _mouseCol >= _cols.FixedCount Then
                    _downCol = _mouseCol
                    _downPt = e.Location
                ElseIf _mouseRow >= _rows.FixedCount AndAlso _mouseCol >= _cols.FixedCount Then
                    _row = _mouseRow
                    _col = _mouseCol
                    Invalidate()
                    If AllowEditing AndAlso GetCellCheck(_row, _col) <> CheckEnum.None AndAlso CheckRect(_row, _col).Contains(e.Location) Then
                        Dim ev As New RowColEventArgs(_row, _col)
                        RaiseEvent BeforeEdit(Me, ev)
                        If Not ev.Cancel Then SetCellCheck(_row, _col, If(GetCellCheck(_row, _col) = CheckEnum.Checked, CheckEnum.Unchecked, CheckEnum.Checked))
                    End If
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            EnsureLayout()
            _mouseRow = HitRow(e.Y)
            _mouseCol = HitCol(e.X)
            If _resizeCol >= 0 Then
                _cols(_resizeCol).Width = Math.Max(1, _resizeOrig + e.X - _resizeStart)
            ElseIf _resizeRow >= 0 Then
                _rows(_resizeRow).Height = Math.Max(1, _resizeOrig + e.Y - _resizeStart)
            ElseIf _downCol >= 0 Then
                If Math.Abs(e.X - _downPt.X) > 4 AndAlso (AllowDragging = AllowDraggingEnum.Columns OrElse AllowDragging = AllowDraggingEnum.Both) Then
                    _dragging = True
                    Cursor = Cursors.Hand
                End If
            ElseIf e.Button = MouseButtons.None Then
                Cursor = If(ColEdgeAt(e.Location) >= 0, Cursors.VSplit, If(RowEdgeAt(e.Location) >= 0, Cursors.HSplit, Cursors.Default))
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            If _downCol >= 0 Then
                Dim target As Integer = HitCol(e.X)
                If _dragging Then
                    If target >= _cols.FixedCount AndAlso target <> _downCol Then _cols.Move(_downCol, target)
                ElseIf target = _downCol AndAlso AllowSorting <> AllowSortingEnum.None Then
                    _sortDesc = _sortCol = _downCol AndAlso Not _sortDesc
                    _sortCol = _downCol
                    Sort(If(_sortDesc, SortFlags.Descending, SortFlags.Ascending), _downCol)
                End If
            End If
            _downCol = -1
            _dragging = False
            _resizeCol = -1
            _resizeRow = -1
            Cursor = Cursors.Default
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            _mouseRow = -1
            _mouseCol = -1
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            If _mouseRow = _row AndAlso _mouseCol = _col AndAlso _row >= 0 AndAlso GetCellCheck(_row, _col) = CheckEnum.None Then StartEditing(_row, _col)
            MyBase.OnDoubleClick(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            SetScroll(_sx, _sy - Math.Sign(e.Delta) * 3 * _rows.DefaultSize)
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>Arrow and page keys move the cursor over visible cells; F2 or Enter edits.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Dim fr As Integer = _rows.FixedCount, fc As Integer = _cols.FixedCount
            If e.Handled OrElse _rows.Count <= fr OrElse _cols.Count <= fc Then Return
            Dim r As Integer = Math.Max(_row, fr), c As Integer = Math.Max(_col, fc)
            Dim page As Integer = Math.Max(1, _viewH \ Math.Max(1, _rows.DefaultSize) - 1)
            Select Case e.KeyCode
                Case Keys.Up : r = NextVisible(_rows, r, -1, fr)
                Case Keys.Down : r = NextVisible(_rows, r, 1, fr)
                Case Keys.PageUp : r = NextVisible(_rows, r, -page, fr)
                Case Keys.PageDown : r = NextVisible(_rows, r, page, fr)
                Case Keys.Left : c = NextVisible(_cols, c, -1, fc)
                Case Keys.Right : c = NextVisible(_cols, c, 1, fc)
                Case Keys.Home : r = NextVisible(_rows, fr - 1, 1, fr)
                Case Keys.End : r = NextVisible(_rows, _rows.Count, -1, fr)
                Case Keys.F2, Keys.Enter
                    If _row >= fr AndAlso _col >= fc Then StartEditing(_row, _col)
                    Return
                Case Else : Return
            End Select
            _row = r
            _col = c
            ShowCell(r, c)
            e.Handled = True
        End Sub

        Private Shared Function NextVisible(Of T As RowCol)(ByVal items As RowColCollection(Of T), ByVal start As Integer, ByVal steps As Integer, ByVal first As Integer) As Integer
            Dim i As Integer = start, found As Integer = Math.Max(first, Math.Min(start, items.Count - 1))
            For n As Integer = 1 To Math.Abs(steps)
                Do
                    i += Math.Sign(steps)
                Loop While i >= first AndAlso i < items.Count AndAlso Not items(i).Visible
                If i < first OrElse i >= items.Count Then Exit For
                found = i
            Next
            Return found
        End Function

        ''' <summary>Opens a text box over the cell unless BeforeEdit cancels; Enter or leaving
        ''' the box stores the text, Escape drops it.</summary>
        Private Sub StartEditing(ByVal r As Integer, ByVal c As Integer)
            If Not AllowEditing OrElse r < _rows.FixedCount OrElse c < _cols.FixedCount Then Return
            Dim ev As New RowColEventArgs(r, c)
            RaiseEvent BeforeEdit(Me, ev)
            If ev.Cancel Then Return
            ShowCell(r, c)
            _editRow = r
            _editCol = c
            ' Every cell is edited in a plain multiline TextBox whatever its data type, and the
            ' text is stored back as a String without conversion. C1FlexGrid chooses its editor
            ' from the column's settings, such as a combo list or data type.
            Dim ed As New TextBox
            ed.Multiline = True
            ed.BorderStyle = BorderStyle.None
            ed.Font = EffectiveStyle(r, c, False).Font
            ed.Text = GetDataDisplay(r, c)
            Dim rc As Rectangle = CellRect(r, c)
            ed.Bounds = New Rectangle(rc.X + 2, rc.Y + 1, rc.Width - 4, rc.Height - 2)
            AddHandler ed.KeyDown, Sub(s As Object, k As KeyEventArgs)
                                       If k.KeyCode = Keys.Escape Then
                                           FinishEditing(False)
                                           k.SuppressKeyPress = True
                                       ElseIf k.KeyCode = Keys.Enter AndAlso Not k.Shift Then
                                           FinishEditing(True)
                                           k.SuppressKeyPress = True
                                       End If
                                   End Sub
            AddHandler ed.Leave, Sub() FinishEditing(True)
            _editor = ed
            Controls.Add(ed)
            ed.Focus()
            ed.SelectAll()
        End Sub

        Private Sub FinishEditing(ByVal commit As Boolean)
            Dim ed As TextBox = _editor
            If ed Is Nothing Then Return
            _editor = Nothing
            If commit AndAlso _editRow < _rows.Count AndAlso _editCol < _cols.Count Then Me(_editRow, _editCol) = ed.Text
            Controls.Remove(ed)
            ed.Dispose()
            If Not Focused AndAlso CanFocus Then Focus()
        End Sub
#End Region

    End Class
End Namespace
