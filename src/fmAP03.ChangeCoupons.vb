' Handles coupon work on the checkout form, all of it reading and appending rows of the order grid
' fgTmp. One function turns a negative checkout amount, left by AHQ-noted Hi-Q coupon rows, into
' electronic remainder coupons of 100, 50, 10 and 1 issued through HIQbm_CouponSendAuto, adding a
' grid row for each success. A double-click handler lets staff type a manual discount, gated by a
' parameter and an optional password, then recalculates through CalcCheckAmt. A third function
' scans a gift-ticket barcode, queries ProcAPICTK, and appends either a sale row (then saves the
' order) or a negative redemption row. Option Strict Off is needed because many locals are Object
' and are compared with strings and numbers late-bound.
Option Strict Off
Option Explicit On

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the user confirmed and all four issuing loops ran; psFlag is set to
    ''' "Y" as soon as any qualifying AHQ row is seen, even if the function later returns False.
    ''' </summary>
    Function DRADAVEX_MGAddRemain(psAmount As Integer, ByRef psFlag As String) As Boolean
        On Error GoTo MyErrorHandler
        Dim vRtn As Boolean = False

        Dim i As Object
        Dim vCnt100 As Object
        Dim vCnt50 As Object
        Dim vCnt10 As Object
        Dim vCnt1 As Object
        Dim j As Object
        Dim vErrMsg As String

        Dim vTmpStr As String

        Dim psvEVITEMNo As Object
        Dim psvEVSEQNo As Object
        Dim psvEVDNO As Object
        ' Becomes "Y" only after the user answers [是] to the confirmation; every other path leaves
        ' through ExitSub with the result still False.
        Dim vOKFlag As Object = "N"

        ' Scans every grid row; a row qualifies when its name is one of the three Hi-Q coupon
        ' items, column 3 is positive and its note starts with "AHQ".
        For i = 1 To fgTmp.Rows - 1
            If (fgTmp(i, 1) = "Hi-Q禮券 餘額券" Or fgTmp(i, 1) = "Hi-Q健康禮券" Or fgTmp(i, 1) = "Hi-Q厚道禮券") Then
                vTmpStr = LeftFS(fgTmp(i, FGTMP_ItemNote), 3)

                If (fgTmp(i, 3) > 0) Then
                    If (vTmpStr = "AHQ") Then
                        psFlag = "Y"
                        ' A remainder coupon needs a bound member, so a missing VIP number aborts
                        ' before any confirmation is shown.
                        If (lblVipNo.Text = "") Then
                            vErrMsg = "" & vbCrLf
                            vErrMsg += "本交易有墨攻TK票券, 並且產生餘額" & vbCrLf & vbCrLf
                            vErrMsg += "會員尚未綁定, 請先作VIP查詢"
                            frmMsg.ShowMsg(vErrMsg, "", False)
                            GoTo ExitSub
                        End If

                        vMsg = "" & vbCrLf
                        vMsg += "本交易有使用墨攻券且結帳金額為負數" & vbCrLf & vbCrLf
                        vMsg += "即將發動新增電子餘額券. " & vbCrLf & vbCrLf
                        vMsg += "如果還要增加品項請按 [否]" & vbCrLf & vbCrLf
                        vMsg += "按下 [是] 將開始自動發動作業(螢幕會鎖住直到完成)"
                        ' The prompt sits inside the row loop, so with several qualifying rows the
                        ' user is asked once per row and a single [否] aborts the whole operation.
                        If (frmSure.ShowMsg(vMsg, "", True)) Then
                            vOKFlag = "Y"
                        Else
                            GoTo ExitSub
                        End If
                    End If
                End If
            End If
        Next

        If vOKFlag = "Y" Then
        Else
            GoTo ExitSub
        End If

        ' psAmount is expected to be negative; VB's \ truncates toward zero and Mod keeps the sign
        ' of the dividend, so negating each quotient yields positive counts. Example psAmount =
        ' -287: -287 \ 100 = -2 gives 2 hundreds, j = -87.
        vCnt100 = -1 * (psAmount \ 100)

        ' j keeps the sign of psAmount. Continuing the example: -87 \ 50 = -1 gives 1 fifty.
        j = psAmount Mod 100
        vCnt50 = -1 * (j \ 50)

        ' Continuing: -87 Mod 50 = -37, so -37 \ 10 = -3 gives 3 tens and -37 Mod 10 = -7 gives 7
        ' ones; 200 + 50 + 30 + 7 = 287. A positive psAmount gives negative counts, and the For
        ' loops below then run zero times.
        vCnt10 = -1 * ((j Mod 50) \ 10)
        vCnt1 = -1 * ((j Mod 50) Mod 10)

        vMsg = "餘額金額為 : " & psAmount & vbCrLf
        vMsg += "即將發動 :" & vbCrLf
        vMsg += "百元券 : " & vCnt100 & " 張 " & vbCrLf
        vMsg += "五十元券 : " & vCnt50 & " 張 " & vbCrLf
        vMsg += "十元券 : " & vCnt10 & " 張 " & vbCrLf
        vMsg += "一元券 : " & vCnt1 & " 張 "

        Call frmMsg.ShowMsg(vMsg, "", False)
        ' The form stays disabled while coupons are issued; both the normal end and the error
        ' handler turn it back on.
        Me.Enabled = False

        For i = 1 To vCnt100
            Dim psItemAmount As String = "墨攻票券抵用券面額100元"
            Dim psQty As String = "1"
            Dim psEVITEMNo As String
            Dim psEVSEQNo As String
            Dim psEVDNO As String
            Dim vHGRtn As Boolean

            ' The item, sequence and document numbers left in the locals after one call are
            ' carried through the psv variables into the next call, across all four loops,
            ' starting from Nothing.
            psEVITEMNo = psvEVITEMNo
            psEVSEQNo = psvEVSEQNo
            psEVDNO = psvEVDNO
            vHGRtn = HIQbm_CouponSendAuto(psItemAmount, psQty, psEVITEMNo, psEVSEQNo, psEVDNO)
            psvEVDNO = psEVDNO
            psvEVSEQNo = psEVSEQNo
            psvEVITEMNo = psEVITEMNo

            ' A failed issue only shows a message and the loop goes on, so the grid can end up
            ' with fewer coupon rows than the counts shown to the user.
            If vHGRtn = False Then
                vErrMsg = vbCrLf & "銷售票券失敗"
                frmMsg.ShowMsg(vErrMsg, "", False)

            Else
                ' The grid row records the document and sequence numbers that came back from the
                ' issuing call.
                DRADAVEX_FGTMPADD("墨攻票券抵用券面額100元", "1", psvEVDNO, psvEVSEQNo)
            End If
        Next

        ' The 50, 10 and 1 loops repeat the 100 loop exactly, differing only in the item name
        ' passed to the issuing call and to the grid row.
        For i = 1 To vCnt50
            Dim psItemAmount As String = "墨攻票券抵用券面額50元"
            Dim psQty As String = "1"
            Dim psEVITEMNo As String
            Dim psEVSEQNo As String
            Dim psEVDNO As String
            Dim vHGRtn As Boolean

            psEVITEMNo = psvEVITEMNo
            psEVSEQNo = psvEVSEQNo
            psEVDNO = psvEVDNO
            vHGRtn = HIQbm_CouponSendAuto(psItemAmount, psQty, psEVITEMNo, psEVSEQNo, psEVDNO)
            psvEVDNO = psEVDNO
            psvEVSEQNo = psEVSEQNo
            psvEVITEMNo = psEVITEMNo

            If vHGRtn = False Then
                vErrMsg = vbCrLf & "銷售票券失敗"
                frmMsg.ShowMsg(vErrMsg, "", False)

            Else
                DRADAVEX_FGTMPADD("墨攻票券抵用券面額50元", "1", psvEVDNO, psvEVSEQNo)
            End If
        Next

        For i = 1 To vCnt10
            Dim psItemAmount As String = "墨攻票券抵用券面額10元"
            Dim psQty As String = "1"
            Dim psEVITEMNo As String
            Dim psEVSEQNo As String
            Dim psEVDNO As String
            Dim vHGRtn As Boolean

            psEVITEMNo = psvEVITEMNo
            psEVSEQNo = psvEVSEQNo
            psEVDNO = psvEVDNO
            vHGRtn = HIQbm_CouponSendAuto(psItemAmount, psQty, psEVITEMNo, psEVSEQNo, psEVDNO)
            psvEVDNO = psEVDNO
            psvEVSEQNo = psEVSEQNo
            psvEVITEMNo = psEVITEMNo

            If vHGRtn = False Then
                vErrMsg = vbCrLf & "銷售票券失敗"
                frmMsg.ShowMsg(vErrMsg, "", False)

            Else
                DRADAVEX_FGTMPADD("墨攻票券抵用券面額10元", "1", psvEVDNO, psvEVSEQNo)
            End If
        Next

        For i = 1 To vCnt1
            Dim psItemAmount As String = "墨攻票券抵用券面額1元"
            Dim psQty As String = "1"
            Dim psEVITEMNo As String
            Dim psEVSEQNo As String
            Dim psEVDNO As String
            Dim vHGRtn As Boolean

            psEVITEMNo = psvEVITEMNo
            psEVSEQNo = psvEVSEQNo
            psEVDNO = psvEVDNO
            vHGRtn = HIQbm_CouponSendAuto(psItemAmount, psQty, psEVITEMNo, psEVSEQNo, psEVDNO)
            psvEVDNO = psEVDNO
            psvEVSEQNo = psEVSEQNo
            psvEVITEMNo = psEVITEMNo

            If vHGRtn = False Then
                vErrMsg = vbCrLf & "銷售票券失敗"
                frmMsg.ShowMsg(vErrMsg, "", False)

            Else
                DRADAVEX_FGTMPADD("墨攻票券抵用券面額1元", "1", psvEVDNO, psvEVSEQNo)
            End If
        Next

        ' Reached only when all loops finish; the result becomes True no matter how many single
        ' issues failed.
        Me.Enabled = True

        vRtn = True
