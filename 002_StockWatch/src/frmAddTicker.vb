' Dialog for entering a ticker symbol, base price and quantity, with the soft input panel switched
' on while it is open and off once it closes. Closing checks the entries: valid data closes it
' with OK; otherwise the user chooses between discarding the entry with Cancel and staying to
' correct it. The base price can be filled from a live lookup through CStock. The symbol can be
' picked from the frmTickerInfo search dialog.
Imports StockWatch.BRAREREL.Stock
Imports Microsoft.WindowsCE.Forms

Public Class frmAddTicker

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InputPanel.Enabled = True
        Me.txtTicker.Focus()
        Dim x As Double = 0.0
        ' The "N" format gives two decimals in the current culture, so the box starts as "0.00" in
        ' en-US.
        txtBasePrice.Text = x.ToString("N")
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub frmAddTicker_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'tests to see if we have a valid ticker symbol entered
        If TickerDataValid() Then
            e.Cancel = False
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            ' Answering No sets Cancel to True, which keeps the form open for correction.
            e.Cancel = Not (MsgBox("The entered data is not valid." & vbCrLf & "Do you wish to cancel this dialog?", MsgBoxStyle.YesNo, "Add Ticker") = MsgBoxResult.Yes)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    'tests to see if there is valid data entered into the ticker symbol textbox
    Private Function TickerDataValid() As Boolean
        'see if we have a symbol entered
        Try
            ' And does not short-circuit, so both prices are parsed even with an empty symbol; any
            ' parse failure lands in Catch. A base of "0.00" fails the check, while a quantity of
            ' "1.5" passes.
            TickerDataValid = ((txtTicker.Text.Length > 0) And (Double.Parse(txtBasePrice.Text) > 0.0) And (Double.Parse(txtQuantity.Text) > 0))
        Catch
            TickerDataValid = False
        End Try
    End Function

    Private Sub frmAddTicker_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Me.InputPanel.Enabled = False
    End Sub

    Private Sub btnUseCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUseCurrent.Click
        Try
            Dim p As CStock
            Try
                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
                p = New CStock
                p.Symbol = txtTicker.Text
                ' A failed lookup leaves the base price as it was, and Finally restores the cursor
                ' either way.
                txtBasePrice.Text = p.GetCurrentPrice.ToString("N")
            Catch xx As Exception
                'That is OK.  Just don't Update the Base Price
            End Try
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub txtTicker_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTicker.TextChanged
        Dim hasTicker As Boolean
        hasTicker = (txtTicker.Text.Length > 0)

        ' Both the lookup and the search depend on a symbol, so they are only enabled when one is
        ' typed.
        btnUseCurrent.Enabled = hasTicker
        btnInfo.Enabled = hasTicker
    End Sub

    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        Dim t As frmTickerInfo
        Try
            Me.InputPanel.Enabled = False
            t = New frmTickerInfo
            t.SearchString = txtTicker.Text
            t.ShowDialog()
            ' The symbol is only replaced when the search dialog has items and one of them is
            ' selected.
            If t.cbTickers.SelectedIndex > -1 And t.cbTickers.Items.Count > 0 Then
                txtTicker.Text = CType(t.cbTickers.Items(t.cbTickers.SelectedIndex), String)
            End If
            t.Dispose()
            t = Nothing
            Me.InputPanel.Enabled = True
        Catch exp As Exception
        End Try
    End Sub

End Class
