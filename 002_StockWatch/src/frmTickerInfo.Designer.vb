Partial Class frmTickerInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        m_CompanyNames = Nothing
        m_Descriptions = Nothing
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblTicker As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cbTickers As System.Windows.Forms.ComboBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbTickers = New System.Windows.Forms.ComboBox()
        Me.lblTicker = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        '
        'cbTickers
        '
        Me.cbTickers.Location = New System.Drawing.Point(59, 4)
        Me.cbTickers.Size = New System.Drawing.Size(135, 22)
        '
        'lblTicker
        '
        Me.lblTicker.Location = New System.Drawing.Point(6, 6)
        Me.lblTicker.Size = New System.Drawing.Size(45, 13)
        Me.lblTicker.Text = "Ticker:"
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(4, 33)
        Me.lblName.Size = New System.Drawing.Size(231, 15)
        Me.lblName.Text = "Company Name"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(3, 52)
        Me.txtDescription.Multiline = True
        Me.txtDescription.ReadOnly = True
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDescription.Size = New System.Drawing.Size(234, 215)
        Me.txtDescription.Text = "Description"
        '
        'frmTickerInfo
        '
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.lblTicker)
        Me.Controls.Add(Me.cbTickers)
        Me.Text = "Ticker Info"

    End Sub
End Class
