<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmDeductVIP
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmDeductVIP))
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblProgID = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pnl01 = New System.Windows.Forms.Panel()
        Me.txtVIPNo = New System.Windows.Forms.TextBox()
        Me.lblVIPNo = New System.Windows.Forms.Label()
        Me.txtVIPName = New System.Windows.Forms.TextBox()
        Me.lblVIPName = New System.Windows.Forms.Label()
        Me.txtOrderPID = New System.Windows.Forms.TextBox()
        Me.lblOrderPID = New System.Windows.Forms.Label()
        Me.TabPage = New C1.Win.C1Command.C1DockingTab()
        Me.pag1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.txtDeductAmtDO = New System.Windows.Forms.TextBox()
        Me.cmdDeductAmtDO = New System.Windows.Forms.Button()
        Me.txtDBalAmtDO = New System.Windows.Forms.TextBox()
        Me.lblDAmtDO = New System.Windows.Forms.Label()
        Me.lblCheckAmt = New System.Windows.Forms.Label()
        Me.txtDeductAmtB = New System.Windows.Forms.TextBox()
        Me.txtDeductAmtA = New System.Windows.Forms.TextBox()
        Me.cmdDeductAmtB = New System.Windows.Forms.Button()
        Me.cmdDeductAmtA = New System.Windows.Forms.Button()
        Me.txtDBalAmtB = New System.Windows.Forms.TextBox()
        Me.txtDBalAmtA = New System.Windows.Forms.TextBox()
        Me.lblDAmtB = New System.Windows.Forms.Label()
        Me.lblDAmtA = New System.Windows.Forms.Label()
        Me.lblBalAmt = New System.Windows.Forms.Label()
        Me.txtDBalAmt = New System.Windows.Forms.TextBox()
        Me.cmdDeduct = New System.Windows.Forms.Button()
        Me.txtCheckAmt = New System.Windows.Forms.TextBox()
        Me.pag2 = New C1.Win.C1Command.C1DockingTabPage()
        Me.txtAmtB = New System.Windows.Forms.TextBox()
        Me.lbl54 = New System.Windows.Forms.Label()
        Me.cmdVoidTxn = New System.Windows.Forms.Button()
        Me.fgList = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.cmdPrintCardLog = New System.Windows.Forms.Button()
        Me.txtAmtA = New System.Windows.Forms.TextBox()
        Me.txtBalAmt = New System.Windows.Forms.TextBox()
        Me.lbl53 = New System.Windows.Forms.Label()
        Me.lbl52 = New System.Windows.Forms.Label()
        Me.pag3 = New C1.Win.C1Command.C1DockingTabPage()
        Me.chkAddPoint1 = New System.Windows.Forms.CheckBox()
        Me.chkPrintName = New System.Windows.Forms.CheckBox()
        Me.chkPrintCopy = New System.Windows.Forms.CheckBox()
        Me.chkPrintIC = New System.Windows.Forms.CheckBox()
        Me.fgBList = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.cmdSetting = New System.Windows.Forms.Button()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.pnl01.SuspendLayout()
        CType(Me.TabPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage.SuspendLayout()
        Me.pag1.SuspendLayout()
        Me.pag2.SuspendLayout()
        CType(Me.fgList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pag3.SuspendLayout()
        CType(Me.fgBList, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.pnlBottom.Location = New System.Drawing.Point(0, 454)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(732, 41)
        Me.pnlBottom.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(166, 1)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(365, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMode
        '
        Me.lblMode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblMode.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(9, 6)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(103, 26)
        Me.lblMode.TabIndex = 11
        Me.lblMode.Text = "lblMode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(615, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(108, 35)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "結束"
        Me.cmdExit.UseVisualStyleBackColor = True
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
        Me.pnlTop.Size = New System.Drawing.Size(732, 40)
        Me.pnlTop.TabIndex = 2
        '
        'lblDate
        '
        Me.lblDate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblDate.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.Location = New System.Drawing.Point(583, 7)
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
        Me.lblProgID.Location = New System.Drawing.Point(7, 8)
        Me.lblProgID.Name = "lblProgID"
        Me.lblProgID.Size = New System.Drawing.Size(98, 26)
        Me.lblProgID.TabIndex = 1
        Me.lblProgID.Text = "lblProgID"
        Me.lblProgID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTitle
        '
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTitle.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(214, 2)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(300, 35)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "VIP抵扣作業"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.pnl01)
        Me.pnlMain.Controls.Add(Me.TabPage)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 40)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(732, 455)
        Me.pnlMain.TabIndex = 3
        '
        'pnl01
        '
        Me.pnl01.BackColor = System.Drawing.Color.Azure
        Me.pnl01.Controls.Add(Me.txtVIPNo)
        Me.pnl01.Controls.Add(Me.lblVIPNo)
        Me.pnl01.Controls.Add(Me.txtVIPName)
        Me.pnl01.Controls.Add(Me.lblVIPName)
        Me.pnl01.Controls.Add(Me.txtOrderPID)
        Me.pnl01.Controls.Add(Me.lblOrderPID)
        Me.pnl01.Location = New System.Drawing.Point(-1, 1)
        Me.pnl01.Name = "pnl01"
        Me.pnl01.Size = New System.Drawing.Size(733, 64)
        Me.pnl01.TabIndex = 4
        '
        'txtVIPNo
        '
        Me.txtVIPNo.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtVIPNo.Location = New System.Drawing.Point(100, 18)
        Me.txtVIPNo.Name = "txtVIPNo"
        Me.txtVIPNo.ReadOnly = True
        Me.txtVIPNo.Size = New System.Drawing.Size(117, 27)
        Me.txtVIPNo.TabIndex = 5
        '
        'lblVIPNo
        '
        Me.lblVIPNo.AutoSize = True
        Me.lblVIPNo.Font = New System.Drawing.Font("新細明體", 14.0!)
        Me.lblVIPNo.Location = New System.Drawing.Point(10, 19)
        Me.lblVIPNo.Name = "lblVIPNo"
        Me.lblVIPNo.Size = New System.Drawing.Size(85, 19)
        Me.lblVIPNo.TabIndex = 4
        Me.lblVIPNo.Text = "會員編號"
        '
        'txtVIPName
        '
        Me.txtVIPName.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtVIPName.Location = New System.Drawing.Point(326, 18)
        Me.txtVIPName.Name = "txtVIPName"
        Me.txtVIPName.ReadOnly = True
        Me.txtVIPName.Size = New System.Drawing.Size(128, 27)
        Me.txtVIPName.TabIndex = 3
        '
        'lblVIPName
        '
        Me.lblVIPName.AutoSize = True
        Me.lblVIPName.Font = New System.Drawing.Font("新細明體", 14.0!)
        Me.lblVIPName.Location = New System.Drawing.Point(235, 19)
        Me.lblVIPName.Name = "lblVIPName"
        Me.lblVIPName.Size = New System.Drawing.Size(85, 19)
        Me.lblVIPName.TabIndex = 2
        Me.lblVIPName.Text = "會員姓名"
        '
        'txtOrderPID
        '
        Me.txtOrderPID.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtOrderPID.Location = New System.Drawing.Point(588, 18)
        Me.txtOrderPID.Name = "txtOrderPID"
        Me.txtOrderPID.ReadOnly = True
        Me.txtOrderPID.Size = New System.Drawing.Size(125, 27)
        Me.txtOrderPID.TabIndex = 1
        '
        'lblOrderPID
        '
        Me.lblOrderPID.AutoSize = True
        Me.lblOrderPID.Font = New System.Drawing.Font("新細明體", 14.0!)
        Me.lblOrderPID.Location = New System.Drawing.Point(501, 19)
        Me.lblOrderPID.Name = "lblOrderPID"
        Me.lblOrderPID.Size = New System.Drawing.Size(66, 19)
        Me.lblOrderPID.TabIndex = 0
        Me.lblOrderPID.Text = "桌次號"
        '
        'TabPage
        '
        Me.TabPage.Controls.Add(Me.pag1)
        Me.TabPage.Controls.Add(Me.pag2)
        Me.TabPage.Controls.Add(Me.pag3)
        Me.TabPage.Font = New System.Drawing.Font("Tahoma", 13.75!)
        Me.TabPage.Location = New System.Drawing.Point(0, 62)
        Me.TabPage.Name = "TabPage"
        Me.TabPage.Size = New System.Drawing.Size(732, 387)
        Me.TabPage.TabIndex = 3
        Me.TabPage.TabsSpacing = 1
        Me.TabPage.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2007
        Me.TabPage.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
        Me.TabPage.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'pag1
        '
        Me.pag1.Controls.Add(Me.txtDeductAmtDO)
        Me.pag1.Controls.Add(Me.cmdDeductAmtDO)
        Me.pag1.Controls.Add(Me.txtDBalAmtDO)
        Me.pag1.Controls.Add(Me.lblDAmtDO)
        Me.pag1.Controls.Add(Me.lblCheckAmt)
        Me.pag1.Controls.Add(Me.txtDeductAmtB)
        Me.pag1.Controls.Add(Me.txtDeductAmtA)
        Me.pag1.Controls.Add(Me.cmdDeductAmtB)
        Me.pag1.Controls.Add(Me.cmdDeductAmtA)
        Me.pag1.Controls.Add(Me.txtDBalAmtB)
        Me.pag1.Controls.Add(Me.txtDBalAmtA)
        Me.pag1.Controls.Add(Me.lblDAmtB)
        Me.pag1.Controls.Add(Me.lblDAmtA)
        Me.pag1.Controls.Add(Me.lblBalAmt)
        Me.pag1.Controls.Add(Me.txtDBalAmt)
        Me.pag1.Controls.Add(Me.cmdDeduct)
        Me.pag1.Controls.Add(Me.txtCheckAmt)
        Me.pag1.Location = New System.Drawing.Point(1, 34)
        Me.pag1.Name = "pag1"
        Me.pag1.Size = New System.Drawing.Size(730, 352)
        Me.pag1.TabIndex = 0
        Me.pag1.Text = "抵扣"
        '
        'txtDeductAmtDO
        '
        Me.txtDeductAmtDO.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtDeductAmtDO.Enabled = False
        Me.txtDeductAmtDO.Location = New System.Drawing.Point(541, 185)
        Me.txtDeductAmtDO.Name = "txtDeductAmtDO"
        Me.txtDeductAmtDO.ReadOnly = True
        Me.txtDeductAmtDO.Size = New System.Drawing.Size(131, 30)
        Me.txtDeductAmtDO.TabIndex = 21
        '
        'cmdDeductAmtDO
        '
        Me.cmdDeductAmtDO.BackColor = System.Drawing.Color.PowderBlue
        Me.cmdDeductAmtDO.Location = New System.Drawing.Point(358, 175)
        Me.cmdDeductAmtDO.Name = "cmdDeductAmtDO"
        Me.cmdDeductAmtDO.Size = New System.Drawing.Size(173, 40)
        Me.cmdDeductAmtDO.TabIndex = 20
        Me.cmdDeductAmtDO.Text = "會員扣點-指定"
        Me.cmdDeductAmtDO.UseVisualStyleBackColor = False
        '
        'txtDBalAmtDO
        '
        Me.txtDBalAmtDO.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtDBalAmtDO.Enabled = False
        Me.txtDBalAmtDO.Location = New System.Drawing.Point(165, 196)
        Me.txtDBalAmtDO.Name = "txtDBalAmtDO"
        Me.txtDBalAmtDO.ReadOnly = True
        Me.txtDBalAmtDO.Size = New System.Drawing.Size(131, 30)
        Me.txtDBalAmtDO.TabIndex = 19
        '
        'lblDAmtDO
        '
        Me.lblDAmtDO.AutoSize = True
        Me.lblDAmtDO.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblDAmtDO.Font = New System.Drawing.Font("微軟正黑體", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblDAmtDO.Location = New System.Drawing.Point(63, 200)
        Me.lblDAmtDO.Name = "lblDAmtDO"
        Me.lblDAmtDO.Size = New System.Drawing.Size(96, 26)
        Me.lblDAmtDO.TabIndex = 18
        Me.lblDAmtDO.Text = "贈送餘額"
        '
        'lblCheckAmt
        '
        Me.lblCheckAmt.AutoSize = True
        Me.lblCheckAmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblCheckAmt.Font = New System.Drawing.Font("微軟正黑體", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblCheckAmt.Location = New System.Drawing.Point(63, 28)
        Me.lblCheckAmt.Name = "lblCheckAmt"
        Me.lblCheckAmt.Size = New System.Drawing.Size(96, 26)
        Me.lblCheckAmt.TabIndex = 17
        Me.lblCheckAmt.Text = "帳單金額"
        '
        'txtDeductAmtB
        '
        Me.txtDeductAmtB.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtDeductAmtB.Enabled = False
        Me.txtDeductAmtB.Location = New System.Drawing.Point(541, 110)
        Me.txtDeductAmtB.Name = "txtDeductAmtB"
        Me.txtDeductAmtB.ReadOnly = True
        Me.txtDeductAmtB.Size = New System.Drawing.Size(131, 30)
        Me.txtDeductAmtB.TabIndex = 14
        '
        'txtDeductAmtA
        '
        Me.txtDeductAmtA.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtDeductAmtA.Enabled = False
        Me.txtDeductAmtA.Location = New System.Drawing.Point(541, 38)
        Me.txtDeductAmtA.Name = "txtDeductAmtA"
        Me.txtDeductAmtA.ReadOnly = True
        Me.txtDeductAmtA.Size = New System.Drawing.Size(131, 30)
        Me.txtDeductAmtA.TabIndex = 13
        '
        'cmdDeductAmtB
        '
        Me.cmdDeductAmtB.BackColor = System.Drawing.Color.PowderBlue
        Me.cmdDeductAmtB.Location = New System.Drawing.Point(358, 99)
        Me.cmdDeductAmtB.Name = "cmdDeductAmtB"
        Me.cmdDeductAmtB.Size = New System.Drawing.Size(173, 40)
        Me.cmdDeductAmtB.TabIndex = 12
        Me.cmdDeductAmtB.Text = "會員扣點-開發票"
        Me.cmdDeductAmtB.UseVisualStyleBackColor = False
        '
        'cmdDeductAmtA
        '
        Me.cmdDeductAmtA.BackColor = System.Drawing.Color.PowderBlue
        Me.cmdDeductAmtA.Location = New System.Drawing.Point(358, 28)
        Me.cmdDeductAmtA.Name = "cmdDeductAmtA"
        Me.cmdDeductAmtA.Size = New System.Drawing.Size(173, 40)
        Me.cmdDeductAmtA.TabIndex = 11
        Me.cmdDeductAmtA.Text = "會員扣點-不開"
        Me.cmdDeductAmtA.UseVisualStyleBackColor = False
        '
        'txtDBalAmtB
        '
        Me.txtDBalAmtB.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtDBalAmtB.Enabled = False
        Me.txtDBalAmtB.Location = New System.Drawing.Point(165, 152)
        Me.txtDBalAmtB.Name = "txtDBalAmtB"
        Me.txtDBalAmtB.ReadOnly = True
        Me.txtDBalAmtB.Size = New System.Drawing.Size(131, 30)
        Me.txtDBalAmtB.TabIndex = 10
        '
        'txtDBalAmtA
        '
        Me.txtDBalAmtA.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtDBalAmtA.Enabled = False
        Me.txtDBalAmtA.Location = New System.Drawing.Point(165, 105)
        Me.txtDBalAmtA.Name = "txtDBalAmtA"
        Me.txtDBalAmtA.ReadOnly = True
        Me.txtDBalAmtA.Size = New System.Drawing.Size(131, 30)
        Me.txtDBalAmtA.TabIndex = 9
        '
        'lblDAmtB
        '
        Me.lblDAmtB.AutoSize = True
        Me.lblDAmtB.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblDAmtB.Font = New System.Drawing.Font("微軟正黑體", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblDAmtB.Location = New System.Drawing.Point(21, 156)
        Me.lblDAmtB.Name = "lblDAmtB"
        Me.lblDAmtB.Size = New System.Drawing.Size(138, 26)
        Me.lblDAmtB.TabIndex = 8
        Me.lblDAmtB.Text = "發票可開餘額"
        '
        'lblDAmtA
        '
        Me.lblDAmtA.AutoSize = True
        Me.lblDAmtA.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblDAmtA.Font = New System.Drawing.Font("微軟正黑體", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblDAmtA.Location = New System.Drawing.Point(7, 110)
        Me.lblDAmtA.Name = "lblDAmtA"
        Me.lblDAmtA.Size = New System.Drawing.Size(152, 25)
        Me.lblDAmtA.TabIndex = 7
        Me.lblDAmtA.Text = "發票不可開餘額"
        '
        'lblBalAmt
        '
        Me.lblBalAmt.AutoSize = True
        Me.lblBalAmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblBalAmt.Font = New System.Drawing.Font("微軟正黑體", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblBalAmt.Location = New System.Drawing.Point(105, 69)
        Me.lblBalAmt.Name = "lblBalAmt"
        Me.lblBalAmt.Size = New System.Drawing.Size(54, 26)
        Me.lblBalAmt.TabIndex = 6
        Me.lblBalAmt.Text = "餘額"
        '
        'txtDBalAmt
        '
        Me.txtDBalAmt.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtDBalAmt.Enabled = False
        Me.txtDBalAmt.Location = New System.Drawing.Point(165, 65)
        Me.txtDBalAmt.Name = "txtDBalAmt"
        Me.txtDBalAmt.ReadOnly = True
        Me.txtDBalAmt.Size = New System.Drawing.Size(131, 30)
        Me.txtDBalAmt.TabIndex = 5
        '
        'cmdDeduct
        '
        Me.cmdDeduct.BackColor = System.Drawing.Color.SandyBrown
        Me.cmdDeduct.Location = New System.Drawing.Point(274, 246)
        Me.cmdDeduct.Name = "cmdDeduct"
        Me.cmdDeduct.Size = New System.Drawing.Size(128, 54)
        Me.cmdDeduct.TabIndex = 3
        Me.cmdDeduct.Text = "確定抵扣"
        Me.cmdDeduct.UseVisualStyleBackColor = False
        '
        'txtCheckAmt
        '
        Me.txtCheckAmt.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtCheckAmt.Enabled = False
        Me.txtCheckAmt.Location = New System.Drawing.Point(165, 24)
        Me.txtCheckAmt.Name = "txtCheckAmt"
        Me.txtCheckAmt.ReadOnly = True
        Me.txtCheckAmt.Size = New System.Drawing.Size(131, 30)
        Me.txtCheckAmt.TabIndex = 2
        '
        'pag2
        '
        Me.pag2.CaptionText = "查詢"
        Me.pag2.Controls.Add(Me.txtAmtB)
        Me.pag2.Controls.Add(Me.lbl54)
        Me.pag2.Controls.Add(Me.cmdVoidTxn)
        Me.pag2.Controls.Add(Me.fgList)
        Me.pag2.Controls.Add(Me.cmdPrintCardLog)
        Me.pag2.Controls.Add(Me.txtAmtA)
        Me.pag2.Controls.Add(Me.txtBalAmt)
        Me.pag2.Controls.Add(Me.lbl53)
        Me.pag2.Controls.Add(Me.lbl52)
        Me.pag2.Location = New System.Drawing.Point(1, 34)
        Me.pag2.Name = "pag2"
        Me.pag2.Size = New System.Drawing.Size(730, 352)
        Me.pag2.TabIndex = 1
        Me.pag2.Text = "查詢"
        '
        'txtAmtB
        '
        Me.txtAmtB.Location = New System.Drawing.Point(483, 17)
        Me.txtAmtB.Name = "txtAmtB"
        Me.txtAmtB.Size = New System.Drawing.Size(120, 30)
        Me.txtAmtB.TabIndex = 26
        '
        'lbl54
        '
        Me.lbl54.AutoSize = True
        Me.lbl54.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lbl54.Font = New System.Drawing.Font("新細明體", 14.0!)
        Me.lbl54.Location = New System.Drawing.Point(430, 23)
        Me.lbl54.Name = "lbl54"
        Me.lbl54.Size = New System.Drawing.Size(47, 19)
        Me.lbl54.TabIndex = 25
        Me.lbl54.Text = "已開"
        '
        'cmdVoidTxn
        '
        Me.cmdVoidTxn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdVoidTxn.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cmdVoidTxn.Location = New System.Drawing.Point(642, 158)
        Me.cmdVoidTxn.Name = "cmdVoidTxn"
        Me.cmdVoidTxn.Size = New System.Drawing.Size(85, 37)
        Me.cmdVoidTxn.TabIndex = 24
        Me.cmdVoidTxn.Text = "沖正交易"
        Me.cmdVoidTxn.UseVisualStyleBackColor = False
        Me.cmdVoidTxn.Visible = False
        '
        'fgList
        '
        Me.fgList.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgList.ExtendLastCol = True
        Me.fgList.FixedCols = 0
        Me.fgList.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgList.Location = New System.Drawing.Point(3, 61)
        Me.fgList.Name = "fgList"
        Me.fgList.NodeClosedPicture = Nothing
        Me.fgList.NodeOpenPicture = Nothing
        Me.fgList.OutlineCol = -1
        Me.fgList.RowHeightMin = 30
        Me.fgList.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fgList.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.fgList.Size = New System.Drawing.Size(636, 248)
        Me.fgList.StyleInfo = resources.GetString("fgList.StyleInfo")
        Me.fgList.TabIndex = 23
        Me.fgList.TreeColor = System.Drawing.Color.DarkGray
        Me.fgList.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'cmdPrintCardLog
        '
        Me.cmdPrintCardLog.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.cmdPrintCardLog.Location = New System.Drawing.Point(642, 74)
        Me.cmdPrintCardLog.Name = "cmdPrintCardLog"
        Me.cmdPrintCardLog.Size = New System.Drawing.Size(81, 49)
        Me.cmdPrintCardLog.TabIndex = 8
        Me.cmdPrintCardLog.Text = "列印(TM88)"
        Me.cmdPrintCardLog.UseVisualStyleBackColor = True
        Me.cmdPrintCardLog.Visible = False
        '
        'txtAmtA
        '
        Me.txtAmtA.Location = New System.Drawing.Point(293, 17)
        Me.txtAmtA.Name = "txtAmtA"
        Me.txtAmtA.Size = New System.Drawing.Size(104, 30)
        Me.txtAmtA.TabIndex = 6
        '
        'txtBalAmt
        '
        Me.txtBalAmt.Location = New System.Drawing.Point(78, 17)
        Me.txtBalAmt.Name = "txtBalAmt"
        Me.txtBalAmt.Size = New System.Drawing.Size(93, 30)
        Me.txtBalAmt.TabIndex = 5
        '
        'lbl53
        '
        Me.lbl53.AutoSize = True
        Me.lbl53.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lbl53.Font = New System.Drawing.Font("新細明體", 14.0!)
        Me.lbl53.Location = New System.Drawing.Point(233, 23)
        Me.lbl53.Name = "lbl53"
        Me.lbl53.Size = New System.Drawing.Size(47, 19)
        Me.lbl53.TabIndex = 3
        Me.lbl53.Text = "應開"
        '
        'lbl52
        '
        Me.lbl52.AutoSize = True
        Me.lbl52.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lbl52.Font = New System.Drawing.Font("新細明體", 14.0!)
        Me.lbl52.Location = New System.Drawing.Point(25, 23)
        Me.lbl52.Name = "lbl52"
        Me.lbl52.Size = New System.Drawing.Size(47, 19)
        Me.lbl52.TabIndex = 2
        Me.lbl52.Text = "餘額"
        '
        'pag3
        '
        Me.pag3.Controls.Add(Me.chkAddPoint1)
        Me.pag3.Controls.Add(Me.chkPrintName)
        Me.pag3.Controls.Add(Me.chkPrintCopy)
        Me.pag3.Controls.Add(Me.chkPrintIC)
        Me.pag3.Controls.Add(Me.fgBList)
        Me.pag3.Controls.Add(Me.cmdSetting)
        Me.pag3.Location = New System.Drawing.Point(1, 34)
        Me.pag3.Name = "pag3"
        Me.pag3.Size = New System.Drawing.Size(730, 352)
        Me.pag3.TabIndex = 2
        Me.pag3.Text = "設定"
        '
        'chkAddPoint1
        '
        Me.chkAddPoint1.AutoSize = True
        Me.chkAddPoint1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.chkAddPoint1.Font = New System.Drawing.Font("Tahoma", 13.0!)
        Me.chkAddPoint1.Location = New System.Drawing.Point(27, 189)
        Me.chkAddPoint1.Name = "chkAddPoint1"
        Me.chkAddPoint1.Size = New System.Drawing.Size(155, 26)
        Me.chkAddPoint1.TabIndex = 29
        Me.chkAddPoint1.Text = "儲值時贈送點數"
        Me.chkAddPoint1.UseVisualStyleBackColor = False
        '
        'chkPrintName
        '
        Me.chkPrintName.AutoSize = True
        Me.chkPrintName.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.chkPrintName.Font = New System.Drawing.Font("Tahoma", 13.0!)
        Me.chkPrintName.Location = New System.Drawing.Point(58, 154)
        Me.chkPrintName.Name = "chkPrintName"
        Me.chkPrintName.Size = New System.Drawing.Size(137, 26)
        Me.chkPrintName.TabIndex = 28
        Me.chkPrintName.Text = "憑據列印姓名"
        Me.chkPrintName.UseVisualStyleBackColor = False
        '
        'chkPrintCopy
        '
        Me.chkPrintCopy.AutoSize = True
        Me.chkPrintCopy.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.chkPrintCopy.Font = New System.Drawing.Font("Tahoma", 13.0!)
        Me.chkPrintCopy.Location = New System.Drawing.Point(58, 121)
        Me.chkPrintCopy.Name = "chkPrintCopy"
        Me.chkPrintCopy.Size = New System.Drawing.Size(137, 26)
        Me.chkPrintCopy.TabIndex = 27
        Me.chkPrintCopy.Text = "憑據列印兩份"
        Me.chkPrintCopy.UseVisualStyleBackColor = False
        '
        'chkPrintIC
        '
        Me.chkPrintIC.AutoSize = True
        Me.chkPrintIC.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.chkPrintIC.Font = New System.Drawing.Font("Tahoma", 13.0!)
        Me.chkPrintIC.Location = New System.Drawing.Point(28, 86)
        Me.chkPrintIC.Name = "chkPrintIC"
        Me.chkPrintIC.Size = New System.Drawing.Size(137, 26)
        Me.chkPrintIC.TabIndex = 26
        Me.chkPrintIC.Text = "列印交易憑據"
        Me.chkPrintIC.UseVisualStyleBackColor = False
        '
        'fgBList
        '
        Me.fgBList.ColumnInfo = "10,0,0,0,0,145,Columns:"
        Me.fgBList.ExtendLastCol = True
        Me.fgBList.FixedCols = 0
        Me.fgBList.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgBList.Location = New System.Drawing.Point(276, 83)
        Me.fgBList.Name = "fgBList"
        Me.fgBList.NodeClosedPicture = Nothing
        Me.fgBList.NodeOpenPicture = Nothing
        Me.fgBList.OutlineCol = -1
        Me.fgBList.RowHeightMin = 30
        Me.fgBList.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fgBList.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.flexSelectionByRow
        Me.fgBList.Size = New System.Drawing.Size(164, 178)
        Me.fgBList.StyleInfo = resources.GetString("fgBList.StyleInfo")
        Me.fgBList.TabIndex = 25
        Me.fgBList.TreeColor = System.Drawing.Color.DarkGray
        Me.fgBList.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2010Blue
        '
        'cmdSetting
        '
        Me.cmdSetting.BackColor = System.Drawing.Color.LightPink
        Me.cmdSetting.Location = New System.Drawing.Point(566, 236)
        Me.cmdSetting.Name = "cmdSetting"
        Me.cmdSetting.Size = New System.Drawing.Size(122, 45)
        Me.cmdSetting.TabIndex = 20
        Me.cmdSetting.Text = "設定"
        Me.cmdSetting.UseVisualStyleBackColor = False
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        Me.C1SizerLight1.SetAutoResize(Me, False)
        '
        'fmDeductVIP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(732, 495)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlTop)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "fmDeductVIP"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmMain"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnl01.ResumeLayout(False)
        Me.pnl01.PerformLayout()
        CType(Me.TabPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage.ResumeLayout(False)
        Me.pag1.ResumeLayout(False)
        Me.pag1.PerformLayout()
        Me.pag2.ResumeLayout(False)
        Me.pag2.PerformLayout()
        CType(Me.fgList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pag3.ResumeLayout(False)
        Me.pag3.PerformLayout()
        CType(Me.fgBList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblProgID As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TabPage As C1.Win.C1Command.C1DockingTab
    Friend WithEvents pag1 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents pag2 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents pag3 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents cmdDeduct As System.Windows.Forms.Button
    Friend WithEvents txtCheckAmt As System.Windows.Forms.TextBox
    Friend WithEvents pnl01 As System.Windows.Forms.Panel
    Friend WithEvents txtOrderPID As System.Windows.Forms.TextBox
    Friend WithEvents lblOrderPID As System.Windows.Forms.Label
    Friend WithEvents cmdPrintCardLog As System.Windows.Forms.Button
    Friend WithEvents txtAmtA As System.Windows.Forms.TextBox
    Friend WithEvents txtBalAmt As System.Windows.Forms.TextBox
    Friend WithEvents lbl53 As System.Windows.Forms.Label
    Friend WithEvents lbl52 As System.Windows.Forms.Label
    Friend WithEvents fgList As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdVoidTxn As System.Windows.Forms.Button
    Friend WithEvents chkAddPoint1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintName As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintCopy As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintIC As System.Windows.Forms.CheckBox
    Friend WithEvents fgBList As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdSetting As System.Windows.Forms.Button
    Friend WithEvents txtAmtB As System.Windows.Forms.TextBox
    Friend WithEvents lbl54 As System.Windows.Forms.Label
    Friend WithEvents txtVIPName As System.Windows.Forms.TextBox
    Friend WithEvents lblVIPName As System.Windows.Forms.Label
    Friend WithEvents txtDBalAmt As System.Windows.Forms.TextBox
    Friend WithEvents lblVIPNo As System.Windows.Forms.Label
    Friend WithEvents txtVIPNo As System.Windows.Forms.TextBox
    Friend WithEvents lblBalAmt As System.Windows.Forms.Label
    Friend WithEvents txtDeductAmtB As System.Windows.Forms.TextBox
    Friend WithEvents txtDeductAmtA As System.Windows.Forms.TextBox
    Friend WithEvents cmdDeductAmtB As System.Windows.Forms.Button
    Friend WithEvents cmdDeductAmtA As System.Windows.Forms.Button
    Friend WithEvents txtDBalAmtB As System.Windows.Forms.TextBox
    Friend WithEvents txtDBalAmtA As System.Windows.Forms.TextBox
    Friend WithEvents lblDAmtB As System.Windows.Forms.Label
    Friend WithEvents lblDAmtA As System.Windows.Forms.Label
    Friend WithEvents lblCheckAmt As System.Windows.Forms.Label
    Friend WithEvents txtDeductAmtDO As System.Windows.Forms.TextBox
    Friend WithEvents cmdDeductAmtDO As System.Windows.Forms.Button
    Friend WithEvents txtDBalAmtDO As System.Windows.Forms.TextBox
    Friend WithEvents lblDAmtDO As System.Windows.Forms.Label
End Class
