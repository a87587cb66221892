' Handles clicks on the query form's grids and buttons. Clicking a row in fgVCardLog, fg1 or fg2
' stores that row's check number in mvCheckNo and shows it in lblMsg. The void button reads the
' selected fgVCardLog row and checks that it is a nonzero payment whose pay ID starts with LPAY or
' CKLP. It then sends a refund through ProcCTK, reloads the grid for gOPDate and reselects the row
' matching mvCheckNo. When the LinePayVoidCheck parameter is "Y", a successful refund is followed
' by VoidTxn on the same check.
Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

    Private Sub cmdVoidLinePay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVoidLinePay.Click
        Dim vu As bmCTK.UDT_CTK
        Dim vCheckBANK As Boolean
        Dim vCheckDB As FitsRS
        Dim vRow As Integer
        Dim vUse As String

        Dim vCheckNo As String
        Dim vTKAMT As Decimal
        Dim vTKAP As String
        Dim vPayID As String
        Dim vTKNo As String
        Dim vRNo As String
        Dim vPOSID As String
        Dim vBtnText As String

        On Error GoTo ErrHandler
        vRow = fgVCardLog.Row
        ' Row 0 is the header, so any row outside 1 to Rows-1 means no data row is selected.
        If vRow < 1 Or vRow > fgVCardLog.Rows - 1 Then
            GoTo ExitHandler
        End If
        ' The button stays hidden while the refund runs so it cannot be clicked twice; ExitHandler
        ' shows it again on every way out, including after an error.
        cmdVoidLinePay.Visible = False
        DoEvents()

        ' Columns read here: 1 is the check number, 2 the record type, 3 the ticket number, 4 the
        ' amount, 6 the POS ID and 8 the pay ID.
        vPayID = fgVCardLog(vRow, 8)
        vTKNo = fgVCardLog(vRow, 3)
        vRNo = fgVCardLog(vRow, 2)
        vTKAMT = Val(fgVCardLog(vRow, 4))
        vCheckNo = fgVCardLog(vRow, 1)
        vPOSID = fgVCardLog(vRow, 6)

        '20190719
        vUse = FitsDB.goFC.Param("LinePayVoidCheck", "")
        ' The POS check runs only when both the parameter and gvUseInvE are "Y"; a False result
        ' stops before any request is sent.
        If vUse = "Y" And gvUseInvE = "Y" Then
            If InvE_CheckPOSID(vPOSID) = False Then GoTo ExitHandler
        End If
        vCheckBANK = False
        ' Any matching PayType code switches the request to the CKLP format set below.
        bmADODB.vSQL = "Select * from xxCode Where CodeType = 'PayType' and (  Dscp = 'LINECK' or Dscp = '創科支付' ) "
        vCheckDB = FitsDB.goFC.ExecuteSet(bmADODB.vSQL)
        If Not vCheckDB.EOF Then
            vCheckBANK = True
        End If
        ' Only these customer codes get a confirmation prompt showing the check number and amount.
        If gvCustApp = "DRADAVEX" Or gvCustApp = "UCC" Or gvCustApp = "XCLA" Then
            vBtnText = "單號:" & vCheckNo & vbCrLf & "金額:" & vTKAMT
            vBtnText = vBtnText & "確定要退款?"
            If Not frmSure.ShowMsg(vBtnText, "", True) Then GoTo ExitHandler
        End If
        ' Only pay IDs beginning with LPAY or CKLP, in any case, pass; anything else shows a
        ' message and stops.
        Select Case UCase(LeftFS(vPayID, 4))
            Case "LPAY"
            Case "CKLP"
            Case Else
                vMsg = "並非LinePay交易"
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitHandler
        End Select

        If UCase(vRNo) <> "PAYMENT" Then
            vMsg = "並非付款交易"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHandler
        End If

        If vTKAMT = 0 Then
            vMsg = "退款金額為零"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHandler
        End If

        ' The request text is "ticket,amount" for LPAY, for example T001,150; with CKLP the order
        ' flips to 150,T001.
        vu.TKAPID = "LPAY"
        vu.TxnType = "REFUND"
        vu.CTK_Request = vTKNo & "," & CStr(vTKAMT)
        vu.TxnAmt = CStr(vTKAMT)
        vu.TKNo = vTKNo
        vu.CheckNo = vCheckNo
        If vCheckBANK = True Then
            vu.TKAPID = "CKLP"
            vu.CTK_Request = CStr(vTKAMT) & "," & vTKNo
        End If

        ' On failure the error text from vu is shown and the grid is not reloaded.
        If Not ProcCTK(vu, False) Then
            vMsg = vu.ErrorMsg
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHandler
        End If
        bmADODB.vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
        bmADODB.vSQL = bmADODB.vSQL & "    TxnAmt, TxnPoint,"
        bmADODB.vSQL = bmADODB.vSQL & "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
        bmADODB.vSQL = bmADODB.vSQL & " From VCardLog "
        bmADODB.vSQL = bmADODB.vSQL & "   Where TxnDate = " & QuotDate(gOPDate, "")
        bmADODB.vSQL = bmADODB.vSQL & "   Order By RNo "
        ' Reloading replaces every row, so the previous selection is restored below by check
        ' number.
        FGLoad(fgVCardLog, bmADODB.vSQL)
        '1090323
        If Len(mvCheckNo) > 6 Then
            vRow = fgVCardLog.FindRow(mvCheckNo, 0, 1)
            If vRow > 0 Then
                fgVCardLog.Row = vRow
                fgVCardLog.TopRow = fgVCardLog.Row
            End If
        End If
        ' Under XCLA the user may decline the void; that choice is logged and the check stays
        ' open, even though the refund has already been sent.
        If vUse = "Y" Then
            If gvCustApp = "XCLA" Then
                vBtnText = "帳單號:" & vCheckNo & " 金額:" & vTKAMT & vbCrLf
                vBtnText = vBtnText & "是否一併作廢?"
                If Not frmSure.ShowMsg(vBtnText, "", True) Then
                    WriteLog(gPOSID & "_LinePay退款,取消作廢帳單:" & vCheckNo)
                    GoTo ExitHandler
                End If
            End If
            VoidTxn(vCheckNo)
        End If
