' Checks, saves and closes out the current order on the cashier form. cmdCheck_Click runs a chain
' of gates before it calls SaveOrderCheck: amount limits with a manager login, customer-type
' entry, member and points checks, and a re-query of each voucher through ProcAPICTK. After a
' successful save it clears the work data, the temporary store and the customer display, then
' switches back to the menu panel by the same steps SetOrderMode performs on its own. CalcForCheck
' totals the order through CheckOrderData and applies the service charge and member discount, or
' drops a stale manual discount. The routines share state through form fields and control Tags
' such as lblVipNo.Tag, lblDiscount.Tag and cmdOrder.Tag.
Imports bmBK3.bmBK3   '共用的class
Imports C1.Win.C1FlexGrid.Classic

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every refused check jumps to L1, which shows the button and enables the form again, so a
    ''' blocked checkout leaves the order as it was for correction. The form is disabled only after
    ''' the amount and customer-type checks, so a second click cannot start another checkout during
    ''' the slower checks and the save.
    ''' </summary>
    Private Sub cmdCheck_Click(sender As System.Object, e As System.EventArgs) Handles cmdCheck.Click
        On Error GoTo L2
        Dim lvCheckAmt As Decimal   '已落單的一定應收
        Dim lvMsg As String
        Dim lvCustomerTp As String
        Dim lvCustCount As Integer = 0
        Dim lvCtr As Integer
        Dim liCtr As Integer
        Dim lvCostType As String
        Dim liPelose As Integer
        Dim lvTKNo As String
        Dim liCtr3 As Integer
        Dim lsCostName As String
        Dim lsRMSG() As String
        Dim lbSaved As Boolean = False

        ' The amount is read from the label's Tag, not its text. A non-numeric Tag makes CDec
        ' raise an error, which goes through L2 to L1.
        lvCheckAmt = CDec(Me.lblCheckAmt.Tag)
        ' Limit A refuses the bill unless the group is ADMIN or CASHER; the other limit only asks
        ' for confirmation and logs it. With A at 10000 and the other at 5000, a 7000 bill only
        ' needs confirming, while 12000 from a non-admin needs a login. An ADMIN over limit A
        ' falls to the ElseIf and is only asked to confirm.
        If mvCheckAlertAmtA > 0 Then
            If lvCheckAmt > mvCheckAlertAmtA And gGrpID <> "ADMIN" Then
                ' Even after a successful login, the group is tested again, and checkout is still
                ' refused unless it is ADMIN or CASHER.
                If fmAPLogin.ShowLogin(goFC_IDMENU, "") = False Then
                    lvMsg = _T("本張發票將開出超過", "") & mvCheckAlertAmtA & _T("元金額, 需管理組才能結帳", "")
                    frmMsg.ShowMsg(lvMsg, "", False)
                    GoTo L1
                End If
                Select Case gGrpID
                    Case "ADMIN", "CASHER"
                    Case Else
                        lvMsg = _T("本張發票將開出超過", "") & mvCheckAlertAmtA & _T("元金額, 需管理組才能結帳", "")
                        frmMsg.ShowMsg(lvMsg, "", False)
                        GoTo L1
                End Select
            ElseIf mvCheckAlertAmt > 0 And lvCheckAmt > mvCheckAlertAmt Then
                lvMsg = _T("本張發票將開出超過", "") & mvCheckAlertAmt & _T("元金額", "")
                If frmSure.ShowMsg(lvMsg, "", True) = False Then GoTo L1
                WriteLog(gPOSID & ":" & lvMsg)
            End If
        Else
            If mvCheckAlertAmt > 0 And lvCheckAmt > mvCheckAlertAmt Then
                lvMsg = _T("本張發票將開出超過", "") & mvCheckAlertAmt & _T("元金額", "")
                If frmSure.ShowMsg(lvMsg, "", True) = False Then GoTo L1
                WriteLog(gPOSID & ":" & lvMsg)
            End If
        End If

        If gvCustApp = "IXLATO" Then
            '小綠人,人數輸入
            If goFC.GetParamValue("InputCustType", lvCustomerTp) Then
                lvCustomerTp = UCase(lvCustomerTp)
            End If
            If lvCustomerTp = "Y" Then
                lvCustCount = 0
                If IXLATO_CustType(lvCustCount) = False Then
                    lvMsg = "必需輸入客層!!"
                    frmMsg.ShowMsg(lvMsg, "", False)
                    GoTo L1
                End If
                ' The count entered is kept in mvCustCount04 only when the entry succeeded.
                mvCustCount04 = lvCustCount
            End If
        End If

        Me.Enabled = False
        Me.cmdCheck.Visible = False
        liPelose = 0
        lvCostType = "N"
        If gvCustApp = "DRADAVEX" Then
            ' Row 0 is the grid header, so data rows start at 1. Column 1 holds the item name, and
            ' for each redemption row column 3 times column 5 is added to liPelose. With 2 and -50
            ' this gives -100, which is negated below to 100 points.
            For lvCtr = 1 To Me.fgTmp.Rows - 1
                lsCostName = Me.fgTmp.Item(lvCtr, 1)
                liCtr3 = Me.fgTmp.Item(lvCtr, 3)

                If lsCostName = "健康幣抵扣" And Me.lblVipNo.Text = "" And liCtr3 <> 0 Then
                    lvMsg = "有健康幣抵扣但是沒有輸入會員資料, 請輸入會員編號"
                    frmMsg.ShowMsg(lvMsg, "", False)
                    GoTo L1
                End If
                If lsCostName = "健康幣兌換" And Me.lblVipNo.Text = "" Then
                    lvMsg = "有健康幣兌換, 請輸入會員編號,  " & vbCrLf
                    frmMsg.ShowMsg(lvMsg, "", False)
                    GoTo L1
                End If

                If lsCostName = "健康幣兌換" Then   '["健康幣抵扣", Redeem]
                    lvCostType = "Y"
                    liPelose = liPelose + ValFS("" & liCtr3) * ValFS(Me.fgTmp.Item(lvCtr, 5))   'Redeem
                End If
            Next
        End If

        'MIBENIX
        If gvCustApp = "MIBENIX" Then
            If Me.lblInvBNo.Text <> "" Or fmInvE.txtCarrierCode.Text <> "" Then
                lvMsg = "統一編號:" & Me.lblInvBNo.Text & vbCrLf
                lvMsg = lvMsg & "載具號碼:" & fmInvE.txtCarrierCode.Text & vbCrLf
                lvMsg = lvMsg & "請確認是否正確?"
                If frmSure.ShowMsg(lvMsg, "", True) = False Then
                    WriteLog(gPOSID & "_載具/統編確認離開exit cmdCheck.")
                    GoTo L1
                End If
            End If
        End If

        ' For these store codes, each voucher row is queried again before saving, with a two-unit
        ' timeout. The voucher number is the row's item note without its first character.
        If gvCustApp = "LY9Y" Or gvCustApp = "LYST" Or gvCustApp = "LY9T" _
        Or gvCustApp = "LYSD" Or gvCustApp = "LYSG" Then
            Dim ltTK As UDT_CTK
            For liCtr = 1 To Me.fgTmp.Rows - 1
                If Me.fgTmp.Item(liCtr, 1) = "路易莎總公司禮券(核銷)" Or Me.fgTmp.Item(liCtr, 1) = "青焰禮券(核銷)" Then
                    lvTKNo = Me.fgTmp.Item(liCtr, FGTMP_ItemNote).Substring(1)
                    ltTK.TxnType = "QUERYTIK"
                    ltTK.TKAPID = "VALTANO"
                    ltTK.TKNo = lvTKNo
                    ltTK.CALL_TIME_OUT = 2

                    If ProcAPICTK(ltTK, False) = False Then
                        lvMsg = "券號: " & ltTK.TKNo & vbCrLf
                        lvMsg = lvMsg & "收到錯誤, 請拍照此訊息與發券單位聯繫" & vbCrLf & vbCrLf
                        lvMsg = lvMsg & "無法進行結帳作業, 請移除票券, 重新核銷票券" & vbCrLf & vbCrLf
                        lvMsg = lvMsg & ltTK.ErrorMsg
                        frmMsg.ShowMsg(lvMsg, "", False)
                        GoTo L1
                    End If
                    ' The reply is comma-separated. A first field of "0" or a fifth field of
                    ' "false" refuses checkout. A reply with fewer than five fields raises an
                    ' index error, which ends at L1 through L2.
                    lsRMSG = Split(ltTK.RMSG, ",")
                    If lsRMSG(0) = "0" Then
                        lvMsg = "券號: " & ltTK.TKNo & vbCrLf
                        lvMsg = lvMsg & "收到錯誤, 請拍照此訊息與發券單位聯繫" & vbCrLf & vbCrLf
                        lvMsg = lvMsg & "無法進行結帳作業, 請移除票券, 重新核銷票券" & vbCrLf & vbCrLf
                        lvMsg = lvMsg & ltTK.RMSG
                        frmMsg.ShowMsg(lvMsg, "", False)
                        GoTo L1
                    End If
                    If lsRMSG(4) = "false" Then
                        lvMsg = "券號: " & ltTK.TKNo & vbCrLf
                        lvMsg = lvMsg & "收到錯誤, 請拍照此訊息與發券單位聯繫" & vbCrLf & vbCrLf
                        lvMsg = lvMsg & "無法進行結帳作業, 請移除票券, 重新核銷票券" & vbCrLf & vbCrLf
                        lvMsg = lvMsg & ltTK.RMSG
                        frmMsg.ShowMsg(lvMsg, "", False)
                        GoTo L1
                    End If
                End If
            Next
        End If


        ' The points needed may not exceed the balance held in lblVipNo.Tag. A failed redeem call
        ' only shows a message, and the checkout still goes on to save.
        If lvCostType = "Y" Then
            liPelose = -1 * liPelose
            If liPelose > Me.lblVipNo.Tag Then
                lvMsg = vbCrLf & _T("點數餘額不足, 無法進行抵扣作業", "") & vbCrLf & vbCrLf
                lvMsg = lvMsg & _T("剩餘點數為 : ", "") & lblVipNo.Tag
                frmMsg.ShowMsg(lvMsg, "", False)
                GoTo L1
            End If
            If bmDRADAVEX.HIQbm_FullCoinRedeem("" & Me.lblVipNo.Text, liPelose) = False Then
                lvMsg = "全額抵扣失敗"
                frmMsg.ShowMsg(lvMsg, "", False)
            End If
        End If

        WriteLog(gPOSID & "_Check_SaveorderCheck...")
        DoEvents()
        ' A False result skips every clean-up step and only restores the form at L1.
        If SaveOrderCheck(True, False, "") = False Then
        Else
            ' Once this is set, an error in the steps below is handled by Resume Next instead of
            ' abandoning the clean-up.
            lbSaved = True
            If gsTableService = "Y" Then
                fmTblInfo.ClearTblStatus(Me.msTblName)
            End If
            WriteLog(gPOSID & "_SaveorderCheck Done.")
            ClearWorkData()
            fmPOControl.Clear()   '暫存檔清除

            Select Case gvCDType
                Case "SCREEN2"
                    fmCustDisp.HideForm()  'END
                Case "SCREENFS"
                    fmCustDisp.HideForm()  'END
            End Select
            pnlCheck.Visible = False
            pnlMenu.Visible = True
            If gsTableService = "Y" Then
                ' In table service the form stays on screen only in this mode with a default table
                ' number and name; otherwise it is hidden. Either way, table service ends the
                ' checkout at L1.
                If msPOS02Mode = "Y" And msPOS02Mode <> "" And mvDefTblNo <> "" And mvDefTblName <> "" Then
                    Me.fgTmp.Focus()
                Else
                    Me.Hide()
                End If
            Else
                Me.fgTmp.Focus()
            End If
            If gsTableService = "Y" Then
                GoTo L1
            End If
            Me.lblTitle.Text = "AP03收銀作業"
            Me.lblTitle.Tag = ""
            ' With no default table name, the next table is chosen at once.
            If mvDefTblName = "" Then
                SelectTable()
            End If
        End If
