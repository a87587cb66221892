' Handles the four tender buttons of the payment screen and adds an order deposit as a sale line.
' Each tender handler adds the other three tenders to the cash balance in lblCashAmt.Tag and
' offers the rest of the amount due (lblCheckAmt.Tag) on a numeric keypad. It stores the accepted
' amount in its lblPayAmtN Tag and Text and adjusts the invoice-print check box. Once a cash
' tender holds a positive amount in mvCashTypeAmt, it rewrites lblCashAmt as amount due minus all
' four tenders. AddOrderPayedAmt_IXLATO searches PO_H for open orders, takes a deposit that may
' not push the paid total past the order amount, and appends it to fgTmp before CalcTotal runs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports ADODB
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

   Private Sub cmdPayAmt1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPayAmt1.Click
      On Error GoTo ErrHand
      Dim newDoubleAmt As Decimal

      Dim tmpPayType As String
      Dim orgCheckAmt As Decimal, updAmtKey As String
      Dim showBalance As Decimal, payedAmt As Decimal
      Dim Amt1 As Decimal, Amt2 As Decimal, Amt3 As Decimal, Amt4 As Decimal
      Dim showAmt As String
      Dim showStr As String
      Dim tmpItemCode As String
      Dim tmpItemName As String

      showAmt = ""

      updAmtKey = ""

      ' The Tags hold the numeric amounts and the label texts are only for display, so every
      ' calculation here reads the Tags.
      orgCheckAmt = CDec(lblCheckAmt.Tag)
      showBalance = CDec(lblCashAmt.Tag)

      '現金只能輸入一種金額
      Amt1 = CDec(lblPayAmt1.Tag)
      Amt2 = CDec(lblPayAmt2.Tag)
      Amt3 = CDec(lblPayAmt3.Tag)
      Amt4 = CDec(lblPayAmt4.Tag)

      ' The tender being edited is zeroed so its old value stays out of the sums below; the new
      ' entry replaces it rather than adding to it.
      Amt1 = 0

      ' IsCashPayType decides from the slot number whether this slot counts as cash; only a cash
      ' slot sets mvCashTypeAmt further down.
      If IsCashPayType("1") Then
         tmpPayType = "CASH"
      Else
         tmpPayType = ""
      End If

      ' When the whole amount due still sits in the cash balance and this slot is not cash, the
      ' keypad is skipped. The full balance moves to this tender and the cash balance is cleared
      ' to 0.
      If showBalance = orgCheckAmt And _
         tmpPayType <> "CASH" Then   '找零

         lblCashAmt.Text = ""
         lblCashAmt.Tag = 0
         updAmtKey = CStr(showBalance)
      Else

         ' The keypad default is what is still unpaid. With lblCashAmt.Tag at 0, an amount due of
         ' 1000 and 300 in the other tenders, payedAmt is 300 and the keypad offers "700". If the
         ' others already exceed 1000, the default is empty.
         payedAmt = showBalance + Amt1 + Amt2 + Amt3 + Amt4
         If payedAmt > 0 Then
            If orgCheckAmt < payedAmt Then
               showStr = ""
            Else
               showStr = CStr(orgCheckAmt - payedAmt)
            End If

         ElseIf payedAmt = 0 Then
            showStr = CStr(orgCheckAmt)
         End If

         '00-12-01 當按完數字鍵盤按取消鍵時,則不再執行AP03_PAID.showpay 這一段
         If Not frmNumKey.ShowInput(updAmtKey, "", showStr) Then Exit Sub

         ' On cancel or an empty entry the handler leaves before writing any label, so the tender
         ' keeps its old Tag even though its local copy was zeroed.
         If updAmtKey = "" Then Exit Sub   '沒按OK 鍵則離開
      End If

      ' Val reads the leading number of the keypad text, so a non-numeric entry sets this tender
      ' to 0 instead of raising an error.
      lblPayAmt1.Tag = CDbl(Val(updAmtKey))
      lblPayAmt1.Text = Format(lblPayAmt1.Tag, gAmtFmt)
      ' With invoice printing on, a slot listed in mvNoInvPayType clears the print box only when
      ' this one tender equals the whole amount due. Any unlisted slot forces the box on, and a
      ' partial amount on a listed slot leaves it as it was.
      If mvPrintInvoice = "Y" Then
         If InStr(1, mvNoInvPayType, "1") > 0 Then
            If lblCheckAmt.Tag = CDbl(Val(updAmtKey)) Then
               chkPrintInv.Checked = False
            End If
         Else
            If Not chkPrintInv.Checked Then
               chkPrintInv.Checked = True
            End If
         End If
      End If

      ' mvCashTypeAmt is form-level and persists across clicks. After a cash entry, later edits on
      ' non-cash slots also refresh the balance, and entering 0 on the cash slot stops that.
      If tmpPayType = "CASH" Then
         Amt1 = CDec(lblPayAmt1.Tag)
         mvCashTypeAmt = Amt1
      End If
      Amt1 = CDec(lblPayAmt1.Tag)

      ' The balance can go negative. With 1000 due and 1200 entered as cash, it becomes -200, the
      ' amount paid over the total. The text uses CStr, not gAmtFmt.
      If mvCashTypeAmt > 0 Then
         showBalance = orgCheckAmt - (Amt1 + Amt2 + Amt3 + Amt4)

         lblCashAmt.Tag = showBalance
         lblCashAmt.Text = CStr(showBalance)
      End If

      WriteLog(gPOSID & "_cmdPayAmt1 Click")
