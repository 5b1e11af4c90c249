' Keeps a named list of stock holdings, each a CPortfolioItem that pairs a CStock from gStocks
' with a quantity and a purchase price, keyed by symbol in a VB Collection. AddStock and DelStock
' add and remove holdings. Removals call gStocks.FreeEmptyStocks and raise OnStockListChanged, and
' Load raises the same event. Store and Load write and read one binary layout on a shared stream:
' the portfolio writes its header, then hands the stream to each item in turn, so both sides must
' keep the same field order. The profitability functions sum quantity times base price, and
' quantity times the stock's current price, over all items.
Imports System.IO

Namespace BRAREREL.Stock

#Region "CPortfolio"

    Public Class CPortfolio
        Implements IDisposable, IStorable

#Region "Local data"
        Private m_Name As String = String.Empty
        ''' <summary>
        ''' Holds only CPortfolioItem objects keyed by stock symbol. The For Each loops below cast
        ''' each entry to CPortfolioItem, so any other type added through Stocks breaks them. A
        ''' second item with the same key makes Collection.Add throw.
        ''' </summary>
        Private m_Stocks As New Collection
#End Region

#Region "Public Events"
        Public Event OnStockListChanged()
#End Region

#Region "Public Properties"

        Public Property PortfolioName() As String
            Get
                Return Me.m_Name
            End Get
            Set(ByVal Value As String)
                Me.m_Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the live collection itself, so changes made through it skip OnStockListChanged
        ''' and gStocks.FreeEmptyStocks.
        ''' </summary>
        Public ReadOnly Property Stocks() As Collection
            Get
                Return Me.m_Stocks
            End Get
        End Property

#End Region

#Region "To String"
        Public Overrides Function ToString() As String
            Return Me.m_Name
        End Function
#End Region

#Region "Public Methods"
        Public Sub Dispose() Implements IDisposable.Dispose
            ' After this, any member that walks or changes the list throws NullReferenceException,
            ' because only Load creates a new list.
            Me.m_Stocks = Nothing
        End Sub

        ''' <summary>
        ''' Index is the 1-based position used by Collection.Remove; the overload below removes by
        ''' symbol key instead. Both call gStocks.FreeEmptyStocks after the removal and then raise
        ''' OnStockListChanged.
        ''' </summary>
        Public Sub DelStock(ByVal Index As Integer)
            Me.m_Stocks.Remove(Index)
            gStocks.FreeEmptyStocks()
            RaiseEvent OnStockListChanged()
        End Sub

        Public Sub DelStock(ByVal Key As String)
            Me.m_Stocks.Remove(Key)
            gStocks.FreeEmptyStocks()
            RaiseEvent OnStockListChanged()
        End Sub

        Public Function ContainsStock(ByRef aStock As CStock) As Boolean
            Dim i As CPortfolioItem
            For Each i In Me.m_Stocks
                ' Matches by symbol with String.CompareTo, a case-sensitive culture comparison,
                ' not by object identity. A different CStock instance with the same symbol
                ' therefore counts as contained.
                If (aStock.Symbol.CompareTo(i.Stock.Symbol) = 0) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Public Sub AddStock(ByVal Symbol As String, ByVal BasePrice As Double, ByVal Quantity As Integer)
            Dim item As New CPortfolioItem
            With item
                .BasePrice = BasePrice
                .Quantity = Quantity
                ' The stock object is looked up with gStocks.Item, whereas Load obtains it through
                ' gStocks.Add.
                .Stock = gStocks.Item(Symbol)
            End With
            ' The symbol becomes the key, which DelStock(Key) relies on; adding the same symbol
            ' twice throws. No event is raised here, unlike DelStock and Load.
            Me.m_Stocks.Add(item, Symbol)
        End Sub
#End Region

#Region "IStorable"
        ''' <summary>
        ''' Layout: name string, Int32 count, then that many item records. A failure is passed on
        ''' to the caller.
        ''' </summary>
        Public Sub Load(ByVal s As System.IO.Stream) Implements IStorable.Load
            Dim br As BinaryReader
            Try
                br = New BinaryReader(s)
                With br
                    Me.m_Name = .ReadString
                    ' The old list is replaced before any item is read, so a stream that fails
                    ' part-way leaves the new name and only the items read so far.
                    Me.m_Stocks = New Collection
                    Dim stockcount As Integer = .ReadInt32
                    Dim i As Integer
                    For i = 1 To stockcount
                        Dim item As New CPortfolioItem
                        ' Each item reads its own record from the same stream, right after the
                        ' count. Its symbol then keys the collection.
                        item.Load(s)
                        Me.m_Stocks.Add(item, item.Stock.Symbol)
                    Next
                    RaiseEvent OnStockListChanged()
                End With
            Catch ex As Exception
                Throw
            Finally
                ' The reader is dropped, not disposed, because disposing a BinaryReader closes the
                ' underlying stream, which the caller and the items still use.
                br = Nothing
            End Try
        End Sub

        Public Sub Store(ByVal s As System.IO.Stream) Implements IStorable.Store
            Dim bw As BinaryWriter
            Try
                bw = New BinaryWriter(s)
                With bw
                    .Write(Me.m_Name)
                    ' Written as Int32 (Collection.Count is Integer) to match ReadInt32 in Load.
                    .Write(Me.m_Stocks.Count)
                    Dim item As CPortfolioItem
                    For Each item In Me.m_Stocks
                        item.Store(s)
                    Next
                End With
            Catch ex As Exception
                Throw
            Finally
                ' Flush also flushes the underlying stream. The writer is then dropped rather than
                ' disposed, so the stream stays open for the caller.
                bw.Flush()
                bw = Nothing
            End Try
        End Sub

