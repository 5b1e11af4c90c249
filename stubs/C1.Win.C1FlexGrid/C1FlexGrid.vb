' Stand-in for ComponentOne's C1FlexGrid (assembly C1.Win.C1FlexGrid), which no package registry
' here serves. Not the real library: only the members StockWatch calls, worked out from its callers
' (frmMain, frmEditAlerts, CPortfolioView, CViewAlerts). An owner-drawn grid: cells, styles, a
' row tree, selection with its events, and editing in a text box or drop-down list over the cell.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid.Util.BaseControls
Public Enum BorderStyleEnum
    Fixed3D
    None
End Enum
End Namespace

Namespace C1.Win.C1FlexGrid

#Region "Enums"
Public Enum CellStyleEnum
    Normal
    Fixed
    Frozen
    EmptyArea
    Highlight
    Search
End Enum
Public Enum TextAlignEnum
    LeftCenter
    CenterCenter
End Enum
Public Enum BorderDirEnum
    Both
    Horizontal
    Vertical
End Enum
Public Enum BorderStyleEnum
    Flat
    None
End Enum
Public Enum HighLightEnum
    Always
    Never
End Enum
Public Enum FocusRectEnum
    None
End Enum
Public Enum AllowSortingEnum
    None
End Enum
Public Enum AllowDraggingEnum
    None
End Enum
Public Enum SelectionModeEnum
    Cell
    Row
End Enum
Public Enum AutoSizeFlags
    None
End Enum
Public Enum TreeStyleFlags
    None
    Symbols
End Enum
#End Region

#Region "Event arguments"
Public Class CellRange
    Friend Sub New(ByVal row As Integer)
        BottomRow = row
    End Sub
    Public ReadOnly Property BottomRow As Integer
End Class

''' <summary>The selection about to be taken (BeforeRowColChange) or just taken.</summary>
Public Class RangeEventArgs
    Inherits EventArgs
    Friend Sub New(ByVal row As Integer)
        NewRange = New CellRange(row)
    End Sub
    Public ReadOnly Property NewRange As CellRange
End Class

Public Class RowColEventArgs
    Inherits EventArgs
    Public Sub New(ByVal row As Integer, ByVal col As Integer)
        Me.Row = row
        Me.Col = col
    End Sub
    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Col As Integer
End Class
#End Region

#Region "Styles"
''' <summary>
''' A named cell style. A value left unset (Nothing) is read from the base style, Normal unless
''' another was given, at painting time.
''' </summary>
Public Class CellStyle
    Friend m_base As CellStyle
    Friend Sub New(ByVal base As CellStyle)
        m_base = base
    End Sub
    Public Property BackColor As Color?
    Public Property ForeColor As Color?
    Public Property Font As Font
    Public Property TextAlign As TextAlignEnum?
    Public Property WordWrap As Boolean?
    ''' <summary>The line at a cell's bottom (Horizontal), right (Vertical) or both.</summary>
    Public ReadOnly Property Border As New CellBorder
    Public ReadOnly Property Margins As New CellMargins

    ''' <summary>The first value set along the chain of base styles, else def.</summary>
    Friend Function Value(Of T As Structure)(ByVal pick As Func(Of CellStyle, T?), ByVal def As T) As T
        Dim style As CellStyle = Me
        While Not style Is Nothing
            If pick(style).HasValue Then Return pick(style).Value
            style = style.m_base
        End While
        Return def
    End Function
    Friend Function EffectiveFont() As Font
        Dim style As CellStyle = Me
        While style.Font Is Nothing AndAlso Not style.m_base Is Nothing
            style = style.m_base
        End While
        Return If(style.Font, Control.DefaultFont)
    End Function
End Class

Public Class CellBorder
    Public Property Color As Color?
    Public Property Direction As BorderDirEnum?
    Public Property Style As BorderStyleEnum?
End Class

Public Class CellMargins
    Public Property Top As Integer?
    Public Property Bottom As Integer?
End Class

''' <summary>The grid's styles by name; the built-in ones are named after CellStyleEnum.</summary>
Public Class CellStyleCollection
    Private m_styles As New Hashtable(StringComparer.OrdinalIgnoreCase)

    Friend Sub New()
        Normal = New CellStyle(Nothing)
        m_styles("Normal") = Normal
        Fixed = Add("Fixed")
        Fixed.BackColor = SystemColors.Control
        Frozen = Add("Frozen")
        EmptyArea = Add("EmptyArea")
        EmptyArea.BackColor = SystemColors.AppWorkspace
        Highlight = Add("Highlight")
        Highlight.BackColor = SystemColors.Highlight
        Highlight.ForeColor = SystemColors.HighlightText
        Search = Add("Search")
    End Sub

    Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
        Get
            Return m_styles(name)
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal style As CellStyleEnum) As CellStyle
        Get
            Return m_styles(style.ToString())
        End Get
    End Property

    Public Function Add(ByVal name As String, Optional ByVal base As CellStyle = Nothing) As CellStyle
        m_styles(name) = New CellStyle(If(base, Normal))
        Return m_styles(name)
    End Function

    Public ReadOnly Property Normal As CellStyle
    Public ReadOnly Property Fixed As CellStyle
    Public ReadOnly Property Frozen As CellStyle
    Public ReadOnly Property EmptyArea As CellStyle
    Public ReadOnly Property Highlight As CellStyle
    Public ReadOnly Property Search As CellStyle
