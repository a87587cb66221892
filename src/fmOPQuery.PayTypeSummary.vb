' Prints a payment-type summary for one operating date into a print form, and handles the invoice
' grid clicks and the POS-filter checkbox of the same query form. PrintPayTypeSum reads the day's
' checks from OCHECK and totals cash and each numbered payment type in memory. It then queries
' expense items and the remaining payment types separately, writing each printed line both to the
' printer table and through AddFGLine. The POS checkbox limits each of the summary's OCHECK-based
' queries to gPOSID, and its state is saved on every change. The invoice grid handlers read the
' invoice number from column 2 and the check number from column 4.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the summary in two phases: a row-by-row loop over the day's checks accumulates counts
    ''' and amounts, then the With block prints them. An empty result exits only when pvOPDate
    ''' differs from gOPDate, so a past date with no checks prints nothing while the current date
    ''' still prints a zero summary.
    ''' </summary>
    Private Sub PrintPayTypeSum(ByRef poPrintForm As frmPrint, ByVal pvOPDate As String)
        On Error GoTo ErrHand
        Dim rsTmp, rsTmp1, rs As FitsRS
        Dim vSpc As String
        Dim vHd, vLn, vLn1 As String
        Dim vBillTime As Object
        Dim vAmt, vCheckAmt, vPayAmt, vPayAmt1, vPayAmt2, vPayAmt3, vPayAmt4 As Decimal
        Dim vCheckNo As Object
        Dim vMain As Object
        Dim vExpense As Object
        Dim vTotalC As Decimal = 0, vTotalAmt As Decimal
        Dim vSumService, vSumService1 As Decimal
        Dim vSumDiscount, vSumDiscount1 As Decimal
        Dim vSumTax1, vSumTax2, vSumTax3, vSumTax4 As Decimal
        Dim vTotalAmt1, vTotalAmt2, vTotalAmt3, vTotalAmt4 As Decimal
        Dim vTotalC1, vTotalC2, vTotalC3, vTotalC4 As Decimal
        Dim vTotalSum, vTotalSum1, vTotalSum2, vTotalSum3, vTotalSum4 As Decimal
        Dim vPayType As Object
        Dim vCheckDate As String
        Dim vTotalOther As Decimal = 0
        Dim vDelMark As Object
        Dim vPayTypeDscp As Object
        Dim vPayTypeAmt As Decimal
        Dim vTotalPayAmt As Decimal
        Dim vRemark As String
        Dim vInvAmt, vTaxAmt As Decimal
        Dim vtLine As Object
        Dim vAmtFmt As String
        Dim vpCode, vpDscp, vpLen, vpDecimal, vMsg As Object

        Dim vOPDate As String = pvOPDate

        ' Checks with no OPDate are included alongside the requested date, and only checks with a
        ' non-empty BillTime are taken. PayTypeAmt is the non-cash part of each check, CheckAmt
        ' minus CashAmt.
        vSQL = " SELECT  CheckNo, BillTime, CheckDate "
        vSQL &= ", OrderAmt, CustTotal, CheckAmt, CashAmt "
        vSQL &= ",  PayAmt1, PayAmt2, PayAmt3, PayAmt4 "
        vSQL &= ", Service,Discount,Tax,PayType "
        vSQL &= ", (CheckAmt-CashAmt) as PayTypeAmt, Remark, DelMark "
        vSQL &= "  From OCHECK "
        vSQL &= " Where ( OPDate = " & goFC.QuotDate(vOPDate)
        vSQL &= "    or OPDate is NULL ) "
        vSQL &= "   AND BillTime <> ''"
        ' The same POS filter is repeated in the expense and other-pay-type queries below, so all
        ' printed figures cover the same POS.
        If chkPOSview.Checked = True Then
            vSQL &= "  AND POSID = " & QuotStr(gPOSID, False)
        End If
        vSQL &= "  ORDER BY CheckNo "
        rs = goFC.Execute(vSQL, 0)
        If rs.EOF Then
            If vOPDate <> gOPDate Then Exit Sub
        End If
        ' Counters: vc2 counts cash checks, vc3 to vc6 pay types 1 to 4, vc7 split payments of
        ' type X, and vc1 any other type. They are declared As Object, so the additions are
        ' late-bound under Option Strict Off.
        Dim vc1 As Object = 0
        Dim vc2 As Object = 0
        Dim vc3 As Object = 0
        Dim vc4 As Object = 0
        Dim vc5 As Object = 0
        Dim vc6 As Object = 0
        Dim vc7 As Object = 0
        vTotalSum1 = 0
        vTotalSum2 = 0
        vTotalSum3 = 0
        vTotalSum4 = 0
        vTaxAmt = 0
        Do While Not rs.EOF
            vBillTime = rs("BillTime") & ""
            vCheckNo = rs("CheckNo") & ""
            vAmt = ValFS(rs("CustTotal") & "")
            vCheckDate = rs("CheckDate") & ""
            vTotalAmt = ValFS(rs("OrderAmt") & "")
            vSumService = ValFS(rs("Service") & "")
            vSumDiscount = ValFS(rs("Discount") & "")
            vSumTax4 = ValFS(rs("Tax") & "")
            vCheckAmt = ValFS(rs("CheckAmt") & "")
            vPayAmt = ValFS(rs("CashAmt") & "")
            vPayAmt1 = ValFS(rs("PayAmt1") & "")
            vPayAmt2 = ValFS(rs("PayAmt2") & "")
            vPayAmt3 = ValFS(rs("PayAmt3") & "")
            vPayAmt4 = ValFS(rs("PayAmt4") & "")
            vPayType = rs("PayType") & ""
            vDelMark = rs("DelMark") & ""
            vMain = ""
            ' An empty or "-" pay type skips the description lookup; otherwise vMain takes the
            ' Dscp of the matching xxCODE PayType row and stays empty when none matches.
            If vPayType = "" Or vPayType = "-" Then
            Else
                vSQL = "SELECT * FROM xxCODE "
                vSQL &= " WHERE CodeType = 'PayType' "
                vSQL &= "   AND Code = " & QuotStr(vPayType, False)
                rsTmp1 = goFC.Execute(vSQL, 0)
                If Not rsTmp1.EOF Then
                    vMain = rsTmp1("Dscp") & ""
                End If
            End If

            vTotalPayAmt = ValFS(rs("PayTypeAmt") & "")
            vRemark = rs("Remark") & ""
            '發票作廢不列入
            vSQL = "SELECT * FROM INVOICE "
            vSQL &= " WHERE CheckNo = " & QuotStr(vCheckNo, False)
            rsTmp = goFC.Execute(vSQL, 0)
            ' Every invoice of the check adds to vTaxAmt only when its DelMark is empty, but every
            ' invoice number, voided or not, is appended to vRemark, on a new line once the remark
            ' has text. vTaxAmt is reset only before the outer loop, so it accumulates across all
            ' checks.
            Do While Not rsTmp.EOF 'Invoice
                If (rsTmp("DelMark") & "") = "" Then
                    vTaxAmt = vTaxAmt + ValFS(rsTmp("InvAmt") & "")
                End If

                If vRemark <> "" Then
                    vRemark = vRemark & vbCrLf & "/" & rsTmp("InvNo")
                Else
                    vRemark = vRemark & "/" & rsTmp("InvNo")
                End If
                rsTmp.MoveNext()
            Loop ' Invoice

            ' Checks marked X are skipped entirely and reach no total. vTotalSum takes CashAmt of
            ' every remaining check whatever its pay type, while vTotalC takes CheckAmt.
            If vDelMark = "X" Then
            Else
                vtLine = vtLine + 1
                vTotalAmt1 = vTotalAmt1 + vTotalAmt
                vTotalC1 = vTotalC1 + vAmt
                vTotalC = vTotalC + vCheckAmt
                vTotalSum = vTotalSum + vPayAmt
                vSumService1 = vSumService1 + vSumService
                vSumDiscount1 = vSumDiscount1 + vSumDiscount
                vSumTax1 = vSumTax1 + vSumTax4
                ' For a single pay type 1 to 4 the non-cash part goes to that type's bucket: a
                ' check of 500 with 200 cash and PayType 2 adds 300 to vTotalSum2, 1 to vc4 and
                ' 200 to vTotalSum. Type X spreads PayAmt1 to PayAmt4 over the four buckets
                ' without raising their counts.
                Select Case vPayType
                    Case ""
                        ' A blank pay type counts as a cash check only when some cash was actually
                        ' taken.
                        If vPayAmt > 0 Then vc2 += 1
                    Case "1"
                        vTotalSum1 = vTotalSum1 + (vCheckAmt - vPayAmt)
                        vc3 = vc3 + 1
                    Case "2"
                        vTotalSum2 = vTotalSum2 + (vCheckAmt - vPayAmt)
                        vc4 = vc4 + 1
                    Case "3"
                        vTotalSum3 = vTotalSum3 + (vCheckAmt - vPayAmt)
                        vc5 = vc5 + 1
                    Case "4"
                        vTotalSum4 = vTotalSum4 + (vCheckAmt - vPayAmt)
                        vc6 = vc6 + 1
                    Case "X"
                        vTotalSum1 = vTotalSum1 + vPayAmt1
                        vTotalSum2 = vTotalSum2 + vPayAmt2
                        vTotalSum3 = vTotalSum3 + vPayAmt3
                        vTotalSum4 = vTotalSum4 + vPayAmt4
                        vc7 += 1
                    Case Else
                        vTotalOther = vTotalOther + (vCheckAmt - vPayAmt)
                        vc1 += 1
                End Select
                If vPayType <> "" And vPayAmt > 0 Then
                    If vPayAmt > 0 Then vMain = vMain & "+現金" & vPayAmt
                End If

            End If
            rs.MoveNext()
        Loop

        With poPrintForm.vsp
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom

            '其它行
            Dim vCountExpense As Object
            ' Expense lines are order items whose name starts with the localized 支出 prefix,
            ' counted and summed for checks of the same date and POS filter.
            vExpense = 0
            vSQL = "SELECT Count(i.ItemName) as CountExpense, Sum(i.Amt) as SumExpense "
            vSQL &= "  FROM ORDERI i LEFT JOIN OCHECK c ON i.Refcheckno = c.checkno "
            vSQL &= " Where ( c.OPDate = " & goFC.QuotDate(vOPDate)
            vSQL &= "    or c.OPDate is NULL ) "
            vSQL &= "  AND i.ItemName like " & QuotStr(_T("支出%", ""), False)
            vSQL &= "  AND c.BillTime <> '' "
            If chkPOSview.Checked = True Then
                vSQL &= "  AND c.POSID = " & QuotStr(gPOSID, False)
            End If
            rs = goFC.Execute(vSQL, 0)
            If Not rs.EOF Then
                vCountExpense = ValFS(rs("CountExpense") & "")
                vExpense = ValFS(rs("SumExpense") & "")
            End If
            ' Cash income is printed net of expenses: with 10000 cash taken and 1500 of expense
            ' items, the lines read 8500 and 1500. Both lines are left out when the expense sum is
            ' zero.
            If vExpense <> 0 Then
                .FontBold = False
                ' Cells in vMsg are separated by "#" to line up with the columns of this format
                ' string.
                vLn1 = "<1250#>1400;"
                vMsg = _T("現金收入#", "") & FormatFS(vTotalSum - vExpense, gAmtFmt)
                .AddTable(vLn1, "", vMsg & ";")
                poPrintForm.AddFGLine(vMsg)
                '列印現金支出
                vMsg = _T("現金支出#", "") & FormatFS(vExpense, gAmtFmt)
                .AddTable(vLn1, "", vMsg & ";")
                poPrintForm.AddFGLine(vMsg)
            End If
            .FontSize = 11
            .FontBold = True
            .CurrentY = .CurrentY + 100
            poPrintForm.AddFGLine("")

            ' getMainPayType fills the labels for pay types 1 to 4 in the order vpCode, vpDscp,
            ' vpLen, vpDecimal, matching the buckets vTotalSum1 to vTotalSum4 and counters vc3 to
            ' vc6.
            getMainPayType(vpCode, vpDscp, vpLen, vpDecimal)
            '列印總數行
            vLn = "<1250#>750#>1400;"
            vMsg = _T("收銀現金#", "") & vc2 & _T("筆#", "") & FormatFS(vTotalSum, gAmtFmt)
            .AddTable(vLn, "", vMsg & ";")
            poPrintForm.AddFGLine(vMsg)

            '第一付款
            If vc3 = 0 And vTotalSum1 = 0 And vpCode = "" Then
            Else
                ' A pay-type line is left out only when its count and total are both zero and its
                ' label is empty, so a configured label prints even on a day with no such
                ' payments.
                vMsg = FixLenRight(vpCode, 8) & "#" & vc3 & _T("筆#", "") & FormatFS(vTotalSum1, gAmtFmt)
                .AddTable(vLn, "", vMsg & ";")
                poPrintForm.AddFGLine(vMsg)
            End If
            '第二付款
            If vc4 = 0 And vTotalSum2 = 0 And vpDscp = "" Then
            Else
                vMsg = FixLenRight(vpDscp, 8) & "#" & vc4 & _T("筆#", "") & FormatFS(vTotalSum2, gAmtFmt)
                .AddTable(vLn, "", vMsg & ";")
                poPrintForm.AddFGLine(vMsg)
            End If
            '第三付款
            If vc5 = 0 And vTotalSum3 = 0 And vpLen = "" Then
            Else
                vMsg = FixLenRight(vpLen, 8) & "#" & vc5 & _T("筆#", "") & FormatFS(vTotalSum3, gAmtFmt)
                .AddTable(vLn, "", vMsg & ";")
                poPrintForm.AddFGLine(vMsg)
            End If
            '第四付款
            If vc6 = 0 And vTotalSum4 = 0 And vpDecimal = "" Then
            Else
                vMsg = FixLenRight(vpDecimal, 8) & "#" & vc6 & _T("筆#", "") & FormatFS(vTotalSum4, gAmtFmt)
                .AddTable(vLn, "", vMsg & ";")
                poPrintForm.AddFGLine(vMsg)
            End If
            ' Split-payment checks print only a count, since their amounts are already spread over
            ' the four pay-type lines.
            If vc7 > 0 Then
                vMsg = "(複式)#" & vc7 & _T("筆#", "")
                .AddTable(vLn, "", vMsg & ";")
                poPrintForm.AddFGLine(vMsg)
            End If
            If vc1 > 0 Then
                vMsg = _T("其他#", "") & vc1 & _T("筆#", "") & FormatFS(vTotalOther, gAmtFmt)
                .AddTable(vLn, "", vMsg & ";")
                poPrintForm.AddFGLine(vMsg)
            End If
            ' The grand total is the summed CheckAmt of non-deleted checks, not a sum of the
            ' printed lines.
            vMsg = _T("結帳總額##", "") & FormatFS(vTotalC, gAmtFmt)
            .AddTable(vLn, "", vMsg & ";")
            poPrintForm.AddFGLine(vMsg)

            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom

            ' Lists each pay type other than blank, 1 to 4 and X, grouped with its check count and
            ' non-cash sum. Deleted checks are dropped here in SQL rather than in a loop.
            vSQL = "SELECT PayType, Count(*) as CountPayType "
            vSQL &= "    , Sum(CheckAmt - CashAmt) as PayAmt "
            vSQL &= " From OCHECK"
            vSQL &= " Where ( OPDate = " & goFC.QuotDate(vOPDate)
            vSQL &= "    or OPDate is NULL ) "
            If chkPOSview.Checked = True Then
                vSQL &= "  AND POSID = " & QuotStr(gPOSID, False)
            End If
            vSQL &= "   and PayType <> ''"
            vSQL &= "   and PayType <> '1'"
            vSQL &= "   and PayType <> '2'"
            vSQL &= "   and PayType <> '3'"
            vSQL &= "   and PayType <> '4'"
            vSQL &= "   and PayType <> 'X'"
            vSQL &= "   and DelMark <> 'X'"
            vSQL &= "   and BillTime <> ''"
            vSQL &= " group by paytype "
            vSQL &= " order by PayType"

            rs = goFC.Execute(vSQL, 0)
            .CurrentY = .CurrentY + 100
            .FontSize = 10
            .FontBold = False

            vLn = "<1250#>550#>900;"
            vHd = _T("其它付款#筆數#金額;", "")
            vMsg = vHd
            ' The header vHd goes with the first row's AddTable call only; later rows use the call
            ' with the extra arguments.
            Dim vTitle As Object = True
            Do While Not rs.EOF
                vPayType = rs("PayType") & ""
                vPayTypeDscp = ""
                GetCodeDscp("PayType", vPayType, vPayTypeDscp, "", Nothing)
                vMsg = ""
                vMsg = vMsg & vPayType & "-" & vPayTypeDscp & "#"
                vMsg = vMsg & rs("CountPayType") & "#"
                ' The amount is printed exactly as the query returns it, without FormatFS.
                vMsg = vMsg & rs("PayAmt") & ";"
                If vTitle = True Then
                    .AddTable(vLn, vHd, vMsg)
                    poPrintForm.AddFGLine(vMsg)
                    vTitle = False
                Else
                    .AddTable(vLn, vHd, vMsg, "", "", True)
                    poPrintForm.AddFGLine(vMsg)
                End If
                rs.MoveNext()
            Loop
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom
        End With