' Both a refused checkout and a completed one pass through here, so the button and the form are
' restored even when the form was just hidden.
L1:     '2018/03/15 2.1 故意放著, 作為手動設定使用 on error resume next 無效時, 跳過此段

        On Error Resume Next
        Me.cmdCheck.Visible = True
        Me.Enabled = True
        Me.fgTmp.Focus()

        Exit Sub
L2:     '
        ErrorProc(gPOSID & "_cmdCheck_Click")
        ' Before the bill is saved, execution continues at L1, so the remaining checkout steps are
        ' not run. Once it is saved, the clean-up after the failed statement still runs.
        If lbSaved Then Resume Next
        Resume L1
    End Sub


    ''' <summary>
    ''' Repeats the panel and display switch done after a save, with no save or clearing. Errors are
    ''' logged and the following statement runs.
    ''' </summary>
    Private Sub SetOrderMode()
        On Error GoTo L1
        Select Case gvCDType
            Case "SCREEN2"
                fmCustDisp.HideForm()  'END
            Case "SCREENFS"
                fmCustDisp.HideForm()  'END
        End Select
        pnlCheck.Visible = False
        pnlMenu.Visible = True
        If gsTableService = "Y" Then
            If msPOS02Mode = "Y" And msPOS02Mode <> "" And mvDefTblNo <> "" And mvDefTblName <> "" Then
                Me.fgTmp.Focus()
            Else
                Me.Hide()
            End If
        Else
            Me.fgTmp.Focus()
        End If
