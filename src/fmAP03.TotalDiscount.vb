' This code handles three actions on an open table order shown in the fgTmp grid. It reverses a
' sold voucher through the voucher service, adds a whole-bill percentage discount line, and checks
' that a bill's amount agrees with the stored order lines before checkout. The first two read and
' change grid rows and then call CalcTotal. The voucher reversal also writes ORDERI and saves the
' order with SaveNewOrder. The amount check builds the order ID from msTblName and miTblSeq, reads
' ORDERH and ORDERI rows whose OPDate is null, and aligns the header total to the line sum.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    '把取得的 mvTblSeq 移到程式中，避免改到其他 form 的值而無法正常運作
    ''' <summary>
    ''' Reverses a sold voucher: confirms it with the voucher service, cancels it there, then zeroes
    ''' the order line in ORDERI and in the grid.
    ''' </summary>
    Function DRADAVEX_CanceCouponSend()
        ' Any runtime error jumps to L2, which reports it through ErrorProc and resumes at L1, so
        ' the function ends without raising the error to its caller.
        On Error GoTo L2
        Dim liRNO As Integer
        Dim lsMsg As String
        Dim liRow As Integer = fgTmp.Row
        If liRow < 1 Then
            lsMsg = bmBase._T("請選擇購買票券沖正")
            frmMsg.ShowMsg(lsMsg)
            GoTo L1
        End If
        ' RNo is the ORDERI key used by the UPDATE further down, so a row without one is refused.
        liRNO = CInt(ValFS(fgTmp(liRow, FGTMP_RNo)))

        If liRNO < 1 Then
            lsMsg = bmBase._T("新點品項無法沖正")
            frmMsg.ShowMsg(lsMsg)
            GoTo L1
        End If

        ' Column 3 holds the quantity, and it is zeroed after a reversal. A zero or negative
        ' quantity is refused, which also blocks a row already reversed in this grid.
        If fgTmp(liRow, 3) <= 0 Then
            lsMsg = bmBase._T("品項數量小於1, 無法沖正")
            frmMsg.ShowMsg(lsMsg)
            GoTo L1
        End If

        If fgTmp(liRow, FGTMP_ItemNote) = "操作取消" Then
            lsMsg = bmBase._T("已經被沖正過, 無法沖正")
            frmMsg.ShowMsg(lsMsg)
            GoTo L1
        End If

        Dim lsStr As String
        lsStr = fgTmp(liRow, FGTMP_ItemNote)
        Dim lsItemName As String = fgTmp(liRow, 1)
        Dim lsCardNo As String
        Dim lsCouponNo As String
        Dim lsSNo As String
        Dim lsVal As String
        Dim lsBrand As String
        Dim llPos As String()
        ' The item note is split on "~": part 0 is the card number and part 1 is the brand. For
        ' example, "A123~B01" gives card A123 and brand B01. A note without "~" makes llPos(1)
        ' raise an error, which is handled at L2.
        llPos = Split(lsStr, "~")
        lsCardNo = llPos(0)
        lsBrand = llPos(1)
        lsMsg = vbCrLf & bmBase._T("選擇的票券將進行自動沖正作業") & vbCrLf & vbCrLf
        lsMsg = lsMsg & bmBase._T("沖正後無法復原, 請再次確認")
        '沖正時再次確認
        If frmSure.ShowMsg(lsMsg, , True) = False Then
            '判斷沖正時若有點選取消時
            WriteAPLog(App.EXEName, "沖正票券再次確認時取消", lsStr)
            GoTo L1
        End If
        ' The purchase record in VCARDLOG supplies the service serial number (Remark) and the
        ' coupon number (CardNo) used by both service calls below.
        vSQL = "SELECT * "
        vSQL = vSQL & "FROM VCARDLOG "
        vSQL = vSQL & "WHERE CardNo = " & QuotStr(lsCardNo)
        vSQL = vSQL & " AND TxnDept = " & QuotStr(lsBrand)
        vSQL = vSQL & " AND TxnType = '票券購買'"
        Dim lrsCoupon As FitsRS = goFC.Execute(vSQL)
        If lrsCoupon.EOF Then
            lsMsg = bmBase._T("無對應沖正票券資料, 請與資訊部門聯繫 : ") & lsCardNo
            frmMsg.ShowMsg(lsMsg)
            lsMsg = bmBase._T("票券沖正作業, ") & lsVal & ": Coupon_id:" & lsCardNo & bmBase._T(" : VCardLog 無對應資料")
            bmBase.WriteLog(lsMsg)
            WriteAPLog(App.EXEName, bmBase._T("沖正票券無對應vCardLog"), lsCardNo & "\" & lsSNo)
            GoTo L1
        Else
            lsSNo = lrsCoupon("Remark") & ""
            lsCouponNo = lrsCoupon("Cardno") & ""
        End If

        ' The first service call is a query (COUPSGQY, quantity 0, 30-second timeout). If it
        ' fails, the service's message is shown and the order is left untouched.
        Dim lrUDT As New bmCTK.UDT_CTK
        lrUDT.TKAPID = "DRADAVEX2"
        lrUDT.TxnType = "COUPSGQY"
        lrUDT.TKNo = lsSNo
        lrUDT.CALL_TIME_OUT = 30
        lrUDT.TKType = "C"
        lrUDT.LINE_CardNo = lsCouponNo
        lrUDT.Quantity = 0
        If bmCTK.ProcCTK(lrUDT) = False Then
            frmMsg.ShowMsg(lrUDT.ErrorMsg)
            Exit Function
        End If
        Dim llSec() As String
        Dim llInfo() As String
        ' The reply is split on commas, then its fourth section on "|", and the third field is
        ' read as a count. For example, "a,b,c,x|y|8" gives 8. A shorter reply raises an error
        ' that L2 handles.
        llSec = Split(lrUDT.RMSG, ",")
        llInfo = Split(llSec(3), "|")
        ' Only the two 5000-face-value items get this check. A count under 10 is reported as an
        ' already used voucher and stops the reversal.
        Select Case lsItemName
            Case "厚道消費抵用券(5000面額)", "HiQ禮物券(5000面額)"
                If CDbl(llInfo(2)) < 10 Then
                    lsMsg = vbCrLf & bmBase._T("票券號碼 : ") & lsCouponNo & vbCrLf & vbCrLf
                    lsMsg = lsMsg & bmBase._T("可抵扣次數 : ") & llInfo(2) & vbCrLf & vbCrLf
                    lsMsg = lsMsg & bmBase._T("本票券已經使用過, 無法執行沖正作業")
                    frmMsg.ShowMsg(lsMsg)
                    Exit Function
                End If
        End Select
        ' The order is changed only after the service cancel succeeds. On failure, only a log
        ' entry is written.
        If bmDRADAVEX.HIQbm_CouponSendCancel(lsSNo, lsCouponNo, lsBrand) = False Then
            WriteAPLog(App.EXEName, "沖正票券發動CTK錯誤", lsCouponNo & "\" & lsSNo)
            GoTo L1
        End If
        ' The ORDERI line is zeroed by its RNo, limited to rows with null OPDate. Grid columns 3
        ' and 4 are then zeroed so that CalcTotal reflects the change.
        vSQL = "UPDATE ORDERI set Remark = '操作取消'"
        vSQL = vSQL & ",Qty=0"
        vSQL = vSQL & ",Amt=0"
        vSQL = vSQL & " WHERE RNO =" & bmBase.QuotStr(liRNO)
        vSQL = vSQL & " AND OPDate is NULL"
        Call goFC.Execute(vSQL)
        fgTmp(liRow, 3) = 0
        fgTmp(liRow, 4) = 0
        fgTmp(liRow, FGTMP_ItemNote) = "取消"
        CalcTotal()
        ' If this save fails, the voucher is already cancelled at the service and the ORDERI line
        ' is zeroed. The user is told and the failure is logged, but nothing is rolled back.
        If SaveNewOrder(bmBK3.gOPDate, miTblSeq) = False Then
            lsMsg = bmBase._T("沖正票券完成, 但是更新點單資料錯誤")
            frmMsg.ShowMsg(lsMsg)
            WriteAPLog(App.EXEName, "沖正票券完成但是更新清單錯誤", "SaveNewOrder Error")
        End If
L1:
        On Error Resume Next
        Exit Function
L2:
        bmBase.ErrorProc("DRADAVEX_CancelCouponSend")
        Resume L1
        Resume Next
    End Function

    ''' <summary>
    ''' Adds one negative "TD" line computed from a percentage code applied to the part of the
    ''' subtotal that is not excluded from discount.
    ''' </summary>
    Private Sub cmdTotalDO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTotalDO.Click
        On Error GoTo L1
        ' With only one row or none there is nothing to discount.
        If fgTmp.Rows <= 1 Then GoTo L0 '沒東西先return
        Dim lcScript As String
        Dim lvQty As Decimal
        Dim lvTD As Decimal
        Dim lsTypeNo As Integer
        Dim lvAmt As Decimal
        Dim lvTotalAmt As Decimal
        Dim liRow As Integer = fgTmp.Row
        Dim lsPrice As String
        Dim lsPriceType As String
        Dim lsPriceCap As String
        Dim lsNote As String
        Dim lsItemNote As String
        Dim oItem As OrderItem
        Dim lsItemType As Object
        If liRow < 1 Then GoTo L0

        ' When a discount password is set, the typed input must match it exactly before the
        ' discount list appears. An empty setting skips the prompt.
        If mvDiscountPassword <> "" Then
            Dim lsInput As String
            If frmANumKey.ShowInput(lsInput) = False Then GoTo L0
            If lsInput <> mvDiscountPassword Then
                lcScript = bmBase._T("折扣密碼錯誤") & "(DiscountPassword)"
                frmMsg.ShowMsg(lcScript)
                GoTo L0
            End If
        End If
        lblMsg.Text = ""    '清除訊息 
        '用下拉的方式，供使用者選取折扣百分比
        vSQL = "Select Code, Dscp"
        vSQL = vSQL & " From xxCODE"
        vSQL = vSQL & " WHERE CodeType = 'Discount' "
        vSQL = vSQL & " Order By Code Desc"
        lcScript = ""
        ' PickItem puts the chosen Code into lcScript. Cancelling ends here, and the code "S" is
        ' refused.
        If frmCombo.PickItem(vSQL, lcScript, lsItemType) = False Then GoTo L0
        If lcScript = "S" Then
            lcScript = bmBase._T("總額折價無法直接變價")
            frmMsg.ShowMsg(lcScript)
            GoTo L0
        End If
        ' Disabling the form and hiding the button stop a second run while this one works. L0
        ' restores both on every exit, including errors.
        Me.Enabled = False  '不讓滑鼠和鍵盤在輸入
        cmdTotalDO.Visible = False   '若等下要輸入折扣密碼，先不準其再重Call 
        bmBase.DoEvents()
        '----算出需要折扣的項目總價
        lvTotalAmt = 0
        ' Every row is scanned, sent or not. They add up the amounts that the discount must not
        ' touch.
        For liRow = 1 To (fgTmp.Rows - 1)
            lsPriceCap = fgTmp(liRow, 8)
            lsNote = fgTmp(liRow, 1)
            lvAmt = Val(fgTmp(liRow, 4))
            lsPriceType = fgTmp(liRow, 6)
            lsPrice = fgTmp(liRow, 2)
            lsItemNote = fgTmp(liRow, 7)
            ' An existing TD row means a total discount is already present, so a second one is
            ' refused.
            If lsItemNote = "TD" Then
                lcScript = bmBase._T("已作過總額折價.")
                frmMsg.ShowMsg(lcScript)
                GoTo L0
            End If
            '只對個體作折扣,有可能破例讓特價也折扣
            If Val(lsPriceCap) >= 100 Or lsItemNote = "ND" Then
                lvTotalAmt = lvTotalAmt + lvAmt
            Else
                If InStr(1, lsPrice, "ND") Then
                    lvTotalAmt = lvTotalAmt + lvAmt
                Else
                    If Mid(lsPriceType, 1, 1) = "D" Then
                        lvTotalAmt = lvTotalAmt + lvAmt
                    Else
                        If RightFS(lsNote, 3) = "*ND" Then
                            lvTotalAmt = lvTotalAmt + lvAmt
                        End If
                    End If
                End If
            End If
        Next

        '----算出折扣後的金額=原小計-不折扣項目小計*折扣%
        '4700=5000-500*10%
        Dim lvSubTotal As Decimal
        lvSubTotal = lblOrderAmt.Tag

        ' Worked example: subtotal 5000, excluded 500, code "90%". The code becomes 90, so lvTD =
        ' 4500 * 90 / 100 = 4050 (then rounded by RoundDiscAmt). That gives lvQty = 5000 - 500 -
        ' 4050 = 450, and the TD line is priced at -450.
        lcScript = Replace(lcScript, "%", "")
        lsTypeNo = ValFS(lcScript)
        lvTD = ((lvSubTotal - lvTotalAmt) * lsTypeNo) / 100
        lvTD = RoundDiscAmt(lvTD, mvDiscountRound)
        lvQty = lvSubTotal - lvTotalAmt - lvTD
        '-----寫進 fgTmp  : TD+折扣%, 折扣金額
        oItem = New OrderItem
        ' The line name is "TD" plus the code without "%". This TD value in column 7 is what the
        ' scan above looks for to refuse a repeat.
        oItem.ItemName = "TD" & lcScript
        oItem.TypeNo = 999
        oItem.KPType = "DO"
        oItem.ItemType = "TD"
        '--- 在複合式時,因為2次買單時產生2個 NOPECT 頁面,globle 的 bmBK3.gvCustApp
        '才會變成不一定是 複合式的 SPC =招待
        If bmBK3.gvCustApp = "SMY" And lsItemType = "招待" Then oItem.ItemType = ""
        oItem.Price = lvQty * -1
        oItem.Qty = 1
        oItem.Amt = oItem.Price
        oItem.PriceType = "D"
        oItem.PriceCap = "ND"
        Call AddFgTmp(oItem)
        CalcTotal()
' Both the normal path and the error path end here, so the form is re-enabled and the button shown
' again.
L0:
        On Error Resume Next
        Me.Enabled = True
        cmdTotalDO.Visible = True
        fgTmp.Focus()
        Exit Sub
L1:
        bmBase.ErrorProc(gPOSID & "_cmdTotalDO_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True only when the ORDERI amount sum, after TrimAmtFS, equals puRec.OrderAmt. A
    ''' missing header, a missing line result, a mismatch or an error all return False.
    ''' </summary>
    Private Function CheckAmtCheck(ByVal puRec As OCHECK, Optional ByVal piSeqNo As Integer = 0) As Boolean
        On Error GoTo L1
        Dim rc As Boolean
        Dim lvOrderAmt As Decimal
        Dim lrsOrderH As FitsRS
        Dim lsMsg As String
        rc = False
        ' The order ID is the table name, "-", and the sequence, with piSeqNo replacing miTblSeq
        ' when above 0. For example, table A1 with sequence 3 gives "A1-3".
        Dim lsOrderPID = msTblName & "-" & CStr(miTblSeq)
        If piSeqNo > 0 Then
            lsOrderPID = msTblName & "-" & CStr(piSeqNo)
        End If

        vSQL = "SELECT OrderAmt FROM ORDERH"
        vSQL = vSQL & " WHERE OrderPID = " & bmBase.QuotStr(lsOrderPID)
        vSQL = vSQL & "   AND OPDate IS NULL "
        lrsOrderH = goFC.Execute(vSQL)
        If lrsOrderH.EOF Then
            lsMsg = gPOSID & "_查不到本桌次資料: " & lsOrderPID
            WriteLog(lsMsg)
            lsMsg = lsMsg & vbCrLf & "  可能被其它工作站換桌了"
            lsMsg = lsMsg & vbCrLf & "  請回到桌況畫面再試一次"
            frmMsg.ShowMsg(lsMsg)
            GoTo L0
        End If
        lvOrderAmt = ValFS(lrsOrderH("OrderAmt") & "")

        Dim lvAmt As Decimal
        Dim lrsOrderI As FitsRS
        ' A SUM query normally returns one row even when no lines match. A null sum is turned into
        ' an empty string before ValFS.
        vSQL = " Select Sum(Amt) as OrderAmt From ORDERI "
        vSQL = vSQL & " Where OPDate is NULL "
        vSQL = vSQL & "   AND OrderPID = " & QuotStr(lsOrderPID)
        lrsOrderI = goFC.Execute(vSQL)
        If lrsOrderI.EOF Then
            lsMsg = gPOSID & "_查不到本桌次點單明細: " & lsOrderPID
            WriteLog(lsMsg)
            lsMsg = lsMsg & vbCrLf & "  可能被其它工作站換桌了"
            lsMsg = lsMsg & vbCrLf & "  請回到桌況畫面再試一次"
            frmMsg.ShowMsg(lsMsg)
            GoTo L0
        End If
        lvAmt = ValFS(lrsOrderI("OrderAmt") & "")

        '-----修正明細金用,產生結帳單用 TrimAmt()
        Dim lvTrimAmt As Decimal
        '修正小數計算
        lvTrimAmt = TrimAmtFS(lvAmt)

        If puRec.OrderAmt <> lvTrimAmt Then
            lsMsg = lsOrderPID & bmBase._T("明細金額:") & lvTrimAmt & ","
            lsMsg = lsMsg & bmBase._T("帳單金額:") & puRec.OrderAmt & ","
            lsMsg = lsMsg & "有差異"
            WriteLog(lsMsg)
            lsMsg = lsMsg & vbCrLf & "   請重新買單"
            frmMsg.ShowMsg(lsMsg)
            GoTo L0
        End If

        ' The header is corrected only after the bill matched the line sum, so ORDERH is aligned
        ' to the ORDERI lines and the change is logged.
        If lvTrimAmt <> lvOrderAmt Then
            vSQL = "Update ORDERH Set OrderAmt = " & lvTrimAmt
            vSQL = vSQL & " WHERE OrderPID = " & bmBase.QuotStr(lsOrderPID)
            vSQL = vSQL & "   AND OPDate IS NULL "
            Call goFC.Execute(vSQL)
            lsMsg = gPOSID & "_自動修正OrderH.OrderAmt:" & lsOrderPID
            WriteLog(lsMsg)
        End If

        rc = True
L0:
        On Error Resume Next
        Return rc
L1:
        ' ErrorSave records the error and rc stays False, so an error is reported to the caller as
        ' a failed check.
        ErrorSave("CheckAmtCheck")
        GoTo L0
        Resume Next
        Return rc
    End Function

End Class