End Class
#End Region

#Region "Rows and columns"
''' <summary>A collapsed node hides the rows under it (the following rows of higher level).</summary>
Public Class Node
    Public Property Level As Integer
    Public Property Collapsed As Boolean
End Class

Public Class Row
    Friend m_data As New Hashtable
    Friend m_cellStyles As New Hashtable
    ''' <summary>Height set by AutoSizeRows; -1 for the default.</summary>
    Friend m_height As Integer = -1
    ''' <summary>Nothing unless the row is a node.</summary>
    Public ReadOnly Property Node As Node
    Public Property Style As CellStyle
    Public Property IsNode() As Boolean
        Get
            Return Not _Node Is Nothing
        End Get
        Set(ByVal Value As Boolean)
            _Node = If(Value, If(_Node, New Node), Nothing)
        End Set
    End Property
End Class

Public Class Column
    ''' <summary>An edited value is converted to this type before it is stored.</summary>
    Public Property DataType As Type
    ''' <summary>Choices separated by "|"; a column with a list edits in a drop-down list.</summary>
    Public Property ComboList As String
    ''' <summary>Width in pixels; -1 for the default.</summary>
    Public Property Width As Integer = -1
End Class

''' <summary>Rows or columns: items added at the end are empty, items cut from the end are lost.</summary>
Public Class GridItems(Of T As New)
    Private m_grid As C1FlexGrid
    Friend m_list As New List(Of T)
    Private m_fixed As Integer
    Friend Sub New(ByVal grid As C1FlexGrid)
        m_grid = grid
    End Sub
    Public Property Count() As Integer
        Get
            Return m_list.Count
        End Get
        Set(ByVal Value As Integer)
            While m_list.Count < Value
                m_list.Add(New T)
            End While
            If m_list.Count > Value Then m_list.RemoveRange(Value, m_list.Count - Value)
            m_grid.CountChanged()
        End Set
    End Property
    ''' <summary>The first Fixed items are headers, painted in the Fixed style and never scrolled.</summary>
    Public Property Fixed() As Integer
        Get
            Return m_fixed
        End Get
        Set(ByVal Value As Integer)
            m_fixed = Value
            m_grid.RefreshGrid()
        End Set
    End Property
    Default Public ReadOnly Property Item(ByVal index As Integer) As T
        Get
            Return m_list(index)
        End Get
    End Property
End Class

Public Class RowCollection
    Inherits GridItems(Of Row)
    Friend Sub New(ByVal grid As C1FlexGrid)
        MyBase.New(grid)
    End Sub
    Public Function Add() As Row
        Count += 1
        Return m_list(Count - 1)
    End Function
    ''' <summary>Height of a row not sized by AutoSizeRows; -1 follows the Normal font.</summary>
    Public Property DefaultSize As Integer = -1
    Public Property MinSize As Integer
    Public Property MaxSize As Integer
End Class

Public Class GridTree
    Public Property Indent As Integer = 16
    ''' <summary>The column that shows the tree; -1 for none.</summary>
    Public Property Column As Integer = -1
    Public Property Style As TreeStyleFlags
End Class
#End Region

''' <summary>
''' The grid control. Painting is held off while Redraw is False; a change made then shows when
''' Redraw is set back to True.
''' </summary>
Public Class C1FlexGrid
    Inherits Control