L0:
        ' From here on, errors are ignored. Table service stops here; otherwise a table is chosen
        ' when no default table name is set.
        On Error Resume Next
        If gsTableService = "Y" Then
            Exit Sub
        End If
        If mvDefTblName = "" Then
            SelectTable()
        End If
        Exit Sub
L1:     '
        ErrorProc(gPOSID & "_SetOrderMode")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns False when CheckOrderData rejects the order. After any other error the next
    ''' statement runs, so later steps still execute and True can still be returned.
    ''' </summary>
    Private Function CalcForCheck(Optional psNSNDFlag As String = "") As Boolean

        On Error GoTo L2
        Dim lvTotAmt, lvTotQty, lvTotCost, lvTotService As Decimal '記錄所有的數量,總金額,成本

        Dim lvVipDiscount As Integer    '正常應為1~100 (%)
        Dim lvMsg As String

        CalcForCheck = False
        lvMsg = ""
        If CheckOrderData(lvTotQty, lvTotAmt, lvTotService, lvTotCost) = False Then Exit Function
        ' A non-empty flag skips the service charge and also keeps any existing manual discount.
        If psNSNDFlag = "" Then
            CalcService(lvTotService)
        End If
        lvVipDiscount = 0
        ' The member discount comes from cmdVipNo.Tag, falling back to miVIPDiscount. With a Tag
        ' of 0 and miVIPDiscount of 10, the discount is 10.
        If Me.lblVipNo.Text <> "" Then
            If ValFS(cmdVipNo.Tag) > 0 Then '有會員
                lvVipDiscount = ValFS(cmdVipNo.Tag)
            ElseIf miVIPDiscount > 0 Then
                lvVipDiscount = miVIPDiscount
            End If
        End If
        If lvVipDiscount > 0 Then   '有會員折扣才會做
            CalcAutoDiscount(lvVipDiscount)
        Else
            ' With no member discount, a manual discount is kept only while the order amount still
            ' equals cmdOrder.Tag. Otherwise it is cleared and the cashier is told to recalculate,
            ' and True is still returned.
            If lblDiscount.Tag <> 0 Then    '重算時會呼叫此Function, 若是變價後不重算, 則跳過 
                If psNSNDFlag <> "" Then
                    GoTo L0
                End If
                If lblOrderAmt.Tag = cmdOrder.Tag Then
                    GoTo L0
                End If

                lblDiscount.Tag = 0
                lblDiscount.Text = ""
                cmdDiscount.Tag = ""
                lvMsg = _T("原折扣已清除, 請重算", "")
                DisplblMsg(lblMsg, lvMsg, 0)
            End If
        End If
L0:
        CalcForCheck = True
L1:     '2018/03/15 2.1 故意放著, 作為手動設定使用 on error resume next 無效時, 跳過此段

        On Error Resume Next
        Exit Function
L2:     '
        ErrorProc(gPOSID & "_CalcForCheck")
        Resume Next
    End Function

End Class
