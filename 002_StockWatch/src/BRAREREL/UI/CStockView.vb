' A Windows Forms control that shows one stock quote as a coloured ticker header, a price and
' change block, and an embedded C1Chart line chart of the stock's buffered data. Assigning Stock,
' or an OnChange from the stock, runs UpdateChartData through Invoke, which reloads the series,
' axis range and time labels and then invalidates. OnPaint draws all text into the cached bitmap
' m_buf and copies it to the screen in one step. ResizeElements places the chart below the text
' block at a height measured by GetChartYPosition. Clicking the chart toggles full-screen mode,
' which hides the text block and shows the chart header instead.
#If PocketPC Then
Imports Microsoft.WindowsCE.Forms
#End If

Namespace BRAREREL.UI
Public Class CStockView
    Inherits System.Windows.Forms.Control
#Region "Members"
    ''' <summary>
    ''' WithEvents wires the Resize and Click handlers below; the constructor adds the chart as a
    ''' child control and Dispose removes and disposes it.
    ''' </summary>
    Private WithEvents m_chart As C1.Win.C1Chart.C1Chart
    ''' <summary>
    ''' Off-screen paint buffer; CreateMemoryBitmap replaces it whenever its size no longer matches
    ''' the control.
    ''' </summary>
    Private m_buf As Bitmap
    ''' <summary>
    ''' WithEvents makes OnChange reach m_stock_OnChange; clearing the field in Dispose detaches
    ''' that handler.
    ''' </summary>
    Private WithEvents m_stock As Stock.CStock
    ''' <summary>
    ''' When True, DrawStock draws only the background and the chart fills the control with a
    ''' 2-pixel margin.
    ''' </summary>
    Private m_chartFullScreen As Boolean
    Private m_borderColor As Color
    Private m_riseColor As Color
    Private m_fallColor As Color
    Private m_tickerFont As Font
    Private m_priceFont As Font
    Private m_changeFont As Font
    Private m_priceColor As Color
    Private m_tickerBackColor As Color
    Private m_titleBackImage As Bitmap
    ''' <summary>
    ''' Top edge of the chart in normal mode, cached by GetChartYPosition and also read by DrawStock
    ''' for the height of its border box.
    ''' </summary>
    Private m_chartY As Integer
