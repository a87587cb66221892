' Handles the checkout screen's whole-order discount and line-quantity changes, then works out the
' amount due again. cmdDiscount_Click gets a discount from fmDiscountType.CalcDiscount03, stores
' it in lblDiscount.Tag and calls CalcCheckAmt. CalcCheckAmt reads the order, discount and service
' amounts from label Tags, turns a negative balance into a lblTax amount when allowed, and clears
' every payment slot. cmdQty_Click rewrites a row's quantity and amount in fgTmp, or removes the
' row through DelItem when zero is entered, and then calls CalcTotal. Label Tags hold the numeric
' values and Text holds their formatted form, so the code writes both together.
Imports System.Drawing.Color
Imports C1.Win.C1FlexGrid
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region " cmdDiscount_Click "
    Private Sub cmdDiscount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDiscount.Click
        On Error GoTo ERROR_HANDLE
        Dim lsIDCard As String = ""
        Dim lsPassword As String = ""
        ' An empty mvDiscountPassword skips the prompt. Otherwise a cancelled keypad or a wrong
        ' password ends the click with the old discount kept.
        If mvDiscountPassword <> "" Then
            If frmANumKey.EnterPWD(lsPassword, "") = False Then
                Exit Sub
            End If
            If lsPassword <> mvDiscountPassword Then
                lsIDCard = _T("折扣密碼錯誤", "")
                frmMsg.ShowMsg(lsIDCard, "", False)
                Exit Sub
            End If
        End If

        ' For these gvCustApp codes, the two named tables cannot take a total-price discount.
        If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
            If msTblName = "總部禮券" Or msTblName = "青焰禮券" Then
                lsIDCard = "禮券銷售不可做總價折扣"
                frmMsg.ShowMsg(lsIDCard, "", False)
                Exit Sub
            End If
        End If

        Dim lvOrderAmt As Object, lsDiscType As String
        Dim lvDiscAmt As Decimal
        Dim lvServiceAmt As Decimal
        lvOrderAmt = lblOrderAmt.Tag
        lsDiscType = ""
        lvDiscAmt = 0
        lvServiceAmt = lblService.Tag

        ' The last chosen discount type goes into CalcDiscount03. The type and amount are read
        ' back after the call and stored on cmdDiscount.Tag and lblDiscount.Tag, where the next
        ' click picks them up.
        lsDiscType = cmdDiscount.Tag

        If fmDiscountType.CalcDiscount03(msAreaNo, msTblName, miTblSeq, _
            lvOrderAmt, lvServiceAmt, lvDiscAmt, lsDiscType, fgTmp, 0) = False Then
            Exit Sub
        End If

        If gvCustApp = "SMY" And lsDiscType = "招待" Then
            ' Example: a 招待 discount of 95 becomes Int(104.5) = 104.
            lvDiscAmt = Int(lvDiscAmt * 1.1)
        End If

        cmdDiscount.Tag = lsDiscType
        lblDiscount.Tag = lvDiscAmt
        ' A zero discount shows as blank text while the Tag keeps 0 for CalcCheckAmt.
        If lvDiscAmt = 0 Then
            lblDiscount.Text = ""
        Else
            lblDiscount.Text = Format(lvDiscAmt, gAmtFmt)
        End If

        ' Must run before the display message below so that lblCheckAmt.Text already holds the new
        ' total.
        CalcCheckAmt()

        Select Case gvCDType
            Case "SCREENFS", "SCREEN2"
                Dim lsMsg1 As String = ""
                Dim lsMsg2 As String = ""
                Dim lsMsg3 As String = ""
                lsMsg1 = _T("合計", "") + ":" + lblCheckAmt.Text
                lsMsg2 = _T("折扣", "") + ":" + lblDiscount.Text
                lsMsg3 = _T("Thank_U", "")
                If gvCDType = "SCREEN2" Then
                    fmCustDisp.ShowMsg(lsMsg1, lsMsg2, lsMsg3)
                Else
                    fmCustDisp.ShowMsg(lsMsg1, lsMsg2, lsMsg3)
                End If
        End Select

        On Error Resume Next
        Exit Sub
