''' <summary>
''' The live jobs against the stand-in quote server, which test.sh starts and names in http_proxy.
''' </summary>
Public Class ServerTests

    <Fact>
    Public Sub GetDataFillsEachStocksQuoteFromTheQuoteServer()
        ' GetData runs once on the fresh, empty list, which must not throw, and again after two
        ' symbols are added so that both get their quotes.
        gStocks = New CStocks
        gStocks.GetData()
        Dim msft As CStock = gStocks.Add("MSFT")
        Dim ibm As CStock = gStocks.Add("IBM")
        gStocks.GetData()
        For Each s As CStock In New CStock() {msft, ibm}
            Assert.True(s.Price > 0)
            Assert.True(s.Open > 0)
            ' InRange takes the low bound first, so the check is Low <= Price <= High with both
            ' ends included.
            Assert.InRange(s.Price, s.Low, s.High)
            Assert.Equal(Date.Today, s.YahooDate.Date)
        Next
    End Sub

    <Fact>
    Public Sub GetCurrentPriceGivesBuyStockItsBasePrice()
        Dim f As New frmAddTicker
        f.txtTicker.Text = "IBM"
        ' The click handler gets Nothing for both its sender and its event arguments.
        ViewTests.CallPrivate(f, "btnUseCurrent_Click", Nothing, Nothing)
        Assert.True(Double.Parse(f.txtBasePrice.Text) > 0)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub CompanySearchListsTheCompaniesThatMatch()
        Dim f As New frmTickerInfo
        f.SearchString = "ms"
        ViewTests.CallPrivate(f, "frmTickerInfo_Activated", Nothing, Nothing)
        Assert.Equal("MSFT", f.cbTickers.SelectedItem)
        Assert.Contains("Microsoft", f.lblName.Text)
        Assert.Contains("Address: ", f.txtDescription.Text)
        ' The raw reply holds records split by %%% and fields split by ###; each record must have
        ' five fields and carry the search text, in any case, in its first or second field.
        For Each record As String In Split(New getCompanyInfoLink.Service1().getCompanyInfo("%ms%", "12345"), "%%%")
            Dim fields() As String = Split(record, "###")
            Assert.Equal(5, fields.Length)
            Assert.Contains("ms", (fields(0) & fields(1)).ToLower)
        Next
        f.Dispose()
    End Sub
End Class
