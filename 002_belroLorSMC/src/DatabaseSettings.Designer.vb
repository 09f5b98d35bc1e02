<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DatabaseSettings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtDSNLog = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.btnCATConfigBrowse = New System.Windows.Forms.Button
        Me.txtCATConfig = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnAWSConfigBrowse = New System.Windows.Forms.Button
        Me.txtAWSConfig = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnWSConfigBrowse = New System.Windows.Forms.Button
        Me.txtWSConfig = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnWebApply = New System.Windows.Forms.Button
        Me.btnConfigBrowse = New System.Windows.Forms.Button
        Me.txtWebConfig = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.btnWinServiceBrowse = New System.Windows.Forms.Button
        Me.txtWinServiceDSN = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.txtDSNLog)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 288)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(10)
        Me.GroupBox1.Size = New System.Drawing.Size(653, 229)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data Source Name Log"
        '
        'txtDSNLog
        '
        Me.txtDSNLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtDSNLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDSNLog.Location = New System.Drawing.Point(10, 23)
        Me.txtDSNLog.Multiline = True
        Me.txtDSNLog.Name = "txtDSNLog"
        Me.txtDSNLog.ReadOnly = True
        Me.txtDSNLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDSNLog.Size = New System.Drawing.Size(633, 196)
        Me.txtDSNLog.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnWinServiceBrowse)
        Me.GroupBox3.Controls.Add(Me.txtWinServiceDSN)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.btnCATConfigBrowse)
        Me.GroupBox3.Controls.Add(Me.txtCATConfig)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.btnAWSConfigBrowse)
        Me.GroupBox3.Controls.Add(Me.txtAWSConfig)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.btnWSConfigBrowse)
        Me.GroupBox3.Controls.Add(Me.txtWSConfig)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.btnWebApply)
        Me.GroupBox3.Controls.Add(Me.btnConfigBrowse)
        Me.GroupBox3.Controls.Add(Me.txtWebConfig)
        Me.GroupBox3.Controls.Add(Me.Label30)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(653, 279)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "belroLor Application Configuration"
        '
        'btnCATConfigBrowse
        '
        Me.btnCATConfigBrowse.Location = New System.Drawing.Point(547, 171)
        Me.btnCATConfigBrowse.Name = "btnCATConfigBrowse"
        Me.btnCATConfigBrowse.Size = New System.Drawing.Size(96, 23)
        Me.btnCATConfigBrowse.TabIndex = 52
        Me.btnCATConfigBrowse.Text = "Browse ..."
        '
        'txtCATConfig
        '
        Me.txtCATConfig.BackColor = System.Drawing.SystemColors.Window
        Me.txtCATConfig.Location = New System.Drawing.Point(48, 173)
        Me.txtCATConfig.Name = "txtCATConfig"
        Me.txtCATConfig.Size = New System.Drawing.Size(493, 20)
        Me.txtCATConfig.TabIndex = 51
        Me.txtCATConfig.Text = "C:\Program Files\AlreRen\BelroLor\versaCAT\Web.Config"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(32, 157)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(240, 16)
        Me.Label3.TabIndex = 50
        Me.Label3.Text = "Locate versaCAT ""web.config"" file"
        '
        'btnAWSConfigBrowse
        '
        Me.btnAWSConfigBrowse.Location = New System.Drawing.Point(547, 128)
        Me.btnAWSConfigBrowse.Name = "btnAWSConfigBrowse"
        Me.btnAWSConfigBrowse.Size = New System.Drawing.Size(96, 23)
        Me.btnAWSConfigBrowse.TabIndex = 49
        Me.btnAWSConfigBrowse.Text = "Browse ..."
        '
        'txtAWSConfig
        '
        Me.txtAWSConfig.BackColor = System.Drawing.SystemColors.Window
        Me.txtAWSConfig.Location = New System.Drawing.Point(48, 130)
        Me.txtAWSConfig.Name = "txtAWSConfig"
        Me.txtAWSConfig.Size = New System.Drawing.Size(493, 20)
        Me.txtAWSConfig.TabIndex = 48
        Me.txtAWSConfig.Text = "C:\Program Files\AlreRen\BelroLor\obdeZo\Web.Config"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(32, 114)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(240, 16)
        Me.Label2.TabIndex = 47
        Me.Label2.Text = "Locate obdeZo ""web.config"" file"
        '
        'btnWSConfigBrowse
        '
        Me.btnWSConfigBrowse.Location = New System.Drawing.Point(547, 84)
        Me.btnWSConfigBrowse.Name = "btnWSConfigBrowse"
        Me.btnWSConfigBrowse.Size = New System.Drawing.Size(96, 23)
        Me.btnWSConfigBrowse.TabIndex = 46
        Me.btnWSConfigBrowse.Text = "Browse ..."
        '
        'txtWSConfig
        '
        Me.txtWSConfig.BackColor = System.Drawing.SystemColors.Window
        Me.txtWSConfig.Location = New System.Drawing.Point(48, 86)
        Me.txtWSConfig.Name = "txtWSConfig"
        Me.txtWSConfig.Size = New System.Drawing.Size(493, 20)
        Me.txtWSConfig.TabIndex = 45
        Me.txtWSConfig.Text = "C:\Program Files\AlreRen\BelroLor\BelroLorWebServices\Web.Config"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(32, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(240, 16)
        Me.Label1.TabIndex = 44
        Me.Label1.Text = "Locate belroLorWebServices ""web.config"" file"
        '
        'btnWebApply
        '
        Me.btnWebApply.Location = New System.Drawing.Point(547, 250)
        Me.btnWebApply.Name = "btnWebApply"
        Me.btnWebApply.Size = New System.Drawing.Size(96, 23)
        Me.btnWebApply.TabIndex = 43
        Me.btnWebApply.Text = "Apply Changes"
        '
        'btnConfigBrowse
        '
        Me.btnConfigBrowse.Location = New System.Drawing.Point(547, 41)
        Me.btnConfigBrowse.Name = "btnConfigBrowse"
        Me.btnConfigBrowse.Size = New System.Drawing.Size(96, 23)
        Me.btnConfigBrowse.TabIndex = 40
        Me.btnConfigBrowse.Text = "Browse ..."
        '
        'txtWebConfig
        '
        Me.txtWebConfig.BackColor = System.Drawing.SystemColors.Window
        Me.txtWebConfig.Location = New System.Drawing.Point(48, 43)
        Me.txtWebConfig.Name = "txtWebConfig"
        Me.txtWebConfig.Size = New System.Drawing.Size(493, 20)
        Me.txtWebConfig.TabIndex = 39
        Me.txtWebConfig.Text = "C:\Program Files\AlreRen\BelroLor\BelroLor\Web.Config"
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(32, 27)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(240, 16)
        Me.Label30.TabIndex = 38
        Me.Label30.Text = "Locate belroLor ""web.config"" file"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox3, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(10, 10)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 285.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(659, 520)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'btnWinServiceBrowse
        '
        Me.btnWinServiceBrowse.Location = New System.Drawing.Point(547, 214)
        Me.btnWinServiceBrowse.Name = "btnWinServiceBrowse"
        Me.btnWinServiceBrowse.Size = New System.Drawing.Size(96, 23)
        Me.btnWinServiceBrowse.TabIndex = 55
        Me.btnWinServiceBrowse.Text = "Browse ..."
        '
        'txtWinServiceDSN
        '
        Me.txtWinServiceDSN.BackColor = System.Drawing.SystemColors.Window
        Me.txtWinServiceDSN.Location = New System.Drawing.Point(48, 216)
        Me.txtWinServiceDSN.Name = "txtWinServiceDSN"
        Me.txtWinServiceDSN.Size = New System.Drawing.Size(493, 20)
        Me.txtWinServiceDSN.TabIndex = 54
        Me.txtWinServiceDSN.Text = "C:\Program Files\AlreRen\BelroLor\belroLorWindowsServices/belroLorDSN.xml"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(32, 200)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(370, 16)
        Me.Label4.TabIndex = 53
        Me.Label4.Text = "Locate belroLor Windows Services ""belroLorDNS.xml"" file"
        '
        'DatabaseSettings
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "DatabaseSettings"
        Me.Padding = New System.Windows.Forms.Padding(10)
        Me.Size = New System.Drawing.Size(679, 540)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnWebApply As System.Windows.Forms.Button
    Friend WithEvents btnConfigBrowse As System.Windows.Forms.Button
    Friend WithEvents txtWebConfig As System.Windows.Forms.TextBox
    Friend WithEvents txtDSNLog As System.Windows.Forms.TextBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnWSConfigBrowse As System.Windows.Forms.Button
    Friend WithEvents txtWSConfig As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCATConfigBrowse As System.Windows.Forms.Button
    Friend WithEvents txtCATConfig As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnAWSConfigBrowse As System.Windows.Forms.Button
    Friend WithEvents txtAWSConfig As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnWinServiceBrowse As System.Windows.Forms.Button
    Friend WithEvents txtWinServiceDSN As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
End Class
