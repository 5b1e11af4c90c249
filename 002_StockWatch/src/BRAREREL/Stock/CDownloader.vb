' Keeps a keyed set of stock quotes and refreshes them either from a CSV quote service or, in demo
' mode, with random price moves, and saves and restores them through binary streams. CStocks holds
' each CStock in a Collection keyed by symbol; GetData rebuilds the request URL from those
' symbols, parses one CSV line per stock, and writes each value through the CStock setters. Those
' setters push prices and quote times into 100-slot history buffers, and Notify then raises
' OnChange. A Windows Forms timer drives GetData through TimerDownload, and a lock flag makes a
' tick that arrives during a running download do nothing. YahooFormats supplies the
' locale-independent number parsing and quote-time conversion the classes use.
Namespace BRAREREL.Stock

Public Module YahooFormats

    ''' <summary>
    ''' Strips double quotes, splits the date on '/' as month/day/year and the time on ':', then
    ''' converts the 12-hour clock: for '2:00pm' the hour 2 becomes 14 and the minutes come from the
    ''' first two characters after the colon. A 12 with 'pm' stays 12, and a 12 without 'pm' becomes
    ''' hour 0. Any parse or index failure returns Date.MinValue instead of throwing.
    ''' </summary>
    Public Function ConvertYahooRTTime(ByVal SDate As String, ByVal STime As String) As Date
        'Time format: 2:00pm
        'Date format: "9/28/2001"
        Dim ST() As String
        Dim sDT() As String
        Dim DDate As Date
        Dim Dsec(1) As Integer
        Try
            ST = Split(Replace(SDate, Chr(34), ""), "/")
            sDT = Split(Replace(STime, Chr(34), ""), ":")
            Dsec(0) = Integer.Parse(sDT(0))
            If Mid(sDT(1), 3, 2) = "pm" Then
                'make 24
                If Dsec(0) <> 12 Then Dsec(0) = Dsec(0) + 12
            ElseIf Dsec(0) = 12 Then
                Dsec(0) = 0
            End If
            Dsec(1) = Integer.Parse(Mid(sDT(1), 1, 2))
            ' DateSerial takes year, month, day, so the third date part goes first; the string
            ' parts are converted implicitly.
            DDate = DateSerial(ST(2), ST(0), ST(1))
            DDate = DDate.AddHours(Dsec(0))
            DDate = DDate.AddMinutes(Dsec(1))
            Return DDate
        Catch ex As Exception
            Return Date.MinValue
        End Try
    End Function
    ''' <summary>
    ''' The decimal separator is read once from how 0.1 is formatted (its second character) and kept
    ''' in the Static variable for later calls. Every '.' in the input is then replaced with it, so
    ''' '25.30' parses as 25.3 under a comma culture too. Unparsable or Nothing input returns 0.
    ''' </summary>
    Public Function StrToNumber(ByRef Str As String) As Double
        Static mSeparator As String = String.Empty
        'Locale independant str to double
        Try
            If mSeparator.Length = 0 Then
                mSeparator = Mid(CStr(0.1D), 2, 1)
            End If
            Return Double.Parse(Str.Replace(".", mSeparator))
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Module

Partial Public Class CStocks
    Implements IDisposable, IStorable
    ''' <summary>
    ''' Stocks keyed by ticker symbol; Exists, Add, GetData and FreeEmptyStocks all look stocks up
    ''' or remove them by that key.
    ''' </summary>
    Private mCol As Collection
    Private m_Thread As System.Threading.Thread
    ''' <summary>
    ''' Set by StartDownloadTimer and cleared by StopDownloadData; while it is True, Add rebuilds
    ''' the URL so a new symbol joins the next request.
    ''' </summary>
    Private m_Downloading As Boolean
    ''' <summary>
    ''' Re-entrancy flag for TimerDownload; the failure branches in GetData also clear it.
    ''' </summary>
    Private m_timerLocked As Boolean
    ''' <summary>
    ''' StopDownloadData polls this until it is True before dropping the thread reference.
    ''' </summary>
    Private m_ThreadDone As Boolean
    Private m_SleepInterval As Integer
    Private m_URL As String
    Private m_Cycles As Long
    Public Event DownloadStopped()
    Public Event DownloadStarted()
    Public Event DataUpdated()
    Public Event OnStartQuery()
    Public Event OnEndQuery()
    Private WithEvents m_Timer As Windows.Forms.Timer
    Private m_demoMode As Boolean = False

    Public ReadOnly Property Downloading() As Boolean
        Get
            Return m_Downloading
        End Get
    End Property
    Public Property DemoMode() As Boolean
        Get
            Return m_demoMode
        End Get
        Set(ByVal Value As Boolean)
            m_demoMode = Value
        End Set
    End Property
    Public ReadOnly Property Items() As Collection
        Get
            Return mCol
        End Get
    End Property
    Public Sub New()
        mCol = New Collection
    End Sub
    ''' <summary>
    ''' An unknown ticker is created and added through Add, so this returns a stock for any symbol.
    ''' </summary>
    Public Function Item(ByVal Ticker As String) As CStock
        Return Add(Ticker)
    End Function
    ''' <summary>
    ''' A Collection lookup by a missing key throws, so that exception is turned into False.
    ''' </summary>
    Public Function Exists(ByVal Ticker As String) As Boolean
        Try
            Return Not mCol(Ticker) Is Nothing
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A known ticker returns the existing stock, so adding a symbol twice leaves one entry.
    ''' </summary>
    Public Function Add(ByVal Ticker As String) As CStock
        If Exists(Ticker) Then
            Return mCol(Ticker)
        Else
            Dim Aux As New CStock(Ticker)
            mCol.Add(Aux, Ticker)
            If m_Downloading Then
                PrepareURL()
            End If
            Return Aux
        End If
    End Function
    ''' <summary>
    ''' Stops any running download before releasing the collection reference.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Downloading Then
            StopDownloadData()
        End If
        mCol = Nothing
    End Sub

    ''' <summary>
    ''' Live mode raises OnStartQuery, downloads with a 5-second timeout and updates matching
    ''' stocks. Demo mode makes up a move for every stock instead. OnEndQuery is raised at the end
    ''' in both modes.
    ''' </summary>
    Public Sub GetData()
        ' -----------------------------------------------
        ' ACTION:       Downloads a information from URL
        ' -----------------------------------------------
        Dim objResponse As System.Net.WebResponse
        Dim objRequest As System.Net.WebRequest
        Dim strResult As String
        Dim srReadStream As System.IO.StreamReader
        If Not m_demoMode Then
            PrepareURL()
            RaiseEvent OnStartQuery()
            Try
                ' Create the request object.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                objRequest = System.Net.WebRequest.Create(m_URL)
                objRequest.Timeout = 5000
                ' Get the response object.
                objResponse = objRequest.GetResponse()
                ' The stream to download.
                srReadStream = New IO.StreamReader(objResponse.GetResponseStream())
                strResult = srReadStream.ReadToEnd()
            Catch ex As Net.WebException
                ' Both failure branches show a message box, clear m_timerLocked and call
                ' StopDownloadTimer.
                MsgBox("Internet connection failure: " & Chr(13) & Chr(10) & ex.ToString)
                m_timerLocked = False

                StopDownloadTimer()
            Catch ex As Exception
                MsgBox("Download exception: " & Chr(13) & Chr(10) & ex.Message)
                m_timerLocked = False
                StopDownloadTimer()
            Finally
                ' Without this call the connection is kept open and multipule calls to this
                ' function cause Visual Basic to think it has worked through it's connect limit
                ' and will refuse to let any further downloads be performed.
                If Not srReadStream Is Nothing Then
                    srReadStream.Close()
                End If
                srReadStream = Nothing
                If Not objResponse Is Nothing Then
                    objResponse.Close()
                End If
                objResponse = Nothing
                objRequest = Nothing
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
            Dim L As String
            Dim A() As String
            Dim St As CStock
            Dim i As Integer
            Dim Aux() As String
            ' Each response line holds one stock's comma-separated fields, and the loop stops at
            ' the first line that does not split into exactly 11 parts. A trailing empty line
            ' splits into one part, so it ends the loop.
            Aux = Split(strResult, Chr(13) & Chr(10))
            For i = 0 To Aux.Length - 1
                L = Aux(i)
                A = L.Split(",")
                If A.Length <> 11 Then
                    Exit For
                End If
                ' The symbol field arrives in double quotes, which are stripped to form the
                ' collection key.
                St = mCol(A(0).Replace("""", ""))
                If Not St Is Nothing Then
                    With St
                        ' Fields by position: 1 price, 2 and 3 quote date and time, 4 change, 5
                        ' open, 6 high, 7 low, 8 volume, 9 bid, 10 ask. Assigning Price and
                        ' YahooDate also shifts each into its history buffer.
                        .Price = StrToNumber(A(1))
                        .High = StrToNumber(A(6))
                        .Open = StrToNumber(A(5))
                        .Low = StrToNumber(A(7))
                        .Net = StrToNumber(A(4))
                        .Volume = StrToNumber(A(8))
                        .YahooDate = ConvertYahooRTTime(A(2), A(3))
                        .LastUpdate = Date.Now
                        .Bid = StrToNumber(A(9))
                        .Ask = StrToNumber(A(10))
                        .Notify()
                    End With 'St
                End If
            Next
        Else
            'demo mode
            Dim St As CStock, P As Single
            Dim i As Integer
            For Each St In mCol
                ' Randomize reseeds from the system timer before each stock.
                Randomize()
                With St
                    ' Net is a random move in [-1, 1), and a positive move below 0.2 is flattened
                    ' to zero. When the price is less than ten times the move's size, the move is
                    ' made positive: Price 3 with Net -0.5 gives 3 < 5, so Net becomes 0.5.
                    .Net = (Rnd() * 2) - 1
                    If .Net > 0 And .Net < 0.2 Then .Net = 0
                    If (.Price < Math.Abs(.Net * 10)) Then .Net = Math.Abs(.Net)
                    ' The last Data entry is the newest stored price. Zero means no history yet, so
                    ' the move is applied to Price.
                    If St.Data(CStock.BufferSize - 1) = 0 Then
                        ' This branch also covers a stock just read by Load, whose Price was
                        ' restored without filling the buffer.
                        .Price = .Price + .Net
                    Else
                        .Price = St.Data(CStock.BufferSize - 1) + .Net
                    End If
                    ' Bid and ask sit half the move's size below and above the new price, so the
                    ' spread equals the absolute value of Net.
                    .Bid = .Price - Math.Abs(.Net / 2)
                    .Ask = .Price + Math.Abs(.Net / 2)
                    'algo to get hi/low

                    P = .Data(0)
                    For i = 1 To CStock.BufferSize - 1
                        If .Data(i) > 0 Then
                            If P < .Data(i) Then
                                P = .Data(i)
                            End If
                        End If
                    Next
                    .High = P

                    ' Low keeps the smallest positive entry; with no positive entry it stays
                    ' positive infinity.
                    P = Single.PositiveInfinity
                    For i = 0 To CStock.BufferSize - 1
                        If .Data(i) > 0 Then
                            If P > .Data(i) Then
                                P = .Data(i)
                            End If
                        End If
                    Next
                    .Low = P

                    'get first valid price
                    P = .Data(0)
                    For i = 0 To CStock.BufferSize - 1
                        If .Data(i) > 0 Then
                            P = .Data(i)
                            Exit For
                        End If
                    Next

                    .Open = P
                    ' A first update picks a random volume of up to about ten million; later
                    ' updates add at most 100.
                    If .Volume = 0 Then
                        .Volume = Math.Round(Rnd() * 10000000)
                    Else
                        .Volume += Math.Round(Rnd() * 100)
                    End If
                    .LastUpdate = Date.Now
                    .YahooDate = Date.Now
                    .Notify()
                End With
            Next
        End If
        RaiseEvent OnEndQuery()
    End Sub
    ''' <summary>
    ''' Joins all symbols with "+", e.g. "MSFT+IBM". With no stocks the list is empty.
    ''' </summary>
    Private Sub PrepareURL()
        Dim Aux As String
        Aux = ""
        Dim St As CStock
        For Each St In mCol
            Aux &= "+" & St.Symbol
        Next
        ' Mid(Aux, 2) drops the leading '+'; the f parameter fixes the field order that GetData
        ' expects.
        m_URL = "http://finance.yahoo.com/d/quotes.csv?f=sl1d1t1c1ohgvba&e=.csv&s=" & Mid(Aux, 2)
    End Sub
    ''' <summary>
    ''' A running download is stopped first, then the interval in seconds is stored and a new thread
    ''' started.
    ''' </summary>
    Public Sub StartDownloadData(ByVal SecordsInverval As Integer)
        If m_Downloading Then
            StopDownloadData()
        End If
        m_SleepInterval = SecordsInverval
        m_Thread = New System.Threading.Thread(AddressOf ThreadingDownload)
        m_Thread.Start()
        RaiseEvent DownloadStarted()
    End Sub
    ''' <summary>
    ''' Clears m_Downloading and blocks the caller, checking every 250 ms, until m_ThreadDone is
    ''' True. DownloadStopped is raised from Finally, so it fires even when nothing was downloading.
    ''' </summary>
    Public Sub StopDownloadData()
        Try
            If m_Downloading Then
                m_Downloading = False
                While (Not m_ThreadDone)
                    System.Threading.Thread.Sleep(250)
                End While
                m_Thread = Nothing
            End If
        Catch ex As Exception
        Finally
            RaiseEvent DownloadStopped()
        End Try
    End Sub
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, so a tick can arrive while a message box
    ''' inside GetData pumps messages; the lock makes that tick do nothing. DataUpdated fires only
    ''' when GetData returns without throwing, and Finally releases the lock either way.
    ''' </summary>
    Private Sub TimerDownload()
        If Not m_timerLocked Then
            Try
                m_timerLocked = True
                GetData()
                RaiseEvent DataUpdated()
            Finally
                m_timerLocked = False
            End Try
        End If

    End Sub
    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Timer.Tick
        TimerDownload()
    End Sub

    ''' <summary>
    ''' Does nothing while an enabled timer exists. Interval is in seconds and is converted to
    ''' milliseconds, so 30 gives 30000.
    ''' </summary>
    Public Sub StartDownloadTimer(ByVal Interval As Integer)
        If m_Timer Is Nothing OrElse Not m_Timer.Enabled Then
            m_Downloading = True
            m_Timer = New System.Windows.Forms.Timer
            m_Timer.Interval = Interval * 1000
            m_timerLocked = False
            m_Timer.Enabled = True
            RaiseEvent DownloadStarted()
        End If
    End Sub
    ''' <summary>
    ''' Replaces the whole collection with an Int32 count followed by that many stocks, each read
    ''' from the same stream and keyed by symbol. Any exception stops reading silently and keeps the
    ''' stocks read so far.
    ''' </summary>
    Public Sub Load(ByVal s As System.IO.Stream) Implements IStorable.Load
        Dim Bin As System.IO.BinaryReader
        Try
            'loads from s
            Bin = New System.IO.BinaryReader(s)
            mCol = New Collection
            Dim N As Integer
            Dim i As Integer
            Dim St As CStock
            N = Bin.ReadInt32
            For i = 1 To N
                St = New CStock
                St.Load(s)
                mCol.Add(St, St.Symbol)
            Next
        Catch ex As Exception
        Finally
            Bin = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Stocks that no portfolio holds are dropped before writing, so the count matches the stocks
    ''' that follow in the layout Load reads. Errors are rethrown after the writer is flushed.
    ''' </summary>
    Public Sub Store(ByVal s As System.IO.Stream) Implements IStorable.Store
        'stores in s
        Dim Bin As System.IO.BinaryWriter
        Dim St As CStock
        Try
            FreeEmptyStocks()
            Bin = New System.IO.BinaryWriter(s)
            Bin.Write(mCol.Count)
            For Each St In mCol
                St.Store(s)
            Next
        Catch ex As Exception
            Throw
        Finally
            Bin.Flush()
            Bin = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Removes every stock that no portfolio in gPortfolios contains, checking portfolios until one
    ''' holds the stock.
    ''' </summary>
    Public Sub FreeEmptyStocks()
        Dim B As Boolean
        Dim S As CStock
        Dim P As CPortfolio
        For Each S In mCol
            B = True
            For Each P In gPortfolios
                If P.ContainsStock(S) Then
                    B = False
                    Exit For
                End If
            Next P
            If B Then
                'retired
                mCol.Remove(S.Symbol)
                S = Nothing
            End If
        Next S
    End Sub