ExitSub:
        Return vRtn
' Any runtime error logs the function name, re-enables the form and returns the current vRtn,
' which is still False at every point where an error can occur.
MyErrorHandler:
        Call ErrorProc("DRADAVEX_MGAddRemain")
        Me.Enabled = True
        GoTo ExitSub
        Resume Next

    End Function

    ''' <summary>
    ''' Manual discount entry: the amount typed on the numeric keypad replaces the discount shown
    ''' and the check amount is recomputed.
    ''' </summary>
    Private Sub lblDiscount_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDiscount.DoubleClick
        On Error GoTo MyErrorHandler

        Dim vInputDiscountFree As String
        Dim vOrderAmt As Object
        Dim vRtn As Object
        Dim vPwd As Object

        ' The feature is off unless the InputDiscountFree parameter is exactly "Y"; a missing
        ' parameter falls back to an empty string and exits.
        vInputDiscountFree = goFC.Param("InputDiscountFree", "")
        If (vInputDiscountFree <> "Y") Then Exit Sub

        ' The password prompt appears only when a discount password is configured; cancelling the
        ' prompt or entering a wrong password leaves the discount unchanged.
        If Trim(mvDiscountPassword) <> "" Then
            If (frmANumKey.EnterPWD(vPwd, "") = False) Then Exit Sub

            If (vPwd <> mvDiscountPassword) Then
                vMsg = "作業密碼錯誤.."
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
            End If
        End If

        vOrderAmt = Val(Format(lblOrderAmt.Text))

        ' Cancelling the keypad exits with the previous discount intact; Val turns non-numeric
        ' input into 0.
        If (frmNumKey.ShowInput(vRtn, "", "")) Then
            vRtn = Val(vRtn)
        Else
            Exit Sub
        End If

        ' The Tag holds the numeric amount for later calculation, while the Text holds the
        ' formatted display.
        lblDiscount.Text = Format(vRtn, gAmtFmt)
        lblDiscount.Tag = vRtn
        cmdDiscount.Tag = "折讓"
        ' A zero discount clears the 折讓 marker on cmdDiscount, so no discount entry is kept for
        ' the order.
        If Val(vRtn) = 0 Then cmdDiscount.Tag = ""

        ' Must run after the Tag is set so the recalculation picks up the new discount.
        Call CalcCheckAmt()

