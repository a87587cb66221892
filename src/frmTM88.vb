Option Explicit On
''' <summary>
''' Stand-in for the receipt / kitchen printer (an EPSON TM-88 style slip printer, a device): each
''' Print* reads the order (ORDERH/ORDERI), check (OCHECK) or pre-order (PO_H/PO_I) by the keys the
''' caller hands over and lays out a 40-column text slip, written as a UTF-8 file
''' "printer_yyyyMMdd_HHmmss_fff.txt" into the print folder (bmMain.gPrintDir) instead of the
''' printer. QR codes are printed as their text. vsp is the free-layout printer some callers use.
''' </summary>
Public Class frmTM88
    Inherits System.Windows.Forms.Form
    Public WithEvents vsp As AxVSPrinter8Lib.AxVSPrinter
    Private Const W As Integer = 40                 'slip width in columns (a CJK character takes 2)
    Private msbSlip As New System.Text.StringBuilder

    Public Sub New()
        vsp = New AxVSPrinter8Lib.AxVSPrinter
        vsp.Visible = False
        Me.Controls.Add(vsp)
        Me.ShowInTaskbar = False
    End Sub

    ''' <summary>Every named printer is installed (it is a file in the print folder); an empty name is not.</summary>
    Public Function IsPrinterInstalled(ByVal psPrinter As Object) As Boolean
        IsPrinterInstalled = (Trim(psPrinter & "") <> "")
    End Function

    '================ order slips (ORDERH / ORDERI) ================

    ''' <summary>
    ''' Order slip of order psOrderPID, the items of round psOrderTime (all when empty). pv4-pv6 are
    ''' passed empty by every caller; psPayType (a PayType code) adds the pay type line.
    ''' </summary>
    Public Sub PrintOrderS1(ByVal psOrderPID As String, ByVal psOrderTime As String, ByVal psPrinter As String, Optional ByVal pv4 As Object = "", Optional ByVal pv5 As Object = "", Optional ByVal pv6 As Object = Nothing, Optional ByVal psPayType As String = "")
        On Error GoTo L1
        Call OrderSlip(bmBase._T("點單", ""), psOrderPID, psOrderTime, True)
        If psPayType & "" <> "" Then AddLine(bmBase._T("付款方式:", "") & PayTypeDscp(psPayType))
        Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.PrintOrderS1") : Resume L0
    End Sub

    ''' <summary>The order slip sent to a port (LPT1, COM1 ...) named psPort.</summary>
    Public Sub TM_LPTorder(ByVal psOrderPID As String, ByVal psOrderTime As String, ByVal psPort As String, Optional ByVal pv4 As Object = "", Optional ByVal pv5 As Object = "")
        On Error GoTo L1
        Call OrderSlip(bmBase._T("點單", ""), psOrderPID, psOrderTime, True)
        Call WriteSlip(psPort)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.TM_LPTorder") : Resume L0
    End Sub

    ''' <summary>
    ''' Kitchen list of the round psOrderTime: pbOB False = the kitchen list (OK_Printer), True =
    ''' the drinks / own-kitchen list (OB_Printer). Quantities and notes, no prices. Each list
    ''' carries its own station's lines: ORDERI.RefKPType, the item's KPType (xxCODE KPType: A 廚房, B 吧台).
    ''' </summary>
    Public Sub Print_KList(ByVal psOrderPID As String, ByVal psOrderTime As String, ByVal psPrinter As String, Optional ByVal pbOB As Boolean = False, Optional ByVal pv5 As Object = "", Optional ByVal pv6 As Object = Nothing)
        On Error GoTo L1
        ' a station with no line in the round gets no slip
        If OrderSlip(IIf(pbOB, bmBase._T("飲料單", ""), bmBase._T("廚房單", "")), psOrderPID, psOrderTime, False, IIf(pbOB, "B", "A")) Then Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.Print_KList") : Resume L0
    End Sub

    ''' <summary>Packing list of the order (round psOrderTime, or the whole order when empty).</summary>
    Public Sub PrintPack(ByVal psOrderPID As String, ByVal psOrderTime As String, ByVal psPrinter As String)
        On Error GoTo L1
        Call OrderSlip(bmBase._T("打包單", ""), psOrderPID, psOrderTime, False)
        Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.PrintPack") : Resume L0
    End Sub

    ' Lays out an open order (OPDate still empty): header, the items (of one round when
    ' psOrderTime is given; of one station when psKPType is given), with amounts and a total when pbAmt.
    ' True when it has lines.
    Private Function OrderSlip(ByVal psTitle As String, ByVal psOrderPID As String, ByVal psOrderTime As String, ByVal pbAmt As Boolean, Optional ByVal psKPType As String = "")
        Dim lrs As FitsRS
        Dim lsSQL As String
        Dim ldQty As Decimal, ldAmt As Decimal
        Dim lsUser As String = "", lsTime As String = ""
        NewSlip(psTitle)
        lrs = Query("SELECT TblName, TblSeq, CustTotal, ServID, Remark FROM ORDERH WHERE OrderPID = ? AND OPDate IS NULL", psOrderPID)
        If Not lrs.EOF Then
            AddLR(bmBase._T("桌號:", "") & lrs("TblName") & "-" & lrs("TblSeq"), bmBase._T("客數:", "") & lrs("CustTotal"))
            If lrs("Remark") & "" <> "" Then AddLine(bmBase._T("備註:", "") & lrs("Remark"))
        End If
        AddLine(bmBase._T("單號:", "") & psOrderPID)
        lsSQL = "SELECT ItemName, PriceCap, Qty, Amt, Remark, ServType, DelMark, OrderTime, OrderUserID FROM ORDERI WHERE OrderPID = ? AND OPDate IS NULL"
        Dim lvArgs As New List(Of Object) From {psOrderPID}
        If psOrderTime & "" <> "" Then lsSQL = lsSQL & " AND OrderTime = ?" : lvArgs.Add(psOrderTime)
        If psKPType <> "" Then lsSQL = lsSQL & " AND RefKPType = ?" : lvArgs.Add(psKPType)
        lrs = Query(lsSQL & " ORDER BY RNo", lvArgs.ToArray())
        OrderSlip = Not lrs.EOF
        If Not lrs.EOF Then
            lsTime = lrs("OrderTime") & ""
            lsUser = lrs("OrderUserID") & ""
        End If
        AddLR(bmBase._T("時間:", "") & bmBK3.gOPDate & " " & lsTime, bmBase._T("點單:", "") & lsUser)
        AddRule()
        Do While Not lrs.EOF
            AddItem(ItemText(lrs), lrs("Qty"), lrs("Amt"), pbAmt)
            If lrs("Remark") & "" <> "" Then AddLine("  *" & lrs("Remark"))
            If lrs("DelMark") & "" <> "X" Then
                ldQty = ldQty + ValNum(lrs("Qty"))
                ldAmt = ldAmt + ValNum(lrs("Amt"))
            End If
            lrs.MoveNext()
        Loop
        AddRule()
        AddItem(bmBase._T("合計", ""), ldQty, ldAmt, pbAmt)
    End Function

    '================ check slips (OCHECK) ================

    ''' <summary>
    ''' The bill of check psCheckNo with its items (ORDERI.RefCheckNo), totals and payments.
    ''' pv3 / pv5 are passed by the callers and not used; psMsg (change, invoice note) is printed
    ''' at the end.
    ''' </summary>
    Public Sub PrintCheckS1(ByVal psPrinter As String, ByVal psCheckNo As String, Optional ByVal pv3 As Object = False, Optional ByVal psMsg As String = "", Optional ByVal pv5 As Object = "")
        On Error GoTo L1
        If Not CheckSlip(bmBase._T("帳單", ""), psCheckNo, True) Then GoTo L0
        If psMsg & "" <> "" Then AddLine(psMsg)
        Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.PrintCheckS1") : Resume L0
    End Sub

    ''' <summary>The take-out slip of check psCheckNo: items and quantities, no payments.</summary>
    Public Sub PrintToGo(ByVal psPrinter As String, ByVal psCheckNo As String)
        On Error GoTo L1
        If Not CheckSlip(bmBase._T("外帶單", ""), psCheckNo, False) Then GoTo L0
        Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.PrintToGo") : Resume L0
    End Sub

    Private Function CheckSlip(ByVal psTitle As String, ByVal psCheckNo As String, ByVal pbPay As Boolean) As Boolean
        Dim lrs As FitsRS, lrsI As FitsRS
        Dim ldPay As Decimal
        CheckSlip = False
        lrs = Query("SELECT CheckNo, CheckDate, BillTime, CustTotal, ServID, OrderAmt, Service, Discount, Tax, CheckAmt, CashAmt, PayType, VIPNO, Remark, PayAmt1, PayAmt2, PayAmt3, PayAmt4 FROM OCHECK WHERE CheckNo = ?", psCheckNo)
        If lrs.EOF Then
            bmBase.WriteLog("frmTM88: " & bmBase._T("帳單不存在", "") & " " & psCheckNo)
            Exit Function
        End If
        NewSlip(psTitle)
        AddLR(bmBase._T("單號:", "") & psCheckNo, bmBase._T("客數:", "") & lrs("CustTotal"))
        AddLR(bmBase._T("日期:", "") & DateText(lrs("CheckDate")) & " " & lrs("BillTime"), bmBase._T("服務員:", "") & lrs("ServID"))
        AddRule()
        lrsI = Query("SELECT ItemName, PriceCap, Qty, Amt, Remark, ServType, DelMark FROM ORDERI WHERE RefCheckNo = ? AND COALESCE(DelMark, '') <> 'X' ORDER BY RNo", psCheckNo)
        Do While Not lrsI.EOF
            AddItem(ItemText(lrsI), lrsI("Qty"), lrsI("Amt"), pbPay)
            If lrsI("Remark") & "" <> "" Then AddLine("  *" & lrsI("Remark"))
            lrsI.MoveNext()
        Loop
        AddRule()
        If pbPay Then
            AddAmt(bmBase._T("小計", ""), lrs("OrderAmt"), True)
            AddAmt(bmBase._T("服務費", ""), lrs("Service"), False)
            AddAmt(bmBase._T("折扣", ""), lrs("Discount"), False)
            AddAmt(bmBase._T("稅額", ""), lrs("Tax"), False)
            AddAmt(bmBase._T("應收", ""), lrs("CheckAmt"), True)
            AddAmt(bmBase._T("現金", ""), lrs("CashAmt"), False)
            ' PayAmt1-4 are the tenders of pay types 1-4 (a split tender, PayType X); what they leave
            ' unpaid went to the check's PayType.
            ldPay = ValNum(lrs("CheckAmt")) - ValNum(lrs("CashAmt"))
            For liPay As Integer = 1 To 4
                AddAmt(PayTypeDscp(CStr(liPay)), lrs("PayAmt" & liPay), False)
                ldPay = ldPay - ValNum(lrs("PayAmt" & liPay))
            Next
            If lrs("PayType") & "" <> "" And ldPay <> 0 Then AddAmt(PayTypeDscp(lrs("PayType") & ""), ldPay, True)
            If lrs("VIPNO") & "" <> "" Then AddLine(bmBase._T("會員:", "") & lrs("VIPNO"))
        End If
        If lrs("Remark") & "" <> "" Then AddLine(bmBase._T("備註:", "") & lrs("Remark"))
        CheckSlip = True
    End Function

    ''' <summary>The credit card (EDC) slip: psSlipInfo is the terminal's slip text, "|" and the amount.</summary>
    Public Sub PrintEDCSlip(ByVal psPort As String, ByVal psSlipInfo As String)
        On Error GoTo L1
        Dim lsParts() As String = Split(psSlipInfo & "", "|")
        Dim li As Integer
        NewSlip(bmBase._T("信用卡簽單", ""))
        For li = 0 To UBound(lsParts) - 1
            AddLine(lsParts(li))
        Next
        AddRule()
        AddAmt(bmBase._T("金額", ""), lsParts(UBound(lsParts)), True)
        AddLine("")
        AddLine(bmBase._T("持卡人簽名:", ""))
        AddLine("")
        AddRule()
        Call WriteSlip(psPort)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.PrintEDCSlip") : Resume L0
    End Sub

    ''' <summary>A promotion coupon of type psTKType (its text from xxCODE PromoTK when there is one).</summary>
    Public Sub Print_Promo(ByVal psPort As String, ByVal psTKType As String)
        On Error GoTo L1
        Dim lsText As String
        lsText = FitsDB.goFC.CodeDscp("PromoTK", psTKType)
        NewSlip(bmBase._T("優惠券", "") & " " & psTKType)
        If lsText <> "" Then AddLine(lsText)
        AddLine(bmBase._T("門市:", "") & bmBK3.gStoreID)
        AddLine(bmBase._T("日期:", "") & bmBK3.gOPDate)
        Call WriteSlip(psPort)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.Print_Promo") : Resume L0
    End Sub

    '================ pre-orders (PO_H / PO_I) ================

    ''' <summary>The receipt of a held pre-order psOrderNo (items, amount, deposit).</summary>
    Public Sub Print_PH(ByVal psPrinter As String, ByVal psOrderNo As String)
        On Error GoTo L1
        If POSlip(bmBase._T("預訂單", ""), psOrderNo, True) Then Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.Print_PH") : Resume L0
    End Sub

    ''' <summary>The deposit receipt of pre-order psOrderNo, copy psCopy ("會計聯" / "顧客聯").</summary>
    Public Sub Print_PP(ByVal psPrinter As String, ByVal psOrderNo As String, ByVal psCopy As String)
        On Error GoTo L1
        If POSlip(bmBase._T("訂金收據", "") & " " & psCopy, psOrderNo, False) Then Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.Print_PP") : Resume L0
    End Sub

    ''' <summary>Pre-order psOrderNo under the title psTitle on psPrinter (BillPrinter when empty); True when printed.</summary>
    Public Function Print_PO(ByVal psOrderNo As String, ByVal psTitle As String, Optional ByVal psPrinter As String = "") As Boolean
        On Error GoTo L1
        Print_PO = False
        If psPrinter & "" = "" Then psPrinter = GetSetting("AP7", "KP", "BillPrinter", "")
        If POSlip(psTitle, psOrderNo, True) Then Print_PO = WriteSlip(psPrinter)
