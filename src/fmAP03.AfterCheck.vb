' Runs the after-checkout steps of a POS check against member, point and ticket services, prints
' promo slips and ties the new check number to the table's open order rows. CheckExtProcess takes
' the closed check (number, member number, amount) and, based on customer settings and the loyalty
' ID in mvTKAPID, calls each external service in a fixed order, shows point results and writes
' VCardLog records. AddPoint_12CM builds an item list from the check's order lines and posts it
' for points. UpdateOrderCheckNo stamps the check number onto open ORDERH, ORDERI and VCardLog
' rows. Every routine sends errors to ErrorProc and then exits quietly.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports C1.Win.C1FlexGrid

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Late-bound setting; the only value read here is "INLINE", which turns on inline check
    ''' sending unless mvConfirmClearTbl is "Y".
    ''' </summary>
    Private mvSendCheckD As Object

    ''' <summary>
    ''' Most branches need a non-empty VIPNO. A failed OCBS point request jumps to Err_Exit, so the
    ''' later TAOD/12CM, DRADAVEX and ticket steps are skipped for that check.
    ''' </summary>
    Private Sub CheckExtProcess(ByVal puRec As OCHECK)
        Dim lsMsg As String
        Dim lsRMSG() As String
        Dim liPoint As Integer
        Dim lrVCardLog As VCardLog

        On Error GoTo ErrorHandler

        If bmBK3.gvCustCheckType = "TFM" Or bmBK3.gvCustApp = "180" Then '營業結帳寫入 2011/04/21
            If puRec.VIPNO <> "" Then
                Call bmCTK.SendCheckDTF_M(puRec.CheckNo, puRec.VIPNO, puRec.CheckAmt)
            End If
        End If
        If bmBK3.gvCustCheckType = "FM" Then '全盟 2013/10/30
            If puRec.VIPNO <> "" Then
                bmFitsCRM.DoUploadCRM_Data(puRec.VIPNO, puRec.CheckNo)
            End If
        End If
        If mvSendCheckD = "INLINE" And (mvConfirmClearTbl <> "Y") Then
            Call bmCTK.SendCheckINLINE(puRec.CheckNo, puRec.VIPNO, puRec.CheckAmt)
        End If

        '消費累點
        Dim lrCTK As New bmCTK.UDT_CTK
        ' The four-character prefix test matches both "OCBS" and "OCBS2". The order detail is sent
        ' before the point request, whose body joins LeftFS(CheckNo, 10), the member number and
        ' the amount with commas.
        If Mid(mvTKAPID, 1, 4) = "OCBS" And puRec.VIPNO <> "" Then
            Call bmCTK.SendDetail2OCard(puRec.CheckNo)
            lrCTK.TKAPID = "OCBS"
            lrCTK.TxnType = "GETPOINT"
            lrCTK.CTK_Request = LeftFS(puRec.CheckNo, 10) & "," & puRec.VIPNO & "," & puRec.CheckAmt
            ' Only OCBS2 switches to MIXTRANS, and only when the table name contains the no-points
            ' marker, so OCBS tables always use GETPOINT.
            If mvTKAPID = "OCBS2" Then
                If InStr(1, msTblName, "不累點") > 0 Then
                    lrCTK.TxnType = "MIXTRANS"
                End If
            End If
            If bmCTK.ProcCTK(lrCTK, False) Then
                ' The reply is comma-separated: field 0 is points added and the optional field 1
                ' is the running total. For example, "20,340" shows 20 added and 340 accumulated.
                lsRMSG = Split(lrCTK.RMSG, ",")
                If lrCTK.TxnType = "MIXTRANS" Then
                    lsMsg = "本次交易不累點"
                Else
                    lsMsg = "本次新增點數:" & lsRMSG(0)
                    If UBound(lsRMSG) > 0 Then
                        lsMsg = lsMsg & "累計點數:" & lsRMSG(1)
                    End If
                End If
                Call frmMsg.ShowMsg(lsMsg, "", False)

                lrVCardLog = New VCardLog
                lrVCardLog.TxnType = "消費累點"
                lrVCardLog.Remark = lrCTK.TKAPID
                lrVCardLog.CardNo = puRec.VIPNO
                lrVCardLog.POSID = gPOSID
                ' CLng runs before the MIXTRANS override, so field 0 must be numeric even when the
                ' logged points are then set to 0; otherwise control goes to ErrorHandler and no
                ' log row is written.
                lrVCardLog.TxnPoint = CLng(lsRMSG(0))
                If lrCTK.TxnType = "MIXTRANS" Then
                    lrVCardLog.TxnPoint = 0
                End If
                lrVCardLog.TxnAmt = puRec.CheckAmt
                lrVCardLog.RefCheckNo = puRec.CheckNo
                lrVCardLog.TxnDate = gOPDate
                lrVCardLog.TxnDept = gStoreID
                lrVCardLog.UserID = gUserID
                ' A failed log insert is only written to the log file, and the checkout continues.
                If Not lrVCardLog.AddNew(goFC) Then
                    lsMsg = gPOSID & " : 寫入VCardLog失敗"
                    lsMsg = "TK作業, " & lsMsg
                    Call WriteLog(lsMsg)
                End If
            Else
                Call frmMsg.ShowMsg(lrCTK.ErrorMsg, "", False)
                GoTo Err_Exit
            End If
        End If
        If puRec.VIPNO <> "" Then
            ' AddPoint_12CM's Boolean result is not used here, and its own messages cover
            ' failures.
            Select Case mvTKAPID
                Case "TAOD"
                    Call bmTAOD.AddNewTransaction(puRec.VIPNO, puRec.CheckAmt, puRec.CheckNo)
                Case "12CM"
                    Call AddPoint_12CM(puRec.VIPNO, puRec.CheckAmt, puRec.CheckNo)
            End Select
        End If

        ' 要先做計算 抵用券折抵%數 才可以做厚道上傳明細
        If gvCustApp = "DRADAVEX" And puRec.VIPNO <> "" Then
            Dim liCoinVIP As Integer = 0
            Dim lrFitsRS As FitsRS

            lrFitsRS = goFC.Execute("", 0)
            Dim liIncome, liPayment, liDeduct As Object
            liIncome = puRec.CheckAmt : liPayment = puRec.CheckAmt : liDeduct = puRec.CheckAmt
            Call calcDRADAVEX_VipDeduct("N", liPoint)

            ' Only open lines (OPDate null) of this check are read, in rno order. Payment and
            ' deduct amounts both start from CheckAmt and are adjusted per voucher line.
            goFC.SQL = "select * from orderi where opdate is null  and refcheckno = " & bmBase.QuotStr(puRec.CheckNo, False) & " order by rno "
            lrFitsRS = goFC.Execute("", 0)
            Do Until lrFitsRS.EOF
                Select Case lrFitsRS("ItemName")
                    ' Voucher purchase lines match here but leave both totals unchanged.
                    Case "厚道消費抵用券", "厚道消費抵用券(500面額)10張"
                    ' Usage lines add the negated Amt to both totals. With CheckAmt 1000 and Amt
                    ' -200, payment and deduct both become 1200.
                    Case "厚道消費抵用券抵用", "厚道消費抵用券使用(電子)", "厚道消費抵用券使用(電子)."
                        liPayment = liPayment + (-1 * Val(lrFitsRS("Amt")))
                        liDeduct = liDeduct + (-1 * Val(lrFitsRS("Amt")))
                    ' Gift certificate purchase lines reduce only the payment total by Amt.
                    Case "HiQ禮物券", "HIQ禮物券(500面額)10張"
                        liPayment = liPayment - Val(lrFitsRS("Amt"))
                    Case "HiQ禮物券抵用", "HiQ禮物券抵用(電子)", "HiQ禮物券抵用(電子)."
                        liPayment = liPayment + (-1 * Val(lrFitsRS("Amt")))
                    ' These deduction lines change only the deduct total, again by the negated
                    ' Amt; item names not listed are ignored.
                    Case "Hi-Q厚道抵扣[開]", "Hi-Q健康抵扣[開]", "Hi-Q餘額券健康抵扣[開]", "Hi-Q餘額券厚道抵扣[開]"
                        liDeduct = liDeduct + (-1 * Val(lrFitsRS!amt))
                End Select
                lrFitsRS.MoveNext()
            Loop

            liPoint = liPoint + liCoinVIP
            liCoinVIP = liCoinVIP * -1
            ' Clamps the point total so it is never negative.
            If liPoint < 0 Then liPoint = 0
            ' On failure the user may retry once; a second failure only shows a message and the
            ' checkout still finishes.
            If bmDRADAVEX.HIQbm_UploadDetail(puRec, liPayment, liDeduct) = False Then
                lsMsg = vbCrLf & bmBase._T("會員上傳交易明細失敗, 是否要重傳?", "")
                If frmSure.ShowMsg(lsMsg, "", True) = True Then
                    If bmDRADAVEX.HIQbm_UploadDetail(puRec, liPayment, liDeduct) = False Then
                        lsMsg = vbCrLf & bmBase._T("會員重新傳送交易明細失敗, 將無法贈送健康幣, 請與資訊單位聯繫", "")
                        Call frmMsg.ShowMsg(lsMsg, "", False)
                    End If
                End If
            End If
        End If

        'HiQ電子票Tick
        If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or _
            gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
            ' For these customer codes, ticket usage and then purchase are reported for every
            ' check, whether or not a member number is present.
            Call bmDRADAVEX.APICTKTick_Use(puRec.CheckNo)
            Call bmDRADAVEX.APICTKTick_Buy(puRec.CheckNo)
        End If

