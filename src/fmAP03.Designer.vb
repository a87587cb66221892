Partial Class fmAP03
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fmAP03))
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.cmdLogOut = New System.Windows.Forms.Button()
        Me.lblUserID = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.pnlMenu = New System.Windows.Forms.Panel()
        Me.pnlItemAdjust = New System.Windows.Forms.Panel()
        Me.cmdItemReturn = New System.Windows.Forms.Button()
        Me.cmdTakeOut = New System.Windows.Forms.Button()
        Me.cmdFree = New System.Windows.Forms.Button()
        Me.cmdQty = New System.Windows.Forms.Button()
        Me.cmdQtyMinus = New System.Windows.Forms.Button()
        Me.cmdQtyAdd = New System.Windows.Forms.Button()
        Me.cmdPrice3 = New System.Windows.Forms.Button()
        Me.cmdPrice2 = New System.Windows.Forms.Button()
        Me.cmdPrice1 = New System.Windows.Forms.Button()
        Me.pnlFunc = New System.Windows.Forms.Panel()
        Me.cmdShowCheck = New System.Windows.Forms.Button()
        Me.chkChangeItem = New System.Windows.Forms.CheckBox()
        Me.cmdHold = New System.Windows.Forms.Button()
        Me.cmdItemNote = New System.Windows.Forms.Button()
        Me.cmdPrevPage = New System.Windows.Forms.Button()
        Me.cmdNextPage = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCashCheck = New System.Windows.Forms.Button()
        Me.cmdExtPay = New System.Windows.Forms.Button()
        Me.cmdLine = New System.Windows.Forms.Button()
        Me.pnlMenuType = New System.Windows.Forms.Panel()
        Me.cmdMenuType = New System.Windows.Forms.Button()
        Me.pnlMenuNote = New System.Windows.Forms.Panel()
        Me.cmdMenuNote = New System.Windows.Forms.Button()
        Me.pnlMenuItem = New System.Windows.Forms.Panel()
        Me.cmdMenuItem = New System.Windows.Forms.Button()
        Me.pnlCheck = New System.Windows.Forms.Panel()
        Me.lblPayExt = New System.Windows.Forms.Label()
        Me.cmdPayExt = New System.Windows.Forms.Button()
        Me.cmdSplitCheck = New System.Windows.Forms.Button()
        Me.cmdJoinCheck = New System.Windows.Forms.Button()
        Me.lblInvAlert = New System.Windows.Forms.Label()
        Me.cmdICDeduct = New System.Windows.Forms.Button()
        Me.lblPayAmt8 = New System.Windows.Forms.Label()
        Me.lblPayAmt7 = New System.Windows.Forms.Label()
        Me.lblPayAmt6 = New System.Windows.Forms.Label()
        Me.lblPayAmt5 = New System.Windows.Forms.Label()
        Me.cmdPayAmt8 = New System.Windows.Forms.Button()
        Me.cmdPayAmt7 = New System.Windows.Forms.Button()
        Me.cmdPayAmt6 = New System.Windows.Forms.Button()
        Me.cmdPayAmt5 = New System.Windows.Forms.Button()
        Me.cmdPrintCheck = New System.Windows.Forms.Button()
        Me.cmdTax = New System.Windows.Forms.Button()
        Me.lblTax = New System.Windows.Forms.Label()
        Me.cmdService = New System.Windows.Forms.Button()
        Me.lblService = New System.Windows.Forms.Label()
        Me.cmdOrderAmt = New System.Windows.Forms.Button()
        Me.lblOrderAmt = New System.Windows.Forms.Label()
        Me.lblNextInvNo = New System.Windows.Forms.Label()
        Me.lblInvBNo = New System.Windows.Forms.Label()
        Me.cmdInvBNo = New System.Windows.Forms.Button()
        Me.cmdInvSet = New System.Windows.Forms.Button()
        Me.lblPayAmt4 = New System.Windows.Forms.Label()
        Me.cmdPayAmt4 = New System.Windows.Forms.Button()
        Me.chkPrintCheck = New System.Windows.Forms.CheckBox()
        Me.chkPrintInv = New System.Windows.Forms.CheckBox()
        Me.cmdOrder = New System.Windows.Forms.Button()
        Me.cmdPayAmt3 = New System.Windows.Forms.Button()
        Me.cmdPayAmt2 = New System.Windows.Forms.Button()
        Me.cmdPayAmt1 = New System.Windows.Forms.Button()
        Me.cmdCashAmt = New System.Windows.Forms.Button()
        Me.cmdCheckAmt = New System.Windows.Forms.Button()
        Me.cmdDiscount = New System.Windows.Forms.Button()
        Me.cmdCheck = New System.Windows.Forms.Button()
        Me.lblPayAmt3 = New System.Windows.Forms.Label()
        Me.lblPayAmt2 = New System.Windows.Forms.Label()
        Me.lblPayAmt1 = New System.Windows.Forms.Label()
        Me.lblCashAmt = New System.Windows.Forms.Label()
        Me.lblCheckAmt = New System.Windows.Forms.Label()
        Me.lblDiscount = New System.Windows.Forms.Label()
        Me.pnlPayItem = New System.Windows.Forms.Panel()
        Me.cmdPayItem = New System.Windows.Forms.Button()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.cmdSplitOrder = New System.Windows.Forms.Button()
        Me.lblProgID = New System.Windows.Forms.Label()
        Me.cmdPOFinish = New System.Windows.Forms.Button()
        Me.cmdPOQuery = New System.Windows.Forms.Button()
        Me.cmdCashDrawer = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlOrder = New System.Windows.Forms.Panel()
        Me.ChkNoPromo = New System.Windows.Forms.CheckBox()
        Me.cmdTotalDO = New System.Windows.Forms.Button()
        Me.cmdKPDelay = New System.Windows.Forms.Button()
        Me.cmdPrintLabel = New System.Windows.Forms.Button()
        Me.cmdFuncB = New System.Windows.Forms.Button()
        Me.cmdFuncA = New System.Windows.Forms.Button()
        Me.cmdQuery = New System.Windows.Forms.Button()
        Me.cmdItemDown = New System.Windows.Forms.Button()
        Me.cmdItemUp = New System.Windows.Forms.Button()
        Me.cmdItemDO = New System.Windows.Forms.Button()
        Me.cmdMultiDiscount = New System.Windows.Forms.Button()
        Me.cmdCustTotal = New System.Windows.Forms.Button()
        Me.cmdItemDiscount = New System.Windows.Forms.Button()
        Me.chkNoPrintKB = New System.Windows.Forms.CheckBox()
        Me.chkPrintOrder = New System.Windows.Forms.CheckBox()
        Me.chkPrintLabel = New System.Windows.Forms.CheckBox()
        Me.lblVipNo = New System.Windows.Forms.Label()
        Me.lblSubTotal = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmdVipNo = New System.Windows.Forms.Button()
        Me.cmdTbl = New System.Windows.Forms.Button()
        Me.fgTmp = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        Me.pnlMenu.SuspendLayout()
        Me.pnlItemAdjust.SuspendLayout()
        Me.pnlFunc.SuspendLayout()
        Me.pnlMenuType.SuspendLayout()
        Me.pnlMenuNote.SuspendLayout()
        Me.pnlMenuItem.SuspendLayout()
        Me.pnlCheck.SuspendLayout()
        Me.pnlPayItem.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlOrder.SuspendLayout()
        CType(Me.fgTmp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.pnlBottom.Location = New System.Drawing.Point(0, 680)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(1017, 44)
        Me.pnlBottom.TabIndex = 1
        '
        'cmdLogOut
        '
        Me.cmdLogOut.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdLogOut.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdLogOut.Location = New System.Drawing.Point(747, 3)
        Me.cmdLogOut.Name = "cmdLogOut"
        Me.cmdLogOut.Size = New System.Drawing.Size(69, 34)
        Me.cmdLogOut.TabIndex = 91
        Me.cmdLogOut.TabStop = False
        Me.cmdLogOut.Text = "登出"
        Me.cmdLogOut.UseVisualStyleBackColor = False
        '
        'lblUserID
        '
        Me.lblUserID.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUserID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblUserID.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblUserID.Location = New System.Drawing.Point(819, 7)
        Me.lblUserID.Name = "lblUserID"
        Me.lblUserID.Size = New System.Drawing.Size(111, 26)
        Me.lblUserID.TabIndex = Fgtmp_CtrlFlag
        Me.lblUserID.Text = "UserID"
        Me.lblUserID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDate
        '
        Me.lblDate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblDate.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.Location = New System.Drawing.Point(3, 8)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(120, 26)
        Me.lblDate.TabIndex = Fgtmp_ItemCode
        Me.lblDate.Text = "2014-09-11"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        Me.lblMsg.Location = New System.Drawing.Point(225, 3)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(515, 35)
        Me.lblMsg.TabIndex = FGTMP_MenuRemark
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMode
        '
        Me.lblMode.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.lblMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblMode.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMode.Location = New System.Drawing.Point(129, 8)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(89, 26)
        Me.lblMode.TabIndex = FGTMP_DelMark
        Me.lblMode.Text = "lblMode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.Color.White
        Me.cmdExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdExit.Location = New System.Drawing.Point(936, 3)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(75, 35)
        Me.cmdExit.TabIndex = FGTMP_ItemNote
        Me.cmdExit.TabStop = False
        Me.cmdExit.Text = "結束"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'pnlMain
        '
        Me.pnlMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.pnlRight)
        Me.pnlMain.Controls.Add(Me.pnlTop)
        Me.pnlMain.Controls.Add(Me.pnlOrder)
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(1017, 753)
        Me.pnlMain.TabIndex = 3
        '
        'pnlRight
        '
        Me.pnlRight.BackColor = System.Drawing.Color.Navy
        Me.pnlRight.Controls.Add(Me.pnlMenu)
        Me.pnlRight.Controls.Add(Me.pnlCheck)
        Me.pnlRight.Location = New System.Drawing.Point(430, 0)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(586, 678)
        Me.pnlRight.TabIndex = 9
        '
        'pnlMenu
        '
        Me.pnlMenu.BackColor = System.Drawing.Color.LightGray
        Me.pnlMenu.Controls.Add(Me.pnlItemAdjust)
        Me.pnlMenu.Controls.Add(Me.pnlFunc)
        Me.pnlMenu.Controls.Add(Me.pnlMenuType)
        Me.pnlMenu.Controls.Add(Me.pnlMenuNote)
        Me.pnlMenu.Controls.Add(Me.pnlMenuItem)
        Me.pnlMenu.Location = New System.Drawing.Point(FGTMP_ItemNote, 7)
        Me.pnlMenu.Name = "pnlMenu"
        Me.pnlMenu.Size = New System.Drawing.Size(580, 675)
        Me.pnlMenu.TabIndex = 9
        '
        'pnlItemAdjust
        '
        Me.pnlItemAdjust.BackColor = System.Drawing.Color.Blue
        Me.pnlItemAdjust.Controls.Add(Me.cmdItemReturn)
        Me.pnlItemAdjust.Controls.Add(Me.cmdTakeOut)
        Me.pnlItemAdjust.Controls.Add(Me.cmdFree)
        Me.pnlItemAdjust.Controls.Add(Me.cmdQty)
        Me.pnlItemAdjust.Controls.Add(Me.cmdQtyMinus)
        Me.pnlItemAdjust.Controls.Add(Me.cmdQtyAdd)
        Me.pnlItemAdjust.Controls.Add(Me.cmdPrice3)
        Me.pnlItemAdjust.Controls.Add(Me.cmdPrice2)
        Me.pnlItemAdjust.Controls.Add(Me.cmdPrice1)
        Me.pnlItemAdjust.Location = New System.Drawing.Point(3, 618)
        Me.pnlItemAdjust.Name = "pnlItemAdjust"
        Me.pnlItemAdjust.Size = New System.Drawing.Size(576, 54)
        Me.pnlItemAdjust.TabIndex = 3
        '
        'cmdItemReturn
        '
        Me.cmdItemReturn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdItemReturn.FlatAppearance.BorderSize = 0
        Me.cmdItemReturn.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdItemReturn.Location = New System.Drawing.Point(505, 6)
        Me.cmdItemReturn.Name = "cmdItemReturn"
        Me.cmdItemReturn.Size = New System.Drawing.Size(63, 44)
        Me.cmdItemReturn.TabIndex = 91
        Me.cmdItemReturn.TabStop = False
        Me.cmdItemReturn.Text = "退單"
        Me.cmdItemReturn.UseVisualStyleBackColor = False
        Me.cmdItemReturn.Visible = False
        '
        'cmdTakeOut
        '
        Me.cmdTakeOut.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdTakeOut.FlatAppearance.BorderSize = 0
        Me.cmdTakeOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTakeOut.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTakeOut.Location = New System.Drawing.Point(195, 5)
        Me.cmdTakeOut.Name = "cmdTakeOut"
        Me.cmdTakeOut.Size = New System.Drawing.Size(55, 45)
        Me.cmdTakeOut.TabIndex = 85
        Me.cmdTakeOut.TabStop = False
        Me.cmdTakeOut.Text = "外帶"
        Me.cmdTakeOut.UseVisualStyleBackColor = False
        Me.cmdTakeOut.Visible = False
        '
        'cmdFree
        '
        Me.cmdFree.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdFree.FlatAppearance.BorderSize = 0
        Me.cmdFree.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdFree.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdFree.Location = New System.Drawing.Point(252, 5)
        Me.cmdFree.Name = "cmdFree"
        Me.cmdFree.Size = New System.Drawing.Size(60, 45)
        Me.cmdFree.TabIndex = 90
        Me.cmdFree.TabStop = False
        Me.cmdFree.Text = "招待"
        Me.cmdFree.UseVisualStyleBackColor = False
        '
        'cmdQty
        '
        Me.cmdQty.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdQty.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdQty.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdQty.Location = New System.Drawing.Point(437, 5)
        Me.cmdQty.Name = "cmdQty"
        Me.cmdQty.Size = New System.Drawing.Size(65, 45)
        Me.cmdQty.TabIndex = 85
        Me.cmdQty.TabStop = False
        Me.cmdQty.Text = "數量"
        Me.cmdQty.UseVisualStyleBackColor = False
        '
        'cmdQtyMinus
        '
        Me.cmdQtyMinus.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdQtyMinus.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdQtyMinus.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdQtyMinus.Location = New System.Drawing.Point(315, 5)
        Me.cmdQtyMinus.Name = "cmdQtyMinus"
        Me.cmdQtyMinus.Size = New System.Drawing.Size(57, 45)
        Me.cmdQtyMinus.TabIndex = 84
        Me.cmdQtyMinus.TabStop = False
        Me.cmdQtyMinus.Text = "-1"
        Me.cmdQtyMinus.UseVisualStyleBackColor = False
        '
        'cmdQtyAdd
        '
        Me.cmdQtyAdd.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdQtyAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdQtyAdd.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdQtyAdd.Location = New System.Drawing.Point(372, 5)
        Me.cmdQtyAdd.Name = "cmdQtyAdd"
        Me.cmdQtyAdd.Size = New System.Drawing.Size(65, 45)
        Me.cmdQtyAdd.TabIndex = 83
        Me.cmdQtyAdd.TabStop = False
        Me.cmdQtyAdd.Text = "+1"
        Me.cmdQtyAdd.UseVisualStyleBackColor = False
        '
        'cmdPrice3
        '
        Me.cmdPrice3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPrice3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrice3.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrice3.Location = New System.Drawing.Point(129, 5)
        Me.cmdPrice3.Name = "cmdPrice3"
        Me.cmdPrice3.Size = New System.Drawing.Size(65, 45)
        Me.cmdPrice3.TabIndex = 88
        Me.cmdPrice3.TabStop = False
        Me.cmdPrice3.UseVisualStyleBackColor = False
        '
        'cmdPrice2
        '
        Me.cmdPrice2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPrice2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrice2.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrice2.Location = New System.Drawing.Point(65, 5)
        Me.cmdPrice2.Name = "cmdPrice2"
        Me.cmdPrice2.Size = New System.Drawing.Size(65, 45)
        Me.cmdPrice2.TabIndex = 87
        Me.cmdPrice2.TabStop = False
        Me.cmdPrice2.UseVisualStyleBackColor = False
        '
        'cmdPrice1
        '
        Me.cmdPrice1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPrice1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrice1.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrice1.Location = New System.Drawing.Point(1, 5)
        Me.cmdPrice1.Name = "cmdPrice1"
        Me.cmdPrice1.Size = New System.Drawing.Size(65, 45)
        Me.cmdPrice1.TabIndex = 86
        Me.cmdPrice1.TabStop = False
        Me.cmdPrice1.UseVisualStyleBackColor = False
        '
        'pnlFunc
        '
        Me.pnlFunc.BackColor = System.Drawing.Color.Blue
        Me.pnlFunc.Controls.Add(Me.cmdShowCheck)
        Me.pnlFunc.Controls.Add(Me.chkChangeItem)
        Me.pnlFunc.Controls.Add(Me.cmdHold)
        Me.pnlFunc.Controls.Add(Me.cmdItemNote)
        Me.pnlFunc.Controls.Add(Me.cmdPrevPage)
        Me.pnlFunc.Controls.Add(Me.cmdNextPage)
        Me.pnlFunc.Controls.Add(Me.cmdOK)
        Me.pnlFunc.Controls.Add(Me.cmdCashCheck)
        Me.pnlFunc.Controls.Add(Me.cmdExtPay)
        Me.pnlFunc.Controls.Add(Me.cmdLine)
        Me.pnlFunc.Location = New System.Drawing.Point(3, 185)
        Me.pnlFunc.Name = "pnlFunc"
        Me.pnlFunc.Size = New System.Drawing.Size(576, 55)
        Me.pnlFunc.TabIndex = 1
        '
        'cmdShowCheck
        '
        Me.cmdShowCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdShowCheck.FlatAppearance.BorderSize = 0
        Me.cmdShowCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdShowCheck.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdShowCheck.Location = New System.Drawing.Point(484, 6)
        Me.cmdShowCheck.Name = "cmdShowCheck"
        Me.cmdShowCheck.Size = New System.Drawing.Size(84, 45)
        Me.cmdShowCheck.TabIndex = 76
        Me.cmdShowCheck.TabStop = False
        Me.cmdShowCheck.Text = "結帳"
        Me.cmdShowCheck.UseVisualStyleBackColor = False
        '
        'chkChangeItem
        '
        Me.chkChangeItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.chkChangeItem.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chkChangeItem.ForeColor = System.Drawing.Color.Black
        Me.chkChangeItem.Location = New System.Drawing.Point(3, 8)
        Me.chkChangeItem.Name = "chkChangeItem"
        Me.chkChangeItem.Size = New System.Drawing.Size(65, 43)
        Me.chkChangeItem.TabIndex = 97
        Me.chkChangeItem.Text = "換菜"
        Me.chkChangeItem.UseVisualStyleBackColor = False
        Me.chkChangeItem.Visible = False
        '
        'cmdHold
        '
        Me.cmdHold.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdHold.FlatAppearance.BorderSize = 0
        Me.cmdHold.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdHold.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdHold.Location = New System.Drawing.Point(70, 7)
        Me.cmdHold.Name = "cmdHold"
        Me.cmdHold.Size = New System.Drawing.Size(61, 45)
        Me.cmdHold.TabIndex = 81
        Me.cmdHold.TabStop = False
        Me.cmdHold.Text = "保留"
        Me.cmdHold.UseVisualStyleBackColor = False
        '
        'cmdItemNote
        '
        Me.cmdItemNote.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdItemNote.FlatAppearance.BorderSize = 0
        Me.cmdItemNote.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdItemNote.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdItemNote.Location = New System.Drawing.Point(134, 7)
        Me.cmdItemNote.Name = "cmdItemNote"
        Me.cmdItemNote.Size = New System.Drawing.Size(57, 45)
        Me.cmdItemNote.TabIndex = 80
        Me.cmdItemNote.TabStop = False
        Me.cmdItemNote.Text = "備註"
        Me.cmdItemNote.UseVisualStyleBackColor = False
        '
        'cmdPrevPage
        '
        Me.cmdPrevPage.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPrevPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrevPage.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrevPage.Location = New System.Drawing.Point(282, 6)
        Me.cmdPrevPage.Name = "cmdPrevPage"
        Me.cmdPrevPage.Size = New System.Drawing.Size(56, 45)
        Me.cmdPrevPage.TabIndex = 79
        Me.cmdPrevPage.TabStop = False
        Me.cmdPrevPage.Text = "上頁"
        Me.cmdPrevPage.UseVisualStyleBackColor = False
        '
        'cmdNextPage
        '
        Me.cmdNextPage.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdNextPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNextPage.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdNextPage.Location = New System.Drawing.Point(338, 6)
        Me.cmdNextPage.Name = "cmdNextPage"
        Me.cmdNextPage.Size = New System.Drawing.Size(57, 45)
        Me.cmdNextPage.TabIndex = 78
        Me.cmdNextPage.TabStop = False
        Me.cmdNextPage.Text = "下頁"
        Me.cmdNextPage.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdOK.FlatAppearance.BorderSize = 0
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(402, 7)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 45)
        Me.cmdOK.TabIndex = 83
        Me.cmdOK.TabStop = False
        Me.cmdOK.Text = "確認"
        Me.cmdOK.UseVisualStyleBackColor = False
        Me.cmdOK.Visible = False
        '
        'cmdCashCheck
        '
        Me.cmdCashCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCashCheck.FlatAppearance.BorderSize = 0
        Me.cmdCashCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCashCheck.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCashCheck.Location = New System.Drawing.Point(398, 6)
        Me.cmdCashCheck.Name = "cmdCashCheck"
        Me.cmdCashCheck.Size = New System.Drawing.Size(84, 45)
        Me.cmdCashCheck.TabIndex = 77
        Me.cmdCashCheck.TabStop = False
        Me.cmdCashCheck.Text = "快速收款"
        Me.cmdCashCheck.UseVisualStyleBackColor = False
        '
        'cmdExtPay
        '
        Me.cmdExtPay.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdExtPay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdExtPay.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdExtPay.Location = New System.Drawing.Point(220, 7)
        Me.cmdExtPay.Name = "cmdExtPay"
        Me.cmdExtPay.Size = New System.Drawing.Size(61, 45)
        Me.cmdExtPay.TabIndex = 84
        Me.cmdExtPay.TabStop = False
        Me.cmdExtPay.Text = "ExtPay"
        Me.cmdExtPay.UseVisualStyleBackColor = False
        Me.cmdExtPay.Visible = False
        '
        'cmdLine
        '
        Me.cmdLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdLine.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdLine.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdLine.Location = New System.Drawing.Point(200, Fgtmp_CtrlFlag)
        Me.cmdLine.Name = "cmdLine"
        Me.cmdLine.Size = New System.Drawing.Size(54, 37)
        Me.cmdLine.TabIndex = 93
        Me.cmdLine.TabStop = False
        Me.cmdLine.Text = "畫線"
        Me.cmdLine.UseVisualStyleBackColor = False
        Me.cmdLine.Visible = False
        '
        'pnlMenuType
        '
        Me.pnlMenuType.BackColor = System.Drawing.Color.Blue
        Me.pnlMenuType.Controls.Add(Me.cmdMenuType)
        Me.pnlMenuType.Location = New System.Drawing.Point(3, 1)
        Me.pnlMenuType.Name = "pnlMenuType"
        Me.pnlMenuType.Size = New System.Drawing.Size(576, 184)
        Me.pnlMenuType.TabIndex = 0
        '
        'cmdMenuType
        '
        Me.cmdMenuType.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdMenuType.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdMenuType.Location = New System.Drawing.Point(FGTMP_ServType, FGTMP_Price3)
        Me.cmdMenuType.Name = "cmdMenuType"
        Me.cmdMenuType.Size = New System.Drawing.Size(100, 40)
        Me.cmdMenuType.TabIndex = 77
        Me.cmdMenuType.Text = "MenuType"
        Me.cmdMenuType.UseVisualStyleBackColor = False
        '
        'pnlMenuNote
        '
        Me.pnlMenuNote.BackColor = System.Drawing.Color.Blue
        Me.pnlMenuNote.Controls.Add(Me.cmdMenuNote)
        Me.pnlMenuNote.Location = New System.Drawing.Point(3, 492)
        Me.pnlMenuNote.Name = "pnlMenuNote"
        Me.pnlMenuNote.Size = New System.Drawing.Size(576, 127)
        Me.pnlMenuNote.TabIndex = 4
        '
        'cmdMenuNote
        '
        Me.cmdMenuNote.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdMenuNote.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdMenuNote.Location = New System.Drawing.Point(238, 44)
        Me.cmdMenuNote.Name = "cmdMenuNote"
        Me.cmdMenuNote.Size = New System.Drawing.Size(100, 40)
        Me.cmdMenuNote.TabIndex = 79
        Me.cmdMenuNote.Text = "MenuNote"
        Me.cmdMenuNote.UseVisualStyleBackColor = False
        '
        'pnlMenuItem
        '
        Me.pnlMenuItem.BackColor = System.Drawing.Color.Blue
        Me.pnlMenuItem.Controls.Add(Me.cmdMenuItem)
        Me.pnlMenuItem.Location = New System.Drawing.Point(3, 241)
        Me.pnlMenuItem.Name = "pnlMenuItem"
        Me.pnlMenuItem.Size = New System.Drawing.Size(576, 251)
        Me.pnlMenuItem.TabIndex = 2
        '
        'cmdMenuItem
        '
        Me.cmdMenuItem.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdMenuItem.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdMenuItem.Location = New System.Drawing.Point(FGTMP_Price3Cap, FGTMP_Price2Cap)
        Me.cmdMenuItem.Name = "cmdMenuItem"
        Me.cmdMenuItem.Size = New System.Drawing.Size(100, 40)
        Me.cmdMenuItem.TabIndex = 78
        Me.cmdMenuItem.Text = "MenuItem"
        Me.cmdMenuItem.UseVisualStyleBackColor = False
        '
        'pnlCheck
        '
        Me.pnlCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.pnlCheck.Controls.Add(Me.lblPayExt)
        Me.pnlCheck.Controls.Add(Me.cmdPayExt)
        Me.pnlCheck.Controls.Add(Me.cmdSplitCheck)
        Me.pnlCheck.Controls.Add(Me.cmdJoinCheck)
        Me.pnlCheck.Controls.Add(Me.lblInvAlert)
        Me.pnlCheck.Controls.Add(Me.cmdICDeduct)
        Me.pnlCheck.Controls.Add(Me.lblPayAmt8)
        Me.pnlCheck.Controls.Add(Me.lblPayAmt7)
        Me.pnlCheck.Controls.Add(Me.lblPayAmt6)
        Me.pnlCheck.Controls.Add(Me.lblPayAmt5)
        Me.pnlCheck.Controls.Add(Me.cmdPayAmt8)
        Me.pnlCheck.Controls.Add(Me.cmdPayAmt7)
        Me.pnlCheck.Controls.Add(Me.cmdPayAmt6)
        Me.pnlCheck.Controls.Add(Me.cmdPayAmt5)
        Me.pnlCheck.Controls.Add(Me.cmdPrintCheck)
        Me.pnlCheck.Controls.Add(Me.cmdTax)
        Me.pnlCheck.Controls.Add(Me.lblTax)
        Me.pnlCheck.Controls.Add(Me.cmdService)
        Me.pnlCheck.Controls.Add(Me.lblService)
        Me.pnlCheck.Controls.Add(Me.cmdOrderAmt)
        Me.pnlCheck.Controls.Add(Me.lblOrderAmt)
        Me.pnlCheck.Controls.Add(Me.lblNextInvNo)
        Me.pnlCheck.Controls.Add(Me.lblInvBNo)
        Me.pnlCheck.Controls.Add(Me.cmdInvBNo)
        Me.pnlCheck.Controls.Add(Me.cmdInvSet)
        Me.pnlCheck.Controls.Add(Me.lblPayAmt4)
        Me.pnlCheck.Controls.Add(Me.cmdPayAmt4)
        Me.pnlCheck.Controls.Add(Me.chkPrintCheck)
        Me.pnlCheck.Controls.Add(Me.chkPrintInv)
        Me.pnlCheck.Controls.Add(Me.cmdOrder)
        Me.pnlCheck.Controls.Add(Me.cmdPayAmt3)
        Me.pnlCheck.Controls.Add(Me.cmdPayAmt2)
        Me.pnlCheck.Controls.Add(Me.cmdPayAmt1)
        Me.pnlCheck.Controls.Add(Me.cmdCashAmt)
        Me.pnlCheck.Controls.Add(Me.cmdCheckAmt)
        Me.pnlCheck.Controls.Add(Me.cmdDiscount)
        Me.pnlCheck.Controls.Add(Me.cmdCheck)
        Me.pnlCheck.Controls.Add(Me.lblPayAmt3)
        Me.pnlCheck.Controls.Add(Me.lblPayAmt2)
        Me.pnlCheck.Controls.Add(Me.lblPayAmt1)
        Me.pnlCheck.Controls.Add(Me.lblCashAmt)
        Me.pnlCheck.Controls.Add(Me.lblCheckAmt)
        Me.pnlCheck.Controls.Add(Me.lblDiscount)
        Me.pnlCheck.Controls.Add(Me.pnlPayItem)
        Me.pnlCheck.Location = New System.Drawing.Point(1, 3)
        Me.pnlCheck.Name = "pnlCheck"
        Me.pnlCheck.Size = New System.Drawing.Size(580, 675)
        Me.pnlCheck.TabIndex = 8
        Me.pnlCheck.Visible = False
        '
        'lblPayExt
        '
        Me.lblPayExt.BackColor = System.Drawing.Color.White
        Me.lblPayExt.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayExt.Location = New System.Drawing.Point(438, 279)
        Me.lblPayExt.Name = "lblPayExt"
        Me.lblPayExt.Size = New System.Drawing.Size(121, 38)
        Me.lblPayExt.TabIndex = 117
        Me.lblPayExt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPayExt.Visible = False
        '
        'cmdPayExt
        '
        Me.cmdPayExt.BackColor = System.Drawing.Color.Silver
        Me.cmdPayExt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayExt.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayExt.Location = New System.Drawing.Point(299, 281)
        Me.cmdPayExt.Name = "cmdPayExt"
        Me.cmdPayExt.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayExt.TabIndex = 116
        Me.cmdPayExt.Text = "其它付款"
        Me.cmdPayExt.UseVisualStyleBackColor = False
        Me.cmdPayExt.Visible = False
        '
        'cmdSplitCheck
        '
        Me.cmdSplitCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdSplitCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSplitCheck.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdSplitCheck.Location = New System.Drawing.Point(149, 222)
        Me.cmdSplitCheck.Name = "cmdSplitCheck"
        Me.cmdSplitCheck.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmdSplitCheck.Size = New System.Drawing.Size(115, 41)
        Me.cmdSplitCheck.TabIndex = 114
        Me.cmdSplitCheck.Text = "拆帳作業"
        Me.cmdSplitCheck.UseVisualStyleBackColor = False
        Me.cmdSplitCheck.Visible = False
        '
        'cmdJoinCheck
        '
        Me.cmdJoinCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdJoinCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdJoinCheck.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdJoinCheck.Location = New System.Drawing.Point(25, 222)
        Me.cmdJoinCheck.Name = "cmdJoinCheck"
        Me.cmdJoinCheck.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmdJoinCheck.Size = New System.Drawing.Size(115, 41)
        Me.cmdJoinCheck.TabIndex = 113
        Me.cmdJoinCheck.Text = "併桌結帳"
        Me.cmdJoinCheck.UseVisualStyleBackColor = False
        Me.cmdJoinCheck.Visible = False
        '
        'lblInvAlert
        '
        Me.lblInvAlert.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblInvAlert.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblInvAlert.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInvAlert.Location = New System.Drawing.Point(Fgtmp_CtrlFlag, 448)
        Me.lblInvAlert.Name = "lblInvAlert"
        Me.lblInvAlert.Size = New System.Drawing.Size(246, 39)
        Me.lblInvAlert.TabIndex = 112
        Me.lblInvAlert.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblInvAlert.Visible = False
        '
        'cmdICDeduct
        '
        Me.cmdICDeduct.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdICDeduct.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdICDeduct.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdICDeduct.Location = New System.Drawing.Point(266, 444)
        Me.cmdICDeduct.Name = "cmdICDeduct"
        Me.cmdICDeduct.Size = New System.Drawing.Size(84, 45)
        Me.cmdICDeduct.TabIndex = 111
        Me.cmdICDeduct.Text = "IC抵扣"
        Me.cmdICDeduct.UseVisualStyleBackColor = False
        Me.cmdICDeduct.Visible = False
        '
        'lblPayAmt8
        '
        Me.lblPayAmt8.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPayAmt8.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayAmt8.ForeColor = System.Drawing.Color.Navy
        Me.lblPayAmt8.Location = New System.Drawing.Point(439, 380)
        Me.lblPayAmt8.Name = "lblPayAmt8"
        Me.lblPayAmt8.Size = New System.Drawing.Size(120, 40)
        Me.lblPayAmt8.TabIndex = 110
        Me.lblPayAmt8.Text = "999,999"
        Me.lblPayAmt8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPayAmt8.Visible = False
        '
        'lblPayAmt7
        '
        Me.lblPayAmt7.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPayAmt7.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayAmt7.ForeColor = System.Drawing.Color.Navy
        Me.lblPayAmt7.Location = New System.Drawing.Point(439, 341)
        Me.lblPayAmt7.Name = "lblPayAmt7"
        Me.lblPayAmt7.Size = New System.Drawing.Size(120, 36)
        Me.lblPayAmt7.TabIndex = 109
        Me.lblPayAmt7.Text = "999,999"
        Me.lblPayAmt7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPayAmt7.Visible = False
        '
        'lblPayAmt6
        '
        Me.lblPayAmt6.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPayAmt6.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayAmt6.ForeColor = System.Drawing.Color.Navy
        Me.lblPayAmt6.Location = New System.Drawing.Point(439, 302)
        Me.lblPayAmt6.Name = "lblPayAmt6"
        Me.lblPayAmt6.Size = New System.Drawing.Size(120, 36)
        Me.lblPayAmt6.TabIndex = 108
        Me.lblPayAmt6.Text = "999,999"
        Me.lblPayAmt6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPayAmt6.Visible = False
        '
        'lblPayAmt5
        '
        Me.lblPayAmt5.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPayAmt5.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayAmt5.ForeColor = System.Drawing.Color.Navy
        Me.lblPayAmt5.Location = New System.Drawing.Point(439, 263)
        Me.lblPayAmt5.Name = "lblPayAmt5"
        Me.lblPayAmt5.Size = New System.Drawing.Size(120, 36)
        Me.lblPayAmt5.TabIndex = 107
        Me.lblPayAmt5.Text = "999,999"
        Me.lblPayAmt5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPayAmt5.Visible = False
        '
        'cmdPayAmt8
        '
        Me.cmdPayAmt8.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPayAmt8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayAmt8.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayAmt8.Location = New System.Drawing.Point(299, 384)
        Me.cmdPayAmt8.Name = "cmdPayAmt8"
        Me.cmdPayAmt8.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayAmt8.TabIndex = 106
        Me.cmdPayAmt8.UseVisualStyleBackColor = False
        Me.cmdPayAmt8.Visible = False
        '
        'cmdPayAmt7
        '
        Me.cmdPayAmt7.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPayAmt7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayAmt7.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayAmt7.Location = New System.Drawing.Point(299, 344)
        Me.cmdPayAmt7.Name = "cmdPayAmt7"
        Me.cmdPayAmt7.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayAmt7.TabIndex = 105
        Me.cmdPayAmt7.UseVisualStyleBackColor = False
        Me.cmdPayAmt7.Visible = False
        '
        'cmdPayAmt6
        '
        Me.cmdPayAmt6.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPayAmt6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayAmt6.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayAmt6.Location = New System.Drawing.Point(299, 304)
        Me.cmdPayAmt6.Name = "cmdPayAmt6"
        Me.cmdPayAmt6.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayAmt6.TabIndex = 104
        Me.cmdPayAmt6.UseVisualStyleBackColor = False
        Me.cmdPayAmt6.Visible = False
        '
        'cmdPayAmt5
        '
        Me.cmdPayAmt5.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPayAmt5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayAmt5.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayAmt5.Location = New System.Drawing.Point(299, 264)
        Me.cmdPayAmt5.Name = "cmdPayAmt5"
        Me.cmdPayAmt5.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayAmt5.TabIndex = 103
        Me.cmdPayAmt5.UseVisualStyleBackColor = False
        Me.cmdPayAmt5.Visible = False
        '
        'cmdPrintCheck
        '
        Me.cmdPrintCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPrintCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrintCheck.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrintCheck.Location = New System.Drawing.Point(149, 290)
        Me.cmdPrintCheck.Name = "cmdPrintCheck"
        Me.cmdPrintCheck.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmdPrintCheck.Size = New System.Drawing.Size(115, 41)
        Me.cmdPrintCheck.TabIndex = 102
        Me.cmdPrintCheck.Text = "印帳單"
        Me.cmdPrintCheck.UseVisualStyleBackColor = False
        '
        'cmdTax
        '
        Me.cmdTax.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdTax.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdTax.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTax.Location = New System.Drawing.Point(25, 149)
        Me.cmdTax.Name = "cmdTax"
        Me.cmdTax.Size = New System.Drawing.Size(115, 36)
        Me.cmdTax.TabIndex = 101
        Me.cmdTax.Text = "溢收"
        Me.cmdTax.UseVisualStyleBackColor = False
        Me.cmdTax.Visible = False
        '
        'lblTax
        '
        Me.lblTax.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTax.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTax.Location = New System.Drawing.Point(145, 156)
        Me.lblTax.Name = "lblTax"
        Me.lblTax.Size = New System.Drawing.Size(116, 32)
        Me.lblTax.TabIndex = 100
        Me.lblTax.Text = "1,100,000"
        Me.lblTax.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTax.Visible = False
        '
        'cmdService
        '
        Me.cmdService.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdService.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdService.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdService.Location = New System.Drawing.Point(FGTMP_PromoFlag, 107)
        Me.cmdService.Name = "cmdService"
        Me.cmdService.Size = New System.Drawing.Size(115, 36)
        Me.cmdService.TabIndex = 99
        Me.cmdService.Text = "服務費"
        Me.cmdService.UseVisualStyleBackColor = False
        Me.cmdService.Visible = False
        '
        'lblService
        '
        Me.lblService.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblService.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblService.Location = New System.Drawing.Point(146, 111)
        Me.lblService.Name = "lblService"
        Me.lblService.Size = New System.Drawing.Size(116, 32)
        Me.lblService.TabIndex = 98
        Me.lblService.Text = "1,100,000"
        Me.lblService.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblService.Visible = False
        '
        'cmdOrderAmt
        '
        Me.cmdOrderAmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOrderAmt.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdOrderAmt.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOrderAmt.Location = New System.Drawing.Point(FGTMP_PromoFlag, FGTMP_Price1Cap)
        Me.cmdOrderAmt.Name = "cmdOrderAmt"
        Me.cmdOrderAmt.Size = New System.Drawing.Size(115, 36)
        Me.cmdOrderAmt.TabIndex = 97
        Me.cmdOrderAmt.Text = "小計金額"
        Me.cmdOrderAmt.UseVisualStyleBackColor = False
        '
        'lblOrderAmt
        '
        Me.lblOrderAmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblOrderAmt.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrderAmt.Location = New System.Drawing.Point(146, FGTMP_RNo)
        Me.lblOrderAmt.Name = "lblOrderAmt"
        Me.lblOrderAmt.Size = New System.Drawing.Size(116, 32)
        Me.lblOrderAmt.TabIndex = 96
        Me.lblOrderAmt.Text = "1,100,000"
        Me.lblOrderAmt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblNextInvNo
        '
        Me.lblNextInvNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblNextInvNo.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNextInvNo.Location = New System.Drawing.Point(109, 415)
        Me.lblNextInvNo.Name = "lblNextInvNo"
        Me.lblNextInvNo.Size = New System.Drawing.Size(151, 30)
        Me.lblNextInvNo.TabIndex = 95
        Me.lblNextInvNo.Text = "AB12345000"
        Me.lblNextInvNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNextInvNo.Visible = False
        '
        'lblInvBNo
        '
        Me.lblInvBNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblInvBNo.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInvBNo.Location = New System.Drawing.Point(109, 375)
        Me.lblInvBNo.Name = "lblInvBNo"
        Me.lblInvBNo.Size = New System.Drawing.Size(151, 30)
        Me.lblInvBNo.TabIndex = 94
        Me.lblInvBNo.Text = "12345678"
        Me.lblInvBNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblInvBNo.Visible = False
        '
        'cmdInvBNo
        '
        Me.cmdInvBNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdInvBNo.FlatAppearance.BorderSize = 0
        Me.cmdInvBNo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdInvBNo.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdInvBNo.Location = New System.Drawing.Point(Fgtmp_CtrlFlag, 375)
        Me.cmdInvBNo.Name = "cmdInvBNo"
        Me.cmdInvBNo.Size = New System.Drawing.Size(90, 30)
        Me.cmdInvBNo.TabIndex = 93
        Me.cmdInvBNo.TabStop = False
        Me.cmdInvBNo.Text = "統編"
        Me.cmdInvBNo.UseVisualStyleBackColor = False
        Me.cmdInvBNo.Visible = False
        '
        'cmdInvSet
        '
        Me.cmdInvSet.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdInvSet.FlatAppearance.BorderSize = 0
        Me.cmdInvSet.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdInvSet.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdInvSet.Location = New System.Drawing.Point(Fgtmp_CtrlFlag, 411)
        Me.cmdInvSet.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdInvSet.Name = "cmdInvSet"
        Me.cmdInvSet.Size = New System.Drawing.Size(90, 34)
        Me.cmdInvSet.TabIndex = 92
        Me.cmdInvSet.TabStop = False
        Me.cmdInvSet.Text = "發票設定"
        Me.cmdInvSet.UseVisualStyleBackColor = False
        Me.cmdInvSet.Visible = False
        '
        'lblPayAmt4
        '
        Me.lblPayAmt4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPayAmt4.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayAmt4.ForeColor = System.Drawing.Color.Navy
        Me.lblPayAmt4.Location = New System.Drawing.Point(439, 224)
        Me.lblPayAmt4.Name = "lblPayAmt4"
        Me.lblPayAmt4.Size = New System.Drawing.Size(120, 36)
        Me.lblPayAmt4.TabIndex = 89
        Me.lblPayAmt4.Text = "999,999"
        Me.lblPayAmt4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdPayAmt4
        '
        Me.cmdPayAmt4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPayAmt4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayAmt4.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayAmt4.Location = New System.Drawing.Point(299, 224)
        Me.cmdPayAmt4.Name = "cmdPayAmt4"
        Me.cmdPayAmt4.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayAmt4.TabIndex = 88
        Me.cmdPayAmt4.UseVisualStyleBackColor = False
        '
        'chkPrintCheck
        '
        Me.chkPrintCheck.AutoSize = True
        Me.chkPrintCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.chkPrintCheck.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chkPrintCheck.ForeColor = System.Drawing.Color.Black
        Me.chkPrintCheck.Location = New System.Drawing.Point(FGTMP_RNo, 290)
        Me.chkPrintCheck.Name = "chkPrintCheck"
        Me.chkPrintCheck.Size = New System.Drawing.Size(75, FGTMP_Price2Cap)
        Me.chkPrintCheck.TabIndex = 87
        Me.chkPrintCheck.Text = "印帳單"
        Me.chkPrintCheck.UseVisualStyleBackColor = False
        '
        'chkPrintInv
        '
        Me.chkPrintInv.AutoSize = True
        Me.chkPrintInv.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.chkPrintInv.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chkPrintInv.ForeColor = System.Drawing.Color.Black
        Me.chkPrintInv.Location = New System.Drawing.Point(FGTMP_RNo, 329)
        Me.chkPrintInv.Name = "chkPrintInv"
        Me.chkPrintInv.Size = New System.Drawing.Size(91, FGTMP_Price2Cap)
        Me.chkPrintInv.TabIndex = 86
        Me.chkPrintInv.TabStop = False
        Me.chkPrintInv.Text = "開立發票"
        Me.chkPrintInv.UseVisualStyleBackColor = False
        Me.chkPrintInv.Visible = False
        '
        'cmdOrder
        '
        Me.cmdOrder.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOrder.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOrder.Location = New System.Drawing.Point(356, 444)
        Me.cmdOrder.Name = "cmdOrder"
        Me.cmdOrder.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmdOrder.Size = New System.Drawing.Size(90, 45)
        Me.cmdOrder.TabIndex = 72
        Me.cmdOrder.Text = "續點"
        Me.cmdOrder.UseVisualStyleBackColor = False
        '
        'cmdPayAmt3
        '
        Me.cmdPayAmt3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPayAmt3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayAmt3.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayAmt3.Location = New System.Drawing.Point(299, 184)
        Me.cmdPayAmt3.Name = "cmdPayAmt3"
        Me.cmdPayAmt3.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayAmt3.TabIndex = 63
        Me.cmdPayAmt3.UseVisualStyleBackColor = False
        '
        'cmdPayAmt2
        '
        Me.cmdPayAmt2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPayAmt2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayAmt2.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayAmt2.Location = New System.Drawing.Point(299, 144)
        Me.cmdPayAmt2.Name = "cmdPayAmt2"
        Me.cmdPayAmt2.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayAmt2.TabIndex = 62
        Me.cmdPayAmt2.UseVisualStyleBackColor = False
        '
        'cmdPayAmt1
        '
        Me.cmdPayAmt1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdPayAmt1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPayAmt1.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayAmt1.Location = New System.Drawing.Point(299, 104)
        Me.cmdPayAmt1.Name = "cmdPayAmt1"
        Me.cmdPayAmt1.Size = New System.Drawing.Size(135, 36)
        Me.cmdPayAmt1.TabIndex = 61
        Me.cmdPayAmt1.UseVisualStyleBackColor = False
        '
        'cmdCashAmt
        '
        Me.cmdCashAmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdCashAmt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCashAmt.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCashAmt.Location = New System.Drawing.Point(299, 64)
        Me.cmdCashAmt.Name = "cmdCashAmt"
        Me.cmdCashAmt.Size = New System.Drawing.Size(135, 36)
        Me.cmdCashAmt.TabIndex = 60
        Me.cmdCashAmt.Text = "現金金額"
        Me.cmdCashAmt.UseVisualStyleBackColor = False
        '
        'cmdCheckAmt
        '
        Me.cmdCheckAmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdCheckAmt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCheckAmt.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCheckAmt.Location = New System.Drawing.Point(299, 16)
        Me.cmdCheckAmt.Name = "cmdCheckAmt"
        Me.cmdCheckAmt.Size = New System.Drawing.Size(135, 36)
        Me.cmdCheckAmt.TabIndex = 59
        Me.cmdCheckAmt.Text = "應收金額"
        Me.cmdCheckAmt.UseVisualStyleBackColor = False
        '
        'cmdDiscount
        '
        Me.cmdDiscount.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdDiscount.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdDiscount.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdDiscount.Location = New System.Drawing.Point(FGTMP_PromoFlag, 65)
        Me.cmdDiscount.Name = "cmdDiscount"
        Me.cmdDiscount.Size = New System.Drawing.Size(115, 36)
        Me.cmdDiscount.TabIndex = 57
        Me.cmdDiscount.Text = "總價折扣"
        Me.cmdDiscount.UseVisualStyleBackColor = False
        '
        'cmdCheck
        '
        Me.cmdCheck.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdCheck.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCheck.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCheck.Location = New System.Drawing.Point(457, 435)
        Me.cmdCheck.Name = "cmdCheck"
        Me.cmdCheck.Size = New System.Drawing.Size(102, 54)
        Me.cmdCheck.TabIndex = 53
        Me.cmdCheck.Text = "收款"
        Me.cmdCheck.UseVisualStyleBackColor = False
        '
        'lblPayAmt3
        '
        Me.lblPayAmt3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPayAmt3.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayAmt3.ForeColor = System.Drawing.Color.Navy
        Me.lblPayAmt3.Location = New System.Drawing.Point(439, 185)
        Me.lblPayAmt3.Name = "lblPayAmt3"
        Me.lblPayAmt3.Size = New System.Drawing.Size(120, 36)
        Me.lblPayAmt3.TabIndex = 43
        Me.lblPayAmt3.Text = "999,999"
        Me.lblPayAmt3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPayAmt2
        '
        Me.lblPayAmt2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPayAmt2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblPayAmt2.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayAmt2.ForeColor = System.Drawing.Color.Navy
        Me.lblPayAmt2.Location = New System.Drawing.Point(439, 146)
        Me.lblPayAmt2.Name = "lblPayAmt2"
        Me.lblPayAmt2.Size = New System.Drawing.Size(120, 36)
        Me.lblPayAmt2.TabIndex = 41
        Me.lblPayAmt2.Text = "0"
        Me.lblPayAmt2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPayAmt1
        '
        Me.lblPayAmt1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblPayAmt1.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPayAmt1.ForeColor = System.Drawing.Color.Navy
        Me.lblPayAmt1.Location = New System.Drawing.Point(439, 107)
        Me.lblPayAmt1.Name = "lblPayAmt1"
        Me.lblPayAmt1.Size = New System.Drawing.Size(120, 36)
        Me.lblPayAmt1.TabIndex = 39
        Me.lblPayAmt1.Text = "999,999"
        Me.lblPayAmt1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCashAmt
        '
        Me.lblCashAmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblCashAmt.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCashAmt.ForeColor = System.Drawing.Color.Navy
        Me.lblCashAmt.Location = New System.Drawing.Point(439, 64)
        Me.lblCashAmt.Name = "lblCashAmt"
        Me.lblCashAmt.Size = New System.Drawing.Size(120, 36)
        Me.lblCashAmt.TabIndex = 37
        Me.lblCashAmt.Text = "999,999"
        Me.lblCashAmt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCheckAmt
        '
        Me.lblCheckAmt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblCheckAmt.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCheckAmt.ForeColor = System.Drawing.Color.Blue
        Me.lblCheckAmt.Location = New System.Drawing.Point(439, FGTMP_Price1Cap)
        Me.lblCheckAmt.Name = "lblCheckAmt"
        Me.lblCheckAmt.Size = New System.Drawing.Size(120, 32)
        Me.lblCheckAmt.TabIndex = 34
        Me.lblCheckAmt.Text = "999,999"
        Me.lblCheckAmt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDiscount
        '
        Me.lblDiscount.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblDiscount.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDiscount.ForeColor = System.Drawing.Color.Red
        Me.lblDiscount.Location = New System.Drawing.Point(145, 69)
        Me.lblDiscount.Name = "lblDiscount"
        Me.lblDiscount.Size = New System.Drawing.Size(116, 32)
        Me.lblDiscount.TabIndex = 30
        Me.lblDiscount.Text = "999,999"
        Me.lblDiscount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlPayItem
        '
        Me.pnlPayItem.BackColor = System.Drawing.Color.Green
        Me.pnlPayItem.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPayItem.Controls.Add(Me.cmdPayItem)
        Me.pnlPayItem.Location = New System.Drawing.Point(3, 498)
        Me.pnlPayItem.Name = "pnlPayItem"
        Me.pnlPayItem.Size = New System.Drawing.Size(576, 176)
        Me.pnlPayItem.TabIndex = 115
        Me.pnlPayItem.Visible = False
        '
        'cmdPayItem
        '
        Me.cmdPayItem.BackColor = System.Drawing.Color.Yellow
        Me.cmdPayItem.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPayItem.Location = New System.Drawing.Point(3, 3)
        Me.cmdPayItem.Name = "cmdPayItem"
        Me.cmdPayItem.Size = New System.Drawing.Size(107, 48)
        Me.cmdPayItem.TabIndex = 79
        Me.cmdPayItem.Text = "百貨2000提貨券"
        Me.cmdPayItem.UseVisualStyleBackColor = False
        Me.cmdPayItem.Visible = False
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.pnlTop.Controls.Add(Me.cmdSplitOrder)
        Me.pnlTop.Controls.Add(Me.lblProgID)
        Me.pnlTop.Controls.Add(Me.cmdPOFinish)
        Me.pnlTop.Controls.Add(Me.cmdPOQuery)
        Me.pnlTop.Controls.Add(Me.cmdCashDrawer)
        Me.pnlTop.Controls.Add(Me.lblTitle)
        Me.pnlTop.Location = New System.Drawing.Point(3, 0)
        Me.pnlTop.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(430, 40)
        Me.pnlTop.TabIndex = FGTMP_ItemNote
        '
        'cmdSplitOrder
        '
        Me.cmdSplitOrder.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdSplitOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSplitOrder.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdSplitOrder.Location = New System.Drawing.Point(81, 3)
        Me.cmdSplitOrder.Name = "cmdSplitOrder"
        Me.cmdSplitOrder.Size = New System.Drawing.Size(60, 35)
        Me.cmdSplitOrder.TabIndex = 92
        Me.cmdSplitOrder.TabStop = False
        Me.cmdSplitOrder.Text = "拆單"
        Me.cmdSplitOrder.UseVisualStyleBackColor = False
        Me.cmdSplitOrder.Visible = False
        '
        'lblProgID
        '
        Me.lblProgID.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblProgID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblProgID.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblProgID.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgID.Location = New System.Drawing.Point(0, 3)
        Me.lblProgID.Name = "lblProgID"
        Me.lblProgID.Size = New System.Drawing.Size(82, 35)
        Me.lblProgID.TabIndex = 1
        Me.lblProgID.Text = "主選單"
        Me.lblProgID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdPOFinish
        '
        Me.cmdPOFinish.BackColor = System.Drawing.Color.Lime
        Me.cmdPOFinish.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPOFinish.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPOFinish.Location = New System.Drawing.Point(91, 2)
        Me.cmdPOFinish.Name = "cmdPOFinish"
        Me.cmdPOFinish.Size = New System.Drawing.Size(50, 35)
        Me.cmdPOFinish.TabIndex = 101
        Me.cmdPOFinish.TabStop = False
        Me.cmdPOFinish.Text = "訂單完成"
        Me.cmdPOFinish.UseVisualStyleBackColor = False
        Me.cmdPOFinish.Visible = False
        '
        'cmdPOQuery
        '
        Me.cmdPOQuery.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPOQuery.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPOQuery.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPOQuery.Location = New System.Drawing.Point(298, 3)
        Me.cmdPOQuery.Name = "cmdPOQuery"
        Me.cmdPOQuery.Size = New System.Drawing.Size(60, 35)
        Me.cmdPOQuery.TabIndex = 100
        Me.cmdPOQuery.TabStop = False
        Me.cmdPOQuery.Text = "訂單"
        Me.cmdPOQuery.UseVisualStyleBackColor = False
        Me.cmdPOQuery.Visible = False
        '
        'cmdCashDrawer
        '
        Me.cmdCashDrawer.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdCashDrawer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCashDrawer.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCashDrawer.Location = New System.Drawing.Point(361, 3)
        Me.cmdCashDrawer.Name = "cmdCashDrawer"
        Me.cmdCashDrawer.Size = New System.Drawing.Size(60, 35)
        Me.cmdCashDrawer.TabIndex = 82
        Me.cmdCashDrawer.TabStop = False
        Me.cmdCashDrawer.Text = "錢箱"
        Me.cmdCashDrawer.UseVisualStyleBackColor = False
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTitle.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(145, 3)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(150, 35)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "AP03收銀作業"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlOrder
        '
        Me.pnlOrder.BackColor = System.Drawing.Color.Blue
        Me.pnlOrder.Controls.Add(Me.ChkNoPromo)
        Me.pnlOrder.Controls.Add(Me.cmdTotalDO)
        Me.pnlOrder.Controls.Add(Me.cmdKPDelay)
        Me.pnlOrder.Controls.Add(Me.cmdPrintLabel)
        Me.pnlOrder.Controls.Add(Me.cmdFuncB)
        Me.pnlOrder.Controls.Add(Me.cmdFuncA)
        Me.pnlOrder.Controls.Add(Me.cmdQuery)
        Me.pnlOrder.Controls.Add(Me.cmdItemDown)
        Me.pnlOrder.Controls.Add(Me.cmdItemUp)
        Me.pnlOrder.Controls.Add(Me.cmdItemDO)
        Me.pnlOrder.Controls.Add(Me.cmdMultiDiscount)
        Me.pnlOrder.Controls.Add(Me.cmdCustTotal)
        Me.pnlOrder.Controls.Add(Me.cmdItemDiscount)
        Me.pnlOrder.Controls.Add(Me.chkNoPrintKB)
        Me.pnlOrder.Controls.Add(Me.chkPrintOrder)
        Me.pnlOrder.Controls.Add(Me.chkPrintLabel)
        Me.pnlOrder.Controls.Add(Me.lblVipNo)
        Me.pnlOrder.Controls.Add(Me.lblSubTotal)
        Me.pnlOrder.Controls.Add(Me.Label7)
        Me.pnlOrder.Controls.Add(Me.cmdVipNo)
        Me.pnlOrder.Controls.Add(Me.cmdTbl)
        Me.pnlOrder.Controls.Add(Me.fgTmp)
        Me.pnlOrder.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.pnlOrder.Location = New System.Drawing.Point(0, 42)
        Me.pnlOrder.Margin = New System.Windows.Forms.Padding(1)
        Me.pnlOrder.Name = "pnlOrder"
        Me.pnlOrder.Size = New System.Drawing.Size(436, 636)
        Me.pnlOrder.TabIndex = 6
        '
        'ChkNoPromo
        '
        Me.ChkNoPromo.AutoSize = True
        Me.ChkNoPromo.BackColor = System.Drawing.Color.Aqua
        Me.ChkNoPromo.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.ChkNoPromo.ForeColor = System.Drawing.Color.Black
        Me.ChkNoPromo.Location = New System.Drawing.Point(3, 575)
        Me.ChkNoPromo.Name = "ChkNoPromo"
        Me.ChkNoPromo.Size = New System.Drawing.Size(91, FGTMP_Price2)
        Me.ChkNoPromo.TabIndex = 107
        Me.ChkNoPromo.Text = "不計算促銷"
        Me.ChkNoPromo.UseVisualStyleBackColor = False
        '
        'cmdTotalDO
        '
        Me.cmdTotalDO.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdTotalDO.FlatAppearance.BorderSize = 0
        Me.cmdTotalDO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTotalDO.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTotalDO.Location = New System.Drawing.Point(189, 594)
        Me.cmdTotalDO.Name = "cmdTotalDO"
        Me.cmdTotalDO.Size = New System.Drawing.Size(60, 35)
        Me.cmdTotalDO.TabIndex = 106
        Me.cmdTotalDO.TabStop = False
        Me.cmdTotalDO.Text = "總額折價"
        Me.cmdTotalDO.UseVisualStyleBackColor = False
        Me.cmdTotalDO.Visible = False
        '
        'cmdKPDelay
        '
        Me.cmdKPDelay.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdKPDelay.FlatAppearance.BorderSize = 0
        Me.cmdKPDelay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdKPDelay.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdKPDelay.Location = New System.Drawing.Point(372, 548)
        Me.cmdKPDelay.Name = "cmdKPDelay"
        Me.cmdKPDelay.Size = New System.Drawing.Size(56, 35)
        Me.cmdKPDelay.TabIndex = 105
        Me.cmdKPDelay.TabStop = False
        Me.cmdKPDelay.Text = "延單"
        Me.cmdKPDelay.UseVisualStyleBackColor = False
        Me.cmdKPDelay.Visible = False
        '
        'cmdPrintLabel
        '
        Me.cmdPrintLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdPrintLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrintLabel.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdPrintLabel.Location = New System.Drawing.Point(226, 548)
        Me.cmdPrintLabel.Name = "cmdPrintLabel"
        Me.cmdPrintLabel.Size = New System.Drawing.Size(60, 35)
        Me.cmdPrintLabel.TabIndex = 104
        Me.cmdPrintLabel.TabStop = False
        Me.cmdPrintLabel.Text = "印標籤"
        Me.cmdPrintLabel.UseVisualStyleBackColor = False
        Me.cmdPrintLabel.Visible = False
        '
        'cmdFuncB
        '
        Me.cmdFuncB.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFuncB.FlatAppearance.BorderSize = 0
        Me.cmdFuncB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdFuncB.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdFuncB.Location = New System.Drawing.Point(350, 548)
        Me.cmdFuncB.Name = "cmdFuncB"
        Me.cmdFuncB.Size = New System.Drawing.Size(60, 35)
        Me.cmdFuncB.TabIndex = 103
        Me.cmdFuncB.TabStop = False
        Me.cmdFuncB.Text = "FuncB"
        Me.cmdFuncB.UseVisualStyleBackColor = False
        Me.cmdFuncB.Visible = False
        '
        'cmdFuncA
        '
        Me.cmdFuncA.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdFuncA.FlatAppearance.BorderSize = 0
        Me.cmdFuncA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdFuncA.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdFuncA.Location = New System.Drawing.Point(288, 548)
        Me.cmdFuncA.Name = "cmdFuncA"
        Me.cmdFuncA.Size = New System.Drawing.Size(60, 35)
        Me.cmdFuncA.TabIndex = 102
        Me.cmdFuncA.TabStop = False
        Me.cmdFuncA.Text = "FuncA"
        Me.cmdFuncA.UseVisualStyleBackColor = False
        Me.cmdFuncA.Visible = False
        '
        'cmdQuery
        '
        Me.cmdQuery.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.cmdQuery.FlatAppearance.BorderSize = 0
        Me.cmdQuery.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdQuery.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdQuery.Location = New System.Drawing.Point(3, 3)
        Me.cmdQuery.Name = "cmdQuery"
        Me.cmdQuery.Size = New System.Drawing.Size(76, 38)
        Me.cmdQuery.TabIndex = 74
        Me.cmdQuery.TabStop = False
        Me.cmdQuery.Text = "查詢"
        Me.cmdQuery.UseVisualStyleBackColor = False
        '
        'cmdItemDown
        '
        Me.cmdItemDown.BackColor = System.Drawing.Color.White
        Me.cmdItemDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdItemDown.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdItemDown.Location = New System.Drawing.Point(288, 506)
        Me.cmdItemDown.Name = "cmdItemDown"
        Me.cmdItemDown.Size = New System.Drawing.Size(51, 35)
        Me.cmdItemDown.TabIndex = 101
        Me.cmdItemDown.Text = "v 下"
        Me.cmdItemDown.UseVisualStyleBackColor = False
        Me.cmdItemDown.Visible = False
        '
        'cmdItemUp
        '
        Me.cmdItemUp.BackColor = System.Drawing.Color.White
        Me.cmdItemUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdItemUp.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdItemUp.Location = New System.Drawing.Point(345, 506)
        Me.cmdItemUp.Name = "cmdItemUp"
        Me.cmdItemUp.Size = New System.Drawing.Size(51, 35)
        Me.cmdItemUp.TabIndex = 100
        Me.cmdItemUp.Text = "^ 上"
        Me.cmdItemUp.UseVisualStyleBackColor = False
        Me.cmdItemUp.Visible = False
        '
        'cmdItemDO
        '
        Me.cmdItemDO.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdItemDO.FlatAppearance.BorderSize = 0
        Me.cmdItemDO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdItemDO.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdItemDO.Location = New System.Drawing.Point(127, 594)
        Me.cmdItemDO.Name = "cmdItemDO"
        Me.cmdItemDO.Size = New System.Drawing.Size(60, 35)
        Me.cmdItemDO.TabIndex = 93
        Me.cmdItemDO.TabStop = False
        Me.cmdItemDO.Text = "折價"
        Me.cmdItemDO.UseVisualStyleBackColor = False
        Me.cmdItemDO.Visible = False
        '
        'cmdMultiDiscount
        '
        Me.cmdMultiDiscount.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdMultiDiscount.FlatAppearance.BorderSize = 0
        Me.cmdMultiDiscount.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdMultiDiscount.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdMultiDiscount.Location = New System.Drawing.Point(3, 594)
        Me.cmdMultiDiscount.Name = "cmdMultiDiscount"
        Me.cmdMultiDiscount.Size = New System.Drawing.Size(60, 35)
        Me.cmdMultiDiscount.TabIndex = 99
        Me.cmdMultiDiscount.TabStop = False
        Me.cmdMultiDiscount.Text = "多項折扣"
        Me.cmdMultiDiscount.UseVisualStyleBackColor = False
        Me.cmdMultiDiscount.Visible = False
        '
        'cmdCustTotal
        '
        Me.cmdCustTotal.BackColor = System.Drawing.Color.White
        Me.cmdCustTotal.FlatAppearance.BorderSize = 0
        Me.cmdCustTotal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCustTotal.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdCustTotal.Location = New System.Drawing.Point(84, 3)
        Me.cmdCustTotal.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdCustTotal.Name = "cmdCustTotal"
        Me.cmdCustTotal.Size = New System.Drawing.Size(58, 38)
        Me.cmdCustTotal.TabIndex = 98
        Me.cmdCustTotal.TabStop = False
        Me.cmdCustTotal.Text = "客數"
        Me.cmdCustTotal.UseVisualStyleBackColor = False
        '
        'cmdItemDiscount
        '
        Me.cmdItemDiscount.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmdItemDiscount.FlatAppearance.BorderSize = 0
        Me.cmdItemDiscount.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdItemDiscount.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdItemDiscount.Location = New System.Drawing.Point(65, 594)
        Me.cmdItemDiscount.Name = "cmdItemDiscount"
        Me.cmdItemDiscount.Size = New System.Drawing.Size(60, 35)
        Me.cmdItemDiscount.TabIndex = 89
        Me.cmdItemDiscount.TabStop = False
        Me.cmdItemDiscount.Text = "折扣"
        Me.cmdItemDiscount.UseVisualStyleBackColor = False
        Me.cmdItemDiscount.Visible = False
        '
        'chkNoPrintKB
        '
        Me.chkNoPrintKB.AutoSize = True
        Me.chkNoPrintKB.BackColor = System.Drawing.Color.Aqua
        Me.chkNoPrintKB.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chkNoPrintKB.ForeColor = System.Drawing.Color.Black
        Me.chkNoPrintKB.Location = New System.Drawing.Point(3, 552)
        Me.chkNoPrintKB.Name = "chkNoPrintKB"
        Me.chkNoPrintKB.Size = New System.Drawing.Size(65, FGTMP_Price2)
        Me.chkNoPrintKB.TabIndex = 97
        Me.chkNoPrintKB.Text = "不送廚"
        Me.chkNoPrintKB.UseVisualStyleBackColor = False
        '
        'chkPrintOrder
        '
        Me.chkPrintOrder.AutoSize = True
        Me.chkPrintOrder.BackColor = System.Drawing.Color.Aqua
        Me.chkPrintOrder.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chkPrintOrder.ForeColor = System.Drawing.Color.Black
        Me.chkPrintOrder.Location = New System.Drawing.Point(77, 552)
        Me.chkPrintOrder.Name = "chkPrintOrder"
        Me.chkPrintOrder.Size = New System.Drawing.Size(65, FGTMP_Price2)
        Me.chkPrintOrder.TabIndex = 96
        Me.chkPrintOrder.Text = "印點單"
        Me.chkPrintOrder.UseVisualStyleBackColor = False
        '
        'chkPrintLabel
        '
        Me.chkPrintLabel.AutoSize = True
        Me.chkPrintLabel.BackColor = System.Drawing.Color.Aqua
        Me.chkPrintLabel.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.chkPrintLabel.ForeColor = System.Drawing.Color.Black
        Me.chkPrintLabel.Location = New System.Drawing.Point(154, 552)
        Me.chkPrintLabel.Name = "chkPrintLabel"
        Me.chkPrintLabel.Size = New System.Drawing.Size(65, FGTMP_Price2)
        Me.chkPrintLabel.TabIndex = 95
        Me.chkPrintLabel.Text = "印標籤"
        Me.chkPrintLabel.UseVisualStyleBackColor = False
        '
        'lblVipNo
        '
        Me.lblVipNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblVipNo.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVipNo.Location = New System.Drawing.Point(310, 9)
        Me.lblVipNo.Name = "lblVipNo"
        Me.lblVipNo.Size = New System.Drawing.Size(116, 29)
        Me.lblVipNo.TabIndex = 92
        Me.lblVipNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSubTotal
        '
        Me.lblSubTotal.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblSubTotal.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubTotal.Location = New System.Drawing.Point(314, 595)
        Me.lblSubTotal.Name = "lblSubTotal"
        Me.lblSubTotal.Size = New System.Drawing.Size(110, 32)
        Me.lblSubTotal.TabIndex = 90
        Me.lblSubTotal.Text = "1,100,000"
        Me.lblSubTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label7.Font = New System.Drawing.Font("Times New Roman", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(278, 595)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(38, 32)
        Me.Label7.TabIndex = 89
        Me.Label7.Text = "計:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdVipNo
        '
        Me.cmdVipNo.BackColor = System.Drawing.Color.White
        Me.cmdVipNo.FlatAppearance.BorderSize = 0
        Me.cmdVipNo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdVipNo.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdVipNo.Location = New System.Drawing.Point(239, 3)
        Me.cmdVipNo.Name = "cmdVipNo"
        Me.cmdVipNo.Size = New System.Drawing.Size(65, 38)
        Me.cmdVipNo.TabIndex = 85
        Me.cmdVipNo.TabStop = False
        Me.cmdVipNo.Text = "會員"
        Me.cmdVipNo.UseVisualStyleBackColor = False
        '
        'cmdTbl
        '
        Me.cmdTbl.BackColor = System.Drawing.Color.White
        Me.cmdTbl.FlatAppearance.BorderSize = 0
        Me.cmdTbl.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdTbl.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdTbl.Location = New System.Drawing.Point(146, 3)
        Me.cmdTbl.Name = "cmdTbl"
        Me.cmdTbl.Size = New System.Drawing.Size(87, 38)
        Me.cmdTbl.TabIndex = 73
        Me.cmdTbl.TabStop = False
        Me.cmdTbl.Text = "桌號"
        Me.cmdTbl.UseVisualStyleBackColor = False
        '
        'fgTmp
        '
        Me.fgTmp.BackColor = System.Drawing.Color.White
        Me.fgTmp.BackColorAlternate = System.Drawing.Color.White
        Me.fgTmp.BackColorBkg = System.Drawing.Color.Blue
        Me.fgTmp.BackColorFixed = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.fgTmp.BackColorSel = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.fgTmp.ColumnInfo = "10,0,0,0,0,130,Columns:"
        Me.fgTmp.ExplorerBar = C1.Win.C1FlexGrid.Classic.ExplorerBarSettings.SortShow
        Me.fgTmp.ExtendLastCol = True
        Me.fgTmp.FixedCols = 0
        Me.fgTmp.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.fgTmp.ForeColorSel = System.Drawing.Color.Blue
        Me.fgTmp.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgTmp.Location = New System.Drawing.Point(3, 43)
        Me.fgTmp.Name = "fgTmp"
        Me.fgTmp.NodeClosedPicture = Nothing
        Me.fgTmp.NodeOpenPicture = Nothing
        Me.fgTmp.OutlineCol = -1
        Me.fgTmp.RowHeightMin = 30
        Me.fgTmp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.fgTmp.SelectionMode = C1.Win.C1FlexGrid.Classic.SelModeSettings.ByRow
        Me.fgTmp.Size = New System.Drawing.Size(430, 498)
        Me.fgTmp.StyleInfo = resources.GetString("fgTmp.StyleInfo")
        Me.fgTmp.TabIndex = 0
        Me.fgTmp.TreeColor = System.Drawing.Color.DarkGray
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        Me.C1SizerLight1.SetAutoResize(Me, False)
        '
        'Timer1
        '
        '
        'fmAP03
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1017, 724)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "fmAP03"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "fmMain"
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnlRight.ResumeLayout(False)
        Me.pnlMenu.ResumeLayout(False)
        Me.pnlItemAdjust.ResumeLayout(False)
        Me.pnlFunc.ResumeLayout(False)
        Me.pnlMenuType.ResumeLayout(False)
        Me.pnlMenuNote.ResumeLayout(False)
        Me.pnlMenuItem.ResumeLayout(False)
        Me.pnlCheck.ResumeLayout(False)
        Me.pnlCheck.PerformLayout()
        Me.pnlPayItem.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.pnlOrder.ResumeLayout(False)
        Me.pnlOrder.PerformLayout()
        CType(Me.fgTmp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
