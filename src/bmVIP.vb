Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

''' <summary>
''' Member, ticket, point and stored-value-card calls. The member/ticket services (TH points,
''' TAOD, 墨攻 Zalteza tickets, ticket reversal) are reached through CTK.exe with bmCTK.ProcCTK;
''' each function names its TKAPID/TxnType, what it puts in TKNo/CTK_Request/TxnAmt and how it
''' reads RMSG (comma separated), so a CTK stand-in can answer it. The stored-value card machine
''' is reached through files in SVC_DIR (see ProcSVC). Results are logged in VCARDLOG.
''' </summary>
Public Module bmVIP

    ''' <summary>Folder of the stored-value card machine's exchange files (xxPARAM SVC_DIR).</summary>
    Public SVC_DIR As String = ""
    ''' <summary>Coupon id of the stored-value amount (xxPARAM SVC_CardAmtID).</summary>
    Public gvSVC_CardAmtID As String = ""
    ''' <summary>Coupon id of the card points (xxPARAM SVC_CouponID).</summary>
    Public gvSVC_CouponID As String = ""

    Private Const TH_APID As String = "TH"
    Private Const TK_REDEEMED As String = "票券核銷"
    Private Const REVERSED As String = "已沖正"

    ''' <summary>Runs one CTK request; on failure logs and (arg 2) shows the error.</summary>
    Private Function CallCTK(ByRef puCTK As bmCTK.UDT_CTK, ByVal pbShowErr As Boolean) As Boolean
        If puCTK.CALL_TIME_OUT = 0 Then puCTK.CALL_TIME_OUT = 30
        CallCTK = bmCTK.ProcCTK(puCTK, False)
        If Not CallCTK Then
            WriteLog("CTK " & puCTK.TKAPID & "/" & puCTK.TxnType & ": " & puCTK.ErrorMsg)
            If pbShowErr And puCTK.ErrorMsg <> "" Then frmMsg.ShowMsg(puCTK.ErrorMsg, "", False)
        End If
    End Function

    Private Function Field(ByVal psText As String, ByVal piIndex As Integer) As String
        Dim la() As String = Split(If(psText, ""), ",")
        If piIndex > UBound(la) Then Return ""
        Return Trim(la(piIndex))
    End Function

#Region "TH points (TKAPID TH)"
    ''' <summary>Member and points: TH/QUERYVIP, CTK_Request = member no or phone; RMSG "VIPNo,Name,Point".
    ''' Arg 1 gets the member number, arg 2 the points; arg 3 shows them.</summary>
    Public Function TKPointQuery(ByRef psVIPNo As Object, ByRef pvPoint As Object, Optional ByVal pbShowMsg As Boolean = True) As Boolean
        Dim lu As New bmCTK.UDT_CTK
        lu.TKAPID = TH_APID : lu.TxnType = "QUERYVIP" : lu.CTK_Request = Trim(NzStr(psVIPNo))
        If Not CallCTK(lu, pbShowMsg) Then Return False
        If Field(lu.RMSG, 0) <> "" Then psVIPNo = Field(lu.RMSG, 0)
        pvPoint = ValFS(Field(lu.RMSG, 2))
        If pbShowMsg Then frmMsg.ShowMsg(_T("會員編號", "") & ":" & NzStr(psVIPNo) & vbCrLf & _T("姓名", "") & ":" & Field(lu.RMSG, 1) & vbCrLf & _T("點數", "") & ":" & NzStr(pvPoint), "", False)
        Return True
    End Function

    ''' <summary>Deducts points: TH/DEDUCT, TKNo = member no, TxnAmt = the amount that may be deducted;
    ''' RMSG "Deducted,Balance". Arg 3 gets the pay line amount (minus the deducted amount).</summary>
    Public Function TKPointDeduct(ByVal psVIPNo As String, ByVal piCanRedeem As Integer, ByRef piDeducted As Integer) As Boolean
        Dim lu As New bmCTK.UDT_CTK
        lu.TKAPID = TH_APID : lu.TxnType = "DEDUCT" : lu.TKNo = psVIPNo : lu.TxnAmt = piCanRedeem
        lu.CTK_Request = psVIPNo & "," & piCanRedeem
        If Not CallCTK(lu, True) Then Return False
        piDeducted = -Math.Abs(CInt(ValFS(Field(lu.RMSG, 0))))
        WriteLog("TKPointDeduct " & psVIPNo & ": " & lu.RMSG)
        Return True
    End Function

    ''' <summary>Gives deducted points back: TH/VOID, TKNo = member no, TxnAmt = the points (sign ignored).</summary>
    Public Function TKPointVoid(ByVal psVIPNo As String, ByVal piPoint As Object) As Boolean
        Dim lu As New bmCTK.UDT_CTK
        lu.TKAPID = TH_APID : lu.TxnType = "VOID" : lu.TKNo = psVIPNo : lu.TxnAmt = Math.Abs(CDec(ValFS(piPoint)))
        lu.CTK_Request = psVIPNo & "," & lu.TxnAmt
        Return CallCTK(lu, True)
    End Function
#End Region

#Region "TAOD (TKAPID TAOD)"
    ''' <summary>Member query: TAOD/QUERYVIP, CTK_Request = phone; RMSG "VIPNo,Name,CardType,Point".
    ''' Shows the member; arg 1 gets the member number.</summary>
    Public Function VIPQuery_TAOD(ByRef psNo As Object) As Boolean
        Dim lu As New bmCTK.UDT_CTK
        lu.TKAPID = "TAOD" : lu.TxnType = "QUERYVIP" : lu.CTK_Request = Trim(NzStr(psNo))
        If Not CallCTK(lu, True) Then Return False
        If Field(lu.RMSG, 0) <> "" Then psNo = Field(lu.RMSG, 0)
        frmMsg.ShowMsg("會員查詢OK" & vbCrLf & "會員編號:" & NzStr(psNo) & vbCrLf & "會員姓名:" & Field(lu.RMSG, 1) & vbCrLf &
            "會員卡別:" & Field(lu.RMSG, 2) & vbCrLf & "累積點數:" & Field(lu.RMSG, 3), "", False)
        Return True
    End Function

    ''' <summary>Token for a coupon redemption: TAOD/GETTOKEN, CTK_Request = card (phone) no;
    ''' RMSG "Token,SecretKey" into args 2 and 3.</summary>
    Public Function VIPToken_TAOD(ByVal psCardNo As String, ByRef psToken As String, ByRef psSecretKey As String) As Boolean
        Dim lu As New bmCTK.UDT_CTK
        lu.TKAPID = "TAOD" : lu.TxnType = "GETTOKEN" : lu.CTK_Request = psCardNo
        If Not CallCTK(lu, True) Then Return False
        psToken = Field(lu.RMSG, 0)
        psSecretKey = Field(lu.RMSG, 1)
        Return psToken <> ""
    End Function

    ''' <summary>Reverses a point accrual: TAOD/CANCELTXN, TKNo = the transaction to cancel,
    ''' CTK_Request = "RNo,VIPNo".</summary>
    Public Function CancelTransaction(ByVal psToCancelNo As String, ByVal psRNo As String, ByVal psVIPNo As String) As Boolean
        Dim lu As New bmCTK.UDT_CTK
        lu.TKAPID = "TAOD" : lu.TxnType = "CANCELTXN" : lu.TKNo = psToCancelNo : lu.CTK_Request = psRNo & "," & psVIPNo
        Return CallCTK(lu, True)
    End Function

    ''' <summary>Gives a used coupon back: TAOD/REFUNDGIFT, TKNo = the transaction, CTK_Request = the
    ''' coupon data of the log row.</summary>
    Public Function RefundGift(ByVal psToCancelNo As String, ByVal psGiftInfo As String) As Boolean
        Dim lu As New bmCTK.UDT_CTK
        lu.TKAPID = "TAOD" : lu.TxnType = "REFUNDGIFT" : lu.TKNo = psToCancelNo : lu.CTK_Request = psGiftInfo
        Return CallCTK(lu, True)
    End Function
#End Region

#Region "Tickets"
    ''' <summary>True when the bill has redeemed tickets not yet reversed (VCARDLOG 票券核銷).</summary>
    Public Function ChkTKRecord(ByVal psCheckNo As Object) As Boolean
        On Error GoTo L1
        ChkTKRecord = Not ParamQuery(Nothing, "SELECT RNo FROM VCARDLOG WHERE RefCheckNo = ? AND TxnType = ? AND COALESCE(POSID, '') <> ?",
            Trim(NzStr(psCheckNo)), TK_REDEEMED, REVERSED).EOF
L0:
        Exit Function
L1:
        ErrorProc("ChkTKRecord")
        Resume L0
    End Function

    ''' <summary>Reverses the bill's redeemed tickets: per VCARDLOG 票券核銷 row, CTK with TKAPID = the
    ''' row's Remark, TxnType VOIDTK, TKNo = the ticket (CardNo), CTK_Request = "TKNo,Qty"; the row's
    ''' POSID becomes 已沖正. False at the first failure.</summary>
    Public Function VoidTK(ByVal psCheckNo As Object) As Boolean
        Dim loRS As FitsRS, lu As bmCTK.UDT_CTK
        On Error GoTo L1
        VoidTK = False
        loRS = ParamQuery(Nothing, "SELECT RNo, CardNo, Remark, TxnPoint FROM VCARDLOG WHERE RefCheckNo = ? AND TxnType = ? AND COALESCE(POSID, '') <> ? ORDER BY RNo",
            Trim(NzStr(psCheckNo)), TK_REDEEMED, REVERSED)
        Do Until loRS.EOF
            lu = New bmCTK.UDT_CTK
            lu.TKAPID = Trim(NzStr(loRS(2))) : lu.TxnType = "VOIDTK" : lu.TKNo = NzStr(loRS(1))
            lu.CTK_Request = lu.TKNo & "," & If(ValFS(loRS(3)) = 0, 1, ValFS(loRS(3)))
            If Not CallCTK(lu, True) Then Exit Function
            ParamExecute(Nothing, "UPDATE VCARDLOG SET POSID = ? WHERE RNo = ?", REVERSED, CLng(ValFS(loRS(0))))
            loRS.MoveNext()
        Loop
        VoidTK = True
L0:
        Exit Function
L1:
        ErrorProc("VoidTK")
        Resume L0
    End Function

    ''' <summary>墨攻 (Zalteza) ticket redemption: asks the ticket number; ZALTEZA/REDEEM, TKNo = ticket,
    ''' CTK_Request = "TKNo,1"; logged as VCARDLOG 墨攻票券核銷 (RefCheckNo = CTK_TxnID).</summary>
    Public Sub Redeem_DRADAVEX_Zalteza(ByVal psItemName As String)
        Dim lvTK As Object = "", lu As New bmCTK.UDT_CTK
        On Error GoTo L1
        If Not frmANumKey.ShowInput2(lvTK, _T("請輸入票券號碼", ""), "") Then Exit Sub
        If Trim(NzStr(lvTK)) = "" Then Exit Sub
        lu.TKAPID = "ZALTEZA" : lu.TxnType = "REDEEM" : lu.TKNo = Trim(NzStr(lvTK)) : lu.CTK_Request = lu.TKNo & ",1"
        If Not CallCTK(lu, True) Then Exit Sub
        DRADAVEX_WriteVcardLog("墨攻票券核銷", fmAP03.lblVipNo.Text, lu.TKNo, "1", lu.CTK_TxnID, gStoreID, "ADD")
        frmMsg.ShowMsg(psItemName & " OK:" & lu.TKNo & vbCrLf & lu.RMSG, "", False)
L0:
        Exit Sub
L1:
        ErrorProc("Redeem_DRADAVEX_Zalteza")
        Resume L0
    End Sub

    ''' <summary>Reverses a 墨攻 ticket: asks the number; ZALTEZA/VOID, TKNo = ticket; the 墨攻票券核銷
    ''' log row is marked 已沖正.</summary>
    Public Sub Void_DRADAVEX_Zalteza()
        Dim lvTK As Object = "", lu As New bmCTK.UDT_CTK
        On Error GoTo L1
        If Not frmANumKey.ShowInput2(lvTK, _T("請輸入要取消的票券號碼", ""), "") Then Exit Sub
        If Trim(NzStr(lvTK)) = "" Then Exit Sub
        lu.TKAPID = "ZALTEZA" : lu.TxnType = "VOID" : lu.TKNo = Trim(NzStr(lvTK)) : lu.CTK_Request = lu.TKNo & ",1"
        If Not CallCTK(lu, True) Then Exit Sub
        DRADAVEX_WriteVcardLog("墨攻票券核銷", "", lu.TKNo, "", "", "", "UPDATE")
        frmMsg.ShowMsg(_T("取消核銷成功", "") & ":" & lu.TKNo, "", False)
L0:
        Exit Sub
L1:
        ErrorProc("Void_DRADAVEX_Zalteza")
        Resume L0
    End Sub

    ''' <summary>
    ''' VCARDLOG entry of the DRADAVEX/HIQ services. "ADD": a new row TxnType = arg 1, Remark = arg 2
    ''' (member/card), CardNo = arg 3 (coupon or check), TxnPoint = arg 4, RefCheckNo = arg 5 (the
    ''' service's transaction id), TxnDept = arg 6 (its terminal id), TxnAmt = arg 9. "UPDATE": the
    ''' earlier row is marked reversed (POSID 已沖正): found by TxnDept = arg 8, else by CardNo = arg 3
    ''' (and Remark = arg 2 when given), and CardNo = arg 10 when given.
    ''' </summary>
    Public Function DRADAVEX_WriteVcardLog(ByVal psTxnType As String, ByVal psRemark As String, ByVal psCardNo As String, ByVal psQty As String,
                                           ByVal psTxnID As String, ByVal psDept As String, ByVal psMode As String,
                                           Optional ByVal psOldDept As String = "", Optional ByVal psAmt As String = "", Optional ByVal psCheckNo As String = "") As Boolean
        Dim loLog As VCardLog, lsWhere As String, llArgs As New List(Of Object)
        On Error GoTo L1
        DRADAVEX_WriteVcardLog = False
        If UCase(psMode) = "UPDATE" Then
            llArgs.Add(REVERSED)
            If psOldDept <> "" Then
                lsWhere = "TxnDept = ?" : llArgs.Add(psOldDept)
            Else
                lsWhere = "CardNo = ?" : llArgs.Add(psCardNo)
                If psRemark <> "" Then lsWhere &= " AND Remark = ?" : llArgs.Add(psRemark)
            End If
            If psCheckNo <> "" Then lsWhere &= " AND CardNo = ?" : llArgs.Add(psCheckNo)
            ParamExecute(Nothing, "UPDATE VCARDLOG SET POSID = ? WHERE " & lsWhere, llArgs.ToArray)
        Else
            loLog = New VCardLog
            loLog.TxnType = psTxnType
            loLog.Remark = psRemark
            loLog.CardNo = psCardNo
            loLog.TxnPoint = ValFS(psQty)
            loLog.RefCheckNo = psTxnID
            loLog.TxnDept = psDept
            loLog.TxnAmt = ValFS(psAmt)
            loLog.TxnDate = gOPDate
            loLog.POSID = gPOSID
            loLog.UserID = gUserID
            If Not loLog.AddNew(FitsDB.goFC) Then Exit Function
        End If
        DRADAVEX_WriteVcardLog = True
L0:
        Exit Function
L1:
        ErrorProc("DRADAVEX_WriteVcardLog")
        Resume L0
    End Function
#End Region

#Region "Stored-value card (SVC)"
    ''' <summary>
    ''' One stored-value card machine transaction through files in SVC_DIR (stand-in protocol):
    ''' SVC_OUT.txt is deleted, SVC_IN.txt is written as one line
    ''' "TransType|CardType|TransAmt|CouponID|CheckNo|ROC|POSID|StoreID", then SVC_OUT.txt is awaited
    ''' (60 s): "ResponseCode|CardNo|BalPoint|ROC|Message", 00 = done. TransType: 01 balance query,
    ''' 11 credit-card charge (CardType 10), 61 top-up, 71 point deduction, 72 point exchange, 81
    ''' stored-value deduction, 82 its reversal, 86 point accrual, 85 its reversal. A done
    ''' transaction other than 01 is logged in VCARDLOG (TxnType = TransType, CardNo, TxnAmt,
    ''' TxnPoint = balance, Remark = ROC, RefCheckNo = arg 2's CheckNo) and its RNo put in
    ''' VCardLog_RNo; a reversal appends 作廢 to the Remark of the original row.
    ''' </summary>
    Public Function ProcSVC(ByRef puIn As UDT_SVC_InData, ByRef puOut As UDT_SVC_OutData) As Boolean
        Dim lsDir As String = FSPath(SVC_DIR), lsOut As String, la() As String, loLog As VCardLog
        Dim loWatch As Stopwatch
        On Error GoTo L1
        ProcSVC = False
        If Trim(SVC_DIR) = "" OrElse Not Directory.Exists(lsDir) Then
            frmMsg.ShowMsg("SVC_DIR參數設定錯誤, 目錄不存在:" & SVC_DIR, "", False)
            Exit Function
        End If
        lsOut = Path.Combine(lsDir, "SVC_OUT.txt")
        If File.Exists(lsOut) Then File.Delete(lsOut)
        File.WriteAllText(Path.Combine(lsDir, "SVC_IN.txt"), puIn.TransType & "|" & puIn.CardType & "|" & puIn.TransAmt & "|" & puIn.CouponID & "|" &
            puIn.CheckNo & "|" & puIn.ROC & "|" & gPOSID & "|" & gStoreID & vbCrLf, New UTF8Encoding(False))
        WriteLog("ProcSVC IN " & puIn.TransType & "/" & puIn.TransAmt & "/" & puIn.CheckNo)
        loWatch = Stopwatch.StartNew
        Do Until File.Exists(lsOut)
            If loWatch.Elapsed.TotalSeconds > 60 Then
                frmMsg.ShowMsg(_T("卡機沒有回應", ""), "", False)
                Exit Function
            End If
            Pause(0.2)
        Loop
        Pause(0.2)
        la = Split(File.ReadAllText(lsOut, Encoding.UTF8).Trim, "|")
        ReDim Preserve la(4)
        puOut.ResponseCode = Trim(la(0) & "")
        puOut.CardNo = Trim(la(1) & "")
        puOut.BalPoint = CDec(ValFS(la(2)))
        WriteLog("ProcSVC OUT " & Join(la, "|"))
        If puOut.ResponseCode <> "00" Then
            frmMsg.ShowMsg(_T("卡機交易失敗", "") & ":" & puOut.ResponseCode & " " & la(4), "", False)
            Exit Function
        End If
        If puIn.TransType <> "01" Then
            loLog = New VCardLog
            loLog.TxnType = puIn.TransType
            loLog.CardNo = puOut.CardNo
            loLog.TxnAmt = puIn.TransAmt
            loLog.TxnPoint = puOut.BalPoint
            loLog.Remark = If(Trim(la(3) & "") <> "", Trim(la(3)), puIn.ROC)
            loLog.RefCheckNo = If(puOut.CheckNo <> "", puOut.CheckNo, puIn.CheckNo)
            loLog.TxnDate = gOPDate
            loLog.TxnDept = gStoreID
            loLog.POSID = gPOSID
            loLog.UserID = gUserID
            If loLog.AddNew(FitsDB.goFC) Then puOut.VCardLog_RNo = CInt(ValFS(loLog.RNo))
            If (puIn.TransType = "82" Or puIn.TransType = "85") And puIn.ROC <> "" Then
                ParamExecute(Nothing, "UPDATE VCARDLOG SET Remark = ? WHERE RefCheckNo = ? AND Remark = ? AND TxnType IN ('81', '86', '92', '93')",
                    puIn.ROC & "作廢", puIn.CheckNo, puIn.ROC)
            End If
        End If
        ProcSVC = True
L0:
        Exit Function
L1:
        ErrorProc("ProcSVC")
        Resume L0
    End Function

    ''' <summary>
    ''' A card item of the order screen on the stored-value card machine (ProcSVC): the item name
    ''' gives the TransType (儲值抵扣 81, 點數抵扣 71, 加值/儲值卡加值/隨享卡加值/現金加值/信用加值 61,
    ''' 餘額查詢/查詢餘額 01, 多卡兌換/點數兌換 72, 點數積點 86), arg 2 the amount. Out: the VCARDLOG
    ''' RNo, the card number, the response code. A balance query shows the balance.
    ''' </summary>
    Public Function DoSVCCard(ByVal psItemName As String, ByRef pdAmt As Decimal, ByRef piLogRNo As Integer, ByRef psCardNo As String, ByRef psResponse As String) As Boolean
        Dim luIn As UDT_SVC_InData, luOut As UDT_SVC_OutData
        On Error GoTo L1
        DoSVCCard = False
        Select Case psItemName
            Case "儲值抵扣" : luIn.TransType = "81" : luIn.CouponID = gvSVC_CardAmtID
            Case "點數抵扣" : luIn.TransType = "71" : luIn.CouponID = gvSVC_CouponID
            Case "加值", "儲值卡加值", "隨享卡加值", "現金加值", "信用加值" : luIn.TransType = "61" : luIn.CouponID = gvSVC_CardAmtID
            Case "餘額查詢", "查詢餘額" : luIn.TransType = "01"
            Case "多卡兌換", "點數兌換" : luIn.TransType = "72" : luIn.CouponID = gvSVC_CouponID
            Case "點數積點" : luIn.TransType = "86" : luIn.CouponID = gvSVC_CouponID
            Case Else
                WriteLog("DoSVCCard: " & _T("不支援的項目", "") & " " & psItemName)
                Exit Function
        End Select
        luIn.CardType = ""
        luIn.TransAmt = Math.Abs(pdAmt)
        luIn.CheckNo = gPOSID
        luOut.CheckNo = gPOSID
        If Not ProcSVC(luIn, luOut) Then
            psResponse = luOut.ResponseCode
            Exit Function
        End If
        piLogRNo = luOut.VCardLog_RNo
        psCardNo = luOut.CardNo
        psResponse = luOut.ResponseCode
        If luIn.TransType = "01" Then
            frmMsg.ShowMsg(_T("卡號", "") & ":" & psCardNo & vbCrLf & _T("餘額", "") & ":" & luOut.BalPoint, "", False)
        End If
        DoSVCCard = True
