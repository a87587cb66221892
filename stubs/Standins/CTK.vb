Option Strict Off
Option Explicit On

' Stand-in for CTK.exe (C:\CTK\CTK.exe), the gateway to the payment, member, point and ticket
' services, in the file protocol of src/bmCTK.vb (ProcCTK): arguments = full paths of IN.txt and
' OUT.txt (else both beside it); IN.txt and the answer OUT.txt are UTF-8 "Key=Value" lines; the
' answer carries CTK_RCode ("0000" done, "0001" refused, "0002" unknown request), RMSG
' (comma-separated reply data), ErrorMsg when refused, CTK_TxnID, TKNo. It is written to
' a temp name and renamed.
' What it answers, by TxnType (service TKAPID is kept in the records):
'   PAYMENT / ORDERPAY           approve TxnAmt (> 0): RMSG "TxnID,Amount", CTK_TxnID = TxnID;
'                                recorded in the POS card log (VCARDLOG of the ConnectionString in
'                                AP03.exe.config beside it): RefCheckNo = CheckNo (else the POSID,
'                                which the POS replaces by the check), TxnType PAYMENT (UPAY
'                                悠遊付付款), CardNo = TxnID, TxnAmt, TxnDate = OPDate, POSID, UserID,
'                                Remark "TKAPID,TxnID"; its RNo answered as VCardLog_RNo; kept in
'                                CTK.payments ("TxnID=TKAPID,Amount,CheckNo,RNo,Barcode"); the paying
'                                barcode (TKNo, else field 3 of OtherPay_PayInfo) answered with its
'                                wallet of CTK.wallets ("Barcode=CardNo,Carrier,Status"): LINE_CardNo,
'                                CarrierCode and, with a carrier, OtherPay_RCarrierType 3J0002 and
'                                OtherPay_RCarrierCode (blank where it holds none); Status pending:
'                                recorded, answered 1099 (result unknown); lost: 1099, not recorded
'   QRYTXN (LPAY)                the payment CTK_Request of CTK.payments answered as PAYMENT answers
'   REFUND / CANCEL / VOID ...   reverse the payment CTK_TxnID (or TKNo, or the first field of
'                                CTK_Request): RMSG "TxnID,-Amount"; its card log row is marked
'                                reversed (POSID 已沖正)
'   GETPOINT / ADDPOINT / MIXTRANS  request "CheckNo,VIPNo,Amount" (four fields: the amount is field 3,
'                                and OCBS adds it to the stored amount): 1 point per 100 (MIXTRANS 0)
'                                added to the member: RMSG "Added,Total"; 12CM ADDPOINT request
'                                "Mobile,Amount,Desc,Items": RMSG "Added,Ref", the accrual kept in
'                                CTK.payments ("Ref=12CM,Points,VIPNo") so that a VOIDTXN of Ref
'                                takes the points back
'   CASHDIST                     request "Ref,VIPNo,Points": RMSG "Points,Remaining,Amount"
'                                (one point pays 1); "Ref,VIPNo,Amount,1" takes the stored amount
'                                (refused when short): RMSG "Amount,Remaining,Amount"
'   GETTOKEN (TAOD)              member (CTK_Request): RMSG "Token,SecretKey" made from its number
'   REDEEM (OCBS) / DEDUCTPT     request "VIPNo,Points": RMSG "Ref,Points,Remaining,Ref,VIPNo"
'   DEDUCT / VOID (TH)           member TKNo: DEDUCT takes the smaller of TxnAmt and its points: RMSG
'                                "Deducted,Balance"; VOID gives TxnAmt back: RMSG "1,Balance"
'   REDEEM / REDEEMTK / TKREDEEM / REFUNDTK / VOIDTK / VOID (ZALTEZA) / TKINFO / USEGIFT / QUERYTK /
'   禮券銷售 / 禮券核銷            a ticket (TKNo or the first field of CTK_Request): RMSG
'                                "ItemCode,TKNo,Price,Status,Name", TKAPID its issuer where its record
'                                names one; REDEEM*, USEGIFT, 禮券核銷 mark it used (REDEEM answers a
'                                CTK_TxnID; an OCBS / TF_M ticket: RMSG "ItemCode,Price,Points,
'                                Member,Member", the points its member has), REFUNDTK, VOIDTK and
'                                ZALTEZA VOID take the use back (12CM: the remark
'                                "VIPNo,POSID,Hash,Amount", the ticket whose hash it is; TAOD REFUNDGIFT:
'                                the coupon CTK_Request), 禮券銷售 marks it sold;
'                                LNTK TKNo "OPDate,TxnNo,Code,Qty,RefTxnNo": the ticket is Code, and
'                                a RefTxnNo (the redemption's TxnNo) takes its use back; 12CM
'                                QUERYTK answers the ticket's batch (its number) and REDEEMTK of
'                                the batch "ItemCode@Hash@POSID@Price"; HIQT QUERYTK (request
'                                "TKNo,0,S|U") sells (S) or uses (U) the voucher and answers
'                                "Name,Price,TKNo,Kind,Open" (Kind: the record's, else TKNo)
'   COUPSGQY / COUPREDM (DRADAVEX2)  member TKNo, coupon LINE_CardNo (a ticket): COUPSGQY RMSG
'                                "1,VIPNo,Coupon,Name|n|n" (n = 1 unused, 0 used); COUPREDM marks it
'                                used (JKOS_PayInfo "cancel": takes the use back): RMSG
'                                "1,VIPNo,Coupon,Ref,Quantity", Ref made from the coupon and LINE_PayInfo
'   COUPSEND (DRADAVEX2)         LINE_PayInfo "C,VIPNo,TxnID,Code,Qty": Qty new coupons of the code
'                                (its name and face value in CTK.coupons, "Code=Name,Price") for the
'                                member: RMSG "1,VIPNo,TxnID,Qty,PurchaseRef,c1|...|cQty"
'   COUPVOID / COUPMULT          COUPVOID takes sold coupons back (LINE_PayInfo "C,VIPNo,TxnID,c1|..."):
'                                RMSG "1,VIPNo,TxnID,Ref,c1|..."; COUPMULT uses the coupons of
'                                LINE_CardNo "c1|...": RMSG "1,VIPNo,c1@R1|...,c1|...,n,OPTime,VIPNo";
'                                all refused when one is unknown or not sold and unused
'   COUPONQY                     the member TKNo's unused coupons, one page: RMSG "1,VIPNo,-,rec,..."
'                                (rec "Name|normal|1|Coupon|||Coupon|ItemCode@Price"; none: "1,VIPNo,-,")
'   POINTRED / POINTADD          the member of LINE_PayInfo field 1 gives (field 7; refused when
'                                short) or gets back (field 4) points: RMSG "1,VIPNo,TxnID,Ref", TxnID
'                                field 2 of the request
'   VIPQUERY / QUERYVIP / CUSTDATA / USERDATA  member (first field of CTK_Request or TKNo; its
'                                number or mobile; USERDATA with neither: the card on the reader,
'                                CTK.reader "CardNo=VIPNo", refused when none: RMSG "VIPNo"): RMSG
'                                "Name,Points,VIPNo" (OCBS "Name,Points,Amount"; TAOD "VIPNo,Name,
'                                CardType,Points"; S123 vipquery:
'                                "1,VIPNo,Name,Points"; 12CM "Name,CardType,Points,Amount,Status";
'                                DRADAVEX2 "CardType,Status,Mobile,VIPNo,Number asked,Birthday,Name,
'                                Tier,Next tier,Threshold,PointType,Points,Amount,Tags", the tiers
'                                named from their codes C01 海鑽, C02 水鑽, C03 鑽石, C04 白金)
'   UPLOADTX / UPLOADCA          the member's sale (LINE_PayInfo ",VIPNo,CheckNo,...") or its void
'                                (",VIPNo,ID,cancel,CheckNo,..."): RMSG "1,VIPNo,CheckNo,Ref", Ref made
'                                from the upload
'   SENDCHECK / SENDDETAIL / SENDDATA / ADDTRANS / ORDERSED, the order
'   status calls ACCEPTOR / REJECTOR / CANCELOR / FINISHOR and
'   the member reversal CANCELTXN (TAOD)  recorded in CTK.log: RMSG
'                                "1,<first field of CTK_Request or TKNo>"
' Members are kept in CTK.members ("VIPNo=Name,Points[,CardType,Amount,Status,Mobile,Birthday,
' NextTier,Threshold,PointType,Tags]"; a member is enrolled by its first points), tickets in
' CTK.tickets ("TKNo=ItemCode,Price,Status,Name[,Issuer,Member,Kind,Open]", Status unsold, sold or used;
' the issuer's list: a ticket not in it is unknown). Every request is logged in CTK.log.
Public Module bmCTK

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsIn As String = If(psArgs.Length > 0, psArgs(0), Here("IN.txt"))
        Dim lsOut As String = If(psArgs.Length > 1, psArgs(1), Here("OUT.txt"))
        Dim loReq As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim loAns As New Dictionary(Of String, String)
        Dim liPos As Integer
        Dim lsText As New StringBuilder

        For Each lsLine As String In File.ReadAllLines(lsIn, Encoding.UTF8)
            liPos = lsLine.IndexOf("="c)
            If liPos > 0 Then loReq(lsLine.Substring(0, liPos).Trim(ChrW(&HFEFF), " "c)) = lsLine.Substring(liPos + 1)
        Next
        Answer(loReq, loAns)
        If Not loAns.ContainsKey("CTK_RCode") Then loAns("CTK_RCode") = "0000"
        For Each loPair As KeyValuePair(Of String, String) In loAns
            lsText.Append(loPair.Key).Append("=").Append(loPair.Value).Append(vbCrLf)
        Next
        WriteAnswer(lsOut, lsText.ToString)
        WriteLog("CTK.log", Req(loReq, "TKAPID") & "/" & Req(loReq, "TxnType") & " TKNo=" & Req(loReq, "TKNo") &
            " Request=" & Req(loReq, "CTK_Request") & " Amt=" & Req(loReq, "TxnAmt") & " Check=" & Req(loReq, "CheckNo") &
            " => " & loAns("CTK_RCode") & " " & StateValue(loAns, "RMSG", "") & " " & StateValue(loAns, "ErrorMsg", ""))
        Return 0
    End Function

    Private Function Req(ByVal poReq As Dictionary(Of String, String), ByVal psKey As String) As String
        Return StateValue(poReq, psKey, "").Trim
    End Function

    Private Sub Refuse(ByVal poAns As Dictionary(Of String, String), ByVal psCode As String, ByVal psMsg As String)
        poAns("CTK_RCode") = psCode
        poAns("RMSG") = "0," & psMsg
        poAns("ErrorMsg") = psMsg
    End Sub

    Private Sub Answer(ByVal poReq As Dictionary(Of String, String), ByVal poAns As Dictionary(Of String, String))
        Dim lsAPID As String = Req(poReq, "TKAPID")
        Dim lsType As String = Req(poReq, "TxnType").ToUpperInvariant
        Dim lsR() As String = Split(Req(poReq, "CTK_Request"), ",")
        Dim lsTKF() As String = Split(Req(poReq, "TKNo"), ",")
        Dim lsTK As String = lsTKF(0)
        Dim ldAmt As Decimal = NumOf(Req(poReq, "TxnAmt"))
        Dim loPay As Dictionary(Of String, String) = ReadState("CTK.payments")
        Dim loVIP As Dictionary(Of String, String) = ReadState("CTK.members")
        Dim lsID As String, lsVIP As String, ldPts As Decimal, lsM() As String, lsPayer As String

        Select Case If(lsType = "VOID" AndAlso (lsAPID = "ZALTEZA" OrElse lsAPID = "TH"), lsAPID & "/VOID", lsType)
            Case "PAYMENT", "ORDERPAY"
                If ldAmt <= 0 Then Refuse(poAns, "0001", "amount must be above 0") : Exit Sub
                lsPayer = If(lsTK <> "", lsTK, Field(Split(Req(poReq, "OtherPay_PayInfo"), ","), 3))    ' the paying barcode
                lsM = Wallet(poAns, lsPayer)
                lsID = lsAPID & Now.ToString("yyyyMMddHHmmss") & (HashOf(Req(poReq, "CheckNo") & "|" & ldAmt & "|" & Now.Ticks) Mod 10000UI).ToString("0000")
                poAns("CTK_TxnID") = lsID
                poAns("RMSG") = lsID & "," & ldAmt.ToString("0")
                If lsM(2) = "pending" OrElse lsM(2) = "lost" Then
                    poAns("CTK_RCode") = "1099"
                    poAns("ErrorMsg") = "payment result unknown " & lsID
                    If lsM(2) = "lost" Then Exit Sub
                End If
                poAns("VCardLog_RNo") = CardLog("INSERT INTO VCARDLOG (RefCheckNo, TxnType, CardNo, TxnAmt, TxnDate, POSID, UserID, Remark)" &
                    " VALUES (?, ?, ?, ?, ?, ?, ?, ?) RETURNING RNo", If(Req(poReq, "CheckNo") <> "", Req(poReq, "CheckNo"), Req(poReq, "POSID")),
                    If(lsAPID = "UPAY", "悠遊付付款", "PAYMENT"), lsID, ldAmt, Date.ParseExact(Req(poReq, "OPDate"), "yyyy/MM/dd", Nothing),
                    Req(poReq, "POSID"), Req(poReq, "UserID"), lsAPID & "," & lsID) & ""
                loPay(lsID) = lsAPID & "," & ldAmt.ToString("0") & "," & Req(poReq, "CheckNo") & "," & poAns("VCardLog_RNo") & "," & lsPayer
                SaveState("CTK.payments", loPay)
            Case "QRYTXN"
                If Not loPay.ContainsKey(lsR(0)) Then Refuse(poAns, "0001", "payment not found " & lsR(0)) : Exit Sub
                lsM = Split(loPay(lsR(0)), ",")
                Wallet(poAns, Field(lsM, 4))
                poAns("CTK_TxnID") = lsR(0)
                poAns("RMSG") = lsR(0) & "," & lsM(1)
                poAns("VCardLog_RNo") = Field(lsM, 3)

            Case "GETPOINT", "ADDPOINT", "MIXTRANS"
                lsVIP = If(lsAPID = "12CM", lsR(0), If(lsR.Length > 1, lsR(1), lsTK))
                If lsVIP = "" Then Refuse(poAns, "0001", "no member") : Exit Sub
                If lsR.Length > 2 OrElse lsAPID = "12CM" Then ldAmt = NumOf(lsR(If(lsAPID = "12CM", 1, If(lsR.Length > 3, 3, 2))))
                ldPts = If(lsType = "MIXTRANS", 0, Math.Floor(ldAmt / 100))
                lsM = Member(loVIP, lsVIP, True)
                lsM(1) = (NumOf(lsM(1)) + ldPts).ToString("0")
                If lsAPID = "OCBS" AndAlso lsR.Length > 3 Then lsM = StoredAmount(lsM, ldAmt)
                loVIP(lsVIP) = String.Join(",", lsM)
                SaveState("CTK.members", loVIP)
                poAns("RMSG") = ldPts.ToString("0") & "," & lsM(1)
                If lsAPID = "12CM" Then
                    lsID = "CM" & Now.ToString("yyMMddHHmmss") & (HashOf(lsVIP & "|" & Now.Ticks) Mod 10000UI).ToString("0000")
                    loPay(lsID) = lsAPID & "," & ldPts.ToString("0") & "," & lsVIP
                    SaveState("CTK.payments", loPay)
                    poAns("RMSG") = ldPts.ToString("0") & "," & lsID
                End If

            Case "CASHDIST", "REDEEM", "DEDUCTPT"
                If lsType = "REDEEM" AndAlso lsAPID <> "OCBS" Then
                    lsM = Ticket(poReq, poAns, If(lsTK <> "", lsTK, lsR(0)), "used")
                    If lsM Is Nothing Then Exit Sub
                    poAns("CTK_TxnID") = "TX" & HashOf(poAns("TKNo") & "|" & Now.Ticks).ToString("x8")
                    If Field(lsM, 4) = "OCBS" OrElse Field(lsM, 4) = "TF_M" Then
                        lsVIP = Field(lsM, 5)
                        poAns("RMSG") = lsM(0) & "," & lsM(1) & "," & NumOf(Field(Member(loVIP, lsVIP, True), 1)) & "," & lsVIP & "," & lsVIP
                    End If
                    Exit Sub
                End If
                If lsType = "CASHDIST" Then
                    lsVIP = If(lsR.Length > 1, lsR(1), "") : ldPts = If(lsR.Length > 2, NumOf(lsR(2)), 0)
                Else
                    lsVIP = lsR(0) : ldPts = If(lsR.Length > 1, NumOf(lsR(1)), 0)
                End If
                lsM = Member(loVIP, lsVIP, False)
                If lsM Is Nothing Then Refuse(poAns, "0001", "member not found " & lsVIP) : Exit Sub
                ' what is taken: the stored amount (field 3) for a CASHDIST marked 1, else the points (field 1)
                Dim liBal As Integer = If(lsType = "CASHDIST" AndAlso Field(lsR, 3) = "1", 3, 1)
                If ldPts <= 0 OrElse ldPts > NumOf(Field(lsM, liBal)) Then Refuse(poAns, "0001", If(liBal = 3, "amount", "points") & " not enough: " & NumOf(Field(lsM, liBal))) : Exit Sub
                If liBal = 3 Then lsM = StoredAmount(lsM, -ldPts) Else lsM(1) = (NumOf(lsM(1)) - ldPts).ToString("0")
                loVIP(lsVIP) = String.Join(",", lsM)
                SaveState("CTK.members", loVIP)
                If lsType = "CASHDIST" Then
                    poAns("RMSG") = ldPts.ToString("0") & "," & lsM(liBal) & "," & ldPts.ToString("0")
                Else
                    lsID = "CP" & Now.ToString("yyMMddHHmmss")
                    poAns("RMSG") = lsID & "," & ldPts.ToString("0") & "," & lsM(1) & "," & lsID & "," & lsVIP
                End If

            Case "TKINFO", "QUERYTK"
                lsID = If(lsAPID <> "HIQT", "", If(Field(lsR, 2) = "S", "sold", If(Field(lsR, 2) = "U", "used", "")))
                lsM = Ticket(poReq, poAns, If(lsTK <> "", lsTK, lsR(0)), lsID)
                If lsM Is Nothing Then Exit Sub
                If lsAPID = "12CM" Then poAns("RMSG") = poAns("TKNo")
                If lsAPID = "HIQT" Then
                    poAns("RMSG") = lsM(3) & "," & lsM(1) & "," & poAns("TKNo") & "," & If(Field(lsM, 6) <> "", Field(lsM, 6), poAns("TKNo")) & "," & Field(lsM, 7)
                End If
            Case "REDEEMTK", "TKREDEEM"
                If lsAPID = "LNTK" AndAlso lsTKF.Length > 2 Then
                    Ticket(poReq, poAns, lsTKF(2), If(lsTKF.Length > 4 AndAlso lsTKF(4) <> "", "back", "used"))
                Else
                    If lsAPID = "12CM" Then lsTK = lsR(0)
                    Ticket(poReq, poAns, If(lsTK <> "", lsTK, lsR(0)), "used")
                End If
                If lsAPID = "12CM" AndAlso Not poAns.ContainsKey("CTK_RCode") Then
                    lsM = Split(poAns("RMSG"), ",")
                    poAns("RMSG") = lsM(0) & "@" & HashOf(lsM(1)).ToString("x8") & "@" & Req(poReq, "POSID") & "@" & lsM(2)
                End If
            Case "GETTOKEN"
                lsM = Member(loVIP, lsR(0), False)
                If lsM Is Nothing Then Refuse(poAns, "0001", "member not found " & lsR(0)) : Exit Sub
                poAns("RMSG") = "TK" & HashOf(lsR(0)).ToString("x8") & ",SK" & HashOf("SK" & lsR(0)).ToString("x8")
            Case "REFUNDTK", "REFUNDGIFT", "VOIDTK", "ZALTEZA/VOID"
                If lsType = "REFUNDGIFT" Then lsTK = lsR(0)
                If lsAPID = "12CM" AndAlso lsR.Length > 2 Then
                    lsTK = ReadState("CTK.tickets").Keys.FirstOrDefault(Function(k) HashOf(k).ToString("x8") = lsR(2))
                End If
                Ticket(poReq, poAns, If(lsTK <> "", lsTK, lsR(0)), "back")
            Case "DEDUCT", "TH/VOID"
                lsVIP = lsTK
                lsM = Member(loVIP, lsVIP, False)
                If lsM Is Nothing Then Refuse(poAns, "0001", "member not found " & lsTK) : Exit Sub
                ldPts = If(lsType = "DEDUCT", -Math.Min(ldAmt, NumOf(lsM(1))), ldAmt)
                lsM(1) = (NumOf(lsM(1)) + ldPts).ToString("0")
                loVIP(lsVIP) = String.Join(",", lsM)
                SaveState("CTK.members", loVIP)
                poAns("RMSG") = If(lsType = "DEDUCT", (-ldPts).ToString("0"), "1") & "," & lsM(1)
            Case "USEGIFT", "禮券核銷"
                Ticket(poReq, poAns, If(lsType = "USEGIFT" AndAlso Split(Req(poReq, "TKNo"), ",").Length > 2, Split(Req(poReq, "TKNo"), ",")(2), If(lsTK <> "", lsTK, lsR(0))), "used")
            Case "禮券銷售"
                Ticket(poReq, poAns, If(lsTK <> "", lsTK, lsR(0)), "sold")

            Case "COUPSGQY"
                lsID = Req(poReq, "LINE_CardNo")
                Dim loTK As Dictionary(Of String, String) = ReadState("CTK.tickets")
                If Not loTK.ContainsKey(lsID) Then Refuse(poAns, "0001", "coupon not found " & lsID) : Exit Sub
                lsM = (loTK(lsID) & ",,,").Split(","c)
                ldPts = If(lsM(2) = "used", 0, 1)
                poAns("RMSG") = "1," & lsTK & "," & lsID & "," & lsM(3) & "|" & ldPts & "|" & ldPts
            Case "COUPREDM"
                lsID = Req(poReq, "LINE_CardNo")
                Ticket(poReq, poAns, lsID, If(Req(poReq, "JKOS_PayInfo") = "cancel", "back", "used"))
                If poAns.ContainsKey("CTK_RCode") Then Exit Sub
                poAns("RMSG") = "1," & lsTK & "," & lsID & ",RD" & HashOf(lsID & "|" & Req(poReq, "LINE_PayInfo")).ToString("x8") & "," & Req(poReq, "Quantity")

            Case "COUPSEND"
                lsM = Split(Req(poReq, "LINE_PayInfo"), ",")
                Dim lsCat() As String = (StateValue(ReadState("CTK.coupons"), Field(lsM, 3), "") & ",").Split(","c)
                If lsCat(0) = "" Then Refuse(poAns, "0001", "coupon not on sale " & Field(lsM, 3)) : Exit Sub
                If NumOf(Field(lsM, 4)) < 1 Then Refuse(poAns, "0001", "quantity must be above 0") : Exit Sub
                Dim loTK As Dictionary(Of String, String) = ReadState("CTK.tickets")
                Dim loNew As New List(Of String)
                lsID = "PR" & HashOf(Req(poReq, "LINE_PayInfo") & "|" & Now.Ticks).ToString("x8")
                Do While loNew.Count < NumOf(Field(lsM, 4))
                    lsVIP = "CP" & HashOf(lsID & "|" & loNew.Count).ToString("x8")
                    If Not loTK.ContainsKey(lsVIP) Then loNew.Add(lsVIP) : loTK(lsVIP) = Field(lsM, 3) & "," & lsCat(1) & ",sold," & lsCat(0) & ",," & Field(lsM, 1)
                Loop
                SaveState("CTK.tickets", loTK)
                poAns("RMSG") = "1," & Field(lsM, 1) & "," & Field(lsM, 2) & "," & loNew.Count & "," & lsID & "," & String.Join("|", loNew)
            Case "COUPVOID", "COUPMULT"
                lsM = Split(Req(poReq, "LINE_PayInfo"), ",")
                lsR = Split(If(lsType = "COUPVOID", Field(lsM, 3), Req(poReq, "LINE_CardNo")), "|")
                Dim loTK As Dictionary(Of String, String) = ReadState("CTK.tickets")
                For Each lsCP As String In lsR
                    Dim lsT() As String = (StateValue(loTK, lsCP, "") & ",,,").Split(","c)
                    If lsT(2) <> "sold" Then Refuse(poAns, "0001", "coupon " & lsCP & " is " & If(lsT(2) = "", "unknown", lsT(2))) : Exit Sub
                Next
                For Each lsCP As String In lsR
                    Ticket(poReq, poAns, lsCP, If(lsType = "COUPVOID", "unsold", "used"))
                Next
                If lsType = "COUPVOID" Then
                    poAns("RMSG") = "1," & Field(lsM, 1) & "," & Field(lsM, 2) & ",CV" & HashOf(Req(poReq, "LINE_PayInfo")).ToString("x8") & "," & Field(lsM, 3)
                Else
                    poAns("RMSG") = "1," & lsTK & "," & String.Join("|", lsR.Select(Function(c) c & "@RD" & HashOf(c & "|" & Req(poReq, "LINE_PayInfo")).ToString("x8"))) &
                        "," & String.Join("|", lsR) & "," & lsR.Length & "," & Field(lsM, 0) & "," & lsTK
                End If
            Case "COUPONQY"
                lsVIP = lsTK
                If Member(loVIP, lsVIP, False) Is Nothing Then Refuse(poAns, "0001", "member not found " & lsTK) : Exit Sub
                Dim loRecs As New List(Of String)
                For Each loT As KeyValuePair(Of String, String) In ReadState("CTK.tickets")
                    lsM = loT.Value.Split(","c)
                    If Field(lsM, 2) = "sold" AndAlso Field(lsM, 5) = lsVIP Then loRecs.Add(Field(lsM, 3) & "|normal|1|" & loT.Key & "|||" & loT.Key & "|" & lsM(0) & "@" & Field(lsM, 1))
                Next
                poAns("RMSG") = "1," & lsVIP & ",-," & String.Join(",", loRecs)
            Case "POINTRED", "POINTADD"
                lsM = Split(Req(poReq, "LINE_PayInfo"), ",")
                lsVIP = Field(lsM, 1)
                Dim lsVM() As String = Member(loVIP, lsVIP, False)
                If lsVM Is Nothing Then Refuse(poAns, "0001", "member not found " & Field(lsM, 1)) : Exit Sub
                ldPts = If(lsType = "POINTRED", -NumOf(Field(lsM, 7)), Math.Abs(NumOf(Field(lsM, 4))))
                If NumOf(lsVM(1)) + ldPts < 0 Then Refuse(poAns, "0001", "points not enough: " & lsVM(1)) : Exit Sub
                lsVM(1) = (NumOf(lsVM(1)) + ldPts).ToString("0")
                loVIP(lsVIP) = String.Join(",", lsVM)
                SaveState("CTK.members", loVIP)
                poAns("RMSG") = "1," & lsVIP & "," & Field(lsM, 2) & ",PT" & HashOf(Req(poReq, "LINE_PayInfo") & "|" & Now.Ticks).ToString("x8")

            Case "VIPQUERY", "QUERYVIP", "CUSTDATA", "USERDATA"
                lsVIP = If(lsR(0) <> "", lsR(0), lsTK)
                If lsVIP = "" AndAlso lsType = "USERDATA" Then lsVIP = StateValue(ReadState("CTK.reader"), "CardNo", "")
                If lsVIP = "" AndAlso lsType = "USERDATA" Then Refuse(poAns, "0001", "no card on the reader") : Exit Sub
                lsM = Member(loVIP, lsVIP, False)
                If lsM Is Nothing Then Refuse(poAns, "0001", "member not found " & lsVIP) : Exit Sub
                If lsType = "USERDATA" Then
                    poAns("RMSG") = lsVIP
                ElseIf lsAPID = "OCBS" Then
                    poAns("RMSG") = lsM(0) & "," & lsM(1) & "," & NumOf(Field(lsM, 3))
                ElseIf lsAPID = "TH" Then
                    poAns("RMSG") = lsVIP & "," & lsM(0) & "," & lsM(1)
                ElseIf lsAPID = "TAOD" Then
                    poAns("RMSG") = lsVIP & "," & lsM(0) & "," & Field(lsM, 2) & "," & lsM(1)
                ElseIf lsAPID = "S123" Then
                    poAns("RMSG") = "1," & lsVIP & "," & lsM(0) & "," & lsM(1)
                ElseIf lsAPID = "12CM" Then
                    poAns("RMSG") = lsM(0) & "," & Field(lsM, 2) & "," & lsM(1) & "," & NumOf(Field(lsM, 3)) & "," & Field(lsM, 4)
                ElseIf lsAPID = "DRADAVEX2" Then
                    poAns("RMSG") = String.Join(",", Field(lsM, 2), Field(lsM, 4), If(Field(lsM, 5) <> "", Field(lsM, 5), lsVIP), lsVIP, lsTK,
                        Field(lsM, 6), lsM(0), TierName(Field(lsM, 2)), TierName(Field(lsM, 7)), NumOf(Field(lsM, 8)), Field(lsM, 9), lsM(1),
                        NumOf(Field(lsM, 3)), Field(lsM, 10))
                Else
                    poAns("RMSG") = lsM(0) & "," & lsM(1) & "," & lsVIP
                End If

            Case "UPLOADTX", "UPLOADCA"
                lsM = Split(Req(poReq, "LINE_PayInfo"), ",")
                poAns("RMSG") = "1," & Field(lsM, 1) & "," & Field(lsM, If(lsType = "UPLOADCA", 4, 2)) & If(lsType = "UPLOADCA", ",UC", ",UT") &
                    HashOf(Req(poReq, "LINE_PayInfo")).ToString("x8")
            Case "SENDCHECK", "SENDDETAIL", "SENDDATA", "ADDTRANS", "ORDERSED",
                 "ACCEPTOR", "REJECTOR", "CANCELOR", "FINISHOR", "CANCELTXN"
                poAns("RMSG") = "1," & If(lsR(0) <> "", lsR(0), If(lsTK <> "", lsTK, Req(poReq, "CheckNo")))

            Case Else
                If lsType.Contains("REFUND") OrElse lsType.Contains("CANCEL") OrElse lsType.Contains("VOID") Then
                    lsID = If(Req(poReq, "CTK_TxnID") <> "", Req(poReq, "CTK_TxnID"), If(lsTK <> "", lsTK, lsR(0)))
                    If Not loPay.ContainsKey(lsID) Then Refuse(poAns, "0001", "payment not found " & lsID) : Exit Sub
                    poAns("CTK_TxnID") = lsID
                    poAns("RMSG") = lsID & ",-" & Split(loPay(lsID), ",")(1)
                    lsM = Split(loPay(lsID), ",")
                    If lsM.Length > 3 AndAlso lsM(3) <> "" Then CardLog("UPDATE VCARDLOG SET POSID = '已沖正' WHERE RNo = ?", CInt(lsM(3)))
                    If lsM(0) = "12CM" AndAlso lsM.Length > 2 Then
                        ldPts = NumOf(lsM(1)) : lsVIP = lsM(2)
                        lsM = Member(loVIP, lsVIP, True)
                        lsM(1) = (NumOf(lsM(1)) - ldPts).ToString("0")
                        loVIP(lsVIP) = String.Join(",", lsM)
                        SaveState("CTK.members", loVIP)
                    End If
                    loPay.Remove(lsID)
                    SaveState("CTK.payments", loPay)
                Else
                    Refuse(poAns, "0002", "unknown request " & lsAPID & "/" & lsType)
                End If
        End Select
    End Sub

    ''' <summary>Answers, for a paying barcode, the wallet's card number (LINE_CardNo) and its invoice
    ''' carrier (CarrierCode; OtherPay_RCarrierType 3J0002 and OtherPay_RCarrierCode) kept in CTK.wallets
    ''' ("Barcode=CardNo,Carrier,Status"), blank where it holds none; its record.</summary>
    Private Function Wallet(ByVal poAns As Dictionary(Of String, String), ByVal psBarcode As String) As String()
        Dim lsW() As String = (StateValue(ReadState("CTK.wallets"), psBarcode, "") & ",,").Split(","c)
        poAns("LINE_CardNo") = lsW(0)
        poAns("CarrierCode") = lsW(1)
        If lsW(1) <> "" Then poAns("OtherPay_RCarrierType") = "3J0002" : poAns("OtherPay_RCarrierCode") = lsW(1)
        Return lsW
    End Function

    ''' <summary>A member's record ("Name,Points,..."), found by its number or its mobile (psVIP is then
    ''' set to its number); a new one when pbAdd.</summary>
    Private Function Member(ByVal poVIP As Dictionary(Of String, String), ByRef psVIP As String, ByVal pbAdd As Boolean) As String()
        Dim lsValue As String = ""
        Dim lsNo As String = psVIP
        If psVIP <> "" AndAlso Not poVIP.ContainsKey(psVIP) Then psVIP = If(poVIP.Keys.FirstOrDefault(Function(k) Field(poVIP(k).Split(","c), 5) = lsNo), psVIP)
        If psVIP <> "" AndAlso poVIP.TryGetValue(psVIP, lsValue) Then Return If(lsValue.Contains(","), lsValue, lsValue & ",0").Split(","c)
        If pbAdd Then Return {"Member " & psVIP, "0"}
        Return Nothing
    End Function

    ''' <summary>The member record psM with pdAdd added to its stored amount (field 3).</summary>
    Private Function StoredAmount(ByVal psM() As String, ByVal pdAdd As Decimal) As String()
        If psM.Length < 4 Then ReDim Preserve psM(3)
        psM(3) = (NumOf(psM(3)) + pdAdd).ToString("0")
        Return psM
    End Function

    ''' <summary>Field piIndex of a record ("" when it has fewer fields).</summary>
    Private Function Field(ByVal psF() As String, ByVal piIndex As Integer) As String
        Return If(piIndex < psF.Length, psF(piIndex), "")
    End Function

    ''' <summary>The name of a DRADAVEX member tier code (the code itself when it is not one of them).</summary>
    Private Function TierName(ByVal psCode As String) As String
        Dim liTier As Integer = Array.IndexOf({"C01", "C02", "C03", "C04"}, psCode)
        Return If(liTier < 0, psCode, {"海鑽", "水鑽", "鑽石", "白金"}(liTier))
    End Function

    ''' <summary>Runs one statement on the POS database (ConnectionString of AP03.exe.config beside this
    ''' exe) with its ? parameters; its first value. Nothing when no database is set.</summary>
    Private Function CardLog(ByVal psSQL As String, ByVal ParamArray pvArgs() As Object) As Object
        Dim lsConn As String = AppSetting("ConnectionString")
        If lsConn = "" Then Return Nothing
        Using loConn As New Data.Odbc.OdbcConnection(lsConn)
            loConn.Open()
            Using loCmd As New Data.Odbc.OdbcCommand(psSQL, loConn)
                For Each lvArg As Object In pvArgs
                    loCmd.Parameters.AddWithValue("p" & loCmd.Parameters.Count, lvArg)
                Next
                Return loCmd.ExecuteScalar
            End Using
        End Using
    End Function

    ''' <summary>Looks a ticket up and, for psNew "used"/"sold"/"unsold", changes its status ("back": a
    ''' used one sold again); its record, Nothing when refused.</summary>
    Private Function Ticket(ByVal poReq As Dictionary(Of String, String), ByVal poAns As Dictionary(Of String, String), ByVal psTK As String, ByVal psNew As String) As String()
        Dim loTK As Dictionary(Of String, String) = ReadState("CTK.tickets")
        Dim lsT() As String
        If psTK = "" OrElse Not loTK.ContainsKey(psTK) Then Refuse(poAns, "0001", "ticket not found " & psTK) : Return Nothing
        lsT = loTK(psTK).Split(","c)
        If lsT.Length < 4 Then ReDim Preserve lsT(3)
        If psNew = "back" Then
            If lsT(2) <> "used" Then Refuse(poAns, "0001", "ticket " & psTK & " is not used") : Return Nothing
            psNew = "sold"
        ElseIf lsT(2) = "used" OrElse (psNew <> "" AndAlso lsT(2) = psNew) OrElse (psNew = "used" AndAlso lsT(2) = "unsold") Then
            Refuse(poAns, "0001", "ticket " & psTK & " is " & lsT(2)) : Return Nothing
        End If
        If psNew <> "" Then
            lsT(2) = psNew
            loTK(psTK) = String.Join(",", lsT)
            SaveState("CTK.tickets", loTK)
        End If
        ' No TKPrice: the POS reads one as "ticket expired, redeem at this price" (ProcItem_TK).
        poAns("TKNo") = psTK
        poAns("RMSG") = lsT(0) & "," & psTK & "," & lsT(1) & "," & lsT(2) & "," & lsT(3)
        If Field(lsT, 4) <> "" Then poAns("TKAPID") = lsT(4)
        Return lsT
    End Function

End Module