#Region "Members"
    Private Const DefaultColWidth As Integer = 64
    Private m_row As Integer = -1
    Private m_col As Integer = -1
    Private m_redraw As Boolean = True
    Private WithEvents m_vScroll As New VScrollBar
    Private WithEvents m_hScroll As New HScrollBar
    Private m_needV, m_needH As Boolean
    Private m_clicked As Boolean
    Private WithEvents m_textBox As New TextBox
    Private WithEvents m_comboBox As New ComboBox
    Private m_editor As Control
    Private m_editRow, m_editCol As Integer
#End Region

#Region "Events"
    Public Event BeforeRowColChange(ByVal sender As Object, ByVal e As RangeEventArgs)
    Public Event RowColChange(ByVal sender As Object, ByVal e As EventArgs)
    Public Event AfterRowColChange(ByVal sender As Object, ByVal e As RangeEventArgs)
    Public Event AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
    Public Event ComboCloseUp(ByVal sender As Object, ByVal e As RowColEventArgs)
#End Region

    Public Sub New()
        Rows = New RowCollection(Me)
        Cols = New GridItems(Of Column)(Me)
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or _
            ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        m_comboBox.DropDownStyle = ComboBoxStyle.DropDownList
        For Each child As Control In New Control() {m_vScroll, m_hScroll, m_textBox, m_comboBox}
            child.Visible = False
            Controls.Add(child)
        Next
    End Sub

#Region "Properties"
    Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            Return Rows(row).m_data(col)
        End Get
        Set(ByVal Value As Object)
            Rows(row).m_data(col) = Value
            RefreshGrid()
        End Set
    End Property
    Public ReadOnly Property Rows As RowCollection
    Public ReadOnly Property Cols As GridItems(Of Column)
    Public ReadOnly Property Styles As New CellStyleCollection
    Public ReadOnly Property Tree As New GridTree
    Public Property Redraw() As Boolean
        Get
            Return m_redraw
        End Get
        Set(ByVal Value As Boolean)
            m_redraw = Value
            RefreshGrid()
        End Set
    End Property
    ''' <summary>The selected row, -1 for none; every change raises the row/col events.</summary>
    Public Property Row() As Integer
        Get
            Return m_row
        End Get
        Set(ByVal Value As Integer)
            SelectCell(Value, m_col)
        End Set
    End Property
    Public Property Col() As Integer
        Get
            Return m_col
        End Get
        Set(ByVal Value As Integer)
            SelectCell(m_row, Value)
        End Set
    End Property
    Public Property AllowEditing As Boolean = True
    Public Property HighLight As HighLightEnum
    Public Property SelectionMode As SelectionModeEnum
    ''' <summary>The last column is widened to the grid's right edge.</summary>
    Public Property ExtendLastCol As Boolean
    Public Property BorderStyle As Util.BaseControls.BorderStyleEnum
    Public Property FocusRect As FocusRectEnum
    Public Property AllowSorting As AllowSortingEnum
    Public Property AllowDragging As AllowDraggingEnum
    Public Property ScrollBars As System.Windows.Forms.ScrollBars = System.Windows.Forms.ScrollBars.Both
    Public Property SupportInfo As String
#End Region

