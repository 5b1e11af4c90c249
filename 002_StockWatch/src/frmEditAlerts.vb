' Lets the user pick a stock symbol and edit that stock's alert rules in a four-column flex grid,
' with one row per alert plus a trailing blank row. Choosing a symbol rebuilds the grid from the
' stock's Alerts collection. Moving into the blank row appends a default alert to both the
' collection and the grid, and each committed cell edit is written back into the matching alert
' object. Grid row r maps to collection index r + 1 throughout, and the buttons and grid are laid
' out around the soft input panel.
Imports C1.Win.C1FlexGrid
Imports Microsoft.WindowsCE.Forms
Imports StockWatch.BRAREREL
Public Class frmEditAlerts

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' LoadStocks must follow InitializeComponent because it fills cbStocks; selecting the
        ' first symbol raises SelectedIndexChanged, which builds the grid.
        LoadStocks()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub LoadStocks()
        Dim Stock As Stock.CStock

        cbStocks.Items.Clear()
        For Each Stock In gStocks.Items
            cbStocks.Items.Add(Stock.Symbol)
        Next
        ' With no stocks nothing is selected, so the grid is never filled.
        If cbStocks.Items.Count > 0 Then
            cbStocks.SelectedItem = cbStocks.Items(0)
        End If
    End Sub

    Private Sub UpdateStockAlerts()
        Dim Stock As Stock.CStock
        Dim Alert As Stock.CAlert
        Dim N As Integer
        Dim I As Integer
        With fgAlerts
            .Redraw = False
            ' With the cursor at -1, the BeforeRowColChange handler's N > -1 test fails, so no
            ' alert is appended while rows are rebuilt.
            .Row = -1
            .Col = -1
            .Cols.Fixed = 0
            .Rows.Fixed = 0
            .Cols.Count = 4
            .Rows.Count = 0
            With .Cols(0)
                .DataType = GetType(System.String)
                ' These texts are what AfterEdit hands to the Parse methods when a combo cell is
                ' edited.
                .ComboList = "Price|Volume|High|Low"
                .Width = 60
            End With
            With .Cols(1)
                .DataType = GetType(System.String)
                .ComboList = "lower|lower or equals|equals|greater or equals|greater"
                .Width = 110
            End With
            With .Cols(2)
                .DataType = GetType(System.Decimal)
                .Width = 40
            End With
            With .Cols(3)
                .DataType = GetType(System.String)
                .ComboList = "points|percents"
                .Width = 60
            End With
            ' gStocks is looked up by symbol; Nothing here leads to the message box below.
            Stock = CType(gStocks.Items(cbStocks.SelectedItem), Stock.CStock)
            If Not Stock Is Nothing Then
                N = Stock.Alerts.Count
                ' One extra row is the blank "new alert" slot, e.g. 3 alerts give rows 0 to 2
                ' filled and row 3 empty.
                .Rows.Count = N + 1
                For I = 1 To N
                    ' Grid row I - 1 holds alert I.
                    Alert = CType(Stock.Alerts.Item(I), Stock.CAlert)
                    .Item(I - 1, 0) = Alert.PropName.ToString
                    .Item(I - 1, 1) = Alert.Operator.ToString
                    .Item(I - 1, 2) = Alert.Value.ToString
                    .Item(I - 1, 3) = Alert.Measure.ToString
                Next I
                ' With no alerts the cursor stays at -1, so the blank row is not entered and no
                ' default alert is created.
                If N > 0 Then
                    .Row = 0
                    .Col = 0
                End If
            Else
                MsgBox("Invalid ticker: " & cbStocks.SelectedItem)
            End If
            .Redraw = True
        End With
    End Sub

    Private Sub fgAlerts_BeforeRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgAlerts.BeforeRowColChange
        Dim Stock As Stock.CStock
        With e.NewRange
            Dim N As Integer = .BottomRow
            If N > -1 Then
                ' Only entering the last (blank) row creates an alert, priced on the stock's
                ' current price, 5 percent greater. With 2 alerts Rows.Count is 3; moving to row 2
                ' adds alert 3, fills row 2, and grows the grid to 4 rows so a new blank row 3
                ' remains.
                If N = fgAlerts.Rows.Count - 1 Then
                    If Not cbStocks.SelectedItem Is Nothing Then
                        Stock = CType(gStocks.Items(cbStocks.SelectedItem), Stock.CStock)
                        Dim Alert As New Stock.CAlert(BRAREREL.Stock.PropertyName.PropertyPrice, BRAREREL.Stock.AlertOperator.ValueGreater, BRAREREL.Stock.Measure.Percents, 5.0, Stock.Price)
                        Stock.Alerts.Add(Alert)
                        With fgAlerts
                            .Redraw = False
                            .Rows.Count = N + 2
                            .Item(N, 0) = Alert.PropName.ToString
                            .Item(N, 1) = Alert.Operator.ToString
                            .Item(N, 2) = Alert.Value.ToString
                            .Item(N, 3) = Alert.Measure.ToString
                            .Redraw = True
                        End With
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub cbStocks_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbStocks.SelectedIndexChanged
        UpdateStockAlerts()
    End Sub

    Private Sub fgAlerts_AfterEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgAlerts.AfterEdit
        Dim Alert As Stock.CAlert
        If Not cbStocks.SelectedItem Is Nothing Then
            With CType(gStocks.Items(cbStocks.SelectedItem), Stock.CStock)
                ' e.Row + 1 turns the grid row into the alert's collection index.
                Alert = CType(.Alerts.Item(e.Row + 1), Stock.CAlert)
                Alert.ClearAlert()
                Select Case e.Col
                    Case 0
                        Alert.PropName.Parse(CType(fgAlerts.Item(e.Row, e.Col), String))
                    Case 1
                        Alert.Operator.Parse(CType(fgAlerts.Item(e.Row, e.Col), String))
                    Case 2
                        ' Column 2 holds a Decimal, converted here to the alert's Double value.
                        Alert.Value = CType(fgAlerts.Item(e.Row, e.Col), Double)
                    Case 3
                        Alert.Measure.Parse(CType(fgAlerts.Item(e.Row, e.Col), String))
                        ' The percent base is taken from the stock field named by the alert's
                        ' property, and only when the measure column is edited.
                        If Alert.Measure.Value = Stock.Measure.Percents Then
                            Select Case Alert.PropName.Value
                                Case Stock.PropertyName.PropertyHigh
                                    Alert.PercentValue = .High
                                Case Stock.PropertyName.PropertyLow
                                    Alert.PercentValue = .Low
                                Case Stock.PropertyName.PropertyPrice
                                    Alert.PercentValue = .Price
                                Case Stock.PropertyName.PropertyVolume
                                    Alert.PercentValue = .Volume
                            End Select
                        End If
                End Select
            End With
        End If
    End Sub

    Private Sub fgAlerts_ComboCloseUp(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fgAlerts.ComboCloseUp
        ' Committing as soon as the list closes makes AfterEdit run without the user leaving the
        ' cell.
        fgAlerts.FinishEditing()
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        With fgAlerts
            ' Moving to the blank last row raises BeforeRowColChange, which appends the default
            ' alert.
            .Row = .Rows.Count - 1
        End With
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim Stock As Stock.CStock
        With fgAlerts
            ' Excludes the blank last row and the no-cursor state; the grid is rebuilt from the
            ' collection after removal.
            If (.Row < .Rows.Count - 1) AndAlso (.Row > -1) Then
                If Not cbStocks.SelectedItem Is Nothing Then
                    Stock = CType(gStocks.Items(cbStocks.SelectedItem), Stock.CStock)
                    Stock.Alerts.Remove(.Row + 1)
                    UpdateStockAlerts()
                End If
            End If
        End With
    End Sub

    Private Sub fgAlerts_AfterRowColChange(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgAlerts.AfterRowColChange
        With fgAlerts
            ' Delete is enabled whenever a cell is current, including the blank row, which
            ' btnDelete_Click filters out.
            btnDelete.Enabled = (.Row > -1) And (.Col > -1)
        End With
    End Sub

    Private Sub frmEditAlerts_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        With fgAlerts
            .Left = 1
            ' The grid spans the form with a 1-pixel margin on each side.
            .Width = Me.Width - 2
        End With
        ResizeControls()
    End Sub

    Private Sub InputPanel_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputPanel.EnabledChanged
        ResizeControls()
    End Sub

    Private Sub ResizeControls()
        If InputPanel.Enabled = True Then
            ' VisibleDesktop.Height is the area not covered by the input panel, so the buttons sit
            ' 5 pixels above it.
            btnAdd.Top = InputPanel.VisibleDesktop.Height - btnAdd.Height - 5
            btnDelete.Top = InputPanel.VisibleDesktop.Height - btnDelete.Height - 5
        Else
            btnAdd.Top = Me.Height - btnAdd.Height - 2
            btnDelete.Top = Me.Height - btnDelete.Height - 2
        End If
        ' The grid stretches down to 2 pixels above btnAdd, whose top also matches btnDelete's
        ' when both have the same height.
        fgAlerts.Height = btnAdd.Top - fgAlerts.Top - 2
    End Sub
End Class
