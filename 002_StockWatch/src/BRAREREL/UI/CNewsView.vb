' Draws a scrolling list of news items as a custom control and reports which item the user
' clicked. AddNews only appends to m_news; RefreshContent then measures every item, sizes the
' scroll bar and renders the whole list once into the tall bitmap m_itemsbuf. OnPaint copies the
' slice chosen by the scroll bar from m_itemsbuf into the control-sized m_buf and then to the
' screen, so painting never re-renders text. A press maps its position to an item and redraws just
' that item in the selected colours, the release redraws it normally, and OnClick raises
' OnNewsItemClicked with the CNewsItem. The brush, pen and gradient fields are shared working
' state that DrawItems or SelectItem create before calling DrawNewsItem and dispose right after.
Option Strict On
Option Explicit On 

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Imports StockWatch.BRAREREL.UI

Namespace BRAREREL.UI
Public Class CNewsView

    ''' <summary>
    ''' Raised from OnClick with the item under the last accepted press.
    ''' </summary>
    Public Shadows Event OnNewsItemClicked(ByVal NewsItem As CNewsItem)

    Private m_dateFont As Font
    Private m_titleFont As Font
    Private m_descriptionFont As Font

    Private m_borderColor As Color
    Private m_itemBorderColor As Color
    Private m_dateColor As Color
    Private m_dateBackColor As Color
    Private m_titleColor As Color
    Private m_descriptionColor As Color
    Private m_itemBackColor As Color
    Private m_itemSelectedBackColor As Color
    Private m_itemSelectedBorderColor As Color
    Private m_itemSelectedForeColor As Color

    ''' <summary>
    ''' Vertical gap in pixels between consecutive items, used both when stacking them in m_itemsbuf
    ''' and when hit testing.
    ''' </summary>
    Private m_delimiterSpace As Integer
    Private m_titleBackImage As Bitmap
    Private m_titleIcon As Bitmap
    Private m_titleIconTransparentColor As Color
    ''' <summary>
    ''' Colour key for drawing m_titleIcon; the constructor must create it before the
    ''' TitleIconTrasparentColor setter can use it.
    ''' </summary>
    Private m_titleIconAttr As System.Drawing.Imaging.ImageAttributes
    Private m_delimiterImage As Bitmap

    ''' <summary>
    ''' Control-sized back buffer where OnPaint composes the border and visible rows before one copy
    ''' to the screen.
    ''' </summary>
    Private m_buf As Bitmap
    ''' <summary>
    ''' Whole list rendered at full height and width m_sb.Left - 3; Nothing while the list is empty,
    ''' which OnPaint and GetSelectedItem test for.
    ''' </summary>
    Private m_itemsbuf As Bitmap
    ''' <summary>
    ''' Working drawing objects read by DrawNewsItem; they hold values only between their creation
    ''' and disposal inside DrawItems or SelectItem.
    ''' </summary>
    Private m_itemBrush As Brush
    Private m_dateBrush As Brush
    Private m_titleBrush As Brush
    Private m_descriptionBrush As Brush
    Private m_itemBorderPen As Pen
    Private m_itemHeight As Single
    ''' <summary>
    ''' Date band height (measured date text plus 8); CaculateItemsHeights overwrites it per item,
    ''' so drawing uses the value of the last item measured.
    ''' </summary>
    Private m_dateHeight As Single
    Private m_titleHeight As Single
    Private m_descriptionHeight As Single

    ''' <summary>
    ''' Items in insertion order; Collection is 1-based, so array index j maps to m_news(j + 1)
    ''' everywhere.
    ''' </summary>
    Private m_news As New Collection
    ''' <summary>
    ''' Per-item heights indexed from 0; m_itemsHeights holds each full item height without the
    ''' delimiter gap.
    ''' </summary>
    Private m_itemsHeights() As Integer
    Private m_titleHeights() As Integer
    Private m_descriptionHeights() As Integer

    ''' <summary>
    ''' Index of the item under the last press inside the list, or -1; kept through mouse up so
    ''' OnClick can still read it.
    ''' </summary>
    Private m_selectedItem As Integer
    ''' <summary>
    ''' The content row that OnPaint last drew at the top; hit testing adds it to a press.
    ''' </summary>
    Private m_itemsTop As Integer

    Public Property ItemDateFont() As Font
        Get
            Return m_dateFont
        End Get
        Set(ByVal Value As Font)
            m_dateFont = Value
        End Set
    End Property

    Public Property ItemTitleFont() As Font
        Get
            Return m_titleFont
        End Get
        Set(ByVal Value As Font)
            m_titleFont = Value
        End Set
    End Property

    Public Property ItemDescriptionFont() As Font
        Get
            Return m_descriptionFont
        End Get
        Set(ByVal Value As Font)
            m_descriptionFont = Value
        End Set
    End Property

    Public Property TitleIconTrasparentColor() As Color
        Get
            Return m_titleIconTransparentColor
        End Get
        Set(ByVal Value As Color)
            m_titleIconTransparentColor = Value
            ' Passing the same colour as low and high key makes exactly that colour transparent
            ' when the icon is drawn.
            m_titleIconAttr.SetColorKey(Value, Value)
        End Set
    End Property

    Public Property DateBackColor() As Color
        Get
            Return m_dateBackColor
        End Get
        Set(ByVal Value As Color)
            m_dateBackColor = Value
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return m_borderColor
        End Get
        Set(ByVal Value As Color)
            m_borderColor = Value
        End Set
    End Property

    Public Property ItemBorderColor() As Color
        Get
            Return m_itemBorderColor
        End Get
        Set(ByVal Value As Color)
            m_itemBorderColor = Value
        End Set
    End Property

    Public Property ItemDateColor() As Color
        Get
            Return m_dateColor
        End Get
        Set(ByVal Value As Color)
            m_dateColor = Value
        End Set
    End Property

    Public Property ItemTitleColor() As Color
        Get
            Return m_titleColor
        End Get
        Set(ByVal Value As Color)
            m_titleColor = Value
        End Set
    End Property

    Public Property ItemDescriptionColor() As Color
        Get
            Return m_descriptionColor
        End Get
        Set(ByVal Value As Color)
            m_descriptionColor = Value
        End Set
    End Property

    Public Property ItemBackColor() As Color
        Get
            Return m_itemBackColor
        End Get
        Set(ByVal Value As Color)
            m_itemBackColor = Value
        End Set
    End Property

    Public Property ItemSelectedBackColor() As Color
        Get
            Return m_itemSelectedBackColor
        End Get
        Set(ByVal Value As Color)
            m_itemSelectedBackColor = Value
        End Set
    End Property

    Public Property ItemSelectedBorderColor() As Color
        Get
            Return m_itemSelectedBorderColor
        End Get
        Set(ByVal Value As Color)
            m_itemSelectedBorderColor = Value
        End Set
    End Property

    Public Property ItemSelectedForeColor() As Color
        Get
            Return m_itemSelectedForeColor
        End Get
        Set(ByVal Value As Color)
            m_itemSelectedForeColor = Value
        End Set
    End Property

    Public Property TitleIcon() As Bitmap
        Get
            Return m_titleIcon
        End Get
        Set(ByVal Value As Bitmap)
            m_titleIcon = Value
        End Set
    End Property

    Public Property DelimiterSpace() As Integer
        Get
            Return m_delimiterSpace
        End Get
        Set(ByVal Value As Integer)
            m_delimiterSpace = Value
        End Set
    End Property

    ''' <summary>
    ''' Appends only; nothing is measured or drawn until RefreshContent. nDescription must not be
    ''' Nothing, because measuring and drawing read its Length.
    ''' </summary>
    Public Sub AddNews(ByVal nDate As String, ByVal nTitle As String, ByVal nLink As String, ByVal nDescription As String)
        Dim oNewItem As New CNewsItem

        oNewItem.NewsDate = nDate
        oNewItem.Title = nTitle
        oNewItem.Link = nLink
        oNewItem.Description = nDescription

        m_news.Add(oNewItem)
    End Sub

    ''' <summary>
    ''' Empties the list and zeroes the scroll range; m_itemsbuf and the height tables still
    ''' describe the old list until RefreshContent rebuilds them.
    ''' </summary>
    Public Sub ClearNews()
        m_news = New Collection

        m_sb.Minimum = 0
        m_sb.Maximum = 0
        m_sb.Value = 0
    End Sub

    ''' <summary>
    ''' Item colours and fonts set through the properties take effect only when this rebuilds
    ''' m_itemsbuf.
    ''' </summary>
    Public Sub RefreshContent()
        DrawItems()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Replaces m_buf only when missing or when its size differs from the control, so repeated
    ''' paints at one size reuse it.
    ''' </summary>
    Private Sub CreateMemoryBitmap(ByVal g As Graphics)
        If m_buf Is Nothing OrElse m_buf.Width <> Me.Width OrElse m_buf.Height <> Me.Height Then
            If Not m_buf Is Nothing Then m_buf.Dispose()

            m_buf = New Bitmap(Me.Width, Me.Height)
        End If
    End Sub

    ''' <summary>
    ''' Drops the rendered list and disables the scroll bar, since there is nothing left to scroll.
    ''' </summary>
    Private Sub FreeItemsBuf()
        If Not m_itemsbuf Is Nothing Then
            m_itemsbuf.Dispose()
            m_itemsbuf = Nothing

            m_sb.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Fills the three height tables and returns the full list height including one
    ''' m_delimiterSpace after each item; heights 60 and 80 with a gap of 3 give 146. An empty list
    ''' returns 0 and leaves the tables untouched.
    ''' </summary>
    Private Function CaculateItemsHeights() As Integer
        Dim totalHeight As Integer
        Dim gr As Graphics
        Dim oSize As Size
        Dim oSizeF As SizeF

        If m_news.Count > 0 Then
            Dim At As Integer
            Dim j As Integer
            Dim textWidth As Integer
            Dim lastAt As Integer
            Dim oItem As CNewsItem

            lastAt = m_news.Count - 1

            ReDim m_itemsHeights(lastAt)
            ReDim m_titleHeights(lastAt)
            ReDim m_descriptionHeights(lastAt)

            Try
                ' Measuring needs a Graphics of the control; the Finally disposes it even if a
                ' measure fails.
                gr = CreateGraphics

                ' The item image width (m_sb.Left - 3) minus the 4 px padding on each side used by
                ' DrawNewsItem.
                textWidth = m_sb.Left - 3 - 8
                totalHeight = 0
                For j = 0 To lastAt
                    'two ways to draw item, with caching the heights
                    'or draw anyway
                    oItem = CType(m_news(j + 1), CNewsItem)

                    ' Each item starts with 2 px, then the date band, the title block and, only
                    ' with a description, 5 px plus the description block.
                    At = 2
                    'Date
                    m_dateHeight = gr.MeasureString(oItem.NewsDate, m_dateFont).Height + 8
                    At = CInt(At + m_dateHeight)
                    'Title
                    oSizeF = gr.MeasureString(oItem.Title, m_titleFont)
                    oSize = oSizeF.ToSize
                    ' Estimates wrapped height as Ceiling((measured + textWidth / 3) / textWidth) lines.
                    ' With width 300, a 500 px or a 250 px title both give 2 lines, since a line
                    ' is added once the last one passes two thirds full.
                    m_titleHeights(j) = CInt(System.Math.Ceiling((oSize.Width + textWidth / 3) / textWidth) * oSize.Height)
                    At += m_titleHeights(j)
                    'Description
                    If oItem.Description.Length > 0 Then
                        At += 5
                        oSizeF = gr.MeasureString(oItem.Description, m_descriptionFont)
                        oSize = oSizeF.ToSize
                        m_descriptionHeights(j) = CInt(System.Math.Ceiling((oSize.Width + textWidth / 3) / textWidth) * oSize.Height)
                        At += m_descriptionHeights(j)
                    End If

                    oItem = Nothing
                    m_itemsHeights(j) = At

                    totalHeight += At
                    totalHeight += m_delimiterSpace
                Next
            Finally
                gr.Dispose()
                gr = Nothing
            End Try

            Return totalHeight
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Enables scrolling only when the content is taller than the visible area (control height
    ''' minus the 2 px border each side). LargeChange splits the content into one more page than
    ''' whole visible heights fit: content 1000 and visible 300 give 1000 \ (3 + 1) = 250.
    ''' </summary>
    Private Sub ResetScrollBar(ByVal Height As Integer)
        If Height > Me.Height - 4 Then
            With m_sb
                .Enabled = True
                .SmallChange = 4
                .LargeChange = Height \ (Height \ (Me.Height - 4) + 1)
                .Maximum = Height
            End With
        Else
            ' Short content snaps back to the top before scrolling is disabled.
            m_sb.Value = 0
            m_sb.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Order matters: heights must exist before the scroll bar and buffer can be sized, and the
    ''' shared brushes must exist before DrawNewsItem runs. With no items the buffer stays Nothing.
    ''' </summary>
    Private Sub DrawItems()
        Dim oItemImage As Graphics
        Dim totalHeight As Integer

        FreeItemsBuf()

        totalHeight = CaculateItemsHeights()
        If totalHeight > 0 Then
            ResetScrollBar(totalHeight)

            ' This width is the base from which CaculateItemsHeights derives textWidth.
            m_itemsbuf = New Bitmap(m_sb.Left - 3, totalHeight)
            oItemImage = System.Drawing.Graphics.FromImage(m_itemsbuf)
            oItemImage.Clear(Me.BackColor)

            m_itemBrush = New SolidBrush(m_itemBackColor)
            m_itemBorderPen = New Pen(m_itemBorderColor)
            m_dateBrush = New SolidBrush(m_dateColor)
            m_titleBrush = New SolidBrush(m_titleColor)
            m_descriptionBrush = New SolidBrush(m_descriptionColor)
            ' The date band gradient is a 1 px strip stretched across each item; the delimiter
            ' strip is drawn at its own half-item width.
            m_titleBackImage = New CVerticalDoubleGradientBitmap(CInt(m_dateHeight), m_itemBorderColor, m_dateBackColor).GetBitmap
            m_delimiterImage = New CHorizontalGradientBitmap(m_itemsbuf.Width \ 2, m_descriptionColor, m_itemBackColor).GetBitmap

            Dim i As Integer
            totalHeight = 0
            ' Offsets accumulate exactly as in CaculateItemsHeights, so item i lands where
            ' GetSelectedItem and SelectItem expect it.
            For i = 0 To m_news.Count - 1
                DrawNewsItem(i, oItemImage, totalHeight)

                totalHeight += m_itemsHeights(i)
                totalHeight += m_delimiterSpace
            Next

            m_titleBackImage.Dispose()
            m_titleBackImage = Nothing
            m_delimiterImage.Dispose()
            m_delimiterImage = Nothing
            m_descriptionBrush.Dispose()
            m_descriptionBrush = Nothing
            m_titleBrush.Dispose()
            m_titleBrush = Nothing
            m_dateBrush.Dispose()
            m_dateBrush = Nothing
            m_itemBorderPen.Dispose()
            m_itemBorderPen = Nothing
            m_itemBrush.Dispose()
            m_itemBrush = Nothing

            oItemImage.Dispose()
            oItemImage = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Draws item index item with its top at Y in g, using whichever brushes and gradients are
    ''' current, so DrawItems and SelectItem paint the same layout in different colours. Text is
    ''' inset 4 px; the date sits 4 px below the top, the title follows the date text after another
    ''' 4 px, and a description adds 2 px, a 1 px delimiter, then its text.
    ''' </summary>
    Private Sub DrawNewsItem(ByVal item As Integer, ByVal g As Graphics, ByVal Y As Integer)
        Dim oItem As CNewsItem
        Dim oItemRectF As RectangleF
        Dim oSizeF As SizeF

        oItem = CType(m_news(item + 1), CNewsItem)

        oItemRectF = New RectangleF(0, Y, m_itemsbuf.Width, m_itemsHeights(item))
        With oItemRectF
            ' DrawRectangle covers one pixel more than the given width and height, so subtracting
            ' 1 keeps the outline inside the item.
            g.FillRectangle(m_itemBrush, CInt(.X), CInt(.Y), CInt(.Width - 1), CInt(.Height - 1))
            g.DrawRectangle(m_itemBorderPen, CInt(.X), CInt(.Y), CInt(.Width - 1), CInt(.Height - 1))

            g.DrawImage(m_titleBackImage, New Rectangle(CInt(.X + 1), CInt(.Y + 1), CInt(.Width - 2), CInt(m_dateHeight)))

            .X += 4
            .Width -= 8

            If Not m_titleIcon Is Nothing Then
                ' Centres the icon in the date band: a band of 22 and an icon of 16 put it 3 px
                ' below the item top.
                g.DrawImage(m_titleIcon, New Rectangle(CInt(.X), CInt(.Y + CLng(m_dateHeight - m_titleIcon.Height) \ 2), m_titleIcon.Width, m_titleIcon.Height), 0, 0, m_titleIcon.Width, m_titleIcon.Height, GraphicsUnit.Pixel, m_titleIconAttr)
                ' Moves the date text past the icon plus a 2 px gap.
                .X += m_titleIcon.Width + 2
            End If

            'draw date
            oSizeF = g.MeasureString(oItem.NewsDate, m_dateFont)
            .Height = oSizeF.Height
            .Y += 4
            g.DrawString(oItem.NewsDate, m_dateFont, m_dateBrush, oItemRectF)
            'after draw date
            .X = 4
            .Y += .Height + 4
            ' The wrapped-line estimate gives long titles a taller box than a single-line
            ' measurement would.
            .Height = m_titleHeights(item)
            g.DrawString(oItem.Title, m_titleFont, m_titleBrush, oItemRectF)
            If oItem.Description.Length > 0 Then
                .Y += .Height + 2
                .Height = 1
                g.DrawImage(m_delimiterImage, New Rectangle(CInt(.X), CInt(.Y), m_delimiterImage.Width, m_delimiterImage.Height), New Rectangle(0, 0, m_delimiterImage.Width, m_delimiterImage.Height), GraphicsUnit.Pixel)
                .Y += .Height
                .Height = m_descriptionHeights(item)
                g.DrawString(oItem.Description, m_descriptionFont, m_descriptionBrush, oItemRectF)
            End If
        End With

        oItemRectF = New RectangleF
        oItem = Nothing
    End Sub

    ''' <summary>
    ''' The scroll bar is created first, since ClearNews, OnResize and measuring all use m_sb;
    ''' fonts, colours and icon attributes get their defaults here.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        m_sb = New VScrollBar
        m_sb.Location = New Point(Me.Width - 14, 1)
        m_sb.Size = New Size(14, Me.Height - 2)
        Me.Controls.Add(m_sb)

        m_dateFont = New Font("Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        m_titleFont = New Font("Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        m_descriptionFont = New Font("Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)

        m_borderColor = Color.FromArgb(100, 135, 220)
        m_itemBorderColor = Color.FromArgb(140, 170, 230)
        m_dateColor = Color.White
        m_dateBackColor = Color.FromArgb(100, 135, 220)
        m_titleColor = Color.FromArgb(9, 66, 139)
        m_descriptionColor = Color.FromArgb(57, 56, 50)
        m_itemBackColor = Color.FromArgb(240, 240, 240)
        m_itemSelectedBackColor = Color.FromArgb(255, 192, 91)
        m_itemSelectedBorderColor = Color.FromArgb(9, 66, 139)
        m_itemSelectedForeColor = Color.FromArgb(55, 55, 56)

        m_delimiterSpace = 3
        m_titleIconAttr = New System.Drawing.Imaging.ImageAttributes
    End Sub

    ''' <summary>
    ''' Repaints only m_selectedItem inside m_itemsbuf, in selected colours when bSelected is True
    ''' and normal ones otherwise, then queues a repaint. It is called only when m_selectedItem &gt;
    ''' -1, which GetSelectedItem returns only while m_itemsbuf exists.
    ''' </summary>
    Private Sub SelectItem(ByVal bSelected As Boolean)
        If bSelected Then
            m_itemBrush = New SolidBrush(m_itemSelectedBackColor)
            m_itemBorderPen = New Pen(m_itemSelectedBorderColor)
            m_dateBrush = New SolidBrush(m_dateColor)
            m_titleBrush = New SolidBrush(m_itemSelectedForeColor)
            m_descriptionBrush = New SolidBrush(m_itemSelectedForeColor)
            m_titleBackImage = New CVerticalDoubleGradientBitmap(CInt(m_dateHeight), m_itemSelectedBorderColor, m_dateBackColor).GetBitmap
        Else
            m_itemBrush = New SolidBrush(m_itemBackColor)
            m_itemBorderPen = New Pen(m_itemBorderColor)
            m_dateBrush = New SolidBrush(m_dateColor)
            m_titleBrush = New SolidBrush(m_titleColor)
            m_descriptionBrush = New SolidBrush(m_descriptionColor)
            m_titleBackImage = New CVerticalDoubleGradientBitmap(CInt(m_dateHeight), m_itemBorderColor, m_dateBackColor).GetBitmap
        End If
        m_delimiterImage = New CHorizontalGradientBitmap(m_itemsbuf.Width \ 2, m_descriptionColor, m_itemBackColor).GetBitmap

        Dim gr As Graphics
        gr = System.Drawing.Graphics.FromImage(m_itemsbuf)

        Dim itemStart As Integer
        itemStart = 0

        Dim j As Integer

        ' Item top is the sum of earlier heights and gaps: with heights 60 and 80 and gap 3, item
        ' 2 starts at 146.
        For j = 0 To m_selectedItem - 1
            itemStart += m_itemsHeights(j)
            itemStart += m_delimiterSpace
        Next
        DrawNewsItem(m_selectedItem, gr, itemStart)
        gr.Dispose()

        m_titleBackImage.Dispose()
        m_titleBackImage = Nothing
        m_delimiterImage.Dispose()
        m_delimiterImage = Nothing
        m_descriptionBrush.Dispose()
        m_descriptionBrush = Nothing
        m_titleBrush.Dispose()
        m_titleBrush = Nothing
        m_dateBrush.Dispose()
        m_dateBrush = Nothing
        m_itemBorderPen.Dispose()
        m_itemBorderPen = Nothing
        m_itemBrush.Dispose()
        m_itemBrush = Nothing

        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Works entirely in m_buf and copies once to the screen, so border, background and items
    ''' appear together.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim oBufCanvas As Graphics

        CreateMemoryBitmap(e.Graphics)

        oBufCanvas = System.Drawing.Graphics.FromImage(m_buf)
        oBufCanvas.Clear(Me.BackColor)
        Using borderPen As New Pen(m_borderColor)
            oBufCanvas.DrawRectangle(borderPen, 0, 0, Me.Width - 1, Me.Height - 1)
        End Using

        If Not m_itemsbuf Is Nothing Then
            Dim iStart As Integer
            ' Uses the scroll value unless fewer rows than the visible area would remain; then
            ' shows the last rows. Content 1000, visible 300, value 800 gives a start of 700.
            ' Content shorter than the visible area starts at 0.
            iStart = Math.Max(0, CInt(IIf(m_itemsbuf.Height - m_sb.Value > Me.Height - 4, m_sb.Value, m_itemsbuf.Height - Me.Height + 4)))
            m_itemsTop = iStart
            ' Copies Me.Height - 4 rows starting at iStart to (2, 2), inside the border, with a
            ' width that ends left of the scroll bar.
            oBufCanvas.DrawImage(m_itemsbuf, 2, 2, New Rectangle(0, iStart, Me.Width - 5 - m_sb.Width, Me.Height - 4), GraphicsUnit.Pixel)
        End If

        e.Graphics.DrawImage(m_buf, 0, 0)

        oBufCanvas.Dispose()
        oBufCanvas = Nothing
    End Sub

    ''' <summary>
    ''' Left empty so no background is painted first; OnPaint clears and fills the whole area
    ''' itself.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Any scroll repaints, letting OnPaint pick the new slice from m_itemsbuf.
    ''' </summary>
    Private Sub m_sb_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_sb.ValueChanged
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        ' Only presses inside the 2 px border and left of the scroll bar count. Y becomes a
        ' content coordinate by taking off the border and adding the row painted at the top.
        If e.X > 2 And e.X < m_sb.Left - 2 And e.Y > 2 And e.Y < Me.Height - 2 Then
            m_selectedItem = GetSelectedItem(e.Y - 2 + m_itemsTop)
            If m_selectedItem > -1 Then
                ' Capturing the mouse makes the release arrive here even if the pointer leaves, so
                ' the item gets redrawn unselected.
                Me.Capture = True
                SelectItem(True)
            End If
        Else
            ' A press outside the list clears the selection, so OnClick raises nothing.
            m_selectedItem = -1
        End If
    End Sub

    ''' <summary>
    ''' Maps a content Y to an item index by walking the cumulative heights. With heights 60 and 80
    ''' and gap 3, Y 30 gives 0, Y 61 lands in the gap and gives -1, and Y 100 gives 1; anything
    ''' past the last item, or no buffer, gives -1.
    ''' </summary>
    Private Function GetSelectedItem(ByVal Y As Integer) As Integer
        Dim itemStart As Integer

        If m_itemsbuf Is Nothing Then
            GetSelectedItem = -1
            Exit Function
        End If

        itemStart = 0

        For i As Integer = 0 To m_itemsHeights.GetUpperBound(0)
            itemStart += m_itemsHeights(i)

            If Y < itemStart Then
                GetSelectedItem = i
                Exit Function
            End If

            itemStart += m_delimiterSpace
            If Y < itemStart Then
                GetSelectedItem = -1
                Exit Function
            End If
        Next
        GetSelectedItem = -1

    End Function

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        ' Released on every mouse up, even when no item was pressed.
        Me.Capture = False

        If m_selectedItem > -1 Then
            SelectItem(False)
        End If
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        If m_selectedItem > -1 Then
            ' Passes the CNewsItem object itself, so a handler can read its Link and other fields.
            RaiseEvent OnNewsItemClicked(CType(m_news(m_selectedItem + 1), CNewsItem))
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        ' Calculate the location and size of the scroll bar.
        With m_sb
            ' The scroll bar sits inside the 2 px border. Only the range is updated; m_itemsbuf
            ' keeps its old width until RefreshContent. The range follows also before the first
            ' paint, as when the view filled while hidden is first shown at its docked size.
            .Location = New Point(Me.Width - 16, 2)
            .Size = New Size(14, Me.Height - 4)

            ' ResetScrollBar recomputes LargeChange for the new height, or disables scrolling if
            ' the content now fits.
            If Not m_itemsbuf Is Nothing Then
                ResetScrollBar(m_itemsbuf.Height)
            End If
        End With
    End Sub

End Class
End Namespace
