' Handles a POS checkout's member deduction flow and its link to an outside service reached
' through ProcCTK. The flow covers picking pending orders, working out the deductible amount from
' the fgTmp grid, writing JSON files for the external tool, sending the transaction, writing the
' day's totals to M_CHECK, and correcting an e-ticket pay type. SendDataToS123 calls
' WriteS123File, and WriteS123File calls calcDRADAVEX_VipDeduct, which reads the grid and
' lblCheckAmt.Tag. lblVipNo.Tag holds the member balance from before the transaction, and
' SendDataToS123 uses it as the baseline for the summary it shows. Every routine reports errors
' through ErrorProc and leaves through its exit label.
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region "Private Variables"

#End Region

    ''' <summary>
    ''' Acts only when the grid holds nothing but its header row. An empty query result only shows a
    ''' message, and the order picker form still opens afterwards.
    ''' </summary>
    Private Sub cmdPOQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPOQuery.Click
        On Error GoTo ErrHandle
        If fgTmp.Rows <= 1 Then
            With Me
                bmADODB.vSQL = "Select OrderNo, Status, Amt, CustName, PayType, shiptime, Tel1, Remark  "
                bmADODB.vSQL = bmADODB.vSQL & " From PO_H"
                ' With the flag "Y", orders shipping on or after the operating date are listed;
                ' otherwise only an exact ship-date match qualifies.
                If msNoCheckShipDate = "Y" Then
                    bmADODB.vSQL = bmADODB.vSQL & " Where ShipDate >= " & goFC.QuotDate(bmBK3.gOPDate)
                Else
                    bmADODB.vSQL = bmADODB.vSQL & " Where ShipDate = " & goFC.QuotDate(bmBK3.gOPDate)
                End If
                ' Order types '1' and 'HP' and the three listed statuses are excluded, so only
                ' orders still open for pickup remain.
                bmADODB.vSQL = bmADODB.vSQL & "   And OrderType <> '1' "
                bmADODB.vSQL = bmADODB.vSQL & "   And OrderType <> 'HP' "
                bmADODB.vSQL = bmADODB.vSQL & "   And Status <> '已取貨' "
                bmADODB.vSQL = bmADODB.vSQL & "   And Status <> '已取消' "
                bmADODB.vSQL = bmADODB.vSQL & "   And Status <> '取消' "

                bmADODB.vSQL = bmADODB.vSQL & " Order By OrderNo "
                Dim loADODB As FitsRS = goFC.Execute(bmADODB.vSQL)
                If loADODB.EOF Then
                    Dim lcMsg As String = "沒有找到新訂單"
                    frmMsg.ShowMsg(lcMsg)
                End If
                ' If ShowForm returns False (the picker was dismissed), no order is added;
                ' otherwise the chosen OrderNo is loaded through AddOrder_PO.
                If Not fmPOControl.ShowForm() Then
                    GoTo Err_Exit
                End If
                AddOrder_PO(fmPOControl.OrderNo)
            End With
        End If
Err_Exit:
        On Error Resume Next
        Exit Sub
