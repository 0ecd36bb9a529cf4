<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUploadProducts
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormUploadProducts))
        Me.ButtonAll = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.TextBoxMsg = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStrip打开目录 = New System.Windows.Forms.ToolStripSplitButton()
        Me.ButtonExcel2007 = New System.Windows.Forms.Button()
        Me.ButtonMuAllExt = New System.Windows.Forms.Button()
        Me.ButtonMu = New System.Windows.Forms.Button()
        Me.ButtonNotMu = New System.Windows.Forms.Button()
        Me.ButtonAuto = New System.Windows.Forms.Button()
        Me.ButtonExcel2003 = New System.Windows.Forms.Button()
        Me.TextBoxUserID = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonAll
        '
        Me.ButtonAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAll.Location = New System.Drawing.Point(955, 9)
        Me.ButtonAll.Name = "ButtonAll"
        Me.ButtonAll.Size = New System.Drawing.Size(58, 56)
        Me.ButtonAll.TabIndex = 4
        Me.ButtonAll.Text = "全部商品"
        Me.ButtonAll.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowTemplate.Height = 23
        Me.DataGridView1.Size = New System.Drawing.Size(931, 193)
        Me.DataGridView1.TabIndex = 0
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 6)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.DataGridView1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.DataGridView2)
        Me.SplitContainer1.Size = New System.Drawing.Size(931, 570)
        Me.SplitContainer1.SplitterDistance = 193
        Me.SplitContainer1.TabIndex = 6
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView2.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.ReadOnly = True
        Me.DataGridView2.RowTemplate.Height = 23
        Me.DataGridView2.Size = New System.Drawing.Size(931, 373)
        Me.DataGridView2.TabIndex = 1
        '
        'TextBoxMsg
        '
        Me.TextBoxMsg.Name = "TextBoxMsg"
        Me.TextBoxMsg.Size = New System.Drawing.Size(20, 18)
        Me.TextBoxMsg.Text = "："
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TextBoxMsg, Me.ToolStrip打开目录})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 597)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1026, 23)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStrip打开目录
        '
        Me.ToolStrip打开目录.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStrip打开目录.Image = CType(resources.GetObject("ToolStrip打开目录.Image"), System.Drawing.Image)
        Me.ToolStrip打开目录.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStrip打开目录.Name = "ToolStrip打开目录"
        Me.ToolStrip打开目录.Size = New System.Drawing.Size(72, 21)
        Me.ToolStrip打开目录.Text = "打开目录"
        '
        'ButtonExcel2007
        '
        Me.ButtonExcel2007.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonExcel2007.Location = New System.Drawing.Point(955, 70)
        Me.ButtonExcel2007.Name = "ButtonExcel2007"
        Me.ButtonExcel2007.Size = New System.Drawing.Size(58, 56)
        Me.ButtonExcel2007.TabIndex = 7
        Me.ButtonExcel2007.Text = "EXCEL" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "2007"
        Me.ButtonExcel2007.UseVisualStyleBackColor = True
        '
        'ButtonMuAllExt
        '
        Me.ButtonMuAllExt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMuAllExt.Location = New System.Drawing.Point(955, 255)
        Me.ButtonMuAllExt.Name = "ButtonMuAllExt"
        Me.ButtonMuAllExt.Size = New System.Drawing.Size(58, 56)
        Me.ButtonMuAllExt.TabIndex = 8
        Me.ButtonMuAllExt.Text = "MU商品展开"
        Me.ButtonMuAllExt.UseVisualStyleBackColor = True
        '
        'ButtonMu
        '
        Me.ButtonMu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMu.Location = New System.Drawing.Point(955, 131)
        Me.ButtonMu.Name = "ButtonMu"
        Me.ButtonMu.Size = New System.Drawing.Size(58, 56)
        Me.ButtonMu.TabIndex = 10
        Me.ButtonMu.Text = "MU 的商品"
        Me.ButtonMu.UseVisualStyleBackColor = True
        '
        'ButtonNotMu
        '
        Me.ButtonNotMu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNotMu.Location = New System.Drawing.Point(955, 193)
        Me.ButtonNotMu.Name = "ButtonNotMu"
        Me.ButtonNotMu.Size = New System.Drawing.Size(58, 56)
        Me.ButtonNotMu.TabIndex = 11
        Me.ButtonNotMu.Text = "非 MU 的商品"
        Me.ButtonNotMu.UseVisualStyleBackColor = True
        '
        'ButtonAuto
        '
        Me.ButtonAuto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonAuto.Location = New System.Drawing.Point(955, 317)
        Me.ButtonAuto.Name = "ButtonAuto"
        Me.ButtonAuto.Size = New System.Drawing.Size(58, 56)
        Me.ButtonAuto.TabIndex = 12
        Me.ButtonAuto.Text = "全自动"
        Me.ButtonAuto.UseVisualStyleBackColor = True
        '
        'ButtonExcel2003
        '
        Me.ButtonExcel2003.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonExcel2003.Location = New System.Drawing.Point(955, 379)
        Me.ButtonExcel2003.Name = "ButtonExcel2003"
        Me.ButtonExcel2003.Size = New System.Drawing.Size(58, 56)
        Me.ButtonExcel2003.TabIndex = 13
        Me.ButtonExcel2003.Text = "EXCEL" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "2003"
        Me.ButtonExcel2003.UseVisualStyleBackColor = True
        '
        'TextBoxUserID
        '
        Me.TextBoxUserID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxUserID.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "SyncUserID", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TextBoxUserID.Location = New System.Drawing.Point(955, 549)
        Me.TextBoxUserID.Name = "TextBoxUserID"
        Me.TextBoxUserID.Size = New System.Drawing.Size(58, 21)
        Me.TextBoxUserID.TabIndex = 14
        Me.TextBoxUserID.Text = My.MySettings.Default.SyncUserID
        Me.TextBoxUserID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(958, 529)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "商品标识"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.Location = New System.Drawing.Point(955, 441)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(58, 44)
        Me.RichTextBox1.TabIndex = 16
        Me.RichTextBox1.Text = ""
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(118, 603)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(119, 12)
        Me.LinkLabel1.TabIndex = 17
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "下载Excel2007补丁包"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Checked = My.MySettings.Default.AutoExp
        Me.CheckBox1.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "AutoExp", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CheckBox1.Location = New System.Drawing.Point(960, 491)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(48, 16)
        Me.CheckBox1.TabIndex = 18
        Me.CheckBox1.Text = "自动"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'FormUploadProducts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1026, 620)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBoxUserID)
        Me.Controls.Add(Me.ButtonExcel2003)
        Me.Controls.Add(Me.ButtonAuto)
        Me.Controls.Add(Me.ButtonNotMu)
        Me.Controls.Add(Me.ButtonMu)
        Me.Controls.Add(Me.ButtonMuAllExt)
        Me.Controls.Add(Me.ButtonExcel2007)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ButtonAll)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "FormUploadProducts"
        Me.Text = "销售表"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonAll As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents TextBoxMsg As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ButtonExcel2007 As System.Windows.Forms.Button
    Friend WithEvents ButtonMuAllExt As System.Windows.Forms.Button
    Friend WithEvents ButtonMu As System.Windows.Forms.Button
    Friend WithEvents ButtonNotMu As System.Windows.Forms.Button
    Friend WithEvents ButtonAuto As System.Windows.Forms.Button
    Friend WithEvents ButtonExcel2003 As System.Windows.Forms.Button
    Friend WithEvents TextBoxUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents ToolStrip打开目录 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox

End Class
