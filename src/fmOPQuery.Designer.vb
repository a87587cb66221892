Partial Class fmOPQuery
    Inherits System.Windows.Forms.Form

    'NOTE: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmOPQuery))
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.cmdCDPay = New System.Windows.Forms.Button()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblProgID = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.tabPage = New C1.Win.C1Command.C1DockingTab()
        Me.pag0 = New C1.Win.C1Command.C1DockingTabPage()
        Me.chkPOSview = New System.Windows.Forms.CheckBox()
        Me.txtMsg = New System.Windows.Forms.TextBox()
        Me.pag1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdUpdPayType = New System.Windows.Forms.Button()
        Me.cmdRePrintCheck = New System.Windows.Forms.Button()
        Me.cmdCancelCheck = New System.Windows.Forms.Button()
        Me.cmdReDoTxn = New System.Windows.Forms.Button()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.fg1 = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.pag2 = New C1.Win.C1Command.C1DockingTabPage()
        Me.cmdRePrintPack = New System.Windows.Forms.Button()
        Me.cmdRePrintBList = New System.Windows.Forms.Button()
        Me.cmdRePrintKList = New System.Windows.Forms.Button()
        Me.cmdRePrintOrder = New System.Windows.Forms.Button()
        Me.cmdQryOrder = New System.Windows.Forms.Button()
        Me.fg2 = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.pag3 = New C1.Win.C1Command.C1DockingTabPage()
        Me.cmdQryItem = New System.Windows.Forms.Button()
        Me.cmdPrintItem8cm = New System.Windows.Forms.Button()
        Me.cmdPrintItem = New System.Windows.Forms.Button()
        Me.fgItemSum = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.pag5 = New C1.Win.C1Command.C1DockingTabPage()
        Me.fgInv = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.cmdPrintInvEList = New System.Windows.Forms.Button()
        Me.cmdRePrintInv = New System.Windows.Forms.Button()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.cmdInvDelMark = New System.Windows.Forms.Button()
        Me.pag6 = New C1.Win.C1Command.C1DockingTabPage()
        Me.cmdVoidIPASS = New System.Windows.Forms.Button()
        Me.cmdVoidTK = New System.Windows.Forms.Button()
        Me.cmdVoid12CM = New System.Windows.Forms.Button()
        Me.cmdVoidTAOD = New System.Windows.Forms.Button()
        Me.cmdVoidUPay = New System.Windows.Forms.Button()
        Me.cmdVoidJKOS = New System.Windows.Forms.Button()
        Me.cmdVoidLinePay = New System.Windows.Forms.Button()
        Me.fgVCardLog = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        CType(Me.tabPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPage.SuspendLayout()
        Me.pag0.SuspendLayout()
        Me.pag1.SuspendLayout()
        CType(Me.fg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pag2.SuspendLayout()
        CType(Me.fg2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pag3.SuspendLayout()
        CType(Me.fgItemSum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pag5.SuspendLayout()
        CType(Me.fgInv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pag6.SuspendLayout()
        CType(Me.fgVCardLog, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.pnlBottom.Location = New System.Drawing.Point(0, 630)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(946, 45)
        Me.pnlBottom.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(156, 2)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(587, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMode
        '
        Me.lblMode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblMode.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(3, 8)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(146, 26)
        Me.lblMode.TabIndex = 11
        Me.lblMode.Text = "lblMode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(816, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(100, 35)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.pnlTop.Controls.Add(Me.cmdCDPay)
        Me.pnlTop.Controls.Add(Me.lblDate)
        Me.pnlTop.Controls.Add(Me.lblProgID)
        Me.pnlTop.Controls.Add(Me.lblTitle)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(946, 40)
        Me.pnlTop.TabIndex = 2
        '
        'cmdCDPay
        '
        Me.cmdCDPay.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdCDPay.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdCDPay.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCDPay.Location = New System.Drawing.Point(170, 1)
        Me.cmdCDPay.Name = "cmdCDPay"
        Me.cmdCDPay.Size = New System.Drawing.Size(80, 39)
        Me.cmdCDPay.TabIndex = 28
        Me.cmdCDPay.Text = "外送回款"
        Me.cmdCDPay.UseVisualStyleBackColor = False
        '
        'lblDate
        '
        Me.lblDate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblDate.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.Location = New System.Drawing.Point(788, 6)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(146, 26)
        Me.lblDate.TabIndex = 2
        Me.lblDate.Text = "2014-09-11"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProgID
        '
        Me.lblProgID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblProgID.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgID.Location = New System.Drawing.Point(40, 9)
        Me.lblProgID.Name = "lblProgID"
        Me.lblProgID.Size = New System.Drawing.Size(110, 26)
        Me.lblProgID.TabIndex = 1
        Me.lblProgID.Text = "fmOPQuery"
        Me.lblProgID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTitle
        '
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(350, 1)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(246, 35)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "當日交易查詢"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.tabPage)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 40)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(946, 635)
        Me.pnlMain.TabIndex = 3
        '
        'tabPage
        '
        Me.tabPage.Controls.Add(Me.pag0)
        Me.tabPage.Controls.Add(Me.pag1)
        Me.tabPage.Controls.Add(Me.pag2)
        Me.tabPage.Controls.Add(Me.pag3)
        Me.tabPage.Controls.Add(Me.pag5)
        Me.tabPage.Controls.Add(Me.pag6)
        Me.tabPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabPage.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabPage.ItemSize = New System.Drawing.Size(0, 40)
        Me.tabPage.Location = New System.Drawing.Point(0, 0)
        Me.tabPage.Name = "tabPage"
        Me.tabPage.SelectedTabBold = True
        Me.tabPage.Size = New System.Drawing.Size(946, 635)
        Me.tabPage.TabIndex = 2
        Me.tabPage.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2007
        Me.tabPage.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.tabPage.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'pag0
        '
        Me.pag0.Controls.Add(Me.chkPOSview)
        Me.pag0.Controls.Add(Me.txtMsg)
        Me.pag0.Location = New System.Drawing.Point(1, 43)
        Me.pag0.Name = "pag0"
        Me.pag0.Size = New System.Drawing.Size(944, 591)
        Me.pag0.TabIndex = 0
        Me.pag0.Text = "店況"
        '
        'chkPOSview
        '
        Me.chkPOSview.AutoSize = True
        Me.chkPOSview.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkPOSview.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chkPOSview.Location = New System.Drawing.Point(683, 434)
        Me.chkPOSview.Name = "chkPOSview"
        Me.chkPOSview.Size = New System.Drawing.Size(171, FG1_Remark)
        Me.chkPOSview.TabIndex = 73
        Me.chkPOSview.Text = "只顯示本機帳單發票"
        Me.chkPOSview.UseVisualStyleBackColor = False
        '
        'txtMsg
        '
        Me.txtMsg.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.txtMsg.Location = New System.Drawing.Point(12, 16)
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.Size = New System.Drawing.Size(601, 524)
        Me.txtMsg.TabIndex = 0
        '
        'pag1
        '
        Me.pag1.Controls.Add(Me.cmdPrint)
        Me.pag1.Controls.Add(Me.cmdUpdPayType)
        Me.pag1.Controls.Add(Me.cmdRePrintCheck)
        Me.pag1.Controls.Add(Me.cmdCancelCheck)
        Me.pag1.Controls.Add(Me.cmdReDoTxn)
        Me.pag1.Controls.Add(Me.cmdDelete)
        Me.pag1.Controls.Add(Me.fg1)
        Me.pag1.Location = New System.Drawing.Point(1, 43)
        Me.pag1.Name = "pag1"
        Me.pag1.Size = New System.Drawing.Size(944, 591)
        Me.pag1.TabIndex = 1
        Me.pag1.Text = "帳單瀏覽"
        '
        'cmdPrint
        '
        Me.cmdPrint.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdPrint.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrint.Location = New System.Drawing.Point(469, 498)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(100, 44)
        Me.cmdPrint.TabIndex = 29
        Me.cmdPrint.Text = "收款表"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdUpdPayType
        '
        Me.cmdUpdPayType.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdUpdPayType.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdPayType.Location = New System.Drawing.Point(607, 499)
        Me.cmdUpdPayType.Name = "cmdUpdPayType"
        Me.cmdUpdPayType.Size = New System.Drawing.Size(79, 44)
        Me.cmdUpdPayType.TabIndex = 28
        Me.cmdUpdPayType.Text = "修改付款方式"
        Me.cmdUpdPayType.UseVisualStyleBackColor = True
        '
        'cmdRePrintCheck
        '
        Me.cmdRePrintCheck.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRePrintCheck.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdRePrintCheck.Location = New System.Drawing.Point(361, 498)
        Me.cmdRePrintCheck.Name = "cmdRePrintCheck"
        Me.cmdRePrintCheck.Size = New System.Drawing.Size(100, 44)
        Me.cmdRePrintCheck.TabIndex = 27
        Me.cmdRePrintCheck.Text = "補印帳單"
        Me.cmdRePrintCheck.UseVisualStyleBackColor = True
        '
        'cmdCancelCheck
        '
        Me.cmdCancelCheck.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdCancelCheck.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCancelCheck.Location = New System.Drawing.Point(253, 498)
        Me.cmdCancelCheck.Name = "cmdCancelCheck"
        Me.cmdCancelCheck.Size = New System.Drawing.Size(100, 44)
        Me.cmdCancelCheck.TabIndex = 26
        Me.cmdCancelCheck.Text = "取消帳單(重新收款)"
        Me.cmdCancelCheck.UseVisualStyleBackColor = True
        Me.cmdCancelCheck.Visible = False
        '
        'cmdReDoTxn
        '
        Me.cmdReDoTxn.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdReDoTxn.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdReDoTxn.Location = New System.Drawing.Point(37, 498)
        Me.cmdReDoTxn.Name = "cmdReDoTxn"
        Me.cmdReDoTxn.Size = New System.Drawing.Size(100, 44)
        Me.cmdReDoTxn.TabIndex = FG1_TblName
        Me.cmdReDoTxn.Text = "作廢重開"
        Me.cmdReDoTxn.UseVisualStyleBackColor = True
        '
        'cmdDelete
        '
        Me.cmdDelete.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdDelete.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdDelete.Location = New System.Drawing.Point(145, 498)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(100, 44)
        Me.cmdDelete.TabIndex = fg1_UpdDate
        Me.cmdDelete.Text = "帳單作廢"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'fg1
        '
        Me.fg1.BackColorFixed = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.fg1.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fg1.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.SortShow
        Me.fg1.ExtendLastCol = True
        Me.fg1.FixedCols = 0
        Me.fg1.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fg1.ForeColorSel = System.Drawing.Color.Black
        Me.fg1.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fg1.Location = New System.Drawing.Point(12, 13)
        Me.fg1.Name = "fg1"
        Me.fg1.NodeClosedPicture = Nothing
        Me.fg1.NodeOpenPicture = Nothing
        Me.fg1.OutlineCol = -1
        Me.fg1.RowHeightMin = 30
        Me.fg1.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ListBox
        Me.fg1.Size = New System.Drawing.Size(918, 479)
        Me.fg1.StyleInfo = resources.GetString("fg1.StyleInfo")
        Me.fg1.TabIndex = FG1_CustNo
        Me.fg1.TreeColor = System.Drawing.Color.DarkGray
        Me.fg1.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'pag2
        '
        Me.pag2.CaptionText = "pag2"
        Me.pag2.Controls.Add(Me.cmdRePrintPack)
        Me.pag2.Controls.Add(Me.cmdRePrintBList)
        Me.pag2.Controls.Add(Me.cmdRePrintKList)
        Me.pag2.Controls.Add(Me.cmdRePrintOrder)
        Me.pag2.Controls.Add(Me.cmdQryOrder)
        Me.pag2.Controls.Add(Me.fg2)
        Me.pag2.Location = New System.Drawing.Point(1, 43)
        Me.pag2.Name = "pag2"
        Me.pag2.Size = New System.Drawing.Size(944, 591)
        Me.pag2.TabIndex = 4
        Me.pag2.Text = "桌次點單"
        '
        'cmdRePrintPack
        '
        Me.cmdRePrintPack.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRePrintPack.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRePrintPack.Location = New System.Drawing.Point(721, 502)
        Me.cmdRePrintPack.Name = "cmdRePrintPack"
        Me.cmdRePrintPack.Size = New System.Drawing.Size(107, 42)
        Me.cmdRePrintPack.TabIndex = 29
        Me.cmdRePrintPack.Text = "補打包單"
        Me.cmdRePrintPack.UseVisualStyleBackColor = True
        '
        'cmdRePrintBList
        '
        Me.cmdRePrintBList.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRePrintBList.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRePrintBList.Location = New System.Drawing.Point(608, 502)
        Me.cmdRePrintBList.Name = "cmdRePrintBList"
        Me.cmdRePrintBList.Size = New System.Drawing.Size(107, 42)
        Me.cmdRePrintBList.TabIndex = 28
        Me.cmdRePrintBList.Text = "補飲料單"
        Me.cmdRePrintBList.UseVisualStyleBackColor = True
        '
        'cmdRePrintKList
        '
        Me.cmdRePrintKList.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRePrintKList.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRePrintKList.Location = New System.Drawing.Point(495, 502)
        Me.cmdRePrintKList.Name = "cmdRePrintKList"
        Me.cmdRePrintKList.Size = New System.Drawing.Size(107, 42)
        Me.cmdRePrintKList.TabIndex = 27
        Me.cmdRePrintKList.Text = "補菜口單"
        Me.cmdRePrintKList.UseVisualStyleBackColor = True
        '
        'cmdRePrintOrder
        '
        Me.cmdRePrintOrder.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRePrintOrder.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRePrintOrder.Location = New System.Drawing.Point(382, 502)
        Me.cmdRePrintOrder.Name = "cmdRePrintOrder"
        Me.cmdRePrintOrder.Size = New System.Drawing.Size(107, 42)
        Me.cmdRePrintOrder.TabIndex = 26
        Me.cmdRePrintOrder.Text = "補印點單"
        Me.cmdRePrintOrder.UseVisualStyleBackColor = True
        '
        'cmdQryOrder
        '
        Me.cmdQryOrder.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdQryOrder.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdQryOrder.Location = New System.Drawing.Point(235, 501)
        Me.cmdQryOrder.Name = "cmdQryOrder"
        Me.cmdQryOrder.Size = New System.Drawing.Size(107, 42)
        Me.cmdQryOrder.TabIndex = FG1_TblName
        Me.cmdQryOrder.Text = "點單明細"
        Me.cmdQryOrder.UseVisualStyleBackColor = True
        '
        'fg2
        '
        Me.fg2.BackColorFixed = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.fg2.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fg2.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.SortShow
        Me.fg2.ExtendLastCol = True
        Me.fg2.FixedCols = 0
        Me.fg2.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fg2.ForeColorSel = System.Drawing.Color.Black
        Me.fg2.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fg2.Location = New System.Drawing.Point(12, 14)
        Me.fg2.Name = "fg2"
        Me.fg2.NodeClosedPicture = Nothing
        Me.fg2.NodeOpenPicture = Nothing
        Me.fg2.OutlineCol = -1
        Me.fg2.RowHeightMin = 30
        Me.fg2.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ListBox
        Me.fg2.Size = New System.Drawing.Size(906, 481)
        Me.fg2.StyleInfo = resources.GetString("fg2.StyleInfo")
        Me.fg2.TabIndex = FG1_UserID
        Me.fg2.TreeColor = System.Drawing.Color.DarkGray
        Me.fg2.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'pag3
        '
        Me.pag3.CaptionText = "單品統計"
        Me.pag3.Controls.Add(Me.cmdQryItem)
        Me.pag3.Controls.Add(Me.cmdPrintItem8cm)
        Me.pag3.Controls.Add(Me.cmdPrintItem)
        Me.pag3.Controls.Add(Me.fgItemSum)
        Me.pag3.Location = New System.Drawing.Point(1, 43)
        Me.pag3.Name = "pag3"
        Me.pag3.Size = New System.Drawing.Size(944, 591)
        Me.pag3.TabIndex = 2
        Me.pag3.Text = "單品統計"
        '
        'cmdQryItem
        '
        Me.cmdQryItem.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdQryItem.Location = New System.Drawing.Point(505, 278)
        Me.cmdQryItem.Name = "cmdQryItem"
        Me.cmdQryItem.Size = New System.Drawing.Size(120, 47)
        Me.cmdQryItem.TabIndex = FG1_TblName
        Me.cmdQryItem.Text = "明細查詢"
        Me.cmdQryItem.UseVisualStyleBackColor = True
        '
        'cmdPrintItem8cm
        '
        Me.cmdPrintItem8cm.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrintItem8cm.Location = New System.Drawing.Point(505, 163)
        Me.cmdPrintItem8cm.Name = "cmdPrintItem8cm"
        Me.cmdPrintItem8cm.Size = New System.Drawing.Size(120, 47)
        Me.cmdPrintItem8cm.TabIndex = fg1_UpdDate
        Me.cmdPrintItem8cm.Text = "列印(8cm)"
        Me.cmdPrintItem8cm.UseVisualStyleBackColor = True
        '
        'cmdPrintItem
        '
        Me.cmdPrintItem.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrintItem.Location = New System.Drawing.Point(505, 96)
        Me.cmdPrintItem.Name = "cmdPrintItem"
        Me.cmdPrintItem.Size = New System.Drawing.Size(120, 47)
        Me.cmdPrintItem.TabIndex = fg1_FileDate
        Me.cmdPrintItem.Text = "列印(A4)"
        Me.cmdPrintItem.UseVisualStyleBackColor = True
        '
        'fgItemSum
        '
        Me.fgItemSum.ColumnInfo = "10,0,0,0,0,130,Columns:"
        Me.fgItemSum.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.SortShow
        Me.fgItemSum.ExtendLastCol = True
        Me.fgItemSum.FixedCols = 0
        Me.fgItemSum.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fgItemSum.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgItemSum.Location = New System.Drawing.Point(12, 16)
        Me.fgItemSum.Name = "fgItemSum"
        Me.fgItemSum.NodeClosedPicture = Nothing
        Me.fgItemSum.NodeOpenPicture = Nothing
        Me.fgItemSum.OutlineCol = -1
        Me.fgItemSum.RowHeightMin = 30
        Me.fgItemSum.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ByRow
        Me.fgItemSum.Size = New System.Drawing.Size(460, 503)
        Me.fgItemSum.StyleInfo = resources.GetString("fgItemSum.StyleInfo")
        Me.fgItemSum.TabIndex = FG1_UserID
        Me.fgItemSum.TreeColor = System.Drawing.Color.DarkGray
        Me.fgItemSum.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'pag5
        '
        Me.pag5.CaptionText = "發票"
        Me.pag5.Controls.Add(Me.fgInv)
        Me.pag5.Controls.Add(Me.cmdPrintInvEList)
        Me.pag5.Controls.Add(Me.cmdRePrintInv)
        Me.pag5.Controls.Add(Me.cmdUpdate)
        Me.pag5.Controls.Add(Me.cmdInvDelMark)
        Me.pag5.Location = New System.Drawing.Point(1, 43)
        Me.pag5.Name = "pag5"
        Me.pag5.Size = New System.Drawing.Size(944, 591)
        Me.pag5.TabIndex = 3
        Me.pag5.Text = "發票資料"
        '
        'fgInv
        '
        Me.fgInv.BackColorFixed = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.fgInv.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgInv.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.SortShow
        Me.fgInv.ExtendLastCol = True
        Me.fgInv.FixedCols = 0
        Me.fgInv.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fgInv.ForeColorSel = System.Drawing.Color.Black
        Me.fgInv.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgInv.Location = New System.Drawing.Point(9, 10)
        Me.fgInv.Name = "fgInv"
        Me.fgInv.NodeClosedPicture = Nothing
        Me.fgInv.NodeOpenPicture = Nothing
        Me.fgInv.OutlineCol = -1
        Me.fgInv.RowHeightMin = 30
        Me.fgInv.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ListBox
        Me.fgInv.Size = New System.Drawing.Size(924, 479)
        Me.fgInv.StyleInfo = resources.GetString("fgInv.StyleInfo")
        Me.fgInv.TabIndex = 42
        Me.fgInv.TreeColor = System.Drawing.Color.DarkGray
        Me.fgInv.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'cmdPrintInvEList
        '
        Me.cmdPrintInvEList.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdPrintInvEList.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrintInvEList.Location = New System.Drawing.Point(164, 495)
        Me.cmdPrintInvEList.Name = "cmdPrintInvEList"
        Me.cmdPrintInvEList.Size = New System.Drawing.Size(81, 52)
        Me.cmdPrintInvEList.TabIndex = 41
        Me.cmdPrintInvEList.Text = "補印發票明細"
        Me.cmdPrintInvEList.UseVisualStyleBackColor = False
        Me.cmdPrintInvEList.Visible = False
        '
        'cmdRePrintInv
        '
        Me.cmdRePrintInv.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdRePrintInv.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRePrintInv.Location = New System.Drawing.Point(91, 495)
        Me.cmdRePrintInv.Name = "cmdRePrintInv"
        Me.cmdRePrintInv.Size = New System.Drawing.Size(67, 52)
        Me.cmdRePrintInv.TabIndex = 39
        Me.cmdRePrintInv.Text = "補印發票"
        Me.cmdRePrintInv.UseVisualStyleBackColor = False
        Me.cmdRePrintInv.Visible = False
        '
        'cmdUpdate
        '
        Me.cmdUpdate.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdUpdate.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.Location = New System.Drawing.Point(251, 495)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(111, 52)
        Me.cmdUpdate.TabIndex = 38
        Me.cmdUpdate.Text = "發票作廢(帳單也作廢)"
        Me.cmdUpdate.UseVisualStyleBackColor = False
        '
        'cmdInvDelMark
        '
        Me.cmdInvDelMark.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdInvDelMark.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdInvDelMark.Location = New System.Drawing.Point(9, 495)
        Me.cmdInvDelMark.Name = "cmdInvDelMark"
        Me.cmdInvDelMark.Size = New System.Drawing.Size(81, 52)
        Me.cmdInvDelMark.TabIndex = 37
        Me.cmdInvDelMark.Text = "設定作廢記號"
        Me.cmdInvDelMark.UseVisualStyleBackColor = False
        '
        'pag6
        '
        Me.pag6.Controls.Add(Me.cmdVoidIPASS)
        Me.pag6.Controls.Add(Me.cmdVoidTK)
        Me.pag6.Controls.Add(Me.cmdVoid12CM)
        Me.pag6.Controls.Add(Me.cmdVoidTAOD)
        Me.pag6.Controls.Add(Me.cmdVoidUPay)
        Me.pag6.Controls.Add(Me.cmdVoidJKOS)
        Me.pag6.Controls.Add(Me.cmdVoidLinePay)
        Me.pag6.Controls.Add(Me.fgVCardLog)
        Me.pag6.Location = New System.Drawing.Point(1, 43)
        Me.pag6.Name = "pag6"
        Me.pag6.Size = New System.Drawing.Size(944, 591)
        Me.pag6.TabIndex = 5
        Me.pag6.Text = "VCardLog記錄"
        '
        'cmdVoidIPASS
        '
        Me.cmdVoidIPASS.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdVoidIPASS.Font = New System.Drawing.Font("Tahoma", 12.25!)
        Me.cmdVoidIPASS.Location = New System.Drawing.Point(578, 493)
        Me.cmdVoidIPASS.Name = "cmdVoidIPASS"
        Me.cmdVoidIPASS.Size = New System.Drawing.Size(113, 48)
        Me.cmdVoidIPASS.TabIndex = 44
        Me.cmdVoidIPASS.Text = "IPASS退款"
        Me.cmdVoidIPASS.UseVisualStyleBackColor = False
        Me.cmdVoidIPASS.Visible = False
        '
        'cmdVoidTK
        '
        Me.cmdVoidTK.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdVoidTK.Font = New System.Drawing.Font("Tahoma", 12.25!)
        Me.cmdVoidTK.Location = New System.Drawing.Point(816, 490)
        Me.cmdVoidTK.Name = "cmdVoidTK"
        Me.cmdVoidTK.Size = New System.Drawing.Size(95, 47)
        Me.cmdVoidTK.TabIndex = 43
        Me.cmdVoidTK.Text = "票券沖正"
        Me.cmdVoidTK.UseVisualStyleBackColor = False
        '
        'cmdVoid12CM
        '
        Me.cmdVoid12CM.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdVoid12CM.Font = New System.Drawing.Font("Tahoma", 12.25!)
        Me.cmdVoid12CM.Location = New System.Drawing.Point(112, 486)
        Me.cmdVoid12CM.Name = "cmdVoid12CM"
        Me.cmdVoid12CM.Size = New System.Drawing.Size(103, 55)
        Me.cmdVoid12CM.TabIndex = 42
        Me.cmdVoid12CM.Text = "12CM會員沖正"
        Me.cmdVoid12CM.UseVisualStyleBackColor = False
        Me.cmdVoid12CM.Visible = False
        '
        'cmdVoidTAOD
        '
        Me.cmdVoidTAOD.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdVoidTAOD.Font = New System.Drawing.Font("Tahoma", 12.25!)
        Me.cmdVoidTAOD.Location = New System.Drawing.Point(11, 493)
        Me.cmdVoidTAOD.Name = "cmdVoidTAOD"
        Me.cmdVoidTAOD.Size = New System.Drawing.Size(95, 47)
        Me.cmdVoidTAOD.TabIndex = 41
        Me.cmdVoidTAOD.Text = "會員沖正"
        Me.cmdVoidTAOD.UseVisualStyleBackColor = False
        Me.cmdVoidTAOD.Visible = False
        '
        'cmdVoidUPay
        '
        Me.cmdVoidUPay.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdVoidUPay.Font = New System.Drawing.Font("Tahoma", 12.25!)
        Me.cmdVoidUPay.Location = New System.Drawing.Point(340, 493)
        Me.cmdVoidUPay.Name = "cmdVoidUPay"
        Me.cmdVoidUPay.Size = New System.Drawing.Size(113, 48)
        Me.cmdVoidUPay.TabIndex = 40
        Me.cmdVoidUPay.Text = "悠遊付退款"
        Me.cmdVoidUPay.UseVisualStyleBackColor = False
        Me.cmdVoidUPay.Visible = False
        '
        'cmdVoidJKOS
        '
        Me.cmdVoidJKOS.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdVoidJKOS.Font = New System.Drawing.Font("Tahoma", 12.25!)
        Me.cmdVoidJKOS.Location = New System.Drawing.Point(459, 493)
        Me.cmdVoidJKOS.Name = "cmdVoidJKOS"
        Me.cmdVoidJKOS.Size = New System.Drawing.Size(113, 48)
        Me.cmdVoidJKOS.TabIndex = 39
        Me.cmdVoidJKOS.Text = "街口退款"
        Me.cmdVoidJKOS.UseVisualStyleBackColor = False
        '
        'cmdVoidLinePay
        '
        Me.cmdVoidLinePay.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.cmdVoidLinePay.Font = New System.Drawing.Font("Tahoma", 12.25!)
        Me.cmdVoidLinePay.Location = New System.Drawing.Point(221, 493)
        Me.cmdVoidLinePay.Name = "cmdVoidLinePay"
        Me.cmdVoidLinePay.Size = New System.Drawing.Size(113, 48)
        Me.cmdVoidLinePay.TabIndex = 38
        Me.cmdVoidLinePay.Text = "LinePay退款"
        Me.cmdVoidLinePay.UseVisualStyleBackColor = False
        Me.cmdVoidLinePay.Visible = False
        '
        'fgVCardLog
        '
        Me.fgVCardLog.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgVCardLog.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.SortShow
        Me.fgVCardLog.ExtendLastCol = True
        Me.fgVCardLog.FixedCols = 0
        Me.fgVCardLog.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fgVCardLog.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgVCardLog.Location = New System.Drawing.Point(9, 13)
        Me.fgVCardLog.Name = "fgVCardLog"
        Me.fgVCardLog.NodeClosedPicture = Nothing
        Me.fgVCardLog.NodeOpenPicture = Nothing
        Me.fgVCardLog.OutlineCol = -1
        Me.fgVCardLog.RowHeightMin = 30
        Me.fgVCardLog.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ListBox
        Me.fgVCardLog.Size = New System.Drawing.Size(909, 467)
        Me.fgVCardLog.StyleInfo = resources.GetString("fgVCardLog.StyleInfo")
        Me.fgVCardLog.TabIndex = fg1_UpdDate
        Me.fgVCardLog.TreeColor = System.Drawing.Color.DarkGray
        Me.fgVCardLog.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.ResizeFonts = False
        Me.C1SizerLight1.SetAutoResize(Me, True)
        '
        'fmOPQuery
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(946, 675)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "fmOPQuery"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmOPQuery"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        CType(Me.tabPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPage.ResumeLayout(False)
        Me.pag0.ResumeLayout(False)
        Me.pag0.PerformLayout()
        Me.pag1.ResumeLayout(False)
        CType(Me.fg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pag2.ResumeLayout(False)
        CType(Me.fg2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pag3.ResumeLayout(False)
        CType(Me.fgItemSum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pag5.ResumeLayout(False)
        CType(Me.fgInv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pag6.ResumeLayout(False)
        CType(Me.fgVCardLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