NextStep:
      On Error Resume Next
      Exit Sub

' A runtime error is reported through ErrorProc with the handler name, then Resume NextStep
' leaves; the WriteLog line is skipped in that case.
ErrHand:
      ErrorProc(gPOSID & "_cmdPayAmt1_Click")
      Resume NextStep
   End Sub

   Private Sub cmdPayAmt2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPayAmt2.Click
      On Error GoTo ErrHand
      Dim newDoubleAmt As Decimal

      Dim tmpPayType As String
      Dim orgCheckAmt As Decimal, updAmtKey As String
      Dim showBalance As Decimal, payedAmt As Decimal
      Dim Amt1 As Decimal, Amt2 As Decimal, Amt3 As Decimal, Amt4 As Decimal
      Dim showAmt As String
      Dim showStr As String
      Dim tmpItemCode As String
      Dim tmpItemName As String

      showAmt = ""

      updAmtKey = ""

      orgCheckAmt = CDec(lblCheckAmt.Tag)
      showBalance = CDec(lblCashAmt.Tag)

      '現金只能輸入一種金額
      Amt1 = CDec(lblPayAmt1.Tag)
      Amt2 = CDec(lblPayAmt2.Tag)
      Amt3 = CDec(lblPayAmt3.Tag)
      Amt4 = CDec(lblPayAmt4.Tag)

      Amt2 = 0


      ' Slot "2" is the key used both with IsCashPayType and in the mvNoInvPayType lookup for this
      ' button.
      If IsCashPayType("2") Then
         tmpPayType = "CASH"
      Else
         tmpPayType = ""
      End If

      If showBalance = orgCheckAmt And _
         tmpPayType <> "CASH" Then   '找零

         lblCashAmt.Text = ""
         lblCashAmt.Tag = 0
         updAmtKey = CStr(showBalance)
      Else

         payedAmt = showBalance + Amt1 + Amt2 + Amt3 + Amt4
         If payedAmt > 0 Then
            If orgCheckAmt < payedAmt Then
               showStr = ""
            Else
               showStr = CStr(orgCheckAmt - payedAmt)
            End If
         ElseIf payedAmt = 0 Then
            showStr = CStr(orgCheckAmt)
         End If

         '00-12-01 當按完數字鍵盤按取消鍵時,則不再執行AP03_PAID.showpay 這一段
         If Not frmNumKey.ShowInput(updAmtKey, "", showStr) Then Exit Sub

         If updAmtKey = "" Then Exit Sub   '沒按OK 鍵則離開
      End If

      lblPayAmt2.Tag = CDbl(Val(updAmtKey))
      lblPayAmt2.Text = Format(lblPayAmt2.Tag, gAmtFmt)
      If mvPrintInvoice = "Y" Then
         If InStr(1, mvNoInvPayType, "2") > 0 Then
            If lblCheckAmt.Tag = CDbl(Val(updAmtKey)) Then
               chkPrintInv.Checked = False
            End If
         Else
            If Not chkPrintInv.Checked Then
               chkPrintInv.Checked = True
            End If
         End If
      End If


      If tmpPayType = "CASH" Then
         Amt2 = CDec(lblPayAmt2.Tag)
         mvCashTypeAmt = Amt2
      End If
      Amt2 = CDec(lblPayAmt2.Tag)

      If mvCashTypeAmt > 0 Then
         showBalance = orgCheckAmt - (Amt1 + Amt2 + Amt3 + Amt4)

         lblCashAmt.Tag = showBalance
         lblCashAmt.Text = CStr(showBalance)
      End If

      WriteLog(gPOSID & "_cmdPayAmt2 Click")
