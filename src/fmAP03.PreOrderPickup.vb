' Turns a pre-order stored in PO_H (header) and PO_I (item lines) into lines on the current sale,
' in one of two ways. AddOrder_MPO asks the cashier for an order number, phone or search text. It
' finds an open order shipping on gOPDate, confirms it, and marks it with the picked-up status. It
' then copies each PO_I row through AddOrderPO_Item and recalculates with CalcTotal. AddOrder_PO
' is given an order number. It adds a zero-amount header row to fgTmp, may add a discount row, and
' passes the remaining work to AddOrderPO_2fgTmp.
Partial Public Class fmAP03
	Inherits System.Windows.Forms.Form

  Private Sub AddOrder_MPO(piTypeNO As Integer, psItemName As String)
    Dim ls_ItemCode As String
    Dim rc As FitsRS
    Dim ls_Choice As String
    Dim ls_KPType As String
    Dim ls_ItemType As String


    On Error GoTo SubErr
    Dim lsTmp As Object
    Dim lsChioce As String
    Dim lsOrderNo As Object

    Dim lc_Amt As Decimal

    Dim ls_ItemName As String
    Dim lc_Qty As Decimal
    Dim lc_Price As Decimal
    Dim ls_Remark As String
    Dim ls_PriceType As String
    Dim ls_Status As String
    Dim lc_PayedAmt As Decimal
    Dim lc_DiffAmt As Object
    Dim ls_PriceCap As String
    Dim ls_ItemCode2 As String
    Dim lsRemark As Object
    Dim lsOrderRemark As Object

    Dim lc_Sub_Amt As Decimal

    lsChioce = bmBase._T("請輸入訂單編號或電話. (或 %查詢條件% ) ")
    If frmANumKey.ShowInput2(lsTmp, lsChioce, "") = False Then Exit Sub
    ' Input longer than FGTMP_Price2Cap characters is rejected before any query runs.
    If Len(lsTmp) > FGTMP_Price2Cap Then
      lsChioce = bmBase._T("最多輸入20碼")
      frmMsg.ShowMsg(lsChioce)
      Exit Sub
    End If

    bmADODB.vSQL = "Select OrderNo, Status, Amt, CustName, PayType, shiptime, Tel1, Remark  "
    bmADODB.vSQL = bmADODB.vSQL & " From PO_H"

    bmADODB.vSQL = bmADODB.vSQL & " Where ShipDate = " & goFC.QuotDate(gOPDate)
    bmADODB.vSQL = bmADODB.vSQL & "   And OrderType <> '1' "
    bmADODB.vSQL = bmADODB.vSQL & "   And Status <>  " & QuotStr(bmBase._T("已取貨"))
    bmADODB.vSQL = bmADODB.vSQL & "   And Status <>  " & QuotStr(bmBase._T("已取消"))
    bmADODB.vSQL = bmADODB.vSQL & "   And Status <>  " & QuotStr(bmBase._T("取消"))
    ' Text without a percent sign is first tried as an exact order number: "MP", then Now
    ' formatted with the given pattern, then "-", then the input padded to four digits, so "7"
    ' becomes "MP<formatted date>-0007".
    If lsTmp <> "" And InStr(1, lsTmp, "%", CompareMethod.Text) < 1 Then
      rc = goFC.Execute(bmADODB.vSQL & "   And OrderNo = " & _
                     QuotStr("MP" & FormatFS(Now, "yyyyMMDD") & "-" & FormatFS(lsTmp, "0000")))
      If Not rc.EOF Then
        lsOrderNo = rc("OrderNo") & ""
        GoTo L_doOrder
      End If
    End If

    ' If no exact match is found, the same text becomes a fuzzy filter. Percent signs are
    ' stripped, quotes are doubled and the text is wrapped in %...%, so "09%12" becomes '%0912%'.
    ' It is matched against customer name, remark and tel1.
    If lsTmp <> "" Then
      lsTmp = "'%" & Replace(Replace(lsTmp, "%", ""), "'", "''") & "%'"

      bmADODB.vSQL = bmADODB.vSQL & " And ( custname like " & lsTmp
      bmADODB.vSQL = bmADODB.vSQL & "       or  remark like " & lsTmp
      bmADODB.vSQL = bmADODB.vSQL & "       or  tel1 like " & lsTmp
      bmADODB.vSQL = bmADODB.vSQL & " ) "
    End If

    bmADODB.vSQL = bmADODB.vSQL & " Order By OrderNo "

    rc = goFC.Execute(bmADODB.vSQL)
    ' An empty result shows the search text back to the cashier and leaves without touching any
    ' order.
    If rc.EOF Then
      lsChioce = bmBase._T("沒有找到符合查詢條件(" & lsTmp & ")的資料")
      frmMsg.ShowMsg(lsChioce)
      GoTo L_Exit
    End If

    ls_Choice = bmBase._T("MPO 單號|狀態|總金額|客戶名稱|付款別|時間|電話|備註")

    If fmSelect_MPO.PickRST(rc, ls_Choice, "新訂單..", False) = False Then
      GoTo L_Exit
    End If

    ' PickCode holds the order number of the row the cashier selected in the picker.
    lsOrderNo = fmSelect_MPO.PickCode

