' Two click handlers on the query form reverse the transaction selected in the fgVCardLog grid.
' One cancels a LINE ticket redemption and the other refunds an IPASS payment; both go through
' bmCTK.ProcCTK. Each handler hides its button and reads the selected row. It rejects rows already
' marked 已沖正, sends the request, then stamps that marker on the VCardLog record. It ends by
' reloading the grid with all of gOPDate's records. The ExitSub label always makes the button
' visible again, including after an error.
Imports ADODB
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form


    Private Sub cmdVoidTK_Click(sender As System.Object, e As System.EventArgs) _
            Handles cmdVoidTK.Click
        On Error GoTo ErrHndl
        Dim sMsg$, sItem$
        Dim lvRNo As Decimal
        Dim vRow As Integer
        Dim avCTK As bmCTK.UDT_CTK
        avCTK = New bmCTK.UDT_CTK

        vRow = fgVCardLog.Row
        ' Row 0 is the grid's header, so only data rows 1 through Rows - 1 are accepted.
        If vRow < 1 Or vRow > fgVCardLog.Rows - 1 Then GoTo ExitSub

        cmdVoidTK.Visible = False
        bmBase.DoEvents()

        Dim t_clsVC As New VCardLog
        Dim svTel$, svTxnDate$, svTxnDateTime$, sTxnDate$
        Dim sTxnKind$, sTxnDesc$
        svTel = fgVCardLog.Item(vRow, 3)
        svTxnDate = fgVCardLog.Item(vRow, 2)
        sTxnDesc = fgVCardLog.Item(vRow, 8)
        sTxnKind = fgVCardLog.Item(vRow, 6)        'POSID 儲放 台新時, IPASS 的交易別
        sItem = fgVCardLog.Item(vRow, 1)
        lvRNo = fgVCardLog.Item(vRow, 0)

        If sTxnKind = "已沖正" Then
            sMsg = "該筆資料已沖正,請重新選擇"
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ExitSub
        End If
        ' Only descriptions whose four-character prefix from bmBase.LeftFS is LNTK are supported,
        ' and only when column 2 holds the LINE redemption type.
        Select Case bmBase.LeftFS(sTxnDesc, 4)
            Case "LNTK"
                Select Case svTxnDate
                    Case "Line購券核銷"
                        ' Mid from position 6 drops the five-character prefix, so a description
                        ' like "LNTK,X99" yields the ticket item "X99".
                        sItem = Mid(sTxnDesc, 6)
                        svTxnDateTime = bmBase.FormatFS(Date.Now, "yyMMddHHmmss") & svTel
                        sTxnDate = bmBase.FormatFS(gOPDate, "yyyyMMdd")
                        avCTK.TKAPID = "LNTK"
                        avCTK.TxnType = "TKREDEEM"
                        ' TKNo is comma-joined: the operating date as yyyyMMdd, a fresh
                        ' yyMMddHHmmss timestamp with the column-3 value appended, and the ticket
                        ' item.
                        avCTK.TKNo = sTxnDate & "," & svTxnDateTime & "," & sItem
                        If Not bmCTK.ProcCTK(avCTK, False) Then
                            sMsg = "取消核銷失敗:" & avCTK.ErrorMsg
                            frmMsg.ShowMsg(sMsg, "", False)
                            GoTo ExitSub
                        End If
                    Case Else
                        sMsg = "非支援的沖正交易!"
                        frmMsg.ShowMsg(sMsg, "", False)
                        GoTo ExitSub
                End Select

            Case Else
                sMsg = "非支援的沖正交易!"
                frmMsg.ShowMsg(sMsg, "", False)
                GoTo ExitSub
        End Select

        ' The success message appears before the update. If the UPDATE or reload raises an error,
        ' ErrHndl reports it after the redemption has already been cancelled.
        sMsg = "取消核銷成功"
        frmMsg.ShowMsg(sMsg, "", False)

        bmADODB.vSQL = "UPDATE VCardLog set POSID = '已沖正'"
        bmADODB.vSQL &= " WHERE rno = " & lvRNo
        FitsDB.goFC.Execute(bmADODB.vSQL, 0)

        bmADODB.vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
        bmADODB.vSQL &= "    TxnAmt, TxnPoint,"
        bmADODB.vSQL &= "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
        bmADODB.vSQL &= " From VCardLog "
        bmADODB.vSQL &= "   Where TxnDate = " & bmBase.QuotDate(gOPDate, "")
        bmADODB.vSQL &= "   Order By RNo "
        GridFunc.FGLoad(fgVCardLog, bmADODB.vSQL)

        '有指定序號時則將遊標對向並反藍
        If Len(mvCheckNo) > 6 Then
            ' Runs only when mvCheckNo is longer than six characters. It searches column 1 from
            ' row 0, and vRow > 0 skips both a not-found result and the header. The matching row
            ' is then selected and scrolled to the top.
            vRow = fgVCardLog.FindRow(mvCheckNo, 0, 1)
            If vRow > 0 Then
                fgVCardLog.Row = vRow
                fgVCardLog.TopRow = fgVCardLog.Row
            End If
        End If


