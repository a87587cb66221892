Partial Class fmUCardPay3
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmUCardPay3))
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.lblMsg = New System.Windows.Forms.Label
        Me.lblMode = New System.Windows.Forms.Label
        Me.cmdExit = New System.Windows.Forms.Button
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblProgID = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.TabPage = New C1.Win.C1Command.C1DockingTab
        Me.pag1 = New C1.Win.C1Command.C1DockingTabPage
        Me.lblPrompt = New System.Windows.Forms.Label
        Me.fgLog = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Me.pag3 = New C1.Win.C1Command.C1DockingTabPage
        Me.cmdSignOn = New System.Windows.Forms.Button
        Me.cmdQueryCard = New System.Windows.Forms.Button
        Me.cmdPrintCheck = New System.Windows.Forms.Button
        Me.cmdClear = New System.Windows.Forms.Button
        Me.cmdReturnTxn = New System.Windows.Forms.Button
        Me.pag4 = New C1.Win.C1Command.C1DockingTabPage
        Me.chkLocked = New System.Windows.Forms.CheckBox
        Me.chkAutoAmt = New System.Windows.Forms.CheckBox
        Me.txtBalance_A = New System.Windows.Forms.TextBox
        Me.lblBalance_A = New System.Windows.Forms.Label
        Me.txtTxnAmt_A = New System.Windows.Forms.TextBox
        Me.lblTxnAmt_A = New System.Windows.Forms.Label
        Me.txtBalance_EV_A = New System.Windows.Forms.TextBox
        Me.lblBalance_EV_A = New System.Windows.Forms.Label
        Me.txtTxnTime_A = New System.Windows.Forms.TextBox
        Me.lblTxnTime_A = New System.Windows.Forms.Label
        Me.txtBalance_D = New System.Windows.Forms.TextBox
        Me.lblBalance_D = New System.Windows.Forms.Label
        Me.txtTxnAmt_D = New System.Windows.Forms.TextBox
        Me.lblTxnAmt_D = New System.Windows.Forms.Label
        Me.txtBalance_EV_D = New System.Windows.Forms.TextBox
        Me.lblBalance_EV_D = New System.Windows.Forms.Label
        Me.txtTxnTime_D = New System.Windows.Forms.TextBox
        Me.lblTxnTime_D = New System.Windows.Forms.Label
        Me.txtExpiryDate = New System.Windows.Forms.TextBox
        Me.lblExpiryDate = New System.Windows.Forms.Label
        Me.txtBalance = New System.Windows.Forms.TextBox
        Me.lblBalance = New System.Windows.Forms.Label
        Me.txtCardNo = New System.Windows.Forms.TextBox
        Me.lblCardNo = New System.Windows.Forms.Label
        Me.pag5 = New C1.Win.C1Command.C1DockingTabPage
        Me.fgDongle_Log = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Me.txtEndLog = New System.Windows.Forms.TextBox
        Me.txtStartLog = New System.Windows.Forms.TextBox
        Me.cmdReadCardLog = New System.Windows.Forms.Button
        Me.cmdEndLog = New System.Windows.Forms.Button
        Me.cmdStartLog = New System.Windows.Forms.Button
        Me.pag2 = New C1.Win.C1Command.C1DockingTabPage
        Me.txtMessageHeader = New System.Windows.Forms.TextBox
        Me.cmdMessageHeader = New System.Windows.Forms.Button
        Me.cmdTMAgentNo = New System.Windows.Forms.Button
        Me.txtTMAgentNo = New System.Windows.Forms.TextBox
        Me.cmdTMID = New System.Windows.Forms.Button
        Me.txtTMID = New System.Windows.Forms.TextBox
        Me.txtTCPPort = New System.Windows.Forms.TextBox
        Me.txtTMLocationID = New System.Windows.Forms.TextBox
        Me.cmdTCPPort = New System.Windows.Forms.Button
        Me.cmdTMLocationID = New System.Windows.Forms.Button
        Me.cmdPortNo = New System.Windows.Forms.Button
        Me.txtPort = New System.Windows.Forms.TextBox
        Me.txtHostIP = New System.Windows.Forms.TextBox
        Me.cmdHostIP = New System.Windows.Forms.Button
        Me.cmdSaveCMASxml = New System.Windows.Forms.Button
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        CType(Me.TabPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage.SuspendLayout()
        Me.pag1.SuspendLayout()
        CType(Me.fgLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pag3.SuspendLayout()
        Me.pag4.SuspendLayout()
        Me.pag5.SuspendLayout()
        CType(Me.fgDongle_Log, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pag2.SuspendLayout()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.lblMsg)
        Me.pnlBottom.Controls.Add(Me.lblMode)
        Me.pnlBottom.Controls.Add(Me.cmdExit)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 529)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(792, 41)
        Me.pnlBottom.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(200, 3)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(400, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMode
        '
        Me.lblMode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblMode.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(9, 9)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(146, 26)
        Me.lblMode.TabIndex = 11
        Me.lblMode.Text = "lblMode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(680, 1)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(108, 35)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = True
        Me.cmdExit.Visible = False
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.pnlTop.Controls.Add(Me.lblDate)
        Me.pnlTop.Controls.Add(Me.lblProgID)
        Me.pnlTop.Controls.Add(Me.lblTitle)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(792, 40)
        Me.pnlTop.TabIndex = 2
        '
        'lblDate
        '
        Me.lblDate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblDate.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.Location = New System.Drawing.Point(643, 6)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(146, 26)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "2014-09-11"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblDate.Visible = False
        '
        'lblProgID
        '
        Me.lblProgID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblProgID.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgID.Location = New System.Drawing.Point(12, 9)
        Me.lblProgID.Name = "lblProgID"
        Me.lblProgID.Size = New System.Drawing.Size(110, 26)
        Me.lblProgID.TabIndex = 1
        Me.lblProgID.Text = "lblProgID"
        Me.lblProgID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblProgID.Visible = False
        '
        'lblTitle
        '
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTitle.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(250, 1)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(300, 35)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "悠遊卡扣款作業"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.TabPage)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 40)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(792, 530)
        Me.pnlMain.TabIndex = 3
        '
        'TabPage
        '
        Me.TabPage.Controls.Add(Me.pag1)
        Me.TabPage.Controls.Add(Me.pag3)
        Me.TabPage.Controls.Add(Me.pag4)
        Me.TabPage.Controls.Add(Me.pag5)
        Me.TabPage.Controls.Add(Me.pag2)
        Me.TabPage.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage.ItemSize = New System.Drawing.Size(120, 36)
        Me.TabPage.Location = New System.Drawing.Point(2, 2)
        Me.TabPage.Name = "TabPage"
        Me.TabPage.SelectedIndex = 2
        Me.TabPage.Size = New System.Drawing.Size(787, 480)
        Me.TabPage.TabIndex = 3
        Me.TabPage.TabsSpacing = 1
        Me.TabPage.TabStyle = CType(4, C1.Win.C1Command.TabStyleEnum)
        Me.TabPage.VisualStyleBase = CType(11, C1.Win.C1Command.VisualStyle)
        '
        'pag1
        '
        Me.pag1.CaptionText = "TabPage1"
        Me.pag1.Controls.Add(Me.lblPrompt)
        Me.pag1.Controls.Add(Me.fgLog)
        Me.pag1.Location = New System.Drawing.Point(1, 39)
        Me.pag1.Name = "pag1"
        Me.pag1.Size = New System.Drawing.Size(785, 440)
        Me.pag1.TabIndex = 0
        Me.pag1.Text = "抵扣作業"
        '
        'lblPrompt
        '
        Me.lblPrompt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPrompt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPrompt.Font = New System.Drawing.Font("微軟正黑體", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblPrompt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrompt.Location = New System.Drawing.Point(13, 15)
        Me.lblPrompt.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(763, 126)
        Me.lblPrompt.TabIndex = 25
        Me.lblPrompt.Text = "請刷卡..."
        Me.lblPrompt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fgLog
        '
        Me.fgLog.Cols = 2
        Me.fgLog.ColumnInfo = "2,0,0,0,0,145,Columns:"
        Me.fgLog.ExtendLastCol = True
        Me.fgLog.FixedCols = 0
        Me.fgLog.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgLog.Location = New System.Drawing.Point(13, 154)
        Me.fgLog.Name = "fgLog"
        Me.fgLog.NodeClosedPicture = Nothing
        Me.fgLog.NodeOpenPicture = Nothing
        Me.fgLog.OutlineCol = -1
        Me.fgLog.RowHeightMin = 30
        Me.fgLog.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.fgLog.Size = New System.Drawing.Size(763, 261)
        Me.fgLog.StyleInfo = resources.GetString("fgLog.StyleInfo")
        Me.fgLog.TabIndex = 24
        Me.fgLog.TreeColor = System.Drawing.Color.DarkGray
        Me.fgLog.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'pag3
        '
        Me.pag3.Controls.Add(Me.cmdSignOn)
        Me.pag3.Controls.Add(Me.cmdQueryCard)
        Me.pag3.Controls.Add(Me.cmdPrintCheck)
        Me.pag3.Controls.Add(Me.cmdClear)
        Me.pag3.Controls.Add(Me.cmdReturnTxn)
        Me.pag3.Location = New System.Drawing.Point(1, 39)
        Me.pag3.Name = "pag3"
        Me.pag3.Size = New System.Drawing.Size(785, 440)
        Me.pag3.TabIndex = 2
        Me.pag3.Text = "其它作業"
        '
        'cmdSignOn
        '
        Me.cmdSignOn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSignOn.Location = New System.Drawing.Point(33, 49)
        Me.cmdSignOn.Name = "cmdSignOn"
        Me.cmdSignOn.Size = New System.Drawing.Size(185, 58)
        Me.cmdSignOn.TabIndex = 5
        Me.cmdSignOn.Text = "連線 SignOn"
        Me.cmdSignOn.UseVisualStyleBackColor = True
        '
        'cmdQueryCard
        '
        Me.cmdQueryCard.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdQueryCard.Location = New System.Drawing.Point(33, 166)
        Me.cmdQueryCard.Name = "cmdQueryCard"
        Me.cmdQueryCard.Size = New System.Drawing.Size(185, 58)
        Me.cmdQueryCard.TabIndex = 4
        Me.cmdQueryCard.Text = "查詢票卡記錄"
        Me.cmdQueryCard.UseVisualStyleBackColor = True
        '
        'cmdPrintCheck
        '
        Me.cmdPrintCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrintCheck.Location = New System.Drawing.Point(263, 290)
        Me.cmdPrintCheck.Name = "cmdPrintCheck"
        Me.cmdPrintCheck.Size = New System.Drawing.Size(185, 58)
        Me.cmdPrintCheck.TabIndex = 3
        Me.cmdPrintCheck.Text = "補印清機表"
        Me.cmdPrintCheck.UseVisualStyleBackColor = True
        '
        'cmdClear
        '
        Me.cmdClear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClear.Location = New System.Drawing.Point(263, 166)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(185, 58)
        Me.cmdClear.TabIndex = 2
        Me.cmdClear.Text = "清機"
        Me.cmdClear.UseVisualStyleBackColor = True
        '
        'cmdReturnTxn
        '
        Me.cmdReturnTxn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdReturnTxn.Location = New System.Drawing.Point(263, 49)
        Me.cmdReturnTxn.Name = "cmdReturnTxn"
        Me.cmdReturnTxn.Size = New System.Drawing.Size(185, 58)
        Me.cmdReturnTxn.TabIndex = 1
        Me.cmdReturnTxn.Text = "退款"
        Me.cmdReturnTxn.UseVisualStyleBackColor = True
        '
        'pag4
        '
        Me.pag4.Controls.Add(Me.chkLocked)
        Me.pag4.Controls.Add(Me.chkAutoAmt)
        Me.pag4.Controls.Add(Me.txtBalance_A)
        Me.pag4.Controls.Add(Me.lblBalance_A)
        Me.pag4.Controls.Add(Me.txtTxnAmt_A)
        Me.pag4.Controls.Add(Me.lblTxnAmt_A)
        Me.pag4.Controls.Add(Me.txtBalance_EV_A)
        Me.pag4.Controls.Add(Me.lblBalance_EV_A)
        Me.pag4.Controls.Add(Me.txtTxnTime_A)
        Me.pag4.Controls.Add(Me.lblTxnTime_A)
        Me.pag4.Controls.Add(Me.txtBalance_D)
        Me.pag4.Controls.Add(Me.lblBalance_D)
        Me.pag4.Controls.Add(Me.txtTxnAmt_D)
        Me.pag4.Controls.Add(Me.lblTxnAmt_D)
        Me.pag4.Controls.Add(Me.txtBalance_EV_D)
        Me.pag4.Controls.Add(Me.lblBalance_EV_D)
        Me.pag4.Controls.Add(Me.txtTxnTime_D)
        Me.pag4.Controls.Add(Me.lblTxnTime_D)
        Me.pag4.Controls.Add(Me.txtExpiryDate)
        Me.pag4.Controls.Add(Me.lblExpiryDate)
        Me.pag4.Controls.Add(Me.txtBalance)
        Me.pag4.Controls.Add(Me.lblBalance)
        Me.pag4.Controls.Add(Me.txtCardNo)
        Me.pag4.Controls.Add(Me.lblCardNo)
        Me.pag4.Location = New System.Drawing.Point(1, 39)
        Me.pag4.Name = "pag4"
        Me.pag4.Size = New System.Drawing.Size(785, 440)
        Me.pag4.TabIndex = 3
        Me.pag4.Text = "票卡記錄"
        '
        'chkLocked
        '
        Me.chkLocked.AutoSize = True
        Me.chkLocked.BackColor = System.Drawing.Color.Transparent
        Me.chkLocked.Location = New System.Drawing.Point(524, 398)
        Me.chkLocked.Name = "chkLocked"
        Me.chkLocked.Size = New System.Drawing.Size(86, 27)
        Me.chkLocked.TabIndex = 22
        Me.chkLocked.Text = "已鎖卡"
        Me.chkLocked.UseVisualStyleBackColor = False
        '
        'chkAutoAmt
        '
        Me.chkAutoAmt.AutoSize = True
        Me.chkAutoAmt.BackColor = System.Drawing.Color.Transparent
        Me.chkAutoAmt.Location = New System.Drawing.Point(150, 398)
        Me.chkAutoAmt.Name = "chkAutoAmt"
        Me.chkAutoAmt.Size = New System.Drawing.Size(143, 27)
        Me.chkAutoAmt.TabIndex = 13
        Me.chkAutoAmt.Text = "允許自動加值"
        Me.chkAutoAmt.UseVisualStyleBackColor = False
        '
        'txtBalance_A
        '
        Me.txtBalance_A.BackColor = System.Drawing.SystemColors.Window
        Me.txtBalance_A.Location = New System.Drawing.Point(524, 353)
        Me.txtBalance_A.Name = "txtBalance_A"
        Me.txtBalance_A.ReadOnly = True
        Me.txtBalance_A.Size = New System.Drawing.Size(179, 30)
        Me.txtBalance_A.TabIndex = 21
        '
        'lblBalance_A
        '
        Me.lblBalance_A.AutoSize = True
        Me.lblBalance_A.BackColor = System.Drawing.Color.Transparent
        Me.lblBalance_A.Location = New System.Drawing.Point(413, 357)
        Me.lblBalance_A.Name = "lblBalance_A"
        Me.lblBalance_A.Size = New System.Drawing.Size(105, 23)
        Me.lblBalance_A.TabIndex = 20
        Me.lblBalance_A.Text = "加值後餘額"
        '
        'txtTxnAmt_A
        '
        Me.txtTxnAmt_A.BackColor = System.Drawing.SystemColors.Window
        Me.txtTxnAmt_A.Location = New System.Drawing.Point(524, 302)
        Me.txtTxnAmt_A.Name = "txtTxnAmt_A"
        Me.txtTxnAmt_A.ReadOnly = True
        Me.txtTxnAmt_A.Size = New System.Drawing.Size(179, 30)
        Me.txtTxnAmt_A.TabIndex = 19
        '
        'lblTxnAmt_A
        '
        Me.lblTxnAmt_A.AutoSize = True
        Me.lblTxnAmt_A.BackColor = System.Drawing.Color.Transparent
        Me.lblTxnAmt_A.Location = New System.Drawing.Point(432, 306)
        Me.lblTxnAmt_A.Name = "lblTxnAmt_A"
        Me.lblTxnAmt_A.Size = New System.Drawing.Size(86, 23)
        Me.lblTxnAmt_A.TabIndex = 18
        Me.lblTxnAmt_A.Text = "加值金額"
        '
        'txtBalance_EV_A
        '
        Me.txtBalance_EV_A.BackColor = System.Drawing.SystemColors.Window
        Me.txtBalance_EV_A.Location = New System.Drawing.Point(524, 251)
        Me.txtBalance_EV_A.Name = "txtBalance_EV_A"
        Me.txtBalance_EV_A.ReadOnly = True
        Me.txtBalance_EV_A.Size = New System.Drawing.Size(179, 30)
        Me.txtBalance_EV_A.TabIndex = 17
        '
        'lblBalance_EV_A
        '
        Me.lblBalance_EV_A.AutoSize = True
        Me.lblBalance_EV_A.BackColor = System.Drawing.Color.Transparent
        Me.lblBalance_EV_A.Location = New System.Drawing.Point(413, 255)
        Me.lblBalance_EV_A.Name = "lblBalance_EV_A"
        Me.lblBalance_EV_A.Size = New System.Drawing.Size(105, 23)
        Me.lblBalance_EV_A.TabIndex = 16
        Me.lblBalance_EV_A.Text = "加值前餘額"
        '
        'txtTxnTime_A
        '
        Me.txtTxnTime_A.BackColor = System.Drawing.SystemColors.Window
        Me.txtTxnTime_A.Location = New System.Drawing.Point(524, 200)
        Me.txtTxnTime_A.Name = "txtTxnTime_A"
        Me.txtTxnTime_A.ReadOnly = True
        Me.txtTxnTime_A.Size = New System.Drawing.Size(179, 30)
        Me.txtTxnTime_A.TabIndex = 15
        '
        'lblTxnTime_A
        '
        Me.lblTxnTime_A.AutoSize = True
        Me.lblTxnTime_A.BackColor = System.Drawing.Color.Transparent
        Me.lblTxnTime_A.Location = New System.Drawing.Point(394, 204)
        Me.lblTxnTime_A.Name = "lblTxnTime_A"
        Me.lblTxnTime_A.Size = New System.Drawing.Size(124, 23)
        Me.lblTxnTime_A.TabIndex = 14
        Me.lblTxnTime_A.Text = "最後加值時間"
        '
        'txtBalance_D
        '
        Me.txtBalance_D.BackColor = System.Drawing.SystemColors.Window
        Me.txtBalance_D.Location = New System.Drawing.Point(150, 352)
        Me.txtBalance_D.Name = "txtBalance_D"
        Me.txtBalance_D.ReadOnly = True
        Me.txtBalance_D.Size = New System.Drawing.Size(179, 30)
        Me.txtBalance_D.TabIndex = 13
        '
        'lblBalance_D
        '
        Me.lblBalance_D.AutoSize = True
        Me.lblBalance_D.BackColor = System.Drawing.Color.Transparent
        Me.lblBalance_D.Location = New System.Drawing.Point(39, 356)
        Me.lblBalance_D.Name = "lblBalance_D"
        Me.lblBalance_D.Size = New System.Drawing.Size(105, 23)
        Me.lblBalance_D.TabIndex = 12
        Me.lblBalance_D.Text = "扣值後餘額"
        '
        'txtTxnAmt_D
        '
        Me.txtTxnAmt_D.BackColor = System.Drawing.SystemColors.Window
        Me.txtTxnAmt_D.Location = New System.Drawing.Point(150, 301)
        Me.txtTxnAmt_D.Name = "txtTxnAmt_D"
        Me.txtTxnAmt_D.ReadOnly = True
        Me.txtTxnAmt_D.Size = New System.Drawing.Size(179, 30)
        Me.txtTxnAmt_D.TabIndex = 11
        '
        'lblTxnAmt_D
        '
        Me.lblTxnAmt_D.AutoSize = True
        Me.lblTxnAmt_D.BackColor = System.Drawing.Color.Transparent
        Me.lblTxnAmt_D.Location = New System.Drawing.Point(58, 305)
        Me.lblTxnAmt_D.Name = "lblTxnAmt_D"
        Me.lblTxnAmt_D.Size = New System.Drawing.Size(86, 23)
        Me.lblTxnAmt_D.TabIndex = 10
        Me.lblTxnAmt_D.Text = "扣值金額"
        '
        'txtBalance_EV_D
        '
        Me.txtBalance_EV_D.BackColor = System.Drawing.SystemColors.Window
        Me.txtBalance_EV_D.Location = New System.Drawing.Point(150, 250)
        Me.txtBalance_EV_D.Name = "txtBalance_EV_D"
        Me.txtBalance_EV_D.ReadOnly = True
        Me.txtBalance_EV_D.Size = New System.Drawing.Size(179, 30)
        Me.txtBalance_EV_D.TabIndex = 9
        '
        'lblBalance_EV_D
        '
        Me.lblBalance_EV_D.AutoSize = True
        Me.lblBalance_EV_D.BackColor = System.Drawing.Color.Transparent
        Me.lblBalance_EV_D.Location = New System.Drawing.Point(39, 254)
        Me.lblBalance_EV_D.Name = "lblBalance_EV_D"
        Me.lblBalance_EV_D.Size = New System.Drawing.Size(105, 23)
        Me.lblBalance_EV_D.TabIndex = 8
        Me.lblBalance_EV_D.Text = "扣值前餘額"
        '
        'txtTxnTime_D
        '
        Me.txtTxnTime_D.BackColor = System.Drawing.SystemColors.Window
        Me.txtTxnTime_D.Location = New System.Drawing.Point(150, 199)
        Me.txtTxnTime_D.Name = "txtTxnTime_D"
        Me.txtTxnTime_D.ReadOnly = True
        Me.txtTxnTime_D.Size = New System.Drawing.Size(179, 30)
        Me.txtTxnTime_D.TabIndex = 7
        '
        'lblTxnTime_D
        '
        Me.lblTxnTime_D.AutoSize = True
        Me.lblTxnTime_D.BackColor = System.Drawing.Color.Transparent
        Me.lblTxnTime_D.Location = New System.Drawing.Point(20, 203)
        Me.lblTxnTime_D.Name = "lblTxnTime_D"
        Me.lblTxnTime_D.Size = New System.Drawing.Size(124, 23)
        Me.lblTxnTime_D.TabIndex = 6
        Me.lblTxnTime_D.Text = "最後扣值時間"
        '
        'txtExpiryDate
        '
        Me.txtExpiryDate.BackColor = System.Drawing.SystemColors.Window
        Me.txtExpiryDate.Location = New System.Drawing.Point(266, 122)
        Me.txtExpiryDate.Name = "txtExpiryDate"
        Me.txtExpiryDate.ReadOnly = True
        Me.txtExpiryDate.Size = New System.Drawing.Size(269, 30)
        Me.txtExpiryDate.TabIndex = 5
        '
        'lblExpiryDate
        '
        Me.lblExpiryDate.AutoSize = True
        Me.lblExpiryDate.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiryDate.Location = New System.Drawing.Point(174, 126)
        Me.lblExpiryDate.Name = "lblExpiryDate"
        Me.lblExpiryDate.Size = New System.Drawing.Size(86, 23)
        Me.lblExpiryDate.TabIndex = 4
        Me.lblExpiryDate.Text = "有效日期"
        '
        'txtBalance
        '
        Me.txtBalance.BackColor = System.Drawing.SystemColors.Window
        Me.txtBalance.Location = New System.Drawing.Point(266, 74)
        Me.txtBalance.Name = "txtBalance"
        Me.txtBalance.ReadOnly = True
        Me.txtBalance.Size = New System.Drawing.Size(154, 30)
        Me.txtBalance.TabIndex = 3
        Me.txtBalance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblBalance
        '
        Me.lblBalance.AutoSize = True
        Me.lblBalance.BackColor = System.Drawing.Color.Transparent
        Me.lblBalance.Location = New System.Drawing.Point(212, 78)
        Me.lblBalance.Name = "lblBalance"
        Me.lblBalance.Size = New System.Drawing.Size(48, 23)
        Me.lblBalance.TabIndex = 2
        Me.lblBalance.Text = "餘額"
        '
        'txtCardNo
        '
        Me.txtCardNo.BackColor = System.Drawing.SystemColors.Window
        Me.txtCardNo.Location = New System.Drawing.Point(266, 28)
        Me.txtCardNo.Name = "txtCardNo"
        Me.txtCardNo.ReadOnly = True
        Me.txtCardNo.Size = New System.Drawing.Size(269, 30)
        Me.txtCardNo.TabIndex = 1
        '
        'lblCardNo
        '
        Me.lblCardNo.AutoSize = True
        Me.lblCardNo.BackColor = System.Drawing.Color.Transparent
        Me.lblCardNo.Location = New System.Drawing.Point(212, 31)
        Me.lblCardNo.Name = "lblCardNo"
        Me.lblCardNo.Size = New System.Drawing.Size(48, 23)
        Me.lblCardNo.TabIndex = 0
        Me.lblCardNo.Text = "卡號"
        '
        'pag5
        '
        Me.pag5.Controls.Add(Me.fgDongle_Log)
        Me.pag5.Controls.Add(Me.txtEndLog)
        Me.pag5.Controls.Add(Me.txtStartLog)
        Me.pag5.Controls.Add(Me.cmdReadCardLog)
        Me.pag5.Controls.Add(Me.cmdEndLog)
        Me.pag5.Controls.Add(Me.cmdStartLog)
        Me.pag5.Location = New System.Drawing.Point(1, 39)
        Me.pag5.Name = "pag5"
        Me.pag5.Size = New System.Drawing.Size(785, 440)
        Me.pag5.TabIndex = 4
        Me.pag5.Text = "讀取加值交易LOG"
        '
        'fgDongle_Log
        '
        Me.fgDongle_Log.Cols = 2
        Me.fgDongle_Log.ColumnInfo = "2,0,0,0,0,120,Columns:"
        Me.fgDongle_Log.ExtendLastCol = True
        Me.fgDongle_Log.FixedCols = 0
        Me.fgDongle_Log.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fgDongle_Log.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgDongle_Log.Location = New System.Drawing.Point(11, 76)
        Me.fgDongle_Log.Name = "fgDongle_Log"
        Me.fgDongle_Log.NodeClosedPicture = Nothing
        Me.fgDongle_Log.NodeOpenPicture = Nothing
        Me.fgDongle_Log.OutlineCol = -1
        Me.fgDongle_Log.RowHeightMin = 30
        Me.fgDongle_Log.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.fgDongle_Log.Size = New System.Drawing.Size(763, 352)
        Me.fgDongle_Log.StyleInfo = resources.GetString("fgDongle_Log.StyleInfo")
        Me.fgDongle_Log.TabIndex = 25
        Me.fgDongle_Log.TreeColor = System.Drawing.Color.DarkGray
        Me.fgDongle_Log.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'txtEndLog
        '
        Me.txtEndLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtEndLog.Location = New System.Drawing.Point(457, 21)
        Me.txtEndLog.Name = "txtEndLog"
        Me.txtEndLog.ReadOnly = True
        Me.txtEndLog.Size = New System.Drawing.Size(84, 30)
        Me.txtEndLog.TabIndex = 5
        Me.txtEndLog.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtStartLog
        '
        Me.txtStartLog.BackColor = System.Drawing.SystemColors.Window
        Me.txtStartLog.Location = New System.Drawing.Point(171, 21)
        Me.txtStartLog.Name = "txtStartLog"
        Me.txtStartLog.ReadOnly = True
        Me.txtStartLog.Size = New System.Drawing.Size(84, 30)
        Me.txtStartLog.TabIndex = 4
        Me.txtStartLog.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdReadCardLog
        '
        Me.cmdReadCardLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdReadCardLog.Location = New System.Drawing.Point(571, 17)
        Me.cmdReadCardLog.Name = "cmdReadCardLog"
        Me.cmdReadCardLog.Size = New System.Drawing.Size(174, 37)
        Me.cmdReadCardLog.TabIndex = 3
        Me.cmdReadCardLog.Text = "讀取扣值交易記錄"
        Me.cmdReadCardLog.UseVisualStyleBackColor = True
        '
        'cmdEndLog
        '
        Me.cmdEndLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdEndLog.Location = New System.Drawing.Point(313, 17)
        Me.cmdEndLog.Name = "cmdEndLog"
        Me.cmdEndLog.Size = New System.Drawing.Size(138, 37)
        Me.cmdEndLog.TabIndex = 2
        Me.cmdEndLog.Text = "選擇結束記錄"
        Me.cmdEndLog.UseVisualStyleBackColor = True
        '
        'cmdStartLog
        '
        Me.cmdStartLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdStartLog.Location = New System.Drawing.Point(27, 17)
        Me.cmdStartLog.Name = "cmdStartLog"
        Me.cmdStartLog.Size = New System.Drawing.Size(138, 37)
        Me.cmdStartLog.TabIndex = 1
        Me.cmdStartLog.Text = "選擇起始記錄"
        Me.cmdStartLog.UseVisualStyleBackColor = True
        '
        'pag2
        '
        Me.pag2.Controls.Add(Me.txtMessageHeader)
        Me.pag2.Controls.Add(Me.cmdMessageHeader)
        Me.pag2.Controls.Add(Me.cmdTMAgentNo)
        Me.pag2.Controls.Add(Me.txtTMAgentNo)
        Me.pag2.Controls.Add(Me.cmdTMID)
        Me.pag2.Controls.Add(Me.txtTMID)
        Me.pag2.Controls.Add(Me.txtTCPPort)
        Me.pag2.Controls.Add(Me.txtTMLocationID)
        Me.pag2.Controls.Add(Me.cmdTCPPort)
        Me.pag2.Controls.Add(Me.cmdTMLocationID)
        Me.pag2.Controls.Add(Me.cmdPortNo)
        Me.pag2.Controls.Add(Me.txtPort)
        Me.pag2.Controls.Add(Me.txtHostIP)
        Me.pag2.Controls.Add(Me.cmdHostIP)
        Me.pag2.Controls.Add(Me.cmdSaveCMASxml)
        Me.pag2.Location = New System.Drawing.Point(1, 39)
        Me.pag2.Name = "pag2"
        Me.pag2.Size = New System.Drawing.Size(785, 440)
        Me.pag2.TabIndex = 1
        Me.pag2.Text = "設定"
        '
        'txtMessageHeader
        '
        Me.txtMessageHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtMessageHeader.Location = New System.Drawing.Point(546, 175)
        Me.txtMessageHeader.Name = "txtMessageHeader"
        Me.txtMessageHeader.ReadOnly = True
        Me.txtMessageHeader.Size = New System.Drawing.Size(165, 30)
        Me.txtMessageHeader.TabIndex = 69
        Me.txtMessageHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdMessageHeader
        '
        Me.cmdMessageHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdMessageHeader.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdMessageHeader.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdMessageHeader.Location = New System.Drawing.Point(388, 173)
        Me.cmdMessageHeader.Name = "cmdMessageHeader"
        Me.cmdMessageHeader.Size = New System.Drawing.Size(155, 35)
        Me.cmdMessageHeader.TabIndex = 68
        Me.cmdMessageHeader.Tag = ""
        Me.cmdMessageHeader.Text = "連線電文內容"
        Me.cmdMessageHeader.UseVisualStyleBackColor = False
        '
        'cmdTMAgentNo
        '
        Me.cmdTMAgentNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdTMAgentNo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTMAgentNo.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTMAgentNo.Location = New System.Drawing.Point(388, 126)
        Me.cmdTMAgentNo.Name = "cmdTMAgentNo"
        Me.cmdTMAgentNo.Size = New System.Drawing.Size(155, 35)
        Me.cmdTMAgentNo.TabIndex = 66
        Me.cmdTMAgentNo.Tag = ""
        Me.cmdTMAgentNo.Text = "特店櫃員代碼"
        Me.cmdTMAgentNo.UseVisualStyleBackColor = False
        '
        'txtTMAgentNo
        '
        Me.txtTMAgentNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTMAgentNo.Location = New System.Drawing.Point(546, 128)
        Me.txtTMAgentNo.Name = "txtTMAgentNo"
        Me.txtTMAgentNo.ReadOnly = True
        Me.txtTMAgentNo.Size = New System.Drawing.Size(165, 30)
        Me.txtTMAgentNo.TabIndex = 67
        Me.txtTMAgentNo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdTMID
        '
        Me.cmdTMID.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdTMID.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTMID.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTMID.Location = New System.Drawing.Point(388, 79)
        Me.cmdTMID.Name = "cmdTMID"
        Me.cmdTMID.Size = New System.Drawing.Size(155, 35)
        Me.cmdTMID.TabIndex = 64
        Me.cmdTMID.Tag = ""
        Me.cmdTMID.Text = "特店機台代碼"
        Me.cmdTMID.UseVisualStyleBackColor = False
        '
        'txtTMID
        '
        Me.txtTMID.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTMID.Location = New System.Drawing.Point(546, 81)
        Me.txtTMID.Name = "txtTMID"
        Me.txtTMID.ReadOnly = True
        Me.txtTMID.Size = New System.Drawing.Size(165, 30)
        Me.txtTMID.TabIndex = 65
        Me.txtTMID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtTCPPort
        '
        Me.txtTCPPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTCPPort.Location = New System.Drawing.Point(192, 128)
        Me.txtTCPPort.Name = "txtTCPPort"
        Me.txtTCPPort.ReadOnly = True
        Me.txtTCPPort.Size = New System.Drawing.Size(79, 30)
        Me.txtTCPPort.TabIndex = 63
        Me.txtTCPPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtTMLocationID
        '
        Me.txtTMLocationID.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTMLocationID.Location = New System.Drawing.Point(546, 34)
        Me.txtTMLocationID.Name = "txtTMLocationID"
        Me.txtTMLocationID.ReadOnly = True
        Me.txtTMLocationID.Size = New System.Drawing.Size(165, 30)
        Me.txtTMLocationID.TabIndex = 62
        Me.txtTMLocationID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdTCPPort
        '
        Me.cmdTCPPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdTCPPort.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTCPPort.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTCPPort.Location = New System.Drawing.Point(34, 126)
        Me.cmdTCPPort.Name = "cmdTCPPort"
        Me.cmdTCPPort.Size = New System.Drawing.Size(155, 35)
        Me.cmdTCPPort.TabIndex = 60
        Me.cmdTCPPort.Tag = ""
        Me.cmdTCPPort.Text = "TCP連接埠"
        Me.cmdTCPPort.UseVisualStyleBackColor = False
        '
        'cmdTMLocationID
        '
        Me.cmdTMLocationID.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdTMLocationID.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTMLocationID.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTMLocationID.Location = New System.Drawing.Point(388, 32)
        Me.cmdTMLocationID.Name = "cmdTMLocationID"
        Me.cmdTMLocationID.Size = New System.Drawing.Size(155, 35)
        Me.cmdTMLocationID.TabIndex = 56
        Me.cmdTMLocationID.Tag = ""
        Me.cmdTMLocationID.Text = "特店店號代碼"
        Me.cmdTMLocationID.UseVisualStyleBackColor = False
        '
        'cmdPortNo
        '
        Me.cmdPortNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPortNo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPortNo.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPortNo.Location = New System.Drawing.Point(34, 32)
        Me.cmdPortNo.Name = "cmdPortNo"
        Me.cmdPortNo.Size = New System.Drawing.Size(155, 35)
        Me.cmdPortNo.TabIndex = 52
        Me.cmdPortNo.Tag = ""
        Me.cmdPortNo.Text = "卡機連接埠"
        Me.cmdPortNo.UseVisualStyleBackColor = False
        '
        'txtPort
        '
        Me.txtPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPort.Location = New System.Drawing.Point(192, 34)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.ReadOnly = True
        Me.txtPort.Size = New System.Drawing.Size(79, 30)
        Me.txtPort.TabIndex = 53
        Me.txtPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtHostIP
        '
        Me.txtHostIP.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtHostIP.Location = New System.Drawing.Point(192, 81)
        Me.txtHostIP.Name = "txtHostIP"
        Me.txtHostIP.ReadOnly = True
        Me.txtHostIP.Size = New System.Drawing.Size(165, 30)
        Me.txtHostIP.TabIndex = 55
        Me.txtHostIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cmdHostIP
        '
        Me.cmdHostIP.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdHostIP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdHostIP.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdHostIP.Location = New System.Drawing.Point(34, 79)
        Me.cmdHostIP.Name = "cmdHostIP"
        Me.cmdHostIP.Size = New System.Drawing.Size(155, 35)
        Me.cmdHostIP.TabIndex = 54
        Me.cmdHostIP.Tag = ""
        Me.cmdHostIP.Text = "IP位址"
        Me.cmdHostIP.UseVisualStyleBackColor = False
        '
        'cmdSaveCMASxml
        '
        Me.cmdSaveCMASxml.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveCMASxml.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSaveCMASxml.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdSaveCMASxml.Location = New System.Drawing.Point(388, 241)
        Me.cmdSaveCMASxml.Name = "cmdSaveCMASxml"
        Me.cmdSaveCMASxml.Size = New System.Drawing.Size(210, 47)
        Me.cmdSaveCMASxml.TabIndex = 24
        Me.cmdSaveCMASxml.Text = "產生CMAS卡機參數檔"
        Me.cmdSaveCMASxml.UseVisualStyleBackColor = False
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        Me.C1SizerLight1.SetAutoResize(Me, False)
        '
        'fmUCardPay3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(792, 570)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "fmUCardPay3"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmUCardPay3"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        CType(Me.TabPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage.ResumeLayout(False)
        Me.pag1.ResumeLayout(False)
        CType(Me.fgLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pag3.ResumeLayout(False)
        Me.pag4.ResumeLayout(False)
        Me.pag4.PerformLayout()
        Me.pag5.ResumeLayout(False)
        Me.pag5.PerformLayout()
        CType(Me.fgDongle_Log, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pag2.ResumeLayout(False)
        Me.pag2.PerformLayout()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
