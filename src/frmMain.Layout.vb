Imports System.ComponentModel

Partial Class frmMain
    Inherits Form

    ''' <summary>
    ''' デザイナー サポートに必要なメソッドです。
    ''' コード エディターを使って変更しないでください。
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New Container()
        Dim resources As New ComponentResourceManager(GetType(frmMain))
        Dim dataGridViewCellStyle9 As New DataGridViewCellStyle()
        Dim dataGridViewCellStyle10 As New DataGridViewCellStyle()
        Dim dataGridViewCellStyle11 As New DataGridViewCellStyle()
        Dim dataGridViewCellStyle12 As New DataGridViewCellStyle()
        Dim dataGridViewCellStyle13 As New DataGridViewCellStyle()
        Dim dataGridViewCellStyle14 As New DataGridViewCellStyle()
        txtThread = New TextBox()
        StatusStrip1 = New StatusStrip()
        StsStrip1 = New ToolStripStatusLabel()
        btnClear = New Button()
        MenuStrip1 = New MenuStrip()
        ファイルFToolStripMenuItem = New ToolStripMenuItem()
        OpenOToolStripMenuItem = New ToolStripMenuItem()
        OverWriteSToolStripMenuItem = New ToolStripMenuItem()
        SaveAsToolStripMenuItem = New ToolStripMenuItem()
        ToolStripMenuItem1 = New ToolStripSeparator()
        CloseToolStripMenuItem = New ToolStripMenuItem()
        設定ToolStripMenuItem = New ToolStripMenuItem()
        フォントToolStripMenuItem = New ToolStripMenuItem()
        背景色ToolStripMenuItem = New ToolStripMenuItem()
        ハイライト色ToolStripMenuItem = New ToolStripMenuItem()
        削除設定ToolStripMenuItem = New ToolStripMenuItem()
        物理削除ToolStripMenuItem = New ToolStripMenuItem()
        ゴミ箱移動ToolStripMenuItem = New ToolStripMenuItem()
        起動時のツリーToolStripMenuItem = New ToolStripMenuItem()
        展開するToolStripMenuItem = New ToolStripMenuItem()
        展開しないToolStripMenuItem = New ToolStripMenuItem()
        LicenseToolStripMenuItem = New ToolStripMenuItem()
        registKey = New ToolStripMenuItem()
        chkAutoSave = New CheckBox()
        txtSearch = New TextBox()
        Label1 = New Label()
        btnSearch = New Button()
        tbctl = New TabControl()
        tbpg2 = New TabPage()
        btnTop = New Button()
        btnBottom = New Button()
        Button2 = New Button()
        Button1 = New Button()
        ProgressBar2 = New ProgressBar()
        rtxtWResult = New RichTextBox()
        Label3 = New Label()
        txtThreadName = New TextBox()
        Label2 = New Label()
        tbpg1 = New TabPage()
        ProgressBar1 = New ProgressBar()
        tbpg3 = New TabPage()
        btnPatrol = New Button()
        txtUserAgent = New TextBox()
        Label9 = New Label()
        GroupBox2 = New GroupBox()
        btnJsonAllin = New Button()
        txtWebUrls = New TextBox()
        GroupBox1 = New GroupBox()
        btnJsonDel = New Button()
        btnJsonUpd = New Button()
        Label8 = New Label()
        Label7 = New Label()
        Label6 = New Label()
        Label5 = New Label()
        txtWebUrl = New TextBox()
        txtFileName = New TextBox()
        txtBbsName = New TextBox()
        dgvwWeb = New DataGridView()
        bbsName = New DataGridViewTextBoxColumn()
        fileName = New DataGridViewTextBoxColumn()
        numberOfPosts = New DataGridViewTextBoxColumn()
        numberOfPostsAdd = New DataGridViewTextBoxColumn()
        status = New DataGridViewTextBoxColumn()
        webUrl = New DataGridViewTextBoxColumn()
        txtSavePath = New TextBox()
        Label4 = New Label()
        btnDirOpen = New Button()
        treeVwExp = New TreeView()
        FontDialog1 = New FontDialog()
        ColorDialog1 = New ColorDialog()
        spcMain = New SplitContainer()
        ContextMenuStrip1 = New ContextMenuStrip(components)
        開くToolStripMenuItem = New ToolStripMenuItem()
        フォルダ作成ToolStripMenuItem = New ToolStripMenuItem()
        フォルダに移動ToolStripMenuItem = New ToolStripMenuItem()
        リネームToolStripMenuItem = New ToolStripMenuItem()
        削除ToolStripMenuItem = New ToolStripMenuItem()
        ImageList1 = New ImageList(components)
        StatusStrip1.SuspendLayout()
        MenuStrip1.SuspendLayout()
        tbctl.SuspendLayout()
        tbpg2.SuspendLayout()
        tbpg1.SuspendLayout()
        tbpg3.SuspendLayout()
        GroupBox2.SuspendLayout()
        GroupBox1.SuspendLayout()
        CType(dgvwWeb, ISupportInitialize).BeginInit()
        CType(spcMain, ISupportInitialize).BeginInit()
        spcMain.Panel1.SuspendLayout()
        spcMain.Panel2.SuspendLayout()
        spcMain.SuspendLayout()
        ContextMenuStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' txtThread
        ' 
        txtThread.AllowDrop = True
        txtThread.BackColor = SystemColors.Window
        txtThread.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!)
        txtThread.Location = New Point(23, 40)
        txtThread.MaxLength = 0
        txtThread.Multiline = True
        txtThread.Name = "txtThread"
        txtThread.ReadOnly = True
        txtThread.ScrollBars = ScrollBars.Both
        txtThread.Size = New System.Drawing.Size(1278, 779)
        txtThread.TabIndex = 7
        ' 
        ' StatusStrip1
        ' 
        StatusStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        StatusStrip1.Items.AddRange(New ToolStripItem() {StsStrip1})
        StatusStrip1.Location = New Point(0, 1081)
        StatusStrip1.Name = "StatusStrip1"
        StatusStrip1.Size = New System.Drawing.Size(2154, 32)
        StatusStrip1.TabIndex = 2
        StatusStrip1.Text = "StatusStrip1"
        ' 
        ' StsStrip1
        ' 
        StsStrip1.Name = "StsStrip1"
        StsStrip1.Size = New System.Drawing.Size(182, 25)
        StsStrip1.Text = "ToolStripStatusLabel1"
        ' 
        ' btnClear
        ' 
        btnClear.Location = New Point(1387, 662)
        btnClear.Name = "btnClear"
        btnClear.Size = New System.Drawing.Size(154, 40)
        btnClear.TabIndex = 9
        btnClear.Text = "クリア"
        btnClear.UseVisualStyleBackColor = True
        ' 
        ' MenuStrip1
        ' 
        MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        MenuStrip1.Items.AddRange(New ToolStripItem() {ファイルFToolStripMenuItem, 設定ToolStripMenuItem, LicenseToolStripMenuItem})
        MenuStrip1.Location = New Point(0, 0)
        MenuStrip1.Name = "MenuStrip1"
        MenuStrip1.Padding = New System.Windows.Forms.Padding(9, 3, 0, 3)
        MenuStrip1.Size = New System.Drawing.Size(2154, 35)
        MenuStrip1.TabIndex = 4
        MenuStrip1.Text = "MenuStrip1"
        ' 
        ' ファイルFToolStripMenuItem
        ' 
        ファイルFToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {OpenOToolStripMenuItem, OverWriteSToolStripMenuItem, SaveAsToolStripMenuItem, ToolStripMenuItem1, CloseToolStripMenuItem})
        ファイルFToolStripMenuItem.Name = "ファイルFToolStripMenuItem"
        ファイルFToolStripMenuItem.Size = New System.Drawing.Size(98, 29)
        ファイルFToolStripMenuItem.Text = "ファイル(&F)"
        ' 
        ' OpenOToolStripMenuItem
        ' 
        OpenOToolStripMenuItem.Name = "OpenOToolStripMenuItem"
        OpenOToolStripMenuItem.ShortcutKeys = Keys.Control Or Keys.O
        OpenOToolStripMenuItem.Size = New System.Drawing.Size(342, 34)
        OpenOToolStripMenuItem.Text = "開く(O)..."
        ' 
        ' OverWriteSToolStripMenuItem
        ' 
        OverWriteSToolStripMenuItem.Name = "OverWriteSToolStripMenuItem"
        OverWriteSToolStripMenuItem.ShortcutKeys = Keys.Control Or Keys.S
        OverWriteSToolStripMenuItem.Size = New System.Drawing.Size(342, 34)
        OverWriteSToolStripMenuItem.Text = "上書き保存(S)"
        ' 
        ' SaveAsToolStripMenuItem
        ' 
        SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        SaveAsToolStripMenuItem.ShortcutKeys = Keys.Control Or Keys.A
        SaveAsToolStripMenuItem.Size = New System.Drawing.Size(342, 34)
        SaveAsToolStripMenuItem.Text = "名前を付けて保存(A)..."
        ' 
        ' ToolStripMenuItem1
        ' 
        ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        ToolStripMenuItem1.Size = New System.Drawing.Size(339, 6)
        ' 
        ' CloseToolStripMenuItem
        ' 
        CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        CloseToolStripMenuItem.ShortcutKeys = Keys.Control Or Keys.X
        CloseToolStripMenuItem.Size = New System.Drawing.Size(342, 34)
        CloseToolStripMenuItem.Text = "終了(X)"
        ' 
        ' 設定ToolStripMenuItem
        ' 
        設定ToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {フォントToolStripMenuItem, 背景色ToolStripMenuItem, ハイライト色ToolStripMenuItem, 削除設定ToolStripMenuItem, 起動時のツリーToolStripMenuItem})
        設定ToolStripMenuItem.Name = "設定ToolStripMenuItem"
        設定ToolStripMenuItem.Size = New System.Drawing.Size(64, 29)
        設定ToolStripMenuItem.Text = "設定"
        ' 
        ' フォントToolStripMenuItem
        ' 
        フォントToolStripMenuItem.Name = "フォントToolStripMenuItem"
        フォントToolStripMenuItem.Size = New System.Drawing.Size(221, 34)
        フォントToolStripMenuItem.Text = "フォント"
        ' 
        ' 背景色ToolStripMenuItem
        ' 
        背景色ToolStripMenuItem.Name = "背景色ToolStripMenuItem"
        背景色ToolStripMenuItem.Size = New System.Drawing.Size(221, 34)
        背景色ToolStripMenuItem.Text = "背景色"
        ' 
        ' ハイライト色ToolStripMenuItem
        ' 
        ハイライト色ToolStripMenuItem.Name = "ハイライト色ToolStripMenuItem"
        ハイライト色ToolStripMenuItem.Size = New System.Drawing.Size(221, 34)
        ハイライト色ToolStripMenuItem.Text = "ハイライト色"
        ' 
        ' 削除設定ToolStripMenuItem
        ' 
        削除設定ToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {物理削除ToolStripMenuItem, ゴミ箱移動ToolStripMenuItem})
        削除設定ToolStripMenuItem.Name = "削除設定ToolStripMenuItem"
        削除設定ToolStripMenuItem.Size = New System.Drawing.Size(221, 34)
        削除設定ToolStripMenuItem.Text = "削除設定"
        ' 
        ' 物理削除ToolStripMenuItem
        ' 
        物理削除ToolStripMenuItem.Checked = True
        物理削除ToolStripMenuItem.CheckState = CheckState.Checked
        物理削除ToolStripMenuItem.Name = "物理削除ToolStripMenuItem"
        物理削除ToolStripMenuItem.Size = New System.Drawing.Size(192, 34)
        物理削除ToolStripMenuItem.Text = "物理削除"
        ' 
        ' ゴミ箱移動ToolStripMenuItem
        ' 
        ゴミ箱移動ToolStripMenuItem.Name = "ゴミ箱移動ToolStripMenuItem"
        ゴミ箱移動ToolStripMenuItem.Size = New System.Drawing.Size(192, 34)
        ゴミ箱移動ToolStripMenuItem.Text = "ゴミ箱移動"
        ' 
        ' 起動時のツリーToolStripMenuItem
        ' 
        起動時のツリーToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {展開するToolStripMenuItem, 展開しないToolStripMenuItem})
        起動時のツリーToolStripMenuItem.Name = "起動時のツリーToolStripMenuItem"
        起動時のツリーToolStripMenuItem.Size = New System.Drawing.Size(221, 34)
        起動時のツリーToolStripMenuItem.Text = "起動時のツリー"
        ' 
        ' 展開するToolStripMenuItem
        ' 
        展開するToolStripMenuItem.Checked = True
        展開するToolStripMenuItem.CheckState = CheckState.Checked
        展開するToolStripMenuItem.Name = "展開するToolStripMenuItem"
        展開するToolStripMenuItem.Size = New System.Drawing.Size(193, 34)
        展開するToolStripMenuItem.Text = "展開する"
        ' 
        ' 展開しないToolStripMenuItem
        ' 
        展開しないToolStripMenuItem.Name = "展開しないToolStripMenuItem"
        展開しないToolStripMenuItem.Size = New System.Drawing.Size(193, 34)
        展開しないToolStripMenuItem.Text = "展開しない"
        ' 
        ' LicenseToolStripMenuItem
        ' 
        LicenseToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {registKey})
        LicenseToolStripMenuItem.Name = "LicenseToolStripMenuItem"
        LicenseToolStripMenuItem.Size = New System.Drawing.Size(84, 29)
        LicenseToolStripMenuItem.Text = "License"
        ' 
        ' registKey
        ' 
        registKey.Name = "registKey"
        registKey.Size = New System.Drawing.Size(191, 34)
        registKey.Text = "RegistKey"
        ' 
        ' chkAutoSave
        ' 
        chkAutoSave.AutoSize = True
        chkAutoSave.Checked = True
        chkAutoSave.CheckState = CheckState.Checked
        chkAutoSave.Location = New Point(23, 833)
        chkAutoSave.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        chkAutoSave.Name = "chkAutoSave"
        chkAutoSave.Size = New System.Drawing.Size(454, 29)
        chkAutoSave.TabIndex = 8
        chkAutoSave.Text = "開いたHTMLファイルを以下ののディレクトリに自動保存する"
        chkAutoSave.UseVisualStyleBackColor = True
        ' 
        ' txtSearch
        ' 
        txtSearch.AutoCompleteMode = AutoCompleteMode.Suggest
        txtSearch.AutoCompleteSource = AutoCompleteSource.CustomSource
        txtSearch.BackColor = Color.FromArgb(255, 224, 192)
        txtSearch.Location = New Point(821, 8)
        txtSearch.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        txtSearch.Name = "txtSearch"
        txtSearch.Size = New System.Drawing.Size(205, 31)
        txtSearch.TabIndex = 3
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(709, 22)
        Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(112, 25)
        Label1.TabIndex = 7
        Label1.Text = "抽出キーワード"
        ' 
        ' btnSearch
        ' 
        btnSearch.BackColor = Color.Chartreuse
        btnSearch.Location = New Point(1143, 13)
        btnSearch.Name = "btnSearch"
        btnSearch.Size = New System.Drawing.Size(117, 40)
        btnSearch.TabIndex = 5
        btnSearch.Text = "抽出"
        btnSearch.UseVisualStyleBackColor = False
        ' 
        ' tbctl
        ' 
        tbctl.Controls.Add(tbpg2)
        tbctl.Controls.Add(tbpg1)
        tbctl.Controls.Add(tbpg3)
        tbctl.Location = New Point(11, 13)
        tbctl.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        tbctl.Name = "tbctl"
        tbctl.SelectedIndex = 0
        tbctl.Size = New System.Drawing.Size(1343, 925)
        tbctl.TabIndex = 0
        ' 
        ' tbpg2
        ' 
        tbpg2.BackColor = Color.WhiteSmoke
        tbpg2.Controls.Add(btnTop)
        tbpg2.Controls.Add(btnBottom)
        tbpg2.Controls.Add(Button2)
        tbpg2.Controls.Add(Button1)
        tbpg2.Controls.Add(ProgressBar2)
        tbpg2.Controls.Add(rtxtWResult)
        tbpg2.Controls.Add(Label3)
        tbpg2.Controls.Add(txtThreadName)
        tbpg2.Controls.Add(Label2)
        tbpg2.Controls.Add(txtSearch)
        tbpg2.Controls.Add(btnSearch)
        tbpg2.Controls.Add(Label1)
        tbpg2.Location = New Point(4, 34)
        tbpg2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        tbpg2.Name = "tbpg2"
        tbpg2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        tbpg2.Size = New System.Drawing.Size(1335, 887)
        tbpg2.TabIndex = 1
        tbpg2.Text = "キーワード抽出"
        ' 
        ' btnTop
        ' 
        btnTop.Image = CType(resources.GetObject("btnTop.Image"), System.Drawing.Image)
        btnTop.Location = New Point(1249, 822)
        btnTop.Name = "btnTop"
        btnTop.Size = New System.Drawing.Size(54, 40)
        btnTop.TabIndex = 8
        btnTop.UseVisualStyleBackColor = True
        ' 
        ' btnBottom
        ' 
        btnBottom.Image = CType(resources.GetObject("btnBottom.Image"), System.Drawing.Image)
        btnBottom.Location = New Point(1263, 10)
        btnBottom.Name = "btnBottom"
        btnBottom.Size = New System.Drawing.Size(54, 40)
        btnBottom.TabIndex = 7
        btnBottom.UseVisualStyleBackColor = True
        ' 
        ' Button2
        ' 
        Button2.Location = New Point(1036, 15)
        Button2.Name = "Button2"
        Button2.Size = New System.Drawing.Size(101, 40)
        Button2.TabIndex = 4
        Button2.Text = "履歴クリア"
        Button2.UseVisualStyleBackColor = True
        ' 
        ' Button1
        ' 
        Button1.Location = New Point(604, 8)
        Button1.Name = "Button1"
        Button1.Size = New System.Drawing.Size(101, 40)
        Button1.TabIndex = 2
        Button1.Text = "履歴クリア"
        Button1.UseVisualStyleBackColor = True
        ' 
        ' ProgressBar2
        ' 
        ProgressBar2.Location = New Point(531, 327)
        ProgressBar2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        ProgressBar2.Name = "ProgressBar2"
        ProgressBar2.Size = New System.Drawing.Size(494, 45)
        ProgressBar2.TabIndex = 13
        ProgressBar2.Visible = False
        ' 
        ' rtxtWResult
        ' 
        rtxtWResult.BackColor = SystemColors.Window
        rtxtWResult.BorderStyle = System.Windows.Forms.BorderStyle.None
        rtxtWResult.Location = New Point(23, 73)
        rtxtWResult.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        rtxtWResult.Name = "rtxtWResult"
        rtxtWResult.ReadOnly = True
        rtxtWResult.Size = New System.Drawing.Size(1280, 733)
        rtxtWResult.TabIndex = 6
        rtxtWResult.Text = ""
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(547, 23)
        Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(55, 25)
        Label3.TabIndex = 12
        Label3.Text = "(含む)"
        ' 
        ' txtThreadName
        ' 
        txtThreadName.AutoCompleteMode = AutoCompleteMode.Suggest
        txtThreadName.AutoCompleteSource = AutoCompleteSource.CustomSource
        txtThreadName.BackColor = Color.FromArgb(255, 224, 192)
        txtThreadName.Location = New Point(129, 10)
        txtThreadName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        txtThreadName.Name = "txtThreadName"
        txtThreadName.Size = New System.Drawing.Size(411, 31)
        txtThreadName.TabIndex = 1
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(27, 23)
        Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(100, 25)
        Label2.TabIndex = 10
        Label2.Text = "対象スレッド"
        ' 
        ' tbpg1
        ' 
        tbpg1.BackColor = Color.WhiteSmoke
        tbpg1.Controls.Add(ProgressBar1)
        tbpg1.Controls.Add(txtThread)
        tbpg1.Controls.Add(btnClear)
        tbpg1.Controls.Add(chkAutoSave)
        tbpg1.Location = New Point(4, 34)
        tbpg1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        tbpg1.Name = "tbpg1"
        tbpg1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        tbpg1.Size = New System.Drawing.Size(1335, 887)
        tbpg1.TabIndex = 0
        tbpg1.Text = "テキスト変換"
        ' 
        ' ProgressBar1
        ' 
        ProgressBar1.Location = New Point(531, 327)
        ProgressBar1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        ProgressBar1.Name = "ProgressBar1"
        ProgressBar1.Size = New System.Drawing.Size(494, 45)
        ProgressBar1.TabIndex = 4
        ProgressBar1.Visible = False
        ' 
        ' tbpg3
        ' 
        tbpg3.AutoScroll = True
        tbpg3.Controls.Add(btnPatrol)
        tbpg3.Controls.Add(txtUserAgent)
        tbpg3.Controls.Add(Label9)
        tbpg3.Controls.Add(GroupBox2)
        tbpg3.Controls.Add(GroupBox1)
        tbpg3.Controls.Add(dgvwWeb)
        tbpg3.Location = New Point(4, 34)
        tbpg3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        tbpg3.Name = "tbpg3"
        tbpg3.Size = New System.Drawing.Size(1335, 887)
        tbpg3.TabIndex = 2
        tbpg3.Text = "巡回設定"
        tbpg3.UseVisualStyleBackColor = True
        ' 
        ' btnPatrol
        ' 
        btnPatrol.BackColor = Color.Chartreuse
        btnPatrol.Location = New Point(1193, 5)
        btnPatrol.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        btnPatrol.Name = "btnPatrol"
        btnPatrol.Size = New System.Drawing.Size(117, 55)
        btnPatrol.TabIndex = 10
        btnPatrol.Text = "巡回"
        btnPatrol.UseVisualStyleBackColor = False
        ' 
        ' txtUserAgent
        ' 
        txtUserAgent.BackColor = Color.FromArgb(255, 224, 192)
        txtUserAgent.Location = New Point(119, 13)
        txtUserAgent.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        txtUserAgent.Name = "txtUserAgent"
        txtUserAgent.Size = New System.Drawing.Size(1021, 31)
        txtUserAgent.TabIndex = 9
        ' 
        ' Label9
        ' 
        Label9.AutoSize = True
        Label9.Location = New Point(16, 22)
        Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label9.Name = "Label9"
        Label9.Size = New System.Drawing.Size(100, 25)
        Label9.TabIndex = 3
        Label9.Text = "User Agent"
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(btnJsonAllin)
        GroupBox2.Controls.Add(txtWebUrls)
        GroupBox2.Location = New Point(10, 557)
        GroupBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        GroupBox2.Size = New System.Drawing.Size(1309, 317)
        GroupBox2.TabIndex = 2
        GroupBox2.TabStop = False
        GroupBox2.Text = "巡回スレ一括登録（スレURLのみ）"
        ' 
        ' btnJsonAllin
        ' 
        btnJsonAllin.BackColor = Color.Chartreuse
        btnJsonAllin.Location = New Point(1183, 237)
        btnJsonAllin.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        btnJsonAllin.Name = "btnJsonAllin"
        btnJsonAllin.Size = New System.Drawing.Size(117, 55)
        btnJsonAllin.TabIndex = 18
        btnJsonAllin.Text = "一括登録"
        btnJsonAllin.UseVisualStyleBackColor = False
        ' 
        ' txtWebUrls
        ' 
        txtWebUrls.BackColor = Color.FromArgb(255, 224, 192)
        txtWebUrls.Location = New Point(17, 40)
        txtWebUrls.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        txtWebUrls.Multiline = True
        txtWebUrls.Name = "txtWebUrls"
        txtWebUrls.ScrollBars = ScrollBars.Vertical
        txtWebUrls.Size = New System.Drawing.Size(1130, 254)
        txtWebUrls.TabIndex = 17
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(btnJsonDel)
        GroupBox1.Controls.Add(btnJsonUpd)
        GroupBox1.Controls.Add(Label8)
        GroupBox1.Controls.Add(Label7)
        GroupBox1.Controls.Add(Label6)
        GroupBox1.Controls.Add(Label5)
        GroupBox1.Controls.Add(txtWebUrl)
        GroupBox1.Controls.Add(txtFileName)
        GroupBox1.Controls.Add(txtBbsName)
        GroupBox1.ForeColor = Color.Black
        GroupBox1.Location = New Point(10, 354)
        GroupBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        GroupBox1.Size = New System.Drawing.Size(1309, 190)
        GroupBox1.TabIndex = 1
        GroupBox1.TabStop = False
        GroupBox1.Text = "巡回スレ編集"
        ' 
        ' btnJsonDel
        ' 
        btnJsonDel.BackColor = Color.Gold
        btnJsonDel.Location = New Point(1183, 117)
        btnJsonDel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        btnJsonDel.Name = "btnJsonDel"
        btnJsonDel.Size = New System.Drawing.Size(117, 55)
        btnJsonDel.TabIndex = 16
        btnJsonDel.Text = "削除"
        btnJsonDel.UseVisualStyleBackColor = False
        ' 
        ' btnJsonUpd
        ' 
        btnJsonUpd.BackColor = Color.Chartreuse
        btnJsonUpd.Location = New Point(1054, 118)
        btnJsonUpd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        btnJsonUpd.Name = "btnJsonUpd"
        btnJsonUpd.Size = New System.Drawing.Size(117, 55)
        btnJsonUpd.TabIndex = 15
        btnJsonUpd.Text = "登録／更新"
        btnJsonUpd.UseVisualStyleBackColor = False
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Location = New Point(859, 145)
        Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label8.Name = "Label8"
        Label8.Size = New System.Drawing.Size(178, 25)
        Label8.TabIndex = 6
        Label8.Text = "※任意。(拡張子不要)"
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Location = New Point(9, 148)
        Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(130, 25)
        Label7.TabIndex = 5
        Label7.Text = "ログファイル名 ※"
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Location = New Point(9, 37)
        Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(93, 25)
        Label6.TabIndex = 4
        Label6.Text = "スレタイトル"
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(9, 90)
        Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(70, 25)
        Label5.TabIndex = 3
        Label5.Text = "スレURL"
        ' 
        ' txtWebUrl
        ' 
        txtWebUrl.BackColor = Color.FromArgb(255, 224, 192)
        txtWebUrl.Location = New Point(149, 78)
        txtWebUrl.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        txtWebUrl.Name = "txtWebUrl"
        txtWebUrl.Size = New System.Drawing.Size(895, 31)
        txtWebUrl.TabIndex = 13
        ' 
        ' txtFileName
        ' 
        txtFileName.BackColor = Color.FromArgb(255, 224, 192)
        txtFileName.Location = New Point(149, 135)
        txtFileName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        txtFileName.Name = "txtFileName"
        txtFileName.Size = New System.Drawing.Size(697, 31)
        txtFileName.TabIndex = 14
        ' 
        ' txtBbsName
        ' 
        txtBbsName.BackColor = Color.FromArgb(224, 224, 224)
        txtBbsName.Enabled = False
        txtBbsName.Location = New Point(149, 25)
        txtBbsName.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        txtBbsName.Name = "txtBbsName"
        txtBbsName.Size = New System.Drawing.Size(895, 31)
        txtBbsName.TabIndex = 12
        txtBbsName.TabStop = False
        ' 
        ' dgvwWeb
        ' 
        dgvwWeb.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvwWeb.Columns.AddRange(New DataGridViewColumn() {bbsName, fileName, numberOfPosts, numberOfPostsAdd, status, webUrl})
        dgvwWeb.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        dgvwWeb.Location = New Point(10, 68)
        dgvwWeb.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        dgvwWeb.Name = "dgvwWeb"
        dgvwWeb.RowHeadersWidth = 62
        dgvwWeb.RowTemplate.Height = 25
        dgvwWeb.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvwWeb.Size = New System.Drawing.Size(1317, 255)
        dgvwWeb.TabIndex = 11
        ' 
        ' bbsName
        ' 
        dataGridViewCellStyle9.Alignment = DataGridViewContentAlignment.MiddleLeft
        bbsName.DefaultCellStyle = dataGridViewCellStyle9
        bbsName.HeaderText = "スレタイトル"
        bbsName.MinimumWidth = 8
        bbsName.Name = "bbsName"
        bbsName.Width = 129
        ' 
        ' fileName
        ' 
        dataGridViewCellStyle10.Alignment = DataGridViewContentAlignment.MiddleLeft
        fileName.DefaultCellStyle = dataGridViewCellStyle10
        fileName.HeaderText = "ログファイル名"
        fileName.MinimumWidth = 8
        fileName.Name = "fileName"
        fileName.Width = 143
        ' 
        ' numberOfPosts
        ' 
        dataGridViewCellStyle11.Alignment = DataGridViewContentAlignment.MiddleRight
        numberOfPosts.DefaultCellStyle = dataGridViewCellStyle11
        numberOfPosts.HeaderText = "レス数"
        numberOfPosts.MinimumWidth = 8
        numberOfPosts.Name = "numberOfPosts"
        numberOfPosts.Width = 93
        ' 
        ' numberOfPostsAdd
        ' 
        dataGridViewCellStyle12.Alignment = DataGridViewContentAlignment.MiddleRight
        numberOfPostsAdd.DefaultCellStyle = dataGridViewCellStyle12
        numberOfPostsAdd.HeaderText = "増加数"
        numberOfPostsAdd.MinimumWidth = 8
        numberOfPostsAdd.Name = "numberOfPostsAdd"
        numberOfPostsAdd.Width = 102
        ' 
        ' status
        ' 
        dataGridViewCellStyle13.Alignment = DataGridViewContentAlignment.MiddleLeft
        status.DefaultCellStyle = dataGridViewCellStyle13
        status.HeaderText = "status"
        status.MinimumWidth = 8
        status.Name = "status"
        status.Width = 95
        ' 
        ' webUrl
        ' 
        dataGridViewCellStyle14.Alignment = DataGridViewContentAlignment.MiddleLeft
        webUrl.DefaultCellStyle = dataGridViewCellStyle14
        webUrl.HeaderText = "スレURL"
        webUrl.MinimumWidth = 8
        webUrl.Name = "webUrl"
        webUrl.Width = 106
        ' 
        ' txtSavePath
        ' 
        txtSavePath.BackColor = Color.FromArgb(255, 255, 192)
        txtSavePath.Location = New Point(87, 1020)
        txtSavePath.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        txtSavePath.Name = "txtSavePath"
        txtSavePath.ReadOnly = True
        txtSavePath.Size = New System.Drawing.Size(1938, 31)
        txtSavePath.TabIndex = 19
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(17, 1025)
        Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(66, 25)
        Label4.TabIndex = 11
        Label4.Text = "保存先"
        ' 
        ' btnDirOpen
        ' 
        btnDirOpen.BackColor = Color.Gold
        btnDirOpen.Location = New Point(2034, 1013)
        btnDirOpen.Name = "btnDirOpen"
        btnDirOpen.Size = New System.Drawing.Size(94, 47)
        btnDirOpen.TabIndex = 20
        btnDirOpen.Text = "folder"
        btnDirOpen.UseVisualStyleBackColor = False
        ' 
        ' treeVwExp
        ' 
        treeVwExp.DrawMode = TreeViewDrawMode.OwnerDrawText
        treeVwExp.HideSelection = False
        treeVwExp.Location = New Point(11, 13)
        treeVwExp.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        treeVwExp.Name = "treeVwExp"
        treeVwExp.Size = New System.Drawing.Size(715, 916)
        treeVwExp.TabIndex = 0
        ' 
        ' spcMain
        ' 
        spcMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        spcMain.Location = New Point(17, 45)
        spcMain.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        spcMain.Name = "spcMain"
        ' 
        ' spcMain.Panel1
        ' 
        spcMain.Panel1.Controls.Add(treeVwExp)
        spcMain.Panel1MinSize = 510
        ' 
        ' spcMain.Panel2
        ' 
        spcMain.Panel2.Controls.Add(tbctl)
        spcMain.Panel2MinSize = 940
        spcMain.Size = New System.Drawing.Size(2120, 950)
        spcMain.SplitterDistance = 742
        spcMain.SplitterWidth = 6
        spcMain.TabIndex = 12
        ' 
        ' ContextMenuStrip1
        ' 
        ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        ContextMenuStrip1.Items.AddRange(New ToolStripItem() {開くToolStripMenuItem, フォルダ作成ToolStripMenuItem, フォルダに移動ToolStripMenuItem, リネームToolStripMenuItem, 削除ToolStripMenuItem})
        ContextMenuStrip1.Name = "ContextMenuStrip1"
        ContextMenuStrip1.Size = New System.Drawing.Size(188, 164)
        ' 
        ' 開くToolStripMenuItem
        ' 
        開くToolStripMenuItem.Name = "開くToolStripMenuItem"
        開くToolStripMenuItem.Size = New System.Drawing.Size(187, 32)
        開くToolStripMenuItem.Text = "開く"
        ' 
        ' フォルダ作成ToolStripMenuItem
        ' 
        フォルダ作成ToolStripMenuItem.Name = "フォルダ作成ToolStripMenuItem"
        フォルダ作成ToolStripMenuItem.Size = New System.Drawing.Size(187, 32)
        フォルダ作成ToolStripMenuItem.Text = "フォルダ作成"
        ' 
        ' フォルダに移動ToolStripMenuItem
        ' 
        フォルダに移動ToolStripMenuItem.Name = "フォルダに移動ToolStripMenuItem"
        フォルダに移動ToolStripMenuItem.Size = New System.Drawing.Size(187, 32)
        フォルダに移動ToolStripMenuItem.Text = "フォルダに移動"
        ' 
        ' リネームToolStripMenuItem
        ' 
        リネームToolStripMenuItem.Name = "リネームToolStripMenuItem"
        リネームToolStripMenuItem.Size = New System.Drawing.Size(187, 32)
        リネームToolStripMenuItem.Text = "名称変更"
        ' 
        ' 削除ToolStripMenuItem
        ' 
        削除ToolStripMenuItem.Name = "削除ToolStripMenuItem"
        削除ToolStripMenuItem.Size = New System.Drawing.Size(187, 32)
        削除ToolStripMenuItem.Text = "削除"
        ' 
        ' ImageList1
        ' 
        ImageList1.ColorDepth = ColorDepth.Depth8Bit
        ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), ImageListStreamer)
        ImageList1.TransparentColor = Color.Transparent
        ImageList1.Images.SetKeyName(0, "folder1_48.png")
        ImageList1.Images.SetKeyName(1, "folder2_48.png")
        ImageList1.Images.SetKeyName(2, "text_64.png")
        ' 
        ' frmMain
        ' 
        AutoScaleDimensions = New SizeF(10.0!, 25.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        BackColor = SystemColors.Control
        ClientSize = New System.Drawing.Size(2154, 1113)
        Controls.Add(spcMain)
        Controls.Add(btnDirOpen)
        Controls.Add(Label4)
        Controls.Add(txtSavePath)
        Controls.Add(StatusStrip1)
        Controls.Add(MenuStrip1)
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        MainMenuStrip = MenuStrip1
        Name = "frmMain"
        Text = "5chLogChanger　【5ch過去ログ整形名人】"
        StatusStrip1.ResumeLayout(False)
        StatusStrip1.PerformLayout()
        MenuStrip1.ResumeLayout(False)
        MenuStrip1.PerformLayout()
        tbctl.ResumeLayout(False)
        tbpg2.ResumeLayout(False)
        tbpg2.PerformLayout()
        tbpg1.ResumeLayout(False)
        tbpg1.PerformLayout()
        tbpg3.ResumeLayout(False)
        tbpg3.PerformLayout()
        GroupBox2.ResumeLayout(False)
        GroupBox2.PerformLayout()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        CType(dgvwWeb, ISupportInitialize).EndInit()
        spcMain.Panel1.ResumeLayout(False)
        spcMain.Panel2.ResumeLayout(False)
        CType(spcMain, ISupportInitialize).EndInit()
        spcMain.ResumeLayout(False)
        ContextMenuStrip1.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub
End Class
