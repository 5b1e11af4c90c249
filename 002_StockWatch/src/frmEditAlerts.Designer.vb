Partial Class frmEditAlerts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then InputPanel.Dispose()
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cbStocks As System.Windows.Forms.ComboBox
    Friend WithEvents lblStock As System.Windows.Forms.Label
    Friend WithEvents fgAlerts As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents C1FlexGrid1 As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents C1FlexGrid2 As C1.Win.C1FlexGrid.C1FlexGrid

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cbStocks = New System.Windows.Forms.ComboBox
        Me.lblStock = New System.Windows.Forms.Label
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.fgAlerts = New C1.Win.C1FlexGrid.C1FlexGrid
        '
        'cbStocks
        '
        Me.cbStocks.Location = New System.Drawing.Point(58, 3)
        Me.cbStocks.Size = New System.Drawing.Size(134, 22)
        '
        'lblStock
        '
        Me.lblStock.Location = New System.Drawing.Point(7, 6)
        Me.lblStock.Size = New System.Drawing.Size(40, 15)
        Me.lblStock.Text = "Stock:"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(3, 245)
        Me.btnAdd.Text = "Add"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(165, 245)
        Me.btnDelete.Text = "Delete"
        '
        'fgAlerts
        '
        Me.fgAlerts.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fgAlerts.Location = New System.Drawing.Point(1, 28)
        Me.fgAlerts.Size = New System.Drawing.Size(238, 214)
        Me.fgAlerts.Styles.EmptyArea.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.fgAlerts.Styles.EmptyArea.Border.Color = System.Drawing.SystemColors.ControlDarkDark
        Me.fgAlerts.Styles.Fixed.BackColor = System.Drawing.SystemColors.Control
        Me.fgAlerts.Styles.Fixed.Border.Color = System.Drawing.SystemColors.ControlDark
        Me.fgAlerts.Styles.Fixed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fgAlerts.Styles.Frozen.BackColor = System.Drawing.Color.Beige
        Me.fgAlerts.Styles.Highlight.BackColor = System.Drawing.SystemColors.Highlight
        Me.fgAlerts.Styles.Highlight.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.fgAlerts.Styles.Search.BackColor = System.Drawing.SystemColors.Highlight
        Me.fgAlerts.Styles.Search.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.fgAlerts.SupportInfo = "kQBLD4IACAzPANcONQBXDZAAZQ6ZARENsgCeDiMAMgxqAEEOCgB4DYAAHQ9lAb8NrQBeDzoByA0RAQ=="
        '
        'frmEditAlerts
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(140, Byte), Integer), CType(CType(170, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.Controls.Add(Me.fgAlerts)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lblStock)
        Me.Controls.Add(Me.cbStocks)
        Me.Menu = Me.MainMenu
        Me.Text = "Edit Alerts"

    End Sub

End Class