ExitSub:
        ' Errors while restoring the button are ignored, so the cleanup cannot jump back into
        ' ErrHndl.
        On Error Resume Next
        cmdVoidTK.Visible = True
        Exit Sub
ErrHndl:
        bmBase.ErrorProc("fmOPQuery_cmdVoidTK_Click")
        ' Resuming at ExitSub ensures the button is shown again after any error.
        Resume ExitSub
    End Sub

    Private Sub cmdVoidIPASS_Click(sender As Object, e As System.EventArgs) _
    Handles cmdVoidIPASS.Click
        On Error GoTo ErrHndl
        Dim lvRNo, lvAmt As Decimal
        Dim vRow As Integer
        Dim sMsg$, sItem$, sTxnDesc$, sKind$, sType$, sCTK_Request$, sTxnKind$
        Dim avCTK As New bmCTK.UDT_CTK

        vRow = fgVCardLog.Row
        If vRow < 1 Or vRow > fgVCardLog.Rows - 1 Then GoTo ExitSub

        sender.Visible = False
        bmBase.DoEvents()
        sTxnDesc = fgVCardLog.Item(vRow, 8)
        sItem = fgVCardLog.Item(vRow, 3)
        sKind = fgVCardLog.Item(vRow, 2)
        lvAmt = Val(fgVCardLog.Item(vRow, 4))
        sType = fgVCardLog.Item(vRow, 1)
        lvRNo = fgVCardLog.Item(vRow, 0)
        sTxnKind = fgVCardLog.Item(vRow, 7)
        If Mid(sTxnDesc, 1, 4) <> "PASS" Then
            sMsg = "並非IPASSMONEY_付款交易, 請重新選擇"
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ExitSub
        End If

        If sTxnKind = "已沖正" Then
            vMsg = "該筆資料已沖正,請重新選擇"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitSub
        End If
        '零元不能做退貨
        If lvAmt = 0 Then
            sMsg = "退款金額為零"
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ExitSub
        End If
        sMsg = "單號:" & sType & vbCrLf
        sMsg = sMsg & "金額:" & lvAmt & vbCrLf
        sMsg = sMsg & "確定要發動沖銷?"
        '2014/02/25 改: =>使用原Modal語法.
        If Not frmSure.ShowMsg(sMsg, "", True) Then GoTo ExitSub


        ' The request text sent with the refund is the description after its five-character "PASS"
        ' prefix.
        sCTK_Request = Mid(sTxnDesc, 6)

        '結帳IPASS
        avCTK.TKAPID = "PASS"
        avCTK.TxnType = "REFUND"
        avCTK.TxnAmt = lvAmt
        ' Column 1's value, shown to the user as the order number, becomes the refund's CheckNo.
        avCTK.CheckNo = sType
        avCTK.CTK_Request = sCTK_Request
        If Not bmCTK.ProcCTK(avCTK, False) Then
            sMsg = avCTK.ErrorMsg
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ExitSub
        End If

        bmADODB.vSQL = "UPDATE VCardLog set UserID = '已沖正'"
        bmADODB.vSQL &= " WHERE rno = " & lvRNo
        FitsDB.goFC.Execute(bmADODB.vSQL, 0)

        bmADODB.vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
        bmADODB.vSQL &= "    TxnAmt, TxnPoint,"
        bmADODB.vSQL &= "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
        bmADODB.vSQL &= " From VCardLog "
        bmADODB.vSQL &= "   Where TxnDate = " & bmBase.QuotDate(gOPDate, "")
        bmADODB.vSQL &= "   Order By RNo "
        GridFunc.FGLoad(fgVCardLog, bmADODB.vSQL)


ExitSub:
        On Error Resume Next
        sender.visible = True
        Exit Sub
ErrHndl:
        bmBase.ErrorProc("fmOPQuery_mdVoidIPASS_Click")
        Resume ExitSub
    End Sub

End Class
