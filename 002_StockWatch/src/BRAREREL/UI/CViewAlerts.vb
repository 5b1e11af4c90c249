' Shows the alerts of every stock in gStocks as a one-column tree in a C1FlexGrid, with a header
' row per stock symbol and one child row per alert. The grid is filled once at construction and
' rebuilt from scratch on each gStocks.DataUpdated event, marshalled to the control's thread with
' Invoke. Before each rebuild the collapsed state of every header row is saved by symbol and
' restored afterwards, except that a stock with a set alert is expanded. Clicking a header row
' toggles it, and a newly set alert raises a user notification while the control is hidden.
Imports System.Windows.Forms
Imports System.Drawing

Imports C1.Win.C1FlexGrid

Namespace BRAREREL.UI
    Public Class CViewAlerts
        Inherits System.Windows.Forms.Control

#Region "Local Data"

        Friend WithEvents m_fgAlerts As C1FlexGrid

#End Region

        Public Sub New()
            ' The grid is inset by one pixel on each side, so this color shows as a frame; the
            ' Resize handler keeps that inset.
            Me.BackColor = Color.FromArgb(140, 170, 230)
            m_fgAlerts = New C1FlexGrid
            m_fgAlerts.Location = New Point(1, 1)
            m_fgAlerts.Size = New Size(Me.Width - 2, Me.Height - 2)
            Me.SetupGrid()
            Me.Controls.Add(m_fgAlerts)
            AddHandler gStocks.DataUpdated, AddressOf Data_Updated
            ' Invoke needs a window handle, so one is created before the first UpdateAlerts call
            ' fills the grid.
            Me.CreateHandle()
            Me.Invoke(New System.EventHandler(AddressOf UpdateAlerts))
        End Sub

#Region "Initializing"
        Private Sub SetupGrid()
            With m_fgAlerts
                ' Redraw stays off while the styles are set up and is turned back on at the end,
                ' so the grid does not repaint after every change.
                .Redraw = False
                .ExtendLastCol = True
                .AllowDragging = AllowDraggingEnum.None
                .AllowEditing = False
                .ScrollBars = ScrollBars.Both
                .SelectionMode = SelectionModeEnum.Row
                .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None

                ' Column 0 carries the tree symbols, and with Cols.Count 1 and ExtendLastCol it
                ' spans the full width.
                With .Tree
                    .Indent = 10
                    .Column = 0
                    .Style = TreeStyleFlags.Symbols
                End With

                .Cols.Fixed = 0
                .Rows.Fixed = 0

                .Rows.DefaultSize = 15
                .Rows.MinSize = 10
                .Rows.MaxSize = 30
                .Cols.Count = 1
                ' Row -1 starts with no row selected. HighLight Never and no focus rectangle keep
                ' a click, which is used for collapsing, from showing a selection.
                .Row = -1
                .HighLight = HighLightEnum.Never
                .FocusRect = FocusRectEnum.None

                Dim st As CellStyle
                ' Header
                st = .Styles.Add("AlertHeader")
                With st
                    .BackColor = Color.FromArgb(50, 68, 118)
                    .ForeColor = Color.White
                    .Border.Color = Color.FromArgb(100, 135, 220)
                    .Border.Direction = BorderDirEnum.Horizontal
                    .TextAlign = TextAlignEnum.LeftCenter
                    .Font = New Font("Tahoma", 10, FontStyle.Bold)
                End With

                ' AlertNotSet
                st = .Styles.Add("AlertNotSet", .Styles.Normal)
                With st
                    .BackColor = Color.Black
                    .ForeColor = Color.Green
                    .Font = New Font("Tahoma", 8, FontStyle.Regular)
                End With

                ' Normal
                st = .Styles.Normal
                With st
                    .BackColor = Color.Black
                    .ForeColor = Color.Red
                    .Font = New Font("Tahoma", 8, FontStyle.Regular)
                    With .Border
                        .Color = Color.FromArgb(100, 135, 220)
                        .Direction = BorderDirEnum.Horizontal
                    End With
                    .Margins.Bottom = 0
                    .Margins.Top = 0
                    ' WordWrap lets long alert text wrap, and AutoSizeRows in UpdateAlerts then
                    ' fits each row within Rows.MaxSize.
                    .WordWrap = True
                End With

                ' Empty
                st = .Styles(CellStyleEnum.EmptyArea)
                With st
                    .BackColor = Color.Black
                    .Border.Style = BorderStyleEnum.None
                End With

                .Redraw = True
            End With
        End Sub