Err_Exit:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ' The error tag is prefixed with the POS ID, and the handler then leaves through Err_Exit
        ' without retrying.
        Call ErrorProc(gPOSID & "_CheckExtProcess")
        GoTo Err_Exit
        Resume Next
    End Sub

    Private Sub PrintPromoTK(ByVal puRec As OCHECK)
        Dim lsMsg As String
        Dim lsTK As Object
        Dim lsTKType As String
        Dim i As Integer

        On Error GoTo ErrorHandler
        ' msPromoTK is a "/"-separated list of promo types, and each entry is trimmed. Only "UCC"
        ' is handled, and only for a positive check amount; other entries are skipped.
        lsTK = Split(msPromoTK, "/")

        For i = 0 To UBound(lsTK)
            lsTKType = Trim(lsTK(i))
            Select Case lsTKType
                Case "UCC"
                    If puRec.CheckAmt > 0 Then
                        Call PrintPromoUCC(lsTKType)
                    End If
            End Select
        Next

Err_Exit:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Call ErrorProc(gPOSID & "_PrintPromoTK")
        GoTo Err_Exit
        Resume Next
    End Sub

    Private Sub PrintPromoUCC(ByVal psTKType As String)
        Dim lsPort As String
        Dim lsMsg As String

        On Error GoTo ErrorHandler

        ' The invoice printer port comes from the stored application settings (BK3 / IP /
        ' InvPrintPort) and is passed unchanged to the promo printer.
        lsPort = GetSetting("BK3", "IP", "InvPrintPort")
        Call frmTM88.Print_Promo(lsPort, psTKType)

