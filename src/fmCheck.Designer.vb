<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fmCheck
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
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pnl01 = New System.Windows.Forms.Panel()
        Me.txtCheckAmt = New System.Windows.Forms.TextBox()
        Me.cmdCheckAmt = New System.Windows.Forms.Button()
        Me.txtPayType = New System.Windows.Forms.TextBox()
        Me.cmdPayType = New System.Windows.Forms.Button()
        Me.txtDiscountAmt = New System.Windows.Forms.TextBox()
        Me.cmdDiscount = New System.Windows.Forms.Button()
        Me.txtBno = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.txtInvCarrierCode = New System.Windows.Forms.TextBox()
        Me.cmdSetInvE = New System.Windows.Forms.Button()
        Me.cmdBno = New System.Windows.Forms.Button()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.pnl01.SuspendLayout()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.lblMsg)
        Me.pnlBottom.Controls.Add(Me.cmdExit)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 429)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(373, 41)
        Me.pnlBottom.TabIndex = 1
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(3, 2)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(280, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(287, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(80, 35)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "離開"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'pnlMain
        '
        Me.pnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlMain.Controls.Add(Me.pnl01)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(373, 470)
        Me.pnlMain.TabIndex = 3
        '
        'pnl01
        '
        Me.pnl01.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.pnl01.Controls.Add(Me.txtCheckAmt)
        Me.pnl01.Controls.Add(Me.cmdCheckAmt)
        Me.pnl01.Controls.Add(Me.txtPayType)
        Me.pnl01.Controls.Add(Me.cmdPayType)
        Me.pnl01.Controls.Add(Me.txtDiscountAmt)
        Me.pnl01.Controls.Add(Me.cmdDiscount)
        Me.pnl01.Controls.Add(Me.txtBno)
        Me.pnl01.Controls.Add(Me.cmdOK)
        Me.pnl01.Controls.Add(Me.txtInvCarrierCode)
        Me.pnl01.Controls.Add(Me.cmdSetInvE)
        Me.pnl01.Controls.Add(Me.cmdBno)
        Me.pnl01.Location = New System.Drawing.Point(1, 0)
        Me.pnl01.Name = "pnl01"
        Me.pnl01.Size = New System.Drawing.Size(372, 430)
        Me.pnl01.TabIndex = 0
        '
        'txtCheckAmt
        '
        Me.txtCheckAmt.BackColor = System.Drawing.SystemColors.Info
        Me.txtCheckAmt.Font = New System.Drawing.Font("新細明體", 14.25!)
        Me.txtCheckAmt.Location = New System.Drawing.Point(136, 310)
        Me.txtCheckAmt.Name = "txtCheckAmt"
        Me.txtCheckAmt.Size = New System.Drawing.Size(151, 30)
        Me.txtCheckAmt.TabIndex = 19
        '
        'cmdCheckAmt
        '
        Me.cmdCheckAmt.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdCheckAmt.Location = New System.Drawing.Point(11, 299)
        Me.cmdCheckAmt.Name = "cmdCheckAmt"
        Me.cmdCheckAmt.Size = New System.Drawing.Size(119, 41)
        Me.cmdCheckAmt.TabIndex = 18
        Me.cmdCheckAmt.Text = "結帳金額"
        Me.cmdCheckAmt.UseVisualStyleBackColor = False
        '
        'txtPayType
        '
        Me.txtPayType.BackColor = System.Drawing.SystemColors.Info
        Me.txtPayType.Font = New System.Drawing.Font("新細明體", 14.25!)
        Me.txtPayType.Location = New System.Drawing.Point(136, 235)
        Me.txtPayType.Name = "txtPayType"
        Me.txtPayType.Size = New System.Drawing.Size(151, 30)
        Me.txtPayType.TabIndex = 17
        '
        'cmdPayType
        '
        Me.cmdPayType.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdPayType.Location = New System.Drawing.Point(11, 224)
        Me.cmdPayType.Name = "cmdPayType"
        Me.cmdPayType.Size = New System.Drawing.Size(119, 41)
        Me.cmdPayType.TabIndex = 16
        Me.cmdPayType.Text = "付款方式"
        Me.cmdPayType.UseVisualStyleBackColor = False
        '
        'txtDiscountAmt
        '
        Me.txtDiscountAmt.BackColor = System.Drawing.SystemColors.Info
        Me.txtDiscountAmt.Font = New System.Drawing.Font("新細明體", 14.25!)
        Me.txtDiscountAmt.Location = New System.Drawing.Point(136, 169)
        Me.txtDiscountAmt.Name = "txtDiscountAmt"
        Me.txtDiscountAmt.Size = New System.Drawing.Size(151, 30)
        Me.txtDiscountAmt.TabIndex = 15
        '
        'cmdDiscount
        '
        Me.cmdDiscount.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdDiscount.Location = New System.Drawing.Point(11, 158)
        Me.cmdDiscount.Name = "cmdDiscount"
        Me.cmdDiscount.Size = New System.Drawing.Size(119, 41)
        Me.cmdDiscount.TabIndex = 14
        Me.cmdDiscount.Text = "折扣金額"
        Me.cmdDiscount.UseVisualStyleBackColor = False
        '
        'txtBno
        '
        Me.txtBno.BackColor = System.Drawing.SystemColors.Info
        Me.txtBno.Font = New System.Drawing.Font("新細明體", 14.25!)
        Me.txtBno.Location = New System.Drawing.Point(136, 35)
        Me.txtBno.Name = "txtBno"
        Me.txtBno.Size = New System.Drawing.Size(151, 30)
        Me.txtBno.TabIndex = 13
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.GhostWhite
        Me.cmdOK.Font = New System.Drawing.Font("新細明體", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(248, 352)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(104, 54)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "確認"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'txtInvCarrierCode
        '
        Me.txtInvCarrierCode.BackColor = System.Drawing.SystemColors.Info
        Me.txtInvCarrierCode.Font = New System.Drawing.Font("新細明體", 14.25!)
        Me.txtInvCarrierCode.Location = New System.Drawing.Point(136, 99)
        Me.txtInvCarrierCode.Name = "txtInvCarrierCode"
        Me.txtInvCarrierCode.Size = New System.Drawing.Size(151, 30)
        Me.txtInvCarrierCode.TabIndex = 11
        '
        'cmdSetInvE
        '
        Me.cmdSetInvE.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdSetInvE.Location = New System.Drawing.Point(11, 88)
        Me.cmdSetInvE.Name = "cmdSetInvE"
        Me.cmdSetInvE.Size = New System.Drawing.Size(119, 41)
        Me.cmdSetInvE.TabIndex = 10
        Me.cmdSetInvE.Text = "載具號碼"
        Me.cmdSetInvE.UseVisualStyleBackColor = False
        '
        'cmdBno
        '
        Me.cmdBno.BackColor = System.Drawing.Color.WhiteSmoke
        Me.cmdBno.Font = New System.Drawing.Font("新細明體", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdBno.Location = New System.Drawing.Point(11, 25)
        Me.cmdBno.Name = "cmdBno"
        Me.cmdBno.Size = New System.Drawing.Size(119, 40)
        Me.cmdBno.TabIndex = 0
        Me.cmdBno.Text = "統一編號"
        Me.cmdBno.UseVisualStyleBackColor = False
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.Enabled = False
        Me.C1SizerLight1.ResizeFonts = False
        Me.C1SizerLight1.SetAutoResize(Me, False)
        '
        'fmCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(373, 470)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlMain)
        Me.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MinimizeBox = False
        Me.Name = "fmCheck"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.pnl01.ResumeLayout(False)
        Me.pnl01.PerformLayout()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents pnl01 As System.Windows.Forms.Panel
    Friend WithEvents cmdBno As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtInvCarrierCode As System.Windows.Forms.TextBox
    Friend WithEvents cmdSetInvE As System.Windows.Forms.Button
    Friend WithEvents txtCheckAmt As System.Windows.Forms.TextBox
    Friend WithEvents cmdCheckAmt As System.Windows.Forms.Button
    Friend WithEvents txtPayType As System.Windows.Forms.TextBox
    Friend WithEvents cmdPayType As System.Windows.Forms.Button
    Friend WithEvents txtDiscountAmt As System.Windows.Forms.TextBox
    Friend WithEvents cmdDiscount As System.Windows.Forms.Button
    Friend WithEvents txtBno As System.Windows.Forms.TextBox
End Class
