' Lets the order form redeem several stored-value coupons of one kind for the displayed member in
' one step, and keeps a membership tag line on the order in step with that member. The
' multi-redeem function maps a menu caption to a coupon name and finds its menu item. It then
' pages through the member's coupons with repeated query calls, asks for a quantity and redeems
' that many in one call. Finally it adds one order line per redeemed coupon and saves the order.
' The tag check first calls the tag-clearing function, which zeroes tag lines in the grid and in
' ORDERI, and then re-adds the tag line when the tag name matches. All three work on the shared
' grid fgTmp, the member label and the order save routine.
Imports ADODB
Imports C1.Win.C1FlexGrid
Imports System.Net.Sockets

Imports Microsoft.Win32
Imports C1.Win.C1FlexGrid.Classic
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region "DRADAVEX"
    ''' <summary>
    ''' Returns True only after the redeem call, the order lines and the order save all succeed;
    ''' every early exit, a blank quantity and any runtime error leave it False.
    ''' </summary>
    Public Function DRADAVEX_MultiRedeem(ByVal psItemName As String) As Boolean
        On Error GoTo ErrorHandler
        Dim lsMsg As String
        Dim sSQL As String
        Dim lrs As FitsRS
        Dim CTK As bmCTK.UDT_CTK
        Dim i As Integer
        Dim item As OrderItem
        Dim lsPayInfo As String
        Dim Year As Integer
        Dim Month As Integer
        Dim lsToday As String
        Dim lsRemark As String
        Dim lsP As String
        Dim lsLine As String
        Dim lsCT() As String
        Dim lsLineArray() As String
        Dim lsTmp() As String
        Dim lsMenu As String
        Dim acSP() As String
        Dim acline1() As String
        Dim lsAttach As String
        Dim lsNewItem As String
        Dim lsRCTitle As String
        Dim lsItem As String
        Dim lsItemValue As String
        Dim lsTmp1() As String
        Dim lsArray() As String
        Dim aaCouponStore() As String
        Dim aaCouponNAme() As String
        Dim aaCoupDue() As String
        Dim aaCoupNo() As String
        Dim aaCoupIden() As String
        Dim aiCtr As Integer
        Dim aryCouponList As List(Of String)
        Dim lsPName As String
        Dim fmDRADAVEX As fmHIQVIP
        Dim lsItemName As String
        Dim lsDelim As String
        Dim liQTY As Object
        Dim ppAA As String
        Dim liI As Object
        Dim liTmp As Object
        Dim lsCouponSN As String
        Dim liLoop As Integer
        Dim lsChoice As Object
        Dim NA As String
        Dim lsOPTime As String
        Dim UTK As bmCTK.UDT_CTK
        Dim lsCoupPayInfo As String
        Dim aaToday() As String
        Dim aaCard() As String

        DRADAVEX_MultiRedeem = False
        '連續核銷
        Shell("taskkill /F /IM " & "ctk.exe ", AppWinStyle.Hide)
        ' Maps the caller's menu caption to the coupon name that the query reply carries; for the
        ' month-limited and birthday captions the two are identical, while the multi-redeem
        ' captions map to a face-value coupon name.
        Select Case psItemName
            Case "生活館MGM買菜金200元(限2025年02月使用)"
                lsItemName = "生活館MGM買菜金200元(限2025年02月使用)"

            Case "生活館MGM買菜金200元(限2025年01月使用)"
                lsItemName = "生活館MGM買菜金200元(限2025年01月使用)"

            Case "生活館MGM買菜金200元(限2024年12月使用)"
                lsItemName = "生活館MGM買菜金200元(限2024年12月使用)"
            Case "生活館MGM買菜金200元(限2024年11月使用)"
                lsItemName = "生活館MGM買菜金200元(限2024年11月使用)"
            Case "生活館MGM買菜金200元(限2024年10月使用)"
                lsItemName = "生活館MGM買菜金200元(限2024年10月使用)"
            Case "生活館MGM買菜金200元(限2024年09月使用)"
                lsItemName = "生活館MGM買菜金200元(限2024年09月使用)"
            Case "HIQ厚道消費抵用券多張核銷"
                lsItemName = "厚道消費抵用券面額500元"
            Case "HIQ禮物券多張核銷"
                lsItemName = "Hi-Q健康禮物券面額500元"

            Case "生活大使回饋禮物券多張核銷"
                lsItemName = "生活館健康大使消費回饋禮物券面額100元"

            Case "生活大使鮮食餐廳禮物券多張核銷"
                lsItemName = "鮮食餐廳禮物券面額500元(生活館健康大使專用)"

            Case "生活大使Fresh禮物券多張核銷"
                lsItemName = "DradaVex Fresh 禮物券面額500元(生活館健康大使專用)"

            Case "生活大使Beauty禮物券多張核銷"
                lsItemName = "DradaVex Beauty 禮物券面額500元(生活館健康大使專用)"

            Case "褐藻生活館商品抵用券多張核銷"
                lsItemName = "褐藻生活館商品抵用券面額500元"

            Case "墨攻票券抵用券面額1元核銷"
                lsItemName = "墨攻票券抵用券面額1元"

            Case "墨攻票券抵用券面額10元核銷"
                lsItemName = "墨攻票券抵用券面額10元"

            Case "墨攻票券抵用券面額50元核銷"
                lsItemName = "墨攻票券抵用券面額50元"

            Case "墨攻票券抵用券面額100元核銷"
                lsItemName = "墨攻票券抵用券面額100元"

            Case "墨攻票券抵用券面額1元(厚道)核銷"
                lsItemName = "墨攻票券抵用券面額1元(厚道)"

            Case "墨攻票券抵用券面額10元(厚道)核銷"
                lsItemName = "墨攻票券抵用券面額10元(厚道)"
            Case "墨攻票券抵用券面額50元(厚道)核銷"
                lsItemName = "墨攻票券抵用券面額50元(厚道)"

            Case "墨攻票券抵用券面額100元(厚道)核銷"
                lsItemName = "墨攻票券抵用券面額100元(厚道)"
            Case "2025壽星生活館鮮食折抵券300元"
                lsItemName = "2025壽星生活館鮮食折抵券300元"

        End Select

        '要核銷的票券代號

        vSQL = "SELECT * "
        vSQL = vSQL & "FROM MENUITEM "
        ' And binds tighter than Or, so the clauses read as four TypeNo/Remark pairs: any row
        ' whose type is 988, 989, 98 or 97 and whose Remark starts with the coupon name followed
        ' by a slash. Only the first returned row is used below.
        vSQL = vSQL & "WHERE TypeNO = 988 and Remark like '" & lsItemName & "/%'"
        vSQL = vSQL & " or TypeNo = 989 and Remark like '" & lsItemName & "/%'"
        vSQL = vSQL & " or TypeNo = 98 and Remark like '" & lsItemName & "/%'"
        vSQL = vSQL & " or TypeNo = 97 and Remark like '" & lsItemName & "/%'"

        lrs = goFC.Execute(vSQL)
        If lrs.EOF Then
            lsMsg = _T("票券查詢錯誤, 請與資訊部門聯繫 : ") & psItemName
            frmMsg.ShowMsg(lsMsg, "")
            WriteAPLog(App.EXEName, _T("連續核銷品項設定錯誤"), psItemName)
            Exit Function
        End If
        fmDRADAVEX = New fmHIQVIP
        ' The member dialog is shown modally only when no member number is displayed; every later
        ' step reads lblVipNo.Text as the member key.
        If lblVipNo.Text = "" Then
            fmDRADAVEX.ShowDialog()
        End If


        lsMsg = "將對會員 : " & lblVipNo.Text & vbCrLf & vbCrLf
        lsMsg = lsMsg & "作 " & psItemName & vbCrLf
        lsMsg = lsMsg & vbCrLf & "查詢時間會依照票券數量而延長," & vbCrLf & vbCrLf
        lsMsg = lsMsg & "超過30張以上大約15-25秒," & vbCrLf & vbCrLf
        lsMsg = lsMsg & "螢幕將會暫時被鎖住, 並非當掉," & vbCrLf & vbCrLf
        lsMsg = lsMsg & "請耐心等候查詢結果"
        frmMsg.ShowMsg(lsMsg, "")

        aryCouponList = New List(Of String)
        '查詢連續卡券
        liTmp = 0
        ' Column header for the selection list; its four fields line up with the four
        ' tab-separated values built for each coupon below.
        lsItem = "券名稱|到期日|可換數|券號"
        With CTK
            .TKAPID = "DRADAVEX2"
            .TxnType = "COUPONQY"
            .TKNo = lblVipNo.Text
            .CALL_TIME_OUT = 30
            .TKType = "C"
            ' StoreNo acts as a page cursor: it starts at 0, and the query loop replaces it with
            ' field 2 of each reply.
            .StoreNo = "0"
        End With

        ' Repeats the query until a reply returns a dash as the next cursor. Example: the call
        ' with 0 returns some value in field 2, the call with that value returns a dash, and the
        ' loop ends after two calls.
        While CTK.StoreNo <> "-"
            If ProcCTK(CTK) = False Then
                frmMsg.ShowMsg(CTK.ErrorMsg, "")
                WriteAPLog(App.EXEName, "連續查詢錯誤", CTK.ErrorMsg)
                Exit Function
            End If

            lsArray = Split(CTK.RMSG, ",")

            '檢查有無次數
            If lsArray(3) = "" Then
                lsMsg = "本會員無可使用票券"
                frmMsg.ShowMsg(lsMsg, "")
                Exit Function
            End If
            ' Each field from 3 on is one coupon record split by '|'. Field 0 is compared with
            ' lsItemName, field 3 is the serial cut to FGTMP_ItemNote characters, and fields 2 and
            ' 6 are copied into the list row. Only records with a matching name are counted in
            ' liTmp.
            For i = 3 To UBound(lsArray)     '第三個開始
                lsTmp = Split(lsArray(i), "|")
                lsCouponSN = Mid(lsTmp(3), 1, FGTMP_ItemNote)

                '單張
                lsCT = Split(lsTmp(7), "@")

                If lsTmp(0) = lsItemName Then
                    lsP = lsTmp(0) & vbTab & lsCouponSN & vbTab & lsTmp(2) & vbTab & lsTmp(6)
                    aryCouponList.Add(lsP)
                    liTmp = liTmp + 1

                End If
            Next i

            CTK.StoreNo = lsArray(2)
        End While


        ' Reversing puts the last-received coupon first; the redemption below takes entries from
        ' index 0 upward, so it uses this reversed order.
        aryCouponList.Reverse()
        Dim frmRM As frmSelect
        frmRM = New frmSelect
        ' The list is only displayed here; the call's result is not used.
        Call frmRM.ShowList(aryCouponList, lsItem, App.EXEName)


        lsMsg = "可使用票券 " & psItemName & vbCrLf & vbCrLf
        lsMsg = lsMsg & "共有 : " & liTmp & " 張" & vbCrLf & vbCrLf
        lsMsg = lsMsg & "請輸入需要抵扣的張數"
        frmMsg.ShowMsg(lsMsg, "")
        ' A confirmed blank entry leaves through L_Exit, and a cancelled input exits with a
        ' message; both return False.
        If frmNumKey.ShowInput(liQTY, _T("請輸入抵扣數量"), "") Then
            If liQTY = "" Then
                GoTo L_Exit
            End If
        Else
            lsMsg = vbCrLf
            lsMsg &= _T("並未輸入數量, 請重新操作")
            frmMsg.ShowMsg(lsMsg, "")
            Exit Function
        End If
        ' Example: with 5 matching coupons, entering 6 or 0 is rejected, while any value from 1 to
        ' 5 passes.
        If ValFS(liQTY) > ValFS(liTmp) Or ValFS(liQTY) < 1 Then
            lsMsg = vbCrLf
            lsMsg &= _T("數量輸入超過可抵扣數量, 請重新操作")
            frmMsg.ShowMsg(lsMsg, "")
            Exit Function
        End If
        '取得換券序號 ,換券數
        lsNewItem = ""
        ' Builds the redeem list from field 3 of each list row, which holds field 6 of that
        ' coupon's query record. Example: a quantity of 3 with values A, B and C in rows 0 to 2
        ' gives 'A|B|C'.
        lsTmp1 = Split(aryCouponList.Item(0), vbTab)
        lsNewItem = lsTmp1(3)

        If liQTY > 1 Then
            For liI = 1 To liQTY - 1
                '挌式       券名稱     序號     到期日    抵換數
                lsNewItem += "|"
                lsTmp1 = Split(aryCouponList.Item(liI), vbTab)
                lsNewItem += lsTmp1(3)
            Next liI
        End If
        '多張核銷
        With UTK
            .TKAPID = "DRADAVEX2"
            .TxnType = "COUPMULT"
            .TKNo = lblVipNo.Text
            .CALL_TIME_OUT = 30
            .TKType = "C"
            .LINE_CardNo = lsNewItem

            .Quantity = 0
            ' The same timestamp appears twice in PayInfo, which ends with the member number and
            ' the '|' list; the timestamp is also passed to the log write for each redeemed
            ' coupon.
            lsOPTime = Format(Now, "yyMMddHHmmss")
            .LINE_PayInfo = lsOPTime & "," & "normal" & "," & lsOPTime & "," & "cardno" & "," _
           & lblVipNo.Text & "," & lsNewItem
        End With


        ' A failed redeem call returns before any order line is added, so the grid and the order
        ' stay untouched.
        If ProcCTK(UTK) = False Then
            frmMsg.ShowMsg(UTK.ErrorMsg, "")
            WriteAPLog(App.EXEName, "連續核銷錯誤", UTK.ErrorMsg)
            Exit Function
        End If
        '成功核銷後新增進品項檔綁定會員帳
        lsMsg = UTK.RMSG
        frmMsg.ShowMsg(lsMsg, "")

        ' The redeem reply is comma-separated: field 2 holds the redeemed coupons joined by '|',
        ' each as serial@due date, and field 6 is passed to the log write.
        aaToday = Split(UTK.RMSG, ",")
        lsLineArray = Split(aaToday(2), "|")
        aaCard = Split(aaToday(3), "|")

        '開始記錄品項
        For liLoop = 0 To UBound(lsLineArray)
            ' Adds one line for each coupon in the reply rather than for each requested unit. Each
            ' line is priced from Price1 of the first menu row with quantity 1, and the grid
            ' cursor moves to the new last row.
            acSP = Split(lsLineArray(liLoop), "@")
            item.TypeNo = CInt(lrs("TypeNo") & "")
            item.ItemName = lrs("itemName") & ""
            item.Price = ValFS(lrs("Price1") & "")
            item.Qty = 1
            item.Amt = item.Price * item.Qty
            item.ItemNote = acSP(0) & "~" & acSP(1)   '序號~到期日
            item.RowData = "LK"
            item.ItemType = lrs("ItemType") & ""
            item.ItemCode = lrs("ItemCode") & ""
            item.KPType = lrs("KPtype") & ""
            AddFgTmp(item)
            fgTmp.Row = fgTmp.Rows - 1

            ' A failed log write is only recorded in the application log; the loop goes on and the
            ' order is still saved.
            If DRADAVEX_WriteVcardLog("票券核銷", aaToday(6), acSP(0), "1", lsOPTime, acSP(1), "ADD", acSP(1), "", "") = False Then
                WriteAPLog(App.EXEName, _T("核銷完成後寫入VcarLog 失敗"), acSP(0) & "\" & aaToday(6))
            End If

        Next liLoop
        ' Totals are recalculated once and the order saved once after all lines are added; a save
        ' failure shows a message and returns False after the coupons have already been redeemed.
        CalcTotal()
        If SaveNewOrder(gOPDate, miTblSeq) = False Then
            lsMsg = _T("點單資料錯誤")
            frmMsg.ShowMsg(lsMsg, "")
            WriteAPLog(App.EXEName, "DRADAVEX_RedemT", "SaveNewOrder Error")
            Exit Function
        End If

        DRADAVEX_MultiRedeem = True

L_Exit:
        On Error Resume Next
        Exit Function
' Any runtime error is reported through ErrorProc and then resumes at L_Exit, so the function
' returns whatever value it held, which is False unless the last step was reached.
ErrorHandler:
        ErrorProc("DRADAVEX_MultiRedeem")
        Resume L_Exit
        Resume Next
    End Function
    ''' <summary>
    ''' Returns True when psTagName contains the tag text, its menu item is found and any needed
    ''' save succeeds, whether or not a line had to be added; it returns False when the tag text is
    ''' absent or a step fails.
    ''' </summary>
    Public Function DRADAVEX_VIPTagCheck(ByVal psTagName As String, ByVal psCmdTblText As String) As Boolean
        On Error GoTo ErrorHandler
        DRADAVEX_VIPTagCheck = False
        Dim lsYN As String = "N"
        Dim lsTagYN As String = "N"
        Dim SQL As String
        Dim lrs As FitsRS
        Dim item As OrderItem
        Dim lsItem As String

        '是否核銷過
        Dim i As Object
        Dim lsMsg As String
        Dim lsRemark As String
        Dim liI As Object
        ' Clearing first means every call starts with any active tag line zeroed, so the grid
        ' check below adds the tag back when it still applies.
        Call DRADAVEX_ClearTagItem(psCmdTblText)
        '清除指令單綁定
        lsRemark = "CN:" & lblVipNo.Text
        ' Stamps the member number onto the open order header, and only a header with no OPDate is
        ' touched. A count other than exactly one only shows a status message and does not stop
        ' the check.
        vSQL = "UPDATE ORDERH SET Remark = " & QuotStr(lsRemark)
        vSQL = vSQL & " WHERE OrderPID = " & QuotStr(psCmdTblText)
        vSQL = vSQL & "   AND OPDate IS NULL"
        goFC.Execute(vSQL, vRecAffected)
        If vRecAffected <> 1 Then lsMsg = _T("ORDERH尚未成立") : DisplblMsg(lblMsg, lsMsg)

        Dim lsAtName As String
        '是否有生活館TAG
        lsAtName = ""
        ' Only a substring match is needed, so a tag name that contains the tag text among other
        ' text still counts.
        If InStr(psTagName, "生活館健康大使") > 0 Then
            lsYN = "Y"
            lsAtName = "生活館健康大使"
        End If

        If lsYN = "N" Then
        Else                              '有對應的
            vSQL = "SELECT * "
            vSQL = vSQL & "FROM MENUITEM "
            ' Same four-type lookup as in the multi-redeem function, keyed by the tag text instead
            ' of a coupon name.
            vSQL = vSQL & "WHERE TypeNO = 988 and Remark like '" & lsAtName & "/%'"
            vSQL = vSQL & " or TypeNo = 989 and Remark like '" & lsAtName & "/%'"
            vSQL = vSQL & " or TypeNo = 98 and Remark like '" & lsAtName & "/%'"
            vSQL = vSQL & " or TypeNo = 97 and Remark like '" & lsAtName & "/%'"

            lrs = goFC.Execute(vSQL)
            If lrs.EOF Then
                lsMsg = _T("TAG : ") & lsAtName & " 查詢錯誤, 請與資訊部門聯繫 "
                frmMsg.ShowMsg(lsMsg)
                WriteAPLog(App.EXEName, _T("TAG對應新增錯誤"), lsAtName)
                Exit Function
            End If
            ' A tag row counts as present only with a non-zero quantity. Rows zeroed by
            ' DRADAVEX_ClearTagItem are therefore added again.
            For i = 1 To fgTmp.Rows - 1
                If fgTmp.Item(i, 1) = lrs("itemname") And fgTmp.Item(i, 3) <> 0 Then
                    lsTagYN = "Y"
                End If
            Next

            If lsYN = "Y" And lsTagYN = "N" Then
                '寫入點單
                With item
                    .TypeNo = CInt(lrs("TypeNo") & "")
                    .ItemName = lrs("itemName") & ""
                    .Price = ValFS(lrs("Price1") & "")
                    .Qty = 1
                    .Amt = .Price * .Qty
                    .ItemNote = ""
                    .RowData = "LK"
                    .ItemType = lrs("ItemType") & ""
                    .ItemCode = lrs("ItemCode") & ""
                    .KPType = lrs("KPtype") & ""
                End With
                AddFgTmp(item)
                fgTmp.Row = fgTmp.Rows - 1
                CalcTotal()

                If SaveNewOrder(gOPDate, miTblSeq) = False Then
                    lsMsg = _T("新增會員TAG品項完成, 但是更新點單資料錯誤")
                    frmMsg.ShowMsg(lsMsg)
                    WriteAPLog(App.EXEName, "新增會員TAG品項完成但是更新清單錯誤", "SaveNewOrder Error")
                    Exit Function
                End If
            End If
            DRADAVEX_VIPTagCheck = True
        End If
L_Exit:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("DRADAVEX_VIPTagCheck")
        Resume L_Exit
        Resume Next
    End Function

    ''' <summary>
    ''' Zeroes quantity and amount of every active tag line in the grid and writes the same
    ''' cancellation to ORDERI. It saves the order once, only if at least one line was cleared, and
    ''' recalculates totals only after a successful save.
    ''' </summary>
    Public Function DRADAVEX_ClearTagItem(ByVal psCmdTblText As String)

        On Error GoTo ErrorHandler
        Dim llClear As String = "N"
        Dim lsMsg As String
        Dim i As Object
        For i = 1 To fgTmp.Rows - 1
            If fgTmp.Item(i, 1) = "生活館健康大使" And fgTmp.Item(i, 3) <> 0 Then
                '清除
                fgTmp.Item(i, 3) = 0
                fgTmp.Item(i, 4) = 0
                fgTmp.Item(i, FGTMP_ItemNote) = "操作取消"
                ' The two updates match ORDERI rows by table name and by order ID using the same
                ' value, touching only rows whose RefCheckNo is empty; both run again for each
                ' matching grid row.
                vSQL = "UPDATE ORDERI set Remark = '操作取消'"
                vSQL = vSQL & ",Qty=0"
                vSQL = vSQL & ",Amt=0"
                vSQL = vSQL & " WHERE TblName =" & QuotStr(psCmdTblText)
                vSQL = vSQL & " AND ItemName ='生活館健康大使'"
                vSQL = vSQL & " AND RefCheckNo =''"
                goFC.Execute(vSQL)
                vSQL = "UPDATE ORDERI set Remark = '操作取消'"
                vSQL = vSQL & ",Qty=0"
                vSQL = vSQL & ",Amt=0"
                vSQL = vSQL & " WHERE OrderPID =" & QuotStr(psCmdTblText)
                vSQL = vSQL & " AND ItemName ='生活館健康大使'"
                vSQL = vSQL & " AND RefCheckNo =''"
                goFC.Execute(vSQL)

                llClear = "Y"
            End If
        Next

        '#####更新點單資料
        If llClear = "Y" Then
            If SaveNewOrder(gOPDate, miTblSeq) = False Then
                lsMsg = _T("清除生活館健康大使品項完成, 但是更新點單資料錯誤")
                frmMsg.ShowMsg(lsMsg)
                WriteAPLog(App.EXEName, "清除會員品項完成但是更新清單錯誤", "SaveNewOrder Error")
                Exit Function
            Else
                Call CalcTotal()
            End If
        End If
L_Exit:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("DRADAVEX_ClearTagItem")
        Resume L_Exit
        Resume Next

    End Function

#End Region
End Class