Err_Exit:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Call ErrorProc(gPOSID & "_PrintPromoUCC")
        GoTo Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True only after the 12CM point request succeeds. A failed VCardLog insert is logged
    ''' but does not change the result.
    ''' </summary>
    Function AddPoint_12CM(ByVal psMobile As String, ByVal pdCheckAmt As Decimal, ByVal psCheckNo As String) As Boolean
        Dim lrCTK As bmCTK.UDT_CTK
        Dim lsCheckNo As String
        Dim lsMsg As String
        Dim i As Integer
        Dim lsMembershipNo As String
        Dim liCheckAmt As Decimal
        Dim lrRs As FitsRS
        Dim lsSQL As String
        Dim lsItemName As String
        Dim liItemSum As Integer
        Dim liItemPrice As Decimal
        Dim liServiceCharge As Decimal
        Dim liVIPDiscount As Decimal
        Dim lsTxnDesc As String
        Dim lsRMSG() As String
        Dim lrVCardLog As VCardLog
        Dim liTxnPoint As Integer
        Dim lrRs2 As FitsRS

        On Error GoTo ErrorHandler

        AddPoint_12CM = False

        lsCheckNo = psCheckNo
        liCheckAmt = pdCheckAmt


        ' If the check row is missing, the service charge stays 0, so no service line is appended.
        lsSQL = "Select Service , Discount from ocheck "
        lsSQL = lsSQL & " where checkno =  " & QuotStr(lsCheckNo, False)
        lrRs = goFC.Execute(lsSQL, 0)
        If Not lrRs.EOF Then
            liServiceCharge = ValFS(lrRs("Service") & "")
            liVIPDiscount = ValFS(lrRs("Discount") & "") * -1
        End If

        lsTxnDesc = ""

        i = 0
        ' Lines with non-negative price are grouped by name and price, and groups whose quantity
        ' sums to zero or less are dropped, so voided items cancel out.
        lsSQL = "select itemname  , price , sum( qty ) as sumQty  from orderi "
        lsSQL = lsSQL & " where refcheckno = " & QuotStr(lsCheckNo, False)
        lsSQL = lsSQL & " and price >= 0 "
        lsSQL = lsSQL & " group by itemname , price "
        lsSQL = lsSQL & " having sum(qty) > 0 "
        lsSQL = lsSQL & " order by itemname , price "
        lrRs2 = goFC.Execute(lsSQL, 0)
        Do Until lrRs2.EOF
            lsItemName = lrRs2("ItemName") & ""
            liItemSum = Val(lrRs2("SumQTy") & "")
            liItemPrice = Val(lrRs2("Price") & "")

            If i > 0 Then
                lsTxnDesc = lsTxnDesc & "|"
            End If
            ' Entries use the form name@price@qty joined by "|". For example, Cake 80 ×1 and
            ' Coffee 60 ×2 give "Cake@80@1|Coffee@60@2".
            lsTxnDesc = lsTxnDesc & lsItemName & "@"
            lsTxnDesc = lsTxnDesc & liItemPrice & "@"
            lsTxnDesc = lsTxnDesc & liItemSum

            i = i + 1
            lrRs2.MoveNext()
        Loop

        ' The service charge is appended as one extra item with quantity 1, always after a "|"
        ' even when no item rows came back.
        If liServiceCharge <> 0 Then
            lsTxnDesc = lsTxnDesc & "|"
            lsTxnDesc = lsTxnDesc & "服務費@"
            lsTxnDesc = lsTxnDesc & liServiceCharge & "@"
            lsTxnDesc = lsTxnDesc & "1"
        End If


        '(12上喜分傳送格式說明)
        '手機號碼,金額,交易說明,消費項目名稱@消費項目單價@消費項目數量|消費項目名稱@消費項目單價@消費項目數量
        lsMembershipNo = psMobile

        lrCTK = New bmCTK.UDT_CTK
        lrCTK.TKAPID = "12CM"
        lrCTK.TxnType = "ADDPOINT"
        ' The request fields are member number, amount, a fixed description and the item list,
        ' joined by commas.
        lrCTK.CTK_Request = lsMembershipNo & "," & liCheckAmt & "," & "交易結帳" & "," & lsTxnDesc
        If Not bmCTK.ProcCTK(lrCTK, False) Then
            lsMsg = lrCTK.ErrorMsg
            Call frmMsg.ShowMsg(lsMsg, "", False)
            Call WriteLog(lsMsg)
            GoTo Err_Exit
        End If
        ' Field 0 of the reply is the points earned, where Val turns non-numeric text into 0. The
        ' optional field 1 is a remote reference kept in the log Remark.
        lsRMSG = Split(lrCTK.RMSG, ",")
        liTxnPoint = Val(lsRMSG(0))
        If UBound(lsRMSG) > 0 Then
            lsCheckNo = lsRMSG(1)
        Else
            lsCheckNo = ""
        End If

        lsMsg = "會員累點完成" & vbCrLf
        lsMsg = lsMsg & "本次交易累積點數:" & liTxnPoint
        Call frmMsg.ShowMsg(lsMsg, "", False)

        lrVCardLog = New VCardLog
        lrVCardLog.TxnType = "12CM累點"
        lrVCardLog.Remark = lrCTK.TKAPID & ":" & lsCheckNo
        lrVCardLog.CardNo = psMobile
        lrVCardLog.POSID = gPOSID
        lrVCardLog.TxnAmt = pdCheckAmt
        ' Uses the original check number, because lsCheckNo now holds the remote reference.
        lrVCardLog.RefCheckNo = psCheckNo
        lrVCardLog.TxnDate = gOPDate
        lrVCardLog.TxnDept = gStoreID
        lrVCardLog.UserID = gUserID
        If Not lrVCardLog.AddNew(goFC) Then
            lsMsg = gPOSID & "_" & "會員消費累點寫入VCardLog失敗"
            Call WriteLog(lsMsg)
        End If

        AddPoint_12CM = True

