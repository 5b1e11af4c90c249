' Shows one portfolio at a time on a Windows CE form: a combo box picks a CPortfolio from
' mGlobals.gPortfolios, a grid lists its stocks with quote columns, and four labels show base
' cost, current value, gain and gain percent. The constructor builds the child controls, creates
' the window handle, loads the portfolios (or builds a default one) and then refreshes. Every
' refresh runs through Invoke into UpdatePortfolioView, which fills the labels and then calls
' UpdateStockList. Handlers for gStocks.DataUpdated and each portfolio's OnStockListChanged use
' that same path. Add, rename and delete keep the combo items and gPortfolios, keyed by each
' portfolio's ToString, in step.
Imports C1.Win.C1FlexGrid
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.ComboBox
Imports StockWatch.BRAREREL.Stock
Imports Microsoft.WindowsCE.Forms

Namespace BRAREREL.UI
Public Class CPortfolioView
    Inherits Control

#Region "Components"

    ''' <summary>
    ''' The selected item here is the portfolio that every label, the grid and CurrentPortfolio
    ''' read; changing it refreshes the view and raises PortfolioChanged.
    ''' </summary>
    Private WithEvents m_cbPortfolio As ComboBox
    ''' <summary>
    ''' Row 0 holds the column titles and row i holds the i-th stock of the selected portfolio;
    ''' column 0 is fixed and shows the symbol.
    ''' </summary>
    Private WithEvents fgStocks As C1FlexGrid
    Private m_lblBaseCost, m_lblCurrentCost, m_lblGain, m_lblGainPercent As Label
    ''' <summary>
    ''' Only ResizeControls reads this: when True, the combo box starts 21 pixels from the left
    ''' instead of 1.
    ''' </summary>
    Private m_fullScreen As Boolean = False
#End Region


