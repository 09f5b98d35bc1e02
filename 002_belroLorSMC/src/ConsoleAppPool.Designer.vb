<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Console
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Console))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblInstallMail = New System.Windows.Forms.LinkLabel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.lblUpgrade = New System.Windows.Forms.LinkLabel()
        Me.lblConfig = New System.Windows.Forms.LinkLabel()
        Me.lblNewInstall = New System.Windows.Forms.LinkLabel()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.IntroPanel = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabConnection = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtConnectLog = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ConnectPanel = New System.Windows.Forms.Panel()
        Me.txtConnString = New System.Windows.Forms.TextBox()
        Me.chkRemConnect = New System.Windows.Forms.CheckBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.radUserpass = New System.Windows.Forms.RadioButton()
        Me.radWinNT = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDatabase = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.ScriptPanel = New System.Windows.Forms.Panel()
        Me.txtDBCreateScript = New System.Windows.Forms.TextBox()
        Me.pnlDBName = New System.Windows.Forms.Panel()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtScriptDBName = New System.Windows.Forms.TextBox()
        Me.btnExecuteScripts = New System.Windows.Forms.Button()
        Me.txtDataScript = New System.Windows.Forms.TextBox()
        Me.txtStructScript = New System.Windows.Forms.TextBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txtXMLScript = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.btnBrowserXML = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.ImageProgress = New System.Windows.Forms.PictureBox()
        Me.TabWinServices = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.txtServicesLog = New System.Windows.Forms.TextBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.pbWinInstallProgress = New System.Windows.Forms.PictureBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.btnRun = New System.Windows.Forms.Button()
        Me.txtWinsInstaller = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TabDatabase = New System.Windows.Forms.TabPage()
        Me.TabApplication = New System.Windows.Forms.TabPage()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutBelroLorSMCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlineHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel3.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel11.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel12.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabConnection.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.ConnectPanel.SuspendLayout()
        Me.ScriptPanel.SuspendLayout()
        Me.pnlDBName.SuspendLayout()
        CType(Me.ImageProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabWinServices.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.pbWinInstallProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Controls.Add(Me.StatusBar1)
        Me.Panel3.Controls.Add(Me.Panel7)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 553)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(882, 24)
        Me.Panel3.TabIndex = 1
        '
        'StatusBar1
        '
        Me.StatusBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusBar1.Location = New System.Drawing.Point(0, 0)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(882, 24)
        Me.StatusBar1.TabIndex = 2
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Text = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 865
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Panel7.Size = New System.Drawing.Size(882, 24)
        Me.Panel7.TabIndex = 3
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.lblInstallMail)
        Me.Panel1.Controls.Add(Me.PictureBox3)
        Me.Panel1.Controls.Add(Me.lblUpgrade)
        Me.Panel1.Controls.Add(Me.lblConfig)
        Me.Panel1.Controls.Add(Me.lblNewInstall)
        Me.Panel1.Controls.Add(Me.Panel11)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(7, 5, 7, 7)
        Me.Panel1.Size = New System.Drawing.Size(186, 529)
        Me.Panel1.TabIndex = 2
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(7, 517)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(172, 5)
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'lblInstallMail
        '
        Me.lblInstallMail.ActiveLinkColor = System.Drawing.Color.Transparent
        Me.lblInstallMail.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.lblInstallMail.Image = CType(resources.GetObject("lblInstallMail.Image"), System.Drawing.Image)
        Me.lblInstallMail.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblInstallMail.LinkArea = New System.Windows.Forms.LinkArea(8, 23)
        Me.lblInstallMail.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblInstallMail.LinkColor = System.Drawing.Color.Black
        Me.lblInstallMail.Location = New System.Drawing.Point(16, 72)
        Me.lblInstallMail.Name = "lblInstallMail"
        Me.lblInstallMail.Size = New System.Drawing.Size(152, 23)
        Me.lblInstallMail.TabIndex = 7
        Me.lblInstallMail.TabStop = True
        Me.lblInstallMail.Text = "        Install Mail Components"
        Me.lblInstallMail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblInstallMail.UseCompatibleTextRendering = True
        Me.lblInstallMail.VisitedLinkColor = System.Drawing.Color.Black
        '
        'PictureBox3
        '
        Me.PictureBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox3.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(7, 517)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(170, 1)
        Me.PictureBox3.TabIndex = 6
        Me.PictureBox3.TabStop = False
        Me.PictureBox3.Visible = False
        '
        'lblUpgrade
        '
        Me.lblUpgrade.ActiveLinkColor = System.Drawing.Color.Transparent
        Me.lblUpgrade.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.lblUpgrade.Image = CType(resources.GetObject("lblUpgrade.Image"), System.Drawing.Image)
        Me.lblUpgrade.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUpgrade.LinkArea = New System.Windows.Forms.LinkArea(8, 15)
        Me.lblUpgrade.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblUpgrade.LinkColor = System.Drawing.Color.Black
        Me.lblUpgrade.Location = New System.Drawing.Point(16, 120)
        Me.lblUpgrade.Name = "lblUpgrade"
        Me.lblUpgrade.Size = New System.Drawing.Size(152, 23)
        Me.lblUpgrade.TabIndex = 5
        Me.lblUpgrade.TabStop = True
        Me.lblUpgrade.Text = "        Upgrade"
        Me.lblUpgrade.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblUpgrade.UseCompatibleTextRendering = True
        Me.lblUpgrade.Visible = False
        Me.lblUpgrade.VisitedLinkColor = System.Drawing.Color.Black
        '
        'lblConfig
        '
        Me.lblConfig.ActiveLinkColor = System.Drawing.Color.Transparent
        Me.lblConfig.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.lblConfig.Image = CType(resources.GetObject("lblConfig.Image"), System.Drawing.Image)
        Me.lblConfig.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConfig.LinkArea = New System.Windows.Forms.LinkArea(8, 17)
        Me.lblConfig.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblConfig.LinkColor = System.Drawing.Color.Black
        Me.lblConfig.Location = New System.Drawing.Point(16, 96)
        Me.lblConfig.Name = "lblConfig"
        Me.lblConfig.Size = New System.Drawing.Size(152, 23)
        Me.lblConfig.TabIndex = 4
        Me.lblConfig.TabStop = True
        Me.lblConfig.Text = "        Configure"
        Me.lblConfig.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConfig.UseCompatibleTextRendering = True
        Me.lblConfig.VisitedLinkColor = System.Drawing.Color.Black
        '
        'lblNewInstall
        '
        Me.lblNewInstall.ActiveLinkColor = System.Drawing.Color.Transparent
        Me.lblNewInstall.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.lblNewInstall.Image = CType(resources.GetObject("lblNewInstall.Image"), System.Drawing.Image)
        Me.lblNewInstall.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNewInstall.LinkArea = New System.Windows.Forms.LinkArea(8, 19)
        Me.lblNewInstall.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lblNewInstall.LinkColor = System.Drawing.Color.Black
        Me.lblNewInstall.Location = New System.Drawing.Point(16, 48)
        Me.lblNewInstall.Name = "lblNewInstall"
        Me.lblNewInstall.Size = New System.Drawing.Size(152, 23)
        Me.lblNewInstall.TabIndex = 3
        Me.lblNewInstall.TabStop = True
        Me.lblNewInstall.Text = "        New Installation"
        Me.lblNewInstall.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblNewInstall.UseCompatibleTextRendering = True
        Me.lblNewInstall.VisitedLinkColor = System.Drawing.Color.Black
        '
        'Panel11
        '
        Me.Panel11.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel11.Controls.Add(Me.Label19)
        Me.Panel11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel11.Location = New System.Drawing.Point(7, 5)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(172, 33)
        Me.Panel11.TabIndex = 2
        '
        'Label19
        '
        Me.Label19.BackColor = System.Drawing.SystemColors.Control
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.Color.White
        Me.Label19.Image = CType(resources.GetObject("Label19.Image"), System.Drawing.Image)
        Me.Label19.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label19.Location = New System.Drawing.Point(-2, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(174, 33)
        Me.Label19.TabIndex = 2
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label19.UseCompatibleTextRendering = True
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox2.Location = New System.Drawing.Point(7, 5)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(172, 517)
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'Panel12
        '
        Me.Panel12.Controls.Add(Me.IntroPanel)
        Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel12.Location = New System.Drawing.Point(186, 24)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Padding = New System.Windows.Forms.Padding(0, 10, 7, 0)
        Me.Panel12.Size = New System.Drawing.Size(696, 529)
        Me.Panel12.TabIndex = 3
        '
        'IntroPanel
        '
        Me.IntroPanel.BackColor = System.Drawing.Color.Transparent
        Me.IntroPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IntroPanel.Location = New System.Drawing.Point(0, 10)
        Me.IntroPanel.Name = "IntroPanel"
        Me.IntroPanel.Padding = New System.Windows.Forms.Padding(0, 0, 0, 7)
        Me.IntroPanel.Size = New System.Drawing.Size(689, 519)
        Me.IntroPanel.TabIndex = 22
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Controls.Add(Me.TabControl1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(186, 24)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 5, 5, 5)
        Me.Panel2.Size = New System.Drawing.Size(696, 529)
        Me.Panel2.TabIndex = 4
        Me.Panel2.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabConnection)
        Me.TabControl1.Controls.Add(Me.TabWinServices)
        Me.TabControl1.Controls.Add(Me.TabDatabase)
        Me.TabControl1.Controls.Add(Me.TabApplication)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ItemSize = New System.Drawing.Size(70, 20)
        Me.TabControl1.Location = New System.Drawing.Point(0, 5)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New System.Drawing.Point(8, 3)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(691, 519)
        Me.TabControl1.TabIndex = 24
        '
        'TabConnection
        '
        Me.TabConnection.BackColor = System.Drawing.Color.Transparent
        Me.TabConnection.Controls.Add(Me.GroupBox2)
        Me.TabConnection.Controls.Add(Me.TableLayoutPanel1)
        Me.TabConnection.Location = New System.Drawing.Point(4, 24)
        Me.TabConnection.Name = "TabConnection"
        Me.TabConnection.Padding = New System.Windows.Forms.Padding(10)
        Me.TabConnection.Size = New System.Drawing.Size(683, 491)
        Me.TabConnection.TabIndex = 0
        Me.TabConnection.Text = "Connection"
        Me.TabConnection.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtConnectLog)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(10, 368)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(10)
        Me.GroupBox2.Size = New System.Drawing.Size(663, 113)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Connection Log"
        '
        'txtConnectLog
        '
        Me.txtConnectLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtConnectLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtConnectLog.ForeColor = System.Drawing.Color.Black
        Me.txtConnectLog.Location = New System.Drawing.Point(10, 23)
        Me.txtConnectLog.Multiline = True
        Me.txtConnectLog.Name = "txtConnectLog"
        Me.txtConnectLog.ReadOnly = True
        Me.txtConnectLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtConnectLog.Size = New System.Drawing.Size(643, 80)
        Me.txtConnectLog.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.ConnectPanel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ScriptPanel, 1, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(10, 10)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(663, 358)
        Me.TableLayoutPanel1.TabIndex = 29
        '
        'ConnectPanel
        '
        Me.ConnectPanel.BackColor = System.Drawing.Color.Transparent
        Me.ConnectPanel.Controls.Add(Me.txtConnString)
        Me.ConnectPanel.Controls.Add(Me.chkRemConnect)
        Me.ConnectPanel.Controls.Add(Me.LinkLabel1)
        Me.ConnectPanel.Controls.Add(Me.Label5)
        Me.ConnectPanel.Controls.Add(Me.Label4)
        Me.ConnectPanel.Controls.Add(Me.radUserpass)
        Me.ConnectPanel.Controls.Add(Me.radWinNT)
        Me.ConnectPanel.Controls.Add(Me.Label3)
        Me.ConnectPanel.Controls.Add(Me.Label2)
        Me.ConnectPanel.Controls.Add(Me.txtServerName)
        Me.ConnectPanel.Controls.Add(Me.Label1)
        Me.ConnectPanel.Controls.Add(Me.txtDatabase)
        Me.ConnectPanel.Controls.Add(Me.Button1)
        Me.ConnectPanel.Controls.Add(Me.Label6)
        Me.ConnectPanel.Controls.Add(Me.txtPassword)
        Me.ConnectPanel.Controls.Add(Me.txtUsername)
        Me.ConnectPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConnectPanel.Location = New System.Drawing.Point(3, 3)
        Me.ConnectPanel.Name = "ConnectPanel"
        Me.ConnectPanel.Padding = New System.Windows.Forms.Padding(3)
        Me.ConnectPanel.Size = New System.Drawing.Size(325, 352)
        Me.ConnectPanel.TabIndex = 27
        '
        'txtConnString
        '
        Me.txtConnString.BackColor = System.Drawing.SystemColors.Window
        Me.txtConnString.HideSelection = False
        Me.txtConnString.Location = New System.Drawing.Point(38, 270)
        Me.txtConnString.Multiline = True
        Me.txtConnString.Name = "txtConnString"
        Me.txtConnString.ReadOnly = True
        Me.txtConnString.Size = New System.Drawing.Size(282, 68)
        Me.txtConnString.TabIndex = 14
        Me.txtConnString.Visible = False
        '
        'chkRemConnect
        '
        Me.chkRemConnect.AutoSize = True
        Me.chkRemConnect.Location = New System.Drawing.Point(41, 215)
        Me.chkRemConnect.Name = "chkRemConnect"
        Me.chkRemConnect.Size = New System.Drawing.Size(134, 17)
        Me.chkRemConnect.TabIndex = 13
        Me.chkRemConnect.Text = "Remember Connection"
        Me.chkRemConnect.UseVisualStyleBackColor = True
        Me.chkRemConnect.Visible = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(20, 246)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(128, 13)
        Me.LinkLabel1.TabIndex = 12
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Display Connection String"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(56, 146)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Password:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(56, 122)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Username:"
        '
        'radUserpass
        '
        Me.radUserpass.Location = New System.Drawing.Point(40, 104)
        Me.radUserpass.Name = "radUserpass"
        Me.radUserpass.Size = New System.Drawing.Size(240, 16)
        Me.radUserpass.TabIndex = 3
        Me.radUserpass.Text = "Use a specific username and password:"
        '
        'radWinNT
        '
        Me.radWinNT.Checked = True
        Me.radWinNT.Location = New System.Drawing.Point(40, 88)
        Me.radWinNT.Name = "radWinNT"
        Me.radWinNT.Size = New System.Drawing.Size(240, 16)
        Me.radWinNT.TabIndex = 2
        Me.radWinNT.TabStop = True
        Me.radWinNT.Text = "Use Windows NT Integrated Security"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(24, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(280, 16)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "2. Enter information to log on to the server:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(280, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "1. Enter server name:"
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(48, 48)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(272, 20)
        Me.txtServerName.TabIndex = 1
        Me.txtServerName.Text = "localhost"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(280, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Specify the following to connect to SQL Server data:"
        '
        'txtDatabase
        '
        Me.txtDatabase.Location = New System.Drawing.Point(48, 184)
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(272, 20)
        Me.txtDatabase.TabIndex = 5
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(215, 216)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(105, 23)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Connect"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(24, 168)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(280, 16)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "3. Enter database you wish to connect to:"
        '
        'txtPassword
        '
        Me.txtPassword.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtPassword.Enabled = False
        Me.txtPassword.Location = New System.Drawing.Point(112, 144)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(208, 20)
        Me.txtPassword.TabIndex = 4
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtUsername
        '
        Me.txtUsername.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtUsername.Enabled = False
        Me.txtUsername.Location = New System.Drawing.Point(112, 120)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(208, 20)
        Me.txtUsername.TabIndex = 3
        '
        'ScriptPanel
        '
        Me.ScriptPanel.BackColor = System.Drawing.Color.Transparent
        Me.ScriptPanel.Controls.Add(Me.txtDBCreateScript)
        Me.ScriptPanel.Controls.Add(Me.pnlDBName)
        Me.ScriptPanel.Controls.Add(Me.btnExecuteScripts)
        Me.ScriptPanel.Controls.Add(Me.txtDataScript)
        Me.ScriptPanel.Controls.Add(Me.txtStructScript)
        Me.ScriptPanel.Controls.Add(Me.Label29)
        Me.ScriptPanel.Controls.Add(Me.txtXMLScript)
        Me.ScriptPanel.Controls.Add(Me.Label28)
        Me.ScriptPanel.Controls.Add(Me.btnBrowserXML)
        Me.ScriptPanel.Controls.Add(Me.Label16)
        Me.ScriptPanel.Controls.Add(Me.ImageProgress)
        Me.ScriptPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScriptPanel.Location = New System.Drawing.Point(334, 3)
        Me.ScriptPanel.Name = "ScriptPanel"
        Me.ScriptPanel.Padding = New System.Windows.Forms.Padding(3)
        Me.ScriptPanel.Size = New System.Drawing.Size(326, 352)
        Me.ScriptPanel.TabIndex = 28
        Me.ScriptPanel.Visible = False
        '
        'txtDBCreateScript
        '
        Me.txtDBCreateScript.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtDBCreateScript.Location = New System.Drawing.Point(25, 122)
        Me.txtDBCreateScript.Name = "txtDBCreateScript"
        Me.txtDBCreateScript.ReadOnly = True
        Me.txtDBCreateScript.Size = New System.Drawing.Size(296, 20)
        Me.txtDBCreateScript.TabIndex = 16
        '
        'pnlDBName
        '
        Me.pnlDBName.Controls.Add(Me.Label27)
        Me.pnlDBName.Controls.Add(Me.txtScriptDBName)
        Me.pnlDBName.Location = New System.Drawing.Point(24, 199)
        Me.pnlDBName.Name = "pnlDBName"
        Me.pnlDBName.Size = New System.Drawing.Size(212, 24)
        Me.pnlDBName.TabIndex = 15
        Me.pnlDBName.Visible = False
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(-2, 5)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(58, 16)
        Me.Label27.TabIndex = 13
        Me.Label27.Text = "DB Name"
        '
        'txtScriptDBName
        '
        Me.txtScriptDBName.BackColor = System.Drawing.SystemColors.Window
        Me.txtScriptDBName.Location = New System.Drawing.Point(56, 2)
        Me.txtScriptDBName.Name = "txtScriptDBName"
        Me.txtScriptDBName.Size = New System.Drawing.Size(153, 20)
        Me.txtScriptDBName.TabIndex = 12
        Me.txtScriptDBName.Text = "BelroLor"
        '
        'btnExecuteScripts
        '
        Me.btnExecuteScripts.Enabled = False
        Me.btnExecuteScripts.Location = New System.Drawing.Point(249, 200)
        Me.btnExecuteScripts.Name = "btnExecuteScripts"
        Me.btnExecuteScripts.Size = New System.Drawing.Size(72, 23)
        Me.btnExecuteScripts.TabIndex = 10
        Me.btnExecuteScripts.Text = "Execute"
        '
        'txtDataScript
        '
        Me.txtDataScript.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtDataScript.Location = New System.Drawing.Point(24, 172)
        Me.txtDataScript.Name = "txtDataScript"
        Me.txtDataScript.ReadOnly = True
        Me.txtDataScript.Size = New System.Drawing.Size(297, 20)
        Me.txtDataScript.TabIndex = 8
        '
        'txtStructScript
        '
        Me.txtStructScript.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtStructScript.Location = New System.Drawing.Point(24, 147)
        Me.txtStructScript.Name = "txtStructScript"
        Me.txtStructScript.ReadOnly = True
        Me.txtStructScript.Size = New System.Drawing.Size(296, 20)
        Me.txtStructScript.TabIndex = 6
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(22, 104)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(144, 16)
        Me.Label29.TabIndex = 5
        Me.Label29.Text = "SQL Database Scripts"
        '
        'txtXMLScript
        '
        Me.txtXMLScript.Location = New System.Drawing.Point(24, 56)
        Me.txtXMLScript.Name = "txtXMLScript"
        Me.txtXMLScript.Size = New System.Drawing.Size(297, 20)
        Me.txtXMLScript.TabIndex = 2
        Me.txtXMLScript.Text = "C:\Program Files\AlreRen\BelroLor\Setup\SQLScripts"
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(22, 40)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(266, 16)
        Me.Label28.TabIndex = 1
        Me.Label28.Text = "Locate database creation script (dbcreate.xml)"
        '
        'btnBrowserXML
        '
        Me.btnBrowserXML.Location = New System.Drawing.Point(249, 82)
        Me.btnBrowserXML.Name = "btnBrowserXML"
        Me.btnBrowserXML.Size = New System.Drawing.Size(72, 23)
        Me.btnBrowserXML.TabIndex = 3
        Me.btnBrowserXML.Text = "Browse ..."
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(8, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(312, 16)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "Create new database for belroLor"
        '
        'ImageProgress
        '
        Me.ImageProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ImageProgress.Image = CType(resources.GetObject("ImageProgress.Image"), System.Drawing.Image)
        Me.ImageProgress.Location = New System.Drawing.Point(24, 204)
        Me.ImageProgress.Name = "ImageProgress"
        Me.ImageProgress.Size = New System.Drawing.Size(209, 16)
        Me.ImageProgress.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.ImageProgress.TabIndex = 14
        Me.ImageProgress.TabStop = False
        Me.ImageProgress.Visible = False
        '
        'TabWinServices
        '
        Me.TabWinServices.BackColor = System.Drawing.Color.Transparent
        Me.TabWinServices.Controls.Add(Me.GroupBox4)
        Me.TabWinServices.Controls.Add(Me.Panel5)
        Me.TabWinServices.Location = New System.Drawing.Point(4, 24)
        Me.TabWinServices.Name = "TabWinServices"
        Me.TabWinServices.Size = New System.Drawing.Size(683, 491)
        Me.TabWinServices.TabIndex = 6
        Me.TabWinServices.Text = "Mailing Services"
        Me.TabWinServices.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.txtServicesLog)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(0, 152)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(683, 339)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Windows Services Log"
        '
        'txtServicesLog
        '
        Me.txtServicesLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtServicesLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtServicesLog.Location = New System.Drawing.Point(3, 16)
        Me.txtServicesLog.Multiline = True
        Me.txtServicesLog.Name = "txtServicesLog"
        Me.txtServicesLog.ReadOnly = True
        Me.txtServicesLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtServicesLog.Size = New System.Drawing.Size(677, 320)
        Me.txtServicesLog.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.pbWinInstallProgress)
        Me.Panel5.Controls.Add(Me.Label31)
        Me.Panel5.Controls.Add(Me.Label30)
        Me.Panel5.Controls.Add(Me.Label26)
        Me.Panel5.Controls.Add(Me.btnRun)
        Me.Panel5.Controls.Add(Me.txtWinsInstaller)
        Me.Panel5.Controls.Add(Me.Label20)
        Me.Panel5.Controls.Add(Me.Button2)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(683, 152)
        Me.Panel5.TabIndex = 4
        '
        'pbWinInstallProgress
        '
        Me.pbWinInstallProgress.Image = CType(resources.GetObject("pbWinInstallProgress.Image"), System.Drawing.Image)
        Me.pbWinInstallProgress.Location = New System.Drawing.Point(475, 108)
        Me.pbWinInstallProgress.Name = "pbWinInstallProgress"
        Me.pbWinInstallProgress.Size = New System.Drawing.Size(32, 32)
        Me.pbWinInstallProgress.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbWinInstallProgress.TabIndex = 1
        Me.pbWinInstallProgress.TabStop = False
        Me.pbWinInstallProgress.Visible = False
        '
        'Label31
        '
        Me.Label31.Image = CType(resources.GetObject("Label31.Image"), System.Drawing.Image)
        Me.Label31.Location = New System.Drawing.Point(16, 16)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(16, 23)
        Me.Label31.TabIndex = 6
        '
        'Label30
        '
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.ForeColor = System.Drawing.Color.Black
        Me.Label30.Location = New System.Drawing.Point(40, 16)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(100, 16)
        Me.Label30.TabIndex = 5
        Me.Label30.Text = "NOTE:"
        '
        'Label26
        '
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.Color.Black
        Me.Label26.Location = New System.Drawing.Point(40, 32)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(632, 40)
        Me.Label26.TabIndex = 4
        Me.Label26.Text = resources.GetString("Label26.Text")
        '
        'btnRun
        '
        Me.btnRun.Location = New System.Drawing.Point(468, 112)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(48, 23)
        Me.btnRun.TabIndex = 3
        Me.btnRun.Text = "Run"
        '
        'txtWinsInstaller
        '
        Me.txtWinsInstaller.BackColor = System.Drawing.SystemColors.Window
        Me.txtWinsInstaller.Location = New System.Drawing.Point(28, 112)
        Me.txtWinsInstaller.Name = "txtWinsInstaller"
        Me.txtWinsInstaller.ReadOnly = True
        Me.txtWinsInstaller.Size = New System.Drawing.Size(360, 20)
        Me.txtWinsInstaller.TabIndex = 1
        Me.txtWinsInstaller.Text = "C:\Program Files\AlreRen\BelroLor\BelroLorWindowsServices\"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(12, 80)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(660, 32)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "To install Windows Services, please locate Windows Services installer file. (eg. " & _
    "installsrs.cmd)"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(391, 112)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Browse ..."
        '
        'TabDatabase
        '
        Me.TabDatabase.BackColor = System.Drawing.Color.Transparent
        Me.TabDatabase.Location = New System.Drawing.Point(4, 24)
        Me.TabDatabase.Name = "TabDatabase"
        Me.TabDatabase.Size = New System.Drawing.Size(683, 491)
        Me.TabDatabase.TabIndex = 2
        Me.TabDatabase.Text = "Database Settings"
        Me.TabDatabase.UseVisualStyleBackColor = True
        Me.TabDatabase.Visible = False
        '
        'TabApplication
        '
        Me.TabApplication.BackColor = System.Drawing.Color.Transparent
        Me.TabApplication.Location = New System.Drawing.Point(4, 24)
        Me.TabApplication.Name = "TabApplication"
        Me.TabApplication.Size = New System.Drawing.Size(683, 491)
        Me.TabApplication.TabIndex = 1
        Me.TabApplication.Text = "Application Settings"
        Me.TabApplication.UseVisualStyleBackColor = True
        Me.TabApplication.Visible = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.Size = New System.Drawing.Size(882, 24)
        Me.MenuStrip1.TabIndex = 5
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutBelroLorSMCToolStripMenuItem, Me.OnlineHelpToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'AboutBelroLorSMCToolStripMenuItem
        '
        Me.AboutBelroLorSMCToolStripMenuItem.Name = "AboutBelroLorSMCToolStripMenuItem"
        Me.AboutBelroLorSMCToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.AboutBelroLorSMCToolStripMenuItem.Text = "About belroLor-SMC"
        '
        'OnlineHelpToolStripMenuItem
        '
        Me.OnlineHelpToolStripMenuItem.Name = "OnlineHelpToolStripMenuItem"
        Me.OnlineHelpToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.OnlineHelpToolStripMenuItem.Text = "Online Help"
        '
        'Console
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(882, 577)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel12)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(890, 610)
        Me.Name = "Console"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "belroLor :: System Management Console"
        Me.Panel3.ResumeLayout(False)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel11.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel12.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabConnection.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ConnectPanel.ResumeLayout(False)
        Me.ConnectPanel.PerformLayout()
        Me.ScriptPanel.ResumeLayout(False)
        Me.ScriptPanel.PerformLayout()
        Me.pnlDBName.ResumeLayout(False)
        Me.pnlDBName.PerformLayout()
        CType(Me.ImageProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabWinServices.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        CType(Me.pbWinInstallProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutBelroLorSMCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabConnection As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtConnectLog As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ConnectPanel As System.Windows.Forms.Panel
    Friend WithEvents txtConnString As System.Windows.Forms.TextBox
    Friend WithEvents chkRemConnect As System.Windows.Forms.CheckBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents radUserpass As System.Windows.Forms.RadioButton
    Friend WithEvents radWinNT As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents ScriptPanel As System.Windows.Forms.Panel
    Friend WithEvents pnlDBName As System.Windows.Forms.Panel
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtScriptDBName As System.Windows.Forms.TextBox
    Friend WithEvents btnExecuteScripts As System.Windows.Forms.Button
    Friend WithEvents txtDataScript As System.Windows.Forms.TextBox
    Friend WithEvents txtStructScript As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtXMLScript As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents btnBrowserXML As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents ImageProgress As System.Windows.Forms.PictureBox
    Friend WithEvents TabWinServices As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtServicesLog As System.Windows.Forms.TextBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents btnRun As System.Windows.Forms.Button
    Friend WithEvents txtWinsInstaller As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TabDatabase As System.Windows.Forms.TabPage
    Friend WithEvents TabApplication As System.Windows.Forms.TabPage
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtDBCreateScript As System.Windows.Forms.TextBox
    Friend WithEvents OnlineHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pbWinInstallProgress As System.Windows.Forms.PictureBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblUpgrade As System.Windows.Forms.LinkLabel
    Friend WithEvents lblConfig As System.Windows.Forms.LinkLabel
    Friend WithEvents lblNewInstall As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents IntroPanel As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblInstallMail As System.Windows.Forms.LinkLabel
End Class