' The handler logs the error and then Resume Next continues at the statement after the one that
' failed, so the rest of the method still runs.
ERROR_HANDLE:
        ErrorProc(gPOSID & "_cmdDiscount_Click")
        Resume Next
    End Sub
#End Region

    Private Sub CalcCheckAmt()
        On Error GoTo ERROR_HANDLE

        Dim lsMsg1 As String = ""
        Dim lsMsg2 As String = ""
        Dim lsMsg3 As String = ""

        Dim lvCheckAmt As Decimal = 0
        Dim lvOrderAmt As Decimal = lblOrderAmt.Tag
        Dim lvDiscountAmt As Decimal = lblDiscount.Tag
        Dim lvServiceAmt As Decimal = lblService.Tag
        Dim lvTaxAmt As Decimal = 0
        ' lvTaxAmt starts at 0, so check = order - discount + service. For example, 500 - 600 + 50
        ' = -50. Clearing lblTax.Tag stops an overpayment from an earlier pass from lingering.
        lblTax.Tag = 0
        lvCheckAmt = lvOrderAmt - lvDiscountAmt + lvServiceAmt + lvTaxAmt

        If lvCheckAmt < 0 Then
            Dim lvIsIXLATO As Boolean = False
            ' IXLATO always converts a negative balance. With ForceTax=Y the cashier is only told
            ' about it. Otherwise the cashier is asked.
            If gvCustApp = "IXLATO" Then
                lvIsIXLATO = True
            End If
            Dim lvForceTax As Object
            ' A missing ForceTax parameter has no effect.
            If goFC.GetParamValue("ForceTax", lvForceTax) = False Then
                lvForceTax = ""
            Else
                If UCase(lvForceTax) = "Y" Then
                    '強制產生溢收
                    lsMsg1 = "結帳為負數, 將直接產生溢收 "
                    frmMsg.ShowMsg(lsMsg1, "", False)
                    lvIsIXLATO = True
                End If
            End If
            ' Tables whose name starts with 收支 or 支出 never turn into an overpayment, even under
            ' IXLATO or ForceTax. Their balance stays negative and invoice printing is unticked.
            Select Case Mid(msTblName, 1, 2)
                Case _T("收支", ""), _T("支出", "")
                    If mvPrintInvoice = "Y" Then
                        chkPrintInv.Checked = False
                    End If
                    lvIsIXLATO = False
                Case Else
                    If lvIsIXLATO = False Then
                        lsMsg1 = _T("金額為負數, 是否自動調整為溢收?", "")
                        If frmSure.ShowMsg(lsMsg1, "", True) = True Then
                            lvIsIXLATO = True
                        End If
                    End If
            End Select

            '自動調整為溢收
            If lvIsIXLATO = True Then
                ' With a check of -50, the tax amount becomes 50 and the check becomes 0.
                ' lblTax.Text uses CStr, not gAmtFmt.
                lvTaxAmt = lvCheckAmt * -1
                lblTax.Tag = lvTaxAmt
                lblTax.Text = CStr(lvTaxAmt)
                lvCheckAmt = 0
            End If
        End If

        If mvPrintInvoice = "Y" Then
            ' GetSetting reads the next invoice number from the stored application settings under
            ' BK3/IP.
            lblNextInvNo.Text = GetSetting("BK3", "IP", "NextInvNo")
        End If

        ' The tax label and its button show only when an overpayment was produced in this pass.
        If lvTaxAmt <> 0 Then
            lblTax.Visible = True
            cmdTax.Visible = True
        Else
            lblTax.Visible = False
            cmdTax.Visible = False
        End If

        ' Cash due defaults to the full check amount. All payment amounts and mvCashTypeAmt are
        ' reset, so any split payment must be entered again after each discount or quantity
        ' change.
        lblCheckAmt.Tag = lvCheckAmt
        lblCheckAmt.Text = Format(lvCheckAmt, gAmtFmt)
        lblCashAmt.Tag = lvCheckAmt
        lblCashAmt.Text = lblCheckAmt.Text
        mvCashTypeAmt = 0

        lblPayAmt1.Tag = 0
        lblPayAmt2.Tag = 0
        lblPayAmt3.Tag = 0
        lblPayAmt4.Tag = 0
        lblPayAmt1.Text = ""
        lblPayAmt2.Text = ""
        lblPayAmt3.Text = ""
        lblPayAmt4.Text = ""
        ' With msUsePayExt = "Y", the single lblPayExt, whose Tag is a string, takes the place of
        ' slots 5 to 8.
        If msUsePayExt = "Y" Then
            lblPayExt.Tag = ""
            lblPayExt.Text = ""
        Else
            lblPayAmt5.Tag = 0
            lblPayAmt6.Tag = 0
            lblPayAmt7.Tag = 0
            lblPayAmt8.Tag = 0
            lblPayAmt5.Text = ""
            lblPayAmt6.Text = ""
            lblPayAmt7.Text = ""
            lblPayAmt8.Text = ""
        End If

        ChangePayType(msAreaNo)
        ChangePayType_TblType(msTblName)

        lsMsg1 = ""
        lsMsg2 = ""
        lsMsg3 = ""
        Select Case gvCDType
            Case "SCREEN"
                lsMsg1 = _T("合計", "") + ":" + Format(lvCheckAmt, gAmtFmt)
                lsMsg2 = _T("應收", "") + ":" + lblCashAmt.Text
                lsMsg3 = _T("Thank_U", "")
                fmCustDisp.ShowMsg(lsMsg1, lsMsg2, lsMsg3)
            ' SCREEN2 and SCREENFS show nothing here. cmdDiscount_Click writes their message
            ' itself after this call.
            Case "SCREEN2"

            Case "SCREENFS"

            Case "LED8N"
                ' LED8N gets the raw numeric Tag rather than the formatted text.
                lsMsg1 = CStr(lblCheckAmt.Tag)
                lsMsg2 = _T("總計", "")
                DispCD(gvCDType, gvCDPort, lsMsg1, lsMsg2, lsMsg3)
            Case Else
                lsMsg1 = _T("Total", "") + ":" + lblCheckAmt.Text
                lsMsg2 = _T("Thank_U", "")
                DispCD(gvCDType, gvCDPort, lsMsg1, lsMsg2, lsMsg3)

        End Select
        On Error Resume Next
        Exit Sub