NextStep:
      On Error Resume Next
      Exit Sub

ErrHand:
      ErrorProc(gPOSID & "_cmdPayAmt2_Click")
      Resume NextStep
   End Sub

   Private Sub cmdPayAmt3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPayAmt3.Click
      On Error GoTo ErrHand
      Dim newDoubleAmt As Decimal

      Dim tmpPayType As String
      Dim orgCheckAmt As Decimal, updAmtKey As String
      Dim showBalance As Decimal, payedAmt As Decimal
      Dim Amt1 As Decimal, Amt2 As Decimal, Amt3 As Decimal, Amt4 As Decimal
      Dim showAmt As String
      Dim showStr As String
      Dim tmpItemCode As String
      Dim tmpItemName As String

      showAmt = ""

      updAmtKey = ""

      orgCheckAmt = CDec(lblCheckAmt.Tag)
      showBalance = CDec(lblCashAmt.Tag)

      '現金只能輸入一種金額
      Amt1 = CDec(lblPayAmt1.Tag)
      Amt2 = CDec(lblPayAmt2.Tag)
      Amt3 = CDec(lblPayAmt3.Tag)
      Amt4 = CDec(lblPayAmt4.Tag)

      Amt3 = 0

      ' Slot "3" plays the same role for this button, which alone also calls adjustTax_TK below.
      If IsCashPayType("3") Then
         tmpPayType = "CASH"
      Else
         tmpPayType = ""
      End If

      If showBalance = orgCheckAmt And _
         tmpPayType <> "CASH" Then   '找零

         lblCashAmt.Text = ""
         lblCashAmt.Tag = 0
         updAmtKey = CStr(showBalance)
      Else

         payedAmt = showBalance + Amt1 + Amt2 + Amt3 + Amt4
         If payedAmt > 0 Then
            If orgCheckAmt < payedAmt Then
               showStr = ""
            Else
               showStr = CStr(orgCheckAmt - payedAmt)
            End If

         ElseIf payedAmt = 0 Then
            showStr = CStr(orgCheckAmt)
         End If

         '00-12-01 當按完數字鍵盤按取消鍵時,則不再執行AP03_PAID.showpay 這一段
         If Not frmNumKey.ShowInput(updAmtKey, "", showStr) Then Exit Sub

         If updAmtKey = "" Then Exit Sub   '沒按OK 鍵則離開
      End If

      lblPayAmt3.Tag = CDbl(Val(updAmtKey))
      lblPayAmt3.Text = Format(lblPayAmt3.Tag, gAmtFmt)
      If mvPrintInvoice = "Y" Then
         If InStr(1, mvNoInvPayType, "3") > 0 Then
            If lblCheckAmt.Tag = CDbl(Val(updAmtKey)) Then
               chkPrintInv.Checked = False
            End If
         Else
            If Not chkPrintInv.Checked Then
               chkPrintInv.Checked = True
            End If
         End If
      End If

      If tmpPayType = "CASH" Then
         Amt3 = CDec(lblPayAmt3.Tag)
         mvCashTypeAmt = Amt3
      End If
      Amt3 = CDec(lblPayAmt3.Tag)

      If mvCashTypeAmt > 0 Then
         showBalance = orgCheckAmt - (Amt1 + Amt2 + Amt3 + Amt4)

         lblCashAmt.Tag = showBalance
         lblCashAmt.Text = CStr(showBalance)
      End If
      ' Only when gvCustApp is "CYT", this passes the button caption and the new tender amount to
      ' adjustTax_TK after the balance update. It runs even when the amount entered is 0.
      If gvCustApp = "CYT" Then
         adjustTax_TK(cmdPayAmt3.Text, CDec(lblPayAmt3.Tag))
      End If

      WriteLog(gPOSID & "_cmdPayAmt3 Click")
