' Opens the order form for one table and sets which of its buttons the signed-in user's group may
' use. POSOrder is the entry point. It checks and records the table, optionally collects delivery
' customer details, loads the first menu type, reads the table row and asks for a guest count
' where one is required. It then runs SetDefaultGrpRight before ChkGrpRightCode, so database
' rights override the group defaults, and finally shows the form modally. DoICCard passes a card
' transaction to an external program through registry settings, writing them before the program
' runs and reading them after it exits.
Imports System.IO

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set by POSOrder from bmBK3.SetTblGroup for the current table name and area, and replaced
    ''' each time a table is opened.
    ''' </summary>
    Private mvTblGroup As Object

    ''' <summary>
    ''' Enables every rights-controlled button, then disables some by group ID. Groups with empty
    ''' cases keep them all, the LT groups and unlisted groups lose only cmdFree, and SERVICE loses
    ''' five buttons. Must run before ChkGrpRightCode so that routine's per-code rights are applied
    ''' on top of these defaults.
    ''' </summary>
    Private Sub SetDefaultGrpRight()
        On Error GoTo ErrHandle

        cmdQuery.Enabled = True
        cmdFree.Enabled = True
        cmdCashDrawer.Enabled = True
        cmdItemReturn.Enabled = True
        cmdItemDiscount.Enabled = True
        cmdService.Enabled = True
        cmdCheckAmt.Enabled = True
        cmdInvSet.Enabled = True
        cmdCheck.Enabled = True
        cmdShowCheck.Enabled = True

        cmdExtPay.Enabled = True

        Select Case bmBase.gGrpID
            Case "ADMIN"
            Case "CASHER"
            Case "IDKIT"
            Case "CHECK"
            Case "MGR"
            Case "SMGR"
            Case "FMGR"
            Case "FCS"
            Case "POS"
            Case "CASHERLT", "CHECKLT"
                cmdFree.Enabled = False
            Case "SERVICE"
                cmdFree.Enabled = False
                cmdCheck.Enabled = False
                cmdCashDrawer.Enabled = False
                cmdShowCheck.Enabled = False
                cmdExtPay.Enabled = False
            ' An unlisted group, including an empty ID, lands here.
            Case Else
                cmdFree.Enabled = False
        End Select

        On Error Resume Next
        Exit Sub

ErrHandle:
        bmBase.ErrorProc(bmBK3.gPOSID & "_SetDefaultGrpRight")
        Resume Next

    End Sub

    ''' <summary>
    ''' Reads XXCODE rows whose CodeType is the user's group or ALL. A Dscp of v or V grants the
    ''' control named by Code, x or X revokes it, and any other Dscp leaves the default from
    ''' SetDefaultGrpRight in place. Rows are applied in the order the query returns them, so a
    ''' later row for the same code overrides an earlier one.
    ''' </summary>
    Private Sub ChkGrpRightCode()
        On Error GoTo ErrHandle

        Dim rs As FitsRS
        Dim bRight As Boolean
        Dim vRightCode As Object
        Dim vCodeDscp As Object

        bmADODB.vSQL = "Select * From XXCODE Where CodeType = " & bmBase.QuotStr(bmBase.gGrpID, False)
        bmADODB.vSQL = bmADODB.vSQL & " Or CodeType = 'ALL' "
        rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)

        ' No matching rows leaves every control at its group default.
        If rs.EOF Then Exit Sub

        Do While rs.EOF = False
            vRightCode = rs("Code") & ""
            vCodeDscp = rs("Dscp") & ""
            Select Case vCodeDscp
                Case "v", "V" : bRight = True
                Case "x", "X" : bRight = False
                Case Else : GoTo ReadNext
            End Select

            Select Case vRightCode
                ' This code changes the checkbox's visibility, not its Enabled state.
                Case bmBase._T("補單不送廚", "")
                    chkNoPrintKB.Visible = bRight
                Case bmBase._T("查詢", "") : cmdQuery.Enabled = bRight
                Case bmBase._T("招待", "") : cmdFree.Enabled = bRight
                Case bmBase._T("錢箱", "") : cmdCashDrawer.Enabled = bRight
                Case bmBase._T("退單", "") : cmdItemReturn.Enabled = bRight
                Case bmBase._T("單項折扣", "") : cmdItemDiscount.Enabled = bRight
                Case bmBase._T("單項折價", "") : cmdItemDO.Enabled = bRight
                Case bmBase._T("多項折扣", "") : cmdMultiDiscount.Enabled = bRight
                Case bmBase._T("總額折價", "") : cmdTotalDO.Enabled = bRight
                Case bmBase._T("服務費", "") : cmdService.Enabled = bRight
                Case bmBase._T("結帳金額", "") : cmdCheckAmt.Enabled = bRight
                Case bmBase._T("發票設定", "") : cmdInvSet.Enabled = bRight
                ' Matched as a literal string, not through _T.
                Case "+1" : cmdQtyAdd.Enabled = bRight
                ' The collection code sets both cmdShowCheck and cmdCheck, while the checkout code
                ' below sets only cmdShowCheck, so whichever row is read last decides
                ' cmdShowCheck.
                Case bmBase._T("收款", "") : cmdShowCheck.Enabled = bRight : cmdCheck.Enabled = bRight
                Case bmBase._T("保留", "") : cmdHold.Enabled = bRight
                Case bmBase._T("客數", "") : cmdCustTotal.Enabled = bRight
                Case bmBase._T("確認", "") : cmdOK.Enabled = bRight
                Case bmBase._T("結帳", "") : cmdShowCheck.Enabled = bRight
            End Select
