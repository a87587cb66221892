' Handles the point-of-sale main form's order lookup, table or remark button, per-bill reset and
' two checkout paths. Most handlers branch on bmBK3.gsTableService: "Y" means orders are keyed by
' table name and sequence, otherwise bills run take-out style. Both checkout routines disable
' Timer1 and the form, may write C:\Image\POS.ON and show the total on a customer display, then
' call SaveOrderCheck. Only when the save succeeds do they call ClearWorkData, which resets the
' form-level bill fields and the label Tags that hold numeric amounts behind the displayed Text.
' Errors go to ErrorProc and then resume at a shared exit block that restores focus and enabled
' states.
Imports System.IO
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    '設定為外帶單后(或其他單)所需要記錄的資料

    '目前桌資料


    Private Sub cmdQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQuery.Click
        ' Any error jumps to L1, which logs through ErrorProc and resumes at L0, so the grid still
        ' gets focus.
        On Error GoTo L1
        Dim lsReStr As String = ""
        Dim vTmpTableNo As String = ""

        If bmBK3.gsTableService = "Y" Then
            ' miTblSeq is 0 when no table is open, because ClearWorkData resets it, so the lookup
            ' is skipped then.
            If miTblSeq > 0 Then
                ' The order key is the table name and sequence joined by a hyphen, e.g. name "A1"
                ' with sequence 3 gives "A1-3"; cmdTbl_Click builds the same key for
                ' ORDERH.OrderPID.
                vTmpTableNo = msTblName & "-" & miTblSeq
                fmQryOrder.QryOrder(bmBK3.gOPDate, vTmpTableNo)

                ' When the query reports an item return, the grid is cut to its header row (Rows =
                ' 1) and its Tag zeroed before DispOrderI reloads the order.
                If fmQryOrder.ITEM_RETURN_FLAG Then
                    fgTmp.Tag = 0
                    fgTmp.Rows = 1
                    DispOrderI(vTmpTableNo)
                End If
            End If
        Else
            '外帶單筆數查詢與銷帳，改為此處進入
            Dim loOPQuery As New fmOPQuery
            loOPQuery.ShowForm(lsReStr)
            loOPQuery = Nothing
            ' Only the result "REDOTXN" reloads the temporary transaction into the grid; any other
            ' result leaves the grid as it was.
            If lsReStr = "REDOTXN" Then
                Dim i As Integer
                bmBK3.TxnTmpFileLoad(fgTmp)
                ' Column 0 of each data row is renumbered 1 to Rows-1 after loading, and CalcTotal
                ' then recomputes the totals from the reloaded rows.
                For i = 1 To fgTmp.Rows - 1
                    fgTmp.SetData(i, 0, i)
                Next
                Call CalcTotal()
            End If
        End If
L0:
        ' Resume Next here means a failure while setting focus cannot re-enter the L1 handler.
        On Error Resume Next
        fgTmp.Focus()
        Exit Sub
