' Handlers for the voucher-log grid fgVCardLog that reverse payments, refunds and loyalty
' transactions, plus a void helper for a check's invoices and a read-only view of order items.
' Each void button reads the selected row, asks the operator to confirm, checks the record type,
' and fills a bmCTK.UDT_CTK for bmCTK.ProcCTK for the JKOS, UPAY and 12CM rows; the TAOD rows go
' to CancelTransaction or RefundGift instead. After a success the handler rewrites the VCardLog
' row's type or status, reloads the business date's log, and reselects the row matching mvCheckNo.
' Each button hides itself while it works and is shown again in its ErrorHandle block, which both
' normal and error exits reach. The shared members vSQL, mvCheckNo and gPOSID carry the query
' text, the row to restore and the terminal id between these methods.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid

Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

#Region "SaleVoid"

#Region "街口支付退貨作廢"
    ''' <summary>
    ''' Builds a REFUND request for the JKOS provider and sends it through ProcCTK. It is reached
    ''' only from cmdVoidJKOS_Click after that handler has checked that the remark starts with
    ''' "JKOS". On success it reloads the log grid.
    ''' </summary>
    Private Sub Void_JKOS(ByVal psCardNo As String,
                      ByVal psRemark As String,
                      ByVal pdTxnAmt As Decimal,
                      ByVal psCheckNo As String)

        Dim uJKOS As bmCTK.UDT_CTK
        ' 參數傳入UDT_CTK 結構, 必須宣告
        '------------呼叫ProcCTK--------------------

        On Error GoTo ErrorProcess
        ' Without a store id the provider request cannot be formed, so the method stops before any
        ' UDT_CTK field is filled.
        Dim sJKOSID As String = FitsDB.goFC.Param("JKOSID", "")
        ' 如果未設定街口支付店代號時, 不執行退貨, 否則會失敗
        If sJKOSID = "" Then
            Dim sMsg = "未設定街口支付店代號,請檢查設定"
            frmMsg.ShowMsg(sMsg, "", False)
            Exit Sub
        End If

        ' '' 發動退貨交易
        ' 填入TKAPID 為: 街口支付 JKOS
        uJKOS.TKAPID = "JKOS"
        ' TxnType為: 退款
        uJKOS.TxnType = "REFUND"
        ' 組成CTK_Request 需要的參數 
        ' CheckNo 代表原來的交易單號
        Dim sCardNo As String = psCardNo
        ' Mid from position 6 drops the first five characters of the remark, which begins with the
        ' four-letter provider code checked by the caller.
        Dim sRemark As String = Mid(psRemark, 6)
        ' The comma-joined field order is store id, customer name, POS id, amount, remark tail,
        ' card number. For example, an amount of 250 appears as "...,250,..." in the fifth slot
        ' counting from one.
        uJKOS.CTK_Request = sJKOSID & "," & gCustName & "," & gPOSID & "," & pdTxnAmt & "," & sRemark & "," & sCardNo

        uJKOS.TxnAmt = pdTxnAmt
        uJKOS.TKNo = sCardNo
        uJKOS.CheckNo = psCheckNo


        ' 呼叫付款函式
        If bmCTK.ProcCTK(uJKOS, False) = False Then
            ' 失敗
            frmMsg.ShowMsg(uJKOS.ErrorMsg, "", False)
            Exit Sub
        Else
            '成功    重新載入交易記錄
            vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
            vSQL = vSQL & "    TxnAmt, TxnPoint,"
            vSQL = vSQL & "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
            vSQL = vSQL & " From VCardLog "
            ' Reloads every log row of the current business date in RNo order, so the new refund
            ' record appears in the grid.
            vSQL = vSQL & "   Where TxnDate = " & bmBase.QuotDate(bmBK3.gOPDate, "")
            vSQL = vSQL & "   Order By RNo "
            FGLoad(fgVCardLog, vSQL)
            ''判斷是否要還原資料行
            Dim r As Integer
            ' Check numbers of six characters or fewer skip row restoring. FindRow looks for
            ' mvCheckNo in column 1 (RefCheckNo), and r > 0 excludes both the header row and the
            ' not-found result.
            If Len(mvCheckNo) > 6 Then
                r = fgVCardLog.FindRow(mvCheckNo, 0, 1)
                If r > 0 Then fgVCardLog.Row = r : fgVCardLog.TopRow = fgVCardLog.Row
            End If
        End If
' Normal and error exits both land here. Error trapping is turned off so nothing after this point
' can re-enter ErrorProcess.
ErrorHandle:
        On Error Resume Next
        Exit Sub

' Logs the failure under this method's name, then resumes at ErrorHandle so the sub exits quietly.
ErrorProcess:
        bmBase.ErrorProc("Void_JKOS")
        Resume ErrorHandle
    End Sub
#End Region ' 街口支付退貨作廢

#Region "作廢其餘關聯交易相關"
    ''' <summary>
    ''' Voids the invoices tied to a check number, once CheckVoid has approved the void. Each
    ''' invoice is attempted independently.
    ''' </summary>
    Private Sub VoidTxn(ByVal psCardNo As String)

        On Error GoTo ErrorProcess
        Dim sMsg As String
        ' 呼叫函式檢查是否可以作廢
        If CheckVoid(psCardNo) = False Then Exit Sub
        ' The success entry is logged as soon as CheckVoid passes, before any invoice is
        ' processed.
        WriteLog(gPOSID & "_帳單作廢成功:" & psCardNo)

        vSQL = "Select InvNo , BNo From INVOICE"
        vSQL = vSQL & " WHERE CheckNo = " & bmBase.QuotStr(psCardNo, False)
        ' Only invoices whose DelMark is empty are selected, so invoices that are already deleted
        ' are not voided twice.
        vSQL = vSQL & "  AND DelMark = ''"
        '---------------------------------------------------------------------------------
        Dim vrs As FitsRS
        vrs = goFC.Execute(vSQL, 0)
        Dim li_invlist As New List(Of String)

        ' The recordset is read completely into li_invlist before any InvoiceVoid call runs. When
        ' no invoice matches, nothing is voided.
        If vrs.EOF = False Then
            Dim sTmp = ""
            While vrs.EOF = False
                li_invlist.Add(vrs("InvNo") & "")
                sTmp = sTmp & vrs("InvNo") & vbCrLf
                vrs.MoveNext()
            End While
            For Each sInvNo As String In li_invlist
                sTmp = sInvNo
                ' A failed invoice is only logged, and the loop moves on to the next number, so
                ' one failure does not stop the rest.
                If InvoiceVoid(sInvNo, False) = False Then
                    sMsg = "發票作廢錯誤:" & sInvNo
                    WriteLog(sMsg)
                Else
                    bmBase.WriteLog(bmBK3.gPOSID & "_發票作廢成功:" & sInvNo)
                End If
                ' 發票作廢不需要送印出
            Next
        End If

ErrorHandle:
        On Error Resume Next
        Exit Sub

ErrorProcess:
        bmBase.ErrorProc("VoidTxn")
        Resume ErrorHandle

    End Sub
#End Region ' 作廢其餘關聯交易相關

#End Region ' SaleVoid

    ''' <summary>
    ''' Sends an ORREFUND for the selected UPAY payment row. On success every matching payment
    ''' record is relabelled so that it cannot be refunded again.
    ''' </summary>
    Private Sub cmdVoidUPay_Click(sender As Object, e As EventArgs) Handles cmdVoidUPay.Click
        Dim uPAY As bmCTK.UDT_CTK
        ' 需傳入uPAY需要資料 
        ' 由fgVCardLog 讀取資料
        On Error GoTo ErrorProcess
        Dim sMsg As String

        Dim iRow As Integer = fgVCardLog.Row

        ' Row 0 is the header and a row past Rows - 1 does not exist. Either case exits through
        ' ErrorHandle, which only re-shows the button.
        If iRow < 1 Or iRow > fgVCardLog.Rows - 1 Then GoTo ErrorHandle
        ' Hiding the button blocks a second click during the provider call, and DoEvents lets the
        ' hidden state repaint first.
        cmdVoidUPay.Visible = False
        bmBase.DoEvents()

        ' Column indexes follow the reload query's select order: 0 RNo, 1 RefCheckNo, 2 TxnType, 3
        ' CardNo, 4 TxnAmt.
        Dim sTxnID As String = CStr(fgVCardLog(iRow, 3))
        Dim dTxnAmt As Decimal = Val(fgVCardLog(iRow, 4))
        Dim sTxnType As String = CStr(fgVCardLog(iRow, 2))
        Dim sCheckNo As String = CStr(fgVCardLog(iRow, 1))

        sMsg = "單號:" & sCheckNo & vbCrLf &
            "金額:" & dTxnAmt & vbCrLf
        sMsg = sMsg & "確定要發動悠遊付退款?"
        ' The operator confirms first. The type check below can still reject the row after
        ' confirmation.
        If Not frmSure.ShowMsg(sMsg, "", True) Then GoTo ErrorHandle

        ' Only rows typed exactly "悠遊付付款" pass this check. UCase leaves these CJK characters
        ' unchanged.
        If UCase(sTxnType) <> "悠遊付付款" Then
            bmBase.vMsg = "並非悠遊付_付款交易, 請重新選擇"
            frmMsg.ShowMsg(bmBase.vMsg, "", False)
            GoTo ErrorHandle
        End If

        '------------呼叫ProcCTK--------------------
        ' 填入TKAPID 為: 悠遊付 UPAY
        uPAY.TKAPID = "UPAY"
        ' TxnType為: 退款
        uPAY.TxnType = "ORREFUND"
        ' The provider transaction id is taken from the CardNo column of the grid.
        uPAY.CTK_TxnID = sTxnID
        uPAY.TxnAmt = dTxnAmt
        uPAY.CheckNo = sCheckNo

        ' 呼叫付款函式
        If bmCTK.ProcCTK(uPAY, False) = False Then
            ' 失敗
            bmBase.vMsg = uPAY.ErrorMsg
            frmMsg.ShowMsg(bmBase.vMsg, "", False)
            GoTo ErrorHandle
        End If
        '成功    更新交易記錄並重新載入

        vSQL = "UPDATE VCardLog set TxnType = '悠遊付付款_作廢'"
        ' Every UPAY payment row with this check number is renamed to the "_作廢" type. A later
        ' attempt on those rows then fails the type check above.
        vSQL = vSQL & " WHERE RefCheckNo =" & QuotStr(sCheckNo, False)
        vSQL = vSQL & " AND TxnType = '悠遊付付款'"
        goFC.Execute(vSQL, 0)


        vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
        vSQL = vSQL & "    TxnAmt, TxnPoint,"
        vSQL = vSQL & "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
        vSQL = vSQL & " From VCardLog "
        vSQL = vSQL & "   Where TxnDate = " & bmBase.QuotDate(bmBK3.gOPDate, "")
        vSQL = vSQL & "   Order By RNo "
        FGLoad(fgVCardLog, vSQL)
        ''判斷是否要還原資料行
        Dim r As Integer
        If Len(mvCheckNo) > 6 Then
            r = fgVCardLog.FindRow(mvCheckNo, 0, 1)
            If r > 0 Then fgVCardLog.Row = r : fgVCardLog.TopRow = fgVCardLog.Row
        End If

' Restores the button on every exit path, including the early guard and cancel exits.
ErrorHandle:
        On Error Resume Next
        cmdVoidUPay.Visible = True
        Exit Sub

ErrorProcess:
        bmBase.ErrorProc("fmOPQuery_cmdVoidLinePay_Click")
        Resume ErrorHandle

    End Sub

    ''' <summary>
    ''' Dispatches a reversal by the row's record type and remark prefix. Only PAYMENT rows whose
    ''' remark starts with "JKOS" reach Void_JKOS.
    ''' </summary>
    Private Sub cmdVoidJKOS_Click(sender As Object, e As EventArgs) Handles cmdVoidJKOS.Click
        Dim iRow As Integer
        Dim sRemark, sCardNo, sCheckNo As String
        Dim dTxnAmt As Decimal
        Dim sTxnType, sRecTxnType As String


        On Error GoTo ErrorProcess
        iRow = fgVCardLog.Row
        If iRow < 1 Or iRow > fgVCardLog.Rows - 1 Then GoTo ErrorHandle
        ' The handler uses sender rather than the button name, so the same hide and show steps act
        ' on whichever control raised the click.
        sender.Visible = False
        bmBase.DoEvents()

        ' Column 8 is the Remark. Its first four characters choose the provider and its tail is
        ' forwarded as the request detail.
        sRemark = fgVCardLog.Item(iRow, 8)
        sCardNo = fgVCardLog.Item(iRow, 3)
        sRecTxnType = fgVCardLog.Item(iRow, 2)
        dTxnAmt = Val(fgVCardLog.Item(iRow, 4))
        sCheckNo = fgVCardLog.Item(iRow, 1)
        Dim sMsg = "單號:" & sCheckNo & vbCrLf & "金額:" & dTxnAmt & vbCrLf
        sMsg = sMsg & "確定要發動沖銷?"

        If Not frmSure.ShowMsg(sMsg, "", True) Then GoTo ErrorHandle

        ' A zero amount is reported and nothing is sent. The confirmation has already been shown
        ' at that point.
        If dTxnAmt = 0 Then
            sMsg = "退款金額為零"
            frmMsg.ShowMsg(sMsg, "", False)
        Else
            sTxnType = Mid(sRemark, 1, 4)
            ' 處理作廢
            WriteLog("沖銷VOID:" & sRemark)

            ' Any record type other than PAYMENT is refused, whatever its remark says.
            Select Case sRecTxnType
                Case "PAYMENT"
                    Select Case sTxnType
                        Case "JKOS"
                            Void_JKOS(sCardNo, sRemark, dTxnAmt, sCheckNo)
                        Case Else
                            sMsg = "不支援的交易型別,無法沖銷"
                            frmMsg.ShowMsg(sMsg, "", False)
                    End Select
                Case Else
                    ' 非EPAY
                    sMsg = "非付款交易,無法沖銷"
                    frmMsg.ShowMsg(sMsg, "", False)
            End Select

        End If

ErrorHandle:
        On Error Resume Next
        sender.visible = True
        Exit Sub

ErrorProcess:
        bmBase.ErrorProc("fmOPQuery_cmdVoidJKOS_Click")
        Resume ErrorHandle

    End Sub

    ''' <summary>
    ''' Reverses a TAOD member transaction through CancelTransaction or RefundGift, then stamps the
    ''' log row's POSID column with "已沖正".
    ''' </summary>
    Private Sub cmdVoidTAOD_Click(sender As Object, e As EventArgs) Handles cmdVoidTAOD.Click
        Dim sMsg As String
        Dim iRow As Integer
        Dim sNo, sStatus, sToCancelNo, sRecTxnType As String
        Dim sCardNo, sRecStatus As String
        On Error GoTo ErrorProcess
        Dim lRNo As Decimal

        iRow = fgVCardLog.Row
        If iRow < 1 Or iRow > fgVCardLog.Rows - 1 Then GoTo ErrorHandle

        cmdVoidTAOD.Visible = False
        bmBase.DoEvents()

        ' Index 8 is Remark, 7 is UserID and 6 is POSID. The status check at 6 therefore reads the
        ' same column that the update below writes.
        sToCancelNo = fgVCardLog(iRow, 3)
        sRecTxnType = fgVCardLog(iRow, 2)
        sCardNo = fgVCardLog(iRow, 8)
        sRecStatus = fgVCardLog(iRow, 7)
        sStatus = fgVCardLog(iRow, 6)
        lRNo = fgVCardLog(iRow, 0)

        ' A row counts as a member transaction only if its remark starts with "TAOD".
        If LeftFS(sCardNo, 4) <> "TAOD" Then
            sMsg = "非會員交易,請重新選擇"
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ErrorHandle
        End If

        ' A row already carrying the "已沖正" marker in either column is refused, which prevents a
        ' double reversal.
        If sRecStatus = "已沖正" Or sStatus = "已沖正" Then
            sMsg = "該筆資料已沖正,請重新選擇"
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ErrorHandle
        End If

        '取單號
        sNo = fgVCardLog(iRow, 1)
        sMsg = "單號:" & sNo & vbCrLf
        sMsg = sMsg & "確定要發動沖正?"
        If Not frmSure.ShowMsg(sMsg, "", True) Then GoTo ErrorHandle
        ' For point-earning rows, the remark from position 6 is split by commas. The first field
        ' is the record number and the second is the VIP number. A remark with fewer than two
        ' fields raises an index error, which goes to ErrorProcess.
        If sRecTxnType = "消費累點" Then
            Dim aResultData() As String
            aResultData = Split(Mid(sCardNo, 6), ",")
            Dim sRNo = aResultData(0)
            Dim sVIPNO = aResultData(1)
            If CancelTransaction(sToCancelNo, sRNo, sVIPNO) = False Then
                WriteLog(gPOSID & "_帳單號:" & sNo & " 沖正失敗")
                GoTo ErrorHandle
            End If
        Else
            ' Any other record type is treated as a gift and refunded using the remark tail.
            If RefundGift(sToCancelNo, Mid(sCardNo, 6)) = False Then
                WriteLog(gPOSID & "_帳單號:" & sNo & " 沖正失敗")
                GoTo ErrorHandle
            End If
        End If

        ' The marker is written only after the reversal call succeeds, and it targets the single
        ' row by RNo.
        vSQL = "UPDATE VCardLog set POSID = '已沖正'"
        vSQL = vSQL & " WHERE rno = " & lRNo
        goFC.Execute(vSQL, 0)


        vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
        vSQL = vSQL & "    TxnAmt, TxnPoint,"
        vSQL = vSQL & "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
        vSQL = vSQL & " From VCardLog "
        vSQL = vSQL & "   Where TxnDate = " & bmBase.QuotDate(bmBK3.gOPDate, "")
        vSQL = vSQL & "   Order By RNo "
        FGLoad(fgVCardLog, vSQL)
        ''判斷是否要還原資料行
        Dim r As Integer
        If Len(mvCheckNo) > 6 Then
            r = fgVCardLog.FindRow(mvCheckNo, 0, 1)
            If r > 0 Then fgVCardLog.Row = r : fgVCardLog.TopRow = fgVCardLog.Row
        End If
ErrorHandle:
        On Error Resume Next
        cmdVoidTAOD.Visible = True
        Exit Sub

ErrorProcess:
        bmBase.ErrorProc("fmOPQuery_cmdVoidTAOD_Click")
        Resume ErrorHandle
    End Sub

    ''' <summary>
    ''' Cancels a 12CM point or ticket record through ProcCTK. On success the row's type is renamed
    ''' with a "_已沖正" suffix.
    ''' </summary>
    Private Sub cmdVoid12CM_Click(sender As Object, e As EventArgs) Handles cmdVoid12CM.Click
        Dim dRno, dTxnAmt As Decimal

        Dim iRow As Integer
        Dim sTxnType, sNo, sCardNo, sInfo2, sMsg, sStatus As String

        Dim iQty As Integer

        On Error GoTo ErrorProcess

        iRow = fgVCardLog.Row
        If iRow < 1 Or iRow > fgVCardLog.Rows - 1 Then GoTo ErrorHandle


        cmdVoid12CM.Visible = False
        bmBase.DoEvents()

        sCardNo = fgVCardLog(iRow, 3)
        sTxnType = fgVCardLog(iRow, 2)
        sInfo2 = fgVCardLog(iRow, 8)
        sStatus = fgVCardLog(iRow, 7)
        ' Index 0 is RNo, 4 is TxnAmt, 1 is RefCheckNo and 5 is TxnPoint. TxnPoint supplies the
        ' quantity used to deduct points.
        dRno = fgVCardLog(iRow, 0)
        dTxnAmt = fgVCardLog(iRow, 4)
        sNo = fgVCardLog(iRow, 1)
        iQty = fgVCardLog(iRow, 5)


        Dim sRefNo As String

        ' A reference number exists only when the remark contains a colon. It is then the remark
        ' without its first five characters.
        If InStr(1, sInfo2, ":") > 0 Then
            sRefNo = Mid(sInfo2, 6)
        Else
            sRefNo = ""
        End If

        Dim uCK As New bmCTK.UDT_CTK
        Dim oVCardLog As New AP03.VCardLog
        ' Rows already suffixed "_已沖正" are refused, so a record is not cancelled twice.
        If InStr(1, sTxnType, "_已沖正") > 0 Then
            sMsg = "該筆交易已沖正,請重新選擇未沖正的交易!"
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ErrorHandle
        End If
        ' 取消交易
        Select Case sTxnType
            ' 應該用TXNTYPE區分 
            Case "12CM累點"
                ' 各種狀況
                ' 呈現資訊為12CM累點, 會員ID  會員序號
                ' 可作廢的資訊為12CM累點,會員ID,會員序號  VOIDTXN.會員序號, 不可給會員號做判斷
                If sRefNo = "" Then
                    ' 無參考序號, 作累點巳作廢處理
                    uCK.TKAPID = "12CM"
                    ' Without a reference, the points are deducted directly. For example, card
                    ' "C01" with quantity 3 sends "C01,3".
                    uCK.TxnType = "DEDUCTPT"
                    uCK.CTK_Request = sCardNo & "," & iQty
                Else
                    uCK.TKAPID = "12CM"
                    ' With a reference, the original transaction is voided by that reference
                    ' number.
                    uCK.TxnType = "VOIDTXN"
                    uCK.CTK_Request = sRefNo
                End If
            Case "12CM票券"
                With uCK
                    .TKAPID = "12CM"
                    ' Tickets send the whole remark as the request.
                    .TxnType = "REFUNDTK"
                    .CTK_Request = sInfo2
                End With
            Case Else
                sMsg = "非支援的12CM沖正交易"
                frmMsg.ShowMsg(sMsg, "", False)
                GoTo ErrorHandle
        End Select

        ' The grid is reloaded whether the cancel succeeds or fails. The VCardLog update runs only
        ' on success.
        If bmCTK.ProcCTK(uCK, False) = False Then
            ' 失敗
            sMsg = "取消交易失敗:" & uCK.ErrorMsg

            frmMsg.ShowMsg(sMsg, "", False)
        Else
            sMsg = "取消交易成功"

            frmMsg.ShowMsg(sMsg, "", False)
            ' LeftFS keeps six characters. "12CM累點" and "12CM票券" are six characters each, so they
            ' become, for example, "12CM累點_已沖正", which the check at 381 then rejects.
            vSQL = "UPDATE VCardLog set TxnType = " & bmBase.QuotStr(bmBase.LeftFS(sTxnType, 6) & "_已沖正", False)
            vSQL = vSQL & " WHERE rno = " & dRno
            goFC.Execute(vSQL, 0)
        End If

        vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
        vSQL = vSQL & "    TxnAmt, TxnPoint,"
        vSQL = vSQL & "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
        vSQL = vSQL & " From VCardLog "
        vSQL = vSQL & "   Where TxnDate = " & bmBase.QuotDate(bmBK3.gOPDate, "")
        vSQL = vSQL & "   Order By RNo "
        FGLoad(fgVCardLog, vSQL)
        ''判斷是否要還原資料行
        Dim r As Integer
        If Len(mvCheckNo) > 6 Then
            r = fgVCardLog.FindRow(mvCheckNo, 0, 1)
            If r > 0 Then fgVCardLog.Row = r : fgVCardLog.TopRow = fgVCardLog.Row
        End If


' Both exits pass through here, so the button is always made visible again.
ErrorHandle:
        On Error Resume Next
        cmdVoid12CM.Visible = True
        Exit Sub

ErrorProcess:
        bmBase.ErrorProc("fmOPQuery_cmdVoidTAOD_Click")
        Resume ErrorHandle

    End Sub

    ''' <summary>
    ''' Lists the order lines of the selected summary item for the business date in a read-only
    ''' picker.
    ''' </summary>
    Private Sub cmdQryItem_Click(sender As Object, e As EventArgs) Handles cmdQryItem.Click
        Dim rsItem As FitsRS
        Dim iRow As Integer
        Dim sOpDate As Object
        Dim sName, sTNo As Object

        On Error GoTo ErrorProcess

        iRow = fgItemSum.Row
        ' Clicking with no data row selected does nothing.
        If iRow < 1 Then Exit Sub

        sOpDate = bmBK3.gOPDate
        sTNo = fgItemSum.Item(iRow, 0)
        sName = fgItemSum.Item(iRow, 2)

        vSQL = "SELECT   RNo, OrderPID, "
        vSQL = vSQL & "   OrderTime, RefCheckNo, TypeNo,"
        vSQL = vSQL & "   ItemName, ItemType, Price,"
        vSQL = vSQL & "   Qty, Amt, PriceType, PriceCap,"
        vSQL = vSQL & "   RefKPType, KPort, OrderUserID, POSID, DelMark,"
        vSQL = vSQL & "   KPMark, KSMark, ServType, Remark, FileDate, UpdDate"
        vSQL = vSQL & " FROM ORDERI "
        vSQL = vSQL & "  WHERE ( OPDate is Null "
        ' Lines without an OPDate are included along with those from the current business date.
        vSQL = vSQL & "     OR OPDate  = " & bmBase.QuotDate(sOpDate) & " ) "
        ' Val turns the type number into a numeric literal. Non-numeric text becomes 0.
        vSQL = vSQL & "   AND TypeNo = " & Val(sTNo)
        vSQL = vSQL & "   AND ItemName = " & bmBase.QuotStr(sName, False)
        vSQL = vSQL & " ORDER BY FileDate "


        rsItem = goFC.Execute(vSQL, 0)

        ' A pipe-separated header list that gives PickRST the column captions for the recordset.
        vMsg = "序號|桌次號|時間|帳單號|類別|項目名稱|" & "|價格|數量|金額|價別|-|送廚別|KPort|點單人|POSID|刪改記號|送廚記號|出菜條號|外賣|備註說明|建檔日期|修改日期"
        ' 閱讀列表項目, 不可修改
        frmSelect.PickRST(rsItem, vMsg, "點單明細", True, 0)

ErrorHandle:
        On Error Resume Next
        Exit Sub

ErrorProcess:
        bmBase.ErrorProc("cmdQryItem_Click")
        Resume ErrorHandle
    End Sub

End Class