ReadNext:
            rs.MoveNext()
        Loop

        On Error Resume Next
        Exit Sub

ErrHandle:
        bmBase.ErrorProc(bmBK3.gPOSID & "_fmAP03_ChkGrpRightCode")
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns True only when the card transaction reports success. An empty gsBatchKey returns
    ''' False at once, and "XX" hands the whole call, with the same arguments, to
    ''' fmDeduct.DoESVCard. The ByRef outputs are written only on success.
    ''' </summary>
    Private Function DoICCard(ByVal psTxnType As String, ByVal psOrderPID As String, ByVal piTxnAmt As Decimal, ByVal piTxnPoint As Integer, ByRef psCardNo As String, ByRef piLogRNo As Integer, Optional ByRef pdDeductAmt As Decimal = Nothing) As Boolean
        On Error GoTo ErrHandle

        Dim vResult As String
        Dim vCardNo As String
        Dim vLogRNo As Integer
        Dim vDeductAmt As String

        DoICCard = False

        If bmBK3.gsBatchKey = "" Then
            Exit Function
        ElseIf bmBK3.gsBatchKey = "XX" Then
            DoICCard = fmDeduct.DoESVCard(psTxnType, psOrderPID, piTxnAmt, piTxnPoint, psCardNo, piLogRNo, pdDeductAmt)
            Exit Function
        End If

        ' Result and DeductAmt are cleared first, so values left by an earlier run cannot be read
        ' as this run's outcome.
        SaveSetting("BK3", "ICCard", "Result", "")
        SaveSetting("BK3", "ICCard", "DeductAmt", "")

        SaveSetting("BK3", "ICCard", "TxnAmt", piTxnAmt)
        SaveSetting("BK3", "ICCard", "TxnPoint", piTxnPoint)
        SaveSetting("BK3", "ICCard", "OrderPID", psOrderPID)
        SaveSetting("BK3", "ICCard", "TxnType", psTxnType)

        ' The group and user IDs are also written under SYS/ID for the external program to read.
        SaveSetting("SYS", "ID", "GrpID", bmBase.gGrpID)
        SaveSetting("SYS", "ID", "UserID", bmBase.gUserID)

        ' ShellAndWait blocks until the program exits, so the reads below see what it wrote.
        bmBase.ShellAndWait("BKICCard.exe", 1, 0)

        vResult = GetSetting("BK3", "ICCard", "Result", "")
        ' A missing LogRNo reads as "0", giving 0.
        vLogRNo = Val(GetSetting("BK3", "ICCard", "LogRNo", "0"))
        vCardNo = GetSetting("BK3", "ICCard", "CardNo", "")
        vDeductAmt = GetSetting("BK3", "ICCard", "DeductAmt", "")

        ' Only "Y" counts as success. An empty DeductAmt leaves the caller's pdDeductAmt
        ' unchanged; "120" sets it to 120.
        If vResult = "Y" Then
            DoICCard = True
            psCardNo = vCardNo
            piLogRNo = vLogRNo
            If vDeductAmt <> "" Then pdDeductAmt = bmBase.ValFS(vDeductAmt)
        End If


        On Error Resume Next
        Exit Function

ErrHandle:
        bmBase.ErrorProc(bmBK3.gPOSID & "_DoICCard")
        Resume Next
    End Function


    Public Sub POSOrder(ByVal psAreaNo As String, ByVal psTblNo As String, ByVal psTblName As String, ByVal piTblSeq As Integer, Optional ByVal psHRemark As String = "")
        Dim vVipNo As String, vOrderHSendTime As String
        On Error GoTo ErrHandle

        Dim rs As FitsRS
        Dim vAddStyle As String = ""
        Dim vRemark As String = ""
        Dim vMsg As String
        Dim vFilePath As Object

        ' The table-status check is skipped on SQLite. Elsewhere, a False result from
        ' CheckTblStatus with "O" exits without showing the form.
        If FitsDB.goFC.Dscp <> DBType.SQLite Then
            If fmTblInfo.CheckTblStatus(psTblName, "O") = False Then
                GoTo ExitSub
            End If
        End If

        ' A remark starting with "CN:" is treated like no remark: the title shows the POS ID and
        ' the Tag is cleared. Any other remark becomes both title and Tag.
        If psHRemark = "" Then
            lblTitle.Tag = ""
            lblTitle.Text = bmBK3.gPOSID
        ElseIf Mid(psHRemark, 1, 3) = "CN:" Then
            lblTitle.Tag = ""
            lblTitle.Text = bmBK3.gPOSID
        Else
            lblTitle.Tag = psHRemark
            lblTitle.Text = psHRemark
        End If

        ClearWorkData()

        msAreaNo = psAreaNo
        msTblNo = psTblNo
        msTblName = psTblName
        miTblSeq = piTblSeq

        mvTblGroup = bmBK3.SetTblGroup(msTblName, msAreaNo)

        cmdTbl.Text = msTblName
        lblUserID.Text = bmBase.gUserID

        bmBase.WriteLog(bmBK3.gPOSID & "_POSOrder:" & msTblName & "-" & miTblSeq)

        ' Delivery and phone tables open the customer form. Under T2, further fields are copied,
        ' and txtTel fills the VIP number and both phone fields. Other apps keep only the VIP
        ' number and send time.
        If msTblName = bmBase._T("外送+", "") Or msTblName = bmBase._T("來電+", "") Then
                If bmBK3.gvCustApp = "T2" Then
                    With fmTelCust_T2
                        If .ShowForm(vVipNo, vOrderHSendTime) = True Then
                            lblVipNo.Text = vVipNo
                            msOrderHSendTime = vOrderHSendTime
                            msPoShipTime = .txtSendTime.Text
                            msPoVIPNo = .txtTel.Text
                            msPoCustName = .txtCustName.Text
                            msPoTEL1 = .txtTel.Text
                            msPoTEL2 = .txtTel.Text
                            msPoShipAddr = .txtBillAddr2.Text
                            msPoRemark = .txtRemark.Text
                        End If
                    End With
                Else
                    If fmTelCust_T2.ShowForm(vVipNo, vOrderHSendTime) = True Then
                        lblVipNo.Text = vVipNo
                        msOrderHSendTime = vOrderHSendTime
                    End If
                End If
        End If

        ' The first type button's Tag selects the menu type. A Remark starting with "&H" supplies
        ' the style, cut before any "=>", so "&H00FF00=>x" gives "&H00FF00".
        If mvDispMENUByArea = "Y" Or bmBK3.gvCustApp = "UCC" Then
            DispMENUTYPE("")
            miTypeNo = bmBase.ValFS(mTypeButtonList(0).Tag)
            vAddStyle = ""
            bmADODB.vSQL = "SELECT * FROM MENUTYPE"
            bmADODB.vSQL = bmADODB.vSQL & " WHERE TypeNo = " & miTypeNo
            rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
            If rs.EOF = False Then
                vRemark = rs("Remark") & ""
                If Mid(vRemark, 1, 2) = "&H" Then
                    vAddStyle = vRemark
                    If InStr(vRemark, "=>") > 0 Then
                        vAddStyle = Mid(vRemark, 1, InStr(vRemark, "=>") - 1)
                    Else
                        vAddStyle = vRemark
                    End If
                End If
            End If


            '預設顯示第一種類餐
            DispMenuItem(miTypeNo, vAddStyle, 1)
            DispMenuNote(miTypeNo, "")
        End If

        bmADODB.vSQL = "Select * From TblInfo Where TblName = " & bmBase.QuotStr(msTblName, False)
        rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
        ' uTblInfo is built from whatever row the lookup returns for this table name.
        uTblInfo = New TBLINFO(rs)

        ' Table names starting with this prefix always start with cmdOK disabled.
        If bmBase.LeftFS(msTblName, 2) = bmBase._T("補帳", "") Then  '強制不能補帳....
            cmdOK.Enabled = False
        Else
            cmdOK.Enabled = True
        End If

        ' A positive sequence means an existing order. DispOrderI loads it by name and sequence,
        ' so "A1" with 3 gives "A1-3". Split and return appear only for existing orders.
        If miTblSeq > 0 Then
            DispOrderI(msTblName & "-" & miTblSeq)
            cmdSplitOrder.Visible = True
            cmdItemReturn.Visible = True
        Else
            cmdSplitOrder.Visible = False
            cmdItemReturn.Visible = False
        End If

        If bmBK3.gvCustApp = "IXLATO" Then
            cmdItemReturn.Visible = False
        End If

        pnlCheck.Visible = False
        pnlMenu.Visible = True

        ' A guest count is asked only for new orders in areas below 90 whose names lack one of the
        ' listed prefixes. Cancelling clears the table status and exits without showing the form.
        If bmBK3.gvInputCustCheck = "Y" And miTblSeq = 0 Then '輸入客數..
            If bmBase.ValFS(msAreaNo) < 90 Then
                Select Case bmBase.LeftFS(msTblName, 2)
                    Case bmBase._T("外賣", ""), bmBase._T("外帶", ""), bmBase._T("外送", ""), bmBase._T("收支", ""), bmBase._T("支出", ""), bmBase._T("試單", ""), bmBase._T("測試", ""), bmBase._T("訂金", ""), bmBase._T("預點", ""), "TO"
                        GoTo ShowMove
                    Case Else
                        If GetCustTotal() = False Then
                            fmTblInfo.ClearTblStatus(msTblName)
                            GoTo ExitSub
                        End If
                End Select
            Else
                ' In areas from 90 up, IXLATO starts with a count of 1.
                If bmBK3.gvCustApp = "IXLATO" Then
                    cmdCustTotal.Text = "1" & bmBase._T("人", "")
                    cmdCustTotal.Tag = 1
                End If

            End If
        End If

ShowMove:

        ' Defaults first, then database rights, since the second call only overrides individual
        ' buttons.
        SetDefaultGrpRight()
        ChkGrpRightCode()


        DoEvents()

        ' This runs after the rights are applied, so a database right cannot re-enable cmdOK for
        ' pre-order tables.
        If bmBase.LeftFS(msTblName, 2) = bmBase._T("預點", "") Then
            cmdOK.Enabled = False
            vMsg = bmBase._T("預點區應該用[暫保留]暫存點單..", "")
            bmBase.DisplblMsg(lblMsg, vMsg, 0)
        End If
        If bmBK3.gsTableService = "Y" Then
            ' For example, "A1" with a gvNoByDate ending in "123456" gives HT123456_A1.txt under
            ' App.Path. The file is deleted after loading into fgTmp, so it is read once, and the
            ' totals are then recalculated.
            vFilePath = App.Path & "\HT" & bmBase.RightFS(bmBK3.gvNoByDate, 6) & "_" & msTblName & ".txt"
            If bmBase.FileExists(vFilePath) = True Then
                fgTmp.LoadGrid(vFilePath, C1.Win.C1FlexGrid.FileFormatEnum.TextComma, C1.Win.C1FlexGrid.FileFlags.None, System.Text.Encoding.Default)
                File.Delete(bmBase.FSPath(vFilePath))
                CalcTotal()
            End If
        End If
        ' Blocks until the order form closes.
        ShowDialog()

ExitSub:

        On Error Resume Next
        Exit Sub

ErrHandle:
        bmBase.ErrorProc(bmBK3.gPOSID & "_POSOrder")
        Resume Next

    End Sub

    ''' <summary>
    ''' Returns True only after the count is stored in both cmdCustTotal.Text and Tag. Cancelling or
    ''' invalid input leaves the previous values unchanged.
    ''' </summary>
    Private Function GetCustTotal() As Boolean
        On Error GoTo ErrHandle

        Dim vCustTotal As Integer

        GetCustTotal = False

        vCustTotal = bmBase.ValFS(cmdCustTotal.Tag)

        ' When gsInputCustCount is set, the count form is prefilled with the total and four
        ' sub-counts, and they are read back only after it confirms.
        If bmBK3.gsInputCustCount <> "" Then
            fmCustCount.txtCustCount.Text = vCustTotal
            fmCustCount.txtCustCount1.Text = mvCustCount01
            fmCustCount.txtCustCount2.Text = mvCustCount02
            fmCustCount.txtCustCount3.Text = mvCustCount03
            fmCustCount.txtCustCount4.Text = mvCustCount04
            If fmCustCount.InputCustCount(vCustTotal) = False Then GoTo ExitSub
            mvCustCount01 = Val(fmCustCount.txtCustCount1.Text)
            mvCustCount02 = Val(fmCustCount.txtCustCount2.Text)
            mvCustCount03 = Val(fmCustCount.txtCustCount3.Text)
            mvCustCount04 = Val(fmCustCount.txtCustCount4.Text)
            cmdCustTotal.Text = vCustTotal & bmBase._T("人", "")
            cmdCustTotal.Tag = vCustTotal
        Else
            Dim vInputCustCount0 As String
            Dim vMsg2, vInputCustCount As String
            If frmNumKey.ShowInput(vInputCustCount, bmBase._T("請輸入客數", ""), "") = False Then GoTo ExitSub
            ' Empty input is treated like a cancel.
            If vInputCustCount = "" Then GoTo ExitSub

            ' A parameter value of "Y" turns off the 1 to 999 range check, so "0" is accepted only
            ' then.
            vInputCustCount0 = FitsDB.goFC.Param("InputCustCount0", "")
            vCustTotal = bmBase.ValFS(vInputCustCount)
            If vInputCustCount0 <> "Y" Then
                If bmBase.ValFS(vCustTotal) <= 0 Or bmBase.ValFS(vCustTotal) > 999 Then
                    vMsg2 = bmBase._T("輸入值錯誤", "")
                    frmMsg.ShowMsg(vMsg2, "", False)
                    GoTo ExitSub
                End If
            End If

            cmdCustTotal.Text = vCustTotal & bmBase._T("人", "")
            cmdCustTotal.Tag = vCustTotal
        End If

        GetCustTotal = True

ExitSub:

        On Error Resume Next
        Exit Function

ErrHandle:
        bmBase.ErrorProc(bmBK3.gPOSID & "_GetCustTotal")
        Resume Next

    End Function

End Class