#Region "Cells"
    Public Sub SetCellStyle(ByVal row As Integer, ByVal col As Integer, ByVal style As CellStyle)
        Rows(row).m_cellStyles(col) = style
        RefreshGrid()
    End Sub

    ''' <summary>Fixed cells take the Fixed style, others their own, their row's or Normal.</summary>
    Private Function CellStyleAt(ByVal row As Integer, ByVal col As Integer) As CellStyle
        If row < Rows.Fixed OrElse col < Cols.Fixed Then Return Styles.Fixed
        Return If(Rows(row).m_cellStyles(col), If(Rows(row).Style, Styles.Normal))
    End Function

    Private Function CellText(ByVal row As Integer, ByVal col As Integer) As String
        Return Convert.ToString(Rows(row).m_data(col))
    End Function

    ''' <summary>Pixels the tree column's text is moved right by the row's level.</summary>
    Private Function TreeIndent(ByVal row As Integer, ByVal col As Integer) As Integer
        If col <> Tree.Column OrElse Not Rows(row).IsNode Then Return 0
        Return Rows(row).Node.Level * Tree.Indent
    End Function

    ''' <summary>Sets each column's width to its widest text.</summary>
    Public Sub AutoSizeCols()
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            For c As Integer = 0 To Cols.Count - 1
                Dim w As Integer = 8
                For r As Integer = 0 To Rows.Count - 1
                    Dim size As SizeF = g.MeasureString(CellText(r, c), CellStyleAt(r, c).EffectiveFont)
                    w = Math.Max(w, CInt(Math.Ceiling(size.Width)) + 6 + TreeIndent(r, c))
                Next
                Cols(c).Width = w
            Next
        End Using
        RefreshGrid()
    End Sub

    ''' <summary>Sets each row's height to its tallest text (wrapped where the style wraps) plus extraSpace.</summary>
    Public Sub AutoSizeRows(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal extraSpace As Integer, ByVal flags As AutoSizeFlags)
        Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
            For r As Integer = Math.Max(row1, 0) To Math.Min(row2, Rows.Count - 1)
                Dim h As Integer = 0
                For c As Integer = Math.Max(col1, 0) To Math.Min(col2, Cols.Count - 1)
                    Dim style As CellStyle = CellStyleAt(r, c)
                    Dim width As Integer = Integer.MaxValue
                    If style.Value(Function(s) s.WordWrap, False) Then width = Math.Max(ColWidth(c, True) - TreeIndent(r, c) - 4, 1)
                    Dim size As SizeF = g.MeasureString(CellText(r, c), style.EffectiveFont, width)
                    h = Math.Max(h, CInt(Math.Ceiling(size.Height)) + extraSpace + _
                        style.Value(Function(s) s.Margins.Top, 1) + style.Value(Function(s) s.Margins.Bottom, 1))
                Next
                If Rows.MinSize > 0 Then h = Math.Max(h, Rows.MinSize)
                If Rows.MaxSize > 0 Then h = Math.Min(h, Rows.MaxSize)
                Rows(r).m_height = h
            Next
        End Using
        RefreshGrid()
    End Sub
#End Region

