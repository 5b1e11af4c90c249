Partial Class frmAddTicker
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub

    Friend WithEvents lblTicker As System.Windows.Forms.Label
    Friend WithEvents txtTicker As System.Windows.Forms.TextBox
    Friend WithEvents lblBasePrice As System.Windows.Forms.Label
    Friend WithEvents txtBasePrice As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents btnUseCurrent As System.Windows.Forms.Button
    Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents txtQuantity As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblTicker = New System.Windows.Forms.Label
        Me.txtTicker = New System.Windows.Forms.TextBox
        Me.lblBasePrice = New System.Windows.Forms.Label
        Me.txtBasePrice = New System.Windows.Forms.TextBox
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.btnInfo = New System.Windows.Forms.Button
        Me.btnUseCurrent = New System.Windows.Forms.Button
        Me.lblQuantity = New System.Windows.Forms.Label
        Me.txtQuantity = New System.Windows.Forms.TextBox
        '
        'lblTicker
        '
        Me.lblTicker.Location = New System.Drawing.Point(35, 11)
        Me.lblTicker.Size = New System.Drawing.Size(43, 15)
        Me.lblTicker.Text = "Ticker:"
        Me.lblTicker.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtTicker
        '
        Me.txtTicker.Location = New System.Drawing.Point(85, 7)
        Me.txtTicker.Size = New System.Drawing.Size(80, 22)
        Me.txtTicker.Text = ""
        '
        'lblBasePrice
        '
        Me.lblBasePrice.Location = New System.Drawing.Point(12, 38)
        Me.lblBasePrice.Size = New System.Drawing.Size(66, 19)
        Me.lblBasePrice.Text = "Base Price:"
        Me.lblBasePrice.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtBasePrice
        '
        Me.txtBasePrice.Location = New System.Drawing.Point(85, 36)
        Me.txtBasePrice.Size = New System.Drawing.Size(80, 22)
        Me.txtBasePrice.Text = ""
        '
        'btnInfo
        '
        Me.btnInfo.Enabled = False
        Me.btnInfo.Location = New System.Drawing.Point(172, 7)
        Me.btnInfo.Size = New System.Drawing.Size(60, 22)
        Me.btnInfo.Text = "Search"
        '
        'btnUseCurrent
        '
        Me.btnUseCurrent.Enabled = False
        Me.btnUseCurrent.Location = New System.Drawing.Point(172, 36)
        Me.btnUseCurrent.Size = New System.Drawing.Size(60, 22)
        Me.btnUseCurrent.Text = "Get"
        '
        'lblQuantity
        '
        Me.lblQuantity.Location = New System.Drawing.Point(22, 68)
        Me.lblQuantity.Size = New System.Drawing.Size(56, 17)
        Me.lblQuantity.Text = "Quantity:"
        Me.lblQuantity.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtQuantity
        '
        Me.txtQuantity.Location = New System.Drawing.Point(86, 66)
        Me.txtQuantity.Size = New System.Drawing.Size(80, 22)
        Me.txtQuantity.Text = "1"
        '
        'frmAddTicker
        '
        Me.ClientSize = New System.Drawing.Size(240, 293)
        Me.Controls.Add(Me.txtQuantity)
        Me.Controls.Add(Me.lblQuantity)
        Me.Controls.Add(Me.btnUseCurrent)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.txtBasePrice)
        Me.Controls.Add(Me.lblBasePrice)
        Me.Controls.Add(Me.txtTicker)
        Me.Controls.Add(Me.lblTicker)
        Me.Menu = Me.MainMenu
        Me.Text = "Add Ticker"

    End Sub

End Class
