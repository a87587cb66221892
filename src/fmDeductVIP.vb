' Lets an operator deduct an amount from a VIP card's stored balance at checkout, print IC card
' receipts, and show a void/query tab. DoVIPDownPay first reads the card's three balance buckets
' (A, B, DO) through bmFitsCRM. It then calls ShowDeduct2, which sets up the deduction tab, shows
' the form modally and, once the form is hidden, adds up the three deduct boxes. The cmdDeductAmt*
' buttons fill those boxes through a numeric keypad. cmdDeduct posts the deduction through
' bmFitsCRM.VIPDeductAmt, and mbOK is the flag that carries success from cmdDeduct back to
' ShowDeduct2. The Print* functions lay out receipts on frmVSPBlank's vsp and send them to the
' printer named in a saved setting.
Imports System.Math
Public Class fmDeductVIP

    ''' <summary>
    ''' DoVIPDownPay closes this connection on every exit path. PrintICTxn uses it to look up the
    ''' customer name when chkPrintName is checked.
    ''' </summary>
    Dim moCntCust As FitsConnection

    ''' <summary>
    ''' ShowDeduct2 clears this flag before showing the form, and only cmdDeduct_Click sets it,
    ''' after VIPDeductAmt succeeds. ShowDeduct2 reads it after ShowDialog returns to decide its
    ''' result.
    ''' </summary>
    Dim mbOK As Boolean
    Dim msVipHost As String
    Dim CardNo As String
    ''' <summary>
    ''' ShowQuery2 resets this and CardNo before showing the form.
    ''' </summary>
    Dim LogRNo As Long

    Const TXNTYPE_DEDUCTAMT = "抵扣"
    Const TXNTYPE_ADDAMT = "加值"
    Const TXNTYPE_DEDUCTAMT_VOID = "抵扣沖正"
    Const TXNTYPE_ADDAMT_VOID = "加值沖正"

    Const TXNTYPE_VOID = "衝正"

    ''' <summary>
    ''' These are indexes into TabPage.TabPages and match the tab that ShowDeduct2 and ShowQuery2
    ''' each leave visible.
    ''' </summary>
    Const PAGE_Deduct = 0
    Const PAGE_VoidTxn = 1
    Const PAGE_Setting = 2

    ''' <summary>
    ''' These are fgList column indexes in the same order as the header string set in initForm.
    ''' Column 0 (RNo) is hidden.
    ''' </summary>
    Const FGLIST_RNo = 0
    Const FGLIST_Opdate = 1
    Const FGLIST_CheckNo As Integer = 2
    Const FGLIST_Paytype As Integer = 3
    Const FGLIST_Amt As Integer = 4
    Const FGLIST_Remark As Integer = 5
    Const FGLIST_Userid As Integer = 6
    Const FGLIST_Upduserid As Integer = 7
    Const FGLIST_FileDate As Integer = 8
    Const FGLIST_Upddate As Integer = 9

    Private Sub initForm()
        ' Each method here uses the same pattern: L1 logs through ErrorProc, and Resume Next
        ' continues at the statement after the failing one, so the method still reaches L0 and its
        ' normal exit.
        On Error GoTo L1

        Me.Cursor = Cursors.WaitCursor : bmBase.DoEvents()

        Dim oToolTip As New ToolTip
        oToolTip.SetToolTip(Me.lblProgID, App.UpdateDate)

        ' A one-second tick refreshes the clock shown in lblMode.
        Me.Timer1.Interval = 1000
        Me.Timer1.Enabled = True

        bmBase.initCaption(Me, False)

        Me.Cursor = Cursors.Default : bmBase.DoEvents()

        ' 設定Header 
        GridFunc.FGSetHeader(Me.fgList, "<RNo|<交易日|<帳單號|^類別|>金額|<備註|<人員|<修改人員|<作業時間|<修改時間")
        ' Keeps the record number column out of view. Its index must stay equal to FGLIST_RNo.
        Me.fgList.ColHidden(0) = True

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call bmBase.ErrorProc("initForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True only when the balance query succeeds and ShowDeduct2 reports a posted
    ''' deduction. pdDeductAmt is written only on that path, so callers see their own value
    ''' unchanged otherwise.
    ''' </summary>
    Public Function DoVIPDownPay(psPayType As String, psOrderPID As String, psCustNo As String, ByRef pdDeductAmt As Decimal, pdCheckAmt As Decimal) As Boolean
        On Error GoTo L1

        Dim rtnbool As Boolean = False
        Dim vAmtA As Decimal = 0
        Dim vAmtB As Decimal = 0
        Dim vAmtDO As Decimal = 0
        Dim vCardNo As String = psCustNo
        Dim vPayType As String = psPayType
        Dim vOrderPID As String = psOrderPID
        Dim vCustName As String
        Dim vDeductAmt As Decimal
        Dim vCheckAmt As Decimal = pdCheckAmt
        ' If the balance query fails, the method jumps straight to L0 and returns False without
        ' showing the form.
        If Not bmFitsCRM.VIPQueryBalanceAmt(vCardNo, vAmtA, vAmtB, vAmtDO) Then GoTo L0
        ' The result of the name lookup is not checked. If vCustName stays unset, the form just
        ' shows an empty name.
        Call bmFitsCRM.VIPQuery_Deduct(vCardNo, vCustName)
        If Not ShowDeduct2(vPayType, vOrderPID, vDeductAmt, vCheckAmt, vAmtA, vAmtB, vAmtDO, vCardNo, vCustName) Then GoTo L0
        pdDeductAmt = vDeductAmt
        rtnbool = True
L0:
        On Error Resume Next
        ' Both the success path and the early-failure path fall through here. Resume Next keeps an
        ' error from Close from escaping.
        moCntCust.Close()
        Return rtnbool
L1:
        Call bmBase.ErrorProc(bmBK3.gPOSID & "_DoVIPDownPay")
        Resume Next
    End Function

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' Hiding, not closing, keeps the instance alive and ends ShowDialog. mbOK is left False,
        ' so ShowDeduct2 returns False.
        Me.Hide()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim sTime As String = Format(Now, "HH:mm:ss")
        Me.lblMode.Text = sTime

    End Sub

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        initForm()

    End Sub

    ''' <summary>
    ''' Only one pay type is posted per click, chosen in priority order: box A if it is above 0,
    ''' else DO if above 0, else B. Example: A=0, DO=0, B=50 posts "未開發票" for 50. Because
    ''' ShowDeduct2 shows just one entry button, normally only one box is nonzero.
    ''' </summary>
    Private Sub cmdDeduct_Click(sender As Object, e As EventArgs) Handles cmdDeduct.Click
        On Error GoTo L1
        ' Val reads the leading numeric part of the text and gives 0 for blank or non-numeric
        ' text.
        Dim vDeductAmtNormal As Decimal = Val(txtDeductAmtA.Text)
        Dim vDeductAmtVIP As Decimal = Val(txtDeductAmtB.Text)
        Dim vDeductAmtDO As Decimal = Val(txtDeductAmtDO.Text)
        Dim vDeductAmt As Decimal

        Dim vCustNo As String : Dim sMsg As String
        Dim vOrderPID As String : vOrderPID = txtOrderPID.Text
        Dim vPayType As String
        ' The boxes are written only by the cmdDeductAmt* handlers, which reject amounts of zero
        ' or less. So this catches the case where nothing was entered.
        If vDeductAmtNormal = 0 And vDeductAmtVIP = 0 And vDeductAmtDO = 0 Then
            sMsg = "抵扣金額為0"
            frmMsg.ShowMsg(sMsg, "", False)
            Exit Sub
        End If
        vCustNo = txtVIPNo.Text

        ' The button is hidden while the post runs so it cannot be pressed again. L0 restores it
        ' on both success and failure.
        cmdDeduct.Visible = False

        If vDeductAmtNormal > 0 Then
            vPayType = "已開發票"
            vDeductAmt = vDeductAmtNormal
        ElseIf vDeductAmtDO > 0 Then
            vPayType = "贈送"
            vDeductAmt = vDeductAmtDO
        Else
            vPayType = "未開發票"
            vDeductAmt = vDeductAmtVIP
        End If

        ' On failure mbOK stays False and the form stays open, so the operator can retry or exit.
        If Not bmFitsCRM.VIPDeductAmt(vCustNo, vPayType, vDeductAmt, vOrderPID) Then GoTo L0
        mbOK = True

        ' Hiding ends the modal ShowDialog inside ShowDeduct2, which then reads mbOK and the
        ' boxes.
        Me.Hide()

L0:
        On Error Resume Next
        cmdDeduct.Visible = True
        Exit Sub
L1:
        Call bmBase.ErrorProc("fmDeduct_cmdDeduct_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows only the void tab. It returns True whenever ShowDialog returns without raising an
    ''' error, whatever the operator did.
    ''' </summary>
    Public Function ShowQuery2() As Boolean
        On Error GoTo L1

        Dim vOK As Boolean = False

        Me.lblTitle.Text = "IC卡作業" : Me.lblMsg.Text = ""

        Me.lblOrderPID.Visible = False : Me.txtOrderPID.Visible = False
        '充值查詢稱為查詢,将PAGE1属性改为不可见
        Me.TabPage.TabPages(0).TabVisible = False
        Me.TabPage.TabPages(1).TabVisible = True
        Me.TabPage.TabPages(2).TabVisible = False
        Me.TabPage.SelectedIndex = PAGE_VoidTxn

        Me.CardNo = "" : Me.LogRNo = 0

        ' The order box is hidden here, but it still carries the POS id while this dialog is open.
        txtOrderPID.Text = bmBK3.gPOSID

        Me.ShowDialog()

        vOK = True
L0:
        On Error Resume Next
        Return vOK
L1:
        Call bmBase.ErrorProc("fmDeduct_ShowQuery2")
        Resume Next
    End Function

    ''' <summary>
    ''' Reset of mbOK and the deduct boxes below means a reused instance never carries an earlier
    ''' amount or result into a new call.
    ''' </summary>
    Public Function ShowDeduct2(ByVal psPayType As String, ByVal pvOrderPID As String, ByRef pdDeductAmt As Decimal, ByVal pdCheckAmt As Decimal, ByVal pdBalAmtA As Decimal, ByVal pdBalAmtB As Decimal, ByVal pdBalAmtDO As Decimal, psCustNo As String, psCustName As String) As Boolean
        ' **************************************************
        ' 抵扣畫面
        ' Input Parameters
        '       pvOrderPID : 桌次號
        ' Output Parameters
        '       pdDeductAmt : 實際抵扣金額
        ' **************************************************

        On Error GoTo L1

        Dim bRet As Boolean = False
        Dim vDeductAmt As Decimal
        Dim vBalAmt As Decimal

        mbOK = False : Me.lblTitle.Text = "VIP抵扣" : Me.lblMsg.Text = "" : Me.txtOrderPID.Text = pvOrderPID
        Me.txtVIPNo.Text = psCustNo : Me.txtVIPName.Text = psCustName

        txtDeductAmtA.Text = 0 : txtDeductAmtB.Text = 0 : txtDeductAmtDO.Text = 0

        Me.TabPage.TabPages(0).TabVisible = True
        Me.TabPage.TabPages(1).TabVisible = False
        Me.TabPage.TabPages(2).TabVisible = False
        Me.TabPage.SelectedIndex = PAGE_Deduct

        ' The total shown is the sum of the three buckets. Example: A=100, B=50, DO=20 shows 170
        ' in txtDBalAmt.
        vBalAmt = pdBalAmtA + pdBalAmtB + pdBalAmtDO

        Me.txtCheckAmt.Text = pdCheckAmt : Me.txtDBalAmt.Text = vBalAmt : Me.txtDBalAmtA.Text = pdBalAmtA : Me.txtDBalAmtB.Text = pdBalAmtB : Me.txtDBalAmtDO.Text = pdBalAmtDO

        ' psPayType decides which single entry button is visible. Any value other than the two
        ' tested here shows the B button.
        If psPayType = "已開發票" Then
            Me.cmdDeductAmtB.Visible = False
            Me.cmdDeductAmtDO.Visible = False
            Me.cmdDeductAmtA.Visible = True
        ElseIf psPayType = "贈送" Then
            Me.cmdDeductAmtA.Visible = False
            Me.cmdDeductAmtB.Visible = False
            Me.cmdDeductAmtDO.Visible = True
        Else
            Me.cmdDeductAmtA.Visible = False
            Me.cmdDeductAmtDO.Visible = False
            Me.cmdDeductAmtB.Visible = True
        End If

        Call bmBase.CCenterForm(Me)

        Me.ShowDialog()

        ' Runs after the form is hidden. Example: A box 0, B box 80, DO box 0 gives 80, which
        ' reaches the caller only when mbOK is True.
        vDeductAmt = Val(txtDeductAmtA.Text) + Val(txtDeductAmtB.Text) + Val(txtDeductAmtDO.Text)

        ' Leaving through cmdExit keeps mbOK False, so this returns False and pdDeductAmt is
        ' untouched.
        If mbOK Then
            bRet = True
            pdDeductAmt = vDeductAmt
        End If
L0:
        On Error Resume Next
        Return bRet
L1:
        Call bmBase.ErrorProc("fmDeduct_ShowDeduct2")
        Resume Next
    End Function

    ''' <summary>
    ''' Prints one transaction receipt. pbAmt chooses between the amount and balance wording and the
    ''' points wording. It returns False without printing when no printer is saved or the saved one
    ''' is not installed, because Exit Function leaves before bRet is set.
    ''' </summary>
    Private Function PrintICTxn(ByVal pvCardNo As String, ByVal pvTxnType As String, pbAmt As Boolean,
                                ByVal pvTxnAmt As Decimal, ByVal pvBalAmt As Decimal,
                                ByVal pvCheckNo As String) As Boolean
        ' **************************************************
        ' 列印交易憑據
        ' Input Parameters
        '       pvCardNo : 卡號
        '       pvTxnType : 交易型式
        '       pvTxnAmt : 交易金額
        '       pvBalAmt : 交易後餘額
        '       pvCheckNo : 帳單號(非必要)
        ' **************************************************
        On Error GoTo L1

        Dim cls As New frmVSPBlank
        Dim bRet As Boolean = False
        Dim vPrinter As Object
        Dim sValue As Object
        Dim v As Object
        Dim rds As FitsRS
        ' GetSetting reads the per-user application settings store and yields "" when the key is
        ' absent.
        vPrinter = GetSetting("AP7", "KP", "CPrinter", "")
        If vPrinter = "" Then Exit Function
        If Not cls.IsPrinterInstalled(vPrinter) Then Exit Function
        cls.vsp.Device = vPrinter

        With cls.vsp

            .Preview = False  '不顯示預覽畫面 -> 直接通知印表機列印
            .StartDoc()
            .FontSize = 14
            .TextAlign = 7
            .FontBold = True

            sValue = "IC卡交易憑據" : .Paragraph = sValue
            .FontBold = False
            .FontSize = 12 : .TextAlign = 6
            .CurrentY += 200
            sValue = "卡號:" & pvCardNo
            If chkPrintName.Checked Then
                ' The card number goes through bmBase.QuotStr before it is joined into the SQL
                ' text.
                bmADODB.vSQL = "Select CustName , BonusAmtValidDate from Cust " : bmADODB.vSQL = bmADODB.vSQL & " Where CustNo = " & bmBase.QuotStr(pvCardNo, False)
                rds = moCntCust.Execute(bmADODB.vSQL, 0)
                If Not rds.EOF Then
                    ' Concatenating "" turns a DBNull name into an empty string.
                    v = rds("CustName") & ""
                End If

                If v <> "" Then
                    sValue = sValue & " (" & v & ")"
                End If

            End If
            .Paragraph = sValue
            sValue = "營業日:" & bmBK3.gOPDate : .Paragraph = sValue
            sValue = "交易型式:" & pvTxnType : .Paragraph = sValue
            sValue = "作業人員:" & bmBase.gUserID : .Paragraph = sValue
            If pbAmt Then
                sValue = "交易金額:" & CStr(pvTxnAmt) : .Paragraph = sValue
                sValue = "餘額:" & CStr(pvBalAmt) : .Paragraph = sValue
            Else
                sValue = "交易點數:" & CStr(pvTxnAmt) : .Paragraph = sValue
                sValue = "剩餘點數:" & CStr(pvBalAmt) : .Paragraph = sValue
            End If

            .CurrentY += 100

            ' The bill number line and its extra spacing appear only when a bill number is passed.
            If pvCheckNo <> "" Then
                sValue = "帳單號:" & pvCheckNo : .Paragraph = sValue
                .CurrentY += 100
            End If

            .FontSize = 10
            sValue = "列印時間:" & bmBase.FormatFS(Now(), "YYY/MM/DD HH:mm:SS") : .Paragraph = sValue
            .CurrentY += 200

            ' The document is closed first and then sent to the device set from the saved setting,
            ' since Preview is off.
            .EndDoc()
            .PrintDoc()
        End With

        bRet = True

L0:
        On Error Resume Next
        Return bRet
L1:
        Call bmBase.ErrorProc("fmDeduct_PrintICTxn")
        Resume Next

    End Function

    ''' <summary>
    ''' Prints a balance and points summary for a card with no transaction type. The printer checks
    ''' work the same way as in PrintICTxn.
    ''' </summary>
    Private Function PrintIC(ByVal pvCardNo As String, ByVal pvBalance As Decimal, ByVal pvTotalPoint As Integer) As Boolean

        On Error GoTo L1

        Dim cls As New frmVSPBlank
        Dim bRet As Boolean = False
        Dim vPrinter As String
        Dim sValue As String
        vPrinter = GetSetting("AP7", "KP", "CPrinter", "")
        If vPrinter = "" Then Exit Function
        If Not cls.IsPrinterInstalled(vPrinter) Then Exit Function
        cls.vsp.Device = vPrinter

        With cls.vsp

            .Preview = False  '不顯示預覽畫面 -> 直接通知印表機列印
            .StartDoc()
            .FontSize = 14
            .TextAlign = 7
            .FontBold = True

            sValue = "IC卡交易憑據" : .Paragraph = sValue
            .FontBold = False
            .FontSize = 12 : .TextAlign = 6
            .CurrentY += 200
            sValue = "卡號:" & pvCardNo : .Paragraph = sValue
            sValue = "營業日:" & bmBK3.gOPDate : .Paragraph = sValue
            sValue = "作業人員:" & bmBase.gUserID : .Paragraph = sValue
            sValue = "IC卡餘額:" & CStr(pvBalance) : .Paragraph = sValue
            sValue = "IC卡點數:" & CStr(pvTotalPoint) : .Paragraph = sValue

            .CurrentY += 100

            .FontSize = 10
            sValue = "列印時間:" & bmBase.FormatFS(Now(), "YYY/MM/DD HH:mm:SS") : .Paragraph = sValue
            .CurrentY += 200

            .EndDoc()
            .PrintDoc()
        End With

        bRet = True

L0:
        On Error Resume Next
        Return bRet
L1:
        Call bmBase.ErrorProc("fmDeduct_PrintICTxn")
        Resume Next

    End Function

    ''' <summary>
    ''' Prints a void receipt. The before, change and after lines are printed only for a quantity
    ''' that actually changed. Example: balance 500 before and 300 after prints a change of -200,
    ''' the new value minus the previous one. If neither changed, only the header lines print.
    ''' </summary>
    Private Function PrintICVoidTxn(ByVal pvCardNo As String, ByVal pvBalAmt As Decimal, ByVal pvBalAmtPrev As Decimal, ByVal pvPoint As Integer, ByVal pvPointPrev As Integer) As Boolean

        On Error GoTo L1

        Dim cls As New frmVSPBlank
        Dim bRet As Boolean = False
        Dim vPrinter As String
        Dim sValue As String
        vPrinter = GetSetting("AP7", "KP", "CPrinter", "")
        If vPrinter = "" Then Exit Function
        If Not cls.IsPrinterInstalled(vPrinter) Then Exit Function
        cls.vsp.Device = vPrinter

        With cls.vsp

            .Preview = False  '不顯示預覽畫面 -> 直接通知印表機列印
            .StartDoc()
            .FontSize = 14
            .TextAlign = 7
            .FontBold = True

            sValue = "IC卡交易憑據" : .Paragraph = sValue
            .FontBold = False
            .FontSize = 12 : .TextAlign = 6
            .CurrentY += 200
            sValue = "卡號:" & pvCardNo : .Paragraph = sValue
            sValue = "交易型式: 衝正交易" : .Paragraph = sValue
            sValue = "營業日:" & bmBK3.gOPDate : .Paragraph = sValue
            sValue = "作業人員:" & bmBase.gUserID : .Paragraph = sValue

            If pvBalAmt <> pvBalAmtPrev Then
                sValue = "衝正前餘額:" & CStr(pvBalAmtPrev) : .Paragraph = sValue
                sValue = "衝正金額:" & CStr(pvBalAmt - pvBalAmtPrev) : .Paragraph = sValue
                sValue = "衝正後餘額:" & CStr(pvBalAmt) : .Paragraph = sValue
            End If

            If pvPoint <> pvPointPrev Then
                sValue = "衝正前點數:" & CStr(pvPointPrev) : .Paragraph = sValue
                sValue = "衝正點數:" & CStr(pvPoint - pvPointPrev) : .Paragraph = sValue
                sValue = "衝正後點數:" & CStr(pvPoint) : .Paragraph = sValue
            End If


            .CurrentY += 100

            .FontSize = 10
            sValue = "列印時間:" & bmBase.FormatFS(Now(), "YYY/MM/DD HH:mm:SS") : .Paragraph = sValue
            .CurrentY += 200

            .EndDoc()
            .PrintDoc()
        End With

        bRet = True

L0:
        On Error Resume Next
        Return bRet
L1:
        Call bmBase.ErrorProc("fmDeduct_PrintICTxn")
        Resume Next

    End Function

    ''' <summary>
    ''' Cancelling the keypad, or entering 0 or less, leaves box A as it was. The check amount is
    ''' tested before the bucket balance. Example: check 300, balance A 200: entering 350 gives the
    ''' check-amount message, 250 gives the balance message, and 150 is accepted.
    ''' </summary>
    Private Sub cmdDeductAmtA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeductAmtA.Click
        On Error GoTo L1

        Dim vAnswer As Boolean
        Dim vAmt As Decimal : Dim sMsg As String

        vAnswer = frmNumKey.ShowInput(vAmt, "請輸入抵扣金額", "")
        If Not vAnswer Then Exit Sub

        If Val(vAmt) <= 0 Then Exit Sub
        ' CDbl raises on non-numeric text, which goes to L1. A rejected amount never reaches the
        ' deduct box.
        If Val(vAmt) > CDbl(txtCheckAmt.Text) Then
            sMsg = "超過結帳金額"
            frmMsg.ShowMsg(sMsg, "", False)
        ElseIf Val(vAmt) > CDbl(txtDBalAmtA.Text) Then
            sMsg = "超過已開發票餘額"
            frmMsg.ShowMsg(sMsg, "", False)
        Else
            txtDeductAmtA.Text = Val(vAmt)
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call bmBase.ErrorProc("cmdDeductAmtA_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Same rules as the A button, applied to box B and the B balance.
    ''' </summary>
    Private Sub cmdDeductAmtB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeductAmtB.Click
        On Error GoTo L1

        Dim vAnswer As Boolean
        Dim vAmt As Decimal : Dim sMsg As String

        vAnswer = frmNumKey.ShowInput(vAmt, "請輸入抵扣金額", "")
        If Not vAnswer Then Exit Sub

        If Val(vAmt) <= 0 Then Exit Sub
        If Val(vAmt) > CDbl(txtCheckAmt.Text) Then
            sMsg = "超過結帳金額"
            frmMsg.ShowMsg(sMsg, "", False)
        ElseIf Val(vAmt) > CDbl(txtDBalAmtB.Text) Then
            sMsg = "超過未開發票餘額"
            frmMsg.ShowMsg(sMsg, "", False)
        Else
            txtDeductAmtB.Text = Val(vAmt)
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call bmBase.ErrorProc("cmdDeductAmtB_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Same rules as the A button, applied to box DO and the DO balance. Errors here are logged
    ''' under the cmdDeductAmtB_Click name.
    ''' </summary>
    Private Sub cmdDeductAmtDO_Click(sender As Object, e As EventArgs) Handles cmdDeductAmtDO.Click
        On Error GoTo L1

        Dim vAnswer As Boolean
        Dim vAmt As Decimal : Dim sMsg As String

        vAnswer = frmNumKey.ShowInput(vAmt, "請輸入抵扣金額", "")
        If Not vAnswer Then Exit Sub

        If Val(vAmt) <= 0 Then Exit Sub
        If Val(vAmt) > CDbl(txtCheckAmt.Text) Then
            sMsg = "超過結帳金額"
            frmMsg.ShowMsg(sMsg, "", False)
        ElseIf Val(vAmt) > CDbl(txtDBalAmtDO.Text) Then
            sMsg = "超過贈送餘額"
            frmMsg.ShowMsg(sMsg, "", False)
        Else
            txtDeductAmtDO.Text = Val(vAmt)
        End If

L0:
        On Error Resume Next
        Exit Sub
L1:
        Call bmBase.ErrorProc("cmdDeductAmtB_Click")
        Resume Next
    End Sub

End Class