#Region "Layout"
    Private Function RowHeight(ByVal row As Integer) As Integer
        If Rows(row).m_height >= 0 Then Return Rows(row).m_height
        If Rows.DefaultSize > 0 Then Return Rows.DefaultSize
        Return Styles.Normal.EffectiveFont.Height + 4
    End Function

    Private Function FixedRowsHeight() As Integer
        Dim h As Integer = 0
        For r As Integer = 0 To Math.Min(Rows.Fixed, Rows.Count) - 1
            h += RowHeight(r)
        Next
        Return h
    End Function

    ''' <summary>A column's width; with extend, the last column reaches the right edge.</summary>
    Private Function ColWidth(ByVal col As Integer, ByVal extend As Boolean) As Integer
        Dim w As Integer = If(Cols(col).Width < 0, DefaultColWidth, Cols(col).Width)
        If extend AndAlso ExtendLastCol AndAlso col = Cols.Count - 1 Then
            Dim right As Integer = DataArea.Width
            For c As Integer = 0 To col - 1
                right -= ColWidth(c, False)
            Next
            w = Math.Max(w, right)
        End If
        Return w
    End Function

    ''' <summary>The client area less the scroll bars.</summary>
    Private Function DataArea() As Rectangle
        Return New Rectangle(0, 0, Math.Max(ClientSize.Width - If(m_needV, m_vScroll.Width, 0), 0), _
            Math.Max(ClientSize.Height - If(m_needH, m_hScroll.Height, 0), 0))
    End Function

    ''' <summary>Non-fixed rows not hidden under a collapsed node, in order.</summary>
    Private Function ScrollRows() As List(Of Integer)
        Dim list As New List(Of Integer)
        Dim hideLevel As Integer = -1
        For r As Integer = Rows.Fixed To Rows.Count - 1
            Dim node As Node = Rows(r).Node
            If hideLevel >= 0 AndAlso (node Is Nothing OrElse node.Level > hideLevel) Then Continue For
            hideLevel = If(Not node Is Nothing AndAlso node.Collapsed, node.Level, -1)
            list.Add(r)
        Next
        Return list
    End Function

    ''' <summary>Rows on screen as {row, top, height}: the scrolled rows first, then the fixed ones.</summary>
    Private Function RowLayout() As List(Of Integer())
        Dim list As New List(Of Integer())
        Dim scrolled As List(Of Integer) = ScrollRows()
        Dim y As Integer = FixedRowsHeight()
        For i As Integer = m_vScroll.Value To scrolled.Count - 1
            If y >= DataArea.Bottom Then Exit For
            list.Add(New Integer() {scrolled(i), y, RowHeight(scrolled(i))})
            y += RowHeight(scrolled(i))
        Next
        y = 0
        For r As Integer = 0 To Math.Min(Rows.Fixed, Rows.Count) - 1
            list.Add(New Integer() {r, y, RowHeight(r)})
            y += RowHeight(r)
        Next
        Return list
    End Function

    ''' <summary>Columns on screen as {col, left, width}: the scrolled columns first, then the fixed ones.</summary>
    Private Function ColLayout() As List(Of Integer())
        Dim list As New List(Of Integer())
        Dim fixedList As New List(Of Integer())
        Dim x As Integer = 0
        For c As Integer = 0 To Cols.Count - 1
            If c = Cols.Fixed Then x -= m_hScroll.Value
            If c < Cols.Fixed Then fixedList.Add(New Integer() {c, x, ColWidth(c, True)}) Else list.Add(New Integer() {c, x, ColWidth(c, True)})
            x += ColWidth(c, True)
        Next
        list.AddRange(fixedList)
        Return list
    End Function

    ''' <summary>The cell's rectangle on screen; Empty when it is not shown.</summary>
    Private Function CellRect(ByVal row As Integer, ByVal col As Integer) As Rectangle
        For Each r As Integer() In RowLayout()
            For Each c As Integer() In ColLayout()
                If r(0) = row AndAlso c(0) = col Then Return New Rectangle(c(1), r(1), c(2), r(2))
            Next
        Next
        Return Rectangle.Empty
    End Function

    ''' <summary>The cell under a point; fixed cells are found before the cells scrolled under them.</summary>
    Private Function HitTest(ByVal pt As Point, ByRef row As Integer, ByRef col As Integer) As Boolean
        row = -1
        If Not DataArea.Contains(pt) Then Return False
        For Each r As Integer() In RowLayout()
            For Each c As Integer() In ColLayout()
                If New Rectangle(c(1), r(1), c(2), r(2)).Contains(pt) Then
                    row = r(0)
                    col = c(0)
                End If
            Next
        Next
        Return row >= 0
    End Function

    ''' <summary>Shows the scroll bars that the rows and columns need, and repaints.</summary>
    Friend Sub RefreshGrid()
        If Not m_redraw Then Return
        Dim scrolled As List(Of Integer) = ScrollRows()
        Dim fixedH As Integer = FixedRowsHeight()
        Dim totalH, fixedW, totalW As Integer
        For Each r As Integer In scrolled
            totalH += RowHeight(r)
        Next
        For c As Integer = 0 To Cols.Count - 1
            If c < Cols.Fixed Then fixedW += ColWidth(c, False) Else totalW += ColWidth(c, False)
        Next
        m_needV = fixedH + totalH > ClientSize.Height
        m_needH = fixedW + totalW > ClientSize.Width - If(m_needV, m_vScroll.Width, 0)
        If m_needH AndAlso Not m_needV Then m_needV = fixedH + totalH > ClientSize.Height - m_hScroll.Height
        Dim area As Rectangle = DataArea()
        ' The vertical bar counts rows; its page is the number of last rows that fit, so that the last
        ' row can be scrolled to the bottom.
        Dim fit As Integer = 0
        Dim y As Integer = area.Height - fixedH
        For i As Integer = scrolled.Count - 1 To 0 Step -1
            y -= RowHeight(scrolled(i))
            If y < 0 Then Exit For
            fit += 1
        Next
        fit = Math.Max(fit, 1)
        m_vScroll.Value = If(m_needV, Math.Min(m_vScroll.Value, Math.Max(scrolled.Count - fit, 0)), 0)
        m_vScroll.Maximum = Math.Max(scrolled.Count - 1, 0)
        m_vScroll.LargeChange = fit
        m_vScroll.Bounds = New Rectangle(area.Right, 0, m_vScroll.Width, area.Height)
        ' The horizontal bar counts pixels of the scrolled columns.
        Dim page As Integer = Math.Max(area.Width - fixedW, 1)
        m_hScroll.Value = If(m_needH, Math.Min(m_hScroll.Value, Math.Max(totalW - page, 0)), 0)
        m_hScroll.Maximum = Math.Max(totalW - 1, 0)
        m_hScroll.LargeChange = page
        m_hScroll.SmallChange = 20
        m_hScroll.Bounds = New Rectangle(0, area.Bottom, area.Width, m_hScroll.Height)
        m_vScroll.Visible = m_needV
        m_hScroll.Visible = m_needH
        Invalidate()
    End Sub

    ''' <summary>Keeps the selection on an existing row and column after a count change.</summary>
    Friend Sub CountChanged()
        Dim row As Integer = m_row
        Dim col As Integer = m_col
        If row >= Rows.Count Then row = If(Rows.Count > Rows.Fixed, Rows.Count - 1, -1)
        If col >= Cols.Count Then col = If(Cols.Count > Cols.Fixed, Cols.Count - 1, -1)
        SelectCell(row, col)
        RefreshGrid()
    End Sub

    ''' <summary>Scrolls the selected row into view.</summary>
    Private Sub EnsureVisible(ByVal row As Integer)
        If Not m_needV OrElse Not m_redraw Then Return
        Dim scrolled As List(Of Integer) = ScrollRows()
        Dim index As Integer = scrolled.IndexOf(row)
        If index < 0 Then Return
        Dim top As Integer = Math.Min(m_vScroll.Value, index)
        Dim y As Integer = FixedRowsHeight()
        For i As Integer = top To index
            y += RowHeight(scrolled(i))
        Next
        While y > DataArea.Height AndAlso top < index
            y -= RowHeight(scrolled(top))
            top += 1
        End While
        m_vScroll.Value = Math.Min(top, m_vScroll.Maximum)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        RefreshGrid()
    End Sub

    Private Sub m_Scroll_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_vScroll.ValueChanged, m_hScroll.ValueChanged
        FinishEditing()
        Invalidate()
    End Sub
