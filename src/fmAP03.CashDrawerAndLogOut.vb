' Handles the cash-drawer button, re-login, the admin log viewer and switching order lines in and
' out of free (招待) status. The cash-drawer click checks a password according to
' gvCashDrawerPassword and then calls KickCashDrawer, which sends the open command. Log out shows
' the login screen again and then rebuilds group rights. sendItem_Free reads one row of the fgTmp
' grid and updates ORDERI through goFC, either cancelling a free mark or making all or part of the
' quantity free. It then mirrors the change in the grid, calls CalcTotal, and calls
' UpdateOrderHAmt to re-sum the header total.
Imports ADODB
Imports AP03.bmBK3

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Column of fgTmp that holds the line's mark: "F" means the line is free, and a numeric value
    ''' above zero blocks freeing because the line was returned.
    ''' </summary>
    Private Const FGTMP_DelMark As Integer = 11

    ''' <summary>
    ''' Does nothing when either the port or the drawer type is unset. Otherwise it shows the port
    ''' in lblMsg before sending the open command, and any error goes to ErrorProc.
    ''' </summary>
    Public Sub KickCashDrawer()
        On Error GoTo ExitSub

        Dim vMsg As String = "", vErrPos As String = ""

        '開錢箱
        If mvCashDrawerPort = "" Then Exit Sub
        If mvCashDrawerType = "" Then Exit Sub

        vMsg = "錢箱連接埠:" & mvCashDrawerPort
        DisplblMsg(lblMsg, vMsg, 0)

        OPENCASHDRAWER(mvCashDrawerType, mvCashDrawerPort)

        Exit Sub
