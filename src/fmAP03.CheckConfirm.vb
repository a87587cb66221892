' Walks the cashier through checkout and reloads a saved check's charges. GetCheck runs a fixed
' dialog chain: an optional discount (behind a password when one is set), an optional 8-digit tax
' ID, an optional e-invoice carrier when gvInvE is "Y", then a payment-type pick. It puts the
' whole check amount on the chosen tender and hands everything to fmCheck.ShowForm. getCheckData
' reads service, discount and tax for one check from OCHECK into label Tags (numbers) and Texts
' (formatted, blank when zero). GetCheck later reads lblService.Tag and cmdDiscount.Tag, which
' getCheckData fills.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid.Classic

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when fmCheck.ShowForm accepts. A failed or cancelled password entry, a
    ''' failed discount calculation, a cancelled payment pick or a runtime error returns False;
    ''' errors first go to ErrorProc.
    ''' </summary>
    Private Function GetCheck() As Boolean
        Dim lvPayID As String
        Dim lvKeyIn As String
        On Error GoTo ErrorHandler
        Dim lvPayType As String
        Dim lvCheckAmt As Decimal
        Dim lvDiscount As Decimal
        Dim lfrmCombo As frmCombo
        Dim lvSure As String

        GetCheck = False
        lvDiscount = 0
        lvSure = "是否優惠折扣?"
        If frmSure.ShowMsg(lvSure, "", True) Then
            ' An empty mvDiscountPassword skips the password prompt, so any user may apply a
            ' discount.
            If mvDiscountPassword <> "" Then
                If frmANumKey.EnterPWD(lvKeyIn, "") = False Then
                    Exit Function
                End If
                If lvKeyIn <> mvDiscountPassword Then
                    lvSure = _T("折扣密碼錯誤", "")
                    frmMsg.ShowMsg(lvSure, "", False)
                    Exit Function
                End If
            End If
            Dim lvPromoAmt As Decimal, lvOrderAmtTTL As Object, lvServiceTTL As Decimal, lvPromoType As String : lvOrderAmtTTL = lblOrderAmt.Tag : lvPromoType = ""
            lvPromoAmt = 0
            lvServiceTTL = CDec(lblService.Tag)
            lvPromoType = cmdDiscount.Tag
            '2008/11/5改可選取要優惠快速菜單
            If fmDiscountType.CalcDiscount03(msAreaNo, msTblName, miTblSeq, lvOrderAmtTTL, lvServiceTTL, lvPromoAmt, lvPromoType, fgTmp, 0) = False Then Exit Function
            ' Runs only if CalcDiscount03 returned True; a False result exits before any discount
            ' label changes. The promo type is kept in cmdDiscount.Tag so the next call starts
            ' from it.
            cmdDiscount.Tag = lvPromoType
            lblDiscount.Tag = lvPromoAmt
            If lvPromoAmt = 0 Then
                lblDiscount.Text = ""
            Else
                lblDiscount.Text = Format(lvPromoAmt, gAmtFmt)
            End If
            ' Called after lblDiscount.Tag is set so the recalculation sees the new discount;
            ' lvDiscount then carries the same amount to fmCheck.
            CalcCheckAmt()
            lvDiscount = lvPromoAmt
        End If
        Dim lvBNo As String : lvBNo = ""
        lvSure = "是否輸入統編?"
        If frmSure.ShowMsg(lvSure, "", True) Then
' Retry loop: a wrong length or all zeros lets the user re-enter or jump to SkipBNo, leaving lvBNo
' empty. For example, "1234567" has 7 characters and fails the length test.
GetBNo:
            frmNumKey.ShowInput(lvKeyIn, "統一編號", "")
            If lvKeyIn.Length <> 8 Then
                lvSure = _T("必需輸入8碼數字,是否重新輸入?", "")
                If frmSure.ShowMsg(lvSure, "", True) Then GoTo GetBNo Else GoTo SkipBNo
            End If
            If lvKeyIn = "00000000" Then
                lvSure = _T("統編號檢查錯誤:" & lvKeyIn & "是否重新輸入?", "")
                If frmSure.ShowMsg(lvSure, "", True) Then GoTo GetBNo Else GoTo SkipBNo
            End If
            ' If CheckBNo fails and the user declines re-entry, there is no jump to SkipBNo, so
            ' execution falls through and the number is still stored.
            If Not CheckBNo(lvKeyIn) Then
                lvSure = _T("統編號檢查錯誤:" & lvKeyIn & "是否重新輸入?", "")
                If frmSure.ShowMsg(lvSure, "", True) Then GoTo GetBNo
            End If
            Dim vL1 As String, vL2 As String, vL3 As String
            lblInvBNo.Text = lvKeyIn
            lvBNo = lblInvBNo.Text
            ' The three SCREEN types show the total and the tax ID on fmCustDisp; LED8N shows
            ' nothing; any other type sends only the tax ID line through DispCD.
            vL1 = "" : vL2 = "" : vL3 = ""
            '有要輸入統編才要顯示客顯
            Select Case gvCDType
                Case "SCREEN"
                    vL1 = _T("合計", "") & ":" & lblCheckAmt.Text
                    vL2 = _T("統一編號: ", "") & lblInvBNo.Text
                    fmCustDisp.ShowMsg(vL1, vL2, vL3)
                Case "SCREEN2"
                    vL1 = _T("合計", "") & ":" & lblCheckAmt.Text
                    vL2 = _T("統一編號: ", "") & lblInvBNo.Text
                    fmCustDisp.ShowMsg(vL1, vL2, vL3)
                Case "SCREENFS"
                    vL1 = _T("合計", "") & ":" & lblCheckAmt.Text
                    vL2 = _T("統一編號: ", "") & lblInvBNo.Text
                    fmCustDisp.ShowMsg(vL1, vL2, vL3)
                Case "LED8N"
                Case Else
                    vL2 = IDMsg("B/No", "", "", "") & ": " & lblInvBNo.Text
                    Call DispCD(gvCDType, gvCDPort, vL1, vL2, vL3)
            End Select
        End If
SkipBNo:

        Dim lvCarrierCode As String : lvCarrierCode = ""
        lvSure = "是否輸入載具號碼?"
        If gvInvE = "Y" Then
            If frmSure.ShowMsg(lvSure, "", True) Then
                ' A cancelled carrier form has its fields cleared, so values from an earlier use
                ' are not passed on.
                If Not fmInvE.ShowForm() Then
                    fmInvE.txtCarrierCode.Text = ""
                    fmInvE.mvCarrierType = ""
                    fmInvE.txtLoveCode.Text = ""
                    fmInvE.txtInvAmt.Text = ""
                End If
                lvCarrierCode = fmInvE.txtCarrierCode.Text
                ' A non-empty love code replaces the carrier code in the single value sent to
                ' fmCheck.
                If fmInvE.txtLoveCode.Text <> "" Then
                    lvCarrierCode = fmInvE.txtLoveCode.Text
                End If
            End If
        End If
        lvPayType = ""
        lvSure = "請選擇付款方式"
        frmMsg.ShowMsg(lvSure, "", False) '請選擇付款方式
        lvCheckAmt = CDec(lblCheckAmt.Tag)
        ' The row with an empty code means cash; codes 1 to 8 map to the captions of cmdPayAmt1 to
        ' cmdPayAmt8, and the code comes back in lvPayID.
        lfrmCombo = New frmCombo
        With lfrmCombo.fgCode
            .AddItem(_T("", "") & vbTab & _T("現金", ""))
            .AddItem(_T("1", "") & vbTab & _T(cmdPayAmt1.Text, ""))
            .AddItem(_T("2", "") & vbTab & _T(cmdPayAmt2.Text, ""))
            .AddItem(_T("3", "") & vbTab & _T(cmdPayAmt3.Text, ""))
            .AddItem(_T("4", "") & vbTab & _T(cmdPayAmt4.Text, ""))
            .AddItem(_T("5", "") & vbTab & _T(cmdPayAmt5.Text, ""))
            .AddItem(_T("6", "") & vbTab & _T(cmdPayAmt6.Text, ""))
            .AddItem(_T("7", "") & vbTab & _T(cmdPayAmt7.Text, ""))
            .AddItem(_T("8", "") & vbTab & _T(cmdPayAmt8.Text, ""))
        End With
        If Not lfrmCombo.SelectItem(lvPayID, lvPayType, "", "") Then
            Exit Function
        End If

        ' Only the cash label is cleared here; lblPayAmt1 to 8 keep earlier values unless
        ' re-selected.
        lblCashAmt.Text = "" : lblCashAmt.Tag = 0
        ' The whole check amount goes to the one chosen tender. For example, picking "3" on a 500
        ' check sets lblPayAmt3.Tag to 500.
        If lvPayID = "" Then            '現金
            lblCashAmt.Tag = Val(lvCheckAmt)
            lblCashAmt.Text = Format(lblCashAmt.Tag, gAmtFmt)
        ElseIf lvPayID = "1" Then
            lblPayAmt1.Tag = Val(lvCheckAmt)
            lblPayAmt1.Text = Format(lblPayAmt1.Tag, gAmtFmt)
        ElseIf lvPayID = "2" Then
            lblPayAmt2.Tag = Val(lvCheckAmt)
            lblPayAmt2.Text = Format(lblPayAmt2.Tag, gAmtFmt)
        ElseIf lvPayID = "3" Then
            lblPayAmt3.Tag = Val(lvCheckAmt)
            lblPayAmt3.Text = Format(lblPayAmt3.Tag, gAmtFmt)
        ElseIf lvPayID = "4" Then
            lblPayAmt4.Tag = Val(lvCheckAmt)
            lblPayAmt4.Text = Format(lblPayAmt4.Tag, gAmtFmt)
        ElseIf lvPayID = "5" Then
            lblPayAmt5.Tag = Val(lvCheckAmt)
            lblPayAmt5.Text = Format(lblPayAmt5.Tag, gAmtFmt)
        ElseIf lvPayID = "6" Then
            lblPayAmt6.Tag = Val(lvCheckAmt)
            lblPayAmt6.Text = Format(lblPayAmt6.Tag, gAmtFmt)
        ElseIf lvPayID = "7" Then
            lblPayAmt7.Tag = Val(lvCheckAmt)
            lblPayAmt7.Text = Format(lblPayAmt7.Tag, gAmtFmt)
        ElseIf lvPayID = "8" Then
            lblPayAmt8.Tag = Val(lvCheckAmt)
            lblPayAmt8.Text = Format(lblPayAmt8.Tag, gAmtFmt)
        End If
        If Not fmCheck.ShowForm(lvPayType, lvCheckAmt, lvDiscount, lvBNo, lvCarrierCode) Then Exit Function
        GetCheck = True
ExitHandler:
        On Error Resume Next
        Exit Function
ErrorHandler:
        Call ErrorProc("GetCheck") : GoTo ExitHandler
    End Function

    ''' <summary>
    ''' Returns True once the labels are set. A missing check number is not an error: all three
    ''' values stay 0 and their labels go blank.
    ''' </summary>
    Private Function getCheckData(ByVal psCheckNo As String) As Boolean
        On Error GoTo ErrorHandler
        Dim lvService As Decimal, lvDiscount As Decimal, lvTax As Decimal
        Dim lvRs As FitsRS
        getCheckData = False
        lvService = 0 : lvDiscount = 0 : lvTax = 0
        '撈帳單資料
        vSQL = "Select * From OCHECK"
        ' QuotStr quotes the check number before it is joined into the SQL text.
        vSQL = vSQL & " WHERE CheckNo = " & QuotStr(psCheckNo, False)
        lvRs = goFC.Execute(vSQL, 0)
        If Not lvRs.EOF Then
            lvService = lvRs("Service") : lvDiscount = lvRs("Discount") : lvTax = lvRs("Tax")
        End If
        lblService.Tag = lvService
        ' A zero Tag shows as blank text, the same way discount and tax are shown below.
        If lblService.Tag = 0 Then
            lblService.Text = ""
        Else
            lblService.Text = FormatFS(lblService.Tag, gAmtFmt)
        End If
        lblDiscount.Tag = lvDiscount
        If lvDiscount = 0 Then
            lblDiscount.Text = ""
        Else
            lblDiscount.Text = Format(lvDiscount, gAmtFmt)
            ' Remark is read only when a discount exists, so no field is read when no row was
            ' found, since the discount is then 0. It restores the promo type that GetCheck passes
            ' to CalcDiscount03.
            cmdDiscount.Tag = lvRs("Remark")
        End If
        lblTax.Tag = lvTax
        If lvTax = 0 Then
            lblTax.Text = ""
        Else
            lblTax.Text = Format(lvTax, gAmtFmt)
        End If
        getCheckData = True
ExitHandler:
        On Error Resume Next
        Exit Function
ErrorHandler:
        Call ErrorProc(gPOSID & "_getCheckData") : GoTo ExitHandler
    End Function

End Class