' Both paths arrive here with lsOrderNo set, either from the exact match or from the picker.
L_doOrder:

    ' Lets the form repaint after the picker or message dialog closes, before the next queries
    ' run.
    DoEvents()

    bmADODB.vSQL = "Select * "
    bmADODB.vSQL = bmADODB.vSQL & " From PO_H"
    bmADODB.vSQL = bmADODB.vSQL & " Where OrderNo = " & QuotStr(lsOrderNo)
    rc = goFC.Execute(bmADODB.vSQL)


    ls_Status = rc("Status") & ""
    lc_PayedAmt = ValFS(rc("PayedAmt") & "")
    lc_Amt = ValFS(rc("Amt") & "")
    lsRemark = rc("Remark") & ""
    lsOrderRemark = rc("Remark") & ""

    lsChioce = bmBase._T("單號:") & lsOrderNo & vbCrLf
    lsChioce = lsChioce & bmBase._T("金額:") & CStr(lc_Amt)
    ' Declining the confirmation leaves the order and the sale unchanged.
    If frmMsg.ShowMsg(lsChioce, bmBase._T("訂單確認")) = False Then GoTo L_Exit

    '301-2010-1202 增加扣除已點項目
    bmADODB.vSQL = "Select sum(Amt) as SumAmt from PO_I "
    bmADODB.vSQL = bmADODB.vSQL & " Where OrderNo = " & QuotStr(lsOrderNo)
    rc = goFC.Execute(bmADODB.vSQL)
    If rc.EOF Then
      lc_Sub_Amt = 0
    Else
      lc_Sub_Amt = ValFS(rc("SumAmt") & "")
    End If

    ' The header is marked as picked up before any items are copied. If the item loop later fails,
    ' the status change is kept.
    bmADODB.vSQL = "Update PO_H set status =" & QuotStr("已取貨")
    bmADODB.vSQL = bmADODB.vSQL & " , UpdUserID = " & QuotStr(bmBase.gUserID)
    bmADODB.vSQL = bmADODB.vSQL & " , UpdDate = " & bmBase.gGetDate
    bmADODB.vSQL = bmADODB.vSQL & " Where OrderNo = " & QuotStr(lsOrderNo)

    goFC.Execute(bmADODB.vSQL)

    bmADODB.WriteAPLog("AP03", bmBase._T("MPO點單取貨", ""), bmBase._T("訂單號:", "") & lsOrderNo)

    lc_DiffAmt = lc_Sub_Amt - lc_Amt

    bmADODB.vSQL = "Select * from PO_I "
    bmADODB.vSQL = bmADODB.vSQL & " Where OrderNo = " & QuotStr(lsOrderNo)
    bmADODB.vSQL = bmADODB.vSQL & " Order by ListNo "
    rc = goFC.Execute(bmADODB.vSQL)
    ' An order with no item lines exits here and skips CalcTotal, while the status update above
    ' stays in place.
    If rc.EOF = True Then GoTo L_Exit

    ls_PriceCap = ""
    ls_KPType = ""
    ls_ItemType = ""
    ls_ItemCode2 = ""

    While rc.EOF = False
      ls_ItemCode = rc("TypeNo") & ""
      ls_ItemName = rc("ItemName") & ""

      lc_Qty = ValFS(rc("Qty") & "")
      lc_Price = ValFS(rc("Price") & "")
      lc_Amt = ValFS(rc("Amt") & "")
      ls_KPType = rc("KPType") & ""
      ls_ItemType = rc("ItemType") & ""
      ls_Remark = rc("Remark") & ""
      ' Item remarks are cut to their first 40 characters before they are copied.
      If Len(ls_Remark) > 40 Then
        ls_Remark = Mid(ls_Remark, 1, 40)
      End If
      ls_PriceType = rc("PriceType") & ""
      ls_PriceCap = rc("PriceCap") & ""
      ls_ItemCode2 = rc("ItemCode") & ""

      ' A zero quantity is treated as 1, so the divisions below cannot divide by zero.
      If lc_Qty = 0 Then lc_Qty = 1
      If lc_Price = 0 And lc_Amt <> 0 Then
        lc_Price = lc_Amt / lc_Qty
      End If
      ' Amt is taken as correct and Price is recalculated to match it. For example, Qty 2, Price
      ' 40 and Amt 90 give Price 45, and Qty 3, Price 0 and Amt 150 give Price 50.
      If lc_Qty * lc_Price <> lc_Amt Then
        lc_Price = lc_Amt / lc_Qty
      End If

      Call AddOrderPO_Item(ls_ItemCode, ls_ItemName, lc_Qty, lc_Price, lc_Amt, ls_Remark, ls_PriceType, _
                            ls_PriceCap, _
                            ls_KPType, ls_ItemType, ls_ItemCode2, "")
      rc.MoveNext()
    End While

    ' Totals are recalculated once, after every item row has been added.
    CalcTotal()