End Class
''' <summary>
''' Quote values for one symbol plus 100-slot price and quote-time histories, oldest at index 0 and
''' newest at the last index; price slots still at zero were never filled.
''' </summary>
Public Class CStock
    Implements IStorable
    Public Const BufferSize As Integer = 100
    Public Event OnChange()
    Public Symbol As String
    Public LastUpdate As Date 'last update date/hour (PC time)
    Private m_YahooDate As Date

    Private m_Price As Double
    Public Net As Double
    Public Open As Double
    Public High As Double
    Public Volume As Double
    Public Low As Double
    Public Bid As Double
    Public Ask As Double
    Private m_Data(0 To BufferSize - 1) As Single
    Private m_YahooDates(0 To BufferSize - 1) As Date
    Private m_Alerts As Collection
    ''' <summary>
    ''' Net 2 on Price 50 gives 2 / 0.5 = 4. With Price 0 the Double division yields infinity or NaN
    ''' instead of throwing.
    ''' </summary>
    Public ReadOnly Property NetPercent() As Double
        Get
            Return (Net / (m_Price / 100))
        End Get
    End Property
    ''' <summary>
    ''' Each assignment, even of the same value, shifts the history one slot toward index 0 and
    ''' discards the oldest; Load writes m_Price directly, which leaves the history untouched.
    ''' </summary>
    Public Property Price() As Double
        Get
            Return m_Price
        End Get
        Set(ByVal Value As Double)
            m_Price = Value
            Dim i As Integer
            For i = 0 To BufferSize - 2
                m_Data(i) = m_Data(i + 1)
            Next
            m_Data(BufferSize - 1) = Value
        End Set
    End Property
    ''' <summary>
    ''' Same shifting history as Price, applied to quote times.
    ''' </summary>
    Public Property YahooDate() As Date
        Get
            Return m_YahooDate
        End Get
        Set(ByVal Value As Date)
            m_YahooDate = Value
            Dim i As Integer
            For i = 0 To BufferSize - 2
                m_YahooDates(i) = m_YahooDates(i + 1)
            Next
            m_YahooDates(BufferSize - 1) = Value
        End Set
    End Property

    Public ReadOnly Property YahooDates() As Date()
        Get
            Return m_YahooDates
        End Get
    End Property
    ''' <summary>
    ''' Returns the buffer itself, so callers see later updates; demo mode in GetData reads it to
    ''' derive high, low and open.
    ''' </summary>
    Public ReadOnly Property Data() As Single()
        Get
            Return m_Data
        End Get
    End Property
    ''' <summary>
    ''' Created on first access, so callers never receive Nothing.
    ''' </summary>
    Public ReadOnly Property Alerts() As Collection
        Get
            If m_Alerts Is Nothing Then
                m_Alerts = New Collection
            End If
            Return m_Alerts
        End Get
    End Property
    Public Sub Notify()
        RaiseEvent OnChange()
    End Sub
    Public Sub New()

    End Sub
    Public Sub New(ByVal Symbol As String)
        Me.Symbol = Symbol
    End Sub
    ''' <summary>
    ''' Fetches one quote with a 5-second timeout and parses the second comma-separated field. An
    ''' empty or Nothing symbol, a network error or a short response falls through to the default
    ''' return value 0.
    ''' </summary>
    Public Function GetCurrentPrice() As Double
        Dim objRequest As System.Net.WebRequest
        Dim objResponse As System.Net.WebResponse
        Try
            If Symbol.Length > 0 Then
                ' Create the request object.
                objRequest = System.Net.WebRequest.Create("http://finance.yahoo.com/d/quotes.csv?f=sl1d1t1c1ohgv&e=.csv&s=" & Symbol)
                objRequest.Timeout = 5000
                ' Get the response object.
                objResponse = objRequest.GetResponse()
                ' The stream to download.
                Dim s() As String
                s = Split(New IO.StreamReader(objResponse.GetResponseStream()).ReadToEnd(), ",")
                Return StrToNumber(s(1))
            End If
        Catch ex As Exception
        Finally
            ' Without this call the connection is kept open and multipule calls to this
            ' function cause Visual Basic to think it has worked through it's connect limit
            ' and will refuse to let any further downloads be performed.
            If Not objResponse Is Nothing Then
                objResponse.Close()
            End If
            objResponse = Nothing
            objRequest = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads fields in the order Store writes them. YahooDate goes through its setter and is pushed
    ''' into the quote-time history, while m_Price is set directly. Each alert is built with fixed
    ''' constructor arguments before A.Load reads from the stream.
    ''' </summary>
    Public Sub Load(ByVal s As System.IO.Stream) Implements IStorable.Load
        'loads from s
        Dim Bin As System.IO.BinaryReader
        Try
            Bin = New System.IO.BinaryReader(s)
            Symbol = Bin.ReadString
            LastUpdate = Date.Parse(Bin.ReadString)
            YahooDate = Date.Parse(Bin.ReadString)
            m_Price = Bin.ReadDouble
            Net = Bin.ReadDouble
            Open = Bin.ReadDouble
            High = Bin.ReadDouble
            Volume = Bin.ReadDouble
            Low = Bin.ReadDouble
            Bid = Bin.ReadDouble
            Ask = Bin.ReadDouble
            Dim N As Integer
            Dim i As Integer
            Dim A As CAlert
            N = Bin.ReadInt32
            m_Alerts = New Collection

            For i = 1 To N
                A = New CAlert(PropertyName.PropertyPrice, AlertOperator.ValueGreater, Measure.Points, 0.0#, 1.0#)
                A.Load(s)
                m_Alerts.Add(A)
            Next
        Catch ex As Exception
        Finally
            Bin = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Dates are written as short date strings, so the time of day is not kept. Me.Alerts is read
    ''' before the loop so that m_Alerts exists even when no alert was ever added.
    ''' </summary>
    Public Sub Store(ByVal s As System.IO.Stream) Implements IStorable.Store
        'stores in s
        Dim Bin As System.IO.BinaryWriter
        Dim a As CAlert
        Try
            Bin = New System.IO.BinaryWriter(s)
            Bin.Write(Symbol)
            Bin.Write(LastUpdate.ToShortDateString)
            Bin.Write(YahooDate.ToShortDateString)
            Bin.Write(m_Price)
            Bin.Write(Net)
            Bin.Write(Open)
            Bin.Write(High)
            Bin.Write(Volume)
            Bin.Write(Low)
            Bin.Write(Bid)
            Bin.Write(Ask)
            Dim N As Integer
            N = Me.Alerts.Count
            Bin.Write(N)
            For Each a In m_Alerts
                a.Store(s)
            Next
        Catch ex As Exception
            Throw
        Finally
            If Not Bin Is Nothing Then
                Bin.Flush()
                Bin = Nothing
            End If
        End Try
    End Sub
End Class
End Namespace
