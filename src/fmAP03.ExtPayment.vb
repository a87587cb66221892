' Sends one non-cash payment of a given amount to the handler chosen by its type label. Depending
' on the label, the payment goes through the shared fmEDC device routine, a bmCTK request, the
' stored-value routine or the card-deduct dialog. The function returns True only when that step
' succeeds or the label needs no step. Each successful handler writes its log number into the
' form-level mvLogRno only while that is still zero, so the first payment of a sale keeps its
' number. For some wallet payments the returned carrier code can be copied into fmInvE after the
' user confirms. A second routine writes one VCardLog row by hand from a card number and reference
' code the user types in.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is set to False first and to True only at the normal end. So every GoTo SubExit,
    ''' every Exit Function after a cancelled prompt, and any runtime error caught by SubErr returns
    ''' False. Labels matched by no Case, and inner selects whose msEDC_TYPE matches no Case, do
    ''' nothing and still return True.
    ''' </summary>
    Private Function ProcExtPayment(ByVal psPayTypeDscp As String, ByVal pdPayAmt As Decimal) As Boolean
        '付款函數
        Dim sCardNo, sMsg, mName As String

        On Error GoTo SubErr

        ProcExtPayment = False
        sMsg = ""
        '付款方式訊息
        sMsg = gPOSID & "_" & psPayTypeDscp & ":" & pdPayAmt
        ' Logs POS id, payment label and amount before any device call; for example, POS P1 paying
        ' 150 by 街口支付 writes "P1_街口支付:150".
        WriteLog(sMsg)

        Select Case psPayTypeDscp
            Case "悠遊卡3"
                ' On success the dialog's NewRNo goes to miUCardPay3_LogRNo rather than mvLogRno;
                ' a failed deduction returns False.
                If fmUCardPay3.ShowDeduct(pdPayAmt, sCardNo) Then
                    miUCardPay3_LogRNo = fmUCardPay3.NewRNo
                Else
                    '悠遊卡未扣成,結束本次交易
                    GoTo SubExit
                End If

            Case "儲值抵扣", "點數抵扣"
                ' With gvSVCTYPE empty the deduction is skipped entirely and the payment still
                ' counts as done.
                If gvSVCTYPE <> "" Then
                    If DoSVCPay(0, psPayTypeDscp, pdPayAmt) Then
                    Else
                        GoTo SubExit
                    End If
                End If

            Case "APAY", "GPAY", "SPAY"
                ' Only the 聯信電票 terminal is handled for these wallet labels; any other msEDC_TYPE
                ' sends nothing and returns True.
                Select Case msEDC_TYPE
                    Case "聯信電票"
                        Dim vEDCData As fmEDC.UDT_EDCData_EXT
                        If fmEDC.ProcEDC_EXT(msEDC_TYPE, fmEDC.EXT_TxnType.CreditCard, pdPayAmt, vEDCData) Then
                            ' Keeps the first log number of the sale: a later payment never
                            ' overwrites a non-zero mvLogRno.
                            If mvLogRno = 0 Then mvLogRno = ValFS(vEDCData.VCardLog_RNo)
                        Else
                            sMsg = "交易失敗. 錯誤訊息" & vEDCData.ErrorMsg
                            frmMsg.ShowMsg(sMsg, "", False)
                            GoTo SubExit
                        End If

                End Select

            Case "悠遊卡", "悠遊卡E"
                Select Case msEDC_TYPE
                    Case "聯信電票", "玉山電票"
                        Dim vEDCData As fmEDC.UDT_EDCData_EXT
                        ' Same flow as the wallet branch above, but with the Ticket_U type, and
                        ' the 玉山電票 terminal is also accepted.
                        If fmEDC.ProcEDC_EXT(msEDC_TYPE, fmEDC.EXT_TxnType.Ticket_U, pdPayAmt, vEDCData) Then
                            If mvLogRno = 0 Then mvLogRno = ValFS(vEDCData.VCardLog_RNo)
                            ' An empty card type leaves msNCCECardType as an earlier payment set
                            ' it; otherwise the new type is stored upper-cased.
                            If vEDCData.TK_ECardType <> "" Then
                                msNCCECardType = UCase(vEDCData.TK_ECardType)
                            End If
                        Else
                            sMsg = "交易失敗. 錯誤訊息:" & vEDCData.ErrorMsg
                            frmMsg.ShowMsg(sMsg, "", False)
                            GoTo SubExit
                        End If
                End Select

            Case "一卡通E"
                Select Case msEDC_TYPE
                    Case "聯信電票", "玉山電票"
                        Dim vEDCData As fmEDC.UDT_EDCData_EXT
                        If fmEDC.ProcEDC_EXT(msEDC_TYPE, fmEDC.EXT_TxnType.Ticket_Y, pdPayAmt, vEDCData) Then
                            If mvLogRno = 0 Then mvLogRno = ValFS(vEDCData.VCardLog_RNo)
                            If vEDCData.TK_ECardType <> "" Then
                                msNCCECardType = UCase(vEDCData.TK_ECardType)
                            End If
                        Else
                            sMsg = "交易失敗. 錯誤訊息" & vEDCData.ErrorMsg
                            frmMsg.ShowMsg(sMsg, "", False)
                            GoTo SubExit
                        End If
                End Select

            Case "愛金卡E"
                Select Case msEDC_TYPE
                    Case "聯信電票", "玉山電票"
                        Dim vEDCData As fmEDC.UDT_EDCData_EXT
                        If fmEDC.ProcEDC_EXT(msEDC_TYPE, fmEDC.EXT_TxnType.Ticket_A, pdPayAmt, vEDCData) Then
                            If mvLogRno = 0 Then mvLogRno = ValFS(vEDCData.VCardLog_RNo)
                            If vEDCData.TK_ECardType <> "" Then
                                msNCCECardType = UCase(vEDCData.TK_ECardType)
                            End If
                        Else
                            sMsg = "交易失敗. 錯誤訊息" & vEDCData.ErrorMsg
                            frmMsg.ShowMsg(sMsg, "", False)
                            GoTo SubExit
                        End If
                End Select

            Case "電子票證"
                Select Case msEDC_TYPE
                    Case "精誠電票"
                        Dim vEDCData As fmEDC.UDT_EDCData_EXT
                        ' The 電子票證 and 電子支付 branches differ only in the transaction type passed,
                        ' and both require the 精誠電票 terminal.
                        If fmEDC.ProcEDC_EXT(msEDC_TYPE, fmEDC.EXT_TxnType.ECTicket, pdPayAmt, vEDCData) Then
                            If mvLogRno = 0 Then mvLogRno = ValFS(vEDCData.VCardLog_RNo)
                        Else
                            sMsg = "交易失敗. 錯誤訊息" & vEDCData.ErrorMsg
                            frmMsg.ShowMsg(sMsg, "", False)
                            GoTo SubExit
                        End If
                End Select

            Case "電子支付"
                Select Case msEDC_TYPE
                    Case "精誠電票"
                        Dim vEDCData As fmEDC.UDT_EDCData_EXT
                        If fmEDC.ProcEDC_EXT(msEDC_TYPE, fmEDC.EXT_TxnType.ECPay, pdPayAmt, vEDCData) Then
                            If mvLogRno = 0 Then mvLogRno = ValFS(vEDCData.VCardLog_RNo)
                        Else
                            sMsg = "交易失敗. 錯誤訊息" & vEDCData.ErrorMsg
                            frmMsg.ShowMsg(sMsg, "", False)
                            GoTo SubExit
                        End If
                End Select

            Case "街口支付"
                Dim vPayBarCode, vJKOSID, vTxnID As String
                Dim vCTKData As bmCTK.UDT_CTK

                vPayBarCode = ""
                ' A missing store code stops before the barcode prompt, so the customer is never
                ' asked to scan for a request that cannot be sent.
                vJKOSID = FitsDB.goFC.Param("JKOSID", "")
                If vJKOSID = "" Then

                    vMsg = "未設定街口支付店代號,請檢查設定"
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo SubExit

                End If

                ' Cancelling the prompt leaves the function at once with False and no message.
                If frmANumKey.ShowInput2(vPayBarCode, "請輸入街口付款條碼", "") = False Then Exit Function
                vTxnID = FormatFS(VB.Now(), "YYYYMMDDhhmmss") & vJKOSID & gPOSID

                With vCTKData
                    .TKAPID = "JKOS"
                    .TxnType = "PAYMENT"
                    .LINE_PayInfo = ""

                    ' The request is a comma-separated list whose field positions matter: store
                    ' code, customer name, POS id, amount, barcode, transaction id, then the
                    ' _FILLER_ marker.
                    .CTK_Request = vJKOSID & "," & gCustName & "," & gPOSID & "," &
                                   pdPayAmt & "," & vPayBarCode & "," & vTxnID & ",_FILLER_"

                    .TxnAmt = pdPayAmt
                    .TKNo = vPayBarCode
                End With

                ' The empty Then arm means only failure needs handling; on success, control falls
                ' through to record the log number.
                If bmCTK.ProcCTK(vCTKData, False) Then
                Else
                    sMsg = "Error:" & vCTKData.ErrorMsg
                    frmMsg.ShowMsg(sMsg, "", False)
                    GoTo SubExit
                End If

                WriteLog("mvLogRNo:" & mvLogRno & ", VCardLog_RNo:" & vCTKData.VCardLog_RNo)

                If mvLogRno = 0 Then
                    mvLogRno = ValFS(vCTKData.VCardLog_RNo)
                End If

            Case "IPASSMONEY"
                Dim vPayBarCode, vIPASS_StoreID, vTxnID, vTxnDate As String
                Dim vCTKData As bmCTK.UDT_CTK

                vPayBarCode = ""
                ' The store code comes from bmADODB.GetParamValue and is upper-cased; a failed
                ' lookup is treated the same as an empty value.
                If bmADODB.GetParamValue("IPASS_StoreID", vIPASS_StoreID, Nothing) Then
                    vIPASS_StoreID = VB.UCase(vIPASS_StoreID)
                Else
                    vIPASS_StoreID = ""
                End If

                If vIPASS_StoreID = "" Then
                    vMsg = "未設定IPASSMONEY店代號,請檢查設定"
                    frmMsg.ShowMsg(vMsg, "", False)
                    GoTo SubExit
                End If

                If frmANumKey.ShowInput2(vPayBarCode, "請輸入IPASSMONEY付款條碼", "") = False Then Exit Function

                ' Unlike the 街口支付 branch, a blank or all-space barcode is rejected here before any
                ' request is built.
                If VB.Trim(vPayBarCode) = "" Then
                    vMsg = "付款條碼讀取錯誤"
                    Call frmSure.ShowMsg(vMsg, "", False)
                    GoTo SubExit
                End If

                ' The id is 12 timestamp digits followed by the store code, so store AB12 gives a
                ' 16-character id; vTxnDate carries the same moment in readable form.
                vTxnID = VB.Format(VB.Now(), "yyMMddHHmmss") & vIPASS_StoreID
                vTxnDate = VB.Format(VB.Now(), "yyyy-MM-dd HH:mm:ss")

                With vCTKData
                    .TKAPID = "PASS"
                    .TxnType = "PAYMENT"

                    .CTK_Request = vPayBarCode & "," & pdPayAmt & "," & vTxnID & "," &
                                   vIPASS_StoreID & "," & gPOSID & "," & vTxnDate & ",_FILLER_"

                    .TxnAmt = pdPayAmt
                    .TKNo = vPayBarCode
                End With

                If bmCTK.ProcCTK(vCTKData, False) Then
                Else
                    sMsg = "ProcCTK錯誤:" & vCTKData.ErrorMsg
                    frmMsg.ShowMsg(sMsg, "", False)
                    ' Only this branch also writes the error to gLOGFile.
                    WriteLog(sMsg, gLOGFile)
                    GoTo SubExit
                End If

                WriteLog("mvLogRNo:" & mvLogRno & ", VCardLog_RNo:" & vCTKData.VCardLog_RNo)

                If mvLogRno = 0 Then
                    mvLogRno = ValFS(vCTKData.VCardLog_RNo)
                End If
                If gvInvE = "Y" Then
                    ' The carrier is offered only when e-invoice is on, the returned code starts
                    ' with "/" and the carrier box is empty, so a carrier the cashier already
                    ' typed is kept.
                    If LeftFS(vCTKData.CarrierCode, 1) = "/" And fmInvE.txtCarrierCode.Text = "" Then
                        sMsg = "是否使用IPASS Money預設載具?"
                        If frmSure.ShowMsg(sMsg, "", True) Then
                            fmInvE.txtCarrierCode.Text = vCTKData.CarrierCode
                            fmInvE.mvCarrierType = "0"
                            WriteLog("INVE_CARRIER_ID:" & fmInvE.txtCarrierCode.Text & "/" & fmInvE.mvCarrierType)
                        End If
                    End If
                End If

            Case "LINECK", "創科支付"
                Dim vPayBarCode, vCktype As String
                Dim vCTKData As bmCTK.UDT_CTK
                vPayBarCode = ""
                If frmANumKey.ShowInput2(vPayBarCode, "請輸入LINEPAY付款條碼", "") = False Then Exit Function
                If Trim(vPayBarCode) = "" Then
                    sMsg = "付款條碼讀取錯誤"
                    Call frmMsg.ShowMsg(sMsg, "", False)
                    GoTo SubExit
                End If
                vCktype = ""

                ' Only LINECK adds Y as the third field; for 創科支付 it is empty. For example, amount
                ' 150 and barcode 123 give "150,123,Y" for LINECK versus "150,123," for 創科支付.
                If psPayTypeDscp = "LINECK" Then
                    vCktype = "Y"
                End If
                With vCTKData
                    .TKAPID = "CKLP"
                    .TxnType = "PAYMENT"
                    .LINE_PayInfo = ""
                    .CTK_Request = pdPayAmt & "," & vPayBarCode & "," & vCktype
                    .TxnAmt = pdPayAmt
                    .TKNo = vPayBarCode
                End With
                If bmCTK.ProcCTK(vCTKData, False) Then
                Else
                    sMsg = "Error:" & vCTKData.ErrorMsg
                    Call frmMsg.ShowMsg(sMsg, "", False)
                    GoTo SubExit
                End If

                WriteLog("mvLogRNo:" & mvLogRno & ", VCardLog_RNo:" & vCTKData.VCardLog_RNo)

                If mvLogRno = 0 Then
                    mvLogRno = ValFS(vCTKData.VCardLog_RNo)
                End If
                ' The extra success message appears only under the IXSALOR customer setting.
                If gvCustApp = "IXSALOR" Then
                    sMsg = "LinePay交易成功"
                    Call frmMsg.ShowMsg(sMsg, "", False)
                End If

            Case "LINEPAY", "LINE Pay"
                Dim vPayBarCode As String
                Dim rCTK_Data As bmCTK.UDT_CTK

                vPayBarCode = ""

                If frmANumKey.ShowInput2(vPayBarCode, "請輸入LINE Pay付款條碼", "") = False Then Exit Function

                If Trim(vPayBarCode) = "" Then
                    sMsg = "付款條碼讀取錯誤"
                    Call frmMsg.ShowMsg(sMsg, "", False)
                    GoTo SubExit
                End If

                With rCTK_Data
                    .TKAPID = "LPAY"
                    .TxnType = "PAYMENT"
                    .CTK_Request = "餐飲費," & pdPayAmt & "," & vPayBarCode

                    .TxnAmt = pdPayAmt
                    .TKNo = vPayBarCode
                End With

                If psPayTypeDscp = "LINE Pay" Then
                    rCTK_Data.CALL_TIME_OUT = 95 '無人售票機定為95

                End If

                If bmCTK.ProcCTK(rCTK_Data, False) Then
                Else
                    ' For result code 1099 the payment is re-checked with QryLinePay on the same
                    ' data. If that check succeeds, processing continues exactly as a normal
                    ' success. Otherwise the error is shown in the confirm dialog and the function
                    ' returns False.
                    If rCTK_Data.CTK_RCode = "1099" Then
                        If QryLinePay(rCTK_Data) Then
                        Else
                            frmSure.ShowMsg(rCTK_Data.ErrorMsg, "", True)
                            Exit Function
                        End If
                    Else
                        sMsg = "Error:" & rCTK_Data.ErrorMsg
                        Call frmMsg.ShowMsg(sMsg, "", False)
                        GoTo SubExit
                    End If
                End If

                WriteLog("mvLogRNo:" & mvLogRno & ", VCardLog_RNo:" & rCTK_Data.VCardLog_RNo)

                If mvLogRno = 0 Then
                    mvLogRno = ValFS(rCTK_Data.VCardLog_RNo)
                End If

                ' Same carrier offer as the IPASSMONEY branch, using the code returned in
                ' rCTK_Data.
                If gvInvE = "Y" Then
                    If LeftFS(rCTK_Data.CarrierCode, 1) = "/" And fmInvE.txtCarrierCode.Text = "" Then
                        sMsg = "是否使用LINE Pay預設載具?"
                        If frmSure.ShowMsg(sMsg, "", True) Then
                            fmInvE.txtCarrierCode.Text = rCTK_Data.CarrierCode
                            fmInvE.mvCarrierType = "0"
                            WriteLog("INVE_CARRIER_ID:" & fmInvE.txtCarrierCode.Text & "/" & fmInvE.mvCarrierType)
                        End If
                    End If
                End If

                If gvCustApp = "DRADAVEX" Then
                Else
                    ' The LINE card number is shown only when no ticket AP ID has been set, and
                    ' never for DRADAVEX.
                    If mvTKAPID = "" Then
                        lblVipNo.Text = rCTK_Data.LINE_CardNo
                    End If
                End If


            Case "悠遊付"
                Dim vUPayType, vUpayPin, vTxnID As String
                Dim vCTK As bmCTK.UDT_CTK


                ' A missing UPayType parameter counts as N, and the value is compared upper-cased.
                ' Any value other than Y sends nothing for this payment and returns True.
                If Not FitsDB.goFC.GetParamValue("UPayType", vUPayType) Then
                    vUPayType = "N"
                Else
                    vUPayType = UCase(vUPayType)
                End If

                Select Case vUPayType
                    Case "N"

                    Case "Y"
                        If frmANumKey.ShowInput2(vUpayPin, "請輸入悠遊付付款條碼", "") = False Then Exit Function
                        If Trim(vUpayPin) = "" Then
                            sMsg = "付款條碼讀取錯誤"
                            Call frmMsg.ShowMsg(sMsg, "", False)
                            GoTo SubExit
                        End If

                        ' OtherPay_PayInfo is built from transaction id, amount, this fixed 0,
                        ' then the scanned code, in that order.
                        vTxnID = "0"
                        With vCTK
                            .TKAPID = "UPAY"
                            .TxnType = "ORDERPAY"
                            ' The transaction id is the formatted timestamp followed by the store
                            ' id and POS id.
                            .CTK_TxnID = FormatFS(VB.Now(), "YYYYMMDDhhmmss") & gStoreID & gPOSID
                            .TxnAmt = pdPayAmt
                            .OtherPay_PayInfo = .CTK_TxnID & "," & .TxnAmt & "," & vTxnID & "," & vUpayPin
                        End With

                        If bmCTK.ProcCTK(vCTK, False) Then
                        Else
                            sMsg = "Error:" & vCTK.ErrorMsg
                            Call frmMsg.ShowMsg(sMsg, "", False)
                            GoTo SubExit
                        End If

                        ' The log number goes to cmdPayExt.Tag, and mvLogRno is left untouched in
                        ' this branch.
                        cmdPayExt.Tag = vCTK.VCardLog_RNo
                        If gvInvE = "Y" Then
                            ' Here the carrier is offered only when the returned carrier type is
                            ' 3J0002. Accepting replaces whatever is already in the carrier box.
                            If vCTK.OtherPay_RCarrierType = "3J0002" Then
                                sMsg = "是否使用悠遊付預設載具?"
                                If frmSure.ShowMsg(sMsg, "", True) Then
                                    fmInvE.txtCarrierCode.Text = vCTK.OtherPay_RCarrierCode
                                    fmInvE.mvCarrierType = "0"
                                    WriteLog("INVE_CARRIER_ID:" & fmInvE.txtCarrierCode.Text & "/" & fmInvE.mvCarrierType)
                                End If
                            End If
                        Else


                        End If

                End Select

            ' Unlisted payment labels reach here, do nothing and return True.
            Case Else

        End Select

        ProcExtPayment = True