L1:
        ErrorProc(bmBK3.gPOSID & "_" & "cmdQuery_Click")
        Resume L0
        Resume Next
    End Sub

    Private Sub cmdTbl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTbl.Click
        On Error GoTo L1

        Dim vMsg As String, vTmp As String

        ' In table-service mode the button edits the current table's remark; otherwise it changes
        ' the table.
        If bmBK3.gsTableService = "Y" Then

            vMsg = _T("輸入本桌次備註資料")

            ' The previous remark in lblTitle.Tag is offered as the starting value. On
            ' confirmation both Text and Tag take the new remark, even when no table is open.
            If frmANumKey.ShowInput2(vTmp, vMsg, lblTitle.Tag) Then
                lblTitle.Text = vTmp
                lblTitle.Tag = vTmp
                If miTblSeq > 0 Then
                    Dim vTmpTableNo As String = msTblName & "-" & miTblSeq
                    ' Only the open order (OPDate IS NULL) with key "name-seq" is updated.
                    vSQL = "UPDATE ORDERH SET Remark = " & QuotStr(vTmp)
                    vSQL = vSQL & " WHERE OrderPID = " & QuotStr(vTmpTableNo)
                    vSQL = vSQL & "   AND OPDate IS NULL"
                    goFC.Execute(vSQL, vRecAffected)

                    ' Exactly one row is expected; if zero or several rows are affected, a message
                    ' is shown, but the label keeps the new text.
                    If vRecAffected <> 1 Then
                        vMsg = _T("無法將備註寫入")
                        frmMsg.ShowMsg(vMsg)
                    End If

                End If
            End If

        Else
            '檢查前桌吃牛奶券的狀況
            If gvCustApp = "MILK" Then
                Dim vPEVA_CD As String
                Dim vPEVA_Milk As Integer
                Dim vItemNo As String
                ' Grid columns read: 3 holds a count compared with 0, and 8 holds a code compared
                ' with "988".
                For j As Integer = 1 To fgTmp.Rows - 1
                    vItemNo = fgTmp.GetData(j, 1)
                    vPEVA_Milk = fgTmp.GetData(j, 3)
                    vPEVA_CD = fgTmp.GetData(j, 8)
                    ' A row with code "988", a shown member number and a nonzero column-3 value
                    ' blocks leaving the table; GoTo L0 skips both the grid clear and SelectTable.
                    If vPEVA_CD = "988" And lblVipNo.Text <> "" And vPEVA_Milk <> 0 Then

                        vMsg = "本帳單已經有兌換券了, 不可更換或是離開桌號"
                        frmMsg.ShowMsg(vMsg)
                        GoTo L0

                    End If
                Next
                ' In MILK mode the grid is emptied to its header row before another table is
                ' chosen, so the previous table's items are dropped.
                fgTmp.Rows = 1
            End If
            Call SelectTable()
        End If
L0:
        On Error Resume Next
        fgTmp.Focus()
        Exit Sub
