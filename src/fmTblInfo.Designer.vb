Partial Class fmTblInfo
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
		Me.pnlTop = New System.Windows.Forms.Panel()
		Me.cmdBKPunch = New System.Windows.Forms.Button()
		Me.cmdPOFinish = New System.Windows.Forms.Button()
		Me.cmdVIPNo = New System.Windows.Forms.Button()
		Me.cmdPOQuery = New System.Windows.Forms.Button()
		Me.cmdKPQuery = New System.Windows.Forms.Button()
		Me.cmdChgTable = New System.Windows.Forms.Button()
		Me.chkTblRemark = New System.Windows.Forms.CheckBox()
		Me.cmdQuery = New System.Windows.Forms.Button()
		Me.cmdRefresh = New System.Windows.Forms.Button()
		Me.cmdCashDrawer = New System.Windows.Forms.Button()
		Me.lblProgID = New System.Windows.Forms.Label()
		Me.lblTitle = New System.Windows.Forms.Label()
		Me.pnlBottom = New System.Windows.Forms.Panel()
		Me.cmdLogOut = New System.Windows.Forms.Button()
		Me.lblUserID = New System.Windows.Forms.Label()
		Me.lblDate = New System.Windows.Forms.Label()
		Me.lblMsg = New System.Windows.Forms.Label()
		Me.lblMode = New System.Windows.Forms.Label()
		Me.cmdExit = New System.Windows.Forms.Button()
		Me.tabPage = New C1.Win.C1Command.C1DockingTab()
		Me.tabPage01 = New C1.Win.C1Command.C1DockingTabPage()
		Me.cmdTBL = New System.Windows.Forms.Button()
		Me.tabPage02 = New C1.Win.C1Command.C1DockingTabPage()
		Me.tabPage03 = New C1.Win.C1Command.C1DockingTabPage()
		Me.tabPage04 = New C1.Win.C1Command.C1DockingTabPage()
		Me.tabPage05 = New C1.Win.C1Command.C1DockingTabPage()
		Me.tabPage06 = New C1.Win.C1Command.C1DockingTabPage()
		Me.tabPage07 = New C1.Win.C1Command.C1DockingTabPage()
		Me.tabPage08 = New C1.Win.C1Command.C1DockingTabPage()
		Me.tabPage09 = New C1.Win.C1Command.C1DockingTabPage()
		Me.tabPage10 = New C1.Win.C1Command.C1DockingTabPage()
		Me.page11 = New C1.Win.C1Command.C1DockingTabPage()
		Me.page12 = New C1.Win.C1Command.C1DockingTabPage()
		Me.page13 = New C1.Win.C1Command.C1DockingTabPage()
		Me.page14 = New C1.Win.C1Command.C1DockingTabPage()
		Me.page15 = New C1.Win.C1Command.C1DockingTabPage()
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlTop.SuspendLayout()
		Me.pnlBottom.SuspendLayout()
		CType(Me.tabPage, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.tabPage.SuspendLayout()
		Me.tabPage01.SuspendLayout()
		Me.SuspendLayout()
		'
		'pnlTop
		'
		Me.pnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(253, Byte), Integer))
		Me.pnlTop.Controls.Add(Me.cmdBKPunch)
		Me.pnlTop.Controls.Add(Me.cmdPOFinish)
		Me.pnlTop.Controls.Add(Me.cmdVIPNo)
		Me.pnlTop.Controls.Add(Me.cmdPOQuery)
		Me.pnlTop.Controls.Add(Me.cmdKPQuery)
		Me.pnlTop.Controls.Add(Me.cmdChgTable)
		Me.pnlTop.Controls.Add(Me.chkTblRemark)
		Me.pnlTop.Controls.Add(Me.cmdQuery)
		Me.pnlTop.Controls.Add(Me.cmdRefresh)
		Me.pnlTop.Controls.Add(Me.cmdCashDrawer)
		Me.pnlTop.Controls.Add(Me.lblProgID)
		Me.pnlTop.Controls.Add(Me.lblTitle)
		Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
		Me.pnlTop.Location = New System.Drawing.Point(0, 0)
		Me.pnlTop.Margin = New System.Windows.Forms.Padding(4)
		Me.pnlTop.Name = "pnlTop"
		Me.pnlTop.Size = New System.Drawing.Size(1008, 40)
		Me.pnlTop.TabIndex = 3
		'
		'cmdBKPunch
		'
		Me.cmdBKPunch.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.cmdBKPunch.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdBKPunch.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdBKPunch.Location = New System.Drawing.Point(776, 3)
		Me.cmdBKPunch.Name = "cmdBKPunch"
		Me.cmdBKPunch.Size = New System.Drawing.Size(73, 35)
		Me.cmdBKPunch.TabIndex = 103
		Me.cmdBKPunch.TabStop = False
		Me.cmdBKPunch.Text = "出勤打卡"
		Me.cmdBKPunch.UseVisualStyleBackColor = False
		Me.cmdBKPunch.Visible = False
		'
		'cmdPOFinish
		'
		Me.cmdPOFinish.BackColor = System.Drawing.Color.Lime
		Me.cmdPOFinish.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdPOFinish.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdPOFinish.Location = New System.Drawing.Point(573, 2)
		Me.cmdPOFinish.Name = "cmdPOFinish"
		Me.cmdPOFinish.Size = New System.Drawing.Size(50, 35)
		Me.cmdPOFinish.TabIndex = 102
		Me.cmdPOFinish.TabStop = False
		Me.cmdPOFinish.Text = "訂單完成"
		Me.cmdPOFinish.UseVisualStyleBackColor = False
		Me.cmdPOFinish.Visible = False
		'
		'cmdVIPNo
		'
		Me.cmdVIPNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.cmdVIPNo.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdVIPNo.Location = New System.Drawing.Point(633, 3)
		Me.cmdVIPNo.Name = "cmdVIPNo"
		Me.cmdVIPNo.Size = New System.Drawing.Size(69, 35)
		Me.cmdVIPNo.TabIndex = 100
		Me.cmdVIPNo.TabStop = False
		Me.cmdVIPNo.Text = "VIP查詢"
		Me.cmdVIPNo.UseVisualStyleBackColor = False
		'
		'cmdPOQuery
		'
		Me.cmdPOQuery.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.cmdPOQuery.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdPOQuery.Location = New System.Drawing.Point(195, 3)
		Me.cmdPOQuery.Name = "cmdPOQuery"
		Me.cmdPOQuery.Size = New System.Drawing.Size(76, 35)
		Me.cmdPOQuery.TabIndex = 99
		Me.cmdPOQuery.TabStop = False
		Me.cmdPOQuery.Text = "訂單"
		Me.cmdPOQuery.UseVisualStyleBackColor = False
		Me.cmdPOQuery.Visible = False
		'
		'cmdKPQuery
		'
		Me.cmdKPQuery.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.cmdKPQuery.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdKPQuery.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdKPQuery.Location = New System.Drawing.Point(766, 3)
		Me.cmdKPQuery.Name = "cmdKPQuery"
		Me.cmdKPQuery.Size = New System.Drawing.Size(83, 35)
		Me.cmdKPQuery.TabIndex = 98
		Me.cmdKPQuery.TabStop = False
		Me.cmdKPQuery.Text = "出單查詢"
		Me.cmdKPQuery.UseVisualStyleBackColor = False
		Me.cmdKPQuery.Visible = False
		'
		'cmdChgTable
		'
		Me.cmdChgTable.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.cmdChgTable.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.cmdChgTable.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdChgTable.Location = New System.Drawing.Point(117, 3)
		Me.cmdChgTable.Name = "cmdChgTable"
		Me.cmdChgTable.Size = New System.Drawing.Size(73, 35)
		Me.cmdChgTable.TabIndex = 97
		Me.cmdChgTable.TabStop = False
		Me.cmdChgTable.Text = "換/併桌"
		Me.cmdChgTable.UseVisualStyleBackColor = False
		Me.cmdChgTable.Visible = False
		'
		'chkTblRemark
		'
		Me.chkTblRemark.AutoSize = True
		Me.chkTblRemark.BackColor = System.Drawing.Color.Aqua
		Me.chkTblRemark.ForeColor = System.Drawing.Color.Black
		Me.chkTblRemark.Location = New System.Drawing.Point(277, 8)
		Me.chkTblRemark.Name = "chkTblRemark"
		Me.chkTblRemark.Size = New System.Drawing.Size(98, MarginTop)
		Me.chkTblRemark.TabIndex = 96
		Me.chkTblRemark.Text = "訂位/備註"
		Me.chkTblRemark.UseVisualStyleBackColor = False
		'
		'cmdQuery
		'
		Me.cmdQuery.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.cmdQuery.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdQuery.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdQuery.Location = New System.Drawing.Point(855, 3)
		Me.cmdQuery.Name = "cmdQuery"
		Me.cmdQuery.Size = New System.Drawing.Size(60, 35)
		Me.cmdQuery.TabIndex = ButtonWidth
		Me.cmdQuery.TabStop = False
		Me.cmdQuery.Text = "查詢"
		Me.cmdQuery.UseVisualStyleBackColor = False
		Me.cmdQuery.Visible = False
		'
		'cmdRefresh
		'
		Me.cmdRefresh.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.cmdRefresh.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdRefresh.Location = New System.Drawing.Point(921, 3)
		Me.cmdRefresh.Name = "cmdRefresh"
		Me.cmdRefresh.Size = New System.Drawing.Size(ButtonWidth, 35)
		Me.cmdRefresh.TabIndex = 84
		Me.cmdRefresh.TabStop = False
		Me.cmdRefresh.Text = "更新桌況"
		Me.cmdRefresh.UseVisualStyleBackColor = False
		Me.cmdRefresh.Visible = False
		'
		'cmdCashDrawer
		'
		Me.cmdCashDrawer.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.cmdCashDrawer.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdCashDrawer.Location = New System.Drawing.Point(708, 3)
		Me.cmdCashDrawer.Name = "cmdCashDrawer"
		Me.cmdCashDrawer.Size = New System.Drawing.Size(52, 35)
		Me.cmdCashDrawer.TabIndex = 83
		Me.cmdCashDrawer.TabStop = False
		Me.cmdCashDrawer.Text = "錢箱"
		Me.cmdCashDrawer.UseVisualStyleBackColor = False
		'
		'lblProgID
		'
		Me.lblProgID.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.lblProgID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.lblProgID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.lblProgID.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblProgID.Location = New System.Drawing.Point(3, 2)
		Me.lblProgID.Name = "lblProgID"
		Me.lblProgID.Size = New System.Drawing.Size(108, 38)
		Me.lblProgID.TabIndex = 2
		Me.lblProgID.Text = "主選單"
		Me.lblProgID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblProgID.Visible = False
		'
		'lblTitle
		'
		Me.lblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
		Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.lblTitle.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblTitle.Location = New System.Drawing.Point(391, 2)
		Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Size = New System.Drawing.Size(175, 35)
		Me.lblTitle.TabIndex = 0
		Me.lblTitle.Text = "AP03前台作業"
		Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlBottom
		'
		Me.pnlBottom.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlBottom.Controls.Add(Me.cmdLogOut)
		Me.pnlBottom.Controls.Add(Me.lblUserID)
		Me.pnlBottom.Controls.Add(Me.lblDate)
		Me.pnlBottom.Controls.Add(Me.lblMsg)
		Me.pnlBottom.Controls.Add(Me.lblMode)
		Me.pnlBottom.Controls.Add(Me.cmdExit)
		Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pnlBottom.Location = New System.Drawing.Point(0, 661)
		Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
		Me.pnlBottom.Name = "pnlBottom"
		Me.pnlBottom.Size = New System.Drawing.Size(1008, 41)
		Me.pnlBottom.TabIndex = 4
		'
		'cmdLogOut
		'
		Me.cmdLogOut.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.cmdLogOut.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdLogOut.Location = New System.Drawing.Point(741, 3)
		Me.cmdLogOut.Name = "cmdLogOut"
		Me.cmdLogOut.Size = New System.Drawing.Size(69, 34)
		Me.cmdLogOut.TabIndex = 92
		Me.cmdLogOut.TabStop = False
		Me.cmdLogOut.Text = "登出"
		Me.cmdLogOut.UseVisualStyleBackColor = False
		Me.cmdLogOut.Visible = False
		'
		'lblUserID
		'
		Me.lblUserID.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.lblUserID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.lblUserID.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.lblUserID.Location = New System.Drawing.Point(816, 9)
		Me.lblUserID.Name = "lblUserID"
		Me.lblUserID.Size = New System.Drawing.Size(98, 26)
		Me.lblUserID.TabIndex = 16
		Me.lblUserID.Text = "UserID"
		Me.lblUserID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblDate
		'
		Me.lblDate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.lblDate.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblDate.Location = New System.Drawing.Point(3, 8)
		Me.lblDate.Name = "lblDate"
		Me.lblDate.Size = New System.Drawing.Size(LeftStop, 26)
		Me.lblDate.TabIndex = 15
		Me.lblDate.Text = "2014-09-11"
		Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblMsg
		'
		Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.lblMsg.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.lblMsg.ForeColor = System.Drawing.Color.Red
		Me.lblMsg.Location = New System.Drawing.Point(208, 3)
		Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.lblMsg.Name = "lblMsg"
		Me.lblMsg.Size = New System.Drawing.Size(530, 35)
		Me.lblMsg.TabIndex = 12
		Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblMode
		'
		Me.lblMode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
		Me.lblMode.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMode.Location = New System.Drawing.Point(116, 8)
		Me.lblMode.Name = "lblMode"
		Me.lblMode.Size = New System.Drawing.Size(ButtonWidth, 26)
		Me.lblMode.TabIndex = 11
		Me.lblMode.Text = "lblMode"
		Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'cmdExit
		'
		Me.cmdExit.Location = New System.Drawing.Point(920, 3)
		Me.cmdExit.Name = "cmdExit"
		Me.cmdExit.Size = New System.Drawing.Size(83, 35)
		Me.cmdExit.TabIndex = 10
		Me.cmdExit.Text = "離開"
		Me.cmdExit.UseVisualStyleBackColor = True
		'
		'tabPage
		'
		Me.tabPage.Controls.Add(Me.tabPage01)
		Me.tabPage.Controls.Add(Me.tabPage02)
		Me.tabPage.Controls.Add(Me.tabPage03)
		Me.tabPage.Controls.Add(Me.tabPage04)
		Me.tabPage.Controls.Add(Me.tabPage05)
		Me.tabPage.Controls.Add(Me.tabPage06)
		Me.tabPage.Controls.Add(Me.tabPage07)
		Me.tabPage.Controls.Add(Me.tabPage08)
		Me.tabPage.Controls.Add(Me.tabPage09)
		Me.tabPage.Controls.Add(Me.tabPage10)
		Me.tabPage.Controls.Add(Me.page11)
		Me.tabPage.Controls.Add(Me.page12)
		Me.tabPage.Controls.Add(Me.page13)
		Me.tabPage.Controls.Add(Me.page14)
		Me.tabPage.Controls.Add(Me.page15)
		Me.tabPage.Dock = System.Windows.Forms.DockStyle.Fill
		Me.tabPage.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.tabPage.ItemSize = New System.Drawing.Size(100, 45)
		Me.tabPage.Location = New System.Drawing.Point(0, 40)
		Me.tabPage.Name = "tabPage"
		Me.tabPage.SelectedIndex = 14
		Me.tabPage.Size = New System.Drawing.Size(1008, 621)
		Me.tabPage.TabAreaSpacing = 3
		Me.tabPage.TabIndex = 5
		Me.tabPage.TabStyle = C1.Win.C1Command.TabStyleEnum.Sloping
		Me.tabPage.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
		Me.tabPage.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
		'
		'tabPage01
		'
		Me.tabPage01.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage01.Controls.Add(Me.cmdTBL)
		Me.tabPage01.Location = New System.Drawing.Point(2, 50)
		Me.tabPage01.Name = "tabPage01"
		Me.tabPage01.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage01.TabIndex = 0
		Me.tabPage01.Text = ".."
		'
		'cmdTBL
		'
		Me.cmdTBL.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.cmdTBL.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
		Me.cmdTBL.Location = New System.Drawing.Point(262, 81)
		Me.cmdTBL.Name = "cmdTBL"
		Me.cmdTBL.Size = New System.Drawing.Size(100, 64)
		Me.cmdTBL.TabIndex = 79
		Me.cmdTBL.Text = "TBL"
		Me.cmdTBL.UseVisualStyleBackColor = False
		'
		'tabPage02
		'
		Me.tabPage02.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage02.Location = New System.Drawing.Point(2, 50)
		Me.tabPage02.Name = "tabPage02"
		Me.tabPage02.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage02.TabIndex = 1
		Me.tabPage02.Text = ".."
		'
		'tabPage03
		'
		Me.tabPage03.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage03.Location = New System.Drawing.Point(2, 50)
		Me.tabPage03.Name = "tabPage03"
		Me.tabPage03.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage03.TabIndex = 2
		Me.tabPage03.Text = ".."
		'
		'tabPage04
		'
		Me.tabPage04.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage04.Location = New System.Drawing.Point(2, 50)
		Me.tabPage04.Name = "tabPage04"
		Me.tabPage04.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage04.TabIndex = 3
		Me.tabPage04.Text = ".."
		'
		'tabPage05
		'
		Me.tabPage05.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage05.Location = New System.Drawing.Point(2, 50)
		Me.tabPage05.Name = "tabPage05"
		Me.tabPage05.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage05.TabIndex = 4
		Me.tabPage05.Text = ".."
		'
		'tabPage06
		'
		Me.tabPage06.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage06.Location = New System.Drawing.Point(2, 50)
		Me.tabPage06.Name = "tabPage06"
		Me.tabPage06.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage06.TabIndex = 5
		Me.tabPage06.Text = ".."
		'
		'tabPage07
		'
		Me.tabPage07.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage07.Location = New System.Drawing.Point(2, 50)
		Me.tabPage07.Name = "tabPage07"
		Me.tabPage07.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage07.TabIndex = 6
		Me.tabPage07.Text = ".."
		'
		'tabPage08
		'
		Me.tabPage08.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage08.Location = New System.Drawing.Point(2, 50)
		Me.tabPage08.Name = "tabPage08"
		Me.tabPage08.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage08.TabIndex = 7
		Me.tabPage08.Text = ".."
		'
		'tabPage09
		'
		Me.tabPage09.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.tabPage09.Location = New System.Drawing.Point(2, 50)
		Me.tabPage09.Name = "tabPage09"
		Me.tabPage09.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage09.TabIndex = 8
		Me.tabPage09.Text = ".."
		'
		'tabPage10
		'
		Me.tabPage10.Location = New System.Drawing.Point(2, 50)
		Me.tabPage10.Name = "tabPage10"
		Me.tabPage10.Size = New System.Drawing.Size(1004, 569)
		Me.tabPage10.TabIndex = 9
		Me.tabPage10.Text = "10"
		'
		'page11
		'
		Me.page11.Location = New System.Drawing.Point(2, 50)
		Me.page11.Name = "page11"
		Me.page11.Size = New System.Drawing.Size(1004, 569)
		Me.page11.TabIndex = 10
		Me.page11.Text = "11"
		'
		'page12
		'
		Me.page12.Location = New System.Drawing.Point(2, 50)
		Me.page12.Name = "page12"
		Me.page12.Size = New System.Drawing.Size(1004, 569)
		Me.page12.TabIndex = 11
		Me.page12.Text = "12"
		'
		'page13
		'
		Me.page13.Location = New System.Drawing.Point(2, 50)
		Me.page13.Name = "page13"
		Me.page13.Size = New System.Drawing.Size(1004, 569)
		Me.page13.TabIndex = 12
		Me.page13.Text = "13"
		'
		'page14
		'
		Me.page14.Location = New System.Drawing.Point(2, 50)
		Me.page14.Name = "page14"
		Me.page14.Size = New System.Drawing.Size(1004, 569)
		Me.page14.TabIndex = 13
		Me.page14.Text = "14"
		'
		'page15
		'
		Me.page15.Location = New System.Drawing.Point(2, 50)
		Me.page15.Name = "page15"
		Me.page15.Size = New System.Drawing.Size(1004, 569)
		Me.page15.TabIndex = 14
		Me.page15.Text = "15"
		'
		'Timer1
		'
		Me.Timer1.Interval = 1000
		'
		'fmTblInfo
		'
		Me.AllowDrop = True
		Me.C1SizerLight1.SetAutoResize(Me, True)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.ClientSize = New System.Drawing.Size(1008, 702)
		Me.ControlBox = False
		Me.Controls.Add(Me.tabPage)
		Me.Controls.Add(Me.pnlBottom)
		Me.Controls.Add(Me.pnlTop)
		Me.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Margin = New System.Windows.Forms.Padding(4)
		Me.Name = "fmTblInfo"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "座位表設定"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlTop.ResumeLayout(False)
		Me.pnlTop.PerformLayout()
		Me.pnlBottom.ResumeLayout(False)
		CType(Me.tabPage, System.ComponentModel.ISupportInitialize).EndInit()
		Me.tabPage.ResumeLayout(False)
		Me.tabPage01.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