#Region "Properties"

    ''' <summary>
    ''' Setting the value lays the child controls out again at once, so no separate resize call is
    ''' needed.
    ''' </summary>
    Public WriteOnly Property FullScreen() As Boolean
        Set(ByVal hide As Boolean)
            m_fullScreen = hide
            Me.ResizeControls()
        End Set
    End Property


    ''' <summary>
    ''' Returns Nothing when the combo box has no selection.
    ''' </summary>
    Public ReadOnly Property CurrentPortfolio() As CPortfolio
        Get
            Return m_cbPortfolio.SelectedItem
        End Get
    End Property

    ''' <summary>
    ''' Because UpdateStockList writes Stocks.Item(i) to row i, this grid row number is also the
    ''' 1-based position of the stock in CurrentPortfolio.Stocks.
    ''' </summary>
    Public ReadOnly Property SelectedStock() As Integer
        Get
            Return fgStocks.Row
        End Get
    End Property

    
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Positions set here come from the control's current Width and Height; ResizeControls later
    ''' replaces them with bounds computed from ClientSize.
    ''' </summary>
    Public Sub New()
        Dim textFont As New Font("Tahoma", 10, FontStyle.Regular)

        MyBase.BackColor = Color.Black
        MyBase.ForeColor = Color.White

        Me.m_cbPortfolio = New ComboBox
        With Me.m_cbPortfolio
            .Font = textFont
            .Location = New Point(2, 2)
            .Size = New System.Drawing.Size(Me.Width - 4, 12)
        End With
        Me.Controls.Add(Me.m_cbPortfolio)

        ' This smaller font is shared by the four labels and by every grid style set up below.
        textFont = New Font("Tahoma", 8, FontStyle.Regular)
        Me.m_lblCurrentCost = New Label
        With Me.m_lblCurrentCost
            .BackColor = Me.BackColor
            .ForeColor = Me.ForeColor
            .Font = textFont
            .Size = New System.Drawing.Size(Me.Width \ 2 - 4, 12)
            .AutoSize = True
            .Location = New Point(3, Me.Height - 14)
        End With
        Me.Controls.Add(Me.m_lblCurrentCost)

        Me.m_lblBaseCost = New Label
        With Me.m_lblBaseCost
            .BackColor = Me.BackColor
            .ForeColor = Me.ForeColor
            .Font = textFont
            .Size = New System.Drawing.Size(Me.Width \ 2 - 4, 12)
            .AutoSize = True
            ' Placed relative to m_lblCurrentCost, so the current-cost label has to be positioned
            ' first.
            .Location = New Point(3, Me.m_lblCurrentCost.Top - .Height - 2)
        End With
        Me.Controls.Add(Me.m_lblBaseCost)

        Me.m_lblGain = New Label
        With Me.m_lblGain
            .BackColor = Me.BackColor
            .ForeColor = Me.ForeColor
            .Font = textFont
            .Size = New System.Drawing.Size(Me.Width \ 2 - 4, 12)
            .AutoSize = True
            ' The gain labels form a right-hand column that starts just past the middle, on the
            ' same rows as the cost labels.
            .Location = New Point(Me.Width \ 2 + 3, Me.m_lblBaseCost.Top)
        End With
        Me.Controls.Add(Me.m_lblGain)

        Me.m_lblGainPercent = New Label
        With Me.m_lblGainPercent
            .BackColor = Me.BackColor
            .ForeColor = Me.ForeColor
            .Font = textFont
            .Size = New System.Drawing.Size(Me.Width \ 2 - 4, 12)
            .AutoSize = True
            .Location = New Point(Me.Width \ 2 + 3, Me.m_lblCurrentCost.Top)
        End With
        Me.Controls.Add(Me.m_lblGainPercent)

        Me.fgStocks = New C1FlexGrid
        With Me.fgStocks
            ' Drawing stays off while rows, columns and styles are set, and is turned back on once
            ' the setup is done.
            .Redraw = False

            ' Only the title row exists at first; UpdateStockList sets the row count for each
            ' portfolio. The nine columns match the nine titles below.
            .Rows.Count = 1
            .Rows.Fixed = 1
            .Cols.Count = 9
            .Cols.Fixed = 1

            .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
            .HighLight = HighLightEnum.Always
            .FocusRect = FocusRectEnum.None

            ' Titles
            .Item(0, 0) = "Symbol"
            .Item(0, 1) = "Price"
            .Item(0, 2) = "Change"
            .Item(0, 3) = "Ch.%"
            .Item(0, 4) = "Open"
            .Item(0, 5) = "High"
            .Item(0, 6) = "Low"
            .Item(0, 7) = "Volume"
            .Item(0, 8) = "Quantity"

            .AllowEditing = False
            .AllowSorting = AllowSortingEnum.None
            .SelectionMode = SelectionModeEnum.Row
            .ExtendLastCol = True

            Dim Style As CellStyle
            'Column titles
            Style = .Styles(CellStyleEnum.Fixed)
            Style.BackColor = Color.FromArgb(50, 68, 118)
            Style.ForeColor = Color.White
            Style.Font = textFont
            Style.TextAlign = TextAlignEnum.CenterCenter
            Style.Border.Color = Color.FromArgb(100, 135, 220)
            Style.Border.Direction = BorderDirEnum.Horizontal

            'Normal cell style
            Style = .Styles(CellStyleEnum.Normal)
            Style.BackColor = Color.Black
            Style.ForeColor = Color.White
            Style.Font = textFont
            Style.Border.Color = Color.FromArgb(100, 135, 220)
            Style.Border.Direction = BorderDirEnum.Vertical

            'Styles for changes in price
            Style = .Styles.Add("price")
            Style.BackColor = Color.Black
            Style.ForeColor = Color.Lime
            Style.Font = textFont
            Style.Border.Color = Color.FromArgb(100, 135, 220)
            Style.Border.Direction = BorderDirEnum.Vertical

            ' "rise" and "fall" are applied to the Change and Ch.% cells by UpdateStockList
            ' according to the sign of the stock's Net.
            Style = .Styles.Add("rise")
            Style.BackColor = Color.Black
            Style.ForeColor = Color.Lime
            Style.Font = textFont
            Style.Border.Color = Color.FromArgb(100, 135, 220)
            Style.Border.Direction = BorderDirEnum.Vertical

            Style = .Styles.Add("fall")
            Style.BackColor = Color.Black
            Style.ForeColor = Color.Red
            Style.Font = textFont
            Style.Border.Color = Color.FromArgb(100, 135, 220)
            Style.Border.Direction = BorderDirEnum.Vertical

            Style = .Styles(CellStyleEnum.Frozen)
            Style.BackColor = Color.Black
            Style.Border.Color = Color.FromArgb(100, 135, 220)
            Style.Border.Direction = BorderDirEnum.Vertical

            ' At this point the columns are sized to the title texts only; UpdateStockList sizes
            ' them again after each fill.
            .AutoSizeCols()

            .Redraw = True
        End With
        Me.Controls.Add(Me.fgStocks)
        ' The refreshes below go through Invoke, which needs the window handle.
        Me.CreateHandle()

        ' When gPortfolios is empty, selecting item 0 inside LoadPortfolios fails inside its Try,
        ' so the combo stays empty and the default portfolio is built instead.
        LoadPortfolios()
        If Me.m_cbPortfolio.Items.Count = 0 Then LoadDefaultPortfolio()
        Me.Invoke(New EventHandler(AddressOf UpdatePortfolioView))
    End Sub

#End Region

#Region "Implementation"


    ' Update parameters of selected portfolio, and stock list
    Public Sub UpdatePortfolioView(ByVal sender As Object, ByVal e As EventArgs)
        ' With no selection the labels show only their captions, and UpdateStockList cuts the grid
        ' back to its title row.
        If Me.m_cbPortfolio.SelectedItem Is Nothing Then
            Me.m_lblBaseCost.Text = "Base cost: "
            Me.m_lblCurrentCost.Text = "Current: "
            Me.m_lblGain.Text = "Gain: "
            Me.m_lblGainPercent.Text = "Gain (%): "
        Else
            With CType(Me.m_cbPortfolio.SelectedItem, CPortfolio)
                ' "c" formats as currency and "n" as a number with group separators, both in the
                ' current culture.
                Me.m_lblBaseCost.Text = "Base cost: " + .BaseCost.ToString("c")
                Me.m_lblCurrentCost.Text = "Current: " + .CurrentPrice.ToString("c")
                Me.m_lblGain.Text = "Gain: " + .Gain.ToString("c")
                Me.m_lblGainPercent.Text = "Gain (%): " + .GainPercent.ToString("n")
                ' Only the gain labels are colored by the sign of Gain; zero resets them to white,
                ' so a portfolio shown earlier cannot leave its color behind.
                If .Gain > 0 Then
                    Me.m_lblGain.ForeColor = Color.Lime
                    Me.m_lblGainPercent.ForeColor = Color.Lime
                ElseIf .Gain < 0 Then
                    Me.m_lblGain.ForeColor = Color.Red
                    Me.m_lblGainPercent.ForeColor = Color.Red
                Else
                    Me.m_lblGain.ForeColor = Color.White
                    Me.m_lblGainPercent.ForeColor = Color.White
                End If
            End With
        End If

        Me.UpdateStockList()
    End Sub

    ' Resize and reposition controls
    Public Sub ResizeControls()

        With Me.m_cbPortfolio
            If Me.m_fullScreen Then
                ' At a client width of 240, full screen gives the combo x 21 and width 218;
                ' otherwise x 1 and width 238.
                .Bounds = New Drawing.Rectangle(21, 2, Me.ClientSize.Width - 22, 12)
            Else
                .Bounds = New Drawing.Rectangle(1, 2, Me.ClientSize.Width - 2, 12)
            End If
        End With

        With Me.m_lblCurrentCost
            ' Labels are stacked up from the bottom: at a client height of 268, the current-cost
            ' row sits at y 254 and the base-cost row at 240. At a width of 240, the right column
            ' starts at x 123 and each label is 116 wide.
            .Bounds = New Drawing.Rectangle(3, Me.ClientSize.Height - 14, Me.ClientSize.Width \ 2 - 4, 12)
        End With

        With Me.m_lblBaseCost
            .Bounds = New Drawing.Rectangle(3, Me.m_lblCurrentCost.Top - 14, Me.ClientSize.Width \ 2 - 4, 12)
        End With

        With Me.m_lblGain
            .Bounds = New Drawing.Rectangle(Me.ClientSize.Width \ 2 + 3, Me.m_lblBaseCost.Top, Me.ClientSize.Width \ 2 - 4, 12)
        End With

        With Me.m_lblGainPercent
            .Bounds = New Drawing.Rectangle(Me.m_lblGain.Left, Me.m_lblCurrentCost.Top, Me.ClientSize.Width \ 2 - 4, 12)
        End With

        With Me.fgStocks
            ' The grid fills the space between the combo box and the base-cost label. It reads
            ' m_lblBaseCost.Top, so the labels must be placed before it. For example, a combo
            ' height of 20 and a label top of 240 give a grid at y 24 that is 216 high.
            .Bounds = New Drawing.Rectangle(2, Me.m_cbPortfolio.Height + 4, Me.ClientSize.Width - 4, Me.m_lblBaseCost.Top - Me.m_cbPortfolio.Height - 4)
        End With
    End Sub

    ''' <summary>
    ''' Every size change lays the children out again and repaints.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Me.ResizeControls()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Invoke runs UpdatePortfolioView on the thread that owns the control's handle and waits for
    ''' it to finish before returning.
    ''' </summary>
    Private Sub Portfolio_DataUpdated()
        Me.Invoke(New EventHandler(AddressOf UpdatePortfolioView))
    End Sub

    ''' <summary>
    ''' Lets outside code ask for the same full refresh that data and selection changes trigger.
    ''' </summary>
    Public Sub RefreshPortfolioView()
        Me.Invoke(New EventHandler(AddressOf UpdatePortfolioView))
    End Sub

    ''' <summary>
    ''' A change to a portfolio's stock list refreshes the whole view, so the cost and gain labels
    ''' are rebuilt along with the grid.
    ''' </summary>
    Private Sub Portfolio_OnStockListChanged()
        Me.Invoke(New EventHandler(AddressOf UpdatePortfolioView))
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised only after the view has been refreshed for the new selection.
    ''' </summary>
    Public Event PortfolioChanged()

    Private Sub m_cbPortfolio_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_cbPortfolio.SelectedValueChanged
        ' The view is refreshed before PortfolioChanged is raised, so listeners see labels and
        ' grid that already match the new portfolio.
        Me.Invoke(New EventHandler(AddressOf UpdatePortfolioView))
        RaiseEvent PortfolioChanged()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Rebuilds the combo box from gPortfolios, hooks each portfolio's OnStockListChanged and the
    ''' shared gStocks.DataUpdated, then selects the first entry. Any exception, such as the one
    ''' thrown by an empty list, is swallowed.
    ''' </summary>
    Public Sub LoadPortfolios()
        Try
            Me.m_cbPortfolio.Items.Clear()
            Dim Portfolio As CPortfolio
            For Each Portfolio In mGlobals.gPortfolios
                AddHandler Portfolio.OnStockListChanged, AddressOf Portfolio_OnStockListChanged
                Me.m_cbPortfolio.Items.Add(Portfolio)
            Next
            AddHandler gStocks.DataUpdated, AddressOf Portfolio_DataUpdated
            Me.m_cbPortfolio.SelectedItem = Me.m_cbPortfolio.Items.Item(0)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a sixteen-stock portfolio, hooks the same two events as LoadPortfolios, registers it
    ''' in gPortfolios under its ToString key and selects it.
    ''' </summary>
    Private Sub LoadDefaultPortfolio()
        Dim Portfolio As New CPortfolio
        Portfolio.PortfolioName = "Default portfolio"

        AddHandler gStocks.DataUpdated, AddressOf Portfolio_DataUpdated
        AddHandler Portfolio.OnStockListChanged, AddressOf Portfolio_OnStockListChanged

        Portfolio.AddStock("MSFT", 27.89, 100)
        Portfolio.AddStock("IBM", 89.21, 100)
        Portfolio.AddStock("YHOO", 41.07, 100)
        Portfolio.AddStock("C", 48.85, 100)
        Portfolio.AddStock("BAC", 45.88, 100)
        Portfolio.AddStock("GE", 35.75, 100)
        Portfolio.AddStock("MMM", 79.27, 100)
        Portfolio.AddStock("JNJ", 61.69, 100)
        Portfolio.AddStock("GSK", 50.47, 100)
        Portfolio.AddStock("AFCE", 12.46, 100)
        Portfolio.AddStock("SWC", 11.25, 100)
        Portfolio.AddStock("BP", 67.8, 100)
        Portfolio.AddStock("XOM", 59.35, 100)
        Portfolio.AddStock("INCY", 5.93, 100)
        Portfolio.AddStock("TWTC", 9.7, 100)
        Portfolio.AddStock("ORA", 26.38, 100)

        mGlobals.gPortfolios.Add(Portfolio, Portfolio.ToString)
        Me.m_cbPortfolio.Items.Add(Portfolio)
        Me.m_cbPortfolio.SelectedItem = Me.m_cbPortfolio.Items.Item(0)
    End Sub

    ''' <summary>
    ''' The InputPanel is the device's soft keyboard; it is shown only while the InputBox is open. A
    ''' new portfolio goes into the combo box and is selected before it is added to gPortfolios.
    ''' </summary>
    Public Sub AddPortfolio()
        Dim InputPanel As New InputPanel
        InputPanel.Enabled = True
        Dim Name As String
        Name = InputBox("Please, enter new portfolio name: ", "Create portfolio")
        InputPanel.Enabled = False
        InputPanel = Nothing

        ' InputBox returns an empty string on Cancel, so Cancel, empty input and a name already
        ' in use all create nothing.
        If Name.Length > 0 AndAlso Not mGlobals.gPortfolios.Contains(Name) Then
            Dim P As New CPortfolio
            P.PortfolioName = Name
            AddHandler P.OnStockListChanged, AddressOf Portfolio_OnStockListChanged
            With Me.m_cbPortfolio
                .Items.Add(P)
                .SelectedItem = .Items.Item(.Items.Count - 1)
            End With
            mGlobals.gPortfolios.Add(P, P.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Renames the selected portfolio, keeps its gPortfolios key equal to ToString, and rebuilds
    ''' the combo list with the selection kept on it.
    ''' </summary>
    Public Sub RenamePortfolio()
        ' Get current portfolio
        Dim P As CPortfolio = Me.m_cbPortfolio.SelectedItem
        If P Is Nothing Then Exit Sub ' Exit sub if there is no selection


        ' Create input panel, input new name for portfolio
        Dim InputPanel As InputPanel = New InputPanel
        InputPanel.Enabled = True
        Dim Name = InputBox("Please, edit portfolio name", "Rename portfolio", P.PortfolioName)
        InputPanel.Enabled = False
        InputPanel = Nothing

        ' Exit sub if the name is empty or belongs to another portfolio
        If Name.Length = 0 OrElse (mGlobals.gPortfolios.Contains(Name) AndAlso Not mGlobals.gPortfolios(Name) Is P) Then Exit Sub

        ' The key in gPortfolios follows the name, since DeletePortfolio removes by the name
        mGlobals.gPortfolios.Remove(P.ToString)
        ' Change name to current portfolio
        P.PortfolioName = Name
        mGlobals.gPortfolios.Add(P, P.ToString)

        ' Reload the portfolio list so the new name is shown
        Dim Portfolios As New Microsoft.VisualBasic.Collection
        ' The items are copied into a temporary collection first, because clearing the combo box
        ' would empty the list being read.
        For Each Portfolio As CPortfolio In Me.m_cbPortfolio.Items
            Portfolios.Add(Portfolio)
        Next
        Me.m_cbPortfolio.Items.Clear()
        For Each Portfolio As CPortfolio In Portfolios
            Me.m_cbPortfolio.Items.Add(Portfolio)
        Next
        ' Clearing the items drops the selection, so P is selected again; this also runs the
        ' SelectedValueChanged refresh.
        Me.m_cbPortfolio.SelectedItem = P

        ' Clear portfolios collection
        Portfolios = Nothing
    End Sub

    ''' <summary>
    ''' Does nothing when no portfolio is selected or the user answers No. If the combo box is left
    ''' with no selection, the refresh shows bare captions and an empty grid.
    ''' </summary>
    Public Sub DeletePortfolio()
        Dim P As CPortfolio = Me.m_cbPortfolio.SelectedItem
        If Not P Is Nothing Then
            If MsgBox("Are you sure want to delete portfolio " + Chr(13) + Chr(10) + "'" + P.PortfolioName + "'?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Me.m_cbPortfolio.Items.Remove(P)
                mGlobals.gPortfolios.Remove(P.ToString)
                Me.Invoke(New EventHandler(AddressOf UpdatePortfolioView))
            End If
        End If
    End Sub

    ' Update and repaint stock table
    Private Sub UpdateStockList()
        ' The lock keeps two refreshes from filling the grid at the same time. Finally turns
        ' drawing back on even when filling fails.
        SyncLock Me.fgStocks
            Try
                Me.fgStocks.Redraw = False

                Dim Portfolio As CPortfolio = Me.m_cbPortfolio.SelectedItem
                If Portfolio Is Nothing Then
                    Me.fgStocks.Rows.Count = 1
                Else
                    ' One title row plus one row per stock, so a portfolio of 16 stocks gives 17
                    ' rows. Rows are reused between refreshes, which is why every cell is written
                    ' again.
                    Me.fgStocks.Rows.Count = Portfolio.Stocks.Count + 1
                    With Portfolio
                        For i As Integer = 1 To .Stocks.Count
                            Dim item As CPortfolioItem
                            item = .Stocks.Item(i)

                            Me.fgStocks.Item(i, 0) = item.Stock.Symbol
                            Me.fgStocks.Item(i, 1) = item.Stock.Price.ToString("c")
                            ' The three format sections cover positive, negative and zero values:
                            ' 1.5 gives "+1.50", -0.25 gives "-0.25" and 0 gives "0.0". In the
                            ' percent format the % is escaped, so the value is not multiplied by
                            ' 100: 2.5 gives "+2.50%".
                            Me.fgStocks.Item(i, 2) = item.Stock.Net.ToString("+###0.00;-###0.00;0.0")
                            Me.fgStocks.Item(i, 3) = item.Stock.NetPercent.ToString("+###0.00\%;-###0.00\%;0.0\%")

                            ' The zero case sets the Normal style explicitly, so a reused row does
                            ' not keep a rise or fall color from a previous fill.
                            If item.Stock.Net > 0 Then
                                Me.fgStocks.SetCellStyle(i, 2, Me.fgStocks.Styles.Item("rise"))
                                Me.fgStocks.SetCellStyle(i, 3, Me.fgStocks.Styles.Item("rise"))
                            ElseIf item.Stock.Net < 0 Then
                                Me.fgStocks.SetCellStyle(i, 2, Me.fgStocks.Styles.Item("fall"))
                                Me.fgStocks.SetCellStyle(i, 3, Me.fgStocks.Styles.Item("fall"))
                            Else
                                Me.fgStocks.SetCellStyle(i, 2, Me.fgStocks.Styles.Item(CellStyleEnum.Normal))
                                Me.fgStocks.SetCellStyle(i, 3, Me.fgStocks.Styles.Item(CellStyleEnum.Normal))
                            End If

                            Me.fgStocks.Item(i, 4) = item.Stock.Open.ToString("c")
                            Me.fgStocks.Item(i, 5) = item.Stock.High.ToString("c")
                            Me.fgStocks.Item(i, 6) = item.Stock.Low.ToString("c")
                            Me.fgStocks.Item(i, 7) = item.Stock.Volume.ToString("g")

                            Me.fgStocks.Item(i, 8) = item.Quantity.ToString("g")
                        Next
                    End With
                End If

                ' Columns are sized again so they fit the newly written values.
                Me.fgStocks.AutoSizeCols()


            Catch ex As Exception
                ' Errors are shown to the user instead of being passed on, so a failed fill leaves
                ' the grid as far as it got.
                MsgBox(ex.Message)
            Finally
                Me.fgStocks.Redraw = True
            End Try
        End SyncLock
    End Sub

    ' Fire event when selection in stocks table changed
    Public Event SelectedStockChanged()
    ''' <summary>
    ''' Raised on every row or column change of the grid; listeners read the new row through
    ''' SelectedStock.
    ''' </summary>
    Private Sub fgStocks_RowColChange(ByVal sender As Object, ByVal e As EventArgs) Handles fgStocks.RowColChange
        RaiseEvent SelectedStockChanged()
    End Sub

#End Region
End Class
End Namespace