ErrHandle:
        ErrorProc("cmdPOQuery_Click")
        GoTo Err_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Starts from the check total in lblCheckAmt.Tag and subtracts the amount (column 4) of every
    ''' grid row that is a deduction or voucher line. With piFlag "Y" the result is capped at 30
    ''' percent, rounded by Math.Round; otherwise the whole remainder is returned. The amount comes
    ''' back through piMaxAmt, and the Boolean is True only when the calculation finished; after an
    ''' error piMaxAmt is left unchanged. Example: Tag 1000 with matched rows totalling 195 gives
    ''' 805; with "Y" that is 241.5, which Math.Round's default to-even rounding turns into 242.
    ''' </summary>
    Public Function calcDRADAVEX_VipDeduct(ByVal piFlag As String, ByRef piMaxAmt As Integer) As Boolean
        calcDRADAVEX_VipDeduct = False
        On Error GoTo calcDRADAVEX_VipDeduct_Err

        Dim i As Integer
        Dim iAmt As Integer
        Dim lcItemName As String
        Dim lcDelMark As String
        ' Declared as Object, so the subtraction and multiplication below are late-bound on
        ' whatever value the Tag holds.
        Dim iChkAmt As Object
        Dim iMaxAmt As Integer

        iChkAmt = lblCheckAmt.Tag
        ' Row 0 is the header, so scanning starts at row 1.
        For i = 1 To fgTmp.Rows - 1
            lcItemName = fgTmp.Item(i, 1)
            iAmt = ValFS(fgTmp.Item(i, 4))
            lcDelMark = fgTmp.Item(i, 7)
            ' A row counts if column 7 carries the "IA" mark or its item name matches one of the
            ' names or prefixes below. Every branch subtracts the same way, so the branches only
            ' group the names.
            If lcDelMark = "IA" Then
                iChkAmt -= iAmt
            ElseIf Mid(lcItemName, 1, 6) = "厚道消費抵用" Then
                iChkAmt -= iAmt
            ElseIf lcItemName = "Hi-Q厚道抵扣[開]" Then
                iChkAmt -= iAmt
            ElseIf lcItemName = "Hi-Q健康抵扣[開]" Or lcItemName = "健康幣抵扣" Then
                iChkAmt -= iAmt
            ElseIf lcItemName = "Hi-Q餘額券健康抵扣[開]" Or lcItemName = "Hi-Q餘額券厚道抵扣[開]" Then
                iChkAmt -= iAmt
            ElseIf Mid(lcItemName, 1, 8) = "HiQ禮物券抵用" Then
                iChkAmt -= iAmt
            End If
        Next i

        If piFlag = "Y" Then
            iMaxAmt = Math.Round(iChkAmt * 0.3, 0)
        Else
            iMaxAmt = iChkAmt
        End If
        piMaxAmt = iMaxAmt
        calcDRADAVEX_VipDeduct = True

calcDRADAVEX_VipDeduct_Exit:
        On Error Resume Next
        Exit Function