L_Exit:
    ' Errors are ignored from here on, so leaving the method cannot raise again.
    On Error Resume Next
    Exit Sub

SubErr:
    ' The error is reported with the POS id and method name, then control resumes at L_Exit.
    ErrorProc(bmBK3.gPOSID & "_fmAP03_AddOrder_MPO")
    Resume L_Exit
  End Sub
  ''' <summary>
  ''' Setting psNoUpdateStatus to "Y" loads the order without changing its status or writing the log
  ''' entry.
  ''' </summary>
  Private Sub AddOrder_PO(pvOrderNo As String, Optional ByVal psNoUpdateStatus As String = "")

    On Error GoTo SubErr

    Dim lsTmp As String = ""
    Dim rc As FitsRS

    Dim ls_OrderType As String
    Dim ls_Status As String
    Dim lsTel2 As String
    Dim lc_PayedAmt As Decimal
    Dim lc_TotalAmt As Decimal
    Dim lc_DiffAmt As Object
    Dim lc_Sub_Amt As Decimal
    Dim ls_PayType As String
    Dim ls_UBNo As String
    Dim ls_DiffUnit As Boolean
    Dim lsRemark As Object
    Dim oItem As OrderItem
    Dim ls_ServType As String
    ls_ServType = ""

    bmADODB.vSQL = "Select * "
    bmADODB.vSQL = bmADODB.vSQL & " From PO_H"
    bmADODB.vSQL = bmADODB.vSQL & " Where OrderNo = " & QuotStr(pvOrderNo)
    rc = goFC.Execute(bmADODB.vSQL)

    ls_OrderType = rc("OrderType")
    ls_Status = rc("Status") & ""
    lsTel2 = rc("Tel2") & ""
    lc_PayedAmt = ValFS(rc("PayedAmt") & "")
    lc_TotalAmt = ValFS(rc("Amt") & "")
    lsTmp = rc("Remark") & ""
    ls_PayType = rc("PayType")
    ls_UBNo = rc("UBNo") : lsRemark = rc("Remark") & ""

    ' A remark that begins with the takeout text sets ls_DiffUnit, which is passed on to
    ' AddOrderPO_2fgTmp.
    If LeftFS(lsTmp, 2) = "外帶" Then
      ls_DiffUnit = True
    Else
      ls_DiffUnit = False
    End If

    ' Builds a zero-amount marker row named after the order type. ItemNote and Remark are set to
    ' "PO:" plus the order number, ListNo is "1" and Qty is 1.
    With oItem
      .ItemCode = ""
      .Amt = 0
      .AvailQty = 0
      .CtrlFlag = ""
      .DelMark = ""
      .ItemCode = ""
      .ItemName = ls_OrderType & bmBase._T("點單")
      .ItemNote = "PO:" & pvOrderNo
      .ItemType = "-"
      .KPType = ""
      .ListNo = "1"
      .OrderUserID = gUserID
      .Price = 0
      .Price1 = 0
      .Price1Cap = ""
      .Qty = 1
      .Remark = .ItemNote
      .ServType = ""
      .ServType = ""
      .TypeNo = "0"
    End With
    Call AddFgTmp(oItem, 0)
    ' Selects the row just appended at the end of the grid.
    fgTmp.Row = fgTmp.Rows - 1

    '301-2010-1202 增加扣除已點項目
    '301-2010-0429 修正單別名稱顯示在來源
    bmADODB.vSQL = "Select sum(Amt) as SumAmt from PO_I "
    bmADODB.vSQL = bmADODB.vSQL & " Where OrderNo = " & QuotStr(pvOrderNo)
    rc = goFC.Execute(bmADODB.vSQL)
    If rc.EOF Then
      lc_Sub_Amt = 0
    Else
      lc_Sub_Amt = ValFS(rc("SumAmt") & "")
    End If

    If psNoUpdateStatus <> "Y" Then
      bmADODB.vSQL = "Update PO_H set status =" & QuotStr("已取貨")
      bmADODB.vSQL = bmADODB.vSQL & " , UpdUserID = " & QuotStr(bmBase.gUserID)
      bmADODB.vSQL = bmADODB.vSQL & " , UpdDate = " & bmBase.gGetDate
      ' Besides the status, the user and the date, this update also clears InvType.
      bmADODB.vSQL = bmADODB.vSQL & " , InvType = '' "
      bmADODB.vSQL = bmADODB.vSQL & " Where OrderNo = " & QuotStr(pvOrderNo)

      goFC.Execute(bmADODB.vSQL)

      bmADODB.WriteAPLog("AP03", bmBase._T("MPO點單取貨", ""), bmBase._T("訂單號:", "") & pvOrderNo)
    End If

    ' A positive difference means the PO_I lines add up to more than the header amount. For
    ' example, items of 520 and a header Amt of 500 give a difference of 20, which adds a row with
    ' Amt, Price and Price1 of -20 and ListNo "2". If the difference is zero or negative, no row
    ' is added.
    lc_DiffAmt = lc_Sub_Amt - (lc_TotalAmt)
    If lc_DiffAmt > 0 Then
      ' oItem from the marker row is reused, and every field is assigned again.
      With oItem
        .ItemCode = ""
        .Amt = lc_DiffAmt * -1
        .AvailQty = 0
        .CtrlFlag = ""
        .DelMark = ""
        .ItemCode = ""
        .ItemName = bmBase._T("點單折扣")
        .ItemNote = "PO:" & pvOrderNo
        .ItemType = "-"
        .KPType = ""
        .ListNo = "2"
        .OrderUserID = gUserID
        .Price = .Amt
        .Price1 = .Amt
        .Price1Cap = ""
        .Qty = 1
        .Remark = .ItemNote
        .ServType = ""
        .ServType = ""
        .TypeNo = "0"
      End With
      Call AddFgTmp(oItem, 0)
      fgTmp.Row = fgTmp.Rows - 1
    End If

    ' The order number and takeout flag are passed on only after the marker row and any discount
    ' row are already in fgTmp.
    Call AddOrderPO_2fgTmp(pvOrderNo, ls_DiffUnit)

L_Exit:
    On Error Resume Next
    Exit Sub

SubErr:
    ErrorProc(bmBK3.gPOSID & "_fmAP03_AddOrder_PO")
    Resume L_Exit
  End Sub


End Class