' On an error ErrorProc reports the routine name, then control jumps here and the method ends.
ExitSub:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc("PrintPayTypeSum")
        GoTo ExitSub
        Resume Next
    End Sub

    ''' <summary>
    ''' A click on the header row 0 or on a grid without data rows changes nothing; otherwise the
    ''' check number in column 4 is kept in mvCheckNo and shown in lblMsg.
    ''' </summary>
    Private Sub fgInv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgInv.Click

        On Error GoTo ErrorHandler
        With fgInv
            If .Rows > 1 Then
                If .Row < 1 Then Exit Sub
                mvCheckNo = .Item(.Row, 4)
                vMsg = _T("結帳單號:", "") & mvCheckNo
                lblMsg.Text = vMsg
            End If
        End With
ExitSub:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("fmOPQuery_fgINV_Click")
        GoTo ExitSub
        Resume Next
    End Sub

    Private Sub fgInv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgInv.DoubleClick
        On Error GoTo ErrHand
        ' Invoice detail lines are shown only when gvInvE is set.
        If gvInvE = "" Then Exit Sub

        With fgInv

            Dim vTmp As String = ""
            Dim vRow As Integer
            Dim vCaption As String
            Dim vInvNo As String
            vRow = .Row
            If vRow >= 1 Then
                ' The invoice number comes from column 2; its InvE lines are listed in RNo order
                ' in a pick list titled with the three column captions.
                vInvNo = .Item(vRow, 2)
                vSQL = "Select ListNo, LineType, LineText "
                vSQL &= " FROM InvE Where InvNo = " & QuotStr(vInvNo, False)
                vSQL &= " Order By RNo"
                vCaption = _T("項次|類別|說明", "")
                frmSelect.PickList(vSQL, vCaption, "", True)
            End If
        End With
ExitSub:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc("fgInv_DoubleClick")
        GoTo ExitSub
        Resume Next
    End Sub

    Private Sub chkPOSview_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPOSview.CheckedChanged
        ' The checkbox state is stored with SaveSetting under application AP7, section OPQuery, as
        ' "Y" when checked or an empty string when not.
        If chkPOSview.Checked = True Then
            SaveSetting("AP7", "OPQuery", "chkPOSview", "Y")
        Else
            SaveSetting("AP7", "OPQuery", "chkPOSview", "")
        End If
    End Sub
End Class