calcDRADAVEX_VipDeduct_Err:
        ErrorProc("calcDRADAVEX_VipDeduct")
        GoTo calcDRADAVEX_VipDeduct_Exit
        Resume Next
    End Function

    ''' <summary>
    ''' Builds the two JSON array files that the external tool reads from C:\CTK. The payment file
    ''' holds one object: a fixed tool_id plus a payment_amount made of the full deduction (flag
    ''' "N") and the health-coin lines already stored for this check. The product file holds one
    ''' line of quantity 1 whose sum and unit price both equal the deduction.
    ''' </summary>
    Private Sub WriteS123File(ByVal psCheckNo As String)
        On Error GoTo ErrHandle
        Dim lsPath As String = "C:\CTK"

        ' Without the folder nothing is written and the old files are not touched.
        If Not System.IO.Directory.Exists(lsPath) Then GoTo ErrHandle_Exit
        Dim lsPayTextFile As String = AddBackslash(lsPath) & "S123Pay.txt"
        Dim lsProductTextFile As String = AddBackslash(lsPath) & "S123Product.txt"
        ' The old files are deleted before the check-number test, so an empty psCheckNo leaves no
        ' files behind.
        If FileExists(lsPayTextFile) Then
            System.IO.File.Delete(lsPayTextFile)
        End If
        If FileExists(lsProductTextFile) Then
            System.IO.File.Delete(lsProductTextFile)
        End If
        If psCheckNo = "" Then GoTo ErrHandle_Exit
        Dim loRs As FitsRS = goFC.Execute()
        Dim lcPayJSon As String = ""
        Dim lcProductJSon As String = ""
        Dim lcItemName As String
        Dim lcProductNo As String = ""
        Dim lcProductName As String
        Dim ldOrderAmt As Decimal = 0
        Dim liPayAmt As Integer = 0
        Dim liDRADAVEX_VipDeduct As Integer


        ' The return value is not checked; if the calculation fails, liDRADAVEX_VipDeduct stays
        ' 0.
        calcDRADAVEX_VipDeduct("N", liDRADAVEX_VipDeduct)
        ' Only rows not yet posted (opdate is null) that reference this check are read, in rno
        ' order.
        goFC.SQL = "select * from orderi where opdate is null " & _
            " and refcheckno = " & QuotStr(psCheckNo) & _
            " order by rno "
        loRs = goFC.Execute()
        Do While Not loRs.EOF
            lcItemName = loRs("ItemName")
            ' Only this one item name adds to the payment amount; Val converts the stored Amt.
            If lcItemName = "健康幣抵扣" Then
                liPayAmt += Val(loRs("Amt"))
            End If
            loRs.MoveNext()
        Loop

        lcProductNo = "01000000"
        ' Example: a deduction of 800 plus matching coin rows totalling 50 gives a payment_amount
        ' of 850.
        ldOrderAmt = liDRADAVEX_VipDeduct + liPayAmt

        If lcPayJSon <> "" Then
            lcPayJSon = lcPayJSon & ","
        End If
        lcPayJSon = lcPayJSon & "{" & QuotDStr("tool_id") & ":" & QuotDStr(lcProductNo)
        ' The payment amount is written through QuotDStr, so it appears as a quoted JSON string;
        ' the product figures below are concatenated unquoted.
        lcPayJSon = lcPayJSon & "," & QuotDStr("payment_amount") & ":" & QuotDStr(ldOrderAmt)
        lcPayJSon = lcPayJSon & "}"

        If lcPayJSon <> "" Then
            WriteText("[" & lcPayJSon & "]", lsPayTextFile)
        End If

        lcProductJSon = ""
        lcProductName = "消費金額"
        ' The quantity is fixed at 1, so the line total and the unit price are the same value.
        Dim lcSalePrice As Decimal = 1
        Dim ldSumPrice As Decimal = liDRADAVEX_VipDeduct
        Dim ldUnitPrice As Decimal = ldSumPrice
        Dim lcTaxAble As String
        Dim lcProductType As String

        lcProductType = "001"
        lcTaxAble = "1"
        If lcProductJSon <> "" Then
            lcProductJSon = lcProductJSon & ","
        End If
        lcProductJSon = lcProductJSon & "{" & QuotDStr("Product_no") & ":" & QuotDStr(lcProductType)
        lcProductJSon = lcProductJSon & "," & QuotDStr("Amount_of_goods") & ":" & (lcSalePrice)
        lcProductJSon = lcProductJSon & "," & QuotDStr("sum") & ":" & (ldSumPrice)
        lcProductJSon = lcProductJSon & "," & QuotDStr("Unit_price") & ":" & (ldUnitPrice)
        lcProductJSon = lcProductJSon & "," & QuotDStr("Taxable") & ":" & QuotDStr(lcTaxAble)
        lcProductJSon = lcProductJSon & "}"

        If lcProductJSon <> "" Then
            WriteText("[" & lcProductJSon & "]", lsProductTextFile)
        End If

ErrHandle_Exit:
        On Error Resume Next
        Exit Sub
