Imports System.IO

''' <summary>
''' The rules under the jobs: alerts, saving and loading, the trial, settings and the download timer.
''' </summary>
Public Class StockTests

    ''' <summary>
    ''' Folder of the assembly that holds frmMain; the jobs delete stocks.stw and settings.txt from
    ''' it so that they start from no saved file.
    ''' </summary>
    Friend Shared ReadOnly ProgramFolder As String = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)

    ''' <summary>
    ''' With price and value both 10 in points, only the operators that take equality in set the
    ''' alert, since 10 &lt; 10 and 10 &gt; 10 are both false.
    ''' </summary>
    <Theory>
    <InlineData(AlertOperator.ValueLower, False)>
    <InlineData(AlertOperator.ValueLowerOrEquals, True)>
    <InlineData(AlertOperator.ValueEquals, True)>
    <InlineData(AlertOperator.ValueGreaterOrEquals, True)>
    <InlineData(AlertOperator.ValueGreater, False)>
    Public Sub AlertOperatorComparesTheQuoteWithItsValue(ByVal op As AlertOperator, ByVal expected As Boolean)
        Dim s As New CStock("IBM")
        s.Price = 10
        Dim a As New CAlert(PropertyName.PropertyPrice, op, Measure.Points, 10)
        a.GetAlert(s)
        Assert.Equal(expected, a.AlertSet)
    End Sub

    <Fact>
    Public Sub PercentAlertMeasuresTheChangeFromItsBaseEitherWay()
        Dim s As New CStock("IBM")
        s.Price = 45
        ' Base 50 and price 45 is a fall of 10 percent, which counts as a change greater than 5;
        ' volume 55 against base 50 is also 10 percent, which is not at least 11.
        Dim a As New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Percents, 5, 50)
        Assert.Equal("Price change is greater than 5 Percents", a.GetAlert(s))
        Dim b As New CAlert(PropertyName.PropertyVolume, AlertOperator.ValueGreaterOrEquals, Measure.Percents, 11, 50)
        s.Volume = 55
        Assert.Equal("Volume change is NOT greater than 11 Percents or is NOT equal to it", b.GetAlert(s))
    End Sub

    <Fact>
    Public Sub AlertStaysSetUntilClearedOrEdited()
        Dim s As New CStock("GE")
        s.High = 20
        Dim a As New CAlert(PropertyName.PropertyHigh, AlertOperator.ValueGreater, Measure.Points, 15)
        ' High 20 beats 15 and sets the alert; the alert then stays set at High 10 until
        ' ClearAlert, after which 10 is judged afresh.
        a.GetAlert(s)
        s.High = 10
        Assert.Equal("High is greater than 15 Points", a.GetAlert(s))
        a.ClearAlert()
        Assert.Equal("High is NOT greater than 15 Points", a.GetAlert(s))
        s.High = 20
        ' While gEditAlerts is True, GetAlert returns an empty string and clears AlertSet even
        ' though 20 > 15; Finally resets the shared flag so that later jobs are not affected.
        gEditAlerts = True
        Try
            Assert.Equal(String.Empty, a.GetAlert(s))
            Assert.False(a.AlertSet)
        Finally
            gEditAlerts = False
        End Try
    End Sub

    <Fact>
    Public Sub AlertNamesGoBothWaysThroughTheEditAlertsLists()
        Dim a As New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 1)
        ' Each name that is parsed must print back unchanged; Measure.Parse also accepts
        ' lower-case text.
        For Each name As String In Split("Price|Volume|High|Low", "|")
            a.PropName.Parse(name)
            Assert.Equal(name, a.PropName.ToString)
        Next
        For Each name As String In Split("lower|lower or equals|equals|greater or equals|greater", "|")
            a.Operator.Parse(name)
            Assert.Equal(name, a.Operator.ToString)
        Next
        a.Measure.Parse("percents")
        Assert.Equal(Measure.Percents, a.Measure.Value)
    End Sub

    <Fact>
    Public Sub PortfoliosStocksAndAlertsAreSavedOnCloseAndReadAtTheNextStart()
        File.Delete(Path.Combine(ProgramFolder, "stocks.stw"))
        InitStocksAndPortfolios()
        Dim p1 As New CPortfolio
        p1.PortfolioName = "Tech"
        p1.AddStock("MSFT", 27.5, 10)
        p1.AddStock("IBM", 89.25, 4)
        Dim p2 As New CPortfolio
        p2.PortfolioName = "Oil"
        p2.AddStock("BP", 67.8, 7)
        gPortfolios.Add(p1, p1.ToString)
        gPortfolios.Add(p2, p2.ToString)
        gStocks.Item("IBM").Alerts.Add(New CAlert(PropertyName.PropertyLow, AlertOperator.ValueLowerOrEquals, Measure.Percents, 2.5, 80))

        ' DisposeStocksAndPortfolios writes stocks.stw and the second InitStocksAndPortfolios
        ' reads it back, so every check below tests a value that went through the file.
        DisposeStocksAndPortfolios()
        Assert.True(File.Exists(Path.Combine(ProgramFolder, "stocks.stw")))
        InitStocksAndPortfolios()

        Assert.Equal(2, gPortfolios.Count)
        Dim tech As CPortfolio = gPortfolios("Tech")
        Assert.Equal(2, tech.Stocks.Count)
        Assert.Equal(89.25, tech.Stocks("IBM").BasePrice)
        Assert.Equal(4L, tech.Stocks("IBM").Quantity)
        Assert.Equal(7L, CType(gPortfolios("Oil"), CPortfolio).Stocks("BP").Quantity)
        ' Alerts counts from one, so Alerts(1) is the first alert of IBM.
        Dim a As CAlert = gStocks.Item("IBM").Alerts(1)
        Assert.Equal(PropertyName.PropertyLow, a.PropName.Value)
        Assert.Equal(AlertOperator.ValueLowerOrEquals, a.Operator.Value)
        Assert.Equal(Measure.Percents, a.Measure.Value)
        Assert.Equal(2.5, a.Value)
        Assert.Equal(80.0, a.PercentValue)

        ' A stream one byte short fails on the last alert's last write, as a full disk does.
        gStocks.Item("BP").Alerts.Add(New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 70))
        Dim whole As New MemoryStream
        gStocks.Store(whole)
        ' New Byte(n) {} has n + 1 elements, so an upper bound of Length - 2 gives a buffer one
        ' byte short: 100 bytes stored make a 99-byte array. A MemoryStream over a fixed array
        ' cannot grow, so writing past its end throws NotSupportedException.
        Assert.Throws(Of NotSupportedException)(Sub() gStocks.Store(New MemoryStream(New Byte(CInt(whole.Length) - 2) {})))
        File.Delete(Path.Combine(ProgramFolder, "stocks.stw"))
    End Sub

    <Fact>
    Public Sub TrialRunsThirtyDaysFromTheFirstStartAndRegisterRefusesEveryKey()
        ' With no settings.txt, IsAccessGranted stores today as the first start, so RestDays is 30
        ' - 0 = 30.
        File.Delete(Path.Combine(ProgramFolder, "settings.txt"))
        Dim r As New cReg
        Assert.True(r.IsAccessGranted())
        Assert.Equal(30, r.RestDays)

        ' A first start 31 days back gives 30 - 31 = -1, which is clamped to 0. A new cReg is
        ' needed because CSettings reads the file only when it is constructed.
        Call New CSettings().SetValue("FirstStart", Date.Today.AddDays(-31).ToString("yyyy-MM-dd"))
        r = New cReg
        Assert.False(r.IsAccessGranted())
        Assert.Equal(0, r.RestDays)
        Assert.False(r.Register("ABCD-1234", "user@example.com", "User"))
        Assert.False(r.IsRegistered)
        Assert.Equal(String.Empty, r.RegisteredName)
        File.Delete(Path.Combine(ProgramFolder, "settings.txt"))
    End Sub

    <Fact>
    Public Sub SettingsKeepTheIntervalForTheNextStart()
        Call New CSettings().SetValue("Interval", "7")
        ' GetValue hands back the stored text "7", not a number; the Integer default 10 comes back
        ' only once the file is gone.
        Assert.Equal("7", New CSettings().GetValue("Interval", 10))
        File.Delete(Path.Combine(ProgramFolder, "settings.txt"))
        Assert.Equal(10, New CSettings().GetValue("Interval", 10))
    End Sub

    <Fact>
    Public Sub StopDownloadTimerEndsDownloadingAndRaisesDownloadStopped()
        Dim stocks As New CStocks
        Dim stopped As Boolean
        AddHandler stocks.DownloadStopped, Sub() stopped = True
        ' StartDownloadTimer(60) is enough to set Downloading; StopDownloadTimer clears it and
        ' raises DownloadStopped, which the lambda catches.
        stocks.StartDownloadTimer(60)
        Assert.True(stocks.Downloading)
        stocks.StopDownloadTimer()
        Assert.False(stocks.Downloading)
        Assert.True(stopped)
    End Sub

    <Fact>
    Public Sub DemoModeMakesUpQuotesWithoutAConnection()
        ' DemoMode is set before GetData so that the quotes are made up rather than downloaded.
        gStocks = New CStocks
        gStocks.DemoMode = True
        Dim s As CStock = gStocks.Add("XOM")
        gStocks.GetData()
        gStocks.GetData()
        Assert.True(s.Price > 0)
        Assert.True(s.High >= s.Low)
        Assert.True(s.Volume > 0)
    End Sub
End Class