ERROR_HANDLE:
        ErrorProc(gPOSID & "_CalcCheckAmt")
        Resume Next
    End Sub
    Private Sub cmdQty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQty.Click
        On Error GoTo ERROR_HANDLE
        Dim lsQty As String = ""
        Dim lsChineseName As String
        Dim lvPrice As Decimal = 0
        Dim lvAmount As Decimal = 0
        Dim lvQty As Decimal
        Dim liRow As Integer

        Dim lvNotes As String
        lvNotes = ""
        ' Row 0 is the grid header, so a value below 1 means no item row is selected.
        If fgTmp.Row < 1 Then Exit Sub

        liRow = fgTmp.Row

        If gsTableService = "Y" Then
            ' With table service, the row must pass CheckSendItem. A locked row is never changed.
            If CheckSendItem(liRow) = False Then Exit Sub
        End If

        If CheckLockItem(liRow) = True Then Exit Sub

        If gvCustApp = "LY9Y" Or gvCustApp = "LY9T" Or gvCustApp = "LYST" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
            ' For these gvCustApp codes, rows whose column 8 is "998" keep their quantity.
            If fgTmp.Item(liRow, 8) = "998" Then
                Exit Sub
            End If
        End If

        '2007/08/09 Add 數量應允許輸入小數點
        If frmNumKey.ShowInput(lsQty, "", "") = False Then Exit Sub
        ' Val accepts decimals. Non-numeric input yields 0, which deletes the row.
        lvQty = Val(lsQty)

        '2011/02/11 增加 可多次輸入數量為 0 時, 要 清除資料
        If lvQty = 0 Then
            ' AdjustS2Qty(0) runs before DelItem, while the row is still in the grid.
            AdjustS2Qty(0)
            DelItem(liRow)
            CalcTotal()
            Exit Sub
        End If

        If gvCustCheckType = "TFM" Then
            lvNotes = fgTmp.Item(liRow, 1)
            WriteLog(lvNotes + ":" + lblVipNo.Text + "/" + CStr(lblVipNo.Tag))
            If lvNotes = "點數抵扣" And lblVipNo.Text <> "" Then
                ' The limit is checked only when lblVipNo.Tag is positive. For example, with 100
                ' points available, a quantity of 120 is refused.
                If lblVipNo.Tag > 0 And lvQty > lblVipNo.Tag Then
                    lsChineseName = ("點數抵扣錯誤, 可用點數為:") & lblVipNo.Tag
                    frmMsg.ShowMsg(lsChineseName, "", False)
                    Exit Sub
                End If
            End If
        End If

        lvPrice = fgTmp.Item(liRow, 5)
        lsChineseName = UCase(fgTmp.Item(liRow, FGTMP_DelMark))
        lvAmount = fgTmp.Item(liRow, 4)
        ' A priced row whose amount is already 0 stays 0. Example of the other branch: quantity
        ' 1.5 at price 33 gives 49.5, and under "#,##0" Int(50.0) gives 50.
        If lvPrice <> 0 And lvAmount = 0 Then
            lvAmount = 0
        Else
            lvAmount = lvQty * lvPrice
            '進入本區段的條件為lvPrice<>0針對免錯折扣,必免零元金額與0資料做計算,只會為了以免實際為0元資料被做成負一元..or零
            If gAmtFmt = "#,##0" Then
                lvAmount = Int(lvAmount + 0.5)
            End If
        End If
        ' Column 3 holds the quantity and column 4 the amount. CalcTotal then rebuilds the totals
        ' from the grid.
        fgTmp.Item(liRow, 3) = lvQty
        fgTmp.Item(liRow, 4) = lvAmount
        AdjustS2Qty(lvQty)
        CalcTotal()

        On Error Resume Next
        Exit Sub