ExitSub:
        ErrorProc(gPOSID & "_KickCashDrawer")
    End Sub

    Private Sub cmdCashDrawer_Click(sender As Object, e As EventArgs) Handles cmdCashDrawer.Click
        On Error GoTo ExitSub
        Dim vvInput As Object
        Dim vMsg As String

        ' An empty setting opens the drawer with no prompt. "USER" or "CARD" encrypts the typed
        ' input with IDCryptB and compares it with gUserPwd. Any other value is itself the
        ' password and is compared as plain text. A failed or cancelled prompt leaves the drawer
        ' shut.
        Select Case gvCashDrawerPassword
            Case ""
            Case "USER", "CARD"
                If frmANumKey.EnterPWD(vvInput, "") = False Then Exit Sub
                '檢查輸入的密碼
                If gUserPwd <> IDCryptB(vvInput) Then
                    vMsg = _T("密碼檢查錯誤", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                    Exit Sub
                End If

            Case Else
                If frmANumKey.EnterPWD(vvInput, "") = False Then Exit Sub
                '檢查輸入的密碼
                If vvInput <> gvCashDrawerPassword Then
                    vMsg = _T("開錢箱密碼錯誤", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                    Exit Sub
                End If
        End Select

        KickCashDrawer()

        Exit Sub
ExitSub:
        ErrorProc(gPOSID & "_cmdCashDrawer_Click")
    End Sub

    ''' <summary>
    ''' Has no action; only the error handler is wired.
    ''' </summary>
    Private Sub lblMode_Click(sender As Object, e As EventArgs) Handles lblMode.Click
        On Error GoTo ExitSub

        Exit Sub
ExitSub:
        ErrorProc(gPOSID & "_lblMode_Click")
    End Sub
    Private Sub lblUserID_Click(sender As Object, e As EventArgs) Handles lblUserID.Click
        On Error GoTo ExitSub


        ' Only the ADMIN group, matched case-insensitively, may open the log file from the user
        ' label.
        Select Case UCase(gGrpID)
            Case "ADMIN"
                OpenTxtFile(gLOGFile)
        End Select

        Exit Sub
ExitSub:
        ErrorProc(gPOSID & "_lblUserID_Click")
    End Sub
    Private Sub cmdLogOut_Click(sender As Object, e As EventArgs) Handles cmdLogOut.Click
        On Error GoTo ExitSub

        ' Under the "BHQ" menu title the handler returns before rights are touched. In any other
        ' case, cancelling the login ends the application, and a successful login refreshes the
        ' user label before the rights are rebuilt.
        Select Case gIDMENUTitle
            Case "BHQ"
                Exit Sub
            Case Else
                '登入螢幕
                If fmAPLogin.ShowLogin(goFC_IDMENU, "") = False Then
                    Application.Exit() : End
                End If
                lblUserID.Text = gUserID
        End Select

        ' Resets to the default rights first so that ChkGrpRightCode applies the new user's group
        ' on a clean slate.
        SetDefaultGrpRight()
        ChkGrpRightCode()

        Exit Sub
ExitSub:
        ErrorProc(gPOSID & "_cmdLogOut_Click")
    End Sub
    ''' <summary>
    ''' Rewrites ORDERH.OrderAmt as the sum of the order's unposted ORDERI amounts. For example,
    ''' lines of 100, 0 and 50 give 150. It is called after every free change so the header matches
    ''' the lines.
    ''' </summary>
    Private Sub UpdateOrderHAmt(psOrderPID As String)
        On Error GoTo ExitSub
        Dim larOrderHAmt As Decimal
        Dim liCnt As Integer
        Dim lrT As FitsRS

        WriteLog("UpdateOrderHAmt" & psOrderPID)

        ' Only lines whose OPDate is NULL count, and the sum is rounded to two places by
        ' TrimAmtFS.
        vSQL = " Select Sum(Amt) as OrderAmt From ORDERI "
        vSQL = vSQL & " Where OPDate is NULL "
        vSQL = vSQL & "   AND OrderPID = " & QuotStr(psOrderPID, False)
        lrT = goFC.Execute(vSQL)
        If lrT.EOF() = False Then
            larOrderHAmt = ValFS(lrT.Item("OrderAmt") & "")
            '調整金額為2位
            larOrderHAmt = TrimAmtFS(larOrderHAmt)
        Else
            larOrderHAmt = 0
        End If


        vSQL = "UPDATE ORDERH SET OrderAmt = " & larOrderHAmt
        vSQL = vSQL & " WHERE OrderPID = " & QuotStr(psOrderPID, False)
        vSQL = vSQL & "   AND OPDate is NULL"
        goFC.Execute(vSQL, liCnt)
        ' Exactly one unposted header row is expected. Any other count is written to the log and
        ' to WriteAPLog, but no error is raised to the caller.
        If liCnt <> 1 Then
            Dim lsErr As String
            lsErr = _T("更新點單主檔失敗", "") & psOrderPID
            WriteLog(lsErr & ":" & vSQL)

            Call WriteAPLog(App.EXEName, "ItemReturn", lsErr, Nothing)

        End If

        Exit Sub
ExitSub:
        ErrorSave(gPOSID & ":UpdateOrderHAmt", "")
    End Sub

    ''' <summary>
    ''' piRow is the fgTmp row and piRNo is the ORDERI record key. The grid columns used are 3 for
    ''' quantity, 4 for amount and 5 for price.
    ''' </summary>
    Private Sub sendItem_Free(piRow As Integer, piRNo As Integer)
        On Error GoTo ExitSub
        Dim larQty As Decimal
        Dim larPrice As Decimal
        Dim larAmt As Decimal
        Dim larNewQty As Decimal
        Dim lrT As FitsRS
        Dim lsRemark As String
        Dim lsTextCode As String
        Dim lsDelMark As String
        Dim lsItemNote As String
        Dim lsFreeCode As String
        Dim lsFreeNote As String
        Dim lsSendPID As String
        Dim iRtn As Integer

        Dim row As Integer = piRow


        WriteLog("sendItem_Free")

        larQty = ValFS(fgTmp.Item(row, 3))
        larPrice = ValFS(fgTmp.Item(row, 5))
        larAmt = ValFS(fgTmp.Item(row, 4))


        lsDelMark = fgTmp.Item(row, FGTMP_DelMark)
        lsItemNote = fgTmp.Item(row, FGTMP_ItemNote)


        ' Validation failures show a message and leave through UNITEND without touching the
        ' database.
        If ValFS(lsDelMark) > 0 Then
            lsTextCode = _T("本項已作過退單, 無法設定招待", "")
            frmMsg.ShowMsg(lsTextCode, "", False)
            GoTo UNITEND
        End If

        If larPrice < 0 Then
            lsTextCode = _T("價格非正數, 無法設定招待", "")
            frmMsg.ShowMsg(lsTextCode, "", False)
            GoTo UNITEND
        End If

        If larQty <= 0 Then
            lsTextCode = _T("數量小於1,無法設定招待", "")
            frmMsg.ShowMsg(lsTextCode, "", False)
            Exit Sub
        End If

        If larAmt < 0 Then
            lsTextCode = _T("金額非正數, 無法設定招待", "")
            frmMsg.ShowMsg(lsTextCode, "", False)
            GoTo UNITEND
        End If

        ' Order key built as table name, dash and sequence; for example table "A1" with sequence 3
        ' gives "A1-3". UpdateOrderHAmt uses it to find the header.
        lsSendPID = msTblName & "-" & miTblSeq


        ' And binds tighter than Or, so this is (price > 0 and amount = 0) or mark "F". For
        ' example, price 120 with amount 0 takes the cancel path even without the mark.
        If larPrice > 0 And larAmt = 0 Or UCase(lsDelMark) = "F" Then


            lsTextCode = _T("是否要取消招待", "")

            If Not frmSure.ShowMsg(lsTextCode, "", True) Then GoTo UNITEND

            ' Cancelling restores the full amount as qty × price and removes the reason that was
            ' appended after the last "." (the whole remark when there is no ".").
            larAmt = larQty * larPrice
            If InStrRev(lsItemNote, ".") > 0 Then lsItemNote = lsItemNote.Substring(0, InStrRev(lsItemNote, ".") - 1) Else lsItemNote = ""

            ' Restores the amount and the stripped remark and clears the mark, keyed only by RNo.
            vSQL = "Update OrderI set Amt = " & larAmt
            vSQL = vSQL & " , Remark = " & QuotStr(lsItemNote, False)
            vSQL = vSQL & " , Delmark = '' "
            vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
            vSQL = vSQL & " Where RNo = " & piRNo


            goFC.Execute(vSQL, iRtn) '取消招待, 回復原狀

            ' The grid row is updated to match the database before CalcTotal reads it.
            fgTmp.Item(row, 4) = larAmt
            fgTmp.Item(row, FGTMP_ItemNote) = lsItemNote
            fgTmp.Item(row, FGTMP_DelMark) = ""

            Call CalcTotal()

            Call UpdateOrderHAmt(lsSendPID)

        Else

            ' With more than one portion, the user enters how many to make free, starting from the
            ' full quantity. The entry must be from 1 up to the ordered quantity.
            If larQty > 1 Then

                lsTextCode = _T("輸入要招待的份數", "")
                lsRemark = CStr(larQty)
                If Not frmNumKey.ShowInput(lsRemark, lsTextCode, "") Then GoTo UNITEND

                larNewQty = ValFS(lsRemark)
                If larNewQty <= 0 Then
                    lsTextCode = _T("輸入份數需大於0", "")
                    frmMsg.ShowMsg(lsTextCode, "", False)
                    GoTo UNITEND
                End If

                If larNewQty > larQty Then
                    lsTextCode = _T("輸入份數大於>原點數量", "")
                    frmMsg.ShowMsg(lsTextCode, "", False)
                    GoTo UNITEND
                End If

            Else
                larNewQty = larQty
            End If

            ' Reasons come from xxCODE under either code type. When none exist, fixed options "F"
            ' and "T" are offered, with descriptions taken from GetCodeDscp or from the built-in
            ' defaults.
            vSQL = "SELECT Code, Dscp "
            vSQL = vSQL & " From xxCODE "
            vSQL = vSQL & " Where ( CodeType = 'FREETYPE' or CodeType = 'FreeTypeCode' ) "
            vSQL = vSQL & " ORDER BY CODE "
            lrT = goFC.Execute(vSQL)
            If lrT.EOF() = True Then
                frmCombo.fgCode.Rows = 1
                frmCombo.fgCode.Item(0, 1) = _T("說明", "")
                If goFC.GetCodeDscp("FreeTypeCode", "F", lsFreeNote) = False Then lsFreeNote = _T("公關", "")
                frmCombo.fgCode.AddItem("F" & vbTab & lsFreeNote)
                If goFC.GetCodeDscp("FreeTypeCode", "T", lsFreeNote) = False Then lsFreeNote = _T("試吃", "")
                frmCombo.fgCode.AddItem("T" & vbTab & lsFreeNote)
                If frmCombo.SelectItem(lsFreeCode, lsFreeNote, "", "") = False Then GoTo UNITEND
            Else
                If frmCombo.PickRST(lrT, lsFreeCode, lsFreeNote, _T("代碼", ""), _T("說明", "")) = False Then GoTo UNITEND
            End If



            ' When the whole quantity is free, the line is changed in place with amount 0 and mark
            ' "F". The reason is appended after a "." so that a later cancel can strip it; for
            ' example, note "少冰" with reason "公關" becomes "少冰.公關". For RALRENOR with no note, the
            ' remark starts with "." so a cancel leaves an empty remark.
            If larNewQty = larQty Then
                larAmt = 0

                If lsItemNote <> "" Then
                    lsFreeNote = lsItemNote & "." & lsFreeNote
                Else
                    Select Case gvCustApp
                        Case "RALRENOR" : lsFreeNote = "." & lsFreeNote
                    End Select
                End If


                vSQL = "Update OrderI set Amt = " & larAmt
                vSQL = vSQL & " , Remark = " & QuotStr(lsFreeNote, False)
                vSQL = vSQL & " , Delmark = " & QuotStr("F", False)
                vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
                vSQL = vSQL & " Where RNo = " & piRNo
                goFC.Execute(vSQL, iRtn)

                fgTmp.Item(row, 4) = larAmt
                fgTmp.Item(row, FGTMP_ItemNote) = lsFreeNote
                fgTmp.Item(row, FGTMP_DelMark) = "F"

                Call CalcTotal()

                Call UpdateOrderHAmt(lsSendPID)

                Exit Sub
            End If


            ' For a partial free, the value moved is the free quantity times the price. For
            ' example, qty 3 at price 50 with 1 free gives 50: a new line with qty 1 and amount 0
            ' is added, and the original becomes qty 2 with amount 150 − 50 = 100.
            larAmt = larNewQty * larPrice


            Dim lOrderI As ORDERI

            lOrderI = New ORDERI

            ' The new line copies the order identity, table, user, store and item data from the
            ' grid row. It records the check number held in cmdCheck.Tag and the current time.
            lOrderI.RefCheckNo = cmdCheck.Tag
            lOrderI.OrderPID = lsSendPID

            lOrderI.TblName = msTblName

            lOrderI.OrderDate = gOPDate
            lOrderI.TblSeq = miTblSeq

            lOrderI.POSID = gPOSID

            lOrderI.OrderUserID = gUserID

            lOrderI.StoreID = gStoreID
            lOrderI.OrderTime = Date.Now.ToString("HH:mm:ss")

            lOrderI.ListNo = 1
            lOrderI.TypeNo = Val(fgTmp.Item(row, 8))
            lOrderI.ItemName = fgTmp.Item(row, 1)        'Item-name
            lOrderI.ItemCode = fgTmp.Item(row, Fgtmp_ItemCode)
            lOrderI.ItemType = fgTmp.Item(row, 7)
            lOrderI.Price = larPrice
            lOrderI.Qty = larNewQty
            lOrderI.Amt = 0
            lOrderI.PriceType = fgTmp.Item(row, 6)
            lOrderI.PriceCap = fgTmp.Item(row, 2)
            lOrderI.KPort = _T("補單", "")    'Dept
            lOrderI.RefKPType = fgTmp.Item(row, 9)
            Select Case gvCustApp
                Case "RALRENOR" : lOrderI.Remark = "." & lsFreeNote
                Case Else : lOrderI.Remark = lsFreeNote
            End Select

            lOrderI.DelMark = "F"
            lOrderI.ServType = ""
            ' An area number of 90 or more, or a table name starting with the take-out or delivery
            ' prefix, marks the free line as take-out.
            If Val(msAreaNo) >= 90 Then
                lOrderI.ServType = _T("外帶", "")
            Else
                Dim lsHead As String
                lsHead = LeftFS(msTblName, 2)
                Select Case (lsHead)
                    Case _T("外帶", ""), _T("外送", "")
                        lOrderI.ServType = _T("外帶", "")
                End Select
            End If

            ' The new line is inserted before the original is reduced, so a failed insert leaves
            ' the original line unchanged.
            If lOrderI.AddNew(goFC) = False Then
                lsTextCode = _T("新增點單明細失敗", "")
                frmMsg.ShowMsg(lsTextCode, "", False)
                GoTo UNITEND
            End If



            ' Relative update, so the original line's amount and quantity are reduced by what
            ' moved to the free line rather than overwritten.
            vSQL = "Update OrderI set Amt = Amt - " & larAmt
            vSQL = vSQL & " , Qty = Qty - " & larNewQty
            vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
            vSQL = vSQL & " Where RNo = " & piRNo
            goFC.Execute(vSQL, iRtn)

            lsRemark = lOrderI.ItemName & _T("=> 招待修改數量: ", "") & larQty & "=>" & (larQty - larNewQty)
            WriteLog(lsRemark)


            ' Mirrors the reduced amount and quantity in the existing grid row.
            fgTmp.Item(row, 4) = Val(fgTmp.Item(row, 4)) - CDbl(larAmt)
            fgTmp.Item(row, 3) = (larQty - larNewQty)

            ' Copies the new record into an OrderItem so AddFgTmp can show it as its own grid row;
            ' the store ID goes into CtrlFlag.
            Dim llOrderI As OrderItem
            llOrderI = New OrderItem
            llOrderI.ListNo = lOrderI.ListNo
            llOrderI.ItemName = lOrderI.ItemName
            llOrderI.TypeNo = lOrderI.TypeNo
            llOrderI.Remark = lOrderI.Remark
            llOrderI.ItemCode = lOrderI.ItemCode
            llOrderI.CtrlFlag = lOrderI.StoreID
            llOrderI.KPType = lOrderI.RefKPType
            llOrderI.ItemType = lOrderI.ItemType
            llOrderI.DelMark = lOrderI.DelMark
            llOrderI.Price = lOrderI.Price
            llOrderI.PriceCap = lOrderI.PriceCap
            llOrderI.PriceType = lOrderI.PriceType
            llOrderI.Qty = lOrderI.Qty
            llOrderI.Amt = lOrderI.Amt
            llOrderI.ServType = lOrderI.ServType
            llOrderI.RNo = lOrderI.RNo
            Call AddFgTmp(llOrderI, 0)


            ' Totals and the header amount are recomputed only after both lines and the grid are
            ' updated.
            Call CalcTotal()

            Call UpdateOrderHAmt(lsSendPID)

        End If

' Shared exit for cancelled prompts and failed checks; no changes have been written to the
' database when this exit is taken.
UNITEND:
        Exit Sub

ExitSub:
        ErrorProc(gPOSID & "_SendItem_Free")
    End Sub

End Class
