' Prints a daily collections check report from the OCHECK, orderi and INVOICE tables into a
' frmPrint document, then shows it in a preview. PrintCurDayRpt runs a series of queries through
' goFC. Each query is limited to gOPDate or a null OPDate, and to gPOSID when chkPOSview is
' checked. Each query writes one section between StartDoc and EndDoc: a bill totals row, a
' deductions table, a prepaid/collected-on-behalf table, the pay type summary from
' PrintPayTypeSum, and an optional card-type or ServID table. The shared vSQL string is rebuilt
' for every query and DayEndRS is reassigned each time, so each section reads its recordset to the
' end before the next query replaces it. The preview is modal, and the form is disposed on both
' the normal and the error path.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the daily collections check report for gOPDate, for one terminal when chkPOSview is
    ''' checked and otherwise for the whole store, and shows it in a print preview. Any error goes
    ''' to ErrorProc, and the procedure then leaves through ExitProc, which releases the print
    ''' form.
    ''' </summary>
    Private Sub PrintCurDayRpt()
        '當日收款檢查表
        On Error GoTo ErrHandle
        Dim TmpStr As String
        Dim BillMemo As Object
        Dim MainPayType, MainPayTypeStr, SubPayType, SubPayTypeStr As Object
        Dim CheckCount, OrderCustCount, CustCount, UnChkQty As Decimal
        Dim UnChkCount, VoidOrderQTY As Object
        Dim CheckAmt, CashAmt, DeductAmt, PayAmt1, PayAmt2, PayAmt3, PayAmt4 As Decimal
        Dim OrderAmt, PayTypeAmt1, PayTypeAmt2, PayTypeAmt3, PayTypeAmt4, UnChkAmt As Decimal
        Dim PayTypeQty1, PayTypeQty2, PayTypeQty3, PayTypeQty4 As Decimal
        Dim ServiceAmt, DiscountAmt, TaxAmt As Decimal
        Dim SumCustCount, SumOrderAmt, SumCheckAmt, SumCashAmt, SumServiceAmt, SumDiscountAmt, SumTaxAmt, SumDeductAmt As Decimal
        Dim OrderCust, BillCustom, BillCustomQty As Decimal
        Dim BillTime, PayType, CheckNo, DelMark As Object
        Dim CheckDate As String
        Dim DayEndRS, CardRS As FitsRS
        Dim frm As frmPrint
        Dim ColTitle, ColFormat, TableData As String
        Dim PayTypeAmt, StoredCardQty, StoredCardNetAmt As Decimal
        Dim StoredCardSellAmt, StoredCardFaceValue, CardTableData As Object
        Dim InvCardType, ServID As Object
        Dim CardTypeTitle, ServIDTitle, CardLikelyStr As Object
        Dim NoInvCardType As String

        ' Fills the four main/sub pay type variables by reference before any printing starts; if
        ' it raises an error, frm is still Nothing when cleanup runs.
        getMainPayType(MainPayType, MainPayTypeStr, SubPayType, SubPayTypeStr)
        frm = New frmPrint
        frm.fvHeader = _T("當日收款檢查表")
        frm.fvProgID = App.EXEName

        ' Bill query. Rows whose OPDate is NULL are included alongside those dated gOPDate. The
        ' BillTime <> '' test drops both empty and NULL BillTime values, because a NULL comparison
        ' is never true in SQL.
        vSQL = " SELECT  CheckNo, BillTime, CheckDate "
        vSQL = vSQL & ", OrderAmt, CustTotal, CheckAmt, CashAmt, DeductAmt "
        vSQL = vSQL & ",  PayAmt1, PayAmt2, PayAmt3, PayAmt4 "
        vSQL = vSQL & ", Service,Discount,Tax,PayType "
        vSQL = vSQL & ", (CheckAmt-CashAmt) as PayTypeAmt, Remark , VipNo , ShiftName, DelMark, CustNo "
        vSQL = vSQL & "  From OCHECK "
        vSQL = vSQL & "  WHERE ( OPDate is Null "
        vSQL = vSQL & "     OR OPDate  = " & goFC.QuotDate(gOPDate)
        vSQL = vSQL & "  ) AND BillTime <> ''"
        ' The same POSID filter appears in every later query, so the terminal view and the store
        ' view differ only by this extra condition.
        If Me.chkPOSview.Checked = True Then
            vSQL = vSQL & "  AND POSID = " & QuotStr(gPOSID)
        End If
        vSQL = vSQL & "  ORDER BY CheckNo"

        DayEndRS = goFC.Execute(vSQL)
        ' With no bills, the loop below is skipped, but the header and a totals row of zeros (共0筆,
        ' 作廢0筆) are still printed.
        If DayEndRS.EOF Then
            TmpStr = _T("沒有帳單資料")
        End If

        ' Everything from here to EndDoc writes into the single preview document owned by frm;
        ' PrintPayTypeSum also writes into it while it is open.
        With frm.vsp
            .StartDoc()
            .Zoom = 100
            .CurrentY = .CurrentY + 100
            .FontName = _T("細明體")
            .FontBold = True
            .FontSize = 12
            .TextAlign = 0
            ' The heading names the terminal or the store, matching whichever filter the queries
            ' use.
            If Me.chkPOSview.Checked = True Then
                .Paragraph = "  營業日期: " & gOPDate & " - " & gPOSID
            Else
                .Paragraph = "  營業日期: " & gOPDate & " - " & gStoreID
            End If
            .Paragraph = _T("  統計時間: ") & FormatFS(Now, "HH:mm:ss")
            .FontBold = False
            .FontSize = 9


            .TextAlign = 7
            ' Column layout and header for the bill table: nine '#'-separated fields ending in
            ' ';'. The header row is added alone, with no data rows, because only the totals row
            ' follows.
            ColTitle = "<1200#^900#>650#>850#>800#>750#>800#>700#>1050;"
            ColFormat = _T("帳單##客數#消費額 #-抵扣#服務費#-折扣#溢 收#結帳金額;")
            TableData = ColFormat
            .AddTable(ColTitle, "", TableData)

            ' VoidOrderQTY and UnChkCount are Object, and an Object left as Nothing concatenates
            ' as an empty string. Starting them at 0 makes the totals row print 作廢0筆 rather than a
            ' blank count.
            UnChkCount = 0
            PayTypeQty1 = 0
            PayTypeQty2 = 0
            PayTypeQty3 = 0
            PayTypeQty4 = 0
            UnChkQty = 0
            VoidOrderQTY = 0
            Do While Not DayEndRS.EOF
                ' Appending "" turns a DBNull field into an empty string before it reaches ValFS,
                ' so null columns never reach the conversion as DBNull.
                BillTime = DayEndRS("BillTime") & ""
                CheckNo = DayEndRS("CheckNo") & ""
                CustCount = ValFS(DayEndRS("CustTotal") & "")
                CheckDate = DayEndRS("CheckDate") & ""
                OrderAmt = ValFS(DayEndRS("OrderAmt") & "")
                ServiceAmt = ValFS(DayEndRS("Service") & "")
                DiscountAmt = ValFS(DayEndRS("Discount") & "")
                TaxAmt = ValFS(DayEndRS("Tax") & "")
                CheckAmt = ValFS(DayEndRS("CheckAmt") & "")
                CashAmt = ValFS(DayEndRS("CashAmt") & "")
                DeductAmt = ValFS(DayEndRS("DeductAmt") & "")
                PayAmt1 = ValFS(DayEndRS("PayAmt1") & "")
                PayAmt2 = ValFS(DayEndRS("PayAmt2") & "")
                PayAmt3 = ValFS(DayEndRS("PayAmt3") & "")
                PayAmt4 = ValFS(DayEndRS("PayAmt4") & "")
                PayType = DayEndRS("PayType") & ""
                DelMark = DayEndRS("DelMark") & ""
                PayTypeAmt = ValFS(DayEndRS("PayTypeAmt") & "")

                ' Voided bills (DelMark "X") are not excluded: they are counted in CheckCount and
                ' added to every sum, and VoidOrderQTY only reports how many there were.
                CheckCount = CheckCount + 1
                SumOrderAmt = SumOrderAmt + OrderAmt
                SumCustCount = SumCustCount + CustCount
                SumCheckAmt = SumCheckAmt + CheckAmt
                SumCashAmt = SumCashAmt + CashAmt
                SumServiceAmt = SumServiceAmt + ServiceAmt
                SumDiscountAmt = SumDiscountAmt + DiscountAmt
                SumTaxAmt = SumTaxAmt + TaxAmt
                SumDeductAmt = SumDeductAmt + DeductAmt
                OrderCustCount = OrderCustCount + OrderCust
                BillCustomQty = BillCustomQty + BillCustom
                If DelMark = "X" Then VoidOrderQTY = VoidOrderQTY + 1

                If CashAmt > 0 Then
                    UnChkCount = UnChkCount + 1
                End If
                ' Splits the non-cash part of each bill by PayType. For a single-type bill with
                ' CheckAmt 1000, CashAmt 300 and PayType "2", PayTypeAmt2 grows by 700 and
                ' PayTypeQty2 by 1. Type "X" instead spreads PayAmt1..PayAmt4 across the four
                ' slots without counting a quantity. An empty PayType adds nothing, and any other
                ' code goes to UnChkAmt/UnChkQty.
                Select Case PayType
                    Case ""
                    Case "1"
                        PayTypeAmt1 = PayTypeAmt1 + (CheckAmt - CashAmt)
                        PayTypeQty1 = PayTypeQty1 + 1
                    Case "2"
                        PayTypeAmt2 = PayTypeAmt2 + (CheckAmt - CashAmt)
                        PayTypeQty2 = PayTypeQty2 + 1
                    Case "3"
                        PayTypeAmt3 = PayTypeAmt3 + (CheckAmt - CashAmt)
                        PayTypeQty3 = PayTypeQty3 + 1
                    Case "4"
                        PayTypeAmt4 = PayTypeAmt4 + (CheckAmt - CashAmt)
                        PayTypeQty4 = PayTypeQty4 + 1
                    Case "X"
                        PayTypeAmt1 = PayTypeAmt1 + PayAmt1
                        PayTypeAmt2 = PayTypeAmt2 + PayAmt2
                        PayTypeAmt3 = PayTypeAmt3 + PayAmt3
                        PayTypeAmt4 = PayTypeAmt4 + PayAmt4
                    Case Else
                        UnChkAmt = UnChkAmt + (CheckAmt - CashAmt)
                        UnChkQty = UnChkQty + 1

                End Select
                If PayType <> "" And CashAmt > 0 Then
                    If CashAmt > 0 Then
                        BillMemo = BillMemo & _T("+現金") & CStr(CashAmt)
                    End If
                End If
                DayEndRS.MoveNext()
            Loop
            .FontBold = True
            TableData = ""
            ' Totals row. The first two fields hold the bill count and the void count, and the
            ' remaining fields line up with the header. SumTaxAmt lands in the 溢收 column, just
            ' before the checkout total.
            TableData = TableData & _T("共") & CheckCount & _T("筆#")
            TableData = TableData & _T("作廢") & VoidOrderQTY & _T("筆") & "#"
            TableData = TableData & FormatFS(SumCustCount, gAmtFmt) & "#"
            TableData = TableData & FormatFS(SumOrderAmt, gAmtFmt) & "#"
            TableData = TableData & FormatFS(SumDeductAmt, gAmtFmt) & "#"
            TableData = TableData & FormatFS(SumServiceAmt, gAmtFmt) & "#"
            TableData = TableData & FormatFS(SumDiscountAmt, gAmtFmt) & "#"
            TableData = TableData & FormatFS(SumTaxAmt, gAmtFmt) & "#"
            TableData = TableData & FormatFS(SumCheckAmt, gAmtFmt) & "#"
            TableData = TableData & "#"
            TableData = TableData & "#"
            TableData = TableData & ";"
            .AddTable(ColTitle, ColFormat, TableData, "", "", True)
            ' The 200-unit indent added to MarginLeft is never undone here, so it applies to every
            ' later section of this document.
            .Paragraph = ""
            .MarginLeft = .MarginLeft + 200
            .Paragraph = ""
            .FontSize = 11

            '扣抵統計
            vSQL = "SELECT i.TypeNo, i.ItemName "
            vSQL = vSQL & "   , Sum(i.Qty) as SumQty"
            vSQL = vSQL & "   , Sum(i.Amt) as SumAmt"
            vSQL = vSQL & " from orderi i Left Join OCHECK o"
            vSQL = vSQL & "   on i.refCheckNo = o.CheckNo"
            vSQL = vSQL & " Where (i.OPDate = " & goFC.QuotDate(gOPDate)
            vSQL = vSQL & "        OR i.OPDate is NULL )"
            If Me.chkPOSview.Checked = True Then
                vSQL = vSQL & "  AND o.POSID = " & QuotStr(gPOSID)
            End If
            vSQL = vSQL & "   AND i.Price < 0 "
            vSQL = vSQL & "   AND i.ItemName <> '支出' "
            vSQL = vSQL & " GROUP BY i.TypeNo, i.ItemName"
            vSQL = vSQL & " ORDER BY i.TypeNo, i.ItemName"
            DayEndRS = goFC.Execute(vSQL)
            WriteLog("PrintCurDayRpt SQL:" & vSQL)
            ' The column layout and header are set only when rows exist. When there are none, no
            ' header is printed and the loop below adds nothing.
            If Not DayEndRS.EOF Then
                .CurrentY = .CurrentY + 100
                ColTitle = "<2000#>700#>1000;"
                ColFormat = _T("扣抵統計#數量#金額;", "")
            End If

            ' bFirstData picks the shorter AddTable call for the first printed row and the longer
            ' call for every row after it; it is reset before the next section.
            Dim bFirstData As Object = True
            Do While Not DayEndRS.EOF

                ' Groups whose quantity sums to 0 are skipped. If every group is zero, no table is
                ' printed and the extra 300 units of spacing after it are skipped too.
                If ValFS(DayEndRS("SumQTy")) = 0 Then
                Else
                    TableData = ""
                    TableData = TableData & DayEndRS("ItemName") & "#"
                    TableData = TableData & DayEndRS("SumQTy") & "#"
                    TableData = TableData & DayEndRS("SumAmt") & ";"
                    If bFirstData = True Then
                        .AddTable(ColTitle, ColFormat, TableData)
                        bFirstData = False
                    Else
                        .AddTable(ColTitle, ColFormat, TableData, "", "", True)
                    End If
                End If
                DayEndRS.MoveNext()
            Loop
            If bFirstData = False Then
                .CurrentY = .CurrentY + 300
            End If

            '預收代收
            vSQL = "SELECT i.ItemName "
            vSQL = vSQL & "   , Sum(i.Qty) as SumQty"
            vSQL = vSQL & "   , Sum(i.Amt) as SumAmt"
            vSQL = vSQL & " from orderi i Left Join OCHECK o"
            vSQL = vSQL & "   on i.refCheckNo = o.CheckNo"
            vSQL = vSQL & " Where (i.OPDate = " & goFC.QuotDate(gOPDate)
            vSQL = vSQL & "        OR i.OPDate is NULL )"
            If Me.chkPOSview.Checked = True Then
                vSQL = vSQL & "  AND o.POSID = " & QuotStr(gPOSID)
            End If
            vSQL = vSQL & "   AND ( i.RefKPType = 'NI' or i.ItemType = 'NI' ) "
            vSQL = vSQL & "   AND i.Price >= 0 "
            vSQL = vSQL & " GROUP BY i.ItemName"
            vSQL = vSQL & " ORDER BY i.ItemName"
            DayEndRS = goFC.Execute(vSQL)
            If Not DayEndRS.EOF Then
                .CurrentY = .CurrentY + 100
                ColTitle = "<2000#>700#>1000;"
                ColFormat = _T("預收代收#筆數#金額;", "")
            End If

            bFirstData = True
            Do While Not DayEndRS.EOF

                TableData = ""
                TableData = TableData & DayEndRS("ItemName") & "#"
                TableData = TableData & DayEndRS("SumQTy") & "#"
                TableData = TableData & DayEndRS("SumAmt") & ";"
                If bFirstData = True Then
                    .AddTable(ColTitle, ColFormat, TableData)
                    bFirstData = False
                Else
                    .AddTable(ColTitle, ColFormat, TableData, "", "", True)
                End If

                DayEndRS.MoveNext()
            Loop
            If bFirstData = False Then
                .CurrentY = .CurrentY + 300
            End If

            .TextAlign = 7 '靠右列印
            .FontSize = 12
            ' Prints the pay type summary into the same open document, at right alignment and size
            ' 12 as set just above.
            PrintPayTypeSum(frm, gOPDate)

            .Paragraph = ""
            ' The card section appears only when gvInputCardType is exactly "Y".
            If gvInputCardType = "Y" Then
                '供未使用信用卡的發票統計資料
                If Not goFC.GetParamValue("NoInvCardType", NoInvCardType) Then
                    NoInvCardType = ""
                Else
                    NoInvCardType = UCase(NoInvCardType)
                End If

                '輸入商店的包含二種卡別 信用卡,銀行扣款
                If NoInvCardType <> "Y" Then
                    ' Card-type branch: counts and totals the non-voided invoices per non-empty
                    ' CardType. As with the other <> tests, rows with a NULL DelMark or CardType
                    ' are excluded as well.
                    vSQL = "Select CardType, Count(InvNo) as SumQty, sum(InvAmt) as SumAmt "
                    vSQL = vSQL & " From INVOICE "
                    vSQL = vSQL & " Where (OPDate = " & goFC.QuotDate(gOPDate)
                    vSQL = vSQL & "        OR OPDate is NULL )"
                    If Me.chkPOSview.Checked = True Then
                        vSQL = vSQL & "  AND POSID = " & QuotStr(gPOSID)
                    End If
                    vSQL = vSQL & "   AND DelMark <> 'X' "
                    vSQL = vSQL & "   AND CardType <> '' "
                    vSQL = vSQL & "   GROUP By CardType  "
                    DayEndRS = goFC.Execute(vSQL)

                    .FontBold = False
                    .FontSize = 12

                    CardTypeTitle = "^1100#>800#>1200;"
                    CardLikelyStr = _T("卡別#筆數#金額;", "")
                    If Not DayEndRS.EOF Then
                        .AddTable(CardTypeTitle, "", CardLikelyStr)
                    End If
                    Do While Not DayEndRS.EOF
                        InvCardType = DayEndRS("CardType") & ""
                        StoredCardQty = ValFS(DayEndRS("SumQTy") & "")
                        StoredCardNetAmt = ValFS(DayEndRS("SumAmt") & "")

                        ' For this card type, adds up (invamt - payamt1) over invoices whose check
                        ' is split-paid (PayType 'X'), has a non-zero PayAmt1, and has an invoice
                        ' amount equal to its check amount. This sum is StoredCardSellAmt.
                        vSQL = "select i.InvNo, i.InvAmt, i.CheckNo"
                        vSQL = vSQL & " , o.PayType, (i.invamt - o.payamt1) as AdjustAmt "
                        vSQL = vSQL & " from invoice i Left Join OCHECK o"
                        vSQL = vSQL & "   on i.CheckNo = o.CheckNo"
                        vSQL = vSQL & " Where (i.OPDate = " & goFC.QuotDate(gOPDate)
                        vSQL = vSQL & "        OR i.OPDate is NULL )"
                        vSQL = vSQL & "   and i.DelMark <> 'X'"
                        vSQL = vSQL & "   and i.CardType = " & QuotStr(InvCardType)
                        vSQL = vSQL & "   and o.paytype = 'X' "
                        vSQL = vSQL & "   and o.PayAmt1 <> 0 "
                        vSQL = vSQL & "   and i.invamt = o.checkamt "
                        If Me.chkPOSview.Checked = True Then
                            vSQL = vSQL & "  AND o.POSID = " & QuotStr(gPOSID)
                        End If
                        CardRS = goFC.Execute(vSQL)

                        StoredCardSellAmt = 0
                        Do Until CardRS.EOF
                            StoredCardSellAmt = StoredCardSellAmt + ValFS(CardRS("AdjustAmt") & "")
                            CardRS.MoveNext()
                        Loop

                        ' Sums the 'IA' order lines tied to non-zero invoices of this card type;
                        ' the sum is negated below to give StoredCardFaceValue.
                        vSQL = "select sum(amt) as TAmt from orderi "
                        vSQL = vSQL & " left join invoice on orderi.refcheckno = invoice.checkno"
                        vSQL = vSQL & " Where (orderi.OPDate = " & goFC.QuotDate(gOPDate)
                        vSQL = vSQL & "        OR orderi.OPDate is NULL )"
                        vSQL = vSQL & " and orderi.itemtype = 'IA'"
                        vSQL = vSQL & " and invoice.invamt <> 0 "
                        vSQL = vSQL & " and invoice.cardtype = " & QuotStr(InvCardType)
                        If Me.chkPOSview.Checked = True Then
                            vSQL = vSQL & "  AND invoice.POSID = " & QuotStr(gPOSID)
                        End If
                        CardRS = goFC.Execute(vSQL)

                        If DayEndRS.EOF Then
                            StoredCardFaceValue = 0
                        Else
                            StoredCardFaceValue = ValFS(CardRS("TAmt") & "") * -1
                        End If
                        ' Printed amount is net minus sell minus face value. For example, net
                        ' 5000, sell 800 and an IA sum of -300 give 5000 - 800 - 300 = 3900,
                        ' printed as "3,900".
                        CardTableData = InvCardType & "#"
                        CardTableData = CardTableData & StoredCardQty & "#"
                        CardTableData = CardTableData & FormatFS(StoredCardNetAmt - StoredCardSellAmt - StoredCardFaceValue, "#,##0") & ";"
                        .AddTable(CardTypeTitle, CardLikelyStr, CardTableData, "", "", True)
                        DayEndRS.MoveNext()
                    Loop
                Else
                    ' ServID branch: counts and totals the non-voided checks for each non-empty
                    ' ServID. The ServID value is then matched against invoice CardType in the two
                    ' follow-up queries, under the same 卡別 header.
                    vSQL = "select servid, count(Checkno) as qty, SUM(checkamt) as Total "
                    vSQL = vSQL & " from ocheck "
                    vSQL = vSQL & " Where (OPDate = " & goFC.QuotDate(gOPDate)
                    vSQL = vSQL & "        OR OPDate is NULL )"
                    If Me.chkPOSview.Checked = True Then
                        vSQL = vSQL & "  AND POSID = " & QuotStr(gPOSID)
                    End If
                    vSQL = vSQL & "   AND DelMark <> 'X' "
                    vSQL = vSQL & "   AND ServID <> '' "
                    vSQL = vSQL & "   GROUP By ServID  "
                    DayEndRS = goFC.Execute(vSQL)

                    .FontBold = False
                    .FontSize = 12

                    ServIDTitle = "^1100#>800#>1200;"
                    CardLikelyStr = _T("卡別#筆數#金額;", "")
                    If Not DayEndRS.EOF Then
                        .AddTable(ServIDTitle, "", CardLikelyStr)
                    End If
                    Do While Not DayEndRS.EOF
                        ServID = DayEndRS("ServID") & ""
                        StoredCardQty = ValFS(DayEndRS("qty") & "")
                        StoredCardNetAmt = ValFS(DayEndRS("Total") & "")

                        ' Same adjustment query as in the card-type branch, using ServID as the
                        ' card type.
                        vSQL = "select i.InvNo, i.InvAmt, i.CheckNo"
                        vSQL = vSQL & " , o.PayType, (i.invamt - o.payamt1) as AdjustAmt "
                        vSQL = vSQL & " from invoice i Left Join OCHECK o"
                        vSQL = vSQL & "   on i.CheckNo = o.CheckNo"
                        vSQL = vSQL & " Where (i.OPDate = " & goFC.QuotDate(gOPDate)
                        vSQL = vSQL & "        OR i.OPDate is NULL )"
                        vSQL = vSQL & "   and i.DelMark <> 'X'"
                        vSQL = vSQL & "   and i.CardType = " & QuotStr(ServID)
                        vSQL = vSQL & "   and o.paytype = 'X' "
                        vSQL = vSQL & "   and o.PayAmt1 <> 0 "
                        vSQL = vSQL & "   and i.invamt = o.checkamt "
                        If Me.chkPOSview.Checked = True Then
                            vSQL = vSQL & "  AND o.POSID = " & QuotStr(gPOSID)
                        End If
                        CardRS = goFC.Execute(vSQL)

                        StoredCardSellAmt = 0
                        Do Until CardRS.EOF
                            StoredCardSellAmt = StoredCardSellAmt + ValFS(CardRS("AdjustAmt") & "")
                            CardRS.MoveNext()
                        Loop

                        ' Same 'IA' face-value sum as in the card-type branch, keyed by ServID.
                        vSQL = "select sum(amt) as TAmt from orderi "
                        vSQL = vSQL & " left join invoice on orderi.refcheckno = invoice.checkno"
                        vSQL = vSQL & " Where (orderi.OPDate = " & goFC.QuotDate(gOPDate)
                        vSQL = vSQL & "        OR orderi.OPDate is NULL )"
                        vSQL = vSQL & " and orderi.itemtype = 'IA'"
                        vSQL = vSQL & " and invoice.invamt <> 0 "
                        vSQL = vSQL & " and invoice.cardtype = " & QuotStr(ServID)
                        If Me.chkPOSview.Checked = True Then
                            vSQL = vSQL & "  AND invoice.POSID = " & QuotStr(gPOSID)
                        End If
                        CardRS = goFC.Execute(vSQL)

                        If DayEndRS.EOF Then
                            StoredCardFaceValue = 0
                        Else
                            StoredCardFaceValue = ValFS(CardRS("TAmt") & "") * -1
                        End If
                        ' Computed and formatted the same way as the card-type row: net minus sell
                        ' minus face value.
                        CardTableData = ServID & "#"
                        CardTableData = CardTableData & StoredCardQty & "#"
                        CardTableData = CardTableData & FormatFS(StoredCardNetAmt - StoredCardSellAmt - StoredCardFaceValue, "#,##0") & ";"
                        .AddTable(ServIDTitle, CardLikelyStr, CardTableData, "", "", True)
                        DayEndRS.MoveNext()
                    Loop
                End If

            End If


            ' The document must be closed before the preview is shown; any AddTable after this
            ' point would not be part of it.
            .EndDoc()
        End With

        ' Blocks until the user closes the preview, so cleanup runs only after that.
        frm.ShowDialog()
ExitProc:
        ' Suppresses errors during cleanup so a failed Dispose cannot re-enter ErrHandle. The
        ' Nothing check covers an error raised before frm was created.
        On Error Resume Next
        If Not frm Is Nothing Then frm.Dispose()
        Exit Sub
ErrHandle:
        ErrorProc("PrintCurDayRpt")
        ' Clears the error and jumps to cleanup, so the print form is released whether the failure
        ' came from a query, the printing, or the preview.
        Resume ExitProc
    End Sub

End Class
