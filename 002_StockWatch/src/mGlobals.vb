Imports System.Reflection
Imports System.IO
Module mGlobals
    Public gEditAlerts As Boolean = False
    Public gPortfolios As Collection
    Public gStocks As BRAREREL.Stock.CStocks
    Public gMainForm As frmMain

    Public Sub InitStocksAndPortfolios()
        Dim br As BinaryReader
        Dim fs As FileStream
        Try
            gStocks = New BRAREREL.Stock.CStocks()
            gPortfolios = New Collection()

            Dim folder As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
            ' On a first run there is no file, so FileMode.Open throws FileNotFoundException, and
            ' the globals stay as the new empty collections.
            fs = New FileStream(folder & "\stocks.stw", FileMode.Open)

            gStocks.Load(fs)

            ' The reader wraps the same stream, so the count is read from the position where
            ' gStocks.Load stopped.
            br = New BinaryReader(fs)
            Dim PortfolioCount As Integer = br.ReadInt32()
            Dim i As Integer
            For i = 1 To PortfolioCount
                Dim p As BRAREREL.Stock.CPortfolio = New BRAREREL.Stock.CPortfolio()
                p.Load(fs)
                ' Each portfolio is keyed by its ToString text, and a repeated key makes
                ' Collection.Add throw, which ends loading with a message box.
                gPortfolios.Add(p, p.ToString)
            Next
        Catch ex As FileNotFoundException

        Catch ex As EndOfStreamException

        Catch ex As Exception
            MsgBox("InitStocksAndPortfolios: " & ex.Message)
        Finally
            If Not br Is Nothing Then
                br.Close()
                br = Nothing
            End If
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Sub
    Public Sub DisposeStocksAndPortfolios()
        Dim bw As BinaryWriter
        Dim fs As FileStream
        Try
            Dim folder As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
            ' FileMode.Create truncates any existing file, so the whole state is rewritten each
            ' time.
            fs = New FileStream(folder & "\stocks.stw", FileMode.Create)

            gStocks.Store(fs)

            bw = New BinaryWriter(fs)
            Dim PortfolioCount As Integer = gPortfolios.Count()
            ' Writing an Integer emits 4 bytes, which matches the ReadInt32 used when loading.
            bw.Write(PortfolioCount)

            Dim i As Integer
            ' Visual Basic Collection indexes start at 1.
            For i = 1 To PortfolioCount
                Dim p As BRAREREL.Stock.CPortfolio = CType(gPortfolios.Item(i), BRAREREL.Stock.CPortfolio)
                p.Store(fs)
            Next

            ' The globals are cleared only after every write succeeds; if an exception occurs they
            ' keep their contents.
            gPortfolios = Nothing
            gStocks = Nothing
        Catch ex As Exception
            MsgBox("DisposeStocksAndPortfolios: " + ex.Message)
        Finally
            If Not bw Is Nothing Then
                bw.Close()
                bw = Nothing
            End If
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Sub
End Module