NextStep:
      On Error Resume Next
      Exit Sub

ErrHand:
      ErrorProc(gPOSID & "_cmdPayAmt3_Click")
      Resume NextStep
   End Sub

   Private Sub cmdPayAmt4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPayAmt4.Click
      On Error GoTo ErrHand
      Dim newDoubleAmt As Decimal

      Dim tmpPayType As String
      Dim orgCheckAmt As Decimal, updAmtKey As String
      Dim showBalance As Decimal, payedAmt As Decimal
      Dim Amt1 As Decimal, Amt2 As Decimal, Amt3 As Decimal, Amt4 As Decimal
      Dim showAmt As String
      Dim showStr As String
      Dim tmpItemCode As String
      Dim tmpItemName As String

      showAmt = ""

      updAmtKey = ""

      orgCheckAmt = CDec(lblCheckAmt.Tag)
      showBalance = CDec(lblCashAmt.Tag)

      '現金只能輸入一種金額
      Amt1 = CDec(lblPayAmt1.Tag)
      Amt2 = CDec(lblPayAmt2.Tag)
      Amt3 = CDec(lblPayAmt3.Tag)
      Amt4 = CDec(lblPayAmt4.Tag)

      Amt4 = 0

      ' Slot "4" is the key for the cash check and the no-invoice list here.
      If IsCashPayType("4") Then
         tmpPayType = "CASH"
      Else
         tmpPayType = ""
      End If

      If showBalance = orgCheckAmt And _
         tmpPayType <> "CASH" Then   '找零

         lblCashAmt.Text = ""
         lblCashAmt.Tag = 0
         updAmtKey = CStr(showBalance)
      Else

         payedAmt = showBalance + Amt1 + Amt2 + Amt3 + Amt4
         If payedAmt > 0 Then
            If orgCheckAmt < payedAmt Then
               showStr = ""
            Else
               showStr = CStr(orgCheckAmt - payedAmt)
            End If

         ElseIf payedAmt = 0 Then
            showStr = CStr(orgCheckAmt)
         End If

         '00-12-01 當按完數字鍵盤按取消鍵時,則不再執行AP03_PAID.showpay 這一段
         If Not frmNumKey.ShowInput(updAmtKey, "", showStr) Then Exit Sub

         If updAmtKey = "" Then Exit Sub   '沒按OK 鍵則離開
      End If

      lblPayAmt4.Tag = CDbl(Val(updAmtKey))
      lblPayAmt4.Text = Format(lblPayAmt4.Tag, gAmtFmt)
      If mvPrintInvoice = "Y" Then
         If InStr(1, mvNoInvPayType, "4") > 0 Then
            If lblCheckAmt.Tag = CDbl(Val(updAmtKey)) Then
               chkPrintInv.Checked = False
            End If
         Else
            If Not chkPrintInv.Checked Then
               chkPrintInv.Checked = True
            End If
         End If
      End If

      If tmpPayType = "CASH" Then
         Amt4 = CDec(lblPayAmt4.Tag)
         mvCashTypeAmt = Amt4
      End If
      Amt4 = CDec(lblPayAmt4.Tag)

      If mvCashTypeAmt > 0 Then
         showBalance = orgCheckAmt - (Amt1 + Amt2 + Amt3 + Amt4)

         lblCashAmt.Tag = showBalance
         lblCashAmt.Text = CStr(showBalance)
      End If

      WriteLog(gPOSID & "_cmdPayAmt4 Click")