ExitHandler:
        On Error Resume Next
        cmdVoidLinePay.Visible = True
        Exit Sub

ErrHandler:
        ErrorProc("fmOPQuery_cmdVoidLinePay_Click")
        Resume ExitHandler
    End Sub

    Private Sub fgVCardLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgVCardLog.Click
        Dim i

        On Error GoTo ErrHandler
        i = fgVCardLog.Row

        If i > 0 Then
            ' Column 1 of this grid holds the check number; fg1 uses column 3 and fg2 column 7 for
            ' the same value.
            mvCheckNo = fgVCardLog(CInt(i), 1)
            vMsg = _T("結帳單號:", "") & mvCheckNo
            lblMsg.Text = vMsg
        End If
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrHandler:
        ErrorProc("fmOPQuery_fgVCardLog_Click")
        Resume ExitHandler
    End Sub

    Private Sub fg1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg1.Click
        On Error GoTo ErrHandler
        ' A grid with one row holds only the header.
        If fg1.Rows <= 1 Then Exit Sub
        If fg1.Row < 1 Then Exit Sub

        mvCheckNo = fg1(fg1.Row, 3)
        vMsg = _T("結帳單號:", "") & mvCheckNo
        lblMsg.Text = vMsg
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrHandler:
        ErrorProc("fmOPQuery_fg1_Click")
        Resume ExitHandler
    End Sub

    Private Sub fg2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fg2.Click
        Dim i

        On Error GoTo ErrHandler
        i = fg2.Row
        If i > 0 Then
            mvCheckNo = fg2(CInt(i), 7)
            ' A blank check number leaves lblMsg unchanged, but mvCheckNo is still overwritten
            ' with the blank value.
            If mvCheckNo <> "" Then
                vMsg = _T("結帳單號:", "") & mvCheckNo
                lblMsg.Text = vMsg
            End If
        End If
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrHandler:
        ErrorProc("fmOPQuery_fg2_Click")
        Resume ExitHandler
    End Sub

    Private Sub lblMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMsg.Click
        lblMsg.Text = ""
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        On Error GoTo ErrHandler
        ' Errors raised by the report go to ErrorProc instead of the caller.
        PrintCurDayRpt()
ExitHandler:
        On Error Resume Next
        Exit Sub
ErrHandler:
        ErrorProc("cmdPrint_Click")
        Resume ExitHandler

    End Sub
End Class