L1:
        ErrorProc(bmBK3.gPOSID & "_" & "cmdTbl_Click")
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Resets the bill-level fields, labels and their Tags to an empty bill, then re-applies
    ''' defaults: default table, print checkboxes, cash-drawer warning and invoice inputs. Both
    ''' checkout paths call it after a successful save.
    ''' </summary>
    Private Sub ClearWorkData()
        On Error GoTo L1
        Dim lsReStr As String = ""
        Dim vsumamt As String = ""
        ' vEstep marks progress (".00" to ".05") and is appended to the name passed to ErrorProc,
        ' so a logged error shows which section failed.
        Dim vEstep As String = ""

        mbInvVoidMode = False

        msPoShipTime = ""
        msPoVIPNo = ""
        msPoCustName = ""
        msPoTEL1 = ""
        msPoTEL2 = ""
        msPoShipAddr = ""
        msPoRemark = ""
        mvMPO_No = ""
        pnlMenuNote.Tag = ""
        pnlPayItem.Tag = ""
        vEstep = ".00"
        lblTax.Visible = False
        cmdTax.Visible = False
        cmdCheck.Tag = ""

        mdCCardPayAmt = 0
        mdCUP_PayAmt = 0
        mdLINEPayAmt = 0

        mvMPOCarrierCode = ""

        mvPO_PICK = ""
        fvPO_UBNo = ""

        cmdHold.Tag = ""

        fgTmp.Tag = 0
        fgTmp.Rows = 1

        cmdTbl.Text = _T("桌號")
        cmdTbl.Tag = ""

        cmdCustTotal.Text = _T("客數")
        cmdCustTotal.Tag = 0

        mvCustCount01 = 0
        mvCustCount02 = 0
        mvCustCount03 = 0
        mvCustCount04 = 0

        mvTblEnterTime = ""

        lblVipNo.Text = ""
        lblVipNo.Tag = 0
        cmdVipNo.Tag = 0

        msOrderHSendTime = ""
        lblInvBNo.Text = ""

        lblSubTotal.Text = ""
        lblOrderAmt.Text = ""

        lblService.Text = ""
        lblTax.Text = ""
        lblDiscount.Text = ""
        lblCheckAmt.Text = ""
        lblCashAmt.Text = ""
        lblPayAmt1.Text = "" '將收入資料顯示於主畫面
        lblPayAmt2.Text = "" '將收入資料顯示於主畫面
        lblPayAmt3.Text = "" '將收入資料顯示於主畫面
        lblPayAmt4.Text = "" '將收入資料顯示於主畫面
        lblPayAmt5.Text = "" '將收入資料顯示於主畫面
        lblPayAmt6.Text = "" '將收入資料顯示於主畫面
        lblPayAmt7.Text = ""
        lblPayAmt8.Text = "" '將收入資料顯示於主畫面

        lblPayExt.Tag = ""
        lblPayExt.Text = ""
        '這兩個欄位是在更新收入金額時使用
        cmdDiscount.Tag = ""
        cmdOrder.Tag = 0

        ' Pay entries are marked unpaid rather than removed, so the list of pay types carries over
        ' to the next bill.
        For i As Integer = 0 To mPayList.Count - 1
            mPayList(i).Paid = False
        Next

        ' Tags carry the numeric values used in calculations; cmdCashCheck_Click, for example,
        ' reads lblCheckAmt.Tag with CDec. They are zeroed while their Text is blanked.
        lblOrderAmt.Tag = 0
        lblSubTotal.Tag = 0
        lblService.Tag = 0
        lblTax.Tag = 0
        lblDiscount.Tag = 0
        lblCheckAmt.Tag = 0
        lblCashAmt.Tag = 0

        lblPayAmt1.Tag = 0
        lblPayAmt2.Tag = 0
        lblPayAmt3.Tag = 0
        lblPayAmt4.Tag = 0
        lblPayAmt5.Tag = 0
        lblPayAmt6.Tag = 0
        lblPayAmt7.Tag = 0
        lblPayAmt8.Tag = 0

        msTblName = ""
        msAreaNo = ""
        msTblNo = ""
        miTblSeq = 0


        mvLogRno = 0
        miUCardPay3_LogRNo = 0
        vEstep = ".01"
        msEDCSlipInfo = ""

        '設定為外帶單后(或其他單)所需要記錄的資料
        mvTblGroup = ""

        ' A default table applies only when both its number and name are set; the new bill then
        ' starts on that table.
        If mvDefTblNo <> "" And mvDefTblName <> "" Then
            ' Val turns the number text into a numeric value that is stored back as text, e.g.
            ' "007" becomes "7".
            msTblNo = Val(mvDefTblNo) '桌別表號
            msAreaNo = mvDefAreaNo
            msTblName = mvDefTblName    '顯示之桌別名稱
            cmdTbl.Text = msTblName   '將桌別顯示於主畫面
            mvTblGroup = bmBK3.SetTblGroup(msTblName, msAreaNo)

            Call DispMENUDefTbl()

            If gvCustApp = "IXLATO" Then
                '一開始即為1個人起算
                If ValFS(msAreaNo) >= 90 Then
                    cmdCustTotal.Text = "1" & _T("人")
                    cmdCustTotal.Tag = 1
                End If
            End If
        End If

        ' Each print checkbox is changed only when its printer is configured, otherwise it keeps
        ' its earlier state; an OFF setting of "Y" unchecks it.
        If msBillPrinter <> "" Then
            If mvPrintCheckOFF = "Y" Then
                chkPrintCheck.Checked = False
            Else
                chkPrintCheck.Checked = True
            End If
        End If

        If msOrderPrinter <> "" Then
            If mvPrintOrderOFF = "Y" Then
                chkPrintOrder.Checked = False
            Else
                chkPrintOrder.Checked = True
            End If
        End If

        cmdKPDelay.Tag = ""

        If msLabelPrinter <> "" Then
            If mvPrintLabelOFF = "Y" Then
                chkPrintLabel.Checked = False
            Else
                chkPrintLabel.Checked = True
            End If
        End If

        chkNoPrintKB.Checked = False

        If mvPrintInvoice = "Y" Then
            chkPrintInv.Checked = True
        Else
            chkPrintInv.Checked = False
        End If

        ChkNoPromo.Checked = False

        vEstep = ".02"

        '當有設定收銀機內的檢查金額時，在結下一張帳單之前，顯示目前累計之收銀金額
        '是否有超過設定之檢查金額
        '超過不停止，只是顯示，以讓MANAGER知道目前收銀機內的錢是多少
        If gvCalcCashDrawerAmt <> "" And ValFS(bmBK3.gvCalcCashDrawerAmt) > 0 Then
            ' Sums CashAmt from OCheck for this POS where the shift id is empty and the operation
            ' date is either null or today's gOPDate. The result is informational only and never
            ' blocks the next bill.
            vSQL = "Select Sum(CashAmt) as SumAmt From OCheck "
            vSQL = vSQL & "  Where ( OPdate is null or OPDate = " & goFC.QuotDate(gOPDate) & " )"
            vSQL = vSQL & "  and shiftid = '' "
            vSQL = vSQL & "  and POSID = " & QuotStr(gPOSID)
            Dim RsT As FitsRS = goFC.Execute(vSQL, 0)

            If Not RsT.EOF Then
                vsumamt = CStr(ValFS(RsT("SumAmt") & ""))
                '超過設定金額時，顯示金額資訊，不停止
                If ValFS(vsumamt) > ValFS(bmBK3.gvCalcCashDrawerAmt) Then
                    lsReStr = _T("當班收銀金額") & ": " & vsumamt
                    lsReStr = lsReStr & vbCrLf & "(" & _T("已超過檢查金額") & ":" & bmBK3.gvCalcCashDrawerAmt & ")"

                    frmMsg.ShowMsg(lsReStr)
                End If
            End If
        End If

        vEstep = ".03"
        ' Only the SCREEN display is cleared here; SCREEN2 and SCREENFS are hidden by the checkout
        ' routines instead.
        Select Case bmBK3.gvCDType
            Case "SCREEN"
                fmCustDisp.ClearForm()
            Case "SCREEN2"
            Case "SCREENFS"
        End Select

        ' gvInvE decides whether the e-invoice fields (carrier, love code, amount) or only the
        ' plain invoice amount field is cleared.
        If bmBK3.gvInvE = "Y" Then
            vEstep = ".04"
            fmInvE.txtCarrierCode.Text = ""
            fmInvE.mvCarrierType = ""
            fmInvE.txtLoveCode.Text = ""
            fmInvE.txtInvAmt.Text = ""
        Else
            fmInvSet.txtInvAmt.Text = ""
        End If

        vEstep = ".05"

        lblMsg.Text = ""
        ' The timer is switched off during checkout and turned back on here and when checkout ends.
        Timer1.Enabled = True
L0:
        On Error Resume Next
        Exit Sub
L1:
        ErrorProc(bmBK3.gPOSID & "_" & "ClearWorkData" & vEstep)
        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Deletes the C:\Image\POS.RUN flag file; with Resume Next, a failed delete is ignored.
    ''' </summary>
    Private Sub ClearPOSRUNfile()
        On Error Resume Next
        WriteLog("ClearPOSRUNfile")
        If FileExists("C:\Image\POS.RUN") Then
            File.Delete("C:\Image\POS.RUN")
        End If
    End Sub

    ''' <summary>
    ''' Deletes the POS.ON file that the checkout routines write before showing the customer
    ''' display; errors are ignored.
    ''' </summary>
    Private Sub ClearPOSONfile()
        On Error Resume Next
        If FileExists("C:\Image\POS.ON") Then
            File.Delete("C:\Image\POS.ON")
        End If
    End Sub

    Private Sub cmdCashCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCashCheck.Click
        On Error GoTo L1
        '2009.05.12
        cmdCashCheck.Visible = False

        ' A failed input check restores the UI at L0 and leaves the bill untouched.
        If CheckInputData() = False Then GoTo L0

        ' Timer1 and the whole form stay disabled until L0, which every exit path reaches, errors
        ' included.
        Timer1.Enabled = False
        Me.Enabled = False

        WriteLog("CashCheck_Start")

        If mbCalcMinAmt Then Call CheckMinAmt()
        If msCalcPromo = "Y" Then
            Dim lbPromo As Boolean
            Dim lvPOrderAmt As Decimal
            Dim lvMsg1 As String
            If fmPromo.CalcPromo(fgTmp, lbPromo, lblVipNo.Text) Then
                lvPOrderAmt = CDec(lblOrderAmt.Tag)
                WriteLog("CalcPromo_CashCheck")
                lvMsg1 = _T("原消費額") & ": " & lblOrderAmt.Text
                CalcTotal()
                ' If the promotion changed the amount, the difference is shown; e.g. Tag 500
                ' before and 450 after shows -50 and an amount of 450.
                If lbPromo And (lblOrderAmt.Tag - lvPOrderAmt) <> 0 Then
                    lvMsg1 = lvMsg1 & vbCrLf & _T("促銷折價") & ": " & lblOrderAmt.Tag - lvPOrderAmt
                    lvMsg1 = lvMsg1 & vbCrLf & _T("優惠金額") & ": " & lblOrderAmt.Text
                    frmMsg.ShowMsg(lvMsg1)
                End If
            End If
        End If

        Dim vDiscount As Decimal, vSubTotal As Decimal, vProdQty As Decimal, vTax As Decimal
        ' A False result aborts checkout before anything is saved.
        If CheckOrderData(vDiscount, vSubTotal, vProdQty, vTax) = False Then GoTo L0

        pnlCheck.Visible = True
        pnlCheck.BringToFront()
        bmBase.DoEvents()

        ' This local shadows the field Me.miVIPDiscount. The rate in cmdVipNo.Tag takes priority
        ' over the field, and neither applies unless a member number is shown.
        Dim miVIPDiscount As Integer
        miVIPDiscount = 0
        If lblVipNo.Text <> "" Then
            If ValFS(cmdVipNo.Tag) > 0 Then
                miVIPDiscount = CInt(ValFS(cmdVipNo.Tag))
            ElseIf Me.miVIPDiscount > 0 Then
                miVIPDiscount = Me.miVIPDiscount
            End If
        End If

        If miVIPDiscount > 0 Then
            ' The discount is applied before CalcCheckAmt so that the amount due includes it; a
            ' rate of 10 appears as "10%" in the message.
            CalcAutoDiscount(miVIPDiscount)
            CalcCheckAmt()

            Dim vMsg1 As String = "本次消費: " & lblOrderAmt.Text

            vMsg1 = vMsg1 & vbCrLf & vbCrLf & _T("會員折扣率:") & miVIPDiscount & "%"
            vMsg1 = vMsg1 & vbCrLf & vbCrLf & _T("折扣金額為:") & lblDiscount.Text
            vMsg1 = vMsg1 & vbCrLf & vbCrLf & _T("應收金額為:") & lblCheckAmt.Text
            frmMsg.ShowMsg(vMsg1)
        Else
            CalcCheckAmt()
        End If

        Dim vNewTotalAmt As Decimal = CDec(lblCheckAmt.Tag)
        ' An alert amount of 0 turns this check off. Above the limit the cashier must confirm;
        ' declining returns without saving, and confirming writes a log entry.
        If mvCheckAlertAmt > 0 And vNewTotalAmt > mvCheckAlertAmt Then
            Dim vMsg As String = _T("本張發票將開出超過") & mvCheckAlertAmt & _T("元金額")
            Dim rtnValue As Boolean = frmSure.ShowMsg(vMsg, "", True)

            If rtnValue = False Then GoTo L0

            bmBase.WriteLog(bmBK3.gPOSID & ":" & vMsg)
        End If

        '顯示結帳資料
        Dim lvMsg As String = "", vMsg2 As String = "", vMsg3 As String = ""
        lvMsg = _T("合計") & ":" & lblCheckAmt.Text
        vMsg2 = ""
        vMsg3 = _T("Thank_U")
        ' Only SCREENFS and SCREEN2 show the total, and POS.ON is written before the form is
        ' shown.
        Select Case bmBK3.gvCDType
            Case "SCREENFS"
                WriteText("S", "C:\Image\POS.ON", Nothing)
                fmCustDisp.ShowForm(lvMsg, vMsg2, vMsg3)

            Case "SCREEN2"
                WriteText("S", "C:\Image\POS.ON", Nothing)
                fmCustDisp.ShowForm(lvMsg, vMsg2, vMsg3)
        End Select

        WriteLog(gPOSID & "_" & "CashCheck_SaveorderCheck...")
        ' After a failed save, ClearWorkData and fmPOControl.Clear are skipped, so the bill stays
        ' on screen for another attempt.
        If SaveOrderCheck(True) Then
            ClearWorkData()
            fmPOControl.Clear()

            Select Case bmBK3.gvCDType
                Case "SCREEN"
                Case "SCREEN2"
                    fmCustDisp.HideForm()
                Case "SCREENFS"
                    fmCustDisp.HideForm()
            End Select
        End If

        ' Without table service and without a default table, the table chooser opens right after
        ' checkout, whether or not the save succeeded.
        If bmBK3.gsTableService = "Y" Then
        Else
            If mvDefTblName = "" Then
                Call SelectTable()
            End If
        End If
        '2009.05.12
