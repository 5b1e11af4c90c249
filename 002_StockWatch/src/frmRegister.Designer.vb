Option Strict Off
Option Explicit On
Partial Class frmRegister
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
	Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
	Friend WithEvents lblName As System.Windows.Forms.Label
	Friend WithEvents txtName As System.Windows.Forms.TextBox
	Friend WithEvents lblEmail As System.Windows.Forms.Label
	Friend WithEvents txtEmail As System.Windows.Forms.TextBox
	Friend WithEvents lblKey As System.Windows.Forms.Label
	Friend WithEvents txtKey As System.Windows.Forms.TextBox
	Friend WithEvents btnRegister As System.Windows.Forms.Button
	Friend WithEvents btnCancel As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.MainMenu = New System.Windows.Forms.MainMenu
		Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
		Me.lblName = New System.Windows.Forms.Label
		Me.txtName = New System.Windows.Forms.TextBox
		Me.lblEmail = New System.Windows.Forms.Label
		Me.txtEmail = New System.Windows.Forms.TextBox
		Me.lblKey = New System.Windows.Forms.Label
		Me.txtKey = New System.Windows.Forms.TextBox
		Me.btnRegister = New System.Windows.Forms.Button
		Me.btnCancel = New System.Windows.Forms.Button
		'
		'lblName
		'
		Me.lblName.Location = New System.Drawing.Point(11, 4)
		Me.lblName.Size = New System.Drawing.Size(224, 15)
		Me.lblName.Text = "Name:"
		'
		'txtName
		'
		Me.txtName.Location = New System.Drawing.Point(11, 24)
		Me.txtName.Size = New System.Drawing.Size(224, 22)
		Me.txtName.Text = ""
		'
		'lblEmail
		'
		Me.lblEmail.Location = New System.Drawing.Point(11, 51)
		Me.lblEmail.Size = New System.Drawing.Size(224, 15)
		Me.lblEmail.Text = "Email:"
		'
		'txtEmail
		'
		Me.txtEmail.Location = New System.Drawing.Point(11, 71)
		Me.txtEmail.Size = New System.Drawing.Size(224, 22)
		Me.txtEmail.Text = ""
		'
		'lblKey
		'
		Me.lblKey.Location = New System.Drawing.Point(11, 98)
		Me.lblKey.Size = New System.Drawing.Size(224, 15)
		Me.lblKey.Text = "Activation Key:"
		'
		'txtKey
		'
		Me.txtKey.Location = New System.Drawing.Point(11, 118)
		Me.txtKey.Size = New System.Drawing.Size(224, 22)
		Me.txtKey.Text = ""
		'
		'btnRegister
		'
		Me.btnRegister.Location = New System.Drawing.Point(103, 147)
		Me.btnRegister.Size = New System.Drawing.Size(61, 23)
		Me.btnRegister.Text = "Register"
		'
		'btnCancel
		'
		Me.btnCancel.Location = New System.Drawing.Point(174, 147)
		Me.btnCancel.Size = New System.Drawing.Size(61, 23)
		Me.btnCancel.Text = "Cancel"
		'
		'frmRegister
		'
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnRegister)
		Me.Controls.Add(Me.txtKey)
		Me.Controls.Add(Me.lblKey)
		Me.Controls.Add(Me.txtEmail)
		Me.Controls.Add(Me.lblEmail)
		Me.Controls.Add(Me.txtName)
		Me.Controls.Add(Me.lblName)
		Me.Menu = Me.MainMenu
		Me.Text = "Register Stock Quotes"
	End Sub
#End Region 
End Class