NextStep:
      On Error Resume Next
      Exit Sub

ErrHand:
      ErrorProc(gPOSID & "_cmdPayAmt4_Click")
      Resume NextStep
   End Sub

   ''' <summary>
   ''' Adds a deposit on an existing order as a one-quantity sale line, using the menu item found
   ''' under piTypeNO and psItemName.
   ''' </summary>
   Private Sub AddOrderPayedAmt_IXLATO(ByVal piTypeNO As Integer, ByVal psItemName As String)
      On Error GoTo ErrHand
      Dim lsInv As String
      Dim lsOrderNo As String, liRtn As Integer
      Dim lsUBNO As String
      Dim lsRemark As String

      Dim lsCustName As String, lsTel1 As String, ldPayedAmt As Decimal
      Dim lsTel2 As String, lsStatus As String, lsShipCustName As String
      Dim lsAmt As String, ldAmt As Decimal, ldMsg As String
      Dim lrsPO As FitsRS, ldPayAmt As Decimal, ldOrgPayAmt As Decimal

      Dim loOI As OrderItem
      Dim lsCondi As String
      Dim lsStartD As String, dtmp As Date


      Dim lsTitle As String = ""
      lsTitle = _T("請輸入訂單查詢條件", "")

      ' Cancelling the search prompt leaves without querying. An empty condition lists every order
      ' that passes the date and status filters.
      If frmANumKey.ShowInput2(lsCondi, lsTitle, "") = False Then Exit Sub

      ' Orders shipping from one month before today onward, or with no ship date, are candidates.
      ' The date is formatted for gCalendar before goFC.QuotDate quotes it.
      dtmp = VB.DateAdd("M", -1, Today)
      lsStartD = FormatFS(dtmp, gCalendar)

      vSQL = "Select OrderNo, CustName, payedamt, Status, Tel1, Tel2 , Amt, ShipCustName, Remark "
      vSQL = vSQL & " From PO_H"
      vSQL = vSQL & " Where  ( ShipDate >= " & goFC.QuotDate(lsStartD)
      vSQL = vSQL & "   or shipdate = '' or shipdate is null ) "
      ' Voided, cancelled, picked-up and deposit-paid statuses are excluded, as is OrderType '1'.
      vSQL = vSQL & "   And Status <> '已作廢' "
      vSQL = vSQL & "   And Status <> '已取消' "
      vSQL = vSQL & "   And Status <> '取消' "
      vSQL = vSQL & "   And Status <> '已取貨' "
      vSQL = vSQL & "   And OrderType <> '1' "
      vSQL = vSQL & "   And Status <> '已付訂' "
      ' The typed text is matched as a substring against customer name, both phone fields, pickup
      ' name and order number, each pattern quoted through QuotStr.
      If lsCondi <> "" Then
         vSQL = vSQL & "   And ( CustName Like " & QuotStr("%" & lsCondi & "%", False)
         vSQL = vSQL & "   or Tel1 Like " & QuotStr("%" & lsCondi & "%", False)
         vSQL = vSQL & "   or Tel2 Like " & QuotStr("%" & lsCondi & "%", False)
         vSQL = vSQL & "   or ShipCustName Like " & QuotStr("%" & lsCondi & "%", False)
         vSQL = vSQL & "   or OrderNo Like " & QuotStr("%" & lsCondi & "%", False) & ")"
      End If
      vSQL = vSQL & " Order By Status, OrderNo "

      liRtn = 0
      lrsPO = goFC.Execute(vSQL, liRtn)
      ' When nothing matches, a message is shown and no line is added.
      If lrsPO.EOF Then
        ldMsg = _T("沒有找到符合當天訂單的資料", "")
        frmMsg.ShowMsg(ldMsg, "", False)
        Exit Sub
      End If


      ' The caption string holds one header per selected column, in SELECT order. Cancelling the
      ' picker exits.
      If frmSelect.PickRST(lrsPO, _T("編號|客戶|訂金|狀態|電話|手機|總金額|取貨人|備註", ""), _
                           "title..", False, 0) = False Then Exit Sub

      lsOrderNo = CStr(frmSelect.PickCode)

      ' The chosen order is read again by its number to get its paid amount, total, remark and
      ' UBNo.
      vSQL = "Select OrderNo, CustName,ShipCustName, Tel1, Tel2, payedamt , Amt, remark, UBNo "
      vSQL = vSQL & " From PO_H"
      vSQL = vSQL & " Where OrderNo = " & QuotStr(lsOrderNo, False)
      liRtn = 0
      lrsPO = goFC.Execute(vSQL, liRtn)
      ldOrgPayAmt = ValFS(lrsPO("Payedamt") & "")
      ldAmt = ValFS(lrsPO("amt") & "")
      lsUBNO = lrsPO("UBNo") & ""
      lsRemark = lrsPO("Remark") & ""

      ' lsShipCustName only carries the keypad text for the deposit here. Zero, negative or
      ' non-numeric input exits.
      If frmNumKey.ShowInput(lsShipCustName, "請輸入付訂金額", "") = False Then Exit Sub
      If ValFS(lsShipCustName) <= 0 Then Exit Sub
      ldPayAmt = ValFS(lsShipCustName)

      ' The new deposit plus what is already paid may not exceed the order amount. With a total of
      ' 1000 and 600 paid, 400 is accepted but 500 gives 1100 and is rejected.
      If ldPayAmt + ldOrgPayAmt > ldAmt Then
        ldMsg = "超過訂單總金額"
        frmMsg.ShowMsg(ldMsg, "", False)
        Exit Sub
      End If


      Dim lsTmp As String, lsTmp1, lsTmp2
      loOI = Nothing
      vSQL = "SELECT i.*"
      vSQL = vSQL & " FROM MENUITEM i "
      vSQL = vSQL & " WHERE i.TypeNo = " & piTypeNO
      vSQL = vSQL & "   AND i.ItemName = " & QuotStr(psItemName, False)

      liRtn = 0
      lrsPO = goFC.Execute(vSQL, liRtn)
      ' An item name not found under piTypeNO still produces a line, with empty code, control flag
      ' and item type and KPType "NI".
      If lrsPO.EOF Then
        loOI.ItemCode = ""
        loOI.CtrlFlag = ""
        loOI.KPType = "NI"
        loOI.ItemType = ""
      Else
        loOI.ItemCode = lrsPO("ItemCode")
        loOI.CtrlFlag = lrsPO("CtrlFlag")
        loOI.KPType = lrsPO("KPtype")
        loOI.ItemType = lrsPO("ItemType")
      End If

      loOI.ItemName = psItemName
      loOI.TypeNo = piTypeNO
      loOI.Remark = ""
      ' ItemNote carries "PO:" plus the order number, which ties the sale line to its order.
      loOI.ItemNote = "PO:" & lsOrderNo
      loOI.Price1 = 0.01D
      loOI.Price2 = 0.01D
      loOI.Price3 = 0.01D
      loOI.Price1Cap = ""
      loOI.Price2Cap = ""
      loOI.Price3Cap = ""
      ' Price and Amt both equal the deposit with Qty 1, so the line adds exactly the deposit to
      ' the sale. The three list prices stay at 0.01.
      loOI.Price = ldPayAmt
      loOI.PriceCap = ""
      loOI.PriceType = "1"
      loOI.Qty = 1
      loOI.Amt = loOI.Price
      AddFgTmp(loOI, 0)

      ' AddFgTmp appends the line, and this selects the last grid row, where the new line is
      ' expected to be.
      fgTmp.Row = fgTmp.Rows - 1

      ' The order's UBNo is shown in lblInvBNo before CalcTotal recomputes the totals with the new
      ' line included.
      lblInvBNo.Text = lsUBNO
      CalcTotal()

NextStep:
      On Error Resume Next
      Exit Sub
ErrHand:
      ErrorProc(gPOSID & "_fmAP03_AddOrderPayed")
      Resume NextStep

   End Sub


End Class