ExitSub:
        Exit Sub
MyErrorHandler:
        Call ErrorProc("fmCheck_txtDiscount_DblClick")
        GoTo ExitSub
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True once the scanned ticket is accepted, or once the API call succeeds for item
    ''' names that no branch handles; every rejection shows a message and returns False.
    ''' </summary>
    Function Redeem_Daldato_TK(psIteamName As String, psMsTblname As String)
        On Error GoTo MyErrorHandler

        Dim vRtn As Object = False
        Dim vTmpItemNote As String
        Dim vRedeemL As String
        Dim vRedeemC As String
        Dim vMsg As String

        ' Set by the grid scan when a Louisa or Chingyan redemption row is already present, so the
        ' two brands cannot be mixed in one order.
        vRedeemL = "N"
        vRedeemC = "N"

        Dim vScanData As String = ""


        If (frmANumKey.ShowInput2(vScanData, _T("請掃描票券條碼", ""), "") = False) Then
            vMsg = _T("條碼錯誤請重新掃描抵用券上的條碼", "")
            MsgBox(vMsg)
            GoTo ExitSub
        End If



        Dim UDT_TK As New UDT_CTK
        Dim OrderItem As fmAP03.OrderItem

        Dim vArray() As String
        Dim vOK As Boolean
        Dim i As Integer
        Dim vItemNotePrefix As String
        Dim vCYTicketUse As String

        ' Grid notes for tickets are "~" plus the ticket number, so this exact string detects a
        ' ticket that was already scanned.
        vTmpItemNote = "~" & vScanData

        For i = 1 To fgTmp.Rows - 1
            If fgTmp(i, FGTMP_ItemNote) = vTmpItemNote Then
                vMsg = "券號: " & vScanData & vbCrLf
                vMsg += "已經重複輸入, 請確認券號"
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitSub
            End If

            Select Case fgTmp(i, 1)
                Case "路易莎總公司禮券(核銷)"
                    vRedeemL = "Y"
                Case "青焰禮券(核銷)"
                    vRedeemC = "Y"
            End Select
        Next

        ' The table name restricts which brand can be sold there: L tickets for 總部禮券 and C tickets
        ' for 青焰禮券.
        Select Case psMsTblname
            Case "總部禮券"
                If Not vScanData.StartsWith("L") Then
                    vMsg = _T("無法銷售本禮券, 禮券號碼: ", "") & vScanData & vbCrLf
                    vMsg = vMsg & _T("請選擇正確的銷售桌號與品項", "")
                    Call frmMsg.ShowMsg(vMsg, "", False)
                    GoTo ExitSub
                End If

            Case "青焰禮券"
                If Not vScanData.StartsWith("C") Then
                    vMsg = _T("無法銷售本禮券, 禮券號碼: ", "") & vScanData & vbCrLf
                    vMsg = vMsg & _T("請選擇正確的銷售桌號與品項", "")
                    Call frmMsg.ShowMsg(vMsg, "", False)
                    GoTo ExitSub
                End If
        End Select


        ' Accepted prefixes are L, C and TS; a TS ticket passes here, but its first character T
        ' matches neither L nor C below, so no row is added for it.
        If Not vScanData.StartsWith("L") Then
            If Not vScanData.StartsWith("C") Then
                If Not vScanData.StartsWith("TS") Then
                    vMsg = _T("無法使用本張禮券, 禮券號碼: ", "") & vScanData & vbCrLf
                    vMsg = vMsg & _T("禮券開頭必須為 L 或是 C 的券號", "")
                    Call frmMsg.ShowMsg(vMsg, "", False)
                    WriteLog(vMsg)
                    GoTo ExitSub
                End If
            End If
        End If


        If vScanData = "" Then
            GoTo ExitSub
        End If

        ' Sale item names query with QSELLTIK and the redemption item queries with QUERYTIK; any
        ' other name leaves TxnType unset.
        Select Case psIteamName
            Case "路易莎禮券銷售(單張)", "青焰禮券銷售(單張)"
                UDT_TK.TxnType = "QSELLTIK"
            Case "總公司禮券核銷"
                UDT_TK.TxnType = "QUERYTIK"
        End Select

        UDT_TK.TKAPID = "VALTANO"
        UDT_TK.TKNo = vScanData

        ' The timeout field is set to 2 before the call.
        UDT_TK.CALL_TIME_OUT = 2

        vOK = ProcAPICTK(UDT_TK, False)

        If vOK = False Then
            Call frmMsg.ShowMsg(UDT_TK.ErrorMsg, "", False)
            GoTo ExitSub
        End If

        ' RMSG is a comma-separated reply: field 0 equal to "0" means an error, field 2 is the
        ' sale price, field 3 is the sellable flag for sales and the face value for redemptions,
        ' and field 4 is the redeemable flag. A reply with fewer fields raises an error, which
        ' goes to the handler and returns False.
        vArray = Split(UDT_TK.RMSG, ",")

        Dim pPrefix As String
        ' Only the first character picks the brand branch, so TS becomes T.
        pPrefix = UDT_TK.TKNo.Substring(0, 1)

        If vArray(0) = "0" Then
            vMsg = "券號: " & UDT_TK.TKNo & vbCrLf
            vMsg = vMsg + "收到錯誤, 請拍照此訊息與發券單位聯繫" + vbCrLf
            vMsg = vMsg + UDT_TK.RMSG

            Call frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitSub
        End If

        Select Case psIteamName
            Case "路易莎禮券銷售(單張)", "青焰禮券銷售(單張)"

                If vArray(3) = "true" Then
                    Select Case pPrefix
                        Case "L"
                            OrderItem.TypeNo = "998"
                            OrderItem.ItemName = "路易莎總公司禮券(銷售)"

                            ' ValFS turns the price field into a number; the amount is positive
                            ' because this row is a sale.
                            OrderItem.Price = ValFS(vArray(2))
                            OrderItem.Qty = 1
                            OrderItem.Amt = OrderItem.Qty * OrderItem.Price

                            ' vItemNotePrefix is never assigned, so the note comes out as "~" plus
                            ' the ticket number, the same form the duplicate scan compares
                            ' against.
                            OrderItem.ItemNote = vItemNotePrefix & "~" & UDT_TK.TKNo

                            OrderItem.RowData = "LK"
                            OrderItem.ItemType = "NS"
                            OrderItem.ItemCode = ""
                            OrderItem.KPType = ""

                            AddFgTmp(OrderItem, 0)
                            fgTmp.Row = fgTmp.Rows - 1
                            CalcTotal()

                            ' Sale rows are saved to the order right away; if the save fails the
                            ' row stays in the grid but the function returns False.
                            If (SaveNewOrder(gOPDate, miTblSeq, "", "")) = False Then
                                vMsg = _T("點單資料錯誤", "")
                                Call frmMsg.ShowMsg(vMsg, "", False)
                                Call WriteAPLog(App.EXEName, "Redeem_Daldato_TK", "SaveNewOrder Error", Nothing)
                                GoTo ExitSub
                            End If
                        Case "C"
                            OrderItem.TypeNo = "998"
                            OrderItem.ItemName = "青焰禮券(銷售)"

                            OrderItem.Price = ValFS(vArray(2))
                            OrderItem.Qty = 1
                            OrderItem.Amt = OrderItem.Qty * OrderItem.Price

                            OrderItem.ItemNote = vItemNotePrefix & "~" & UDT_TK.TKNo

                            OrderItem.RowData = "LK"
                            OrderItem.ItemType = "NS"
                            OrderItem.ItemCode = ""
                            OrderItem.KPType = ""

                            AddFgTmp(OrderItem, 0)
                            fgTmp.Row = fgTmp.Rows - 1
                            CalcTotal()

                            If (SaveNewOrder(gOPDate, miTblSeq, "", "")) = False Then
                                vMsg = _T("點單資料錯誤", "")
                                Call frmMsg.ShowMsg(vMsg, "", False)
                                Call WriteAPLog(App.EXEName, "Redeem_Daldato_TK", "SaveNewOrder Error", Nothing)
                                GoTo ExitSub
                            End If

                    End Select
                Else
                    vMsg = "這張總公司券: 券號: " & UDT_TK.TKNo & vbCrLf
                    vMsg = vMsg + "無法銷售, 請與發券單位聯繫"
                    Call frmMsg.ShowMsg(vMsg, "", False)
                    GoTo ExitSub
                End If

            Case "總公司禮券核銷"
                ' Redemption rows are added with a negative amount and are not saved here, unlike
                ' sales.
                If vArray(4) = "true" Then
                    Select Case pPrefix
                        Case "L"
                            ' Rejects a Louisa redemption when a Chingyan redemption row is
                            ' already in the grid; the C branch checks the reverse.
                            If vRedeemC = "Y" Then
                                vMsg = "已經使用青焰禮券, 不能混合使用路易莎禮券"
                                Call frmMsg.ShowMsg(vMsg, "", False)
                                GoTo ExitSub
                            End If

                            OrderItem.TypeNo = "998"
                            OrderItem.ItemName = "路易莎總公司禮券(核銷)"

                            OrderItem.Price = ValFS(vArray(3))
                            OrderItem.Qty = 1
                            ' Example: a face value of 500 gives Amt = -1 * (1 * 500) = -500,
                            ' which lowers the total when CalcTotal runs.
                            OrderItem.Amt = -1 * (OrderItem.Qty * OrderItem.Price)

                            OrderItem.ItemNote = vItemNotePrefix & "~" & UDT_TK.TKNo

                            OrderItem.RowData = "LK"
                            OrderItem.ItemType = "NS"
                            OrderItem.ItemCode = ""
                            OrderItem.KPType = ""

                            AddFgTmp(OrderItem, 0)
                            fgTmp.Row = fgTmp.Rows - 1
                            CalcTotal()

                        Case "C"
                            If vRedeemL = "Y" Then
                                vMsg = "已經使用了路易莎禮券, 不能混合使用青焰禮券"
                                Call frmMsg.ShowMsg(vMsg, "", False)
                                GoTo ExitSub
                            End If

                            ' A missing CYTicketUse parameter counts as "N"; otherwise the value
                            ' is uppercased, so only an exact "N" blocks Chingyan redemptions
                            ' here.
                            If (goFC.GetParamValue("CYTicketUse", vCYTicketUse)) = False Then
                                vCYTicketUse = "N"
                            Else
                                vCYTicketUse = UCase(vCYTicketUse)
                            End If

                            If (vCYTicketUse = "N") Then
                                vMsg = "本門市不能使用青焰禮券"
                                Call frmMsg.ShowMsg(vMsg, "", False)
                                GoTo ExitSub
                            End If

                            OrderItem.TypeNo = "998"
                            OrderItem.ItemName = "青焰禮券(核銷)"

                            OrderItem.Price = ValFS(vArray(3))
                            OrderItem.Qty = 1
                            OrderItem.Amt = -1 * (OrderItem.Qty * OrderItem.Price)

                            OrderItem.ItemNote = vItemNotePrefix & "~" & UDT_TK.TKNo

                            OrderItem.RowData = "LK"
                            OrderItem.ItemType = "NS"
                            OrderItem.ItemCode = ""
                            OrderItem.KPType = ""

                            AddFgTmp(OrderItem, 0)
                            fgTmp.Row = fgTmp.Rows - 1
                            CalcTotal()

                    End Select
                Else
                    vMsg = "券號: " & UDT_TK.TKNo & vbCrLf
                    vMsg = vMsg + "無法核銷, 請與發券單位聯繫"
                    Call frmMsg.ShowMsg(vMsg, "", False)
                    GoTo ExitSub
                End If
        End Select

        vRtn = True

ExitSub:
        Return vRtn
' The logged name differs from the function name; the return value is whatever vRtn held when the
' error occurred.
MyErrorHandler:
        Call ErrorProc("DRADAVEX_RedemT")
        GoTo ExitSub
        Resume Next
    End Function

End Class