#End Region
#Region "Properties"
    Public Property RiseForeColor() As Color
        Get
            Return m_riseColor
        End Get
        Set(ByVal Value As Color)
            m_riseColor = Value
        End Set
    End Property
    Public Property FallForeColor() As Color
        Get
            Return m_fallColor
        End Get
        Set(ByVal Value As Color)
            m_fallColor = Value
        End Set
    End Property
    Public Property BorderColor() As Color
        Get
            Return m_borderColor
        End Get
        Set(ByVal Value As Color)
            m_borderColor = Value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Control.Invoke runs UpdateChartData synchronously on the UI thread, so the control's handle
    ''' must already exist. Assigning Nothing skips the chart update but still relayouts and
    ''' repaints, and DrawStock then shows only the background.
    ''' </summary>
    Public Property Stock() As Stock.CStock
        Get
            Return m_stock
        End Get
        Set(ByVal Value As Stock.CStock)
            m_stock = Value
            If Not m_stock Is Nothing Then
                Me.Invoke(New EventHandler(AddressOf UpdateChartData))
            End If
            ResizeElements()
            Invalidate()
        End Set
    End Property
#End Region
#Region "Constructor"
    Public Sub New()
        Dim i As Integer
        ' X values are the indices 0 to BufferSize-1; for example, a BufferSize of 5 gives
        ' 0,1,2,3,4. Each sample is plotted at its index, which is also the key UpdateChartData
        ' uses for its time labels.
        Dim newArray(BRAREREL.Stock.CStock.BufferSize - 1) As Single

        ForeColor = Color.White
        BackColor = Color.Black
        m_borderColor = Color.Black
        m_riseColor = Color.Green
        m_fallColor = Color.Red
        m_priceColor = Color.Lime
        m_tickerFont = New Font("Tahoma", 16, FontStyle.Bold)
        m_priceFont = New Font("Tahoma", 24, FontStyle.Bold)
        m_changeFont = New Font("Tahoma", 10, FontStyle.Regular)
        Font = New Font("Tahoma", 10, FontStyle.Regular)
        m_tickerBackColor = Color.FromArgb(172, 204, 246)
        ' The resource name must match an embedded resource in this assembly, or no stream is
        ' found and the bitmap cannot be built.
        m_titleBackImage = New Bitmap(Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("StockWatch.toolgrad.bmp"))
        m_chart = New C1.Win.C1Chart.C1Chart

        With m_chart
            With .Header
                ' Hidden in normal mode because DrawStock paints the quote itself; m_chart_Click
                ' shows it in full-screen mode, and UpdateChartData keeps its text and colour
                ' current.
                .Visible = False
                .Compass = C1.Win.C1Chart.CompassEnum.North
                .Style.ForeColor = Me.ForeColor
                .Style.Font = New Font("Tahoma", 10, FontStyle.Bold)
            End With
            .Footer.Visible = False
            .Legend.Visible = False
            With .Style
                .BackColor = System.Drawing.Color.Black
                .Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.Inset
                .ForeColor = System.Drawing.Color.White
                .Border.Thickness = 0
                .Font = New Font("Tahoma", 6, FontStyle.Regular)
            End With
            ' C1Chart leaves out points equal to the Hole value, so empty zero slots in the data
            ' buffer are not drawn. UpdateChartData also skips these when it looks for the axis
            ' range.
            .ChartGroups.Group0.ChartData.Hole = 0
            With .ChartArea.PlotArea
                .BackColor = System.Drawing.Color.Black
                .Boxed = True
            End With
            With .ChartArea.AxisX
                .Visible = True
                .Font = New System.Drawing.Font("Arial", 8, FontStyle.Regular)
                .ForeColor = System.Drawing.Color.White
                .Thickness = 1
                ' With ValueLabels the X axis shows only the labels UpdateChartData adds, not raw
                ' index numbers.
                .AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
                With .GridMajor
                    .Color = System.Drawing.Color.FromArgb(40, 40, 40)
                    .Visible = True
                    .Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                End With
                With .GridMinor
                    .Color = Color.FromArgb(40, 40, 40)
                    .Visible = True
                    .Pattern = C1.Win.C1Chart.LinePatternEnum.Dot
                End With
            End With
            With .ChartArea.AxisY
                .Visible = True
                .Font = New Font("Arial", 8, FontStyle.Regular)
                .Thickness = 1
                With .GridMajor
                    .Color = System.Drawing.Color.FromArgb(40, 40, 40)
                    .Visible = True
                    .Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                End With
                With .GridMinor
                    .Color = System.Drawing.Color.FromArgb(40, 40, 40)
                    .Visible = True
                    .Pattern = C1.Win.C1Chart.LinePatternEnum.Dot
                End With
            End With
            .ChartGroups.Group0.ChartData.SeriesList.AddNewSeries()
            With .ChartGroups.Group0.ChartData.SeriesList(0)
                .LineStyle.Color = Color.Lime
                .LineStyle.Thickness = 1
                ' X and Y both have BufferSize points, so the array that UpdateChartData copies in
                ' through CopyDataIn is expected to have that length.
                .Y.Length = BRAREREL.Stock.CStock.BufferSize
                ' Size 0 draws a bare line with no point markers.
                .SymbolStyle.Size = 0
                .X.Length = BRAREREL.Stock.CStock.BufferSize
                For i = 0 To BRAREREL.Stock.CStock.BufferSize - 1
                    newArray(i) = i
                Next
                .X.CopyDataIn(newArray)
            End With

        End With
        Me.Controls.Add(m_chart)
        m_chartFullScreen = False

        CreateGdiObjects()
    End Sub
#End Region
#Region "Private functions"
    Private Sub CreateGdiObjects()
    End Sub
    ''' <summary>
    ''' Reallocates only on a size change, so ordinary repaints reuse the buffer. The ResizeElements
    ''' call makes the chart follow a control resize at the next paint.
    ''' </summary>
    Private Sub CreateMemoryBitmap(ByVal g As Graphics)

        If m_buf Is Nothing OrElse m_buf.Width <> Me.Width OrElse _
        m_buf.Height <> Me.Height Then
            If Not m_buf Is Nothing Then m_buf.Dispose()
            m_buf = New Bitmap(Me.Width, Me.Height)
            ResizeElements()
        End If
    End Sub
    ''' <summary>
    ''' Adds line heights measured on "()" in each font, in the same order as DrawStock advances
    ''' nextY: 7 top, ticker + 5, price, change row, three body rows and 4 spare. For example,
    ''' heights of 25, 37, 16 and 16 give 7+30+37+16+48+4 = 142. It uses its own Graphics so it can
    ''' run outside a paint.
    ''' </summary>
    Private Function GetChartYPosition() As Integer
        Dim g As Graphics = CreateGraphics
        Dim nextY As Integer = 7

        nextY += g.MeasureString("()", m_tickerFont).ToSize.Height + 5

        nextY += g.MeasureString("()", m_priceFont).ToSize.Height

        nextY += g.MeasureString("()", m_changeFont).ToSize.Height

        m_chartY = nextY + g.MeasureString("()", Me.Font).ToSize.Height * 3 + 4
        g.Dispose()
        g = Nothing
        Return m_chartY

    End Function
    Private Sub ResizeElements()
        GetChartYPosition()
        ' In full-screen mode the text block is not drawn, so the chart takes everything but a
        ' 2-pixel margin.
        If m_chartFullScreen Then
            With m_chart
                .Left = 2
                .Top = 2
                .Width = Me.Width - 4
                .Height = Me.Height - 4
            End With
        Else
            With m_chart
                .Left = 2
                .Top = m_chartY
                .Width = Me.Width - 4
                ' Fills from m_chartY down to 2 pixels above the bottom edge.
                .Height = Me.Height - .Top - 2
            End With
        End If
    End Sub
#End Region
#Region "Private and Friend functions"
    ''' <summary>
    ''' Has the EventHandler signature so that Invoke can run it; it reads m_stock and has no null
    ''' check of its own.
    ''' </summary>
    Private Sub UpdateChartData(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim maxY As Double
        Dim minY As Double
        Dim maxIndex As Integer
        With m_stock
            Invalidate()

            ' Gives text such as "ABC 12.50 -0.30 (-2.34%)"; the "n" format shows two decimals
            ' with group separators.
            m_chart.Header.Text = .Symbol.ToUpper & " " & .Price.ToString("n") & " " & .Net.ToString("n") & " (" & .NetPercent.ToString("n") & "%)"
            ' Uses the fall colour for a negative change, the rise colour for a positive one and
            ' ForeColor for zero.
            m_chart.Header.Style.ForeColor = CType(IIf(.Net < 0, m_fallColor, IIf(.Net > 0, m_riseColor, Me.ForeColor)), Color)
            m_chart.ChartGroups.Group0.ChartData.SeriesList(0).Y.CopyDataIn(.Data)
            ' The date array's upper bound limits every loop below, so Data must have at least as
            ' many entries.
            maxIndex = .YahooDates.GetUpperBound(0)
            m_chart.ChartArea.AxisX.ValueLabels.Clear()
            ' When the quote has no positive High, the largest positive sample is used. The scan
            ' starts from Data(0) even if that slot is zero.
            If .High > 0 Then
                maxY = .High
            Else
                maxY = .Data(0)
                For index = 1 To maxIndex
                    If .Data(index) > 0 AndAlso maxY < .Data(index) Then maxY = .Data(index)
                Next
            End If
            If .Low > 0 Then
                minY = .Low
            Else
                ' Starts from maxY and only positive samples can lower it, so with no positive
                ' data minY equals maxY.
                minY = maxY
                For index = 0 To maxIndex
                    If .Data(index) > 0 AndAlso minY > .Data(index) Then minY = .Data(index)
                Next
            End If
            With m_chart.ChartArea.AxisY
                ' Pads the range. For example, a high of 50.4 gives Round(55.44)+1 = 56, and a low
                ' of 48 gives Round(38.4) = 38.
                .Max = Math.Round(maxY * 1.1) + 1
                .Min = Math.Round(minY * 0.8)
            End With
            ' Adds about five evenly spaced labels. For example, a maxIndex of 99 steps by 24 and
            ' labels 0, 24, 48, 72 and 96, using each point's time as HH:mm, but only where that
            ' sample is positive.
            For index = 0 To maxIndex Step maxIndex \ 4
                If .Data(index) > 0 Then

                    m_chart.ChartArea.AxisX.ValueLabels.Add(index, .YahooDates(index).ToString("HH:mm"))
                End If

            Next

        End With
    End Sub
#End Region
#Region "Public functions"
    Private Sub DrawStock(ByVal g As Graphics)
        Dim price As String
        Dim txt As String
        Dim stateColor As Color
        Dim stringSize As Size
        Dim stateBrush As SolidBrush
        Dim foreBrush As SolidBrush
        Dim priceBrush As SolidBrush
        Dim displayRect As Rectangle
        Dim gradientBitmap As Bitmap
        Dim nextY As Integer
        ' Clearing the whole buffer is what allows OnPaintBackground to do nothing.
        g.Clear(BackColor)
        If ((m_stock Is Nothing) Or m_chartFullScreen) Then
            Return
        End If
        ' Same three-way colour choice as the chart header in UpdateChartData.
        If m_stock.Net > 0 Then stateColor = m_riseColor Else If m_stock.Net < 0 Then stateColor = m_fallColor Else stateColor = ForeColor
        Using statePen As New Pen(stateColor)
            g.DrawRectangle(statePen, 0, 0, Width - 1, Height - 1)
        End Using
        nextY = 7
        stateBrush = New SolidBrush(stateColor)
        txt = m_stock.Symbol.ToUpper
        stringSize = g.MeasureString(txt, m_tickerFont).ToSize()
        ' The header band is as tall as the ticker text, plus the 7-pixel top offset and 3 pixels.
        displayRect = New Rectangle(1, 1, Width - 2, nextY + stringSize.Height + 3)
        ' The gradient bitmap is stretched over the header band and disposed right after drawing.
        With New CVerticalDoubleGradientBitmap(displayRect.Height, stateColor, BackColor)
            gradientBitmap = .GetBitmap
            g.DrawImage(gradientBitmap, displayRect)
            gradientBitmap.Dispose()
            gradientBitmap = Nothing
        End With

        g.DrawString(txt, m_tickerFont, stateBrush, (Width - stringSize.Width) \ 2, nextY)

        ' Uses the same 5-pixel gap that GetChartYPosition adds.
        nextY += (stringSize.Height + 5)

        foreBrush = New SolidBrush(ForeColor)
        priceBrush = New SolidBrush(m_priceColor)
        Using borderPen As New Pen(m_borderColor)
            ' Frames the quote block from below the ticker to 2 pixels above the chart, so it
            ' depends on ResizeElements having already placed the chart.
            g.DrawRectangle(borderPen, 2, nextY, Me.Width - 5, m_chart.Top - nextY - 2)
        End Using
        price = m_stock.Price.ToString("n")
        stringSize = g.MeasureString(price, m_priceFont).ToSize
        g.DrawString(price, m_priceFont, priceBrush, (Width - stringSize.Width) \ 2, nextY)

        nextY = nextY + stringSize.Height
        txt = "Change: "
        stringSize = g.MeasureString(txt, m_changeFont).ToSize
        ' Four columns per row, each right-aligned: label at a quarter of the width, value at
        ' half, second label at three quarters, second value 4 pixels from the edge. At a width of
        ' 240 they end at 60, 120, 180 and 236.
        g.DrawString(txt, m_changeFont, foreBrush, Width \ 4 - stringSize.Width, nextY)

        ' The sections give a sign for positive and negative values and "0.0" for zero; for
        ' example, 1.5 becomes "+1.50" and -0.25 becomes "-0.25".
        txt = m_stock.Net.ToString("+###0.00;-###0.00;0.0")
        stringSize = g.MeasureString(txt, m_changeFont).ToSize
        g.DrawString(txt, m_changeFont, stateBrush, Width \ 2 - stringSize.Width, nextY)

        txt = "% Ch: "
        stringSize = g.MeasureString(txt, m_changeFont).ToSize
        g.DrawString(txt, m_changeFont, foreBrush, 0.75 * Width - stringSize.Width, nextY)

        txt = m_stock.NetPercent.ToString("+###0.00;-###0.00;0.0")
        stringSize = g.MeasureString(txt, m_changeFont).ToSize
        g.DrawString(txt, m_changeFont, stateBrush, Width - stringSize.Width - 4, nextY)

        ' Each row advances by the height of the last string measured in that row.
        nextY = nextY + stringSize.Height

        txt = "Open: "
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width \ 4 - stringSize.Width, nextY)

        txt = m_stock.Open.ToString("n")
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width \ 2 - stringSize.Width, nextY)

        txt = "Bid: "
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, 0.75 * Width - stringSize.Width, nextY)

        txt = m_stock.Bid.ToString("n")
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width - stringSize.Width - 4, nextY)

        nextY = nextY + stringSize.Height

        txt = "High: "
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width \ 4 - stringSize.Width, nextY)

        txt = m_stock.High.ToString("n")
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width \ 2 - stringSize.Width, nextY)

        txt = "Ask: "
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, 0.75 * Width - stringSize.Width, nextY)

        txt = m_stock.Ask.ToString("n")
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width - stringSize.Width - 4, nextY)

        nextY = nextY + stringSize.Height

        txt = "Low: "
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width \ 4 - stringSize.Width, nextY)
        txt = m_stock.Low.ToString("n")
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width \ 2 - stringSize.Width, nextY)

        txt = "Volume: "
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width * 0.75 - stringSize.Width, nextY)

        txt = m_stock.Volume.ToString("g")
        stringSize = g.MeasureString(txt, Me.Font).ToSize
        g.DrawString(txt, Me.Font, foreBrush, Width - stringSize.Width - 4, nextY)

        ' Brushes are disposed by hand here, while the pens above use Using blocks.
        priceBrush.Dispose()
        foreBrush.Dispose()
        stateBrush.Dispose()
        priceBrush = Nothing
        foreBrush = Nothing
        stateBrush = Nothing

    End Sub
#End Region
#Region "Overridden Functions"
    ''' <summary>
    ''' Drawing into m_buf and copying it with one DrawImage keeps partly drawn frames off the
    ''' screen.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics

        CreateMemoryBitmap(e.Graphics)

        g = Graphics.FromImage(m_buf)
        DrawStock(g)
        e.Graphics.DrawImage(m_buf, 0, 0)
        g.Dispose()

    End Sub
    ''' <summary>
    ''' Left empty so the background is not erased before OnPaint, which repaints every pixel from
    ''' the buffer.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Captures the mouse so the button release still comes to this control when it happens
        ' outside it.
        Me.Capture = True
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        Me.Capture = False
        MyBase.OnMouseUp(e)
    End Sub
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
    End Sub
    ''' <summary>
    ''' Also lets go of the stock, so its OnChange no longer reaches this control.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The m_chart check, together with setting it to Nothing, makes a second Dispose call skip
        ' the cleanup.
        If disposing AndAlso Not m_chart Is Nothing Then
            Controls.Remove(m_chart)
            m_chart.Dispose()
            m_chart = Nothing
            m_stock = Nothing
            If Not m_buf Is Nothing Then m_buf.Dispose()
            m_tickerFont.Dispose()
            m_priceFont.Dispose()
            m_changeFont.Dispose()
            m_titleBackImage.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region
#Region "Handlers"
    ''' <summary>
    ''' Invoke runs UpdateChartData on the thread that owns the control and waits for it, so the
    ''' chart is only changed from the UI thread whichever thread raises OnChange.
    ''' </summary>
    Private Sub m_stock_OnChange() Handles m_stock.OnChange
        Me.Invoke(New EventHandler(AddressOf UpdateChartData))

    End Sub


    Private Sub m_chart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_chart.Resize
        With m_chart
        End With
    End Sub
    Private Sub m_chart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_chart.Click
        ' Toggles the mode, shows the chart header only in full screen, then relayouts and
        ' repaints so DrawStock shows or hides the text block.
        m_chartFullScreen = Not m_chartFullScreen
        m_chart.Header.Visible = m_chartFullScreen
        ResizeElements()
        Invalidate()
    End Sub
#End Region

End Class
End Namespace