L0:
        Exit Function
L1:
        ErrorProc("DoSVCCard")
        Resume L0
    End Function
#End Region

#Region "Orders"
    ''' <summary>
    ''' SOLMETIA order pick-up (訂單提貨): asks the order number, and adds a sub-order
    ''' "OrderNo-n" to PO_H (copy of the customer data, Status P, today's business date, remark = the
    ''' item name) for the goods taken now. Arg 1 (menu type) is logged.
    ''' </summary>
    Public Sub AddOrderPO_I_SOLMETIA(ByVal piTypeNo As Integer, ByVal psItemName As String)
        Dim lvNo As Object = "", lsNo As String, lsSub As String, liN As Integer
        On Error GoTo L1
        If Not frmANumKey.ShowInput2(lvNo, _T("請輸入訂單號碼", ""), "") Then Exit Sub
        lsNo = Trim(NzStr(lvNo))
        If lsNo = "" Then Exit Sub
        If ParamQuery(Nothing, "SELECT RNo FROM PO_H WHERE OrderNo = ?", lsNo).EOF Then
            frmMsg.ShowMsg(_T("無此訂單", "") & ":" & lsNo, "", False)
            Exit Sub
        End If
        liN = CInt(ValFS(ParamQuery(Nothing, "SELECT COUNT(*) FROM PO_H WHERE OrderNo LIKE ?", lsNo & "-%")(0))) + 1
        lsSub = lsNo & "-" & liN
        ParamExecute(Nothing, "INSERT INTO PO_H (OrderNo, OrderType, OrderDate, Status, CustName, TEL1, TEL2, VIPNo, StoreID, UserID, Remark)" &
            " SELECT ?, OrderType, ?, 'P', CustName, TEL1, TEL2, VIPNo, ?, ?, ? FROM PO_H WHERE OrderNo = ?",
            lsSub, CVDate(gOPDate), gStoreID, gUserID, psItemName, lsNo)
        WriteAPLog(App.EXEName, psItemName, lsNo & " -> " & lsSub & " (" & piTypeNo & ")")
        frmMsg.ShowMsg(_T("已新增子單號", "") & ":" & lsSub, "", False)
L0:
        Exit Sub
L1:
        ErrorProc("AddOrderPO_I_SOLMETIA")
        Resume L0
    End Sub
#End Region

End Module
