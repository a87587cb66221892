' Connects the point-of-sale screens to member, coupon, point and gift-certificate services, and
' to the local ORDERI, OCHECK, INVOICE and VCARDLOG tables. Most member and coupon operations fill
' a UDT_CTK request, pass it to ProcCTK, split the comma-separated reply in RMSG by field position
' and record the outcome through DRADAVEX_WriteVcardLog. Later calls such as HIQbm_VoidCheckItem
' and HIQbm_VoidUploadDetail look those VCardLog rows up again to reverse a transaction.
' Gift-certificate calls go through ProcAPICTK instead, which writes APIIN.txt, starts APICTK.EXE,
' polls apiout.txt through CheckAPICTKOUT and parses a fixed 16-character header in
' ReadAPICTK_Out. Every routine sends runtime errors to ErrorProc or ErrorSave and then resumes at
' the following statement, so a failing statement does not end the routine by itself.
Imports System.IO

Module bmDRADAVEX

    ''' <summary>
    ''' 查詢發票代號
    ''' </summary>
    ''' <param name="psPayType">付款方式</param>
    ''' <returns></returns>
    Public Function DRADAVEX_getOCheckServID(psPayType As String) As String
        ' Lets the cashier pick a department and then one of that department's employees from the
        ' remote database, and returns the pair as "department/employee". For example, department
        ' D01 and employee E123 give "D01/E123". Cancelling either pick returns the empty string
        ' assigned on entry.
        DRADAVEX_getOCheckServID = ""
        Dim cs As String, cnAP03 As FitsConnection, rsRd As FitsRS
        Dim B_DeptCode$, B_DeptName$, B_StaffCode$, B_StaffName$
        On Error GoTo EH

        Dim vServer$ = "192.168.1.72", vDatabase$ = "Switch", vUserID$ = "POS", vPassword$ = "YOUR_PASSWORD"
        ' Each of the three remote lookups in this module builds its own OLE DB connection string
        ' (SQLOLEDB provider, SQL login) and creates a fresh FitsConnection, so no connection is
        ' shared between calls.
        cs = "Provider=SQLOLEDB.1;" _
                & "Password=" & vPassword & ";" _
                & "Persist Security Info=True;User ID=" & vUserID & ";" _
                & "Initial Catalog=" & vDatabase & ";" _
                & "Data Source=" & vServer
        cnAP03 = New FitsConnection(cs)

        '--檢查是否有診所/部門設定資料
        vSQL = "select DEPARTMENT_CODE, DEPARTMENT_CNAME"
        vSQL &= " from eHRMS_Dept_POS"

        rsRd = cnAP03.Execute(vSQL)
        ' PickRST shows the rows to the cashier and, as used here, leaves the chosen code and name
        ' in B_DeptCode and B_DeptName. A False result means nothing was chosen, and the function
        ' then returns the empty string.
        If frmCombo.PickRST(rsRd, B_DeptCode, B_DeptName, _T("代碼", ""), _T("部門名稱", "")) = False Then
            '-- 無可選擇的客戶資料
            Exit Function
        End If

        vSQL = "select EMPLOYEE_NO, EMPLOYEE_CNAME"
        vSQL &= " from eHRMS_EMP_POS"
        ' The employee list is limited to the department picked above, so the two picks must
        ' happen in this order. QuotStr is what places the code inside the SQL string literal.
        vSQL &= " where DEPARTMENT_CODE = " & QuotStr(B_DeptCode)
        rsRd = cnAP03.Execute(vSQL)
        If frmCombo.PickRST(rsRd, B_StaffCode, B_StaffName, _T("代碼", ""), _T("員工名稱", "")) = False Then
            '-- 無可選擇的客戶資料
            Exit Function
        End If

        ' Only the two codes are joined. The names picked alongside them are shown to the cashier
        ' but are not part of the result.
        DRADAVEX_getOCheckServID = B_DeptCode & "/" & B_StaffCode

        Exit Function
EH:
        ' The handler logs under this routine's name and resumes at the statement after the
        ' failing one, so execution carries on rather than leaving the function.
        ErrorProc("DRADAVEX_getOCheckServID")
        Resume Next
    End Function

    ''' <summary>
    ''' Lets the cashier pick one company from Affiliated_CMY and returns its VAT_Number, the first
    ''' column of the pick; the name column is only shown. A cancelled or empty pick returns the
    ''' empty string. Connection setup and error handling follow DRADAVEX_getOCheckServID.
    ''' </summary>
    Public Function DRADAVEX_getCompanyID(psPayType As String) As String
        DRADAVEX_getCompanyID = ""
        Dim cs As String, cnAP03 As FitsConnection, rsRd As FitsRS
        Dim B_DeptCode$, B_DeptName$
        On Error GoTo EH

        Dim vServer$ = "192.168.1.72", vDatabase$ = "Switch", vUserID$ = "POS", vPassword$ = "YOUR_PASSWORD"
        cs = "Provider=SQLOLEDB.1;" _
                & "Password=" & vPassword & ";" _
                & "Persist Security Info=True;User ID=" & vUserID & ";" _
                & "Initial Catalog=" & vDatabase & ";" _
                & "Data Source=" & vServer
        cnAP03 = New FitsConnection(cs)

        '--檢查是否有診所/部門設定資料
        vSQL = "select VAT_Number, CMY_Name"
        vSQL &= " from Affiliated_CMY"

        rsRd = cnAP03.Execute(vSQL)
        ' Although the variables are named after departments, here they hold the company's VAT
        ' number and name, and only the VAT number is returned.
        If frmCombo.PickRST(rsRd, B_DeptCode, B_DeptName, _T("代碼", ""), _T("公司名稱", "")) = False Then
            '-- 無可選擇的客戶資料
            Exit Function
        End If

        DRADAVEX_getCompanyID = B_DeptCode

        Exit Function
EH:
        ErrorProc("DRADAVEX_getCompanyID")
        Resume Next
    End Function

    ''' <summary>
    ''' 藉由手機來查詢對應的卡號
    ''' </summary>
    ''' <param name="psMobile">手機號碼</param>
    ''' <returns></returns>
    Public Function DRADAVEX_QryCardNbr(psMobile As String, ByRef psCardNbr As String) As Boolean
        ' Looks up a member by exact mobile number in Member_Data. When at least one row matches,
        ' it copies the first row's card_nbr into psCardNbr and returns True. With no match it
        ' returns False and leaves psCardNbr as the caller passed it. This lookup uses a different
        ' server setting from the two picker functions above.
        DRADAVEX_QryCardNbr = False
        Dim cs As String, cnAP03 As FitsConnection, rsRd As FitsRS
        On Error GoTo EH
        Dim vServer$ = "192.168.1.48", vDatabase$ = "Switch", vUserID$ = "POS", vPassword$ = "YOUR_PASSWORD"
        cs = "Provider=SQLOLEDB.1;" _
                & "Password=" & vPassword & ";" _
                & "Persist Security Info=True;User ID=" & vUserID & ";" _
                & "Initial Catalog=" & vDatabase & ";" _
                & "Data Source=" & vServer
        cnAP03 = New FitsConnection(cs)


        vSQL = "select card_nbr, local_name, mobile, member_id "
        vSQL &= " from Member_Data"
        vSQL &= " where mobile = " & QuotStr(psMobile)
        rsRd = cnAP03.Execute(vSQL)
        If rsRd.EOF Then
            '-- 無資料
            Exit Function
        End If
        ' Appending the empty string turns the field into text, so in this pattern a null card_nbr
        ' becomes an empty string.
        psCardNbr = rsRd("card_nbr") & ""
        DRADAVEX_QryCardNbr = True
        Exit Function
EH:
        ErrorProc("DRADAVEX_QryCardNbr")
        Resume Next
    End Function

    ''' <summary>
    ''' Writes two JSON array files into C:\CTK that describe a cancelled check. S123Pay.txt carries
    ''' one payment entry whose amount is the check amount plus every point deduction on the check.
    ''' S123Product.txt carries a single product line for the check amount alone. A missing folder
    ''' exits before anything is touched, because the folder test runs before the deletions.
    ''' </summary>
    Public Sub WriteS123CancelFile(psCheckNo As String, psCheckAmt As Integer) ' 檔案位置 , 回傳資料
        On Error GoTo EH
        Dim wDir As String = "C:\CTK"
        Dim SumAmt As Decimal, savePayPoint As Integer, vPoint As Integer
        If Directory.Exists(wDir) = False Then Exit Sub
        Dim exportFilePath As String = AddBackslash(wDir) & "S123Pay.txt"
        Dim exportFilePath2 As String = AddBackslash(wDir) & "S123Product.txt"
        ' The old files are removed before the check number is even examined. Because of this, a
        ' call with an empty check number acts as a cleanup that leaves neither file behind.
        If FileExists(exportFilePath) = True Then IO.File.Delete(exportFilePath)
        If FileExists(exportFilePath2) = True Then IO.File.Delete(exportFilePath2)
        If psCheckNo = "" Then Exit Sub
        Dim rsOrderi As FitsRS, ItemName As String, TypeNo As String
        Dim Product_No As String, Amount_Of_Goods As Decimal, sum As Decimal, UnitPrice As Decimal
        Dim JsonData As String
        rsOrderi = FitsDB.goFC.Execute("")
        JsonData = ""
        ItemName = "" : Product_No = "" : TypeNo = "" : sum = 0 : UnitPrice = 0 : Amount_Of_Goods = 0
        SumAmt = 0 : savePayPoint = 0 : vPoint = psCheckAmt
        ' 先計算出健康幣兌換
        FitsDB.goFC.SQL = "select * from orderi where opdate is null  and refcheckno = " & QuotStr(psCheckNo) & " order by rno "
        rsOrderi = FitsDB.goFC.Execute("")
        Do While rsOrderi.EOF = False
            ItemName = rsOrderi("ItemName")
            ' Only lines named exactly 健康幣抵扣 contribute, each through Val of its Amt. Example: one
            ' such line with Amt 120 and psCheckAmt 380 gives savePayPoint 120.
            If ItemName = "健康幣抵扣" Then savePayPoint += Val(rsOrderi("Amt"))
            rsOrderi.MoveNext()
        Loop
        '扣抵的健康幣加回去
        Product_No = "01000000" : UnitPrice = vPoint + savePayPoint
        If JsonData <> "" Then JsonData = JsonData & ","
        JsonData = JsonData & "{" _
                & QuotDStr("tool_id") & ":" _
                & QuotDStr(Product_No) _
                & "," & QuotDStr("payment_amount") & ":" _
                & QuotDStr(UnitPrice) _
                & "}"
        ' The single object is wrapped in brackets and written with WriteText, in place of the
        ' file deleted at the start.
        If JsonData <> "" Then WriteText("[" & JsonData & "]", exportFilePath)
        ' ====產生產品資料
        JsonData = ""
        ' The product file describes one unit of the paid amount only, without the points.
        ' Continuing the example, it gets quantity 1, sum 380 and unit price 380 under product
        ' number 001, with the taxable flag "1".
        ItemName = "消費金額" : Amount_Of_Goods = 1 : sum = vPoint : UnitPrice = sum : Product_No = "001"
        If JsonData <> "" Then JsonData = JsonData & ","
        ' Keys and the taxable flag go through QuotDStr. Quantity, sum and unit price are
        ' concatenated directly, without QuotDStr.
        JsonData = JsonData & "{" _
                & QuotDStr("Product_no") & ":" _
                & QuotDStr(Product_No) _
                & "," & QuotDStr("Amount_of_goods") & ":" _
                & Amount_Of_Goods _
                & "," & QuotDStr("sum") & ":" _
                & sum _
                & "," & QuotDStr("Unit_price") & ":" _
                & UnitPrice _
                & "," & QuotDStr("Taxable") & ":" _
                & QuotDStr("1") _
             & "}"

        If JsonData <> "" Then WriteText("[" & JsonData & "]", exportFilePath2)

        Exit Sub
EH:
        ErrorProc(gPOSID & "_WriteS123CancelFile")
        Resume Next
    End Sub

    ''' <summary>
    ''' Asks the member service to void a check for a member card, then queries the member again to
    ''' show the remaining point balance and today's paid total. Both requests go through ProcCTK
    ''' with a 30-second timeout. An empty check number or card number skips both.
    ''' </summary>
    Public Sub CancelDataToS123(psCheckNo As String, psCheckAmt As String, psPointDiscount As String, psCardNo As String, psRedeemPoint As String,
                                psOPDate As String, psPOSID As String)
        On Error GoTo EH
        Dim APICTK As UDT_CTK
        Dim vMsg As String, txType$ = "N"
        If psCheckNo = "" Then Exit Sub
        If psCardNo = "" Then Exit Sub
        APICTK.TKAPID = "S123"
        APICTK.TxnType = "voidtxn "
        ' TKNo is one comma-joined record: card, amount, check number, operation date, the POS id
        ' twice, and the flag "N".
        APICTK.TKNo = psCardNo & "," & psCheckAmt & "," & psCheckNo & "," & psOPDate & "," & psPOSID & "," & psPOSID & "," & txType
        APICTK.CALL_TIME_OUT = 30
        If ProcCTK(APICTK) = False Then
            ' A failed void stops here only when CTK_RCode is something other than four spaces.
            ' With exactly four spaces, the failure is passed over and the member query below
            ' still runs.
            If APICTK.CTK_RCode <> "    " Then
                vMsg = APICTK.ErrorMsg & vbCrLf
                vMsg &= "帳單作廢後,發動健康幣返還與沖正失敗" & vbCrLf
                vMsg &= "請與資訊單位聯繫"
                frmMsg.ShowMsg(vMsg)
                Exit Sub
            End If
        End If
        APICTK.TKAPID = "S123"
        APICTK.TxnType = "vipquery"
        ' The same APICTK structure is reused: the API id, transaction type, TKNo and timeout are
        ' overwritten, and TKNo becomes the card number followed by ",C".
        APICTK.TKNo = psCardNo & ",C"
        APICTK.CALL_TIME_OUT = 30
        If ProcCTK(APICTK) = False Then
            frmMsg.ShowMsg(APICTK.ErrorMsg)
            Exit Sub
        End If
        Dim sPara As String()
        ' The reply is read by position. Field 3 is shown as the member name, field 1 as the
        ' member number, field 2 as the mobile and field 4 as the point balance. A reply with
        ' fewer than five fields raises an error, which the handler logs before resuming.
        sPara = Split(APICTK.RMSG, ",")
        vMsg = "會員 : " & sPara(3) & vbCrLf
        vMsg = vMsg & "會員編號 : " & sPara(1) & vbCrLf
        vMsg = vMsg & "手機號碼 : " & sPara(2) & vbCrLf & vbCrLf
        vMsg = vMsg & "退貨作業完成 " & vbCrLf & vbCrLf
        vMsg = vMsg & "健康幣餘額 : " & sPara(4) & vbCrLf
        ' Field 1 is also passed to getVIPDaySales, so the day total shown is for that member
        ' number.
        vMsg = vMsg & "當日消費付款金額 : " & getVIPDaySales(sPara(1)) & vbCrLf
        frmMsg.ShowMsg(vMsg)
        Exit Sub
EH:
        ErrorProc(gPOSID & "_CancelDataToS123")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the sum of CheckAmt over the open checks (opdate null) in OCHECK whose VIPNo
    ''' matches. An empty member number returns 0 without running a query.
    ''' </summary>
    Public Function getVIPDaySales(psVipNo As String) As Decimal
        On Error GoTo EH
        Dim myVal As Decimal = 0
        If psVipNo = "" Then Return 0
        Dim Rs As FitsRS
        Dim sQry As String
        Dim CheckAmt As Decimal

        sQry = "Select Sum(CheckAmt) as checkamt "
        sQry &= " From OCHECK "
        sQry &= " Where opdate is null "
        sQry &= "   and VIPNo = " & QuotStr(psVipNo)
        Rs = FitsDB.goFC.Execute(sQry)
        ' An aggregate query returns one row even when no check matches, so the usual no-match
        ' case arrives here as a row with a null sum. Appending "" turns that null into an empty
        ' string before ValFS converts it.
        If Rs.EOF Then
            getVIPDaySales = 0
            Exit Function
        End If
        CheckAmt = ValFS(Rs("checkamt") & "")
        getVIPDaySales = CheckAmt
        Exit Function