SubExit:
        On Error Resume Next
        Exit Function

SubErr:
        ' Errors are reported with the POS id and routine name, then leave through SubExit with
        ' the result still False.
        ErrorProc(gPOSID & "_ProcExtPayment")
        GoTo SubExit
        Resume Next
    End Function

    ''' <summary>
    ''' Asks for a card number and a reference code, then writes one VCardLog row by hand with user
    ''' id MANNUL. It returns True only when both inputs are given and the row is added. The entered
    ''' card number is passed back through psCardNo even if a later step fails.
    ''' </summary>
    Private Function ProcessQCardErr(ByVal pvTxnType As String, ByVal pvValue As Decimal, ByRef psCardNo As String) As Boolean
        'pvTxnType 存入或退貨
        'pvvalue 存入金額或點數
        Dim sMsg As String = ""
        Dim sCardNo As String = ""
        Dim sRemark As String
        Dim rTmp As VCardLog

        On Error GoTo SubErr
        ProcessQCardErr = False
        sMsg = "請輸入隨享卡卡號"
        ' A cancelled or empty entry returns False before anything is shown or written.
        If frmANumKey.ShowInput2(sCardNo, sMsg, "") = False Then sCardNo = ""
        If sCardNo = "" Then Exit Function
        psCardNo = sCardNo

        sMsg = "請輸入調閱編號(12)碼"
        sRemark = ""
        If frmANumKey.ShowInput2(sRemark, sMsg, "") = False Then sRemark = ""
        If sRemark = "" Then Exit Function

        ' The card number is displayed before the row is written, so it stays on screen even if
        ' the insert fails.
        lblVipNo.Text = sCardNo

        rTmp = New VCardLog
        With rTmp
            .CardNo = sCardNo
            .TxnType = pvTxnType
            .POSID = gPOSID
            ' RefCheckNo also receives the POS id, the same value as POSID.
            .RefCheckNo = gPOSID
            .Remark = sRemark
            ' Type 71 records the value as points and any other type as money. For example, 50
            ' with type 71 gives TxnPoint 50 and TxnAmt 0, and 50 with another type gives the
            ' reverse.
            If pvTxnType = "71" Then
                .TxnPoint = pvValue
                .TxnAmt = 0
            Else
                .TxnAmt = pvValue
                .TxnPoint = 0
            End If
            ' Date and department come from the current operating date and store, not from the
            ' clock.
            .TxnDate = gOPDate
            .TxnDept = gStoreID
            .UserID = "MANNUL"

            ' A failed insert is logged and the function returns False. mvLogRno is
            ' filled only when the insert succeeds and no earlier number exists.
            If Not .AddNew(FitsDB.goFC) Then
                '記錄
                sMsg = gPOSID & " : 寫入VCardLog失敗"
                WriteLog(sMsg)
                GoTo SubExit
            Else
                sMsg = "ADD VCardLog.RNo=" & .RNo
                WriteLog(sMsg)
                If mvLogRno = 0 Then mvLogRno = ValFS(.RNo)
            End If

        End With

        ProcessQCardErr = True

SubExit:
        On Error Resume Next
        Exit Function

SubErr:
        ErrorProc(gPOSID & "_fmAP03_ProcessQCardErr")
        GoTo SubExit
        Resume Next

    End Function

End Class