#End Region

#Region "Profitability"
        ''' <summary>
        ''' E.g. 10 shares at 20.5 and 5 at 90 give 205 + 450 = 655. An empty portfolio returns 0.
        ''' </summary>
        Public Function BaseCost() As Double
            Dim total As Double = 0
            Dim i As CPortfolioItem
            For Each i In Me.Stocks
                total += i.BasePrice * i.Quantity
            Next
            Return total
        End Function

        ''' <summary>
        ''' Same sum as BaseCost but using each stock's current Price; 10 at 22 and 5 at 100.1 give
        ''' 220 + 500.5 = 720.5.
        ''' </summary>
        Public Function CurrentPrice() As Double
            Dim i As CPortfolioItem
            Dim total As Double = 0
            For Each i In Me.Stocks
                total += i.Stock.Price * i.Quantity
            Next
            Return total
        End Function

        ''' <summary>
        ''' Negative when the holdings are worth less than they cost; with the figures above, 720.5
        ''' - 655 = 65.5.
        ''' </summary>
        Public Function Gain() As Double
            Dim currentcost As Double = Me.CurrentPrice
            Dim cost As Double = Me.BaseCost
            Return currentcost - cost
        End Function

        ''' <summary>
        ''' E.g. cost 655 and current value 720.5 give 65.5 / 655 * 100 = 10. Returns 0 when the
        ''' current value or the cost is zero or less.
        ''' </summary>
        Public Function GainPercent() As Double
            Dim currentcost As Double = Me.CurrentPrice
            Dim cost As Double = Me.BaseCost
            If (currentcost > 0 AndAlso cost > 0) Then
                Return (currentcost - cost) / cost * 100
            Else
                Return 0
            End If
        End Function
#End Region

    End Class

#End Region

#Region "CPortfolioItem"

    ''' <summary>
    ''' One holding: the CStock, the quantity held and the price paid per share. Store writes all
    ''' three and Load reads them back.
    ''' </summary>
    Public Class CPortfolioItem
        Implements IStorable

#Region "Local data"
        ''' <summary>
        ''' A Long, so it is stored as Int64 even though AddStock only passes Integer values.
        ''' </summary>
        Private m_Quantity As Long
        Private m_BasePrice As Double
        Private m_Stock As CStock
#End Region

#Region "Public Properties"

        Public Property Quantity() As Long
            Get
                Return Me.m_Quantity
            End Get
            Set(ByVal Value As Long)
                Me.m_Quantity = Value
            End Set
        End Property

        Public Property BasePrice() As Double
            Get
                Return Me.m_BasePrice
            End Get
            Set(ByVal Value As Double)
                Me.m_BasePrice = Value
            End Set
        End Property

        Public Property Stock() As CStock
            Get
                Return Me.m_Stock
            End Get
            Set(ByVal Value As CStock)
                Me.m_Stock = Value
            End Set
        End Property

#End Region

#Region "IStorable"
        ''' <summary>
        ''' Record layout: Int64 quantity, Double price, symbol string. A failure is passed on to
        ''' the portfolio that reads the item.
        ''' </summary>
        Public Sub Load(ByVal s As System.IO.Stream) Implements IStorable.Load
            Dim br As BinaryReader
            Try
                br = New BinaryReader(s)
                With br
                    Me.m_Quantity = .ReadInt64
                    Me.m_BasePrice = .ReadDouble
                    ' The symbol string comes last and is passed to gStocks.Add, and the CStock it
                    ' returns becomes this item's stock.
                    Me.m_Stock = gStocks.Add(.ReadString)
                End With
            Catch ex As Exception
                Throw
            Finally
                br = Nothing
            End Try
        End Sub

        Public Sub Store(ByVal s As System.IO.Stream) Implements IStorable.Store
            Dim bw As BinaryWriter
            Try
                bw = New BinaryWriter(s)
                With bw
                    .Write(Me.m_Quantity)
                    .Write(Me.m_BasePrice)
                    ' Field order must match Load: quantity, base price, then symbol. m_Stock must
                    ' be set, or reading its Symbol throws.
                    .Write(Me.m_Stock.Symbol)
                End With
            Catch ex As Exception
                Throw
            Finally
                ' Dropped, not disposed, so the portfolio's stream stays open for the next item.
                bw = Nothing
            End Try
        End Sub
#End Region

    End Class

#End Region

End Namespace