#End Region

#Region "Resize"
        Private Sub CViewAlerts_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
            m_fgAlerts.Size = New Size(Me.Width - 2, Me.Height - 2)
        End Sub
#End Region

        Private Sub Data_Updated()
            ' Invoke runs UpdateAlerts on the thread that owns the control's handle and waits for
            ' it to finish, whichever thread raised DataUpdated.
            Me.Invoke(New System.EventHandler(AddressOf UpdateAlerts))
        End Sub

        ''' <summary>
        ''' Unhooks DataUpdated, so gStocks neither keeps the disposed control nor invokes on it.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not gStocks Is Nothing Then RemoveHandler gStocks.DataUpdated, AddressOf Data_Updated
            MyBase.Dispose(disposing)
        End Sub

#Region "Alerts"
        Private Sub UpdateAlerts(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim first As Boolean
            Dim ht As Hashtable
            Dim DTNow As DateTime = Now
            Try
                With m_fgAlerts
                    .Redraw = False
                    Dim row As Integer
                    Dim headerRow As Integer
                    ht = New Hashtable
                    ' Saves each header row's collapsed flag under its symbol text before the rows
                    ' are cleared.
                    For row = 0 To .Rows.Count - 1
                        If (.Rows(row).IsNode) Then
                            If (.Rows(row).Node.Level = 1) Then
                                ht.Add(m_fgAlerts(row, 0), .Rows(row).Node.Collapsed)
                            End If
                        End If
                    Next
                    ' Every row is rebuilt, so expand and collapse state survives only through ht.
                    .Rows.Count = 0
                    Dim s As String = String.Empty
                    Dim alertText As String
                    For Each aStock As Stock.CStock In gStocks.Items
                        row = .Rows.Count
                        headerRow = row
                        .Rows.Add()
                        .Item(row, 0) = aStock.Symbol
                        With .Rows(row)
                            .IsNode = True
                            .Node.Level = 1
                            .Style = m_fgAlerts.Styles("AlertHeader")
                        End With
                        For Each aAlert As Stock.CAlert In aStock.Alerts
                            ' first captures AlertSet before GetAlert runs. The notification below
                            ' therefore fires only when the flag was clear before GetAlert, is set
                            ' after it, and the control is not visible.
                            first = Not aAlert.AlertSet
                            alertText = aAlert.GetAlert(aStock)
                            If (aAlert.AlertSet) Then
                                If ((Me.Visible = False) And first) Then
                                    CUserNotifications.NotifyDialog(aStock.Symbol & ": " & DTNow, aStock.Symbol & ": " & alertText, DTNow)
                                End If
                                row += 1
                                .Rows.Add()
                                .Item(row, 0) = alertText
                                With .Rows(row)
                                    .IsNode = True
                                    .Node.Level = 2
                                End With
                                ' Forces the header expanded after the rebuild, whatever state was
                                ' saved for it.
                                ht.Item(aStock.Symbol) = False
                            Else
                                row += 1
                                .Rows.Add()
                                .Item(row, 0) = alertText
                                With .Rows(row)
                                    .IsNode = True
                                    .Node.Level = 2
                                    .Style = m_fgAlerts.Styles("AlertNotSet")
                                End With
                            End If
                        Next
                        ' A symbol not seen before has no entry, and CBool(Nothing) is False, so
                        ' new stocks start expanded.
                        .Rows(headerRow).Node.Collapsed = CBool(ht.Item(aStock.Symbol))
                    Next
                End With
            Finally
                With m_fgAlerts
                    ' Runs in Finally, so a failed rebuild still turns Redraw back on. Rows are
                    ' sized to their text plus 4 pixels of extra space.
                    .AutoSizeRows(0, 0, .Rows.Count - 1, .Cols.Count - 1, 4, AutoSizeFlags.None)
                    .Redraw = True
                End With
                ht = Nothing
            End Try
        End Sub
#End Region

        Private Sub m_fgAlerts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_fgAlerts.Click
            With m_fgAlerts
                ' Row and Col are -1 when nothing is selected. Only header rows toggle; alert
                ' rows, at level 2, are ignored.
                If (.Row > -1 And .Col > -1) Then
                    If (Not (.Rows(.Row).Node Is Nothing)) Then
                        If (.Rows(.Row).Node.Level = 1) Then
                            .Rows(.Row).Node.Collapsed = Not .Rows(.Row).Node.Collapsed
                        End If
                    End If
                End If
            End With
        End Sub
    End Class
End Namespace