#End Region

#Region "Painting"
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If Not m_redraw Then Return
        Using brush As New SolidBrush(Styles.EmptyArea.Value(Function(s) s.BackColor, SystemColors.AppWorkspace))
            e.Graphics.FillRectangle(brush, ClientRectangle)
        End Using
        e.Graphics.SetClip(DataArea)
        Dim colList As List(Of Integer()) = ColLayout()
        For Each r As Integer() In RowLayout()
            For Each c As Integer() In colList
                PaintCell(e.Graphics, r(0), c(0), New Rectangle(c(1), r(1), c(2), r(2)))
            Next
        Next
    End Sub

    Private Sub PaintCell(ByVal g As Graphics, ByVal row As Integer, ByVal col As Integer, ByVal rc As Rectangle)
        Dim style As CellStyle = CellStyleAt(row, col)
        Dim colors As CellStyle = style
        If HighLight = HighLightEnum.Always AndAlso row = m_row AndAlso row >= Rows.Fixed AndAlso col >= Cols.Fixed _
            AndAlso (SelectionMode = SelectionModeEnum.Row OrElse col = m_col) Then colors = Styles.Highlight
        Dim fore As Color = colors.Value(Function(s) s.ForeColor, SystemColors.WindowText)
        Using brush As New SolidBrush(colors.Value(Function(s) s.BackColor, SystemColors.Window))
            g.FillRectangle(brush, rc)
        End Using

        Dim indent As Integer = TreeIndent(row, col)

        Dim top As Integer = style.Value(Function(s) s.Margins.Top, 1)
        Dim textRect As New RectangleF(rc.X + indent + 2, rc.Y + top, rc.Width - indent - 4, rc.Height - top - style.Value(Function(s) s.Margins.Bottom, 1))
        Using format As New StringFormat, brush As New SolidBrush(fore)
            format.LineAlignment = StringAlignment.Center
            If style.Value(Function(s) s.TextAlign, TextAlignEnum.LeftCenter) = TextAlignEnum.CenterCenter Then format.Alignment = StringAlignment.Center
            If Not style.Value(Function(s) s.WordWrap, False) Then format.FormatFlags = StringFormatFlags.NoWrap
            g.DrawString(CellText(row, col), style.EffectiveFont, brush, textRect, format)
        End Using

        If style.Value(Function(s) s.Border.Style, BorderStyleEnum.Flat) = BorderStyleEnum.None Then Return
        Dim direction As BorderDirEnum = style.Value(Function(s) s.Border.Direction, BorderDirEnum.Both)
        Using pen As New Pen(style.Value(Function(s) s.Border.Color, SystemColors.ControlDark))
            If direction <> BorderDirEnum.Vertical Then g.DrawLine(pen, rc.Left, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1)
            If direction <> BorderDirEnum.Horizontal Then g.DrawLine(pen, rc.Right - 1, rc.Top, rc.Right - 1, rc.Bottom - 1)
        End Using
    End Sub
