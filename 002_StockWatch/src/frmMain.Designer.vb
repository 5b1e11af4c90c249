Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        m_PortfolioView = Nothing

        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents C1Chart1 As C1.Win.C1Chart.C1Chart
    Friend WithEvents imlIcons As System.Windows.Forms.ImageList
    Friend WithEvents Start As System.Windows.Forms.ToolBarButton
    Friend WithEvents Details As System.Windows.Forms.ToolBarButton
    Friend WithEvents News As System.Windows.Forms.ToolBarButton
    Friend WithEvents tBar As System.Windows.Forms.ToolBar
    Friend WithEvents List As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditAddTicker As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditDemo As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditDelete As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditSeparator As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditNewPortfolio As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditDeletePortfolio As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditRenamePortfolio As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditAlerts As System.Windows.Forms.MenuItem
    Friend WithEvents Alerts As System.Windows.Forms.ToolBarButton
    Friend WithEvents MenuEditAbout As System.Windows.Forms.MenuItem
    Friend WithEvents MenuEditSeparator1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemHelp As System.Windows.Forms.MenuItem
    Friend WithEvents FullScreen As System.Windows.Forms.ToolBarButton
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents fgStocks As C1.Win.C1FlexGrid.C1FlexGrid
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.MenuEditAddTicker = New System.Windows.Forms.MenuItem
        Me.MenuEditDelete = New System.Windows.Forms.MenuItem
        Me.MenuEditAlerts = New System.Windows.Forms.MenuItem
        Me.MenuEditSeparator1 = New System.Windows.Forms.MenuItem
        Me.MenuEditNewPortfolio = New System.Windows.Forms.MenuItem
        Me.MenuEditRenamePortfolio = New System.Windows.Forms.MenuItem
        Me.MenuEditDeletePortfolio = New System.Windows.Forms.MenuItem
        Me.MenuEditSeparator = New System.Windows.Forms.MenuItem
        Me.MenuEditDemo = New System.Windows.Forms.MenuItem
        Me.MenuEditAbout = New System.Windows.Forms.MenuItem
        Me.MenuItemHelp = New System.Windows.Forms.MenuItem
        Me.C1Chart1 = New C1.Win.C1Chart.C1Chart
        Me.tBar = New System.Windows.Forms.ToolBar
        Me.Start = New System.Windows.Forms.ToolBarButton
        Me.List = New System.Windows.Forms.ToolBarButton
        Me.Details = New System.Windows.Forms.ToolBarButton
        Me.News = New System.Windows.Forms.ToolBarButton
        Me.Alerts = New System.Windows.Forms.ToolBarButton
        Me.FullScreen = New System.Windows.Forms.ToolBarButton
        Me.imlIcons = New System.Windows.Forms.ImageList
        Me.fgStocks = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.Add(Me.MenuFile)
        '
        'MenuFile
        '
        Me.MenuFile.MenuItems.Add(Me.MenuEditAddTicker)
        Me.MenuFile.MenuItems.Add(Me.MenuEditDelete)
        Me.MenuFile.MenuItems.Add(Me.MenuEditAlerts)
        Me.MenuFile.MenuItems.Add(Me.MenuEditSeparator1)
        Me.MenuFile.MenuItems.Add(Me.MenuEditNewPortfolio)
        Me.MenuFile.MenuItems.Add(Me.MenuEditRenamePortfolio)
        Me.MenuFile.MenuItems.Add(Me.MenuEditDeletePortfolio)
        Me.MenuFile.MenuItems.Add(Me.MenuEditSeparator)
        Me.MenuFile.MenuItems.Add(Me.MenuEditDemo)
        Me.MenuFile.MenuItems.Add(Me.MenuEditAbout)
        Me.MenuFile.MenuItems.Add(Me.MenuItemHelp)
        Me.MenuFile.Text = "Edit"
        '
        'MenuEditAddTicker
        '
        Me.MenuEditAddTicker.Text = "Buy Stock"
        '
        'MenuEditDelete
        '
        Me.MenuEditDelete.Text = "Sell Stock"
        '
        'MenuEditAlerts
        '
        Me.MenuEditAlerts.Text = "Edit Alerts"
        '
        'MenuEditSeparator1
        '
        Me.MenuEditSeparator1.Text = "-"
        '
        'MenuEditNewPortfolio
        '
        Me.MenuEditNewPortfolio.Text = "Create Portfolio"
        '
        'MenuEditRenamePortfolio
        '
        Me.MenuEditRenamePortfolio.Text = "Rename Portfolio"
        '
        'MenuEditDeletePortfolio
        '
        Me.MenuEditDeletePortfolio.Text = "Delete Portfolio"
        '
        'MenuEditSeparator
        '
        Me.MenuEditSeparator.Text = "-"
        '
        'MenuEditDemo
        '
        Me.MenuEditDemo.Text = "Demo mode"
        '
        'MenuEditAbout
        '
        Me.MenuEditAbout.Text = "About..."
        '
        'MenuItemHelp
        '
        Me.MenuItemHelp.Text = "Help"
        '
        'C1Chart1
        '
        Me.C1Chart1.BackColor = System.Drawing.Color.FromArgb(CType(211, Byte), CType(211, Byte), CType(211, Byte))
        Me.C1Chart1.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.C1Chart1.Location = New System.Drawing.Point(13, 36)
        Me.C1Chart1.PropBag = "<?xml version=""1.0""?><Chart2DPropBag Version=""""><StyleCollection><NamedStyle" & _
            " Name=""PlotArea"" ParentName=""Area"" StyleData=""Border=1,-16777216,1;"" /><NamedSty" & _
            "le Name=""Legend"" ParentName=""Legend.default"" /><NamedStyle Name=""Footer"" Parent" & _
            "Name=""Control"" StyleData=""Border=1,-16777216,1;"" /><NamedStyle Name=""Area"" Par" & _
            "entName=""Area.default"" /><NamedStyle Name=""Control"" ParentName=""Control.default" & _
            """ StyleData=""ForeColor=-16777216;Border=3,-16777216," & _
            "1;BackColor=-2894893;Font=Tahoma,7;"" /><NamedStyle Name=""AxisX"" ParentName=""Ar" & _
            "ea"" StyleData=""Rotation=0;Border=1,-16777216,1;AlignHorz=2;BackColor=1677721" & _
            "5;Opaque=False;AlignVert=2;"" /><NamedStyle Name=""AxisY"" ParentName=""Area"" StyleDa" & _
            "ta=""Rotation=3;Border=1,-16777216,1;AlignHorz=1;BackColor=16777215;Opaque=Fals" & _
            "e;AlignVert=1;"" /><NamedStyle Name=""LabelStyleDefault"" ParentName=""LabelStyleDe" & _
            "fault.default"" /><NamedStyle Name=""Legend.default"" ParentName=""Control"" StyleD" & _
            "ata=""Border=1,-16777216,1;Wrap=False;AlignVert=0;"" /><NamedStyle Name=""LabelSty" & _
            "leDefault.default"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;BackCo" & _
            "lor=16777215;"" /><NamedStyle Name=""Header"" ParentName=""Control"" StyleData=""Bor" & _
            "der=1,-16777216,1;"" /><NamedStyle Name=""Control.default"" StyleData=""Border=1,-1" & _
            "6777216,1;"" /><NamedStyle Name=""AxisY2"" ParentName=""Area"" StyleData=""Rotation" & _
            "=1;Border=1,-16777216,1;AlignHorz=3;BackColor=16777215;AlignVert=1;"" /><NamedSt" & _
            "yle Name=""Area.default"" ParentName=""Control"" StyleData=""Border=1,-16777216,1;Al" & _
            "ignVert=0;"" /></StyleCollection><ChartGroupsCollection><ChartGroup><DataSeriali" & _
            "zer Hole=""3.4028234663852886E+38"" DefaultSet=""True""><DataSeriesCollection><Data" & _
            "SeriesSerializer SeriesLabel=""series 0""><LineStyle Color=""-4684277"" /><SymbolS" & _
            "tyle Color=""-32944"" /><X>1;2;3;4;5</X><Y>20;22;19;24;25</Y><Y1 /><Y2 /><Y3 /><D" & _
            "ataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSerializer>" & _
            "<DataSeriesSerializer SeriesLabel=""series 1""><LineStyle Color=""-5658199"" /><Sym" & _
            "bolStyle Color=""-10185235"" /><X>1;2;3;4;5</X><Y>8;12;10;12;15</Y><Y1 /><Y2 /><Y3" & _
            " /><DataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSerializ" & _
            "er><DataSeriesSerializer SeriesLabel=""series 2""><LineStyle Color=""-16751616"" /><" & _
            "SymbolStyle Color=""-1828"" /><X>1;2;3;4;5</X><Y>10;16;17;15;23</Y><Y1 /><Y2 /><Y3" & _
            " /><DataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSerializ" & _
            "er><DataSeriesSerializer SeriesLabel=""series 3""><LineStyle Color=""-4343957"" /><" & _
            "SymbolStyle Color=""-2354116"" /><X>1;2;3;4;5</X><Y>16;19;15;22;18</Y><Y1 /><Y2 />" & _
            "<Y3 /><DataTypes>Single;Single;Double;Double;Double</DataTypes></DataSeriesSeria" & _
            "lizer></DataSeriesCollection></DataSerializer><Name>Group1</Name><ChartType>0</C" & _
            "hartType><Pie /><Bar /><HiLoData /><Bubble /><Polar /><Radar /><Use3D>False</Use3" & _
            "D></ChartGroup><ChartGroup><DataSerializer Hole=""3.4028234663852886E+38"" /><Nam" & _
            "e>Group2</Name><ChartType>0</ChartType><Pie /><Bar /><HiLoData /><Bubble /><Pola" & _
            "r /><Radar /></ChartGroup></ChartGroupsCollection><Header Compass=""0"" Visible=""" & _
            "False""><Text /></Header><Footer Compass=""1"" Visible=""False""><Text /></Footer><L" & _
            "egend Compass=""2"" Text="""" Visible=""False"" Orientation=""0"" /><ChartArea /><Axe" & _
            "s><Axis /><Axis /><Axis /></Axes><Data /></Chart2DPropBag>"
        Me.C1Chart1.Size = New System.Drawing.Size(209, 99)
        Me.C1Chart1.SupportInfo = "nQBEDIoDDQfDANgNPQNSBpwAag2RAhQGvgCRDSsDNwdmAE4NAgN9BowAEgxtAroGoQBRDDICzQYdAQ=" & _
            "="
        Me.C1Chart1.Text = "C1Chart1"
        Me.C1Chart1.Visible = False
        '
        'tBar
        '
        Me.tBar.Buttons.Add(Me.Start)
        Me.tBar.Buttons.Add(Me.List)
        Me.tBar.Buttons.Add(Me.Details)
        Me.tBar.Buttons.Add(Me.News)
        Me.tBar.Buttons.Add(Me.Alerts)
        Me.tBar.Buttons.Add(Me.FullScreen)
        Me.tBar.ImageList = Me.imlIcons
        '
        'Start
        '
        Me.Start.ImageIndex = 0
        Me.Start.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'List
        '
        Me.List.ImageIndex = 6
        Me.List.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'Details
        '
        Me.Details.Enabled = False
        Me.Details.ImageIndex = 8
        Me.Details.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'News
        '
        Me.News.Enabled = False
        Me.News.ImageIndex = 3
        Me.News.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'Alerts
        '
        Me.Alerts.ImageIndex = 4
        Me.Alerts.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        '
        'FullScreen
        '
        Me.FullScreen.ImageIndex = 5
        '
        'imlIcons
        '
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource7"), System.Drawing.Image))
        Me.imlIcons.Images.Add(CType(resources.GetObject("resource8"), System.Drawing.Image))
        Me.imlIcons.ImageSize = New System.Drawing.Size(16, 16)
        '
        'fgStocks
        '
        Me.fgStocks.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fgStocks.Location = New System.Drawing.Point(16, 168)
        Me.fgStocks.Size = New System.Drawing.Size(211, 73)
        Me.fgStocks.Styles.EmptyArea.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.fgStocks.Styles.EmptyArea.Border.Color = System.Drawing.SystemColors.ControlDarkDark
        Me.fgStocks.Styles.Fixed.BackColor = System.Drawing.Color.DimGray
        Me.fgStocks.Styles.Fixed.Border.Color = System.Drawing.Color.Black
        Me.fgStocks.Styles.Fixed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fgStocks.Styles.Frozen.BackColor = System.Drawing.Color.Beige
        Me.fgStocks.Styles.Highlight.BackColor = System.Drawing.SystemColors.Highlight
        Me.fgStocks.Styles.Highlight.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.fgStocks.Styles.Search.BackColor = System.Drawing.SystemColors.Highlight
        Me.fgStocks.Styles.Search.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.fgStocks.SupportInfo = "kAFGDIYLBwXOAdoNMQtYBJEBaA2dCh4EswGTDScLPQVrAUwNDgt3BIEBEAxhCrAErAFTDD4KxwQQAA=" & _
            "="
        Me.fgStocks.Visible = False
        '
        'frmMain
        '
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.fgStocks)
        Me.Controls.Add(Me.C1Chart1)
        Me.Controls.Add(Me.tBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu
        Me.Text = "Stock Quotes"

    End Sub

End Class
