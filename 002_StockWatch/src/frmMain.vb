' The main window of a stock-quote application, together with its startup routine. Main sets up
' the shared registration object and the stock and portfolio data, then runs this form. The form
' keeps one instance each of four views (portfolio list, single stock, news, alerts), each made on
' first use and then hidden or shown, and each view switch also sets which toolbar buttons look
' pushed. Download and query events raised by gStocks are passed to this form's thread through
' Invoke and drive toolbar button 0. On Load a splash screen runs on its own thread for five
' seconds while this form skips painting, and full-screen mode moves the visible view into a
' separate maximized form and back.
Imports System.Reflection
Imports System.Resources
Imports C1.Win.C1Chart
Imports StockWatch.BRAREREL
Imports StockWatch.BRAREREL.Stock
Imports StockWatch.BRAREREL.UI
Imports StockWatch.BRAREREL.utils
Imports System.ComponentModel

Public Class frmMain

    ''' <summary>
    ''' Holds the saved update interval under the key "Interval", read and written by the Start/Stop
    ''' toolbar button.
    ''' </summary>
    Private m_Settings As CSettings

    ''' <summary>
    ''' Shared so that Main can build it before any form exists; the constructor, the trial check
    ''' and registration all read it later.
    ''' </summary>
    Public Shared mReg As cReg
    ''' <summary>
    ''' Set while the splash is up; OnPaint and OnPaintBackground skip drawing until CloseSplash
    ''' clears it.
    ''' </summary>
    Private Shared mSplash As frmSplash

    ''' <summary>
    ''' Both exist only while full-screen mode is on: SetFullScreen creates them and
    ''' RemoveFullScreen disposes the form.
    ''' </summary>
    Private mFullScreenForm As Form
    Private mRemoveFullScreenButton As CColorButton

    ''' <summary>
    ''' Each view below is made once on demand and then reused, being hidden rather than destroyed
    ''' when another view is shown.
    ''' </summary>
    Private WithEvents m_btnStart As BRAREREL.UI.CColorButton
    Private WithEvents m_btnStop As BRAREREL.UI.CColorButton
    Private WithEvents m_PortfolioView As BRAREREL.UI.CPortfolioView
    Private WithEvents m_stockView As CStockView
    Private WithEvents m_News As CNewsView
    Private WithEvents m_Alerts As CViewAlerts

    ''' <summary>
    ''' The order matters: the constructor reads mReg.IsRegistered and subscribes to gStocks events,
    ''' so both must exist before the form is built. Application.Run blocks until the main form
    ''' closes, and the Finally clears the shared references even after an exception.
    ''' </summary>
    Public Shared Sub Main()
        Try
            mReg = New cReg
            mReg.IsAccessGranted()
            InitStocksAndPortfolios()
            gMainForm = New frmMain
            Application.Run(gMainForm)
            gMainForm = Nothing
            mReg = Nothing
        Catch e As Exception
            MsgBox("Main procedure exception: " & e.ToString)
        Finally
            gMainForm = Nothing
            mReg = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs the splash's own message loop on the thread frmMain_Load starts. Application.Run blocks
    ''' that thread until the splash closes, and any exception simply ends the thread.
    ''' </summary>
    Private Shared Sub StartSplash()
        Try
            mSplash = New frmSplash(True)
            Application.Run(mSplash)
        Catch e As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Closes the splash on its own thread, through Invoke, and lets this form paint again.
    ''' </summary>
    Private Shared Sub CloseSplash()
        Try
            If Not mSplash Is Nothing Then
                ' The splash window belongs to the other thread, so its close must run there
                ' rather than on this one.
                mSplash.Invoke(New EventHandler(AddressOf mSplash.CloseMe))
            End If
        Catch e As Exception
        Finally
            ' Cleared in Finally so painting resumes even if Invoke throws.
            mSplash = Nothing
        End Try
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        m_Settings = New CSettings

        ' The menu offers registration until mReg reports a registered copy; MenuEditAbout_Click
        ' refreshes this text after a successful registration.
        MenuEditAbout.Text = IIf(mReg.IsRegistered, "About...", "Register...")

        ' The views made below take their windows from this form's, also those made hidden.
        Me.CreateHandle()
        ' Makes the portfolio list and the hidden alerts view, so the form opens on the stock
        ' list.
        ViewStockList()

        ' The Start/Stop button follows the download, on this form's thread like the views.
        AddHandler gStocks.DownloadStarted, Sub() Me.Invoke(New EventHandler(AddressOf Started))
        AddHandler gStocks.DownloadStopped, Sub() Me.Invoke(New EventHandler(AddressOf Stopped))
        ' Button 0 is disabled while a query runs, so the timer cannot be toggled part-way through
        ' one.
        AddHandler gStocks.OnStartQuery, Sub() Me.Invoke(New EventHandler(AddressOf StartQuerying))
        AddHandler gStocks.OnEndQuery, Sub() Me.Invoke(New EventHandler(AddressOf EndQuerying))
    End Sub

    ''' <summary>
    ''' Drops the view references and releases the stock and portfolio data; any exception is
    ''' swallowed, and since Cancel is never set the close goes ahead.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        Try
            m_PortfolioView = Nothing
            m_News = Nothing

            DisposeStocksAndPortfolios()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reached through Invoke from DownloadStarted, so the button shows the download as running
    ''' even when the timer was started elsewhere.
    ''' </summary>
    Public Sub Started(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            tBar.Buttons(0).Pushed = True
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Every view switch and dialog exit turns the panel off; only the interval prompt in
    ''' tBar_ButtonClick turns it on.
    ''' </summary>
    Public Sub EnableInputPannel(ByVal enable As Boolean)
        Try
            InputPanel.Enabled = enable
        Catch ex As Exception

        End Try
    End Sub
    Public Sub Stopped(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            tBar.Buttons(0).Pushed = False
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Shows the portfolio item at SelectedStock in the single-stock view. Buttons 1 to 4 act as a
    ''' radio group: the one for the current view is pushed and the others released, and button 1's
    ''' image is 7 when the list is showing and 6 otherwise.
    ''' </summary>
    Private Sub ViewStock()
        Try
            Dim i As CPortfolioItem
            EnableInputPannel(False)
            tBar.Buttons(1).Pushed = False
            tBar.Buttons(2).Pushed = True
            tBar.Buttons(3).Pushed = False
            tBar.Buttons(4).Pushed = False
            tBar.Buttons(1).ImageIndex = 6

            Me.Text = "Stock Quotes"

            If Not m_PortfolioView Is Nothing Then
                m_PortfolioView.Visible = False
                If m_PortfolioView.SelectedStock > 0 Then
                    i = CType(m_PortfolioView.CurrentPortfolio.Stocks(m_PortfolioView.SelectedStock), CPortfolioItem)
                End If
            End If

            If Not m_News Is Nothing Then
                m_News.Visible = False
            End If

            If Not m_Alerts Is Nothing Then
                m_Alerts.Visible = False
            End If

            ' The stock view is made on first use at the form's size; later calls only show it
            ' again.
            If m_stockView Is Nothing Then
                m_stockView = New CStockView
                With m_stockView
                    .Location = New Point(0, 0)
                    .Size = New Size(Me.Width, Me.Height)
                End With
                Me.Controls.Add(m_stockView)
            Else
                m_stockView.Visible = True
            End If
            m_stockView.Stock = i.Stock
        Catch ex As Exception
            MsgBox("ViewStock: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the portfolio list and is the first view built from the constructor. On the first call
    ''' it also makes the alerts view hidden and the portfolio view, and it sets demo mode from the
    ''' registration state.
    ''' </summary>
    Private Sub ViewStockList()
        Try
            EnableInputPannel(False)
            tBar.Buttons(1).Pushed = True
            tBar.Buttons(2).Pushed = False
            tBar.Buttons(3).Pushed = False
            tBar.Buttons(4).Pushed = False
            tBar.Buttons(1).ImageIndex = 7

            Me.Text = "Stock Quotes"

            If Not m_stockView Is Nothing Then
                m_stockView.Visible = False
            End If
            If Not m_News Is Nothing Then
                m_News.Visible = False
            End If

            If m_Alerts Is Nothing Then
                ' Created here, hidden, so the alerts view exists even before the Alerts button is
                ' pressed.
                m_Alerts = New CViewAlerts
                With m_Alerts
                    .Location = New Point(0, 0)
                    .Size = New Size(Me.Width, Me.Height)
                    .Visible = False
                End With
                Me.Controls.Add(m_Alerts)

            Else
                m_Alerts.Visible = False
            End If

            ' show stock list 
            If m_PortfolioView Is Nothing Then
                m_PortfolioView = New CPortfolioView
                With m_PortfolioView
                    ' frmMain_ControlAdded docks every added view to Fill, so these bounds hold
                    ' only until layout runs.
                    .Bounds = New Rectangle(0, 0, ClientSize.Width, ClientSize.Height)
                    .Text = "Stock List"
                    .Font = New Font("Tahoma", 8, FontStyle.Regular)
                End With
                ' Called directly so buttons 2 and 3 match the selection before the view raises
                ' its first SelectedStockChanged.
                m_PortfolioView_SelectedStockChanged()
                Me.Controls.Add(m_PortfolioView)

                ' Registered copies lose the Demo menu item; unregistered copies keep it
                ' unchecked. Either way downloading starts outside demo mode.
                If mReg.IsRegistered Then
                    Me.MainMenu.MenuItems.Remove(MenuEditDemo)
                    gStocks.DemoMode = False
                Else
                    MenuEditDemo.Checked = False
                    gStocks.DemoMode = False
                End If
            Else
                m_PortfolioView.Visible = True
            End If

            m_PortfolioView.Visible = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same radio pattern as the other views, with button 4 pushed and the title set to "Alerts".
    ''' </summary>
    Private Sub ViewAlerts()
        Try
            EnableInputPannel(False)
            tBar.Buttons(1).Pushed = False
            tBar.Buttons(2).Pushed = False
            tBar.Buttons(3).Pushed = False
            tBar.Buttons(4).Pushed = True
            tBar.Buttons(1).ImageIndex = 6

            Me.Text = "Alerts"

            If Not m_stockView Is Nothing Then
                m_stockView.Visible = False
            End If
            If Not m_News Is Nothing Then
                m_News.Visible = False
            End If
            If Not m_PortfolioView Is Nothing Then
                m_PortfolioView.Visible = False
            End If

            If m_Alerts Is Nothing Then
                m_Alerts = New CViewAlerts
                With m_Alerts
                    .Location = New Point(0, 0)
                    .Size = New Size(Me.Width, Me.Height)
                End With
                Me.Controls.Add(m_Alerts)
            Else
                m_Alerts.Visible = True
            End If
            m_Alerts.Visible = True
        Catch ex As Exception
            MsgBox("ViewAlerts: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A click on the stock view returns to the list only when FullScreen is Nothing.
    ''' </summary>
    Private Sub m_stockView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_stockView.Click
        Try
            If FullScreen Is Nothing Then
                ViewStockList()
            End If
        Catch e1 As Exception
        End Try
    End Sub

    Private Sub MenuEditAddTicker_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEditAddTicker.Click
        Try
            AddTicker()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Removes the selected item from the current portfolio after a Yes/No prompt whose default
    ''' button is No, so pressing Enter keeps the stock.
    ''' </summary>
    Private Sub DeleteTicker()
        Try
            If m_PortfolioView.SelectedStock > 0 Then
                Dim i As CPortfolioItem = CType(m_PortfolioView.CurrentPortfolio.Stocks(m_PortfolioView.SelectedStock), CPortfolioItem)
                If MsgBox("Are you sure to delete '" & i.Stock.Symbol & "'?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    m_PortfolioView.CurrentPortfolio.DelStock(m_PortfolioView.SelectedStock)
                    m_PortfolioView.RefreshPortfolioView()
                End If
            Else
                MsgBox("Please, select stock you want to delete")
            End If
        Catch ex As Exception
            MsgBox("DeleteTicker: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The quantity is parsed as a Double and then rounded by CInt, which rounds halves to even:
    ''' "2.5" gives 2 and "3.5" gives 4. If parsing fails the exception is swallowed, nothing is
    ''' added and the refresh is skipped, but the Finally still hides the panel and disposes the
    ''' dialog.
    ''' </summary>
    Private Sub AddTicker()
        Dim f As frmAddTicker
        Try
            f = New frmAddTicker

            If f.ShowDialog = DialogResult.OK Then
                m_PortfolioView.CurrentPortfolio.AddStock(f.txtTicker.Text, Double.Parse(f.txtBasePrice.Text), CInt(Double.Parse(f.txtQuantity.Text)))
            End If
            m_PortfolioView.RefreshPortfolioView()
        Catch e As Exception
        Finally
            EnableInputPannel(False)
            f.Dispose()
            f = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Opens news for the selected item, doing nothing when there is no current portfolio or
    ''' SelectedStock is not above 0.
    ''' </summary>
    Private Sub FileViewNews_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not m_PortfolioView.CurrentPortfolio Is Nothing Then
                If m_PortfolioView.SelectedStock > 0 Then
                    Dim i As CPortfolioItem = CType(m_PortfolioView.CurrentPortfolio.Stocks(m_PortfolioView.SelectedStock), CPortfolioItem)
                    ViewNews(i.Stock)
                End If
            End If
        Catch ec As Exception
            MsgBox("ViewNewsClick: " & ec.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Switches to the news view for stock S. The view is made once, hidden, and each call clears
    ''' it, fills it through LoadNews, retitles the form and then shows it.
    ''' </summary>
    Private Sub ViewNews(ByVal S As CStock)
        Try
            EnableInputPannel(False)
            tBar.Buttons(1).Pushed = False
            tBar.Buttons(2).Pushed = False
            tBar.Buttons(3).Pushed = True
            tBar.Buttons(4).Pushed = False
            tBar.Buttons(1).ImageIndex = 6

            If Not m_stockView Is Nothing Then
                m_stockView.Visible = False
            End If
            If Not m_PortfolioView Is Nothing Then
                m_PortfolioView.Visible = False
            End If
            If Not m_Alerts Is Nothing Then
                m_Alerts.Visible = False
            End If

            If m_News Is Nothing Then
                m_News = New CNewsView
                With m_News
                    .Location = New Point(0, 0)
                    .Size = New Size(Me.Width, Me.Height)
                    ' The icon comes from an embedded resource, and its top-right pixel (Width -
                    ' 1, 0) is used as the transparent colour.
                    .TitleIcon = New Bitmap(Assembly.GetExecutingAssembly.GetManifestResourceStream("StockWatch.po.gif"))
                    .TitleIconTrasparentColor = .TitleIcon.GetPixel(.TitleIcon.Width - 1, 0)
                    .Visible = False
                End With
                Me.Controls.Add(m_News)
            End If

            m_News.ClearNews()

            LoadNews(S)

            Me.Text = "News for " & S.Symbol
            m_News.Visible = True
        Catch ex As Exception
            MsgBox("ViewNews: " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the news view from an RSS feed: the live headline feed for S.Symbol, or the embedded
    ''' news.xml in demo mode. DataSet.ReadXml infers tables from the XML, so each RSS item element
    ''' becomes a row of the "item" table, and its pubDate, title, link and description columns feed
    ''' AddNews.
    ''' </summary>
    Private Sub LoadNews(ByVal S As CStock)
        Dim ds As DataSet
        Dim di As DataRow
        Dim qr As System.Net.WebRequest
        Dim rp As System.Net.WebResponse = Nothing
        Dim dt As DataTable
        Try
            Cursor.Current = Cursors.WaitCursor
            ds = New DataSet

            If Not gStocks.DemoMode Then
                qr = System.Net.WebRequest.Create("http://finance.yahoo.com/rss/headline?s=" & S.Symbol)
                ' The timeout is in milliseconds, so this is a five-second limit. When it is
                ' exceeded GetResponse throws a WebException, which the first Catch reports.
                qr.Timeout = 5000
                rp = qr.GetResponse

                Dim xr As New System.Xml.XmlTextReader(rp.GetResponseStream)
                ' With no resolver the reader does not fetch external DTDs or entities named in
                ' the feed.
                xr.XmlResolver = Nothing
                ds.ReadXml(xr)
            Else
                ds.ReadXml(New System.Xml.XmlTextReader(Assembly.GetExecutingAssembly.GetManifestResourceStream("StockWatch.news.xml")))
            End If

            dt = ds.Tables.Item("item")

            m_News.ClearNews()
            For Each di In dt.Rows
                m_News.AddNews(di.Item("pubDate"), di.Item("title"), di.Item("link"), di.Item("description"))
            Next
            m_News.RefreshContent()

        Catch ex As System.Net.WebException
            ' Network failures get their own message, separate from parse or data errors, which
            ' fall through to the general Catch.
            MsgBox("Sorry, internet connection is not available: " & ex.ToString, MsgBoxStyle.Critical, "Downloading news")
        Catch ex As Exception
            MsgBox("LoadNews: " & ex.ToString)
        Finally
            ' The wait cursor is restored and the web response closed whatever happened, and the
            ' response exists only outside demo mode.
            Cursor.Current = Cursors.Default
            If Not gStocks.DemoMode Then
                If Not rp Is Nothing Then
                    rp.Close()
                End If
                rp = Nothing
                qr = Nothing
            End If
            ds.Clear()
            ds = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The news view raises this with the clicked item, and its link is handed to mProcess.OpenUrl.
    ''' </summary>
    Private Sub m_News_OnNewsItemClicked(ByVal NewsItem As CNewsItem) Handles m_News.OnNewsItemClicked
        mProcess.OpenUrl(NewsItem.Link)
    End Sub
    ''' <summary>
    ''' Dispatches by button position: 0 starts or stops downloading, 1 to 4 switch views and 5
    ''' enters full screen. On a toggle button, Pushed already holds the new state when this runs.
    ''' </summary>
    Private Sub tBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tBar.ButtonClick
        Dim interval As Integer
        Dim i As CPortfolioItem
        Try
            Select Case tBar.Buttons.IndexOf(e.Button)
                Case 0 ' Start / Stop
                    If e.Button.Pushed Then
                        Try
                            ' The stored interval, 10 by default, is raised to at least 1 so the
                            ' prompt always offers a positive default; a stored "0" shows as 1. A
                            ' stored value that is not a number also lands in the FormatException
                            ' Catch.
                            interval = Int32.Parse(CStr(m_Settings.GetValue("Interval", 10)))
                            If interval <= 0 Then
                                interval = 1
                            End If
                            EnableInputPannel(True)
                            ' A non-numeric entry throws FormatException, including the empty
                            ' string a cancelled prompt returns. That ends this case without
                            ' starting the timer, and the Catch releases the button and the panel.
                            interval = Int32.Parse(InputBox("Enter update interval in seconds:", "Update interval", interval.ToString("g")))
                            EnableInputPannel(False)
                            ' Zero or a negative entry releases the button without starting the
                            ' timer.
                            If interval > 0 Then
                                ' An unregistered copy with fewer than one trial day left is
                                ' switched to demo mode, and the timer still starts in that mode.
                                If Not mReg.IsRegistered And mReg.RestDays < 1 And Not gStocks.DemoMode Then
                                    MsgBox("Sorry, the trial period has expired. Only DEMO downloading mode is available.")
                                    MenuEditDemo.Checked = True
                                    gStocks.DemoMode = True
                                End If

                                gStocks.StartDownloadTimer(interval)
                                ' The interval is saved only after the timer has started with it.
                                m_Settings.SetValue("Interval", interval.ToString)
                            Else
                                e.Button.Pushed = False
                            End If
                        Catch ex As System.FormatException
                            EnableInputPannel(False)
                            e.Button.Pushed = False
                        End Try
                    Else
                        ' Releasing the button stops the timer; DownloadStopped then reaches
                        ' Stopped through Invoke.
                        gStocks.StopDownloadTimer()
                    End If
                Case 1 ' Stock list
                    ViewStockList()
                Case 2 ' View stock
                    ' With no usable selection the view-stock and news buttons spring back up, so
                    ' they never look pushed while another view is showing.
                    If m_PortfolioView.SelectedStock > 0 Then
                        ViewStock()
                    Else
                        e.Button.Pushed = False
                    End If
                Case 3 ' View stock news
                    If m_PortfolioView.SelectedStock > 0 Then
                        i = CType(m_PortfolioView.CurrentPortfolio.Stocks(m_PortfolioView.SelectedStock), CPortfolioItem)
                        ViewNews(i.Stock)
                    Else
                        e.Button.Pushed = False
                    End If
                Case 4
                    ViewAlerts()
                Case 5
                    SetFullScreen()
            End Select
        Catch ex As Exception
            MsgBox("ToolbarClick: " & ex.ToString)
        Finally
        End Try
    End Sub

    Private Sub MenuEditDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuEditDelete.Click
        DeleteTicker()
    End Sub
    ''' <summary>
    ''' Keeps the menu check mark and gStocks.DemoMode in step; tBar_ButtonClick can also force both
    ''' on when the trial has ended.
    ''' </summary>
    Private Sub MenuEditDemo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditDemo.Click
        MenuEditDemo.Checked = Not MenuEditDemo.Checked
        gStocks.DemoMode = MenuEditDemo.Checked
    End Sub
    ''' <summary>
    ''' StartQuerying and EndQuerying run through Invoke from OnStartQuery and OnEndQuery.
    ''' </summary>
    Public Sub StartQuerying(ByVal sender As Object, ByVal e As System.EventArgs)
        tBar.Buttons(0).Enabled = False
    End Sub
    Public Sub EndQuerying(ByVal sender As Object, ByVal e As System.EventArgs)
        tBar.Buttons(0).Enabled = True
    End Sub

    Private Sub MenuEditDeletePortfolio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditDeletePortfolio.Click
        m_PortfolioView.DeletePortfolio()
    End Sub

    ''' <summary>
    ''' Switches back to the list if it is hidden, so the new portfolio can be seen.
    ''' </summary>
    Private Sub MenuEditNewPortfolio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEditNewPortfolio.Click
        m_PortfolioView.AddPortfolio()
        If Not m_PortfolioView.Visible Then
            ViewStockList()
        End If
    End Sub

    ''' <summary>
    ''' On the device the toolbar sat below the client area; here it is inside it, so each view
    ''' fills the space the toolbar leaves instead of lying under it.
    ''' </summary>
    Private Sub frmMain_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles MyBase.ControlAdded
        ' The toolbar keeps its own docking. BringToFront makes the new view the last to be
        ' docked, so Fill takes only the area the toolbar leaves. Views moved back from the
        ' full-screen form pass through here again and are docked afresh.
        If Not e.Control Is tBar Then
            e.Control.Dock = DockStyle.Fill
            e.Control.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Sizes every view that has been made, hidden ones included, to the form's outer size.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            If Not m_PortfolioView Is Nothing Then
                m_PortfolioView.Size = New Size(Me.Width, Me.Height)
            End If
            If Not m_stockView Is Nothing Then
                m_stockView.Size = New Size(Me.Width, Me.Height)
            End If
            If Not m_News Is Nothing Then
                m_News.Size = New Size(Me.Width, Me.Height)
            End If
            If Not m_Alerts Is Nothing Then
                m_Alerts.Size = New Size(Me.Width, Me.Height)
            End If
        Catch

        End Try
    End Sub

    Private Sub MenuEditRenamePortfolio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEditRenamePortfolio.Click
        m_PortfolioView.RenamePortfolio()
    End Sub

    ''' <summary>
    ''' With no current portfolio there is nothing to download, so Start/Stop is disabled; otherwise
    ''' the button is set to match gStocks.Downloading, the actual download state.
    ''' </summary>
    Private Sub m_PortfolioView_PortfolioChanged() Handles m_PortfolioView.PortfolioChanged
        If m_PortfolioView.CurrentPortfolio Is Nothing Then
            tBar.Buttons(0).Enabled = False
        Else
            tBar.Buttons(0).Enabled = True
            tBar.Buttons(0).Pushed = gStocks.Downloading
        End If
    End Sub
#Region "Edit alerts"
    ''' <summary>
    ''' gEditAlerts stays True for as long as the alerts dialog is open and is reset in Finally even
    ''' if the dialog throws.
    ''' </summary>
    Private Sub MenuEditAlerts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEditAlerts.Click
        Dim f As frmEditAlerts
        Try
            gEditAlerts = True
            f = New frmEditAlerts
            f.ShowDialog()
            f.Dispose()
            f = Nothing
        Catch ex As Exception
            MsgBox("MenuEditAlerts: " & ex.ToString)
        Finally
            gEditAlerts = False
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Shows the splash as an About box. A Yes result on an unregistered copy opens the
    ''' registration form, and any result other than Cancel passes the key, e-mail and name to
    ''' mReg.Register.
    ''' </summary>
    Private Sub MenuEditAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEditAbout.Click
        Dim f As frmSplash
        Try
            f = New frmSplash(False)
            If f.ShowDialog() = DialogResult.Yes And Not (mReg.IsRegistered()) Then
                ' Show registration form

                Dim frm As New frmRegister
                If frm.ShowDialog() <> DialogResult.Cancel Then
                    If mReg.Register(frm.txtKey.Text, frm.txtEmail.Text, frm.txtName.Text) Then
                        MsgBox("Thank you for registration!")
                        MenuEditAbout.Text = IIf(mReg.IsRegistered, "About...", "Register...")
                    Else
                        MsgBox("Sorry, the registration information is not valid")
                    End If

                End If
                EnableInputPannel(False)
            End If
        Catch ex As Exception
        Finally
            ' The splash dialog is closed in Finally whether or not registration ran or threw.
            If Not f Is Nothing Then
                f.Close()
                f = Nothing
            End If
        End Try
    End Sub

    Private Sub MenuItemHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemHelp.Click
        Dim path As String
        Try
            path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            path = "file://" & System.IO.Path.Combine(path, "help.htm")
            OpenUrl(path)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Painting is skipped while the splash is up, because frmMain_Load keeps this thread asleep
    ''' and a partial paint would show behind the splash.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not mSplash Is Nothing Then
            Exit Sub
        End If
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not mSplash Is Nothing Then
            Exit Sub
        End If
        MyBase.OnPaintBackground(e)
    End Sub

    ''' <summary>
    ''' The splash runs its own message loop on a new thread while this thread sleeps for 5000 ms,
    ''' so this form handles no messages during that time. CloseSplash then closes the splash
    ''' through Invoke.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim T As Threading.Thread
        T = New Threading.Thread(AddressOf StartSplash)
        T.Start()
        Threading.Thread.Sleep(5000)
        CloseSplash()
        Me.MinimizeBox = True
    End Sub

    ''' <summary>
    ''' Builds a new maximized form with a 16x16 restore button at its top-left. Adding a view to
    ''' that form's Controls takes it off this form, so only views that are visible are moved. This
    ''' form is hidden until RemoveFullScreen runs.
    ''' </summary>
    Private Sub SetFullScreen()
        Try
            EnableInputPannel(False)
            mFullScreenForm = New Form
            mRemoveFullScreenButton = New CColorButton

            With mFullScreenForm
                .WindowState = FormWindowState.Maximized
                .Text = Me.Text
            End With
            With mRemoveFullScreenButton
                .Location = New Point(0, 0)
                .Size = New Size(16, 16)
                .Image = New Bitmap(Assembly.GetExecutingAssembly.GetManifestResourceStream("StockWatch.rfs.png"))
            End With

            AddHandler mRemoveFullScreenButton.Click, AddressOf RemoveFullScreen

            mFullScreenForm.Controls.Add(mRemoveFullScreenButton)
            If Not m_PortfolioView Is Nothing AndAlso m_PortfolioView.Visible Then
                m_PortfolioView.Width = mFullScreenForm.Width
                m_PortfolioView.Height = mFullScreenForm.Height
                ' Only the portfolio view is told it is in full-screen mode; RemoveFullScreen
                ' turns this off again.
                m_PortfolioView.FullScreen = True
                mFullScreenForm.Controls.Add(m_PortfolioView)
            End If
            If Not m_stockView Is Nothing AndAlso m_stockView.Visible Then
                m_stockView.Width = mFullScreenForm.Width
                m_stockView.Height = mFullScreenForm.Height
                mFullScreenForm.Controls.Add(m_stockView)
            End If
            If Not m_News Is Nothing AndAlso m_News.Visible Then
                m_News.Width = mFullScreenForm.Width
                m_News.Height = mFullScreenForm.Height
                mFullScreenForm.Controls.Add(m_News)
            End If
            If Not m_Alerts Is Nothing AndAlso m_Alerts.Visible Then
                m_Alerts.Width = mFullScreenForm.Width
                m_Alerts.Height = mFullScreenForm.Height
                mFullScreenForm.Controls.Add(m_Alerts)
            End If

            mFullScreenForm.Show()

            Me.Hide()
        Catch ex As Exception
            MsgBox("SetFullScreen: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the visible views back onto this form before disposing the full-screen form. Disposing
    ''' a form disposes the controls it still holds, so this order keeps the views alive while the
    ''' restore button is disposed with the form.
    ''' </summary>
    Private Sub RemoveFullScreen(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            EnableInputPannel(False)
            If Not mFullScreenForm Is Nothing Then
                If Not m_PortfolioView Is Nothing AndAlso m_PortfolioView.Visible Then
                    m_PortfolioView.FullScreen = False
                    Me.Controls.Add(m_PortfolioView)
                End If
                If Not m_News Is Nothing AndAlso m_News.Visible Then
                    Me.Controls.Add(m_News)
                End If
                If Not m_stockView Is Nothing AndAlso m_stockView.Visible Then
                    Me.Controls.Add(m_stockView)
                End If
                If Not m_Alerts Is Nothing AndAlso m_Alerts.Visible Then
                    Me.Controls.Add(m_Alerts)
                End If

                Me.Show()
                mFullScreenForm.Dispose()
                mFullScreenForm = Nothing
            End If
        Catch ex As Exception
            MsgBox("ResetFullScreen: " & ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Buttons 2 and 3 are enabled for any selection index of 0 or more and disabled only for a
    ''' negative one.
    ''' </summary>
    Private Sub m_PortfolioView_SelectedStockChanged() Handles m_PortfolioView.SelectedStockChanged
        Try
            If m_PortfolioView.SelectedStock < 0 Then
                tBar.Buttons(2).Enabled = False
                tBar.Buttons(3).Enabled = False
            Else
                tBar.Buttons(2).Enabled = True
                tBar.Buttons(3).Enabled = True
            End If
        Catch
        End Try
    End Sub

End Class
