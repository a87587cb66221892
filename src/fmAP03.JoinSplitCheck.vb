' Moves a table's open amount to another table's order, splits the current order, and checks the
' grid's tax-difference rows. Joining computes the current table's net total. It posts that total
' as a positive item line and a header increase on the chosen target's open order, and as a
' matching negative line and decrease on the current order. It then writes or updates the check
' record and releases a seating on the current table. Splitting asks for a part count and passes
' the current order to the split form. Both actions refuse to run while mbInvVoidMode is set.
Imports ADODB
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Private Sub cmdJoinCheck_Click(sender As System.Object, e As System.EventArgs) Handles cmdJoinCheck.Click
        Dim liCheckSeq As Integer
        Dim lsTblName As String
        Dim liTblSeq As Integer
        Dim liPicNo As Integer
        Dim liListNo As Integer
        On Error GoTo ErrHandler
        Dim llService, llCheckAmt As Decimal
        Dim loOrderH As FitsRS
        Dim lsSql As String
        Dim lsOrderPID As String
        Dim lsMsg As String
        Dim lsCheckNo As String
        Dim loOrderI As ORDERI
        Dim lsBillTime As String
        If mbInvVoidMode Then
            lsMsg = _T("發票重開模式不下能執行")
            frmMsg.ShowMsg(lsMsg, "")
            GoTo ExitSub
        End If
        ' Hiding the button blocks a second click during the join; the ExitSub block shows it
        ' again on every exit path.
        cmdJoinCheck.Visible = False

        Dim fm = fmSelectTBL
        If Not fm.ShowSelect(liPicNo, liListNo, lsTblName, liTblSeq) Then
            GoTo ExitSub
        End If
        ' A sequence of zero or less marks a reserved or empty table, which has no open order to
        ' merge into.
        If liTblSeq <= 0 Then
            lsMsg = _T("不能換到訂位桌/空桌")
            frmMsg.ShowMsg(lsMsg, "")
            GoTo ExitSub
        End If

        If lsTblName = _T("補帳") Then
            lsMsg = _T("不能併到[補帳]桌.")
            frmMsg.ShowMsg(lsMsg, "")
            GoTo ExitSub
        End If

        ' Only names are compared, so any other sequence at the same table is refused too.
        If lsTblName = msTblName Then
            lsMsg = _T("不能併到同桌")
            frmMsg.ShowMsg(lsMsg, "")
            GoTo ExitSub
        End If

        ' Order IDs join the table name and sequence with a hyphen, e.g. table A5 sequence 2 gives
        ' "A5-2"; the current order's ID is built the same way from msTblName and miTblSeq.
        lsOrderPID = lsTblName & "-" & liTblSeq
        WriteLog("cmdJoinCheck:" & lsOrderPID)
        vSQL = "Select CheckNo From OrderH "
        vSQL = vSQL & " Where OrderPID = " & QuotStr(lsOrderPID)
        vSQL = vSQL & "   AND OPDate is NULL "
        loOrderH = goFC.Execute(vSQL)
        ' If no open header exists the join still proceeds; only a target that already carries a
        ' check number is refused.
        If Not loOrderH.EOF Then
            lsCheckNo = loOrderH("CheckNo") & ""
            If lsCheckNo <> "" Then
                lsMsg = lsOrderPID & _T("已印過帳單") & vbCrLf
                lsMsg = lsMsg & _T("請先取消帳單:") & lsCheckNo
                frmMsg.ShowMsg(lsMsg, "")
                GoTo ExitSub
            End If
        End If

        Dim loCheck As New OCHECK
        ' A non-empty cmdCheck.Tag holds a check number already issued for this order, so it is
        ' reused and the record is updated below instead of inserted.
        If cmdCheck.Tag = "" Then
            If Not getNextCheckNo(loCheck.CheckNo, liCheckSeq) Then
                GoTo ExitSub
            End If
        Else
            loCheck.CheckNo = cmdCheck.Tag
        End If
        lsBillTime = Format$(Now, "HH:mm")
        loCheck.BillTime = lsBillTime
        loCheck.CheckDate = gOPDate
        loCheck.VIPNO = lblVipNo.Text
        loCheck.CustTotal = cmdCustTotal.Tag
        loCheck.CustCount01 = mvCustCount01
        loCheck.CustCount02 = mvCustCount02
        loCheck.CustCount03 = mvCustCount03
        loCheck.CustCount04 = mvCustCount04
        loCheck.OrderAmt = lblOrderAmt.Tag
        loCheck.Discount = lblDiscount.Tag
        loCheck.Service = lblService.Tag


        ' llService is the net amount moved: order minus discount plus service, e.g. 1000 - 100 +
        ' 90 = 990.
        llService = (loCheck.OrderAmt - loCheck.Discount) + loCheck.Service

        '本單不結帳, 結待結金額要扣稅/服務費
        loCheck.OrderAmt = loCheck.OrderAmt - llService


        ' After the subtraction the check's OrderAmt equals Discount minus Service (1000 - 990 =
        ' 10 in the example), and every payment field is zeroed.
        loCheck.Remark = ""
        loCheck.CustNo = ""
        loCheck.CheckAmt = 0
        loCheck.PayType = ""
        loCheck.CashAmt = 0
        loCheck.PayAmt1 = 0
        loCheck.PayAmt2 = 0
        loCheck.PayAmt3 = 0
        loCheck.PayAmt4 = 0
        loCheck.UserID = gUserID
        loCheck.POSID = gPOSID
        loCheck.StoreID = gStoreID



        loOrderI = New ORDERI
        loOrderI.OrderPID = lsOrderPID
        loOrderI.TblName = lsTblName
        loOrderI.TblSeq = liTblSeq
        ' The target gets one line of quantity 1 whose price and amount both equal the moved
        ' total; Remark records the source order ID.
        loOrderI.Price = llService
        loOrderI.Amt = loOrderI.Price
        loOrderI.Remark = msTblName & "-" & miTblSeq
        loOrderI.OrderDate = gOPDate
        loOrderI.POSID = gPOSID
        loOrderI.OrderUserID = gUserID
        loOrderI.StoreID = gStoreID
        loOrderI.OrderTime = Date.Now.ToString("HH:mm:ss")
        loOrderI.ListNo = 1
        loOrderI.TypeNo = 199
        loOrderI.ItemName = _T("併桌結帳")
        loOrderI.ItemCode = ""
        loOrderI.ItemType = "NS"
        loOrderI.Qty = 1
        loOrderI.PriceType = ""
        loOrderI.PriceCap = ""
        loOrderI.KPort = ""
        loOrderI.RefKPType = "NI"
        loOrderI.DelMark = ""
        loOrderI.ServType = ""  '要清空, 不然會影響pd
        If Not loOrderI.AddNew(goFC) Then
            lsMsg = _T("新增點單明細失敗")
            frmMsg.ShowMsg(lsMsg, "")
            GoTo ExitSub
        End If


        vSQL = "UPDATE ORDERH SET "
        ' The target header rises by the same amount as the new line, keeping header and lines in
        ' step; the source update below mirrors this with a decrease.
        vSQL = vSQL & "  OrderAmt = OrderAmt + " & llService
        vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
        vSQL = vSQL & " Where OrderPID = " & QuotStr(lsOrderPID)
        vSQL = vSQL & "   AND OPDate is NULL "
        goFC.Execute(vSQL)

        '=====原桌==========

        loOrderI.OrderPID = msTblName & "-" & miTblSeq
        ' The same ORDERI object is reused for the source order, so fields not reset here (ListNo,
        ' TypeNo, ItemType, Qty, dates, user) carry over from the target line.
        loOrderI.TblName = msTblName
        loOrderI.ItemName = loOrderI.ItemName & "-" & _T("轉出")
        loOrderI.TblSeq = miTblSeq
        ' The negative price cancels the moved total on the source, e.g. -990, and Remark now
        ' points at the target order ID.
        loOrderI.Price = llService * -1
        loOrderI.Amt = loOrderI.Price
        loOrderI.Remark = lsOrderPID
        loOrderI.RefKPType = ""
        If Not loOrderI.AddNew(goFC) Then
            lsMsg = _T("新增點單明細失敗")
            frmMsg.ShowMsg(lsMsg, "")
            GoTo ExitSub
        End If


        vSQL = "UPDATE ORDERH SET "
        vSQL = vSQL & "  OrderAmt = OrderAmt - " & llService
        vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
        vSQL = vSQL & " Where OrderPID = " & QuotStr(loOrderI.OrderPID)
        vSQL = vSQL & "   AND OPDate is NULL "
        goFC.Execute(vSQL)


        '========單頭====================
        If Not UpdateOrderCheckNo(loCheck.CheckNo, loCheck.BillTime) Then
            Call WriteAPLog(App.EXEName, "cmdJoinCheck", "UpdateOrderCheckNo Error")
            GoTo ExitSub
        End If


        ' A new check is inserted only when no number was issued before; otherwise the open check
        ' gets the new bill time and OrderAmt, and its payments are cleared.
        If cmdCheck.Tag = "" Then
            If Not loCheck.AddNew(goFC) Then
                lsMsg = _T("新增帳單失敗")
                frmMsg.ShowMsg(lsMsg, "")
                GoTo ExitSub
            End If
        Else
            vSQL = "UPDATE OCHECK SET "
            vSQL = vSQL & " billTime = " & QuotStr(loCheck.BillTime)
            vSQL = vSQL & " , OrderAmt = " & loCheck.OrderAmt
            vSQL = vSQL & " , CheckAmt = 0 , PayType = '' "
            vSQL = vSQL & " , CashAmt = 0 "
            vSQL = vSQL & " , PayAmt1 = 0, PayAmt2 = 0, PayAmt3 = 0, PayAmt4 = 0 "
            vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
            vSQL = vSQL & " Where CheckNo = " & QuotStr(loCheck.CheckNo)
            vSQL = vSQL & "   AND OPDate is NULL "
            goFC.Execute(vSQL)
        End If

        vSQL = "UPDATE TBLINFO SET "
        ' One seating is released on the source table and its room price and misc fee sums are
        ' reset; the filter uses the table name only.
        vSQL = vSQL & " SeqCount =  (SeqCount - 1) , RoomPriceS = 0 , MiscFeeS = 0 "
        vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
        vSQL = vSQL & " Where TblName = " & QuotStr(msTblName)
        goFC.Execute(vSQL)

        lsMsg = loCheck.CheckNo & "/" & msTblName & "-" & miTblSeq & "=>" & lsOrderPID
        Call WriteAPLog(App.EXEName, _T("併桌結帳"), lsMsg)
        WriteLog(gPOSID & ":" & _T("併桌結帳=>") & lsMsg)

        lsMsg = msTblName & "的待結金額已併入=>" & lsTblName

        frmMsg.ShowMsg(lsMsg, "")

        fmTblInfo.ClearTblStatus(msTblName)
        ClearWorkData()
        Me.Hide()
ExitSub:
        ' Success, early exits and the error handler all reach here, and errors are ignored, so
        ' the button and form are always re-enabled.
        On Error Resume Next
        cmdJoinCheck.Visible = True

        Me.Enabled = True

        Exit Sub
ErrHandler:
        ErrorProc(gPOSID & "_cmdJoinCheck_Click")
        Resume ExitSub

    End Sub
    Private Sub cmdSplitCheck_Click(sender As System.Object, e As System.EventArgs) Handles cmdSplitCheck.Click
        Dim lsKey As String
        On Error GoTo ErrHandler

        Dim lsMsg As String
        Dim liParts As Integer
        If mbInvVoidMode Then
            lsMsg = _T("發票重開模式不下能執行")
            frmMsg.ShowMsg(lsMsg, "")
            Exit Sub
        End If


        If Not frmNumKey.ShowInput(lsKey, _T("請輸入要拆番數"), "") Then GoTo ExitSub
        ' ValFS turns the typed text into the part count, which goes to the split form unchecked.
        liParts = ValFS(lsKey)

        Dim lvRoom As Decimal
        Dim lvMisc As Decimal
        Dim lsOrderPID As String
        ' The split form receives the service tag as lvRoom and the discount tag as lvMisc, along
        ' with the current order ID.
        lvRoom = lblService.Tag
        lvMisc = lblDiscount.Tag
        lsOrderPID = msTblName & "-" & miTblSeq
        ' Only a successful split clears the table status and hides this form; a cancel leaves
        ' everything unchanged.
        If Not fmSlipInvoice.ShowForm(lsOrderPID, lvRoom, lvMisc, liParts) Then
            GoTo ExitSub
        End If
        '==刷新現在的tblInfo======
        fmTblInfo.ClearTblStatus(msTblName)

        Me.Hide()
ExitSub:
        On Error Resume Next
        Exit Sub
ErrHandler:
        ErrorProc(gPOSID & "_cmdSplitCheck_Click")
        Resume ExitSub

    End Sub
    ''' <summary>
    ''' Sums column 3 of every fgTmp row from row 1 whose column 7 is "PD", returning True only when
    ''' that sum is zero or negative.
    ''' </summary>
    Private Function CheckCYT_ITEM_PD() As Boolean
        On Error GoTo ErrHandler

        Dim i, liPARTS As Integer
        Dim lsTypePD As String
        Dim lvPriceDelta As Decimal = 0
        ' Setting False first means an error, which resumes at ExitSub, also returns False.
        CheckCYT_ITEM_PD = False


        For i = 1 To fgTmp.Rows - 1
            lsTypePD = fgTmp.Item(i, 7)
            If lsTypePD = "PD" Then 'PD稅差
                lvPriceDelta = lvPriceDelta + ValFS(fgTmp.Item(i, 3))
            End If
        Next

        ' E.g. PD rows of 3 and -1 total 2, so the result is False; with no PD rows the total
        ' stays 0 and the result is True.
        If lvPriceDelta > 0 Then Exit Function

        CheckCYT_ITEM_PD = True


ExitSub:
        On Error Resume Next
        Exit Function
ErrHandler:
        ErrorProc("CheckCYT_ITEM_PD")
        Resume ExitSub

    End Function
End Class