ErrHandle:
        ErrorProc(gPOSID & "_WriteS123File")
        GoTo ErrHandle_Exit
        Resume Next
    End Sub

    ''' <summary>
    ''' Totals the day's OCHECK rows for pvOPDate and writes them to the single M_CHECK row for that
    ''' date. Returns True only after the insert or update succeeds. The check total, order amount
    ''' and customer count come from CalcDailySales; service, tax, discount, cash and the four
    ''' payment columns come from the SQL sums.
    ''' </summary>
    Public Function WriteM_Check(ByVal pvOPDate As String, Optional ByVal psDWDscp As String = "") As Boolean
        On Error GoTo WriteM_Check_Err
        Dim loM_Check As M_CHECK
        Dim loRs As FitsRS
        Dim lsDW As Object

        '*** 計算營業額
        Dim ldSumCheckAmt As Decimal
        Dim ldSumCashAmt As Decimal
        Dim ldSumCardAmt As Decimal
        Dim ldSumSignAmt As Decimal
        Dim ldSumPPayAmt As Decimal
        Dim ldSumOtherAmt As Decimal
        Dim ldDiscount As Decimal
        Dim liCustomerQty As Integer
        Dim ldSumOrderAmt As Decimal
        WriteM_Check = False

        lsDW = psDWDscp
        vSQL = "SELECT Sum(CustTotal) as SumCustTotal"
        vSQL = vSQL & " , Sum(OrderAmt) as SumOrderAmt"
        vSQL = vSQL & " , Sum(Service) as SumService"
        vSQL = vSQL & " , Sum(Discount) as SumDiscount"
        vSQL = vSQL & " , Sum(Tax) as SumTax"
        vSQL = vSQL & " , Sum(CheckAmt) as SumCheckAmt"
        vSQL = vSQL & " , Sum(CashAmt) as SumCashAmt"
        vSQL = vSQL & " , Sum(PayAmt1) as SumPayAmt1"
        vSQL = vSQL & " , Sum(PayAmt2) as SumPayAmt2"
        vSQL = vSQL & " , Sum(PayAmt3) as SumPayAmt3"
        vSQL = vSQL & " , Sum(PayAmt4) as SumPayAmt4"
        vSQL = vSQL & " From OCHECK"
        vSQL = vSQL & "  Where OPDate = " & goFC.QuotDate(pvOPDate)
        loRs = goFC.Execute(vSQL)
        ' With no row returned the function leaves with False and nothing is written.
        If loRs.EOF Then
            GoTo WriteM_Check_Exit
        End If
        ldSumCheckAmt = 0                           ' 帳單總金額
        ldSumCashAmt = 0                            ' 現金總額
        ldSumCardAmt = 0                            ' 信用卡總金額
        ldSumSignAmt = 0                            ' 簽單總金額
        ldSumPPayAmt = 0                            ' 員工消費總金額
        ldSumOrderAmt = 0
        liCustomerQty = 0                           ' 總客數
        ldSumOtherAmt = 0                           ' 其他付款總金額(AR.MI.票卷)
        ldDiscount = 0                              ' 折扣總金額
        ' CalcDailySales fills these variables by reference. Only the check total, order amount
        ' and customer count are used afterwards; the other outputs are replaced by the query's
        ' sums.
        CalcDailySales(pvOPDate, "",
                  ldSumCheckAmt,
                  ldSumCashAmt, ldSumCardAmt, ldSumSignAmt, ldSumPPayAmt, ldSumOrderAmt,
                  liCustomerQty,
                  ldSumOtherAmt, ldDiscount,
                  0, 0)

        loM_Check = New M_CHECK
        With loM_Check
            .OPDate = pvOPDate
            .UserID = gUserID
            .CustTotal = liCustomerQty
            .OrderAmt = ldSumOrderAmt
            ' Appending "" turns a NULL sum into an empty string before ValFS sees it, so DBNull
            ' never reaches the conversion.
            .Service = ValFS(loRs("sumService") & "")
            .Tax = ValFS(loRs("SumTax") & "")
            .Discount = ValFS(loRs("SumDiscount") & "")
            .CheckAmt = ldSumCheckAmt
            .CashAmt = ValFS(loRs("sumCashAmt") & "")
            .Remark = lsDW
            .CardAmt = ValFS(loRs("sumPayAmt1") & "")
            .SignAmt = ValFS(loRs("SumPayAmt2") & "")
            .PPayAmt = ValFS(loRs("SumPayAmt3") & "")
            .OtherAmt = ValFS(loRs("SumPayAmt4") & "")
            vSQL = "Select * From M_CHECK"
            vSQL = vSQL & " WHERE OPDate = " & goFC.QuotDate(pvOPDate)
            loRs = goFC.Execute(vSQL)
            ' Inserts when the date has no M_CHECK row. Otherwise it keeps the existing RNo and
            ' Remark and updates, so psDWDscp is stored only when the row is first created.
            If loRs.EOF Then
                If Not .AddNew(goFC) Then GoTo WriteM_Check_Exit
            Else
                .RNo = ValFS(loRs("RNo") & "")
                .Remark = loRs("Remark") & ""
                If Not .Update(goFC) Then GoTo WriteM_Check_Exit
            End If
        End With
        WriteM_Check = True

