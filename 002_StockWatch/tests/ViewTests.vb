Imports System.IO
Imports System.Reflection
Imports C1.Win.C1FlexGrid

''' <summary>
''' The jobs of the main window and its dialogs, run through the program's own forms and views.
''' </summary>
Public Class ViewTests

    ''' <summary>
    ''' Finds a non-public instance method by name on the object's runtime type, including protected
    ''' ones inherited from Control such as OnClick, and invokes it with the ParamArray as its
    ''' arguments. Passing (Nothing, Nothing) feeds an event handler, and passing no argument feeds
    ''' a parameterless method. A public, missing or overloaded name makes the call throw.
    ''' </summary>
    Friend Shared Function CallPrivate(ByVal o As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, args)
    End Function

    ''' <summary>
    ''' Starts as frmMain.Main does, from no saved file, without the splash and the message loop.
    ''' </summary>
    Friend Shared Function StartProgram() As frmMain
        ' Deleting stocks.stw gives the default portfolio. IsAccessGranted runs before frmMain is
        ' built so that a first start is stored, while a FirstStart that is already stored, such
        ' as the one the expired-trial job writes, is kept.
        File.Delete(Path.Combine(StockTests.ProgramFolder, "stocks.stw"))
        frmMain.mReg = New cReg
        frmMain.mReg.IsAccessGranted()
        InitStocksAndPortfolios()
        Return New frmMain
    End Function

    Private Shared Function PortfolioView(ByVal f As Control) As CPortfolioView
        ' Single looks only at the direct children and throws unless exactly one such control is
        ' there, so these helpers also check the layout.
        Return f.Controls.OfType(Of CPortfolioView)().Single()
    End Function

    Private Shared Function Grid(ByVal view As Control) As C1FlexGrid
        Return view.Controls.OfType(Of C1FlexGrid)().Single()
    End Function

    Private Shared Function NewsField(ByVal f As frmMain, ByVal name As String) As Object
        Dim news As CNewsView = f.Controls.OfType(Of CNewsView)().Single()
        ' Reads a private field of the one CNewsView by name; GetField gives Nothing for a wrong
        ' name, and GetValue then throws.
        Return GetType(CNewsView).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(news)
    End Function

    Private Shared Function NewsCount(ByVal f As frmMain) As Integer
        Return CType(NewsField(f, "m_news"), Collection).Count
    End Function

    <Fact>
    Public Sub MainWindowOpensWithItsToolbarAndTheDefaultPortfolio()
        Dim f As frmMain = StartProgram()
        ' Grid cells are indexed by row and then column; row 0 is the header, so 17 rows hold
        ' sixteen stocks from MSFT to ORA.
        Assert.Equal(9, f.imlIcons.Images.Count)
        Dim view As CPortfolioView = PortfolioView(f)
        Assert.Equal("Default portfolio", view.CurrentPortfolio.PortfolioName)
        Dim g As C1FlexGrid = Grid(view)
        Assert.Equal(17, g.Rows.Count)
        Assert.Equal("MSFT", g(1, 0))
        Assert.Equal("ORA", g(16, 0))
        Assert.Equal("100", g(1, 8))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub LiveQuotesFillTheListAndItsTotals()
        Dim f As frmMain = StartProgram()
        Dim view As CPortfolioView = PortfolioView(f)
        ' TimerDownload is called on this thread instead of waiting for the timer, so the grid and
        ' the totals are updated before the assertions read them.
        CallPrivate(gStocks, "TimerDownload")
        Dim msft As CStock = gStocks.Item("MSFT")
        Assert.True(msft.Price > 0)
        ' Cells hold text formatted in the current culture, "c" for the price and "g" for the
        ' volume, so the expected values use the same formats.
        Assert.Equal(msft.Price.ToString("c"), Grid(view)(1, 1))
        Assert.Equal(msft.Volume.ToString("g"), Grid(view)(1, 7))
        Dim p As CPortfolio = view.CurrentPortfolio
        Dim captions As String() = view.Controls.OfType(Of Label)().Select(Function(l) l.Text).ToArray()
        Assert.Contains("Base cost: " & p.BaseCost.ToString("c"), captions)
        Assert.Contains("Current: " & p.CurrentPrice.ToString("c"), captions)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub DemoNewsShowsTheItemsOfNewsXml()
        Dim f As frmMain = StartProgram()
        f.Show()
        gStocks.DemoMode = True
        CallPrivate(f, "ViewNews", gStocks.Item("IBM"))
        Assert.Equal("News for IBM", f.Text)
        Assert.Equal(3, NewsCount(f))
        Dim items As Drawing.Bitmap = CType(NewsField(f, "m_itemsbuf"), Drawing.Bitmap)
        ' The pixel near the right edge of the top rows must differ from the 240,240,240 grey, so
        ' something must be painted there; the item buffer must also be taller than the view, with
        ' the scroll bar enabled.
        Assert.NotEqual(Drawing.Color.FromArgb(240, 240, 240).ToArgb(), items.GetPixel(items.Width - 4, 3).ToArgb())
        Dim news As CNewsView = f.Controls.OfType(Of CNewsView)().Single()
        Assert.True(items.Height > news.Height)
        Assert.True(news.Controls.OfType(Of VScrollBar)().Single().Enabled)
        f.Dispose()
        Assert.True(news.IsDisposed)
    End Sub

    <Fact>
    Public Sub LiveNewsShowsTheHeadlinesAndALinkOpens()
        Dim f As frmMain = StartProgram()
        CallPrivate(f, "ViewNews", gStocks.Item("GE"))
        Assert.True(NewsCount(f) > 0)
        OpenUrl("http://finance.example/news/GE")
        Assert.True(File.Exists(Path.Combine(StockTests.ProgramFolder, "help.htm")))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub DetailsShowTheSelectedStockAndATapTogglesTheFullSizeChart()
        Dim f As frmMain = StartProgram()
        ' Row 2 is IBM, the second stock of the default portfolio; ViewStock must show it and hide
        ' the portfolio view.
        Grid(PortfolioView(f)).Row = 2
        CallPrivate(f, "ViewStock")
        Dim details As CStockView = f.Controls.OfType(Of CStockView)().Single()
        Assert.Equal("IBM", details.Stock.Symbol)
        Assert.False(PortfolioView(f).Visible)
        Dim chart As C1.Win.C1Chart.C1Chart = details.Controls.OfType(Of C1.Win.C1Chart.C1Chart)().Single()
        Dim top As Integer = chart.Top
        ' A first click moves the chart to Top 2 and shows its header, and a second click puts the
        ' chart back where it was.
        CallPrivate(chart, "OnClick", EventArgs.Empty)
        Assert.Equal(2, chart.Top)
        Assert.True(chart.Header.Visible)
        CallPrivate(chart, "OnClick", EventArgs.Empty)
        Assert.Equal(top, chart.Top)
        f.Dispose()
        Assert.True(details.IsDisposed)
    End Sub

    <Fact>
    Public Sub FullScreenMovesTheViewAndTheCornerButtonBringsItBack()
        Dim f As frmMain = StartProgram()
        Dim view As CPortfolioView = PortfolioView(f)
        f.Show()
        ' SetFullScreen moves the view to another parent that holds one CColorButton; clicking
        ' that button returns the view to frmMain.
        CallPrivate(f, "SetFullScreen")
        Assert.NotSame(f, view.Parent)
        Dim back As CColorButton = view.Parent.Controls.OfType(Of CColorButton)().Single()
        CallPrivate(back, "OnClick", EventArgs.Empty)
        Assert.Same(f, view.Parent)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub AlertsViewListsEachStockWithItsAlertsAndNotifiesWhenHidden()
        ' With price 20, "greater than 15" is set and "lower than 5" is not. The grid has a row
        ' for GE and one for each alert, making 3 rows, and the unset row takes the AlertNotSet
        ' style.
        gStocks = New CStocks
        Dim ge As CStock = gStocks.Add("GE")
        ge.Price = 20
        ge.Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 15))
        ge.Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueLower, Measure.Points, 5))
        Dim view As New CViewAlerts
        Dim g As C1FlexGrid = Grid(view)
        Assert.Equal(3, g.Rows.Count)
        Assert.Equal("GE", g(0, 0))
        Assert.Equal("Price is greater than 15 Points", g(1, 0))
        Assert.Equal("Price is NOT lower than 5 Points", g(2, 0))
        Assert.Same(g.Styles("AlertNotSet"), g.Rows(2).Style)

        ' While the view is hidden, a price of 2 sets "lower than 5", and Data_Updated must open
        ' exactly one form captioned "GE: " whose first control carries the alert text.
        view.Visible = False
        ge.Price = 2
        CallPrivate(view, "Data_Updated")
        Dim note As Form = Application.OpenForms.Cast(Of Form)().Single(Function(x) x.Text.StartsWith("GE: "))
        Assert.Contains("GE: Price is lower than 5 Points", note.Controls(0).Text)
        note.Close()
        view.Dispose()
    End Sub

    <Fact>
    Public Sub EditAlertsAddsEditsAndDeletesAnAlert()
        gStocks = New CStocks
        Dim mmm As CStock = gStocks.Add("MMM")
        mmm.Price = 80
        Dim f As New frmEditAlerts
        f.Show()
        ' The added alert is a price alert in percents that is not set at once; its operator shows
        ' as "greater" in row 0, column 1.
        CallPrivate(f, "btnAdd_Click", Nothing, Nothing)
        Assert.Equal(1, mmm.Alerts.Count)
        Dim a As CAlert = mmm.Alerts(1)
        Assert.Equal("Price change is NOT greater than 5 Percents", a.GetAlert(mmm))
        Assert.Equal("greater", f.fgAlerts(0, 1))

        ' The cell text must be one of the names CAlertOperator prints; AfterEdit, called for row
        ' 0 and column 1, changes the alert's operator.
        f.fgAlerts(0, 1) = "lower or equals"
        CallPrivate(f, "fgAlerts_AfterEdit", f.fgAlerts, New RowColEventArgs(0, 1))
        Assert.Equal(AlertOperator.ValueLowerOrEquals, a.Operator.Value)

        f.fgAlerts.Row = 0
        CallPrivate(f, "btnDelete_Click", Nothing, Nothing)
        Assert.Equal(0, mmm.Alerts.Count)
        Assert.Equal(1, f.fgAlerts.Rows.Count)
        f.Close()
    End Sub

    Private Shared Sub Press(ByVal f As frmMain, ByVal button As ToolBarButton)
        ' The handler is invoked directly, so Pushed is flipped first, as a user's click on a
        ' toggle button would do.
        If button.Style = ToolBarButtonStyle.ToggleButton Then button.Pushed = Not button.Pushed
        CallPrivate(f.tBar, "OnButtonClick", New ToolBarButtonClickEventArgs(button))
    End Sub

    <Fact>
    Public Sub StartAsksForTheIntervalAndTheButtonFollowsTheDownload()
        Dim f As frmMain = StartProgram()
        ' Answers are queued before each press because the interval dialog is modal and blocks
        ' Press until Dialogs answers it from its timer. "0" and the non-number "soon" are
        ' refused, which leaves the button up and downloading off.
        Dialogs.Answer("0")
        Press(f, f.Start)
        Assert.False(f.Start.Pushed)
        Dialogs.Answer("soon")
        Press(f, f.Start)
        Assert.False(gStocks.Downloading)
        Assert.False(f.Start.Pushed)
        Assert.False(f.InputPanel.Enabled)

        ' An interval of 5 is accepted, so downloading starts without demo mode and the interval
        ' is stored as text for the next start. StopDownloadTimer raises DownloadStopped, which
        ' must bring the button up again.
        Dialogs.Answer("5")
        Press(f, f.Start)
        Assert.True(gStocks.Downloading)
        Assert.False(gStocks.DemoMode)
        Assert.Equal("5", New CSettings().GetValue("Interval", 10))
        CallPrivate(gStocks, "TimerDownload")
        Assert.True(f.Start.Enabled)
        gStocks.StopDownloadTimer()
        Assert.False(f.Start.Pushed)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub AnExpiredTrialUpdatesInDemoModeAndRegisterRefusesTheKey()
        ' The expired first start is written before StartProgram, whose IsAccessGranted keeps a
        ' date that is already stored. "5" answers the interval, and "" presses the default button
        ' of the expiry message.
        Call New CSettings().SetValue("FirstStart", Date.Today.AddDays(-31).ToString("yyyy-MM-dd"))
        Dim f As frmMain = StartProgram()
        Dialogs.Answer("5", "")
        Press(f, f.Start)
        Assert.Contains("trial period has expired", Dialogs.Seen.Last())
        Assert.True(gStocks.DemoMode)
        Assert.True(f.MenuEditDemo.Checked)
        gStocks.StopDownloadTimer()

        ' Register is pressed once with empty boxes and once with a key typed into every text box,
        ' and "" closes the refusal. Register always returns False, so the menu keeps its
        ' Register... caption.
        Dialogs.Answer("|Register", "ABCD-1234|Register", "")
        f.MenuEditAbout.PerformClick()
        Assert.Equal("Sorry, the registration information is not valid", Dialogs.Seen.Last())
        Assert.Equal("Register...", f.MenuEditAbout.Text)
        File.Delete(Path.Combine(StockTests.ProgramFolder, "settings.txt"))
        f.Dispose()
    End Sub

    <Fact>
    Public Sub BuyStockChecksItsDataAndSellStockRemovesTheSelectedOne()
        Dim t As New frmAddTicker
        t.txtTicker.Text = "IBM"
        ' A ticker alone is not valid data; a base price that parses makes it valid.
        Assert.False(CBool(CallPrivate(t, "TickerDataValid")))
        t.txtBasePrice.Text = "12.5"
        Assert.True(CBool(CallPrivate(t, "TickerDataValid")))
        t.Dispose()

        Dim f As frmMain = StartProgram()
        Dim p As CPortfolio = PortfolioView(f).CurrentPortfolio
        Grid(PortfolioView(f)).Row = 1
        ' Row 1 is MSFT; "|Yes" confirms the delete, which must remove the stock from the
        ' portfolio and from gStocks and leave 16 grid rows.
        Dialogs.Answer("|Yes")
        f.MenuEditDelete.PerformClick()
        Assert.Equal(15, p.Stocks.Count)
        Assert.False(gStocks.Exists("MSFT"))
        Assert.Equal(16, Grid(PortfolioView(f)).Rows.Count)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub PortfoliosAreCreatedRenamedAndDeleted()
        Dim f As frmMain = StartProgram()
        Dim view As CPortfolioView = PortfolioView(f)
        Dialogs.Answer("Tech")
        f.MenuEditNewPortfolio.PerformClick()
        Assert.Equal("Tech", view.CurrentPortfolio.PortfolioName)
        ' A name that differs only in case makes no second portfolio, so the count stays 2 and
        ' Tech stays current. Delete on the empty new portfolio only shows a message.
        Dialogs.Answer("tech")
        f.MenuEditNewPortfolio.PerformClick()
        Assert.Equal(2, gPortfolios.Count)
        Assert.Equal("Tech", view.CurrentPortfolio.PortfolioName)
        Dialogs.Answer("")
        f.MenuEditDelete.PerformClick()
        Assert.Equal("Please, select stock you want to delete", Dialogs.Seen.Last())

        Dialogs.Answer("Growth")
        f.MenuEditRenamePortfolio.PerformClick()
        Assert.Equal("Growth", view.CurrentPortfolio.PortfolioName)
        ' Renaming to a name already taken is refused, so the portfolio stays Growth and
        ' gPortfolios finds it under its new name.
        Dialogs.Answer("Default portfolio")
        f.MenuEditRenamePortfolio.PerformClick()
        Assert.Equal("Growth", view.CurrentPortfolio.PortfolioName)
        Assert.Same(view.CurrentPortfolio, gPortfolios("Growth"))
        Dialogs.Answer("|Yes")
        f.MenuEditDeletePortfolio.PerformClick()
        Assert.Equal(1, gPortfolios.Count)
        Assert.Equal("Default portfolio", CType(gPortfolios(1), CPortfolio).PortfolioName)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub NewsPaintsAShortListFromTheTopAndATapPicksTheItemPaintedThere()
        Dim news As New CNewsView With {.Size = New Drawing.Size(200, 400)}
        For Each title As String In Split("One|Two|Three", "|")
            news.AddNews("Mon, 01 Oct 2001", title, "http://localhost/" & title, "")
        Next
        ' In a 200 by 400 view the three items fit, and the pixel at (100, 4) must differ from
        ' BackColor, so painting starts at the top.
        news.RefreshContent()
        Dim shot As New Drawing.Bitmap(200, 400)
        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(shot)
        CallPrivate(news, "OnPaint", New PaintEventArgs(g, news.ClientRectangle))
        Assert.NotEqual(news.BackColor.ToArgb(), shot.GetPixel(100, 4).ToArgb())

        ' At height 60 the list no longer fits and the scroll bar shows. Scrolled to the end, a
        ' tap at y = 50 must pick Three, the last item painted there. A full down, up and click
        ' sequence is raised, and clicked?.Title stays Nothing if no item was picked.
        news.Height = 60
        Dim bar As VScrollBar = news.Controls.OfType(Of VScrollBar)().Single()
        bar.Value = bar.Maximum
        CallPrivate(news, "OnPaint", New PaintEventArgs(g, news.ClientRectangle))
        Dim clicked As CNewsItem = Nothing
        AddHandler news.OnNewsItemClicked, Sub(item) clicked = item
        CallPrivate(news, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 100, 50, 0))
        CallPrivate(news, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 100, 50, 0))
        CallPrivate(news, "OnClick", EventArgs.Empty)
        Assert.Equal("Three", clicked?.Title)
        g.Dispose()
        news.Dispose()
    End Sub

    <Fact>
    Public Sub DoubleGradientMovesFromTheBorderTowardTheCenterAndNoFurther()
        ' In a 10-row gradient from black to grey 100, red rises at each step from row 0 to row 4,
        ' and row y equals row 9 - y, so rows 5 to 9 mirror rows 4 to 0.
        Dim b As Drawing.Bitmap = New CVerticalDoubleGradientBitmap(10, Drawing.Color.Black, Drawing.Color.FromArgb(100, 100, 100)).GetBitmap
        For y As Integer = 1 To 4
            Assert.True(b.GetPixel(0, y).R > b.GetPixel(0, y - 1).R)
            Assert.Equal(b.GetPixel(0, y), b.GetPixel(0, 9 - y))
        Next
    End Sub
End Class