ERROR_HANDLE:
        ErrorProc(gPOSID & "_cmdQty_Click")
        Resume Next
    End Sub


    '2013/02/27 修改為共用函數
    Private Sub DelItem(ByVal piRow As Integer)
        On Error GoTo ERROR_HANDLE
        Dim I As Integer, lsEMode As String, lvRow As Object

        If piRow < 1 Then Exit Sub
        lsEMode = CStr(fgTmp.Item(piRow, 7))
        Select Case lsEMode
            Case ""

        End Select

        WriteLog("DelItem:" & fgTmp.Item(piRow, 1) & "/" & fgTmp.Item(piRow, 4))
        ' The cursor is moved off the row before removal: to the previous row when the last row is
        ' deleted, otherwise to the next row.
        lvRow = fgTmp.Row
        If piRow = fgTmp.Rows - 1 Then
            fgTmp.Row = piRow - 1
        Else
            fgTmp.Row = piRow + 1
        End If

        fgTmp.RemoveItem(piRow)

        ' Rows from piRow down are renumbered in column 0, offset by ValFS(fgTmp.Tag). With a Tag
        ' of 0, row 3 is numbered 3.
        For I = piRow To fgTmp.Rows - 1
            fgTmp.Item(I, 0) = I - ValFS(fgTmp.Tag)
        Next

        ' Only the header is left, so mvLogRno is reset.
        If fgTmp.Rows = 1 Then
            mvLogRno = 0
        End If

        On Error Resume Next
        Exit Sub