WriteM_Check_Exit:
        On Error Resume Next
        Exit Function

WriteM_Check_Err:
        ErrorProc("fmAP03_WriteM_Check")
        GoTo WriteM_Check_Exit
        Resume Next
    End Function

    ''' <summary>
    ''' Needs both a check number and a card number. If the member's balance is not yet known (Tag
    ''' 0), it first queries the member and gives up with a message on failure. It then writes the
    ''' S123 files, sends SENDDATA, and queries the member again to show a before/after balance
    ''' summary.
    ''' </summary>
    Public Sub SendDataToS123(ByVal psCheckNo As String, ByVal psCheckAmt As String, ByVal psPointDiscount As String,
                              ByVal psCardNo As String, ByVal psRedeemPoint As String)
        On Error GoTo SendDataToS123_Err
        Dim lsMsg As String
        Dim loCTK As UDT_CTK
        Dim lsCTK_Tmp() As String
        Dim lsBillFlag As String

        If psCheckNo = "" Then GoTo ErrHandle_Exit
        If psCardNo = "" Then GoTo ErrHandle_Exit

        lsBillFlag = "N"
        ' The bill flag is "N" unless a positive number of points is redeemed; in that case the
        ' point string itself is sent in that field.
        If ValFS(psRedeemPoint) > 0 Then
            lsBillFlag = psRedeemPoint
        End If
        If lblVipNo.Tag = 0 Then
            loCTK.TKAPID = "S123"
            loCTK.TxnType = "vipquery"
            loCTK.TKNo = lblVipNo.Text & ",C"
            loCTK.CALL_TIME_OUT = 30
            If Not ProcCTK(loCTK) Then
                lsMsg = "交易成功, 但是我無法找到致富寶會員相關資料, 所以無法累積健康幣, 請確認後手動補登"
                frmMsg.ShowMsg(lsMsg)
                GoTo ErrHandle_Exit
            End If
            ' The query reply is comma-separated. Going by the summary labels below, index 1 is
            ' the member number, 2 the phone, 3 the name and 4 the point balance.
            lsCTK_Tmp = Split(loCTK.RMSG, ",")

            lblVipNo.Text = lsCTK_Tmp(1)
            ' Keeps the balance from before this transaction; the summary after SENDDATA subtracts
            ' it from the new balance.
            lblVipNo.Tag = ValFS(lsCTK_Tmp(4))
        End If

        loCTK.TKAPID = "S123"
        loCTK.TxnType = "SENDDATA"
        loCTK.TKNo = psCardNo _
            & "," & psCheckAmt _
            & "," & psPointDiscount _
            & "," & psCheckNo _
            & "," & gPOSID _
            & "," & lsBillFlag
        loCTK.CALL_TIME_OUT = 30
        ' The files are written before SENDDATA, so they are in place when ProcCTK runs.
        WriteS123File(psCheckNo)

        If Not ProcCTK(loCTK) Then
            ' A failure whose return code is four spaces does not stop the flow; the follow-up
            ' balance query still runs.
            If loCTK.CTK_RCode <> "    " Then
                lsMsg = loCTK.ErrorMsg
                frmMsg.ShowMsg(lsMsg)
                GoTo ErrHandle_Exit
            End If
        End If

        loCTK.TKAPID = "S123"
        loCTK.TxnType = "vipquery"
        loCTK.TKNo = psCardNo & ",C"
        loCTK.CALL_TIME_OUT = 30
        If Not ProcCTK(loCTK) Then
            frmMsg.ShowMsg(loCTK.ErrorMsg)
        Else
            lsCTK_Tmp = Split(loCTK.RMSG, ",")
            lsMsg = "會員 : " & lsCTK_Tmp(3) & vbCrLf
            lsMsg = lsMsg & "會員編號 : " & lsCTK_Tmp(1) & vbCrLf
            lsMsg = lsMsg & "手機號碼 : " & lsCTK_Tmp(2) & vbCrLf & vbCrLf
            lsMsg = lsMsg & "消費前健康幣餘額 : " & lblVipNo.Tag & vbCrLf
            ' Example: Tag 100, new balance 130, psPointDiscount "20". The adjustment is 130 - 100
            ' = 30 and the added amount is 20 + 30 = 50. The numeric + is evaluated before &, so
            ' the string is converted to a number here.
            lsMsg = lsMsg & "本次新增健康幣 : " & psPointDiscount + (lsCTK_Tmp(4) - lblVipNo.Tag) & vbCrLf
            lsMsg = lsMsg & "本次抵扣健康幣 : " & psPointDiscount & vbCrLf
            lsMsg = lsMsg & "本次健康幣調整 : " & lsCTK_Tmp(4) - lblVipNo.Tag & vbCrLf & vbCrLf
            lsMsg = lsMsg & "健康幣餘額 : " & lsCTK_Tmp(4) & vbCrLf
            ' Daily sales are looked up by the member number returned by this query.
            lsMsg = lsMsg & "當日消費付款金額 : " & getVIPDaySales(lsCTK_Tmp(1)) & vbCrLf
            frmMsg.ShowMsg(lsMsg)
        End If

