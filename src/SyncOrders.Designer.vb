<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SyncOrders
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SyncOrders))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.查看订单ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.打开目录ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.YunAppToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.YunApp商品表ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.YunApp类别表ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.YunApp客户表ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.YunApp订单ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.YunApp上传商品表ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.注册用户ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.MessageOrder1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TextBoxMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabelNewOrder = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LabelAutoDownloadOrders = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ListBoxLog = New System.Windows.Forms.ListBox()
        Me.GridView1 = New System.Windows.Forms.DataGridView()
        Me.ButtonModStatus = New System.Windows.Forms.Button()
        Me.Button生成单据 = New System.Windows.Forms.Button()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.DropDownList包裹状态 = New System.Windows.Forms.ComboBox()
        Me.ButtonCheckNew = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.API_writebackPackageStatus = New System.Windows.Forms.TextBox()
        Me.API_writebackOrder = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ButtonRefresh = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.API_token = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.API_getOrder = New System.Windows.Forms.TextBox()
        Me.API_URL = New System.Windows.Forms.TextBox()
        Me.ComboBoxSyncOrderUser = New System.Windows.Forms.ComboBox()
        Me.ListBoxImpType = New System.Windows.Forms.ListBox()
        Me.TimerClose = New System.Windows.Forms.Timer(Me.components)
        Me.TimerRepeatDownloadOrders = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.查看订单ToolStripMenuItem, Me.打开目录ToolStripMenuItem, Me.ToolStripMenuItem1, Me.YunAppToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(673, 25)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        '查看订单ToolStripMenuItem
        '
        Me.查看订单ToolStripMenuItem.Name = "查看订单ToolStripMenuItem"
        Me.查看订单ToolStripMenuItem.Size = New System.Drawing.Size(68, 21)
        Me.查看订单ToolStripMenuItem.Text = "查看订单"
        '
        '打开目录ToolStripMenuItem
        '
        Me.打开目录ToolStripMenuItem.Name = "打开目录ToolStripMenuItem"
        Me.打开目录ToolStripMenuItem.Size = New System.Drawing.Size(68, 21)
        Me.打开目录ToolStripMenuItem.Text = "打开目录"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(68, 21)
        Me.ToolStripMenuItem1.Text = "上传商品"
        '
        'YunAppToolStripMenuItem
        '
        Me.YunAppToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.YunApp商品表ToolStripMenuItem1, Me.YunApp类别表ToolStripMenuItem, Me.YunApp客户表ToolStripMenuItem1, Me.YunApp订单ToolStripMenuItem1, Me.ToolStripSeparator2, Me.YunApp上传商品表ToolStripMenuItem1, Me.注册用户ToolStripMenuItem})
        Me.YunAppToolStripMenuItem.Name = "YunAppToolStripMenuItem"
        Me.YunAppToolStripMenuItem.Size = New System.Drawing.Size(65, 21)
        Me.YunAppToolStripMenuItem.Text = "YunApp"
        '
        'YunApp商品表ToolStripMenuItem1
        '
        Me.YunApp商品表ToolStripMenuItem1.Name = "YunApp商品表ToolStripMenuItem1"
        Me.YunApp商品表ToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.YunApp商品表ToolStripMenuItem1.Text = "商品表"
        '
        'YunApp类别表ToolStripMenuItem
        '
        Me.YunApp类别表ToolStripMenuItem.Name = "YunApp类别表ToolStripMenuItem"
        Me.YunApp类别表ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.YunApp类别表ToolStripMenuItem.Text = "类别表"
        '
        'YunApp客户表ToolStripMenuItem1
        '
        Me.YunApp客户表ToolStripMenuItem1.Name = "YunApp客户表ToolStripMenuItem1"
        Me.YunApp客户表ToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.YunApp客户表ToolStripMenuItem1.Text = "用户表"
        '
        'YunApp订单ToolStripMenuItem1
        '
        Me.YunApp订单ToolStripMenuItem1.Name = "YunApp订单ToolStripMenuItem1"
        Me.YunApp订单ToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.YunApp订单ToolStripMenuItem1.Text = "订单"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(149, 6)
        '
        'YunApp上传商品表ToolStripMenuItem1
        '
        Me.YunApp上传商品表ToolStripMenuItem1.Name = "YunApp上传商品表ToolStripMenuItem1"
        Me.YunApp上传商品表ToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.YunApp上传商品表ToolStripMenuItem1.Text = "上传商品"
        '
        '注册用户ToolStripMenuItem
        '
        Me.注册用户ToolStripMenuItem.Name = "注册用户ToolStripMenuItem"
        Me.注册用户ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.注册用户ToolStripMenuItem.Text = "注册用户"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MessageOrder1, Me.TextBoxMsg, Me.ToolStripStatusLabel1, Me.ToolStripStatusLabelNewOrder, Me.LabelAutoDownloadOrders})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 572)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(673, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'MessageOrder1
        '
        Me.MessageOrder1.ForeColor = System.Drawing.Color.Red
        Me.MessageOrder1.LinkColor = System.Drawing.Color.Red
        Me.MessageOrder1.Name = "MessageOrder1"
        Me.MessageOrder1.Size = New System.Drawing.Size(0, 17)
        '
        'TextBoxMsg
        '
        Me.TextBoxMsg.Name = "TextBoxMsg"
        Me.TextBoxMsg.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(44, 17)
        Me.ToolStripStatusLabel1.Text = "新订单"
        '
        'ToolStripStatusLabelNewOrder
        '
        Me.ToolStripStatusLabelNewOrder.Name = "ToolStripStatusLabelNewOrder"
        Me.ToolStripStatusLabelNewOrder.Size = New System.Drawing.Size(18, 17)
        Me.ToolStripStatusLabelNewOrder.Text = "__"
        '
        'LabelAutoDownloadOrders
        '
        Me.LabelAutoDownloadOrders.Name = "LabelAutoDownloadOrders"
        Me.LabelAutoDownloadOrders.Size = New System.Drawing.Size(56, 17)
        Me.LabelAutoDownloadOrders.Text = "自动导入"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 25)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(673, 547)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ListBoxLog)
        Me.TabPage1.Controls.Add(Me.GridView1)
        Me.TabPage1.Controls.Add(Me.ButtonModStatus)
        Me.TabPage1.Controls.Add(Me.Button生成单据)
        Me.TabPage1.Controls.Add(Me.Label19)
        Me.TabPage1.Controls.Add(Me.DropDownList包裹状态)
        Me.TabPage1.Controls.Add(Me.ButtonCheckNew)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(665, 521)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "同步"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ListBoxLog
        '
        Me.ListBoxLog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxLog.FormattingEnabled = True
        Me.ListBoxLog.ItemHeight = 12
        Me.ListBoxLog.Location = New System.Drawing.Point(15, 417)
        Me.ListBoxLog.Name = "ListBoxLog"
        Me.ListBoxLog.Size = New System.Drawing.Size(640, 88)
        Me.ListBoxLog.TabIndex = 21
        '
        'GridView1
        '
        Me.GridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridView1.Location = New System.Drawing.Point(15, 59)
        Me.GridView1.Name = "GridView1"
        Me.GridView1.RowTemplate.Height = 23
        Me.GridView1.Size = New System.Drawing.Size(640, 341)
        Me.GridView1.TabIndex = 20
        '
        'ButtonModStatus
        '
        Me.ButtonModStatus.Location = New System.Drawing.Point(499, 22)
        Me.ButtonModStatus.Name = "ButtonModStatus"
        Me.ButtonModStatus.Size = New System.Drawing.Size(75, 23)
        Me.ButtonModStatus.TabIndex = 19
        Me.ButtonModStatus.Text = "改状态"
        Me.ButtonModStatus.UseVisualStyleBackColor = True
        '
        'Button生成单据
        '
        Me.Button生成单据.Location = New System.Drawing.Point(402, 22)
        Me.Button生成单据.Name = "Button生成单据"
        Me.Button生成单据.Size = New System.Drawing.Size(75, 23)
        Me.Button生成单据.TabIndex = 18
        Me.Button生成单据.Text = "导入单据"
        Me.Button生成单据.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(19, 27)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(53, 12)
        Me.Label19.TabIndex = 17
        Me.Label19.Text = "订单状态"
        '
        'DropDownList包裹状态
        '
        Me.DropDownList包裹状态.DropDownHeight = 300
        Me.DropDownList包裹状态.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDownList包裹状态.DropDownWidth = 300
        Me.DropDownList包裹状态.FormattingEnabled = True
        Me.DropDownList包裹状态.IntegralHeight = False
        Me.DropDownList包裹状态.Items.AddRange(New Object() {"全部", "待发货", "待收货", "已完成"})
        Me.DropDownList包裹状态.Location = New System.Drawing.Point(90, 24)
        Me.DropDownList包裹状态.Name = "DropDownList包裹状态"
        Me.DropDownList包裹状态.Size = New System.Drawing.Size(195, 20)
        Me.DropDownList包裹状态.TabIndex = 16
        '
        'ButtonCheckNew
        '
        Me.ButtonCheckNew.Location = New System.Drawing.Point(307, 22)
        Me.ButtonCheckNew.Name = "ButtonCheckNew"
        Me.ButtonCheckNew.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCheckNew.TabIndex = 15
        Me.ButtonCheckNew.Text = "检查"
        Me.ButtonCheckNew.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.NumericUpDown2)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.API_writebackPackageStatus)
        Me.TabPage2.Controls.Add(Me.API_writebackOrder)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.ButtonRefresh)
        Me.TabPage2.Controls.Add(Me.Button1)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.TextBox1)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.API_token)
        Me.TabPage2.Controls.Add(Me.Label22)
        Me.TabPage2.Controls.Add(Me.Label21)
        Me.TabPage2.Controls.Add(Me.Label20)
        Me.TabPage2.Controls.Add(Me.API_getOrder)
        Me.TabPage2.Controls.Add(Me.API_URL)
        Me.TabPage2.Controls.Add(Me.ComboBoxSyncOrderUser)
        Me.TabPage2.Controls.Add(Me.ListBoxImpType)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(665, 521)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "设置"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(407, 478)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 12)
        Me.Label3.TabIndex = 1121
        Me.Label3.Text = "分钟"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.DecimalPlaces = 2
        Me.NumericUpDown2.Location = New System.Drawing.Point(311, 474)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(69, 21)
        Me.NumericUpDown2.TabIndex = 1120
        Me.NumericUpDown2.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(215, 478)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(77, 12)
        Me.Label7.TabIndex = 1119
        Me.Label7.Text = "导入订单定时"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Enabled = False
        Me.Label5.Location = New System.Drawing.Point(215, 216)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 12)
        Me.Label5.TabIndex = 1117
        Me.Label5.Text = "回写订单状态和包裹号"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Enabled = False
        Me.Label6.Location = New System.Drawing.Point(215, 151)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 12)
        Me.Label6.TabIndex = 1115
        Me.Label6.Text = "回写订单状态"
        '
        'API_writebackPackageStatus
        '
        Me.API_writebackPackageStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.API_writebackPackageStatus.Enabled = False
        Me.API_writebackPackageStatus.Location = New System.Drawing.Point(215, 244)
        Me.API_writebackPackageStatus.Name = "API_writebackPackageStatus"
        Me.API_writebackPackageStatus.Size = New System.Drawing.Size(413, 21)
        Me.API_writebackPackageStatus.TabIndex = 1118
        '
        'API_writebackOrder
        '
        Me.API_writebackOrder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.API_writebackOrder.Enabled = False
        Me.API_writebackOrder.Location = New System.Drawing.Point(215, 179)
        Me.API_writebackOrder.Name = "API_writebackOrder"
        Me.API_writebackOrder.Size = New System.Drawing.Size(413, 21)
        Me.API_writebackOrder.TabIndex = 1116
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 12)
        Me.Label4.TabIndex = 1114
        Me.Label4.Text = "同步源"
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.Location = New System.Drawing.Point(106, 16)
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.Size = New System.Drawing.Size(75, 23)
        Me.ButtonRefresh.TabIndex = 1113
        Me.ButtonRefresh.Text = "刷新"
        Me.ButtonRefresh.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(567, 473)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 24
        Me.Button1.Text = "保存"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(215, 411)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 12)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "指定制单人员"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "ConnectionString", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TextBox1.Location = New System.Drawing.Point(215, 374)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox1.Size = New System.Drawing.Size(413, 21)
        Me.TextBox1.TabIndex = 21
        Me.TextBox1.Text = My.MySettings.Default.ConnectionString
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(215, 346)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(185, 12)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "数据库连接（使用连接助手格式）"
        '
        'API_token
        '
        Me.API_token.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.API_token.Enabled = False
        Me.API_token.Location = New System.Drawing.Point(215, 309)
        Me.API_token.Name = "API_token"
        Me.API_token.Size = New System.Drawing.Size(413, 21)
        Me.API_token.TabIndex = 19
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Enabled = False
        Me.Label22.Location = New System.Drawing.Point(215, 281)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(35, 12)
        Me.Label22.TabIndex = 18
        Me.Label22.Text = "TOKEN"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Enabled = False
        Me.Label21.Location = New System.Drawing.Point(215, 86)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(65, 12)
        Me.Label21.TabIndex = 16
        Me.Label21.Text = "检查新订单"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Enabled = False
        Me.Label20.Location = New System.Drawing.Point(215, 21)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(47, 12)
        Me.Label20.TabIndex = 14
        Me.Label20.Text = "API_URL"
        '
        'API_getOrder
        '
        Me.API_getOrder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.API_getOrder.Enabled = False
        Me.API_getOrder.Location = New System.Drawing.Point(215, 114)
        Me.API_getOrder.Name = "API_getOrder"
        Me.API_getOrder.Size = New System.Drawing.Size(413, 21)
        Me.API_getOrder.TabIndex = 17
        '
        'API_URL
        '
        Me.API_URL.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.API_URL.Enabled = False
        Me.API_URL.Location = New System.Drawing.Point(215, 49)
        Me.API_URL.Name = "API_URL"
        Me.API_URL.Size = New System.Drawing.Size(413, 21)
        Me.API_URL.TabIndex = 15
        '
        'ComboBoxSyncOrderUser
        '
        Me.ComboBoxSyncOrderUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxSyncOrderUser.FormattingEnabled = True
        Me.ComboBoxSyncOrderUser.Location = New System.Drawing.Point(215, 439)
        Me.ComboBoxSyncOrderUser.Name = "ComboBoxSyncOrderUser"
        Me.ComboBoxSyncOrderUser.Size = New System.Drawing.Size(410, 20)
        Me.ComboBoxSyncOrderUser.TabIndex = 23
        '
        'ListBoxImpType
        '
        Me.ListBoxImpType.FormattingEnabled = True
        Me.ListBoxImpType.ItemHeight = 12
        Me.ListBoxImpType.Items.AddRange(New Object() {"通途", "云上商场", "PrestaShop"})
        Me.ListBoxImpType.Location = New System.Drawing.Point(18, 45)
        Me.ListBoxImpType.Name = "ListBoxImpType"
        Me.ListBoxImpType.Size = New System.Drawing.Size(163, 460)
        Me.ListBoxImpType.TabIndex = 8
        '
        'TimerClose
        '
        Me.TimerClose.Interval = 2000
        '
        'SyncOrders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(673, 594)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "SyncOrders"
        Me.Text = "同步助手"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents API_token As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents API_getOrder As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents API_URL As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents ListBoxImpType As System.Windows.Forms.ListBox
    Friend WithEvents ListBoxLog As System.Windows.Forms.ListBox
    Friend WithEvents GridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonModStatus As System.Windows.Forms.Button
    Friend WithEvents Button生成单据 As System.Windows.Forms.Button
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents DropDownList包裹状态 As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonCheckNew As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MessageOrder1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxSyncOrderUser As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TextBoxMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ButtonRefresh As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents API_writebackPackageStatus As System.Windows.Forms.TextBox
    Friend WithEvents API_writebackOrder As System.Windows.Forms.TextBox
    Friend WithEvents 查看订单ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerClose As System.Windows.Forms.Timer
    Friend WithEvents TimerRepeatDownloadOrders As System.Windows.Forms.Timer
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelNewOrder As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LabelAutoDownloadOrders As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents 打开目录ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YunAppToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YunApp商品表ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YunApp类别表ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YunApp客户表ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YunApp订单ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents YunApp上传商品表ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 注册用户ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
End Class