Err_Exit:
        On Error Resume Next
        Exit Function

ErrorHandler:
        Call ErrorProc("fmAP03_AddPoint_12CM")
        GoTo Err_Exit
        Resume Next
    End Function

    Private Function UpdateOrderCheckNo(ByVal psCheckNo As String, ByVal psBillTime As String) As Boolean
        Dim lsOrderNO As String
        Dim lsLastOrderNo As String
        Dim lsOrderPID As String

        On Error GoTo ErrorHandler

        lsOrderNO = ""
        lsLastOrderNo = ""
        UpdateOrderCheckNo = False

        ' The order key joins table name and sequence; for example, table "A5" with sequence 2
        ' gives "A5-2".
        lsOrderPID = msTblName & "-" & miTblSeq

        '更新主檔
        vSQL = "UPDATE ORDERH SET "
        vSQL = vSQL & " CheckNo = " & QuotStr(psCheckNo, False)
        vSQL = vSQL & " , BillTime = " & QuotStr(psBillTime, False)
        vSQL = vSQL & " Where OrderPID = " & QuotStr(lsOrderPID, False)
        vSQL = vSQL & "   AND OPDate is NULL "
        ' The three updates are not wrapped together, and affected row counts are not checked;
        ' True means none of them raised an error.
        Call goFC.Execute(vSQL, 0)

        '更新 ORDERI
        vSQL = "UPDATE ORDERI SET "
        vSQL = vSQL & " RefCheckNo = " & QuotStr(psCheckNo, False)
        vSQL = vSQL & " Where OrderPID = " & QuotStr(lsOrderPID, False)
        vSQL = vSQL & "   AND OPDate is NULL "
        Call goFC.Execute(vSQL, 0)

        ' VCardLog rows for today's operation date whose RefCheckNo holds this POS ID are moved to
        ' the new check number.
        vSQL = "UPDATE VCardLog SET RefCheckNo = " & QuotStr(psCheckNo, False)
        vSQL = vSQL & " WHERE RefCheckNo = " & QuotStr(gPOSID, False)
        vSQL = vSQL & "   And TxnDate = " & goFC.QuotDate(gOPDate)
        Call goFC.Execute(vSQL, 0)

        UpdateOrderCheckNo = True

Err_Exit:
        On Error Resume Next
        Exit Function

ErrorHandler:
        Call ErrorProc(gPOSID & "_UpdateOrderCheckNo")
        GoTo Err_Exit
        Resume Next
    End Function
End Class