ErrHandle_Exit:
        On Error Resume Next
        Exit Sub
SendDataToS123_Err:
        ErrorProc(gPOSID & "_SendDataToS123")
        GoTo ErrHandle_Exit
        Resume Next
    End Sub


    ''' <summary>
    ''' For each KPType code, sums the amounts (column 4) of grid rows whose column 9 holds that
    ''' code and applies a percentage. The percentage is the Remark value when the customer number
    ''' starts with "0", and the ProgCode value otherwise. It shows one line per code with sales, or
    ''' a fixed message when nothing is deductible, and returns the total. Example: sum 1234 at rate
    ''' 15 gives Int(185.1) = 185.
    ''' </summary>
    Private Function TH_CalcCanDeduct(ByVal psCustNo As String) As Integer
        On Error GoTo TH_CalcCanDeduct_Err
        Dim lcAllDeduct As Integer = 0
        Dim ldOffRate As Double
        Dim liDeductAmt As Integer
        Dim liSumAmt As Double
        Dim lcDeptCode As String
        Dim lcMsg As String = ""
        Dim lcLineMsg As String
        Dim lcDeptName As String
        Dim lcProgCode As String
        Dim lcRemark As String
        Dim loRs As FitsRS

        vSQL = "Select * From xxCode Where CodeType = 'KPType'  " '指定支付健康厚道支付代碼
        loRs = goFC.Execute(vSQL)
        Do While Not loRs.EOF
            lcDeptCode = loRs("Code") & ""
            lcDeptName = loRs("Dscp") & ""
            If lcDeptName = "" Then
                ' A code with no description is shown as the code plus a fixed suffix.
                lcDeptName = lcDeptCode & "部門"
            End If
            lcProgCode = loRs("ProgCode") & ""
            lcRemark = loRs("Remark") & "" '廚房折扣
            lcLineMsg = "KPType:" & lcDeptCode & "/" & lcProgCode & "/" & lcRemark & vbCrLf
            If Mid(psCustNo, 1, 1) = "0" Then
                ldOffRate = ValFS(lcRemark) / 100
            Else
                ldOffRate = ValFS(lcProgCode) / 100
            End If
            liSumAmt = 0

            For i As Integer = 1 To fgTmp.Rows - 1
                If fgTmp.Item(i, 9) = lcDeptCode Then
                    liSumAmt += Val(fgTmp.Item(i, 4))

                End If
            Next
            If liSumAmt > 0 Then
                ' Int drops the fraction, so for positive sums every code is rounded down before
                ' the amounts are added together.
                liDeductAmt = CInt(Int(liSumAmt * ldOffRate))
                lcLineMsg = lcDeptName & " 合計:" & liSumAmt & ", 可折抵:" & liDeductAmt
                lcMsg = lcMsg & lcLineMsg & vbCrLf
                lcAllDeduct = lcAllDeduct + liDeductAmt
            End If
            ' For codes with no sales, the console line is the KPType configuration line built
            ' above, not a total.
            Console.WriteLine(lcLineMsg)
            loRs.MoveNext()
        Loop
        If lcAllDeduct = 0 Then
            lcMsg = "無可抵扣金額"
        End If
        frmMsg.ShowMsg(lcMsg)

        TH_CalcCanDeduct = lcAllDeduct

TH_CalcCanDeduct_Exit:
        On Error Resume Next
        Exit Function

TH_CalcCanDeduct_Err:
        ErrorProc("TH_CalcCanDeduct")
        GoTo TH_CalcCanDeduct_Exit
        Resume Next
    End Function

    ''' <summary>
    ''' Reports whether a ticket number has already been used, first in the grid's ItemNote column
    ''' and then in unposted orderi remarks, both matched by prefix. "S" looks only at positive
    ''' prices. In the grid, "U" looks only at negative prices and the empty default checks both
    ''' signs; the table query treats every type other than "S" as negative-price.
    ''' </summary>
    Private Function DRADAVEX_TK_Exists(ByVal psTKNo As String, Optional ByVal psTxnType As String = "") As Boolean
        On Error GoTo DRADAVEX_TK_Exists_Err
        DRADAVEX_TK_Exists = False
        Dim loODetl As FitsRS
        Dim loOH As FitsGrid
        Dim ldPrice As Decimal
        Dim lcItemName As String
        Dim lcTKNo As String
        Dim liRow As Integer

        loOH = New FitsGrid(fgTmp)
        ' An empty grid skips straight to the table search.
        If loOH.Rows = 0 Then GoTo DRADAVEX_TK_Exists_Table
        For liRow = 0 To loOH.LastRow
            lcItemName = loOH.Item(liRow, FGTMP_ItemNote)
            If lcItemName = "" Then Continue For
            ' Notes shorter than the ticket number cannot start with it, so they are skipped.
            If lcItemName.Length >= psTKNo.Length Then
                lcTKNo = LeftFS(lcItemName, Len(psTKNo))
                ' The price is formatted to a whole number before the sign tests.
                ldPrice = ValFS(Format(loOH.Item(liRow, 4), "#0"))
                If psTxnType = "S" And ldPrice < 0 Then Continue For
                If psTxnType = "U" And ldPrice > 0 Then Continue For
                ' The grid comparison ignores case.
                If UCase(psTKNo) = UCase(lcTKNo) Then
                    DRADAVEX_TK_Exists = True
                    GoTo DRADAVEX_TK_Exists_Exit
                End If
            End If
        Next liRow

DRADAVEX_TK_Exists_Table:
        goFC.SQL = "Select * from orderi " & _
                    " where opdate is null " & _
                    "   and remark like " & QuotStr(psTKNo & "%")
        If psTxnType = "S" Then
            goFC.SQL &= " and price > 0 "
        Else
            goFC.SQL &= " and price < 0 "
        End If
        loODetl = goFC.Execute()
        If Not loODetl.EOF Then
            DRADAVEX_TK_Exists = True
            GoTo DRADAVEX_TK_Exists_Exit
        End If

DRADAVEX_TK_Exists_Exit:
        On Error Resume Next
        Exit Function

DRADAVEX_TK_Exists_Err:
        ErrorProc("DRADAVEX_TK_Exists")
        GoTo DRADAVEX_TK_Exists_Exit
        Resume Next
    End Function

    ''' <summary>
    ''' Checks the card type reported by the e-ticket response against the pay type the cashier
    ''' chose. If they differ, it sets pvPayType to the code of the reported card's pay type.
    ''' Returns True only when it makes that change; every other path returns False and leaves
    ''' pvPayType unchanged. Example: the chosen pay type maps to "Z" and the response reports "P",
    ''' so the code for that card's description is looked up and assigned.
    ''' </summary>
    Private Function ChangeNCCECardType(ByVal pvNCCECardType As String, ByVal pvPayTypeDscp As String, ByRef pvPayType As String) As Boolean
        On Error GoTo ErrExit
        ChangeNCCECardType = False
        Dim vSQL As String
        Dim lsPayTypeCode As String
        Dim lsOrigPayTypeCode As String
        Dim lsCardTypeCode As String
        Dim lsCardTypeName As String
        Dim lsLogMsg As String
        Dim loRs As FitsRS

        If pvNCCECardType = "" Then GoTo ChangeNCCECardType_Exit
        lsOrigPayTypeCode = ""
        lsPayTypeCode = ""
        lsLogMsg = ""

        '*** 決定目前支付項目是那個類別
        vSQL = "Select Code From xxCode Where CodeType = 'PayType' "
        vSQL = vSQL & " and Dscp = " & QuotStr(pvPayTypeDscp)
        loRs = goFC.Execute(vSQL)
        If Not loRs.EOF Then
            lsOrigPayTypeCode = loRs("code") & ""
        End If
        ' The chosen description must exist as a PayType code; the original code is otherwise used
        ' only in the log message.
        If lsOrigPayTypeCode = "" Then GoTo ChangeNCCECardType_Exit

        ' Only these three descriptions map to a card letter; any other pay type needs no switch.
        Select Case pvPayTypeDscp
            Case "悠遊卡E"
                lsPayTypeCode = "Z"
            Case "一卡通E"
                lsPayTypeCode = "P"
            Case "愛金卡E"
                lsPayTypeCode = "G"
            Case Else
                GoTo ChangeNCCECardType_Exit
        End Select

        Select Case pvNCCECardType
            Case "Z"
                lsCardTypeName = "悠遊卡E"
            Case "P"
                lsCardTypeName = "一卡通E"
            Case "G"
                lsCardTypeName = "愛金卡E"
            Case Else
                GoTo ChangeNCCECardType_Exit
        End Select

        ' A matching card type means no change, so the function returns False.
        If lsPayTypeCode = pvNCCECardType Then GoTo ChangeNCCECardType_Exit

        vSQL = "Select Code From xxCode Where CodeType = 'PayType' "
        vSQL = vSQL & " and Dscp = " & QuotStr(lsCardTypeName)
        loRs = goFC.Execute(vSQL)
        If Not loRs.EOF Then
            lsCardTypeCode = loRs("code") & ""
        Else
            ' If the reported card's pay type is not set up, the mismatch is logged and pvPayType
            ' stays unchanged.
            WriteLog("PayType查不到聯信電票回應ECardType:" & pvNCCECardType & "/付款方式:" & lsCardTypeName)
            GoTo ChangeNCCECardType_Exit
        End If

        pvPayType = lsCardTypeCode
        lsLogMsg = "付款方式:" & pvPayTypeDscp & "/PayType:" & lsOrigPayTypeCode & vbCrLf
        lsLogMsg = lsLogMsg & "聯信電票回應ECardType=" & pvNCCECardType & "切換PayType:" & lsCardTypeCode & "/" & lsCardTypeName
        WriteLog(lsLogMsg)
        ChangeNCCECardType = True

ChangeNCCECardType_Exit:
        On Error Resume Next
        Exit Function

ErrExit:
        ErrorProc("_ChangeNCCECardType")
        GoTo ChangeNCCECardType_Exit
        Resume Next
    End Function

End Class