EH:
        ErrorProc("getVIPDaySales")
        Resume Next
    End Function

    ''' <summary>
    ''' Prepares a check for voiding by scanning its order lines and payment row and telling the
    ''' cashier which follow-up steps apply. A stored-value top-up line or a non-zero PayAmt2 leads,
    ''' after confirmation, to VoidVCardByCheck. Gift-certificate service types and point deductions
    ''' only produce messages. Declining the confirmation returns False; every other path that
    ''' reaches the end returns True, even when the card reversal reports failure.
    ''' </summary>
    Function DRADAVEXVoidCheckItem(psCheckNo As String) As Boolean
        DRADAVEXVoidCheckItem = False
        On Error GoTo EH
        Dim bCoin As Boolean = False, bCard As Boolean = False, bTK As Boolean = False, bCancel As Boolean = False
        Dim bCanVoid As Boolean = False, bPass As Boolean = False
        bCoin = False : bCard = False : bTK = False : bCancel = False : bPass = False
        Dim vMsg As String, rsOrderi As FitsRS, ItemName As String, ServType As String
        vMsg = psCheckNo
        vSQL = "Select ItemName, ServType FROM ORDERI "
        ' All order lines that refer to the check are read, including lines with an operation
        ' date. This differs from the open-line queries elsewhere in this module.
        vSQL &= "WHERE RefCheckNo = " & QuotStr(vMsg)
        rsOrderi = goFC.Execute(vSQL)
        Do While rsOrderi.EOF = False
            ItemName = rsOrderi("ItemName")
            Select Case ItemName
                Case "儲值卡加值"
                    bCard = True
                Case "健康幣抵扣"
                    bCoin = True
            End Select

            ServType = rsOrderi("ServType")
            Select Case ServType
                ' ServType T00Y and T00N mark the lines that trigger the manual gift-certificate
                ' reminder further down.
                Case "T00Y", "T00N"
                    bTK = True
            End Select
            rsOrderi.MoveNext()
        Loop
        vSQL = "Select * FROM OCHECK "
        vSQL &= "WHERE CheckNo = " & QuotStr(vMsg)
        rsOrderi = FitsDB.goFC.Execute(vSQL)
        ' A non-zero PayAmt2 is treated as a stored-value payment. Such a payment gets the refund
        ' prompt even when the check has no top-up line.
        If rsOrderi("PayAmt2") <> "0" Then bPass = True
        If bCard Or bPass Then
            ' The wording depends on the case. A top-up line asks for a top-up reversal. A
            ' stored-value payment alone asks for a refund and notes that earned points must be
            ' adjusted in the back office.
            If bCard Then
                vMsg = "有儲值卡加值, 請確定是否要發動儲值卡沖正(加值取消)作業, 請準備好手機 QRCode"
            Else
                vMsg = "有儲值卡付款作業, 請確定是否要發動儲值卡退貨作業, 請準備好手機 QRCode" & vbCrLf & vbCrLf
                vMsg &= "本次消費的健康幣積點取消作業請至後臺調整"
            End If
            ' Declining here returns False before the gift-certificate and point notices are
            ' shown.
            If frmSure.ShowMsg(vMsg, "", True) = False Then Exit Function
            If VoidVCardByCheck(psCheckNo) = False Then
                vMsg = "沖正失敗"
                frmMsg.ShowMsg(vMsg)
            End If
        End If
        If bTK Then
            vMsg = "有墨攻禮券, 完成作廢請手動取消墨攻禮券"
            frmMsg.ShowMsg(vMsg)
        End If
        If bCancel Then
            vMsg = "有TK禮券, 完成作廢後, 請至BHQ票券後台執行取銷作業"
            frmMsg.ShowMsg(vMsg)
        End If
        ' The point-deduction notice is informational: this routine sends no point reversal
        ' itself.
        If bCoin Then
            vMsg = "本交易有健康幣抵扣 , " & vbCrLf
            vMsg &= "系統將自動沖正加回抵扣的健康幣 , " & vbCrLf
            vMsg &= "因為本筆交易所產生的健康幣贈送也會取消, " & vbCrLf
            vMsg &= "如果有錯誤訊息出現, 可能是贈送的健康幣已經被使用無法沖正" & vbCrLf
            vMsg &= "請與後臺確認沖正餘額不足問題"
            frmMsg.ShowMsg(vMsg)
        End If
        ' bPass first marked a stored-value payment and is now reused as the result, forced to
        ' True for every path that gets this far.
        bPass = True

        DRADAVEXVoidCheckItem = bPass
        Exit Function
EH:
        ErrorProc("DRADAVEXVoidCheckItem")
        Resume Next
    End Function

    ''' <summary>
    ''' Reverses the stored-value card transaction recorded for a check. It takes the matching
    ''' VCardLog row, passes its Remark to ProcSVC as the retrieval reference, and returns True only
    ''' when ProcSVC succeeds. No matching row returns False silently. An empty Remark or a failed
    ''' ProcSVC call returns False after a message.
    ''' </summary>
    Private Function VoidVCardByCheck(psCheckNo As String) As Boolean
        Dim vcardlogRs As FitsRS, vMsg As String, sSVC_DIR As String
        Dim vRtn As Boolean = False
        Dim vRs As FitsRS, vValue As Object, SVCInfo As UDT_SVC_InData, SVCOutInfo As UDT_SVC_OutData, sTrunType As Object
        On Error GoTo EH
        '狀態參數
        If GetParamValue("SVC_DIR", sSVC_DIR) = False Then
            sSVC_DIR = ""
        Else
            sSVC_DIR = UCase(sSVC_DIR)
            If DirExists(sSVC_DIR) = False Then
                vMsg = "SVC_DIR參數設定錯誤, 目錄不存在:" & sSVC_DIR
                frmMsg.ShowMsg(vMsg)
            End If
        End If
        If GetParamValue("SVCTYPE", vValue) = False Then
            vValue = ""
        Else
            vValue = UCase(vValue)
        End If
        ' SQL gives AND precedence over OR, so the condition reads as (this check, type 81, remark
        ' without 作廢) OR (this check, type 86, remark without 作廢). When several rows qualify, only
        ' the first returned is used.
        vSQL = " Select * "
        vSQL &= " From VCardLog "
        vSQL &= " Where refCheckNo = " & QuotStr(psCheckNo)
        vSQL &= " and TxnType = '81' and Remark NOT LIKE '%作廢%' "
        vSQL &= " or refCheckNo = " & QuotStr(psCheckNo)
        vSQL &= " and TxnType = '86' and Remark NOT LIKE '%作廢%'"
        vRs = goFC.Execute(vSQL)

        ' With no qualifying row, vRtn stays False and no message is shown.
        If vRs.EOF Then
        Else
            sTrunType = vRs("TxnType") & ""
            SVCInfo.ROC = vRs("Remark") & ""
            ' The request always uses card type 82, the configured coupon id and this check
            ' number. The check number is copied into the output structure before the call.
            SVCInfo.CardType = "82"
            SVCInfo.CouponID = gvSVC_CouponID
            SVCInfo.CheckNo = psCheckNo
            SVCOutInfo.CheckNo = SVCInfo.CheckNo
            ' The original type picks the reversal type. A type-86 row is reversed with 85. Any
            ' other type found by this query, which in practice means 81, is reversed with 82.
            Select Case sTrunType
                Case "86"
                    SVCInfo.TransType = "85"
                Case "92", "93"
                    SVCInfo.TransType = "85"
                Case Else
                    SVCInfo.TransType = "82"

            End Select
            If SVCInfo.ROC = "" Then
                vMsg = "無調閱編號"
                frmMsg.ShowMsg(vMsg)
            ElseIf ProcSVC(SVCInfo, SVCOutInfo) = False Then
                vMsg = "沖正作業失敗!!"
                frmMsg.ShowMsg(vMsg)
            Else
                ' On success, the card number and remaining point balance returned by ProcSVC are
                ' written to the log rather than shown to the cashier.
                vMsg = "卡號: " & SVCOutInfo.CardNo & "=> 沖正, 點數餘額: " & SVCOutInfo.BalPoint
                WriteLog(vMsg)
                vRtn = True
            End If
        End If

        VoidVCardByCheck = vRtn
        Exit Function
EH:
        ErrorProc("VoidVCardByCheck")
        Resume Next
    End Function


    ''' <summary>
    ''' Returns True only when no open ORDERI line has type 989 with a non-zero quantity. Otherwise
    ''' it tells the cashier that a store-wide discount coupon is already applied and returns False,
    ''' so at most one such coupon is accepted. HIQbm_TotalDiscountCoupon looks for the same type
    ''' code.
    ''' </summary>
    Public Function DRADAVEX_CheckDiscoutRatio() As Boolean
        DRADAVEX_CheckDiscoutRatio = False
        On Error GoTo EH
        Dim rsOrderi As FitsRS, TypeNo As String
        Dim vMsg As String

        rsOrderi = goFC.Execute("")
        ' The query covers every open ORDERI line, not just the lines of one check.
        goFC.SQL = "select * from orderi where opdate is null  and typeno = '989' and QTY <> '0' "
        rsOrderi = goFC.Execute("")
        If rsOrderi.EOF Then
        Else
            vMsg = "已經有全館折扣類的票券, 無法重複使用"
            frmMsg.ShowMsg(vMsg)
            Exit Function
        End If
        DRADAVEX_CheckDiscoutRatio = True
        Exit Function
EH:
        ErrorProc("DRADAVEX_CheckDiscoutRatio")
        Resume Next
    End Function

    ''' <summary>
    ''' Redeems or reverses a coupon through ProcCTK and records the result. psTxnID travels in
    ''' LINE_PayInfo, and psPayinfo ("normal" or "cancel") travels in JKOS_PayInfo. psCTK is ByRef,
    ''' so the caller also receives the reply. A successful call returns True in any mode, but only
    ''' the two named modes write VCardLog rows, and a failed write is only logged.
    ''' </summary>
    Public Function DRADAVEX_CouponProcess(ByVal psCardNo As String, ByVal psCouponNo As String,
                                      ByVal psTicketQTY As String, ByRef psTxnID As String,
                                      ByVal psPayinfo As String, ByRef psCTK As UDT_CTK,
                                      ByVal psOld_RMM_TID As String) As Boolean
        '票券使用, 回傳填入ticketInfo , boolean:  True:成功, False:失敗
        On Error GoTo EH
        Dim vRtn As Boolean = False
        With psCTK
            ' The caller's structure receives the API id, COUPREDM, the card in TKNo, type "C",
            ' the coupon number, the quantity and a 30-second timeout.
            .TKAPID = "DRADAVEX2" : .TxnType = "COUPREDM"
            .TKNo = psCardNo
            .CALL_TIME_OUT = 30
            .TKType = "C"
            .LINE_CardNo = psCouponNo
            .Quantity = psTicketQTY
            .LINE_PayInfo = psTxnID
            .JKOS_PayInfo = psPayinfo
        End With
        Dim vMsg As String
        If ProcCTK(psCTK) = False Then
            frmMsg.ShowMsg(psCTK.ErrorMsg)
            Exit Function
        Else
            Dim sPara As String()
            ' Reply field 3 is used as the service-side transaction reference, both in the AP log
            ' text and in the VCardLog rows.
            sPara = Split(psCTK.RMSG, ",")
            Select Case psPayinfo
                Case "cancel"
                    vMsg = vbCrLf & _T("票券沖正完成: ") & vbCrLf & vbCrLf
                    vMsg &= psCTK.RMSG
                    frmMsg.ShowMsg(vMsg)
                    WriteAPLog(App.EXEName, _T("票券使用沖正完成"), psCouponNo & "\" & psCardNo & ":" & sPara(3))
                    ' A reversal needs two writes. The first is a new 票券沖正 row for the reversal
                    ' itself. The second is an UPDATE aimed at the original redemption identified
                    ' by psOld_RMM_TID, which HIQbm_VoidCheckItem takes from the TxnDept it
                    ' matched on.
                    If DRADAVEX_WriteVcardLog("票券沖正", psCardNo, psCouponNo, psTicketQTY, psTxnID, sPara(3), "ADD", sPara(3)) = False Then
                        WriteAPLog(App.EXEName, _T("沖正完成後寫入VcarLog 失敗"), psCouponNo & "\" & psCardNo)
                    End If
                    If DRADAVEX_WriteVcardLog("核銷沖正", psCardNo, psCouponNo, psTicketQTY, psTxnID, sPara(3), "UPDATE", psOld_RMM_TID) = False Then
                        WriteAPLog(App.EXEName, _T("沖正完成更新原交易VcarLog核銷資料失敗"), psCouponNo & "\" & psCardNo)
                    End If
                Case "normal"
                    WriteAPLog(App.EXEName, _T("票券核銷完成"), psCouponNo & "\" & psCardNo)
                    If DRADAVEX_WriteVcardLog("票券核銷", psCardNo, psCouponNo, psTicketQTY, psTxnID, sPara(3), "ADD", sPara(3)) = False Then
                        WriteAPLog(App.EXEName, _T("核銷完成後寫入VcarLog 失敗"), psCouponNo & "\" & psCardNo)
                    End If
            End Select
            vRtn = True
        End If


        DRADAVEX_CouponProcess = vRtn
        Exit Function
EH:
        ErrorProc("DRADAVEX_CouponProcess")
        Resume Next
    End Function

    ''' <summary>
    ''' Adds points to a member through a POINTADD request. With psFunctionType "沖正", it gives back
    ''' points from an earlier deduction. Only the "沖正" mode shows messages and writes VCardLog
    ''' rows; any other mode just returns the ProcCTK outcome. psRMM_TID identifies the original row
    ''' that the UPDATE write targets.
    ''' </summary>
    Public Function HIQbm_PointADD(psCardNo As String, psPointTxnID As String, psPointCode As String,
                                   psPointQTY As String, psExpireDate As String, psTxnID As String, ByRef psuCTK As UDT_CTK, ByRef psNote As String, psFunctionType As String, psRMM_TID As String) As Boolean
        ' 健康幣增加積點
        HIQbm_PointADD = False
        On Error GoTo EH
        Dim vMsg As String, sRMSG As String()
        psuCTK.LINE_PayInfo = ""
        With psuCTK
            .TKAPID = "DRADAVEX2" : .TxnType = "POINTADD"
            ' Layout: "C", card, point transaction id, point code, quantity, expiry, transaction
            ' id, note. HIQbm_VoidCheckItem passes the same new id in both id slots and a single
            ' dash as the note.
            .LINE_PayInfo = "C," & psCardNo & "," & psPointTxnID & "," & psPointCode & "," & psPointQTY & "," & psExpireDate & "," & psTxnID & "," & psNote
            .CALL_TIME_OUT = 30
        End With
        ' When the call fails outside the "沖正" mode, nothing is shown or logged and the function
        ' returns False.
        If ProcCTK(psuCTK) = False Then
            Select Case psFunctionType
                Case "沖正"
                    vMsg = vbCrLf & "健康幣沖正作業發動失敗" & vbCrLf & vbCrLf
                    vMsg &= "請重新操作, 錯誤訊息 : " & vbCrLf & vbCrLf
                    vMsg &= psuCTK.ErrorMsg
                    frmMsg.ShowMsg(vMsg)
                    WriteAPLog(App.EXEName, "沖正健康幣CTK錯誤", psRMM_TID & "\" & psCardNo)
            End Select
        Else
            Select Case psFunctionType
                Case "沖正"
                    vMsg = vbCrLf & " 健康幣沖正 : " & psPointQTY & vbCrLf & vbCrLf
                    vMsg &= " 健康幣沖正成功" & vbCrLf & vbCrLf
                    vMsg &= psuCTK.RMSG
                    frmMsg.ShowMsg(vMsg)
                    WriteAPLog(App.EXEName, _T("健康幣沖正成功"), psCardNo & "\" & psPointQTY)
                    sRMSG = Split(psuCTK.RMSG, ",")
                    ' The new row takes its transaction id from reply field 2 and its reference
                    ' from field 3. The UPDATE write reuses psPointTxnID and targets psRMM_TID. A
                    ' reply with fewer than four fields raises an error, which the handler logs
                    ' before resuming.
                    If DRADAVEX_WriteVcardLog("健康幣沖正", psCardNo, "DRADAVEXPoint001", psPointQTY, sRMSG(2), sRMSG(3), "ADD", sRMSG(3)) = False Then
                        WriteAPLog(App.EXEName, _T("健康幣沖正完成後寫入VcarLog 失敗"), psCardNo & "\" & psPointQTY)
                    End If
                    If DRADAVEX_WriteVcardLog("健康幣沖正", psCardNo, "DRADAVEXPoint001", psPointQTY, psPointTxnID, sRMSG(3), "UPDATE", psRMM_TID) = False Then
                        WriteAPLog(App.EXEName, _T("沖正完成更新原交易VcarLog核銷資料失敗"), psRMM_TID & "\" & psPointQTY)
                    End If
            End Select
            HIQbm_PointADD = True
        End If
        Exit Function
EH:
        ErrorProc("DRADAVEX_PointCancel")
        Resume Next
    End Function

    Public Function DRADAVEX_PointRedeem(psCardNo As String, psPoint_Code As String, psTransactionType As String,
                                psRedeemUnit As String, psQuantity As String, psNote As String, ByRef psuCTK As UDT_CTK, ByRef psTxnID As String) As Boolean

        '留在外面的不會動
        psTxnID = Format(Now, "yyMMddHHmmss")
        ' Deducts points from a member through a POINTRED request and logs the deduction in
        ' VCardLog. psTxnID has just been replaced by the current time as yyMMddHHmmss, a 12-digit
        ' value with one-second resolution, and is handed back to the caller. A failed call shows
        ' the error and raw reply and returns False.
        DRADAVEX_PointRedeem = False
        On Error GoTo EH
        Dim vMsg As String, sRMSG As String()
        psuCTK.LINE_PayInfo = ""
        With psuCTK
            .TKAPID = "DRADAVEX2" : .TxnType = "POINTRED"
            ' Layout: "C", card, id, point code, the same id again, transaction type, redeem unit,
            ' quantity, note. HIQbm_FullCoinRedeem passes "normal", "point" and a dash in the
            ' three descriptive slots.
            .LINE_PayInfo = "C," & psCardNo & "," & psTxnID & "," & psPoint_Code & "," & psTxnID & "," & psTransactionType & "," & psRedeemUnit & "," & psQuantity & "," & psNote
            .CALL_TIME_OUT = 30
        End With
        If ProcCTK(psuCTK) = False Then
            vMsg = vbCrLf & " 健康幣抵扣失敗" & vbCrLf & vbCrLf
            vMsg &= psuCTK.ErrorMsg & vbCrLf & vbCrLf
            vMsg &= psuCTK.RMSG
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("健康幣兌換失敗"), psCardNo & "\" & psQuantity)
        Else
            vMsg = vbCrLf & " 健康幣抵扣 : " & psQuantity & vbCrLf & vbCrLf
            vMsg &= " 健康幣抵扣成功" & vbCrLf & vbCrLf
            vMsg &= psuCTK.RMSG
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("健康幣兌換成功"), psCardNo & "\" & psQuantity)
            ' 這邊要增加 vCardLog
            sRMSG = Split(psuCTK.RMSG, ",")
            ' The deduction row stores the fixed point code together with reply fields 2 and 3.
            ' HIQbm_VoidCheckItem later finds this row by TxnType 健康幣抵扣 when it reverses the
            ' deduction.
            If DRADAVEX_WriteVcardLog("健康幣抵扣", psCardNo, "DRADAVEXPoint001", psQuantity, sRMSG(2), sRMSG(3), "ADD", sRMSG(3)) = False Then
                WriteAPLog(App.EXEName, _T("健康幣抵扣完成後寫入VcarLog 失敗"), psCardNo & "\" & psQuantity)
            End If
            DRADAVEX_PointRedeem = True
        End If
        Exit Function
EH:
        ErrorProc("DRADAVEX_PointRedeem")
        Resume Next
    End Function
    ''' <summary>
    ''' Uploads a closed check's item detail for member point accrual. It collects the invoice
    ''' number and amount, a payment label, one entry per non-empty item group, and the service
    ''' charge and discount. It asks DRADAVEX_CustTypeQuery for the member type and sends everything
    ''' as one UPLOADTX request. A successful upload is logged in VCardLog so HIQbm_VoidUploadDetail
    ''' can cancel it; a check with no non-zero group sends nothing and still returns True.
    ''' </summary>
    Public Function HIQbm_UploadDetail(psRec As OCHECK, psTxnAmt As String, psTxnPoint As String) As Boolean
        '--上傳交易明細
        HIQbm_UploadDetail = False
        On Error GoTo EH
        Dim vMsg As String, psItem As String = ""
        Dim psTxnID As String
        Dim B_Count As Integer
        Dim rsOrderi As FitsRS
        Dim B_StaffPos As String, vSplit As String(), sItem As String, sItemNo As String
        Dim TypeNo As String
        Dim sService As String = psRec.Service, sDiscount As String = psRec.Discount
        Dim rsMenuItem As FitsRS
        Dim vPayType As String, vInvNo As String, vInvAmt As String, vCardSerialNo As String = ""
        rsOrderi = goFC.Execute("")
        goFC.SQL = "select * from INVOICE where CheckNo = " & QuotStr(psRec.CheckNo)
        rsOrderi = goFC.Execute("")
        ' Without an invoice, the number is empty and the amount is "0", and both still take their
        ' positions in the request.
        If rsOrderi.EOF = False Then
            vInvNo = rsOrderi("InvNo")
            vInvAmt = rsOrderi("InvAmt")
        Else
            vInvNo = ""
            vInvAmt = "0"
        End If

        ' PayType maps to a label: empty means cash, "1" means credit card, and any other value
        ' means other.
        Select Case psRec.PayType
            Case ""
                vPayType = "現金"
            Case "1"
                vPayType = "信用卡"
            Case Else
                vPayType = "其他"

        End Select
        Dim rsOrderiICO As FitsRS, ItemName As String, ItemCode As String, Price As Decimal
        rsOrderiICO = goFC.Execute("")
        ' Lines are grouped by name, code, type and price, so quantities of the same item add up.
        ' A group whose quantities cancel to zero is skipped below and does not count towards
        ' isPass.
        goFC.SQL = "select itemname, sum(Qty) as SumQty, itemcode, typeno, price from orderi where opdate is null  and refcheckno = " & QuotStr(psRec.CheckNo) & " group by itemname, itemcode, typeno, price"
        rsOrderiICO = goFC.Execute("")
        Dim isPass As String = "N"
        Dim itemRemark As String = "", itemSerialNo As String
        B_Count = 0
        Dim iTxnPoint As Integer
        iTxnPoint = ValFS(psTxnPoint)
        Do While rsOrderiICO.EOF = False
            If rsOrderiICO("sumqty") = 0 Then
                rsOrderiICO.MoveNext()
            Else
                isPass = "Y"
                ' For the 5000-face gift item, the price is subtracted from the points once per
                ' group, whatever the summed quantity. For example, 6000 points with one such
                ' group priced 5000 leaves 1000.
                If rsOrderiICO("ItemName") = "HiQ禮物券(5000面額)" Then
                    iTxnPoint = iTxnPoint - ValFS(rsOrderiICO("price"))
                End If
                rsMenuItem = goFC.Execute("")
                ' Only menu items whose remark contains at least three slashes are matched. The
                ' serial number sent is the fourth slash-separated part of that remark.
                goFC.SQL = "SELECT ItemName, ItemCode, remark FROM MENUITEM where itemname =" & QuotStr(rsOrderiICO("Itemname")) & " and remark like '%/%/%/%'"
                rsMenuItem = goFC.Execute("")
                If rsMenuItem.EOF = False Then
                    If rsMenuItem("remark") = "" Then
                        itemSerialNo = "-"
                    Else
                        vSplit = Split(rsMenuItem("remark"), "/")
                        ' UBound 3 means exactly four parts. "a/b/c/S9" yields S9, "a/b/c/" yields
                        ' "-", and a remark with five parts also yields "-".
                        If UBound(vSplit) = 3 Then
                            If vSplit(3) = "" Then
                                itemSerialNo = "-"
                            Else
                                itemSerialNo = vSplit(3)
                            End If
                        Else
                            itemSerialNo = "-"
                        End If
                    End If
                Else
                    itemSerialNo = "-"
                End If
                If rsOrderiICO("SumQty") = "0" Then
                Else
                    ' B_Count counts the groups already emitted, so "@" separates entries from the
                    ' second one onward. Each entry is name|serial|type|price|price|summed
                    ' quantity.
                    If B_Count > 0 Then psItem = psItem & "@"
                    psItem = psItem _
                    & rsOrderiICO("ItemName") _
                    & "|" & itemSerialNo _
                    & "|" & rsOrderiICO("TypeNo") _
                    & "|" & rsOrderiICO("Price") _
                    & "|" & rsOrderiICO("Price") _
                    & "|" & rsOrderiICO("SumQty")
                End If
                rsOrderiICO.MoveNext()
                B_Count += 1
            End If
        Loop
        '加入服務費
        If sService <> "0" Then
            psItem = psItem _
                & "@" & "服務費" _
                & "|" & "service" _
                & "|" & "0" _
                & "|" & sService _
                & "|" & sService _
                & "|" & "1"
        End If
        '加入折扣
        If sDiscount <> "0" Then
            sDiscount = "-" & sDiscount
            psItem = psItem _
                & "@" & "總價折扣" & "|" _
                & "Discount" _
                & "|" & "0" _
                & "|" & sDiscount _
                & "|" & sDiscount _
                & "|" & "1"
        End If
        Dim httpResult As String
        Dim i As Integer
        Dim vVipType As String
        ' A non-empty member type tag sets the uploaded points to 0; otherwise the points computed
        ' above are sent. If the type query fails, the ctk.exe process is ended, the cashier is
        ' told, and the query runs once more. A second failure uploads as an ordinary member with
        ' the computed points.
        If DRADAVEX_CustTypeQuery(psRec.VIPNO, vVipType) = True Then
            If vVipType <> "" Then
                iTxnPoint = 0
                ' The header both starts and ends with a comma. Its fields are: member, check,
                ' "normal", invoice number, an empty card serial, invoice amount, psTxnAmt,
                ' points, payment label and an empty remark. The item list follows directly after
                ' it.
                psTxnID = "," & psRec.VIPNO & "," & psRec.CheckNo & ",normal," & vInvNo & "," & vCardSerialNo & "," & vInvAmt & "," & psTxnAmt & "," & iTxnPoint & "," & vPayType & "," & itemRemark & ","
            Else
                psTxnID = "," & psRec.VIPNO & "," & psRec.CheckNo & ",normal," & vInvNo & "," & vCardSerialNo & "," & vInvAmt & "," & psTxnAmt & "," & iTxnPoint & "," & vPayType & "," & itemRemark & ","
            End If
        Else
            Shell("taskkill /F /IM ctk.exe ", AppWinStyle.Hide)
            httpResult = vbCrLf & _T("查詢會員類別失敗, 按下確定系統再查一次")
            frmMsg.ShowMsg(httpResult)
            If DRADAVEX_CustTypeQuery(psRec.VIPNO, vVipType) = True Then
                If vVipType <> "" Then
                    iTxnPoint = 0
                    psTxnID = "," & psRec.VIPNO & "," & psRec.CheckNo & ",normal," & vInvNo & "," & vCardSerialNo & "," & vInvAmt & "," & psTxnAmt & "," & iTxnPoint & "," & vPayType & "," & itemRemark & ","
                Else
                    psTxnID = "," & psRec.VIPNO & "," & psRec.CheckNo & ",normal," & vInvNo & "," & vCardSerialNo & "," & vInvAmt & "," & psTxnAmt & "," & iTxnPoint & "," & vPayType & "," & itemRemark & ","
                End If
            Else
                httpResult = vbCrLf & _T("查詢會員類別失敗, 將以一般會員方式上傳交易明細")
                frmMsg.ShowMsg(httpResult)
                psTxnID = "," & psRec.VIPNO & "," & psRec.CheckNo & ",normal," & vInvNo & "," & vCardSerialNo & "," & vInvAmt & "," & psTxnAmt & "," & iTxnPoint & "," & vPayType & "," & itemRemark & ","
            End If
        End If
        Dim StoreID As String, StoreIDS As String
        ' The store codes depend only on gPOSID: 001 gives B002/WS02, 002 gives B001/WS01, and any
        ' other id gives 0000/WS00. They are appended after the item list.
        If gPOSID = "001" Then
            StoreID = "B002" : StoreIDS = "WS02"
        ElseIf gPOSID = "002" Then
            StoreID = "B001" : StoreIDS = "WS01"
        Else
            StoreID = "0000" : StoreIDS = "WS00"
        End If
        Dim APICTK As UDT_CTK
        With APICTK
            .TKAPID = "DRADAVEX2" : .TxnType = "UPLOADTX"
            .CALL_TIME_OUT = 30
            .TKType = "C"
            .LINE_PayInfo = psTxnID & psItem & "," & StoreID & "," & StoreIDS
        End With
        Dim sPara1() As String
        ' isPass is "Y" once any group had a non-zero summed quantity. Without such a group, no
        ' request is sent.
        If isPass = "Y" Then
            If ProcCTK(APICTK) = False Then
                frmMsg.ShowMsg(APICTK.ErrorMsg)
                WriteAPLog(App.EXEName, _T("CTK上傳交易明細失敗"), psRec.CheckNo & "\" & psRec.VIPNO)
                Exit Function
            End If
            sPara1 = Split(APICTK.RMSG, ",")
            ' The upload is logged with the member, the check number as the third argument, the
            ' invoice number, reply field 3 and the invoice amount. HIQbm_VoidUploadDetail finds
            ' this row again by Cardno equal to the check number and TxnType 上傳交易明細.
            If DRADAVEX_WriteVcardLog("上傳交易明細", psRec.VIPNO, psRec.CheckNo, "", vInvNo, sPara1(3), "ADD", "", vInvAmt) = False Then
                WriteAPLog(App.EXEName, _T("上傳交易明細失敗"), vInvNo & "\" & psRec.CheckNo & ":" & vInvAmt & ":" & sPara1(3))
            End If
            httpResult = vbCrLf & _T("CTK上傳會員交易明細成功")
            frmMsg.ShowMsg(httpResult)
            WriteAPLog(App.EXEName, _T("CTK上傳交易明細成功"), psRec.CheckNo & "\" & psRec.VIPNO)
        Else
            httpResult = vbCrLf & _T("無內容帳單, 不用上傳明細")
            frmMsg.ShowMsg(httpResult)
        End If
        HIQbm_UploadDetail = True
        Exit Function
EH:
        ErrorProc("HIQbm_UploadDetail")
        Resume Next
    End Function

    ''' <summary>
    ''' Pulls the card number and an optional coupon number from scanned QR text. It splits the text
    ''' on double quotes and takes tokens at fixed positions, so the result depends entirely on the
    ''' field order of the scanned text. At least 28 tokens give card token 23 and coupon token 27.
    ''' Exactly 25 tokens give the card only, with an empty coupon. Any other count, for example 27,
    ''' shows a rescan message and returns False.
    ''' </summary>
    Public Function DRADAVEX_ParseJSON(sQRCode As String, ByRef psCardNo As String, ByRef psCouponNo As String) As Boolean
        DRADAVEX_ParseJSON = False
        On Error GoTo EH
        Dim vMsg As String
        Dim vSplit As String()
        vSplit = Split(sQRCode, Chr(34))
        If UBound(vSplit) > 26 Then
            psCardNo = vSplit(23)
            psCouponNo = vSplit(27)
        Else
            If UBound(vSplit) = 24 Then
                psCardNo = vSplit(23)
                psCouponNo = ""
            Else
                vMsg = "條碼格式錯誤, 請重新掃描手機條碼"
                frmMsg.ShowMsg(vMsg)
                Exit Function
            End If
        End If
        DRADAVEX_ParseJSON = True
        Exit Function
EH:
        ErrorProc("DRADAVEX_ParseJSON")
        Resume Next
    End Function

    ''' <summary>
    ''' 依手機號碼, 查詢VIP 資料
    ''' </summary>
    ''' <param name="psMobile">消費者會員手機號碼</param>
    ''' <param name="psTags">消費者會員類別TAG</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' C01|C02|C03|C04
    ''' C01:  海鑽
    ''' C02:  水鑽
    ''' C03:  鑽石
    ''' C04:  白金
    ''' </remarks>
    Public Function DRADAVEX_NVQuery(psMobile As String, ByRef psCardNbr As String, psType As String, ByRef psTags As String) As Boolean
        DRADAVEX_NVQuery = False
        On Error GoTo EH
        AP03.fmAP03.Enabled = False
        Dim vMsg As String
        Dim sPara As String()
        Dim CTK As UDT_CTK, CTKQry As UDT_CTK
        Dim vCardNo As String = psCardNbr
        With CTK
            .TKAPID = "DRADAVEX2" : .TxnType = "VIPQUERY"
            .TKNo = psMobile
            .CALL_TIME_OUT = 30
            .TKType = psType
        End With

        Dim Rs As FitsRS
        If ProcCTK(CTK) = False Then

            Dim vStr As String()
            vStr = Split(CTK.RMSG, ",")
            ' On a failed query, a reply whose first field is C01 still produces a tier notice
            ' instead of the error text.
            If vStr(0) = "C01" Then
                vMsg = vbCrLf & _T("本會員為海鑽石會員")
                frmMsg.ShowMsg(vMsg)
            Else
                frmMsg.ShowMsg(CTK.ErrorMsg)
                frmMsg.ShowMsg(CTK.RMSG)
            End If
            GoTo EXT
        Else
            ' The helper process is ended after a successful query. DRADAVEX_CustTypeQuery and
            ' HIQbm_UploadDetail take the same step.
            Shell("taskkill /F /IM ctk.exe ", AppWinStyle.Hide)
            sPara = Split(CTK.RMSG, ",")
            psCardNbr = sPara(3)
            Dim vDiff As String
            Select Case sPara(0)
                Case "C01"
                    ' The shortfall is field 9 minus field 12, that is, the upgrade threshold less
                    ' the spending in the current tier. For example, 30000 and 12000 give 18000.
                    vDiff = ValFS(sPara(9)) - ValFS(sPara(12))
                    vMsg = _T("會員 : ") & sPara(6) & vbCrLf
                    vMsg = vMsg & _T("會員編號 : ") & sPara(3) & vbCrLf
                    vMsg = vMsg & _T("手機號碼 : ") & sPara(2) & vbCrLf
                    vMsg = vMsg & _T("會員生日 : ") & sPara(5) & vbCrLf & vbCrLf
                    vMsg = vMsg & _T("目前會員資格 : ") & sPara(7) & vbCrLf
                    vMsg = vMsg & _T("升階會員資格 : ") & sPara(8) & vbCrLf
                    vMsg = vMsg & _T("目前本階消費金額 : ") & sPara(12) & vbCrLf
                    vMsg = vMsg & _T("升階滿額金額 : ") & sPara(9) & vbCrLf
                    vMsg = vMsg & _T("尚餘金額才可升級 : ") & vDiff & vbCrLf & vbCrLf
                    vMsg = vMsg & _T("點數類型 : ") & sPara(10) & vbCrLf
                    vMsg = vMsg & _T("點數餘額 : ") & sPara(11) & vbCrLf
                    vMsg = vMsg & _T("會員標記 : ") & sPara(13)
                    psTags = sPara(13)

                    fmAP03.lblVipNo.Tag = sPara(11)
            End Select
            DRADAVEX_NVQuery = True
            ' A False result from the dialog, whose buttons read 離開 and 查詢票券, starts the coupon
            ' listing. The True flag has already been set, so nothing that happens in the listing
            ' changes the result.
            If frmSure.ShowMsg(vMsg, "", "Y", "離開", "查詢票券") = False Then
                vMsg = vbCrLf & "查詢時間會依照票券數量而延長," & vbCrLf & vbCrLf
                vMsg &= "超過30張以上大約15-25秒," & vbCrLf & vbCrLf
                vMsg &= "螢幕將會暫時被鎖住, 並非當掉," & vbCrLf & vbCrLf
                vMsg &= "請耐心等候查詢結果"
                frmMsg.ShowMsg(vMsg)
                AP03.fmAP03.Enabled = False

                Dim vInPoint As Integer, vRcard'VIP身份為金鑽以上者，其優惠券以（原預計之消費點數震推點數）計算後判斷其可轉換之優惠券
                Dim yInPoint As Double, lRMSG As String()
                Dim lOut As New List(Of String)
                Dim lHead As String, LData As String
                Dim LUseless As String(), LSplite As String(), LExp As String
                lHead = "券名稱|到期日|可換數|券號|兌換商品|折扣比例|兌換方式|券號"
                With CTKQry
                    .TKAPID = "DRADAVEX2" : .TxnType = "COUPONQY"
                    .TKNo = psMobile
                    .CALL_TIME_OUT = 30
                    .TKType = psType
                    .StoreNo = "0"
                End With

                ' Coupons arrive in pages. StoreNo starts at "0" as a cursor, each reply's field 2
                ' becomes the next cursor, and paging stops when that field is "-". A failed page
                ' ends the listing and jumps to EXT.
                Do While CTKQry.StoreNo <> "-"
                    If ProcCTK(CTKQry) = False Then
                        frmMsg.ShowMsg(CTKQry.ErrorMsg)
                        GoTo EXT
                    End If
                    lRMSG = Split(CTKQry.RMSG, ",")
                    ' Entries start at field 3 and are pipe-separated. Part 3 is cut to its first
                    ' 10 characters as the expiry, and part 7 is split on "@" into the redeemable
                    ' product and the discount ratio. Together they give eight tab-separated
                    ' columns in the order of lHead.
                    For i As Integer = 3 To UBound(lRMSG)
                        LUseless = Split(lRMSG(i), "|")
                        Dim vResult As String
                        LExp = Mid(LUseless(3), 1, 10)
                        LSplite = Split(LUseless(7), "@")
                        vResult = LUseless(0) & vbTab & LExp & vbTab & LUseless(2) & vbTab & LUseless(6) & vbTab & LSplite(0) & vbTab & LSplite(1) & vbTab & LUseless(1) & vbTab & LUseless(6)
                        lOut.Add(vResult)
                    Next
                    CTKQry.StoreNo = lRMSG(2)
                Loop
                Dim sItemList As New frmSelect
                sItemList.ShowList(lOut, lHead, App.EXEName)
            End If

            ' This write runs after any successful member query, whether or not coupons were
            ' listed, and uses reply fields 3 and 4.
            If DRADAVEX_WriteVcardLog("中介會員", sPara(3), sPara(4), "", "", "中介", "ADD") = False Then
                WriteAPLog(App.EXEName, _T("寫入中介會員號碼失敗"), sPara(3) & "\" & sPara(4))
            End If
        End If

EXT:
        AP03.fmAP03.Enabled = True
        Exit Function
EH:
        ErrorProc("DRADAVEX_NVQuery")
        Resume Next
    End Function


    ''' <summary>
    ''' Warns about each unused discount item of type 97, telling the cashier to pick a qualifying
    ''' product or reverse the coupon. It never blocks and returns True after the loop.
    ''' </summary>
    Public Function HIQbm_DiscountItemCheck()
        HIQbm_DiscountItemCheck = False
        On Error GoTo EH
        Dim vMsg As String
        For Each lItem As DiscountItem In fmPromo.NotUseItemList
            Select Case lItem.TypeNo
                Case "97"
                    vMsg = vbCrLf & vbCrLf
                    vMsg &= " 票券 : " & lItem.ItemName & vbCrLf & vbCrLf
                    vMsg &= " 尚未點選符合條件的品項" & vbCrLf & vbCrLf
                    vMsg &= " 請於結帳付款前輸入品項, 或是沖正票券"
                    frmMsg.ShowMsg(vMsg)
            End Select
        Next
        HIQbm_DiscountItemCheck = True
        Exit Function
EH:
        ErrorProc("HIQbm_DiscountItem")
        Resume Next
    End Function


    ''' <summary>
    ''' Computes the discount for a store-wide coupon, meaning an unused item of type 989 with
    ''' non-zero quantity. The rate comes from the first four characters of the coupon title: 全館九折
    ''' gives 0.1 and 全館八折 gives 0.2. Returns True, with name, amount and note, only when such a
    ''' coupon is present. When there are several, the last one wins.
    ''' </summary>
    Public Function HIQbm_TotalDiscountCoupon(ByRef psItemName As String, ByRef psDisountAmt As Integer, ByRef psItemNote As String) As Boolean
        '2019-03-15 改成全館折扣 100
        HIQbm_TotalDiscountCoupon = False
        On Error GoTo EH
        Dim vMsg As String, vAmt As Integer = 0, vDiscount As Integer, vTitle As String, vName As String
        Dim vRemark As String, vPass As String
        Dim vCount As Object
        For Each lItem As DiscountItem In fmPromo.NotUseItemList
            ' A coupon needs both type 989 and a non-zero quantity. Every other item, including a
            ' 989 item with zero quantity, goes into the base.
            If lItem.TypeNo = "989" And lItem.Qty <> "0" Then
                vPass = "Y"
                vTitle = lItem.ItemName
                vName = Mid(lItem.ItemName, 1, 4)
                vRemark = lItem.ItemNote
                Select Case vName
                    Case "全館九折"
                        vCount = 0.1
                    Case "全館八折"
                        vCount = 0.2
                End Select
            Else
                ' Only items with a positive Amt are added to the base. For example, items of 350
                ' and 280 give a base of 630.
                If ValFS(lItem.Amt) > 0 Then vAmt += ValFS(lItem.Amt)
            End If
        Next
        If vPass = "Y" Then
            ' Continuing the example, 630 × 0.1 gives -63. Assigning the result to the Integer
            ' rounds it to a whole number, so a base of 635 at 0.1 gives -64.
            vDiscount = -1 * (vAmt * vCount)
            vMsg = vbCrLf & _T("有全館折扣票券 : ") & vTitle & vbCrLf
            vMsg = vMsg & _T("折扣金額為 : ") & vDiscount
            frmMsg.ShowMsg(vMsg)
            psItemName = vTitle
            psDisountAmt = vDiscount
            psItemNote = vRemark
            HIQbm_TotalDiscountCoupon = True
        End If
        Exit Function
EH:
        ErrorProc("HIQbm_DiscountItem")
        Resume Next
    End Function

    ''' <summary>
    ''' Buys coupons for the current member. It makes sure a member is loaded, confirms the
    ''' quantity, finds the coupon code from its menu item, sends a COUPSEND request and logs one
    ''' VCardLog row per issued coupon. On success, the ByRef parameters return the member number,
    ''' reply field 4 as the transaction id and reply field 5, the pipe-separated coupon list.
    ''' </summary>
    Public Function HIQbm_CouponSend(ByRef psItemName As String, psCoupQty As String, ByRef psCardNo As String,
                                     ByRef psRMM_TID As String, ByRef psCoupon_NO As String) As Boolean
        HIQbm_CouponSend = False
        On Error GoTo EH
        Dim CTK As UDT_CTK
        ' When no member is loaded, the cashier is told. The member-number button is clicked in
        ' every case so the lookup runs, and the function gives up only if the label is still
        ' empty afterwards.
        If fmAP03.lblVipNo.Text = "" Then
            Dim sqry As String = _T("請先輸入會員資料")
            frmMsg.ShowMsg(sqry)
        End If
        fmAP03.cmdVipNo.PerformClick()
        If fmAP03.lblVipNo.Text = "" Then Exit Function
        Dim vMsg As String
        '2025-06-16 更新連續發送的邏輯, 改成購買十張
        vMsg = vbCrLf & _T("將發動連續發送票券 : ") & psItemName & " 數量 : " & psCoupQty & _T("張") & vbCrLf & vbCrLf
        vMsg &= _T("請確認是否繼續 ? ")
        ' Declining the confirmation returns False before any lookup or request is made.
        If frmSure.ShowMsg(vMsg, "", True) = False Then Exit Function

        Dim rsMenuItem As FitsRS, sRemark() As String, posCode As String
        vSQL = "Select * from menuitem " _
            & " where " _
            & " typeno = '119' and" _
            & " itemname = " & QuotStr(psItemName)
        rsMenuItem = goFC.Execute(vSQL)
        ' Only type-119 menu items are considered, and the coupon code is the first
        ' slash-separated part of the item's Remark. If no item matches, the purchase ends before
        ' any request is sent.
        If rsMenuItem.EOF = False Then
            sRemark = Split(rsMenuItem("Remark"), "/")
            posCode = sRemark(0)
        Else
            vMsg = vbCrLf & _T("找不到購買票券對應的設定") & vbCrLf & vbCrLf
            vMsg &= _T("請與資訊部門聯繫")
            frmMsg.ShowMsg(vMsg)
            Exit Function
        End If

        ' The transaction id is the current time as yyMMddHHmmss. The same pattern builds the new
        ' ids in the void and cancel routines below.
        Dim txnID As String = Format(Now, "yyMMddHHmmss")
        With CTK
            .TKAPID = "DRADAVEX2" : .TxnType = "COUPSEND"
            .LINE_PayInfo = "C," & fmAP03.lblVipNo.Text & "," & txnID & "," & posCode & "," & psCoupQty
            .CALL_TIME_OUT = 30
        End With
        Dim sPara() As String
        If ProcCTK(CTK) = False Then
            vMsg = vbCrLf & _T("票券購買 失敗") & vbCrLf & vbCrLf
            vMsg &= CTK.ErrorMsg & vbCrLf & vbCrLf
            vMsg &= CTK.RMSG
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("票券購買失敗"), fmAP03.lblVipNo.Text & "\" & psItemName & ":" & posCode)
            Exit Function
        Else
            vMsg = vbCrLf & _T("票券購買 : ") & psItemName & vbCrLf & vbCrLf
            vMsg &= _T("購買成功") & vbCrLf & vbCrLf
            vMsg &= CTK.RMSG
            frmMsg.ShowMsg(vMsg)
            sPara = Split(CTK.RMSG, ",")
            WriteAPLog(App.EXEName, _T("票券購買成功"), fmAP03.lblVipNo.Text & "\" & sPara(5) & ":" & sPara(4))
            '2025-06-16 購次十張-修改
            Dim lCoupon As String() = Split(sPara(5), "|")
            ' Field 5 lists the issued coupons separated by "|", and one row is written for each i
            ' from 0 to the quantity minus 1. For example, quantity 3 and "A|B|C" write rows for
            ' A, B and C, each with quantity "1".
            For i As Double = 0 To Val(psCoupQty) - 1
                If DRADAVEX_WriteVcardLog("票券購買", fmAP03.lblVipNo.Text, lCoupon(i), "1", sPara(2), sPara(4), "ADD") = False Then
                    WriteAPLog(App.EXEName, _T("票券買完成後寫入VcarLog 失敗"), fmAP03.lblVipNo.Text & "\" & psItemName & ":" & posCode & sPara(4))
                End If
            Next

            psCardNo = fmAP03.lblVipNo.Text
            psRMM_TID = sPara(4)
            psCoupon_NO = sPara(5)
            HIQbm_CouponSend = True
        End If
        Exit Function
EH:
        ErrorProc("HIQbm_CouponSend")
        Resume Next
    End Function

    ''' <summary>
    ''' Reverses a coupon purchase with a COUPVOID request built from the card, a new time-based id
    ''' and the coupon number. On success it writes a reversal row and then an UPDATE aimed at
    ''' psRMMTID. HIQbm_VoidCheckItem passes the original purchase row's TxnDept as psRMMTID. A
    ''' failed write is only logged.
    ''' </summary>
    Public Function HIQbm_CouponSendCancel(psCardNo As String, psCoupon_NO As String, ByRef psRMMTID As String) As Boolean
        ' 2017-03-10 票券銷售發動
        HIQbm_CouponSendCancel = False
        On Error GoTo EH
        Dim CTK As UDT_CTK
        Dim vMsg As String
        Dim sPara As String()
        Dim txnID As String = Format(Now, "yyMMddHHmmss")
        With CTK
            .TKAPID = "DRADAVEX2" : .TxnType = "COUPVOID"
            .LINE_PayInfo = "C," & psCardNo & "," & txnID & "," & psCoupon_NO
            .CALL_TIME_OUT = 30
        End With
        If ProcCTK(CTK) = False Then
            vMsg = vbCrLf & _T("票券沖正 失敗") & vbCrLf & vbCrLf
            vMsg &= CTK.ErrorMsg & vbCrLf & vbCrLf
            vMsg &= CTK.RMSG
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("票券沖正失敗"), psCardNo & "\" & psCoupon_NO & ":" & psRMMTID)
            Exit Function
        Else
            sPara = Split(CTK.RMSG, ",")
            vMsg = vbCrLf & _T("票券沖正 : ") & psCoupon_NO & vbCrLf & vbCrLf
            vMsg &= _T("沖正成功") & vbCrLf & vbCrLf
            vMsg &= CTK.RMSG
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("票券購買沖正成功"), psCardNo & "\" & psCoupon_NO & ":" & sPara(3))
            ' The reversal row uses reply field 4 as the coupon, field 2 as the transaction id and
            ' field 3 as the reference. A reply with fewer than five fields raises an error, which
            ' the handler logs before resuming.
            If DRADAVEX_WriteVcardLog("票券銷售發動沖正", psCardNo, sPara(4), "1", sPara(2), sPara(3), "ADD", sPara(3)) = False Then
                WriteAPLog(App.EXEName, _T("健康幣沖正完成後寫入VcarLog 失敗"), psCardNo & "\" & psCoupon_NO & ":" & sPara(3))
            End If
            If DRADAVEX_WriteVcardLog("票券銷售沖正", psCardNo, sPara(4), "1", sPara(2), sPara(3), "UPDATE", psRMMTID) = False Then
                WriteAPLog(App.EXEName, _T("票券沖正後寫入VcarLog 失敗"), psCardNo & "\" & psCoupon_NO & ":" & sPara(3))
            End If
            HIQbm_CouponSendCancel = True
        End If
        Exit Function
EH:
        ErrorProc("HIQbm_CouponSendCancel")
        Resume Next
    End Function

    ''' <summary>
    ''' Reverses everything attached to a check before it is voided, handling each order line by
    ''' kind. Coupon purchases go through HIQbm_CouponSendCancel, coupon uses (types 97, 98, 988,
    ''' 989) through DRADAVEX_CouponProcess in "cancel" mode, and point deductions through
    ''' HIQbm_PointADD; point exchanges are totalled and reversed once after the loop. Each
    ''' successful reversal sets the void flag and rewrites the remark to end in 作廢取消, so a rerun
    ''' skips that line. The result is False when a purchase or point reversal failed, a coupon-use
    ''' reversal failed, or the card prompt was declined.
    ''' </summary>
    Public Function HIQbm_VoidCheckItem(psCheckNo As String) As Boolean
        HIQbm_VoidCheckItem = False
        On Error GoTo EH
        Dim bCard As Boolean = False, bTK As Boolean = False, bCancel As Boolean = False
        Dim bPoint As Boolean = True, bPass As Boolean = False, bCoupon As Boolean = True
        Dim vMsg As String, rsOrderi As FitsRS, ItemName As String, ServType As String, rNo As String, TypeNo As String
        ' The point code, expiry and the "沖正" mode are fixed values passed to every point reversal
        ' below.
        Dim DradaVex_PointCode As String = "DRADAVEXPoint001", DradaVex_PointDate As String = "2026/12/31 23:59:59", TxnType As String = "沖正", checkNo As String
        Dim psuCTK As UDT_CTK, iExchPoint As Integer
        checkNo = psCheckNo
        vSQL = "Select * FROM ORDERI "
        vSQL &= "WHERE RefCheckNo = " & QuotStr(checkNo)
        rsOrderi = goFC.Execute(vSQL)
        Dim vBuyTxnID As String, sCheck As String = "", rsVcardLog As FitsRS, sSplit As String(), vRemark As String
        Dim vQty As String, vSvcCheckNo As String, vNewID As String, vDept As String, Old_RMM_TID As String
        Do While rsOrderi.EOF = False
            rNo = rsOrderi("rNo")
            ' A line counts as a coupon purchase when its Tblname starts with 票券購買 or its item
            ' name equals the fixed voucher name tested here. A remark ending in 操作取消 or 作廢取消
            ' means the line was already reversed, so it is skipped.
            If Mid(rsOrderi("Tblname"), 1, 4) = "票券購買" Or rsOrderi("itemname") = "褐藻生活館商品抵用券面額500元" Then
                If RightFS(rsOrderi("remark"), 4) = "操作取消" Or RightFS(rsOrderi("remark"), 4) = "作廢取消" Then
                    rsOrderi.MoveNext()
                    Continue Do
                Else
                    vMsg = vbCrLf & _T("本帳單有票券購買, 必須先進行取消購買票券沖正作業")
                    frmMsg.ShowMsg(vMsg)
                    ' The remark holds two parts separated by "~". The first part is passed to
                    ' HIQbm_CouponSendCancel as the coupon and is kept for the new remark. The
                    ' second part is matched against TxnDept of the 票券購買 VCardLog row.
                    sSplit = Split(rsOrderi("remark"), "~")
                    vBuyTxnID = sSplit(0)
                    vSQL = "SELECT * "
                    vSQL &= "FROM VCARDLOG "
                    vSQL &= "WHERE TxnDept = " & QuotStr(sSplit(1))
                    vSQL &= " AND TxnType = '票券購買'"
                    rsVcardLog = goFC.Execute(vSQL)
                    If rsVcardLog.EOF = False Then
                        sCheck = rsVcardLog("Remark") & ""
                        vQty = rsVcardLog("TxnPoint")
                        vNewID = Format(Now, "yyMMddHHmmss")
                        vDept = rsVcardLog("TxnDept") & ""
                        ' The purchase row's Remark supplies the card and its TxnDept the original
                        ' reference. A failure clears bCoupon and moves to the next line, so the
                        ' other reversals still run but the function ends with False.
                        If HIQbm_CouponSendCancel(sCheck, vBuyTxnID, vDept) = False Then
                            vMsg = vbCrLf & _T("作廢帳單, 票券購買沖正發動失敗, 請重新作廢")
                            frmMsg.ShowMsg(vMsg)
                            bCoupon = False
                            rsOrderi.MoveNext()
                            Continue Do
                        Else
                            HIQbm_VoidFlagCheck(psCheckNo, "SET")
                            vSQL = "UPDATE ORDERI set Remark = " & QuotStr(vBuyTxnID & "~作廢取消")
                            vSQL &= " WHERE RNO =" & QuotStr(rNo)
                            goFC.Execute(vSQL)
                            WriteAPLog(App.EXEName, _T("票券購買作廢完成"), sSplit(1) & "\" & sSplit(0))
                        End If
                    Else
                        vMsg = _T("無對應票券購買交易資料: VCardLog, 請與資訊部門聯繫 : ") & sSplit(1)
                        frmMsg.ShowMsg(vMsg)
                        WriteAPLog(App.EXEName, _T("票券購買無對應vCardLog"), sSplit(1) & "\" & sSplit(0))
                        bCoupon = False
                        rsOrderi.MoveNext()
                        Continue Do
                    End If
                End If
            End If

            ' Purchase lines that were just reversed also reach this point, because no Continue
            ' follows a success. The type then decides whether a coupon-use reversal follows.
            TypeNo = rsOrderi("typeno")
            Select Case TypeNo
                Case "97", "98", "988", "989"
                    ' Already-reversed lines and the 生活館健康大使 item are skipped. Otherwise, the
                    ' coupon-use record is looked up by TxnDept equal to the second remark part
                    ' and TxnType 票券核銷.
                    If RightFS(rsOrderi("remark"), 4) = "操作取消" Or RightFS(rsOrderi("remark"), 4) = "作廢取消" Or rsOrderi("itemname") = "生活館健康大使" Then
                        rsOrderi.MoveNext()
                        Continue Do
                    Else


                        vMsg = vbCrLf & _T("本帳單有使用票券, 必須先進行抵扣沖正作業")
                        frmMsg.ShowMsg(vMsg)
                        sSplit = Split(rsOrderi("remark"), "~")
                        vSQL = "SELECT * "
                        vSQL &= "FROM VCARDLOG "
                        vSQL &= "WHERE TxnDept = " & QuotStr(sSplit(1))
                        vSQL &= " AND TxnType = '票券核銷'"
                        rsVcardLog = goFC.Execute(vSQL)
                    End If
                    If rsVcardLog.EOF = False Then
                        sCheck = rsVcardLog("Remark") & "" : vSvcCheckNo = rsVcardLog("Cardno") & ""
                        vQty = rsVcardLog("TxnPoint") : vNewID = Format(Now, "yyMMddHHmmss") : vDept = sSplit(1)
                        ' The log row's Remark is used as the card, its Cardno as the coupon and
                        ' its TxnPoint as the quantity. Unlike the other kinds, a failure here, or
                        ' a missing log row below, leaves the function at once with False.
                        If DRADAVEX_CouponProcess(sCheck, vSvcCheckNo, vQty, vNewID, "cancel", psuCTK, vDept) = False Then
                            WriteAPLog(App.EXEName, "沖正票券發動CTK錯誤", vSvcCheckNo & "\" & sCheck)
                            Exit Function
                        Else
                            HIQbm_VoidFlagCheck(psCheckNo, "SET")
                        End If
                    Else
                        vMsg = _T("無對應沖正票券資料, 請與資訊部門聯繫 : ") & vSvcCheckNo
                        frmMsg.ShowMsg(vMsg)
                        vMsg = _T("票券沖正作業, ") & vNewID & ": Coupon_id:" & vSvcCheckNo & _T(" : VCardLog 無對應資料")
                        WriteLog(vMsg)
                        WriteAPLog(App.EXEName, _T("沖正票券無對應vCardLog"), vSvcCheckNo & "\" & sCheck)
                        Exit Function
                    End If
                    '更新資料
                    vSQL = "UPDATE ORDERI set Remark = " & QuotStr(sSplit(0) & "~作廢取消")
                    ' Besides the cancelled remark, the line's quantity and amount are set to
                    ' zero, so the coupon no longer counts in the check.
                    vSQL &= ",Qty=0"
                    vSQL &= ",Amt=0"
                    vSQL &= " WHERE RNO =" & QuotStr(rNo)
                    goFC.Execute(vSQL)

            End Select
            ItemName = rsOrderi("ItemName")
            Select Case ItemName
                Case "儲值卡加值"
                    bCard = True
                Case "健康幣抵扣"
                    If RightFS(rsOrderi("remark"), 4) = "操作取消" Or RightFS(rsOrderi("remark"), 4) = "作廢取消" Then
                        rsOrderi.MoveNext()
                        Continue Do
                    Else
                        vMsg = vbCrLf & _T("本帳單有健康幣抵扣, 必須先進行抵扣沖正作業")
                        frmMsg.ShowMsg(vMsg)
                        ' For a point deduction, the remark parts play different roles. The first
                        ' part is matched against TxnDept and the second against RefCheckNo of the
                        ' 健康幣抵扣 row. That row's TxnPoint is then given back to the card stored in
                        ' its Remark.
                        sSplit = Split(rsOrderi("remark"), "~")
                        vBuyTxnID = sSplit(0)
                        vSQL = "SELECT * "
                        vSQL &= "FROM VCARDLOG "
                        vSQL &= "WHERE TxnDept = " & QuotStr(sSplit(0))
                        vSQL &= " AND RefCheckNo = " & QuotStr(sSplit(1))
                        vSQL &= " AND TxnType = '健康幣抵扣'"
                        rsVcardLog = goFC.Execute(vSQL)
                        If rsVcardLog.EOF = False Then
                            sCheck = rsVcardLog("Remark") & ""
                            vQty = rsVcardLog("TxnPoint")
                            vNewID = Format(Now, "yyMMddHHmmss")
                            vDept = rsVcardLog("TxnDept") & ""
                            ' A failed point return clears bPoint and moves on, so the remaining
                            ' lines are still processed before the function reports False.
                            If HIQbm_PointADD(sCheck, vNewID, "DradaVexPoint001", vQty, DradaVex_PointDate, vNewID, psuCTK, "-", "沖正", vDept) = False Then
                                bPoint = False
                                rsOrderi.MoveNext()
                                Continue Do
                            Else
                                HIQbm_VoidFlagCheck(psCheckNo, "SET")
                                vSQL = "UPDATE ORDERI set Remark = " & QuotStr(vBuyTxnID & "~作廢取消")
                                vSQL &= " WHERE RNO =" & QuotStr(rNo)
                                goFC.Execute(vSQL)
                                WriteAPLog(App.EXEName, _T("健康幣作廢完成"), sSplit(0) & "\" & sCheck)
                            End If
                        Else
                            vMsg = _T("無對應作廢健康幣交易資料: VCardLog, 請與資訊部門聯繫 : ") & sSplit(0)
                            frmMsg.ShowMsg(vMsg)
                            WriteAPLog(App.EXEName, _T("健康幣最廢無對應vCardLog"), sSplit(0) & "\" & sCheck)
                            bPoint = False
                            rsOrderi.MoveNext()
                            Continue Do
                        End If
                    End If
                Case "健康幣兌換"
                    ' Exchange lines add quantity times price to iExchPoint and skip the
                    ' service-type check. For example, one line of 1 × 200 and one of 2 × 50 total
                    ' 300.
                    iExchPoint = iExchPoint + ValFS(rsOrderi("qty")) * ValFS(rsOrderi("price"))
                    rsOrderi.MoveNext()
                    Continue Do
            End Select
            ServType = rsOrderi("ServType")
            Select Case ServType
                Case "T00Y", "T00N"
                    bTK = True
            End Select
            rsOrderi.MoveNext()
        Loop
        If iExchPoint <> 0 Then
            vMsg = vbCrLf & _T("本帳單有健康幣兌換作業") & vbCrLf & vbCrLf
            vMsg &= _T("將發動健康幣兌換沖正作業")
            frmMsg.ShowMsg(vMsg)
            ' The total is negated before HIQbm_PointADD, so the 300 from the example is sent as
            ' -300 for the member read from the check's vipno.
            iExchPoint = iExchPoint * -1

            vNewID = Format(Now, "yyMMddHHmmss")
            vSQL = "Select * FROM OCHECK "
            vSQL &= "WHERE CheckNo = " & QuotStr(checkNo)
            rsOrderi = goFC.Execute(vSQL)
            If rsOrderi.EOF = False Then
                sCheck = rsOrderi("vipno")
                If HIQbm_PointADD(sCheck, vNewID, "DradaVexPoint001", iExchPoint, DradaVex_PointDate, vNewID, psuCTK, "-", "沖正", vDept) = False Then
                    bPoint = False
                End If
            End If
        End If
        vSQL = "Select * FROM OCHECK "
        vSQL &= "WHERE CheckNo = " & QuotStr(checkNo)
        rsOrderi = goFC.Execute(vSQL)
        ' From here, the stored-value handling repeats DRADAVEXVoidCheckItem. PayAmt2 or a top-up
        ' line leads to a confirmation and VoidVCardByCheck, whose failure is shown but does not
        ' change the result.
        If rsOrderi("PayAmt2") <> "0" Then bPass = True
        If bCard Or bPass Then
            If bCard Then
                vMsg = "有儲值卡加值, 請確定是否要發動儲值卡沖正(加值取消)作業, 請準備好手機 QRCode"
            Else
                vMsg = "有儲值卡付款作業, 請確定是否要發動儲值卡退貨作業, 請準備好手機 QRCode" & vbCrLf & vbCrLf
                vMsg &= "本次消費的健康幣積點取消作業請至後臺調整"
            End If
            If frmSure.ShowMsg(vMsg, "", True) = False Then Exit Function
            If VoidVCardByCheck(psCheckNo) = False Then
                vMsg = "沖正失敗"
                frmMsg.ShowMsg(vMsg)
            End If
        End If
        If bTK Then
            vMsg = "有墨攻禮券, 完成作廢請手動取消墨攻禮券"
            frmMsg.ShowMsg(vMsg)
        End If
        If bCancel Then
            vMsg = "有TK禮券, 完成作廢後, 請至BHQ票券後台執行取銷作業"
            frmMsg.ShowMsg(vMsg)
        End If
        ' Only the point and purchase flags decide the result here, because a failed coupon-use
        ' reversal has already returned.
        If bPoint = False Or bCoupon = False Then
            HIQbm_VoidCheckItem = False
        Else
            HIQbm_VoidCheckItem = True
        End If
        Exit Function
EH:
        ErrorProc("HIQbm_VoidCheckItem")
        Resume Next
    End Function

    ''' <summary>
    ''' Cancels an uploaded transaction detail for a check. It finds the 上傳交易明細 row whose Cardno
    ''' equals the check number and reads the member from Remark, the amount from TxnAmt and the
    ''' original reference from TxnDept. It then sends UPLOADCA with "C", member, a new id,
    ''' "cancel", check and amount. A missing log row or a failed call returns False after a
    ''' message.
    ''' </summary>
    Public Function HIQbm_VoidUploadDetail(psCheckNo As String, psCardNo As String) As Boolean
        HIQbm_VoidUploadDetail = False
        On Error GoTo EH
        Dim APICTK As UDT_CTK
        Dim rsVcardLog As FitsRS, sAmt As String, vRemark As String, vDept As String, vRefCheckNo As String
        vSQL = "SELECT * "
        vSQL &= "FROM VCARDLOG "
        vSQL &= "WHERE Cardno = " & QuotStr(psCheckNo)
        vSQL &= " AND TxnType = '上傳交易明細'"
        rsVcardLog = goFC.Execute(vSQL)

        If rsVcardLog.EOF = False Then
            sAmt = rsVcardLog("TxnAmt") & ""
            vRemark = rsVcardLog("Remark") & ""
            vDept = rsVcardLog("TxnDept") & ""
            vRefCheckNo = rsVcardLog("refcheckno") & ""
            Dim vNewID As String = Format(Now, "yyMMddHHmmss")
            With APICTK
                .TKAPID = "DRADAVEX2" : .TxnType = "UPLOADCA"
                .LINE_PayInfo = "C," & vRemark & "," & vNewID & "," & "cancel," & psCheckNo & "," & sAmt
                .CALL_TIME_OUT = 30
            End With
            If ProcCTK(APICTK) = False Then
                Dim vMsg As String
                vMsg = vbCrLf & _T("交易明細上傳取消 失敗") & vbCrLf & vbCrLf
                vMsg &= APICTK.ErrorMsg & vbCrLf & vbCrLf
                vMsg &= APICTK.RMSG
                frmMsg.ShowMsg(vMsg)
                WriteAPLog(App.EXEName, _T("交易明細取消上傳失敗"), psCheckNo & "\" & psCardNo & ":" & sAmt)
                Exit Function
            End If
            Dim sPara As String()
            sPara = Split(APICTK.RMSG, ",")
            Dim vMsg2 As String
            vMsg2 = vbCrLf & _T("帳單號碼 : ") & psCheckNo & vbCrLf
            vMsg2 = vMsg2 & _T("金額 : ") & sAmt & vbCrLf & vbCrLf
            vMsg2 = vMsg2 & _T("交易取消上傳成功") & vbCrLf & vbCrLf
            vMsg2 = vMsg2 & APICTK.RMSG
            frmMsg.ShowMsg(vMsg2)
            WriteAPLog(App.EXEName, _T("交易明細上傳取消成功"), psCheckNo & "\" & psCardNo & ":" & sAmt)
            ' Both writes carry reply field 3 and the check number as their trailing argument. The
            ' UPDATE passes vDept, the TxnDept of the row found above, as its target.
            If DRADAVEX_WriteVcardLog("交易明細發動取消", vRemark, psCheckNo, "", vRefCheckNo, sPara(3), "ADD", "", sAmt, psCheckNo) = False Then
                WriteAPLog(App.EXEName, _T("取消上傳交易寫入vCardLog失敗"), vRefCheckNo & "\" & psCheckNo & ":" & sAmt & ":" & sPara(3))
            End If
            If DRADAVEX_WriteVcardLog("上傳交易明細取消", vRemark, psCheckNo, "", vRefCheckNo, sPara(3), "UPDATE", vDept, "", psCheckNo) = False Then
                WriteAPLog(App.EXEName, _T("取消上傳交易更新原VcarLog 失敗"), vRefCheckNo & "\" & psCheckNo & ":" & sAmt & ":" & vDept)
            End If
        Else
            Dim vMsg As String
            vMsg = vbCrLf & _T("帳單號碼 : ") & psCheckNo
            vMsg = vMsg & _T("找不到對應的VCARDLOG 交易資料") & vbCrLf
            vMsg = vMsg & _T("請與資訊單位聯繫後台沖正明細")
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("交易明細上傳找不到對應帳單"), psCheckNo & "\" & psCardNo & ":" & sAmt)
            Exit Function
        End If
        HIQbm_VoidUploadDetail = True
        Exit Function
EH:
        ErrorProc("HIQbm_VoidUploadDetail")
        Resume Next
    End Function

    ''' <summary>
    ''' Records that a void has started, once per check per day, or marks it as finished. SET looks
    ''' for today's xxAPLOG row (ActionID as yyyyMMdd) with the check number and the start marker,
    ''' and adds one through WriteAPLog only when none is found. UNSET rewrites that row's Remark to
    ''' 作廢完成, so a void started on an earlier day is not matched. Returns True for either status.
    ''' </summary>
    Public Function HIQbm_VoidFlagCheck(psCheckNo As String, psFlagStatus As String)
        On Error GoTo EH
        HIQbm_VoidFlagCheck = False
        Select Case psFlagStatus
            Case "SET"
                vSQL = "SELECT * FROM xxAPLOG"
                vSQL &= " WHERE ActionID = '" & Format(Now, "yyyyMMdd") & "'"
                vSQL &= " AND LogMsg = " & QuotStr(psCheckNo)
                vSQL &= " AND Remark = '開始作廢作業'"
                Dim Rs As FitsRS
                Rs = goFC.Execute(vSQL)
                ' Jumping to EXT when the marker is already present keeps repeated SET calls from
                ' HIQbm_VoidCheckItem from logging the start more than once.
                If Rs.EOF = False Then GoTo EXT
                WriteAPLog(App.EXEName, _T("開始作廢作業"), psCheckNo)
            Case "UNSET"
                vSQL = "UPDATE xxAPLOG set Remark = " & "'作廢完成'"
                vSQL &= " WHERE ActionID = '" & Format(Now, "yyyyMMdd") & "'"
                vSQL &= " AND LogMsg = " & QuotStr(psCheckNo)
                vSQL &= " AND Remark = '開始作廢作業'"
                goFC.Execute(vSQL)

        End Select
EXT:
        HIQbm_VoidFlagCheck = True
        Exit Function
EH:
        ErrorProc("HIQbm_VoidFlagCheck")
        Resume Next
    End Function

    ''' <summary>
    ''' Redeems a point quantity. Zero returns True without any request; otherwise the result comes
    ''' from DRADAVEX_PointRedeem with the fixed point code, "normal", "point" and a dash as the
    ''' note. OrElse keeps the redeem call from running when the quantity is zero.
    ''' </summary>
    Public Function HIQbm_FullCoinRedeem(psCardNo As String, psQty As Integer) As Boolean
        ' 健康幣兌換, 數量多於0, 發動兌換, 沒有數量則跳過, 回傳健康幣餘額
        ' 發動健康幣兌換取消
        HIQbm_FullCoinRedeem = False
        On Error GoTo EH
        Dim sRMSG As String(), CTKData As UDT_CTK, CheckNo As String
        If psQty = 0 OrElse DRADAVEX_PointRedeem(psCardNo, "DRADAVEXPoint001", "normal", "point", psQty, "-", CTKData, CheckNo) Then
            HIQbm_FullCoinRedeem = True
        End If
        Exit Function
EH:
        ErrorProc("FullCoinRedeem")
        Resume Next
    End Function
    ''' <summary>
    ''' Redeems a coupon shown on the member's phone with the external membership service. A member
    ''' must already be displayed, and the cashier enters the coupon number. The store code comes
    ''' from the MILKVIPStore parameter, upper-cased, and is empty when unset. On success, reply
    ''' field 2 is returned as the coupon code and field 3 as the transaction timestamp.
    ''' </summary>
    Public Function HIQbm_MilkCouponRedeem(ByRef psCouponCode As String, ByRef psVipNo As String, ByRef psTxnTs As String) As Boolean
        HIQbm_MilkCouponRedeem = False
        On Error GoTo EH
        Dim CTK As UDT_CTK
        Dim vCouponNO As String, sVipNo As String, vStoreID As String, vMsg As String
        If fmAP03.lblVipNo.Text = "" Then
            vMsg = vbCrLf & "尚未查詢會員資料,請先查詢會員"
            frmMsg.ShowMsg(vMsg)
            Exit Function
        End If

        vMsg = vbCrLf & _T("請消費者準備好手機, 掃描手機上的優惠券條碼")
        frmMsg.ShowMsg(vMsg)
        vMsg = _T("請掃描手機會員條碼")
        ' frmANumKey returns False when the cashier cancels the input, which ends the redemption
        ' with False.
        If frmANumKey.ShowInput(vCouponNO) = False Then Exit Function
        If goFC.GetParamValue("MILKVIPStore", vStoreID) = False Then
            vMsg = vbCrLf & _T("門市核銷代碼尚未設定, 請聯繫資訊")
            frmMsg.ShowMsg(vMsg)
            vStoreID = ""
        End If
        vStoreID = UCase(vStoreID)
        Dim vTxnID As String
        vTxnID = Format(Now, "yyMMddHHmmss")
        ' The transaction id is the upper-cased store code followed by yyMMddHHmmss, so two stores
        ' calling in the same second still get different ids.
        vTxnID = vStoreID & vTxnID

        With CTK
            .TKAPID = "MILK" : .TxnType = "COUPUSED"
            ' psVipNo, not the displayed member number, is what goes into the request, followed by
            ' coupon, store and transaction id.
            .LINE_PayInfo = psVipNo & "," & vCouponNO & "," & vStoreID & "," & vTxnID
            .CALL_TIME_OUT = 30
        End With
        ' On failure, the dialog shows the entered coupon number with the error code and raw
        ' reply, while the AP log records only the coupon number.
        If ProcCTK(CTK) = False Then
            vMsg = vbCrLf & _T("快一點優惠券核銷 失敗") & vbCrLf & vbCrLf
            vMsg &= _T("券號 : ") & vCouponNO & vbCrLf & vbCrLf
            vMsg &= _T("請與發券單位聯繫") & vbCrLf
            vMsg &= _T("錯誤代碼: ") & CTK.ErrorMsg & vbCrLf & vbCrLf
            vMsg &= CTK.RMSG
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("快會員核銷票券失敗"), vCouponNO)
            Exit Function
        Else
            Dim sRMSG As String()
            sRMSG = Split(CTK.RMSG, ",")
            vMsg = vbCrLf & _T("優惠券券號 : ") & vCouponNO & vbCrLf & vbCrLf
            vMsg &= _T("核銷成功") & vbCrLf & vbCrLf
            vMsg &= sRMSG(3)
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("快一點優惠券核銷成功"), vCouponNO & "\" & vTxnID & ":" & sRMSG(3))
            psCouponCode = sRMSG(2)
            psTxnTs = sRMSG(3)
            HIQbm_MilkCouponRedeem = True
        End If
        Exit Function
EH:
        ErrorProc("HIQbm_MilkCouponRedeem")
        Resume Next
    End Function

    ''' <summary>
    ''' Finds the PAYMENT VCardLog row of a check and copies the check number into RefCheckNo of
    ''' every VCardLog row whose Remark equals that payment row's CardNo. Only the first PAYMENT row
    ''' is used. If there is no such row, the function returns False without updating anything.
    ''' </summary>
    Public Function HIQbm_UpdateVcardLog(psCheckNo As String) As Boolean
        ' 結帳完成後 , 更新原VcardLog 的 refchecknumber 欄位
        ' 會員回購積點 1:1 時請用這個
        HIQbm_UpdateVcardLog = False
        On Error GoTo EH
        Dim rsVcardLog As FitsRS, sCardSerialNo As String, vRemark2 As String, sRefCheckNo As String
        rsVcardLog = goFC.Execute("")
        sRefCheckNo = psCheckNo
        vSQL = "SELECT * "
        vSQL &= "FROM VCARDLOG "
        vSQL &= "WHERE RefCheckNo = " & QuotStr(sRefCheckNo)
        vSQL &= " AND TxnType = 'PAYMENT'"
        rsVcardLog = goFC.Execute(vSQL)
        If rsVcardLog.EOF = True Then Exit Function
        sCardSerialNo = rsVcardLog("CardNo")
        '--現在更新CardLog 
        '考慮換日刷的問題, 增加 refcheckno 的條件
        vSQL = "UPDATE VCardLog set RefCheckNo = " & QuotStr(sRefCheckNo)
        vSQL &= " WHERE Remark =" & QuotStr(sCardSerialNo)
        goFC.Execute(vSQL)
        HIQbm_UpdateVcardLog = True
        Exit Function
EH:
        ErrorProc("HIQbm_UpdateVcardLog")
        Resume Next
    End Function

    ''' <summary>
    ''' Sets RefCheckNo on the single VCardLog row with the given RNo, after confirming that the row
    ''' exists. Returns False when it does not.
    ''' </summary>
    Public Function HIQbm_VcardLogUpdateCheckNo(psCheckNo As String, psRefRNo As String) As Boolean
        ' 根據 vcardLog 的 Rno 更新 RefCheckno ,  提供手動更新 vcardlog 時
        HIQbm_VcardLogUpdateCheckNo = False
        On Error GoTo EH
        Dim rsVcardLog As FitsRS, sCardSerialNo As String, vRemark2 As String, sRefCheckNo As String
        rsVcardLog = goFC.Execute("")
        sRefCheckNo = psCheckNo : sCardSerialNo = psRefRNo
        vSQL = "SELECT * "
        vSQL &= "FROM VCARDLOG "
        vSQL &= "WHERE RNo = " & QuotStr(sCardSerialNo)
        rsVcardLog = goFC.Execute(vSQL)
        If rsVcardLog.EOF = True Then Exit Function
        '--現在更新CardLog 
        vSQL = "UPDATE VCardLog set RefCheckNo = " & QuotStr(sRefCheckNo)
        vSQL &= " WHERE Rno =" & QuotStr(sCardSerialNo)
        goFC.Execute(vSQL)

        HIQbm_VcardLogUpdateCheckNo = True
        Exit Function
EH:
        ErrorProc("HIQbm_UpdateVcardLog")
        Resume Next
    End Function


    ''' <summary>
    ''' Looks up a member of the external membership service by phone number. The payload is
    ''' "cell_phone", the number and the +886 country code. The dialog shows name with salutation,
    ''' mobile, birthday, region, points, and the points about to expire with their date. The main
    ''' form is disabled during the call and re-enabled at EXT.
    ''' </summary>
    Public Function MILK_VipQuery(ByRef psVipNo As String) As Boolean
        MILK_VipQuery = False
        On Error GoTo EH
        Dim CTK As UDT_CTK
        Dim vMsg As String, lRMSG As String, Item As String()
        fmAP03.Enabled = False
        With CTK
            .TKAPID = "MILK" : .TxnType = "SEARCHDD"
            .LINE_PayInfo = "cell_phone," & psVipNo & ",+886"
            .CALL_TIME_OUT = 30
        End With
        If ProcCTK(CTK) = False Then
            frmMsg.ShowMsg(CTK.ErrorMsg)
            frmMsg.ShowMsg(CTK.RMSG)
            WriteAPLog(App.EXEName, _T("快會員查失敗"), psVipNo)
        Else
            Item = Split(CTK.RMSG, ",")
            ' The reply needs at least 22 fields because field 21 is the last one read. A shorter
            ' reply is treated as a failed query.
            If UBound(Item) < 21 Then
                vMsg = "會員查詢錯誤"
                frmMsg.ShowMsg(vMsg)
                WriteAPLog(App.EXEName, _T("快會員查失敗"), psVipNo)
                GoTo EXT
            End If


            Dim vGenderS As String
            vGenderS = ""
            ' Field 9 picks the salutation: male adds 先生, female adds 女士, and any other value adds
            ' nothing.
            Select Case Item(9)
                Case "male"
                    vGenderS = " 先生"
                Case "female"
                    vGenderS = " 女士"
            End Select

            vMsg = vMsg & "查詢結果: " & Item(1) & vbCrLf & vbCrLf
            vMsg = vMsg & "會員名稱: " & Item(3) & vGenderS & vbCrLf
            vMsg = vMsg & "會員手機: " & Item(8) & vbCrLf
            vMsg = vMsg & "會員生日: " & Item(10) & vbCrLf
            vMsg = vMsg & "會員登記地區: " & Item(13) & vbCrLf & vbCrLf
            vMsg = vMsg & "剩餘點數: " & Item(19) & vbCrLf & vbCrLf
            vMsg = vMsg & "即將到期點數: " & Item(20) & vbCrLf
            vMsg = vMsg & "即將到期日期: " & Item(21)
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("快會員查成功"), psVipNo)
            MILK_VipQuery = True
        End If

EXT:
        fmAP03.Enabled = True
        Exit Function
EH:
        ErrorProc("MILK_VipQuery")
        Resume Next
    End Function

    ''' <summary>
    ''' Asks the external membership service to undo a coupon redemption, sending psTicketInfo as
    ''' the whole payload. Only a reply whose field 3 is "success" counts as undone and writes two
    ''' VCardLog rows. The function returns True whenever it reaches the end, so the caller learns
    ''' the outcome only through the messages.
    ''' </summary>
    Public Function HIQbm_MilkCouponRefound(psTicketInfo As String, psItemNote As String) As Boolean
        HIQbm_MilkCouponRefound = False
        On Error GoTo EH
        Dim CTK As UDT_CTK
        With CTK
            .TKAPID = "MILK" : .TxnType = "COUPONRF"
            .LINE_PayInfo = psTicketInfo
            .CALL_TIME_OUT = 30
        End With
        Dim vMsg As String
        If ProcCTK(CTK) = False Then
            vMsg = vbCrLf & _T("快一點反核銷 失敗") & vbCrLf & vbCrLf
            vMsg &= _T("券號 : ") & psTicketInfo & vbCrLf & vbCrLf
            vMsg &= _T("請與發券單位聯繫") & vbCrLf
            vMsg &= _T("錯誤代碼: ") & CTK.ErrorMsg & vbCrLf & vbCrLf
            vMsg &= CTK.RMSG
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("快會員核銷票券失敗"), psTicketInfo)
        Else
            Dim sRMSG As String()
            sRMSG = Split(CTK.RMSG, ",")
            Select Case sRMSG(3)

                Case "success"
                    vMsg = vbCrLf & _T("票券核銷 : ") & psTicketInfo & vbCrLf & vbCrLf
                    vMsg &= _T("取消核銷成功") & vbCrLf & vbCrLf
                    vMsg &= CTK.RMSG
                    frmMsg.ShowMsg(vMsg)
                    WriteAPLog(App.EXEName, _T("快一點券取消核銷成功"), psTicketInfo)
                    ' The new row uses reply fields 1 and 5, the displayed member number, quantity
                    ' "0" and gStoreID. The UPDATE that follows is keyed on the ticket information
                    ' and psItemNote.
                    If DRADAVEX_WriteVcardLog("快一點票券取消核銷", sRMSG(1), AP03.fmAP03.lblVipNo.Text, "0", sRMSG(5), gStoreID, "ADD", "test") = False Then
                        WriteAPLog(App.EXEName, _T("快一點取消核銷寫入VcarLog 失敗"), AP03.fmAP03.lblVipNo.Text & "\" & psTicketInfo)
                    End If
                    If DRADAVEX_WriteVcardLog("米哥票券核銷沖正", psTicketInfo, psItemNote, "", "", "", "UPDATE") = False Then
                        WriteAPLog(App.EXEName, _T("取消核銷更新原VcarLog 失敗"), psTicketInfo & "\" & psItemNote)
                    End If
                Case Else
                    vMsg = vbCrLf & _T("優惠券券號 : ") & psTicketInfo & vbCrLf & vbCrLf
                    vMsg &= _T("取消核銷失敗") & vbCrLf & vbCrLf
                    vMsg &= CTK.RMSG
                    frmMsg.ShowMsg(vMsg)
                    WriteAPLog(App.EXEName, _T("快一點優惠券取消核銷失敗"), psTicketInfo)
            End Select
        End If
        HIQbm_MilkCouponRefound = True
        Exit Function
EH:
        ErrorProc("HIQbm_MilkCouponRefound")
        Resume Next
    End Function
    ''' <summary>
    ''' Uploads a check's items to the external membership service so the member earns points, then
    ''' adds the member to the local CUST table if absent. The request carries the card, a
    ''' store-prefixed time id, the store code, the amount twice and the item list. Nothing is sent
    ''' when every grouped line sums to zero, and that case still returns True.
    ''' </summary>
    Public Function Milk_UploadDetail(psRec As OCHECK, psTxnAmt As String, psTxnType As String) As Boolean
        '--上傳交易明細
        On Error GoTo EH
        Dim APICTK As UDT_CTK
        Dim vMsg As String
        Dim B_Count As Integer
        Dim rsOrderi As FitsRS
        Dim vSplit As String()
        Dim TypeNo As String
        Dim rsMenuItem As FitsRS
        Dim yCardNo As String, vTxnID As String, vStoreID As String
        Dim isPass As String
        Dim rsCust As FitsRS
        rsOrderi = goFC.Execute("")
        yCardNo = fmAP03.lblVipNo.Text
        Milk_UploadDetail = False

        If goFC.GetParamValue("MILKVIPStore", vStoreID) = False Then
            vMsg = vbCrLf & _T("門市核銷代碼尚未設定, 請聯繫資訊")
            frmMsg.ShowMsg(vMsg)
            vStoreID = ""
        End If
        vStoreID = UCase(vStoreID)

        With APICTK
            .TKAPID = "MILK" : .TxnType = "ORDERSED"
            .CALL_TIME_OUT = 30
            ' The id is the upper-cased store code followed by the 12-digit timestamp, the same
            ' form HIQbm_MilkCouponRedeem uses.
            vTxnID = vStoreID & Format(Now, "yyMMddHHmmss")
            .LINE_PayInfo = yCardNo & "," & vTxnID & "," & vStoreID & "," & psTxnAmt & "," & psTxnAmt & ","
        End With

        goFC.SQL = "select itemname, sum(Qty) as SumQty, itemcode, typeno, price from orderi where opdate is null  and refcheckno = " & QuotStr(psRec.CheckNo) & " group by itemname, itemcode, typeno, price"
        rsOrderi = goFC.Execute("")
        Dim txnDetail As String = "", itemCode As String
        isPass = "N"
        Dim B_Count2 As Integer = 0
        Dim Price As String
        Do While rsOrderi.EOF = False
            If rsOrderi("sumqty") = 0 Then
                rsOrderi.MoveNext()
            Else
                isPass = "Y"
                rsMenuItem = goFC.Execute("")
                Price = 0
                goFC.SQL = "SELECT ItemName, ItemCode, remark FROM MENUITEM where itemname =" & QuotStr(rsOrderi("Itemname"))
                rsMenuItem = goFC.Execute("")
                If rsMenuItem.EOF = False Then
                    ' Whether a code is sent depends on the menu item's own code being non-empty,
                    ' but the value sent is the order line's itemcode. A name with no menu item
                    ' sends "-".
                    If rsMenuItem("itemcode") = "" Then
                        itemCode = "-"
                    Else
                        itemCode = rsOrderi("itemcode")
                    End If
                Else
                    itemCode = "-"
                End If
                If rsOrderi("SumQty") = "0" Then
                Else
                    If B_Count2 > 0 Then txnDetail &= ":"
                    ' Each entry is code@name@line total@quantity@@, and entries are joined with
                    ' ":". For example, a group of 2 × 60 gives an entry with total 120 and
                    ' quantity 2.
                    Price = ValFS(rsOrderi("SumQty")) * ValFS(rsOrderi("Price"))
                    txnDetail = txnDetail & itemCode & "@" & rsOrderi("ItemName") & "@" & Price & "@" & rsOrderi("SumQty") & "@@"
                End If
                rsOrderi.MoveNext()
                B_Count2 += 1
            End If
        Loop
        APICTK.LINE_PayInfo &= txnDetail
        If isPass = "Y" Then
            If ProcCTK(APICTK) = False Then
                frmMsg.ShowMsg(APICTK.ErrorMsg)
                WriteAPLog(App.EXEName, _T("MILK上傳交易明細失敗"), psRec.CheckNo & "\" & psRec.VIPNO)
                Exit Function
            End If
            Dim sPara As String()
            sPara = Split(APICTK.RMSG, ",")
            vMsg = vbCrLf & _T("上傳會員交易明細成功") & vbCrLf & vbCrLf
            ' Reply field 6 is shown as the points earned and field 5 as the remaining balance.
            vMsg &= _T("本次獲得點數: ") & sPara(6) & vbCrLf & vbCrLf
            vMsg &= _T("會員尚有點數: ") & sPara(5)
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("上傳交易明細成功"), psRec.CheckNo & "\" & psRec.VIPNO)
            vSQL = "select * "
            vSQL &= " From CUST "
            vSQL &= " Where CustNo = " & QuotStr(fmAP03.lblVipNo.Text)
            rsCust = goFC.Execute(vSQL)
            ' A member without a CUST row is inserted with the card number in the number, name,
            ' phone and mobile columns, along with the current operation date, store and user.
            If rsCust.EOF Then
                vSQL = "INSERT INTO CUST ( "
                vSQL &= " CustNO, "
                vSQL &= " CustName, "
                vSQL &= " Tel1, "
                vSQL &= " IsuDate, "
                vSQL &= " Mobile, "
                vSQL &= " FmComID, "
                vSQL &= " UserID, "
                vSQL &= " FileDate "
                vSQL &= " ) VALUES ( "
                vSQL &= QuotStr(yCardNo) & ", "
                vSQL &= QuotStr(yCardNo) & ", "
                vSQL &= QuotStr(yCardNo) & ", "
                vSQL &= goFC.QuotDate(gOPDate) & ", "
                vSQL &= QuotStr(yCardNo) & ", "
                vSQL &= QuotStr(gStoreID) & ", "
                vSQL &= QuotStr(gUserID) & ", "
                vSQL &= gGetDate & ") "
                goFC.Execute(vSQL)
                vMsg = "新增會員資料:" & yCardNo
                vMsg &= vbCrLf & "會員姓名:" & yCardNo
                WriteLog(vMsg)
            End If
        Else
            vMsg = vbCrLf & _T("無內容帳單, 不用上傳明細")
            frmMsg.ShowMsg(vMsg)
        End If

        Milk_UploadDetail = True
        Exit Function
EH:

        ErrorProc("MILK_UploadDetail")
        Resume Next
    End Function

    ''' <summary>
    ''' 依手機號碼, 查詢VIP 資料
    ''' </summary>
    ''' <param name="psMobile">消費者會員手機號碼</param>
    ''' <param name="psTags">消費者會員類別TAG</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' C01|C02|C03|C04
    ''' C01:  海鑽
    ''' C02:  水鑽
    ''' C03:  鑽石
    ''' C04:  白金
    ''' </remarks>
    Public Function DRADAVEX_CustTypeQuery(psMobile As String, ByRef psTags As String) As Boolean
        DRADAVEX_CustTypeQuery = False
        On Error GoTo EH
        AP03.fmAP03.Enabled = False
        Dim CTK As UDT_CTK
        Dim vMsg As String
        With CTK
            .TKAPID = "DRADAVEX2" : .TxnType = "VIPQUERY"
            .TKNo = psMobile
            .CALL_TIME_OUT = 30
            .TKType = "O"
        End With
        If ProcCTK(CTK) = False Then
            vMsg = _T("會員類型查詢錯誤, 請與負責單位聯繫")
            frmMsg.ShowMsg(vMsg)
            GoTo EXT
        End If
        Shell("taskkill /F /IM ctk.exe ", AppWinStyle.Hide)

        Dim rsCodeType As FitsRS, sRMSG As String()
        rsCodeType = goFC.Execute("")

        sRMSG = Split(CTK.RMSG, ",")
        goFC.SQL = "select * from xxCODE where codetype = 'DRADAVEXCustType' order by progcode "
        rsCodeType = goFC.Execute("")
        Do While rsCodeType.EOF = False
            ' InStr matches any occurrence of the code inside the tag field, not only a whole
            ' pipe-separated tag.
            If InStr(sRMSG(13), rsCodeType("code")) > 0 Then
                psTags = rsCodeType("code")
                vMsg = vbCrLf & _T("會員類別 : ") & psTags
                Exit Do
            Else
                psTags = ""
                vMsg = vbCrLf & _T("無會員類型標示") & vbCrLf & _T("將以一般會員方式上傳交易明細")
                rsCodeType.MoveNext()
                Continue Do
            End If
        Loop

        frmMsg.ShowMsg(vMsg)
        DRADAVEX_CustTypeQuery = True
EXT:
        AP03.fmAP03.Enabled = True
        Exit Function
EH:
        ErrorProc("DRADAVEX_CustTypeQuery")
        Resume Next
    End Function
    Public Function HIQbm_CouponSendAuto(ByRef psItemName As String, psCoupQty As String, ByRef psCardNo As String,
                                     ByRef psRMM_TID As String, ByRef psCoupon_NO As String) As Boolean
        HIQbm_CouponSendAuto = False
        On Error GoTo EH
        Dim CTK As UDT_CTK
        Dim vMsg As String

        Dim rsMenuItem As FitsRS, sRemark() As String, posCode As String
        vSQL = "Select * from menuitem " _
            & " where " _
            & " typeno = '119' and" _
            & " itemname = " & QuotStr(psItemName)
        rsMenuItem = goFC.Execute(vSQL)
        If rsMenuItem.EOF = False Then
            sRemark = Split(rsMenuItem("Remark"), "/")
            posCode = sRemark(0)
        Else
            vMsg = vbCrLf & _T("找不到購買票券對應的設定") & vbCrLf & vbCrLf
            vMsg &= _T("請與資訊部門聯繫")
            frmMsg.ShowMsg(vMsg)
            Exit Function
        End If

        Dim txnID As String = Format(Now, "yyMMddHHmmss")
        With CTK
            .TKAPID = "DRADAVEX2" : .TxnType = "COUPSEND"
            .LINE_PayInfo = "C," & fmAP03.lblVipNo.Text & "," & txnID & "," & posCode & "," & psCoupQty
            .CALL_TIME_OUT = 30
        End With
        Dim sPara() As String
        If ProcCTK(CTK) = False Then
            vMsg = vbCrLf & _T("票券購買 失敗") & vbCrLf & vbCrLf
            vMsg &= CTK.ErrorMsg & vbCrLf & vbCrLf
            vMsg &= CTK.RMSG
            frmMsg.ShowMsg(vMsg)
            WriteAPLog(App.EXEName, _T("票券購買失敗"), fmAP03.lblVipNo.Text & "\" & psItemName & ":" & posCode)
            Exit Function
        Else
            sPara = Split(CTK.RMSG, ",")
            WriteAPLog(App.EXEName, _T("票券購買成功"), fmAP03.lblVipNo.Text & "\" & sPara(5) & ":" & sPara(4))
            '2025-06-16 購次十張-修改
            Dim lCoupon As String() = Split(sPara(5), "|")
            For i As Double = 0 To Val(psCoupQty) - 1
                If DRADAVEX_WriteVcardLog("票券購買", fmAP03.lblVipNo.Text, lCoupon(i), sPara(3), sPara(2), sPara(4), "ADD", "", "1") = False Then
                    WriteAPLog(App.EXEName, _T("票券買完成後寫入VcarLog 失敗"), fmAP03.lblVipNo.Text & "\" & psItemName & ":" & posCode & sPara(4))
                End If
            Next

            psCardNo = fmAP03.lblVipNo.Text
            psRMM_TID = sPara(4)
            psCoupon_NO = sPara(5)
            HIQbm_CouponSendAuto = True
        End If
        Exit Function
EH:
        ErrorProc("HIQbm_CouponSendAuto")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs one request through the external APICTK.EXE program by exchanging files. WriteAPICTK_IN
    ''' writes the request, the reply fields are cleared and the program is started. After a
    ''' one-second pause, apiout.txt is polled every 0.2 s until CheckAPICTKOUT finds a line or the
    ''' wait runs out. Only return code 0000 yields True; any other code fills ErrorMsg and returns
    ''' False without a dialog, leaving the message to the caller.
    ''' </summary>
    Public Function ProcAPICTK(ByRef puData As UDT_CTK, Optional pbWriteVCardLog As Boolean = False) As Boolean
        On Error GoTo EH
        Dim i As Integer, iMaxWait As Integer
        Dim vMsg As String = ""
        Dim ErrorSaveFlag As String = ""
        '寫入 In.txt
        Dim vBreakFlag As Boolean
        bmBase.DoEvents()
        If WriteAPICTK_IN(puData) = False Then
            vMsg = _T("寫入IN.txt檔失敗")
            frmMsg.ShowMsg(vMsg)
            WriteLog(vMsg)
            Exit Function
        End If

        ErrorSaveFlag = "WriteCTK_IN OK"

        puData.RMSG = ""
        puData.CTK_TxnID = ""
        puData.CTK_RCode = ""
        ' The wait allows five polls per second of timeout. With no timeout set, it is 100 polls,
        ' about 20 s. The gift-certificate calls use 3, which gives 15 polls, about 3 s after the
        ' first second.
        iMaxWait = 100
        If Val(puData.CALL_TIME_OUT) > 0 Then
            iMaxWait = Val(puData.CALL_TIME_OUT) * 5
        End If
        ' Deleting an old reply first keeps a leftover file from being read as the answer to this
        ' request. Resume Next tolerates a missing file.
        On Error Resume Next
        Kill("C:\APICTK\apiout.txt")
        On Error GoTo EH


        bmBase.StartProg("C:\APICTK\APICTK.EXE", "", 0)
        vMsg = "StartDoc CTK."
        WriteLog(vMsg, gLOGFile)
        bmBase.Pause(1)


        ' ErrorSaveFlag names the current stage, so an error logged through the handler shows how
        ' far the exchange got.
        ErrorSaveFlag = "CheckCTKOUT"
        vBreakFlag = False
        For i = 1 To iMaxWait
            If CheckAPICTKOUT() Then
                vBreakFlag = True
                Exit For
            End If
            bmBase.Pause(0.2)
            bmBase.DoEvents()
        Next
        Dim sPara() As String
        ErrorSaveFlag = "CheckCTKOUT 2"
        If vBreakFlag = False Then
            If puData.RMSG = "" Then
                vMsg = "呼叫LOUISA票券系統失敗. 無回應"
            Else
                vMsg = "呼叫票券系統傳回錯誤: "
                vMsg = vMsg & puData.RMSG
            End If
            ' On timeout, the external program is ended before the failure is reported, logged and
            ' shown.
            Shell("taskkill /F /IM ApiCTK.exe ", AppWinStyle.Hide)
            WriteLog(vMsg, gLOGFile)
            WriteAPLog(App.EXEName, "ApiCTK", vMsg)
            frmMsg.ShowMsg(vMsg)
            Exit Function
        End If
        bmBase.Pause(0.2)
        ErrorSaveFlag = "CheckCTKOUT Done"
        ' A reply that cannot be parsed is shown through frmSure, and the function returns False.
        If ReadAPICTK_Out(puData) = False Then
            vMsg = "APICTK資料讀取有問題: " & puData.RMSG
            WriteLog(vMsg, gLOGFile)
            WriteAPLog(App.EXEName, "CTK", vMsg)
            frmSure.ShowMsg(vMsg, "", "N")
            Exit Function
        End If
        ErrorSaveFlag = "CTK_RCode: " & puData.CTK_RCode

        Select Case puData.CTK_RCode
            Case "0000"
            Case Else
                puData.ErrorMsg = "主機回傳錯誤碼:" & puData.CTK_RCode & "," & puData.RMSG
                WriteLog(puData.ErrorMsg, gLOGFile)
                WriteAPLog(App.EXEName, "CTK", puData.ErrorMsg)
                Exit Function
        End Select
        Dim VcardLogRs As New VCardLog
        ProcAPICTK = True
        WriteLog("ProcAPICTK Done.", gLOGFile)
        Exit Function
EH:
        ErrorProc("bmDRADAVEX_ProcAPICTK:" & ErrorSaveFlag)
        Resume Next
    End Function

    ''' <summary>
    ''' Writes the request file for APICTK.EXE. Both exchange files are deleted first. The
    ''' 16-character header is the API id in positions 1–4, the transaction type in 5–12 and "0000"
    ''' in 13–16, the same layout ReadAPICTK_Out reads back.
    ''' </summary>
    Public Function WriteAPICTK_IN(puData As UDT_CTK) As Boolean
        On Error GoTo EH
        Dim vText As String
        Dim retVal As Integer, FromFile As String, ToFile As String
        WriteAPICTK_IN = False
        On Error Resume Next
        Kill("C:\APICTK\APIIN.txt")
        Kill("C:\APICTK\APIOUT.txt")
        On Error GoTo EH
        vText = FixLenLeft(puData.TKAPID, 4)
        vText = vText & FixLenLeft(puData.TxnType, 8) & "0000"
        ' A payload is appended only for VALTANO requests. Every other API id gets the header
        ' alone.
        Select Case puData.TKAPID
            Case "VALTANO" ' jalnorio
                Select Case puData.TxnType
                    ' QSELLTIK prefixes the ticket number with "0,", and QUERYTIK sends it bare.
                    ' USETICKS and BUYTICKS send the record prepared in OtherPay_PayInfo.
                    Case "QSELLTIK"
                        vText = vText & "0," & puData.TKNo
                    Case "QUERYTIK"
                        vText = vText & puData.TKNo
                    Case "USETICKS"
                        vText = vText & puData.OtherPay_PayInfo
                    Case "BUYTICKS"
                        vText = vText & puData.OtherPay_PayInfo
                End Select
        End Select
        WriteText(vText, "C:\APICTK\APIIN.txt")

        WriteAPICTK_IN = True
        Exit Function
EH:
        ErrorSave("WriteAPICTK_IN")
        Resume Next
    End Function

    ''' <summary>
    ''' Parses the reply file. It takes the first non-blank line, removes NUL characters and
    ''' requires at least 16 characters. Characters 1–4 become TKAPID, 5–12 the trimmed TxnType,
    ''' 13–16 CTK_RCode and the rest RMSG. For example, "ABCDUSETICKS00001,ok" gives code 0000 and
    ''' RMSG "1,ok".
    ''' </summary>
    Public Function ReadAPICTK_Out(ByRef puData As UDT_CTK) As Boolean
        On Error GoTo EH
        Dim vPath As String
        Dim vText As String, sData As String
        Dim SR As StreamReader
        ReadAPICTK_Out = False
        vPath = "C:\APICTK\apiout.txt"
        sData = ""
        ' Every problem puts its message into RMSG and returns False. A missing file returns
        ' before a reader is opened, so it never reaches EXT.
        If FileExists(vPath) = False Then
            vMsg = gPOSID & " : 找不到檔案" & vPath
            puData.RMSG = vMsg
            WriteLog(vMsg)
            Exit Function
        End If
        SR = New StreamReader(FSPath(vPath), System.Text.Encoding.Default)
        Do While Not SR.EndOfStream '讀出店家資料的最新一筆資訊
            sData = SR.ReadLine
            If sData.Trim <> "" Then Exit Do
        Loop
        sData = sData.Replace(Chr(0), "")
        WriteLog(gPOSID & " APIOut.txt:" & sData)
        If sData = "" Then
            vMsg = gPOSID & " : 讀不到APICTK資料"
            puData.RMSG = vMsg
            WriteLog(vMsg)
            GoTo EXT
        End If
        If Len(sData) < 16 Then
            vMsg = gPOSID & " : APICTK資料錯誤長度小於16"
            puData.RMSG = vMsg
            WriteLog(vMsg)
            GoTo EXT
        End If
        puData.TKAPID = Mid(sData, 1, 4)
        puData.TxnType = Trim(Mid(sData, 5, 8))
        puData.CTK_RCode = Mid(sData, 13, 4)
        puData.RMSG = Mid(sData, 17)
        puData.CTK_RData = sData
        puData.TKPrice = 0
        ReadAPICTK_Out = True
EXT:
        On Error Resume Next
        SR.Close()
        Exit Function
EH:
        ErrorSave("ReadAPICTK_Out")
        Resume Next
    End Function

    ''' <summary>
    ''' Redeems the paper gift certificates on a check under API id VALTANO. It lists the redemption
    ''' lines for the cashier, then sends one USETICKS request per line whose remark starts with
    ''' "~"; the ticket number is the rest of the remark. A check without such lines returns False
    ''' at once. A refused or failed ticket stops with False, and later tickets are not sent.
    ''' </summary>
    Public Function APICTKTick_Use(ByRef psCheckno As String) As Boolean
        APICTKTick_Use = False
        On Error GoTo EH
        Dim CTKData As UDT_CTK, strData As String, vRMSG As String, sPara As String()
        Dim rs As FitsRS, vIsForIC As String, vNeedTicket As String, strRemark As String, vMsg As String, vCount As Integer
        Dim vStoryid As String
        rs = goFC.Execute("")
        vNeedTicket = "N"
        vIsForIC = "N"
        vCount = 0
        vSQL = "SELECT OrderAmt from OCHECK where CheckNo = " & QuotStr(psCheckno)
        rs = goFC.Execute(vSQL)
        ' An OrderAmt of "0" selects the OCHECK join, which has no invoice column, so the invoice
        ' slot in the request stays empty. Otherwise the Invoice join supplies the invoice number.
        If rs("OrderAmt") = "0" Then vNeedTicket = "Y"
        vSQL = "SELECT ItemName, Remark from orderI where RefCheckNo = " & QuotStr(psCheckno)
        rs = goFC.Execute(vSQL)
        strRemark = "本帳單中有禮券核銷, 請確認收到紙本禮券:" & vbCrLf & vbCrLf
        Do While rs.EOF = False
            If rs("ItemName") = "路易莎總公司禮券(核銷)" Or rs("ItemName") = "青焰禮券(核銷)" Then
                vIsForIC = "Y"
                vCount = vCount + 1
                strData = strData & rs("itemname") & rs("remark") & vbCrLf
            End If
            rs.MoveNext()
        Loop

        If vIsForIC = "Y" Then
            strData = strRemark & strData & vbCrLf & vbCrLf & "共 " & vCount & " 張票券"
            frmMsg.ShowMsg(strData)
        Else
            Exit Function
        End If
        If vNeedTicket = "Y" Then
            '2024-08-16 改成全產品可沖正
            vSQL = "SELECT t.OPDate, t.OrderDate,t.ItemName,t.Amt, t.DelMark, t.Remark, t.RefCheckNo"
            vSQL &= " , i.CheckNo, i.storeID"
            vSQL &= " FROM OCHECK i LEFT JOIN OrderI t "
            vSQL &= "   ON i.CheckNo = t.RefCheckNo"
            vSQL &= " where t.opdate is null "
            vSQL &= "   and t.refcheckno = " & QuotStr(psCheckno)
            rs = goFC.Execute(vSQL)
            Do While rs.EOF = False
                Select Case rs("ItemName")
                    Case "路易莎總公司禮券(核銷)", "青焰禮券(核銷)"
                        If rs("remark").StartsWith("~") Then
                            strRemark = rs("remark").Substring(1)
                            ' Record layout: ticket, store, check, invoice (empty here), then 0
                            ' for a redemption. APICTKTick_UseCancel sends 1 in the last slot to
                            ' undo it.
                            vRMSG = strRemark & "," & rs("StoreID") & "," & psCheckno & ",,0"
                            WriteLog(vRMSG)
                            CTKData.TKAPID = "VALTANO"
                            CTKData.TxnType = "USETICKS"
                            CTKData.OtherPay_PayInfo = vRMSG
                            CTKData.CALL_TIME_OUT = 3
                            CTKData.Quantity = 0
                            If ProcAPICTK(CTKData) = False Then
                                frmMsg.ShowMsg(CTKData.ErrorMsg)
                                Exit Function
                            End If
                            sPara = Split(CTKData.RMSG, ",")
                            ' A first reply field of "0" means the ticket was refused, and the
                            ' routine stops without sending the remaining tickets.
                            If sPara(0) = "0" Then
                                vMsg = "本票券無法核銷, 請聯繫發券單位"
                                frmMsg.ShowMsg(vMsg)
                                Exit Function
                            End If
                            vMsg = "券核銷完成:" & CTKData.RMSG
                            WriteLog(vMsg)
                        Else
                            vMsg = "有使用票券, 但是票券號碼資料錯誤" & vbCrLf
                            vMsg = vMsg & "結帳作業已經完成但是無法核銷票券" & vbCrLf
                            vMsg = vMsg & "請拍照票券並且使用人工作業核銷"
                            frmMsg.ShowMsg(vMsg)
                            WriteLog(vMsg)
                        End If
                End Select
                rs.MoveNext()
            Loop
        Else
            vSQL = "SELECT t.OPDate, t.OrderDate,t.ItemName,t.Amt, t.DelMark, t.Remark, t.RefCheckNo" _
                    & " , i.InvNo, i.CheckNo, i.storeID"
            vSQL &= " FROM Invoice i LEFT JOIN OrderI t "
            vSQL &= "   ON i.CheckNo = t.RefCheckNo"
            vSQL &= " where t.opdate is null "
            vSQL &= "   and t.refcheckno = " & QuotStr(psCheckno)
            rs = goFC.Execute(vSQL)
            Do While rs.EOF = False
                Select Case rs("ItemName")
                    Case "路易莎總公司禮券(核銷)", "青焰禮券(核銷)"
                        If rs("remark").StartsWith("~") Then
                            strRemark = rs("remark").Substring(1)
                            vRMSG = strRemark & "," & rs("StoreID") & "," & psCheckno & "," &
                                    rs("InvNo") & ",0"
                            WriteLog(vRMSG)
                            CTKData.TKAPID = "VALTANO"
                            CTKData.TxnType = "USETICKS"
                            CTKData.OtherPay_PayInfo = vRMSG
                            CTKData.CALL_TIME_OUT = 3
                            CTKData.Quantity = 0
                            If ProcAPICTK(CTKData) = False Then
                                frmMsg.ShowMsg(CTKData.ErrorMsg)
                                Exit Function
                            End If
                            sPara = Split(CTKData.RMSG, ",")
                            If sPara(0) = "0" Then
                                vMsg = "本票券無法核銷, 請聯繫發券單位"
                                frmMsg.ShowMsg(vMsg)
                                Exit Function
                            End If
                            vMsg = "核銷完成:" & CTKData.RMSG
                            WriteLog(vMsg)
                        Else
                            vMsg = "有使用票券, 但是票券號碼資料錯誤" & vbCrLf
                            vMsg = vMsg & "結帳作業已經完成但是無法核銷票券" & vbCrLf
                            vMsg = vMsg & "請拍照票券並且使用人工作業核銷"
                            frmMsg.ShowMsg(vMsg)
                            WriteLog(vMsg)
                        End If
                End Select
                rs.MoveNext()
            Loop
        End If
        strRemark = "本帳單中有禮券核銷:" & vbCrLf & vbCrLf
        strData = strRemark & strData & vbCrLf & vbCrLf & "核銷完成"
        frmMsg.ShowMsg(strData)
        WriteLog(vMsg)

        APICTKTick_Use = True
        Exit Function
EH:
        ErrorSave("APICTKTick_Use")
        Resume Next
    End Function


    ''' <summary>
    ''' Marks the paper gift certificates sold on a check as sold, with one BUYTICKS request per
    ''' sale line whose remark starts with "~". The reply's first field must be "1", or the routine
    ''' stops with False. A check without such lines returns False at once.
    ''' </summary>
    Public Function APICTKTick_Buy(ByRef psCheckno As String) As Boolean
        APICTKTick_Buy = False
        On Error GoTo EH
        Dim CTKData As UDT_CTK, strData As String, vRMSG As String, sPara As String()
        Dim rs As FitsRS, vIsForIC As String, vNeedTicket As String, strRemark As String, vMsg As String, vCount As Integer
        Dim vTicketNo As String
        rs = goFC.Execute("")
        vIsForIC = "N"
        vSQL = "SELECT ItemName, Remark from orderI where RefCheckNo = " & QuotStr(psCheckno)
        rs = goFC.Execute(vSQL)
        strRemark = "本帳單中有禮券銷售, 請確認紙本禮券:" & vbCrLf & vbCrLf
        Do While rs.EOF = False
            If rs("ItemName") = "路易莎總公司禮券(銷售)" Or rs("ItemName") = "青焰禮券(銷售)" Then
                vIsForIC = "Y"
                vCount = vCount + 1
                strData = strData & rs("itemname") & rs("remark") & vbCrLf
            End If
            rs.MoveNext()
        Loop

        If vIsForIC = "Y" Then
            strData = strRemark & strData & vbCrLf & vbCrLf & "共 " & vCount & " 張票券"
            frmMsg.ShowMsg(strData)
        Else
            Exit Function
        End If
        vSQL = "SELECT t.OPDate, t.OrderDate,t.ItemName,t.Amt, t.DelMark, t.Remark, t.RefCheckNo" _
                    & " , i.InvNo, i.CheckNo, i.storeID"
        vSQL &= " FROM Invoice i LEFT JOIN OrderI t "
        vSQL &= "   ON i.CheckNo = t.RefCheckNo"
        vSQL &= " where t.opdate is null "
        vSQL &= "   and t.refcheckno = " & QuotStr(psCheckno)
        rs = goFC.Execute(vSQL)
        Do While rs.EOF = False
            Select Case rs("ItemName")
                Case "路易莎總公司禮券(銷售)", "青焰禮券(銷售)" '管制upload回中介後台後, 可以才能扣除
                    If rs("remark").StartsWith("~") Then
                        vTicketNo = rs("remark").Substring(1)
                        ' Record layout: store, check, invoice, "0", "0", amount, ticket.
                        ' APICTKTick_UseCancel sends "1" in the fourth field to withdraw a sale.
                        vRMSG = rs("StoreID") & "," & psCheckno & "," & rs("InvNo") & ",0,0," & rs("Amt") & "," & vTicketNo
                        WriteLog(vRMSG)
                        CTKData.TKAPID = "VALTANO"
                        CTKData.TxnType = "BUYTICKS"
                        CTKData.OtherPay_PayInfo = vRMSG
                        CTKData.CALL_TIME_OUT = 3
                        CTKData.Quantity = 0
                        If ProcAPICTK(CTKData) = False Then
                            frmMsg.ShowMsg(CTKData.ErrorMsg)
                            Exit Function
                        End If
                        sPara = Split(CTKData.RMSG, ",")
                        If sPara(0) <> "1" Then
                            vMsg = "票券: " & vTicketNo & vbCrLf
                            vMsg = vMsg & "無法修改銷售狀態, 請拍下此訊息, 聯繫發券單位後台調整"
                            frmMsg.ShowMsg(vMsg)
                            WriteLog(vMsg)
                            Exit Function
                        Else
                            vMsg = "票券: " & vTicketNo & " 銷售完成"
                            WriteLog(vMsg)
                        End If
                    Else
                        vMsg = "有使用票券, 但是票券號碼: " & vTicketNo & " 資料錯誤" & vbCrLf
                        vMsg = vMsg & "結帳作業已經完成但是無法更新票券狀態成已銷售" & vbCrLf
                        vMsg = vMsg & "請拍照票券並且使用人工作業調整"
                        frmMsg.ShowMsg(vMsg)
                        WriteLog(vMsg)
                    End If
            End Select
            rs.MoveNext()
        Loop

        strRemark = "銷售完成: 本帳單中有禮券:" & vbCrLf & vbCrLf
        strData = strRemark & strData
        frmMsg.ShowMsg(strData)
        WriteLog(vMsg)

        APICTKTick_Buy = True
        Exit Function
EH:
        ErrorSave("APICTKTick_Buy")
        Resume Next
    End Function

    ''' <summary>
    ''' Reports whether the reply file has arrived with content. It copies apiout.txt to OUT_2.txt
    ''' and reads only the copy, so this process does not hold open the file APICTK.EXE writes. True
    ''' means the copy has a non-blank line.
    ''' </summary>
    Public Function CheckAPICTKOUT() As Boolean
        On Error GoTo EH
        Dim vPathIn As String, vPathOut As String
        Dim SR As StreamReader
        Dim sData As String
        CheckAPICTKOUT = False
        vPathIn = "C:\APICTK\apiout.txt"
        vPathOut = "C:\APICTK\OUT_2.txt"
        If FileExists(vPathIn) = False Then Exit Function
        FileCopy(vPathIn, vPathOut)
        sData = ""
        SR = New StreamReader(FSPath(vPathOut), System.Text.Encoding.Default)
        Do While Not SR.EndOfStream '讀出店家資料的最新一筆資訊
            sData = SR.ReadLine
            If sData.Trim <> "" Then Exit Do
        Loop
        If sData = "" Then GoTo EXT
        CheckAPICTKOUT = True
EXT:
        On Error Resume Next
        SR.Close()
        Exit Function
EH:
        ErrorSave("bmCTK_CheckAPICTKOUT")
        Resume Next
    End Function

    ''' <summary>
    ''' Undoes gift-certificate redemptions and sales on a check before it is voided. For each such
    ''' line, the cashier must enter the ticket number; a wrong number asks again, and cancelling
    ''' the input stops the void with False. Redemptions are then undone with USETICKS ending in 1,
    ''' and sales with BUYTICKS carrying 1 in the fourth field. A check without ticket lines returns
    ''' True.
    ''' </summary>
    Public Function APICTKTick_UseCancel(ByRef psCheckno As String) As Boolean
        APICTKTick_UseCancel = False
        On Error GoTo EH
        Dim CTKData As UDT_CTK, strData As String, vRMSG As String, sPara As String()
        Dim rs As FitsRS, vIsForIC As String, vIsForImal As String, vIsTake As String, vNeedTicket As String, strRemark As String, vMsg As String, vVipIC As String
        Dim vStoryid As String, vRefCheckNo As String
        Dim vOpDate As String, vInvNo As String, vStoreID As String, vAmt As String, vOrderCode As String, vServType As String, vNeedPrint As String, vRefITem As String
        rs = goFC.Execute("")
        vNeedTicket = "N"
        vIsForIC = "N"
        vIsTake = "N"
        vVipIC = "N"
        vIsForImal = "N"
        vSQL = "SELECT ItemName, Remark from orderI where RefCheckNo = " & QuotStr(psCheckno)
        rs = goFC.Execute(vSQL)


        Do While rs.EOF = False
            Select Case rs("ItemName")
                Case "路易莎總公司禮券(核銷)", "青焰禮券(核銷)"
                    vMsg = "本帳單中有禮券核銷" & vbCrLf & vbCrLf & "請依照螢幕訊息輸入要取消核銷的禮券號碼" & vbCrLf & vbCrLf
                    frmMsg.ShowMsg(vMsg)
                    ' vIsTake is reset for each ticket line and set after its number is confirmed,
                    ' so after the loop it shows whether any ticket was confirmed. vIsForImal and
                    ' vVipIC record which kind was confirmed.
                    vIsTake = "N" 'Y:已輸入禮券號碼, N:還沒輸入
                    vIsForImal = "N" 'Y:有要取消核銷的禮券
                    Do While vIsTake <> "Y"
                        If frmANumKey.ShowInput(vRMSG) = False Then
                            vMsg = "票券號碼輸入取消, 作廢發票中斷"
                            frmMsg.ShowMsg(vMsg)
                            Exit Function
                        End If

                        ' Substring(1) drops the first character of the remark, which the later
                        ' queries expect to be "~", so the entered number is compared with the
                        ' bare ticket number.
                        If vRMSG = rs("remark").Substring(1) Then
                            vMsg = "票券號碼輸入正確"
                            frmMsg.ShowMsg(vMsg)
                            vIsTake = "Y"
                            vIsForImal = "Y"
                            strData = strData & vbCrLf & "票券 " & rs("itemname") & vbCrLf & "號碼: " & vRMSG & vbCrLf
                        Else
                            vMsg = "票券號碼輸入錯誤, 請重複輸入"
                            frmMsg.ShowMsg(vMsg)
                        End If
                    Loop
            End Select
            Select Case rs("ItemName")
                Case "路易莎總公司禮券(銷售)", "青焰禮券(銷售)"
                    vMsg = "本帳單中有禮券銷售" & vbCrLf & vbCrLf & "請依照螢幕訊息輸入要取消銷售的禮券號碼" & vbCrLf & vbCrLf
                    frmMsg.ShowMsg(vMsg)
                    vIsTake = "N" 'Y:已輸入禮券號碼, N:還沒輸入
                    vVipIC = "N" 'Y:有要取消銷售的禮券
                    Do While vVipIC <> "Y"
                        If frmANumKey.ShowInput(vRMSG) = False Then
                            vMsg = "票券號碼輸入取消, 作廢發票中斷"
                            frmMsg.ShowMsg(vMsg)
                            Exit Function
                        End If

                        If vRMSG = rs("remark").Substring(1) Then
                            vMsg = "票券號碼輸入正確"
                            frmMsg.ShowMsg(vMsg)
                            vIsTake = "Y"
                            vVipIC = "Y"
                            strData = strData & vbCrLf & "票券 " & rs("itemname") & vbCrLf & "號碼: " & vRMSG & vbCrLf
                        Else
                            vMsg = "票券號碼輸入錯誤, 請重複輸入"
                            frmMsg.ShowMsg(vMsg)
                        End If
                    Loop
            End Select
            rs.MoveNext()

        Loop
        vSQL = "SELECT OrderAmt from OCHECK where CheckNo = " & QuotStr(psCheckno)
        rs = goFC.Execute(vSQL)
        ' As in APICTKTick_Use, an OrderAmt of "0" selects the join without an invoice number.
        If rs("OrderAmt") = "0" Then vNeedTicket = "Y"
        If vIsTake = "Y" Then
            If vIsForImal = "Y" Then
                vMsg = "以下票券將進行取消核銷, 取消完畢後提示 " & vbCrLf
                vMsg = vMsg & strData
                frmMsg.ShowMsg(vMsg)
                If vNeedTicket = "Y" Then
                    vSQL = "SELECT t.OPDate, t.OrderDate,t.ItemName,t.Amt, t.DelMark, t.Remark, t.RefCheckNo"
                    vSQL &= " , i.CheckNo, i.storeID"
                    vSQL &= " FROM OCHECK i LEFT JOIN OrderI t "
                    vSQL &= "   ON i.CheckNo = t.RefCheckNo"
                    vSQL &= " where t.opdate is null "
                    vSQL &= "   and t.refcheckno = " & QuotStr(psCheckno)
                    rs = goFC.Execute(vSQL)
                    Do While rs.EOF = False
                        Select Case rs("ItemName")
                            Case "路易莎總公司禮券(核銷)", "青焰禮券(核銷)" '管制upload回中介後台後, 可以才能扣除
                                If rs("remark").StartsWith("~") Then
                                    strRemark = rs("remark").Substring(1)
                                    vRMSG = strRemark & "," & rs("StoreID") & "," & psCheckno & ",,1"
                                    vMsg = "開始取消核銷票券:" & vRMSG
                                    WriteLog(vMsg)
                                    CTKData.TKAPID = "VALTANO"
                                    CTKData.TxnType = "USETICKS"
                                    CTKData.OtherPay_PayInfo = vRMSG
                                    CTKData.CALL_TIME_OUT = 3
                                    CTKData.Quantity = 0
                                    If ProcAPICTK(CTKData) = False Then
                                        frmMsg.ShowMsg(CTKData.ErrorMsg)
                                        Exit Function
                                    End If
                                    sPara = Split(CTKData.RMSG, ",")
                                    If sPara(0) = "0" Then
                                        vMsg = "本票券無法取消核銷, 請聯繫發券單位"
                                        frmMsg.ShowMsg(vMsg)
                                        Exit Function
                                    End If
                                    vMsg = "本票券取消核銷完成"
                                    frmMsg.ShowMsg(vMsg)
                                Else
                                    vMsg = "有使用票券, 但是票券號碼資料錯誤" & vbCrLf
                                    vMsg = vMsg & "結帳作業已經完成但是無法取消核銷票券" & vbCrLf
                                    vMsg = vMsg & "請拍照票券並且使用人工作業取消核銷"
                                    frmMsg.ShowMsg(vMsg)
                                    WriteLog(vMsg)
                                End If
                        End Select
                        rs.MoveNext()
                    Loop
                Else
                    vSQL = "SELECT t.OPDate, t.OrderDate,t.ItemName,t.Amt, t.DelMark, t.Remark, t.RefCheckNo" _
                    & " , i.InvNo, i.CheckNo, i.storeID"
                    vSQL &= " FROM Invoice i LEFT JOIN OrderI t "
                    vSQL &= "   ON i.CheckNo = t.RefCheckNo"
                    vSQL &= " where t.opdate is null "
                    vSQL &= "   and t.refcheckno = " & QuotStr(psCheckno)
                    rs = goFC.Execute(vSQL)
                    Do While rs.EOF = False
                        Select Case rs("ItemName")
                            Case "路易莎總公司禮券(核銷)", "青焰禮券(核銷)"
                                If rs("remark").StartsWith("~") Then
                                    strRemark = rs("remark").Substring(1)
                                    vRMSG = strRemark & "," & rs("StoreID") & "," & psCheckno & "," & rs("InvNo") & ",1"
                                    vMsg = "開始取消核銷票券:" & vRMSG
                                    WriteLog(vMsg)
                                    CTKData.TKAPID = "VALTANO"
                                    CTKData.TxnType = "USETICKS"
                                    CTKData.OtherPay_PayInfo = vRMSG
                                    CTKData.CALL_TIME_OUT = 3
                                    CTKData.Quantity = 0
                                    If ProcAPICTK(CTKData) = False Then
                                        frmMsg.ShowMsg(CTKData.ErrorMsg)
                                        Exit Function
                                    End If
                                    sPara = Split(CTKData.RMSG, ",")
                                    If sPara(0) = "0" Then
                                        vMsg = "本票券無法取消核銷, 請聯繫發券單位"
                                        frmMsg.ShowMsg(vMsg)
                                        Exit Function
                                    End If
                                    vMsg = "本票券取消核銷完成"
                                    frmMsg.ShowMsg(vMsg)
                                Else
                                    vMsg = "有使用票券, 但是票券號碼資料錯誤" & vbCrLf
                                    vMsg = vMsg & "無法取消核銷, 也無法繼續帳務作廢作業" & vbCrLf
                                    vMsg = vMsg & "請與資訊單位聯繫"
                                    frmMsg.ShowMsg(vMsg)
                                    WriteLog(vMsg)
                                    Exit Function
                                End If
                        End Select
                        rs.MoveNext()
                    Loop
                    vMsg = "所有票券完成取消核銷作業, 系統開始作業發票作業"
                    frmMsg.ShowMsg(vMsg)
                    WriteLog(vMsg)
                End If

            End If
            If vVipIC = "Y" Then
                vMsg = "以下票券將進行取消銷售, 取消完畢後提示 " & vbCrLf
                vMsg = vMsg & strData
                frmMsg.ShowMsg(vMsg)
                vSQL = "SELECT t.OPDate, t.OrderDate,t.ItemName,t.Amt, t.DelMark, t.Remark, t.RefCheckNo"
                vSQL &= " , i.InvNo, i.CheckNo, i.storeID"
                vSQL &= " FROM Invoice i LEFT JOIN OrderI t "
                vSQL &= "   ON i.CheckNo = t.RefCheckNo"
                vSQL &= " where t.opdate is null "
                vSQL &= "   and t.refcheckno = " & QuotStr(psCheckno)
                rs = goFC.Execute(vSQL)
                Do While rs.EOF = False
                    Select Case rs("ItemName")
                        Case "路易莎總公司禮券(銷售)", "青焰禮券(銷售)" ' 開始進行銷售沖正作業
                            If rs("remark").StartsWith("~") Then
                                strRemark = rs("remark").Substring(1)
                                ' Same layout as APICTKTick_Buy, but with "1" in the fourth field
                                ' to withdraw the sale. A reply other than "1" stops the void with
                                ' False.
                                vRMSG = rs("StoreID") & "," & psCheckno & "," & rs("InvNo") & ",1,0," & rs("Amt") & "," & strRemark
                                vMsg = "開始更新票券:" & vRMSG & "狀態取消銷售"
                                WriteLog(vMsg)
                                CTKData.TKAPID = "VALTANO"
                                CTKData.TxnType = "BUYTICKS"
                                CTKData.OtherPay_PayInfo = vRMSG
                                CTKData.CALL_TIME_OUT = 3
                                CTKData.Quantity = 0
                                If ProcAPICTK(CTKData) = False Then
                                    frmMsg.ShowMsg(CTKData.ErrorMsg)
                                    Exit Function
                                End If
                                sPara = Split(CTKData.RMSG, ",")

                                If sPara(0) <> "1" Then
                                    vMsg = "票券: " & strRemark & vbCrLf
                                    vMsg = vMsg & "無法取消銷售狀態, 請拍下此訊息, 聯繫發券單位後台調整" & vbCrLf & vbCrLf
                                    vMsg = vMsg & "帳務無法繼續作廢 : " & psCheckno
                                    frmMsg.ShowMsg(vMsg)
                                    WriteLog(vMsg)
                                    Exit Function
                                Else
                                    vMsg = "帳單:" & psCheckno & "票券: " & strRemark & " 取銷銷售完成"
                                    WriteLog(vMsg)
                                End If
                            Else
                                vMsg = "有銷售票券, 但是票券號碼: " & strRemark & " 資料錯誤" & vbCrLf
                                vMsg = vMsg & "取消銷售作業無法完" & vbCrLf
                                vMsg = vMsg & "請拍照票通知資訊單位"
                                frmMsg.ShowMsg(vMsg)
                                WriteLog(vMsg)
                                Exit Function
                            End If
                    End Select
                    rs.MoveNext()
                Loop
                vMsg = "所有票券完成取消核銷作業, 系統開始作業發票作業"
                frmMsg.ShowMsg(vMsg)
                WriteLog(vMsg)
            End If
        End If
        APICTKTick_UseCancel = True
        Exit Function
EH:
        ErrorSave("APICTKTick_UseCancel")
        Resume Next
    End Function


End Module