ERROR_HANDLE:
        ErrorProc(gPOSID & "_fmAP03_DelItem")
        Resume Next
    End Sub


    Private Sub LoadHPCount()
        On Error GoTo ERROR_HANDLE
        Dim lvHPCount As Integer = 0
        Dim lvRS As FitsRS
        ' Counts po_h orders of type HP for the operating date whose status is none of the four
        ' excluded values.
        Dim lsSQL As String = "Select count(*) as count from po_h"
        lsSQL = lsSQL + " Where shipdate = " + QuotDate(gOPDate, "")
        lsSQL = lsSQL + " And ordertype = 'HP' "
        lsSQL = lsSQL + "   And Status <>  " + QuotStr(_T("已取貨", ""), False)
        lsSQL = lsSQL + "   And Status <>  " + QuotStr(_T("已取消", ""), False)
        lsSQL = lsSQL + "   And Status <>  " + QuotStr(_T("已作廢", ""), False)
        lsSQL = lsSQL + "   And Status <>  " + QuotStr(_T("取消", ""), False)

        lvRS = goFC.Execute(lsSQL, 0)

        If lvRS.EOF = False Then
            lvHPCount = ValFS(lvRS("count"))
        End If

        ' The count appears only when cmdHold.Tag is empty and the grid has no item rows. A
        ' non-empty Tag always gives the save caption.
        If cmdHold.Tag = "" Then
            If fgTmp.Rows > 1 Then
                cmdHold.Text = "新增預點單"
            Else
                cmdHold.Text = "預點單(" + CStr(lvHPCount) + ")"
            End If
        Else
            cmdHold.Text = "儲存預點單"
        End If
        On Error Resume Next
        Exit Sub
ERROR_HANDLE:
        ErrorProc(gPOSID & "_fmAP03_LoadHPCount")
        Resume Next
    End Sub
    Private Function IsExtPayType(ByVal psPayTypeDscp As String) As Boolean
        On Error GoTo ERROR_HANDLE
        IsExtPayType = False

        ' True only for the description 儲值抵扣. Any other text returns False.
        Select Case psPayTypeDscp
            Case "儲值抵扣"
                IsExtPayType = True
                Exit Function
        End Select

        On Error Resume Next
        Exit Function
ERROR_HANDLE:
        ErrorProc(gPOSID & "_IsExtPayType")
        Resume Next
    End Function


    Private Function IXLATO_CustType(ByRef piCustType As Integer) As Boolean
        On Error GoTo ERROR_HANDLE
        Dim lsCustType As String, lvList As List(Of String), lvRs As FitsRS
        IXLATO_CustType = False

        vSQL = "Select Dscp From xxCode Where CodeType = 'CustType' order by code"

        lvRs = goFC.Execute(vSQL, 0)
        ' With no customer types defined, the function returns True and leaves piCustType
        ' unchanged, so the caller can go on.
        If lvRs.EOF = True Then
            IXLATO_CustType = True
            Exit Function
        End If

        lvList = New List(Of String)

        Do While lvRs.EOF = False
            lvList.Add(lvRs("Dscp"))
            lvRs.MoveNext()
        Loop

        ' A cancelled pick returns False.
        If fmPickBtn.ShowPick(lsCustType, "請選擇客層", lvList) = False Then Exit Function

        ' The chosen description is mapped back to its CustType code, and ValFS turns that code
        ' into the integer result.
        lsCustType = goFC.Code("CustType", lsCustType)

        piCustType = ValFS(lsCustType)

        IXLATO_CustType = True
        On Error Resume Next
        Exit Function
ERROR_HANDLE:
        ErrorProc("IXLATO_CustType")
        Resume Next
    End Function


End Class