L0:
        On Error Resume Next

        pnlCheck.SendToBack()
        '2009.05.12
        cmdCashCheck.Visible = True
        Timer1.Enabled = True
        Me.Enabled = True
        fgTmp.Focus()
        Exit Sub
L1:
        ErrorProc(gPOSID & "_" & "cmdCashCheck_Click")

        Resume L0
        Resume Next
    End Sub

    ''' <summary>
    ''' Checks out with a given pay type and returns True only when SaveOrderCheck succeeds and the
    ''' work data has been cleared. Unlike cmdCashCheck_Click, it runs no input check, promotion,
    ''' member discount or alert-amount confirmation.
    ''' </summary>
    Public Function SetPayTypeCheck(ByVal psPayType As String) As Boolean
        On Error GoTo L1
        SetPayTypeCheck = False
        Timer1.Enabled = False
        Me.Enabled = False
        WriteLog("SetPayTypeCheck_Start:" & psPayType)

        '顯示結帳資料
        Dim lvMsg As String, vMsg2 As String, vMsg3 As String
        Select Case bmBK3.gvCDType
            Case "SCREENFS", "SCREEN2"
                WriteText("S", "C:\Image\POS.ON", Nothing)
                lvMsg = ""
                vMsg2 = ""
                vMsg3 = ""
                lvMsg = _T("合計") & ":" & lblCheckAmt.Text
                vMsg2 = ""
                vMsg3 = _T("Thank_U")

                If bmBK3.gvCDType = "SCREEN2" Then
                    fmCustDisp.ShowForm(lvMsg, vMsg2, vMsg3)
                Else
                    fmCustDisp.ShowForm(lvMsg, vMsg2, vMsg3)
                End If
        End Select

        Dim bPrintCheck As Boolean
        ' An empty pay type asks SaveOrderCheck to print the check; any named pay type passes
        ' False for printing.
        If psPayType = "" Then
            bPrintCheck = True
        Else
            bPrintCheck = False
        End If

        WriteLog(gPOSID & "_" & "SetPayTypeCheck_SaveorderCheck...")
        ' On failure the function returns False and the bill is kept.
        If SaveOrderCheck(True, bPrintCheck, psPayType) = False Then GoTo L0

        ClearWorkData()
        Select Case bmBK3.gvCDType
            Case "SCREEN"
            Case "SCREEN2"
                fmCustDisp.HideForm()
            Case "SCREENFS"
                fmCustDisp.HideForm()
        End Select
        SetPayTypeCheck = True
L0:
        ' Runs on success, failure and error alike, re-enabling Timer1 and the form disabled at
        ' entry.
        On Error Resume Next
        Timer1.Enabled = True
        Me.Enabled = True
        fgTmp.Focus()
        Exit Function
L1:
        ErrorProc(gPOSID & "_" & "SetPayTypeCheck")

        Resume L0
        Resume Next
    End Function

#Region " Windows Form Designer generated code "
#End Region

End Class