L0:     Exit Function
L1:     Call bmBase.ErrorProc("frmTM88.Print_PO") : Resume L0
    End Function

    ''' <summary>The order slip of a platform order (MPO) psOrderNo accepted in fmPOControl.</summary>
    Public Sub PrintOrderMPO(ByVal psOrderNo As String, ByVal psPrinter As String)
        On Error GoTo L1
        If POSlip(bmBase._T("外送訂單", ""), psOrderNo, True) Then Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.PrintOrderMPO") : Resume L0
    End Sub

    Private Function POSlip(ByVal psTitle As String, ByVal psOrderNo As String, ByVal pbItems As Boolean) As Boolean
        Dim lrs As FitsRS, lrsI As FitsRS
        POSlip = False
        lrs = Query("SELECT OrderNo, OrderType, OrderDate, ShipDate, ShipTime, CustName, TEL1, ShipAddr, Amt, PayedAmt, Remark FROM PO_H WHERE OrderNo = ?", psOrderNo)
        NewSlip(psTitle)
        AddLine(bmBase._T("訂單號:", "") & psOrderNo)
        If Not lrs.EOF Then
            AddLR(bmBase._T("訂單日:", "") & DateText(lrs("OrderDate")), lrs("OrderType") & "")
            AddLine(bmBase._T("取貨:", "") & DateText(lrs("ShipDate")) & " " & lrs("ShipTime"))
            AddLR(bmBase._T("客戶:", "") & lrs("CustName"), lrs("TEL1") & "")
            If lrs("ShipAddr") & "" <> "" Then AddLine(bmBase._T("地址:", "") & lrs("ShipAddr"))
        End If
        AddRule()
        If pbItems Then
            lrsI = Query("SELECT ItemName, PriceCap, Qty, Amt, Remark FROM PO_I WHERE OrderNo = ? ORDER BY ListNo", psOrderNo)
            Do While Not lrsI.EOF
                AddItem(ItemText(lrsI), lrsI("Qty"), lrsI("Amt"), True)
                If lrsI("Remark") & "" <> "" Then AddLine("  *" & lrsI("Remark"))
                lrsI.MoveNext()
            Loop
            AddRule()
        End If
        If Not lrs.EOF Then
            AddAmt(bmBase._T("總金額", ""), lrs("Amt"), True)
            AddAmt(bmBase._T("已付訂金", ""), lrs("PayedAmt"), True)
            AddAmt(bmBase._T("尚欠", ""), ValNum(lrs("Amt")) - ValNum(lrs("PayedAmt")), True)
            If lrs("Remark") & "" <> "" Then AddLine(bmBase._T("備註:", "") & lrs("Remark"))
        End If
        POSlip = True
    End Function

    '================ QR codes ================

    ''' <summary>The QR slip of a platform (MQR) order: table, server, remark and the order's QR code.</summary>
    Public Sub EscMPO_QRCode_MQR(ByVal psPrinter As String, ByVal psTblName As String, ByVal psServID As String, ByVal psRemark As String, ByVal psOrderPID As String)
        On Error GoTo L1
        NewSlip(bmBase._T("行動點餐", ""))
        AddLR(bmBase._T("桌號:", "") & psTblName, bmBase._T("服務員:", "") & psServID)
        If psRemark & "" <> "" Then AddLine(bmBase._T("備註:", "") & psRemark)
        AddQR(psOrderPID)
        Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.EscMPO_QRCode_MQR") : Resume L0
    End Sub

    ''' <summary>
    ''' The service-link QR slip of table psTblName (pbSurvey: the questionnaire slip) on psPrinter
    ''' (BillPrinter when empty). The QR holds store and table.
    ''' </summary>
    Public Sub SCLink_PrintQRCode(ByVal psPrinter As String, ByVal psTblName As String, Optional ByVal pbSurvey As Boolean = False)
        On Error GoTo L1
        If psPrinter & "" = "" Then psPrinter = GetSetting("AP7", "KP", "BillPrinter", "")
        NewSlip(IIf(pbSurvey, bmBase._T("問卷網址", ""), bmBase._T("服務條", "")))
        AddLine(bmBase._T("桌號:", "") & psTblName)
        AddQR(bmBK3.gStoreID & "-" & psTblName)
        Call WriteSlip(psPrinter)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmTM88.SCLink_PrintQRCode") : Resume L0
    End Sub

    '================ slip layout ================

    Private Function Query(ByVal psSQL As String, ByVal ParamArray pvArgs() As Object) As FitsRS
        Query = FitsDB.goFC.RunSQL(psSQL, pvArgs)
    End Function

    Private Sub NewSlip(ByVal psTitle As String)
        msbSlip.Length = 0
        If bmBase.gCustName & "" <> "" Then AddLine(Center(bmBase.gCustName))
        AddLine(Center(psTitle))
        AddLine(Center(bmBase._T("門市", "") & ":" & bmBK3.gStoreID & "  POS:" & bmBK3.gPOSID))
        AddLine(Center(Format(Now, "yyyy/MM/dd HH:mm:ss")))
        AddRule()
    End Sub

    Private Sub AddLine(ByVal psText As String)
        msbSlip.Append(psText & "").Append(vbCrLf)
    End Sub

    Private Sub AddRule()
        AddLine(New String("-"c, W))
    End Sub

    ' psLeft on the left, psRight on the right of one line (two lines when they do not fit).
    Private Sub AddLR(ByVal psLeft As String, ByVal psRight As String)
        Dim liGap As Integer = W - DispLen(psLeft) - DispLen(psRight)
        If liGap < 1 Then
            AddLine(psLeft)
            AddLine(Space(Math.Max(0, W - DispLen(psRight))) & psRight)
        Else
            AddLine(psLeft & Space(liGap) & psRight)
        End If
    End Sub

    ' An item line: name (24 columns, wrapped), quantity (6), amount (10) when pbAmt.
    Private Sub AddItem(ByVal psName As String, ByVal pvQty As Object, ByVal pvAmt As Object, ByVal pbAmt As Boolean)
        Dim lsRight As String = PadL(NumText(pvQty, "0.##"), 6)
        If pbAmt Then lsRight = lsRight & PadL(NumText(pvAmt, bmBase.gAmtFmt), 10)
        Do While DispLen(psName) > W - 16
            Dim liCut As Integer = 0
            Dim lsHead As String = ""
            Do While DispLen(lsHead & psName.Substring(liCut, 1)) <= W - 16
                lsHead = lsHead & psName.Substring(liCut, 1)
                liCut = liCut + 1
            Loop
            AddLine(lsHead)
            psName = psName.Substring(liCut)
        Loop
        AddLine(PadR(psName, W - 16) & PadL(lsRight, 16))
    End Sub

    Private Sub AddAmt(ByVal psLabel As String, ByVal pvAmt As Object, ByVal pbAlways As Boolean)
        If Not pbAlways And ValNum(pvAmt) = 0 Then Exit Sub
        AddLR(psLabel, NumText(pvAmt, bmBase.gAmtFmt))
    End Sub

    Private Sub AddQR(ByVal psData As String)
        AddLine(Center("[QR]"))
        AddLine(Center(psData))
        AddLine(Center("[/QR]"))
    End Sub

    Private Function ItemText(ByVal prs As FitsRS) As String
        ItemText = prs("ItemName") & ""
        If prs("PriceCap") & "" <> "" Then ItemText = ItemText & "(" & prs("PriceCap") & ")"
        If prs.FieldCount > 5 Then
            If prs("ServType") & "" <> "" Then ItemText = ItemText & "[" & prs("ServType") & "]"
            If prs("DelMark") & "" = "X" Then ItemText = bmBase._T("(刪)", "") & ItemText
        End If
    End Function

    Private Function PayTypeDscp(ByVal psPayType As String) As String
        PayTypeDscp = FitsDB.goFC.CodeDscp("PayType", psPayType)
        If PayTypeDscp = "" Then PayTypeDscp = psPayType
    End Function

    Private Function ValNum(ByVal pv As Object) As Decimal
        If pv Is Nothing OrElse IsDBNull(pv) OrElse Not IsNumeric(pv) Then Return 0
        Return CDec(pv)
    End Function

    Private Function NumText(ByVal pv As Object, ByVal psFmt As String) As String
        Return Format(ValNum(pv), psFmt)
    End Function

    Private Function DateText(ByVal pv As Object) As String
        If pv Is Nothing OrElse IsDBNull(pv) Then Return ""
        If TypeOf pv Is Date Then Return Format(pv, "yyyy/MM/dd")
        Return pv & ""
    End Function

    ' Columns a text takes on the slip: CJK and other wide characters take two.
    Private Function DispLen(ByVal ps As String) As Integer
        Dim lc As Char
        DispLen = 0
        For Each lc In ps & ""
            DispLen = DispLen + IIf(AscW(lc) > &H2E7F, 2, 1)
        Next
    End Function

    Private Function PadR(ByVal ps As String, ByVal piLen As Integer) As String
        Return ps & Space(Math.Max(0, piLen - DispLen(ps)))
    End Function

    Private Function PadL(ByVal ps As String, ByVal piLen As Integer) As String
        Return Space(Math.Max(0, piLen - DispLen(ps))) & ps
    End Function

    Private Function Center(ByVal ps As String) As String
        Return Space(Math.Max(0, (W - DispLen(ps)) \ 2)) & ps
    End Function

    ' Writes the slip as <printer>_<yyyyMMdd_HHmmss_fff>.txt into the print folder (printer name
    ' TM88 when none is given); True when written.
    Private Function WriteSlip(ByVal psPrinter As String) As Boolean
        On Error GoTo L1
        WriteSlip = False
        Dim lsName As String = Trim(psPrinter & "")
        Dim lsDir As String = bmBase.FSPath(bmMain.gPrintDir)
        Dim lsFile As String
        Dim liN As Integer = 1
        Dim lc As Char
        If lsName = "" Then lsName = "TM88"
        For Each lc In IO.Path.GetInvalidFileNameChars()
            lsName = lsName.Replace(lc, "_"c)
        Next
        lsName = lsName.Replace("\"c, "_"c).Replace(":"c, "_"c)
        IO.Directory.CreateDirectory(lsDir)
        lsFile = IO.Path.Combine(lsDir, lsName & "_" & Format(Now, "yyyyMMdd_HHmmss_fff"))
        ' Two slips in the same millisecond (a copy) must not overwrite each other.
        Do While IO.File.Exists(lsFile & IIf(liN = 1, "", "_" & liN) & ".txt")
            liN = liN + 1
        Loop
        lsFile = lsFile & IIf(liN = 1, "", "_" & liN) & ".txt"
        IO.File.WriteAllText(lsFile, msbSlip.ToString(), New System.Text.UTF8Encoding(False))
        WriteSlip = True
L0:     Exit Function
L1:     Call bmBase.ErrorProc("frmTM88.WriteSlip") : Resume L0
    End Function
End Class