#End Region

#Region "Selection"
    ''' <summary>Moves the selection, raising BeforeRowColChange, RowColChange and AfterRowColChange.</summary>
    Private Sub SelectCell(ByVal row As Integer, ByVal col As Integer)
        If row = m_row AndAlso col = m_col Then Return
        FinishEditing()
        RaiseEvent BeforeRowColChange(Me, New RangeEventArgs(row))
        m_row = row
        m_col = col
        RaiseEvent RowColChange(Me, EventArgs.Empty)
        RaiseEvent AfterRowColChange(Me, New RangeEventArgs(row))
        EnsureVisible(row)
        Invalidate()
    End Sub

    ''' <summary>A press on a scrolled row selects its cell (a fixed column selects the row's first other cell).</summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Dim row, col As Integer
        Focus()
        If HitTest(e.Location, row, col) AndAlso row >= Rows.Fixed Then
            SelectCell(row, Math.Max(col, Math.Min(Cols.Fixed, Cols.Count - 1)))
            m_clicked = True
        End If
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Click is raised first (its handler may collapse a node, so the grid is laid out again);
    ''' then the clicked cell is edited if editing is allowed.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        RefreshGrid()
        If m_clicked AndAlso AllowEditing Then StartEditing()
        m_clicked = False
    End Sub
#End Region

#Region "Editing"
    ''' <summary>Puts a drop-down list (a column with a ComboList) or a text box over the selected cell.</summary>
    Private Sub StartEditing()
        If m_row < Rows.Fixed OrElse m_col < Cols.Fixed OrElse m_row >= Rows.Count OrElse m_col >= Cols.Count Then Return
        Dim rc As Rectangle = CellRect(m_row, m_col)
        If rc.IsEmpty Then Return
        m_editRow = m_row
        m_editCol = m_col
        If Cols(m_col).ComboList <> "" Then
            m_comboBox.Items.Clear()
            m_comboBox.Items.AddRange(Cols(m_col).ComboList.Split("|"c))
            m_comboBox.SelectedIndex = m_comboBox.Items.IndexOf(CellText(m_row, m_col))
            m_editor = m_comboBox
        Else
            m_textBox.Text = CellText(m_row, m_col)
            m_editor = m_textBox
        End If
        m_editor.Font = CellStyleAt(m_row, m_col).EffectiveFont
        m_editor.Bounds = rc
        m_editor.Visible = True
        m_editor.Focus()
        If m_editor Is m_comboBox Then m_comboBox.DroppedDown = True
    End Sub

    ''' <summary>
    ''' Stores the edited value, converted to the column's DataType, and raises AfterEdit. A value
    ''' that does not convert leaves the cell as it was.
    ''' </summary>
    Public Sub FinishEditing()
        If m_editor Is Nothing Then Return
        Dim value As Object = m_editor.Text
        Dim hadFocus As Boolean = m_editor.Focused
        m_editor.Visible = False
        m_editor = Nothing
        ' Focus comes back to the grid unless it has gone to another control.
        If hadFocus Then Focus()
        If m_editRow >= Rows.Count OrElse m_editCol >= Cols.Count Then Return
        Try
            If Not Cols(m_editCol).DataType Is Nothing Then value = Convert.ChangeType(value, Cols(m_editCol).DataType)
        Catch ex As Exception
            Return
        End Try
        Me(m_editRow, m_editCol) = value
        RaiseEvent AfterEdit(Me, New RowColEventArgs(m_editRow, m_editCol))
    End Sub

    ''' <summary>Enter commits the text box, Escape drops the edit.</summary>
    Private Sub m_textBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_textBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            FinishEditing()
        ElseIf e.KeyCode = Keys.Escape Then
            m_editor = Nothing
            m_textBox.Visible = False
            Focus()
        End If
    End Sub

    Private Sub m_editor_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles m_textBox.LostFocus, m_comboBox.LostFocus
        If sender Is m_editor AndAlso Not m_comboBox.DroppedDown Then FinishEditing()
    End Sub

    Private Sub m_comboBox_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles m_comboBox.DropDownClosed
        If Not m_editor Is Nothing Then RaiseEvent ComboCloseUp(Me, New RowColEventArgs(m_editRow, m_editCol))
    End Sub
#End Region
End Class
End Namespace
