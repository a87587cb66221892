' Voids and redeems voucher lines in the order grid fgTmp, keeping three things in step: the grid,
' the ORDERI and orderh order tables reached through goFC, and the tk_i and tk_h ticket tables on
' a separate ticket connection. The void routines act on the row under fgTmp.Row. They read the
' item name from column 1 and the quantity from column 3, and stop unless the quantity is
' positive. A routine that passes its checks recalculates totals with CalcTotal. The two routines
' that change a ticket's redemption also persist the order through SaveNewOrder.
Option Explicit On

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form


    '---------------------------------
    '退單HIQ 厚道銷
    '---------------------------------
    Private Sub void_HIQTU()
        ' Cancels a saved voucher sale or balance-voucher line. It checks the selected row, its
        ' record number, its item-name prefix and its quantity, then asks for confirmation. It
        ' then zeroes quantity and amount in ORDERI and in the grid. Each refusal shows a message
        ' and changes nothing.
        On Error GoTo Err_Control

        '---------------------------------
        '表單抓取檢查
        Dim vRow As Integer, vRow_RNO As Integer

        vRow = fgTmp.Row
        Dim vMsg As String
        ' Row numbers below 1 mean no data row is selected.
        If vRow < 1 Then
            vMsg = bmBase._T("請選擇 [Hi-Q禮券餘額券] 或是 [Hi-Q禮券銷售] 退單", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If
        ' The record number links the grid row to its stored ORDERI row. A value below 1 means the
        ' line has not been written yet, so there is no stored row to cancel.
        vRow_RNO = bmBase.ValFS(fgTmp(vRow, FGTMP_RNo))
        If vRow_RNO < 1 Then
            vMsg = bmBase._T("新輸入墨攻券尚未按下[確認] , 無法退單", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        '檢查品項名稱
        Dim vItemName As String
        Dim vQty As Decimal
        vItemName = fgTmp(vRow, 1)

        ' Only the leading 7 characters from LeftFS are compared. The empty Case branches accept
        ' the name and fall through to the quantity check.
        Select Case bmBase.LeftFS(vItemName, 7)
            Case "Hi-Q餘額券"
            Case "Hi-Q健康銷", "Hi-Q厚道銷"
            Case Else
                vMsg = bmBase._T("非 [墨攻禮券銷售] 或是 [餘額券補登] 品項, 不可使用本功能", "")
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
        End Select

        '數量!<= 0 即取消!
        vQty = bmBase.ValFS(fgTmp(vRow, 3))
        ' A zero or negative quantity marks a line that is already cancelled, so repeating the
        ' void is refused.
        If vQty <= 0 Then
            vMsg = bmBase._T("數量小於零 無法再退 !", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        vMsg = "請確認是否要繼續取消作業 ?"
        If Not frmSure.ShowMsg(vMsg, "", True) Then
            Exit Sub
        End If
        '---------------------
        '取消禮券 
        vSQL = "UPDATE ORDERI SET Remark = '操作取消'"
        vSQL = vSQL & ",Qty=0"
        vSQL = vSQL & ",Amt=0"
        vSQL = vSQL & ",UpdDate=" & goFC.GetDateString
        ' The update stamps the remark, zeroes Qty and Amt and sets UpdDate, but only on the row
        ' with this RNO whose OPDate is still null.
        vSQL = vSQL & " WHERE RNO =" & bmBase.QuotStr(vRow_RNO, False)
        vSQL = vSQL & " AND OPDate is NULL"
        goFC.Execute(vSQL, 0)

        '---------------------
        '將畫面取消
        fgTmp(vRow, 3) = 0
        fgTmp(vRow, 4) = 0
        fgTmp(vRow, FGTMP_ItemNote) = "操作取消"
        ' CalcTotal must follow the grid edits so the shown totals drop the cancelled amount. No
        ' SaveNewOrder call is made, because ORDERI was updated directly.
        CalcTotal()

Exit_Proc:
        On Error Resume Next
        Exit Sub

Err_Control:
        ' Any runtime error is reported through ErrorProc under this routine's name, and control
        ' resumes at Exit_Proc so the routine exits normally.
        bmBase.ErrorProc("void_HIQTU")
        Resume Exit_Proc
        Resume Next

    End Sub

    '---------------------------------
    '取消核銷
    '---------------------------------
    Private Sub Void_DRADAVEX_Moshist()
        ' Reverses a ticket redemption. It finds the ticket by the number in the row's item note
        ' and requires that the ticket is already redeemed. It clears the redemption date and
        ' store, then either zeroes the stored order line and rebuilds the order total, or removes
        ' an unsaved grid row. Finally it saves the order.
        On Error GoTo Err_Control

        Dim vConn As FitsConnection
        Dim vRow As Integer, vMonDncValue As Decimal

        ' 抓取表單行號
        vRow = fgTmp.Row
        ' The row must be a data row: above 0 and below fgTmp.Rows.
        If vRow < 1 Or vRow > fgTmp.Rows - 1 Then
            GoTo Exit_Proc
        End If
        ' 數量不可小於0
        vMonDncValue = bmBase.ValFS(fgTmp(vRow, 3))
        If vMonDncValue <= 0 Then
            Call frmMsg.ShowMsg("數量小於零,核銷作業無法進行", FGTMP_ItemNote, False)
            GoTo Exit_Proc
        End If

        '取得連線物件
        vConn = My.Application.TKConnection
        ' Without the ticket connection the ticket state cannot be changed, so the routine stops
        ' before asking the user anything.
        If vConn Is Nothing Then
            Call frmMsg.ShowMsg("無法連結到票券資料庫,核銷作業無法進行", FGTMP_ItemNote, False)
            GoTo Exit_Proc
        End If

        ' 操作確認
        If Not frmSure.ShowMsg("此票券是否要取消核銷?", "", True) Then
            GoTo Exit_Proc
        End If

        'Get RNO
        Dim vRno As Integer
        ' Here the record number comes from the second-to-last grid column, not FGTMP_RNo. A value
        ' not above 0 sends the routine down the branch that only removes the grid row.
        vRno = bmBase.ValFS(fgTmp(vRow, fgTmp.Cols - 2))

        Dim vRS As FitsRS
        Dim vMsg As String
        Dim vItemName As String, vItemNote As String

        '表單資料
        vItemName = fgTmp(vRow, 1)
        vItemNote = fgTmp(vRow, FGTMP_ItemNote)

        ' The item note carries the ticket number, so without it the ticket cannot be looked up.
        If vItemNote = "" Then
            bmBase.vMsg = "沒有票號, 無法取消核銷"
            frmMsg.ShowMsg(bmBase.vMsg, FGTMP_ItemNote, False)
            bmBase.WriteLog(bmBase.vMsg)
            GoTo Exit_Proc
        End If

        ' 墨攻票券
        Select Case vItemName
            ' This compares the whole item name, not a prefix, so only these exact names continue.
            Case "Hi-Q厚道禮券", "Hi-Q健康禮券", "Hi-Q禮券 餘額券"
            Case Else
                bmBase.vMsg = "選擇的品項不是墨攻TK票券, 無法取消核銷"
                frmMsg.ShowMsg(bmBase.vMsg, FGTMP_ItemNote, False)
                bmBase.WriteLog(bmBase.vMsg & "(" & vItemName & ")")
                GoTo Exit_Proc
        End Select
        vConn.SQL = "select * from tk_i where tkno = " & bmBase.QuotStr(vItemNote, False)
        vRS = vConn.Execute("", 0)

        '檢查票號是否存在
        If vRS.EOF Then
            bmBase.vMsg = "票號不存在, 無法取消核銷"
            frmMsg.ShowMsg(bmBase.vMsg, FGTMP_ItemNote, False)
            bmBase.WriteLog(bmBase.vMsg & "(" & vItemNote & ")")
            GoTo Exit_Proc
        End If

        '檢查是否已核銷
        Dim vStoreID As String
        vStoreID = vRS("UStoreID")
        ' An empty UStoreID means the ticket was never redeemed, so there is nothing to reverse.
        ' Redeem_DRADAVEX_Moshist is what fills this field.
        If vStoreID = "" Then
            bmBase.vMsg = "票號未核銷, 無法取消核銷"
            frmMsg.ShowMsg(bmBase.vMsg, FGTMP_ItemNote, False)
            bmBase.WriteLog(bmBase.vMsg & "(" & vItemNote & ")")
            GoTo Exit_Proc
        End If

        Dim vSumAmt As Decimal
        Dim vRNO_OrderPID As String
        '售價更新
        vSumAmt = bmBase.ValFS(vRS("TKPrice"))

        '取消票號核銷
        vConn.SQL = "update tk_i set  TKDateU = null ,  UStoreID = ''  where tkno = " & bmBase.QuotStr(vItemNote, False)
        ' Clearing TKDateU and UStoreID returns the ticket to the state Redeem_DRADAVEX_Moshist
        ' accepts, so the ticket can be redeemed again.
        vConn.Execute("", 0)

        ' A positive record number means the line exists in ORDERI and must be zeroed there.
        ' Otherwise the line exists only in the grid and is removed from it.
        If vRno > 0 Then

            ' 將Orderi內容刪除
            Dim vItemI As OrderItem
            vItemI = New OrderItem
            ' Quantity, price and amount are zeroed in ORDERI and in grid columns 3 to 5, so the
            ' row stays but carries no value.
            goFC.SQL = "update orderi set qty = 0 , price = 0 , amt = 0 where rno =" & vRno
            goFC.Execute("", 0)
            fgTmp(vRow, 3) = "0"
            fgTmp(vRow, 4) = "0"
            fgTmp(vRow, 5) = "0"

            goFC.SQL = " select * from orderi where rno = " & vRno
            vRS = goFC.Execute("", 0)
            ' OrderPID identifies the line's order header, whose total is rebuilt next.
            vRNO_OrderPID = vRS("OrderPID")


            '更新orderh 的 amt
            goFC.SQL = "select sum(amt) as sumAmt from orderi " & _
                        " where opdate is null    and orderpid = " & bmBase.QuotStr(vRNO_OrderPID, False)
            vRS = goFC.Execute("", 0)
            ' orderamt becomes the sum of the order's open lines. For example, lines of 300 and
            ' 200 plus a redeemed -500 summed to 0; once the redemption is zeroed, the header
            ' shows 500.
            vSumAmt = bmBase.ValFS(vRS("SumAmt"))
            goFC.SQL = "Update orderh set orderamt = " & vSumAmt & " where opdate is null    and orderpid = " & bmBase.QuotStr(vRNO_OrderPID, False)
            goFC.Execute("", 0)

        Else
            '將表單上票券項目刪除
            fgTmp.RemoveItem(vRow)
        End If
        ' The log entry is written on both branches, after the ticket has been released.
        bmBase.WriteLog(vItemName & "-取消核消(" & vItemNote & ")")

        '存檔
        CalcTotal()
        ' SaveNewOrder persists the order for the operating date and miTblSeq. A failure is shown
        ' to the user and written to the application log.
        If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
            vMsg = bmBase._T("點單資料錯誤", "")
            frmMsg.ShowMsg(vMsg, "", False)
            bmADODB.WriteAPLog(App.EXEName, "DRADAVEX_RedemT", "SaveNewOrder Error", Nothing)
        End If
        '==========================
Exit_Proc:
        On Error Resume Next
        ' CalcTotal runs here too, so every path that reaches Exit_Proc, including refusals and
        ' errors, leaves the totals recomputed.
        CalcTotal()
        Exit Sub

Err_Control:
        bmBase.ErrorProc("Void_DRADAVEX_Moshist")
        Resume Exit_Proc
        Resume Next
    End Sub

    '---------------------------------
    '核銷HIQ 厚道銷
    '---------------------------------
    Private Sub Redeem_DRADAVEX_Moshist(ByVal ItemName As String)
        ' Redeems a ticket into the current order. It asks for the number and checks that the
        ' ticket exists and is unused. It marks the ticket as used by this store on the operating
        ' date, appends a grid line at the negated ticket price, and saves the order. ItemName
        ' serves only as the fallback description when the ticket type has no tk_h row.
        Dim vConn As FitsConnection
        Dim vRS As FitsRS
        Dim vMsg As String, vKey As String
        On Error GoTo ERR1

        '取得連線物件
        vConn = My.Application.TKConnection
        If vConn Is Nothing Then
            Call frmMsg.ShowMsg("無法連結到票券資料庫,核銷作業無法進行", Fgtmp_CtrlFlag, False)
            Exit Sub
        End If
        '----輸入票券號碼-------------------
        Dim vTKNum As String
        vTKNum = ""
        ' Cancelling the input dialog or entering nothing ends the routine before the ticket is
        ' looked up.
        If frmANumKey.ShowInput2(vTKNum, "請輸入票券號碼", "") = False Then Exit Sub
        If vTKNum = "" Then Exit Sub
        '-----------------------------------
        '檢查票號是否存在
        vConn.SQL = "select * from tk_i where tkno = " & bmBase.QuotStr(vTKNum, False)
        vRS = vConn.Execute("", 0)
        If vRS.EOF Then
            Call frmMsg.ShowMsg("此票號不存在", Fgtmp_CtrlFlag, False)
            bmBase.WriteLog("此票號不存在" & "(" & vTKNum & ")")
            Exit Sub
        End If
        '檢查是否重複核銷
        vKey = vRS("UStoreID")
        ' A non-empty UStoreID means a store has already redeemed this ticket, so a second
        ' redemption is refused.
        If vKey <> "" Then
            Call frmMsg.ShowMsg("此票號已核銷", Fgtmp_CtrlFlag, False)
            bmBase.WriteLog("此票號已核銷" & "(" & vTKNum & ")")
            Exit Sub
        End If

        '售價更新
        Dim vSumAmt As Decimal
        ' The price is negated so the line lowers the order total; a TKPrice of 500 gives a price
        ' and amount of -500.
        vSumAmt = bmBase.ValFS(vRS("TKPrice")) * (-1)

        '更新票券狀態
        Dim vTKType As String
        vTKType = vRS("tkType")
        ' The tk_h row for the ticket's type supplies the description used as the line's item
        ' name.
        vConn.SQL = "select * from tk_h where tktype = " & bmBase.QuotStr(vTKType, False)
        vRS = vConn.Execute("", 0)
        Dim vDdscp As String
        vDdscp = ItemName
        If vRS.EOF = False Then
            vDdscp = vRS("TKDscp")
        End If
        ' gOPDate and gStoreID are written before the order line is added. This is the pair
        ' Void_DRADAVEX_Moshist checks and clears.
        vConn.SQL = "update tk_i set " & _
                    " TKDateU = " & vConn.QuotDate(gOPDate) & _
                    " , UStoreID = " & bmBase.QuotStr(gStoreID, False) & _
                    " where tkno = " & bmBase.QuotStr(vTKNum, False)
        vConn.Execute("", 0)

        '----------------------------------------------
        ''將票券輸入點單
        Dim vItemI As OrderItem = New OrderItem
        ' The line holds one unit at the negated price, with the ticket number in ItemNote, where
        ' the void routine reads it back.
        vItemI.Amt = vSumAmt              '售價
        vItemI.ItemName = vDdscp          '品名
        vItemI.ItemNote = vTKNum          '票號
        vItemI.ItemType = "NS"            '非飲品
        vItemI.KPType = ""
        vItemI.OrderUserID = bmBase.gUserID
        vItemI.Price = vSumAmt            '售價
        vItemI.PriceType = "1"
        vItemI.Qty = 1      '數量
        vItemI.TypeNo = "988"             '分類

        AddFgTmp(vItemI, 0)
        ' After AddFgTmp, the grid's last row is tagged with RowData LK.
        fgTmp.RowData(fgTmp.Rows - 1) = "LK"
        bmBase.WriteLog(vDdscp & "-成功核消(" & vTKNum & ")")
        '----------------------------------------------

        CalcTotal()
        '存檔
        If Not SaveNewOrder(gOPDate, miTblSeq, "", "") Then
            vMsg = bmBase._T("點單資料錯誤", "")
            frmMsg.ShowMsg(vMsg, "", False)
            bmADODB.WriteAPLog(App.EXEName, "DRADAVEX_RedemT", "SaveNewOrder Error", Nothing)
        End If

ERR0:
        On Error Resume Next
        Exit Sub

ERR1:
        bmBase.ErrorProc("Redeem_DRADAVEX_Moshist")
        Resume ERR0
        Resume Next
    End Sub

    '---------------------------------
    '退單HIQ 抵扣
    '---------------------------------
    Private Sub void_HIQTD()
        ' Cancels a saved voucher deduction line. It follows the same checks and updates as
        ' void_HIQTU, but it matches a 6-character prefix and writes a different remark.
        On Error GoTo Err_Control

        '---------------------------------
        '表單抓取檢查
        Dim vRow As Integer, vRow_RNO As Integer

        vRow = fgTmp.Row
        Dim vMsg As String
        If vRow < 1 Then
            vMsg = bmBase._T("請選擇墨攻禮券退單", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If
        vRow_RNO = bmBase.ValFS(fgTmp(vRow, FGTMP_RNo))
        If vRow_RNO < 1 Then
            vMsg = bmBase._T("新輸入墨攻票券尚未按下[確認]完成抵扣, 無法退單", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        '檢查品項名稱
        Dim vItemName As String
        Dim vQty As Decimal
        vItemName = fgTmp(vRow, 1)

        ' Six leading characters are compared here, against seven in void_HIQTU. A name that
        ' matches a listed value only in its first six characters passes here but fails there.
        Select Case bmBase.LeftFS(vItemName, 6)
            Case "Hi-Q厚道", "Hi-Q健康", "Hi-Q餘額"
            Case Else
                vMsg = bmBase._T("非墨攻禮券品項, 不可使用 [取消墨攻抵扣] 功能", "")
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
        End Select

        '數量!<= 0 即取消!
        vQty = bmBase.ValFS(fgTmp(vRow, 3))
        If vQty <= 0 Then
            vMsg = bmBase._T("數量小於零 無法再退 !", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        vMsg = "請確認是否要繼 [墨攻票券抵扣] 取消作業 ?"
        If Not frmSure.ShowMsg(vMsg, "", True) Then
            Exit Sub
        End If
        '---------------------
        '取消禮券 
        vSQL = "UPDATE ORDERI SET Remark = '墨攻抵扣取消'"
        vSQL = vSQL & ",Qty=0"
        vSQL = vSQL & ",Amt=0"
        vSQL = vSQL & ",UpdDate=" & goFC.GetDateString
        vSQL = vSQL & " WHERE RNO =" & bmBase.QuotStr(vRow_RNO, False)
        vSQL = vSQL & " AND OPDate is NULL"
        goFC.Execute(vSQL, 0)

        '---------------------
        '將畫面取消
        fgTmp(vRow, 3) = 0
        fgTmp(vRow, 4) = 0
        fgTmp(vRow, FGTMP_ItemNote) = "墨攻抵扣取消"

        ' The row stays in the grid with its remark in the item-note column, and totals are
        ' recomputed from the zeroed amount.
        CalcTotal()

Exit_Proc:
        On Error Resume Next
        Exit Sub

Err_Control:
        bmBase.ErrorProc("void_HIQTD")
        Resume Exit_Proc
        Resume Next
    End Sub

    '---------------------------------
    '刪除墨攻 售票
    '---------------------------------

    Private Sub void_SaleTK()

        ' Cancels the sale of an unused ticket on its own ticket-database connection. It resolves
        ' the ticket type from the item name, deletes the ticket from tk_i and reduces its batch
        ' in tk_h. It then zeroes the ORDERI line and the grid row, and appends [退] to the item
        ' name.
        On Error GoTo ERR1

        Dim vRow As Integer
        Dim vRNo As Integer
        vRow = fgTmp.Row
        Dim vRS As FitsRS
        Dim vMsg As String
        If vRow < 1 Then
            '只有一個欄位
            vMsg = bmBase._T("請選擇票券品項", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If
        '取出選取行列的orderI rec no
        vRNo = bmBase.ValFS((fgTmp.Item(vRow, FGTMP_RNo)))
        If vRNo < 1 Then
            '新增票券尚未輸入完畢
            vMsg = bmBase._T("新輸票券尚未按下[確認],無法取消", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        Dim vItemType As String, vItemNote As String
        Dim vTkNO As String   '票券號碼
        Dim vCsNo As String   '連鎖店子號
        Dim vTkBatch As String  '批次號
        Dim vTkType As String   '票券類型
        Dim vTkAmt As Decimal    '票面金額
        Dim vTKDate As String
        Dim vTKDateS As String
        Dim vUStoreID As String
        Dim vQty As Decimal
        Dim vTKNODB As FitsConnection
        Dim vTKHost As String
        Dim vTKHostPort As String
        Dim vConn_Str As String

        vItemType = fgTmp(vRow, 1)                            '品項名稱
        vItemNote = fgTmp(vRow, FGTMP_ItemNote)        '票號/票券號/折價券號都在這裡
        Dim vArray() As String
        ' The note may hold values joined by ~, and only the first piece is used as the ticket
        ' number; T1001~C5 yields T1001.
        vArray = Split(vItemNote, "~")
        vTkNO = vArray(0)    '票號
        If vTkNO = "" Then
            vMsg = bmBase._T("無票券號碼,無法取消!", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        vQty = bmBase.ValFS(fgTmp(vRow, 3))
        ''品項數量為負值 
        If vQty <= 0 Then
            vMsg = bmBase._T("數量小於零,無法取消!", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If
        ' TKHost names the ticket server. The port comes from TKHost_Port, or 5432 when
        ' GetParamValue reports that parameter absent.
        vTKHost = goFC.Param("TKHost", "")

        If vTKNODB IsNot Nothing Then
            vTKNODB.Close()
            vTKNODB = Nothing
            bmBase.DoEvents()
        End If

        If goFC.GetParamValue("TKHost_Port", vTKHostPort) = False Then
            vTKHostPort = "5432"
        End If
        vConn_Str = ""
        vConn_Str = "DRIVER={PostgreSQL Unicode};DATABASE=BHQ;SERVER=" & vTKHost & _
          ";PORT=" & vTKHostPort & ";UID=YOUR_USER;PWD=YOUR_PASSWORD;"

        ' A TKHost of S or (LOCAL) replaces the built connection string with gDS.
        If vTKHost = "S" Or vTKHost = "(LOCAL)" Then
            vConn_Str = gDS
        End If

        vTKNODB = New FitsConnection(vConn_Str)


        ' An unopened connection jumps to ERR0, which closes it and exits.
        If Not vTKNODB.IsOpen Then
            vMsg = "無法連線到總部票券資料庫,票券作業不能作業"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ERR0
        End If
        ' The type code comes from the TKTYPE rows of xxCode whose description equals the grid
        ' item name exactly.
        vTKNODB.SQL = "Select * from xxCode "
        vTKNODB.SQL = vTKNODB.SQL & " Where upper(codetype) = " & "'TKTYPE' "
        vTKNODB.SQL = vTKNODB.SQL & " and Dscp = " & bmBase.QuotStr(vItemType, False)
        vRS = vTKNODB.Execute("", 0)
        If vRS.EOF = False Then
            vTkType = vRS("Code") & ""
        End If

        '檢查票券是否存在
        bmADODB.vSQL = "select * from tk_i"
        bmADODB.vSQL = bmADODB.vSQL & " where tkno = " & bmBase.QuotStr(vTkNO, False)
        bmADODB.vSQL = bmADODB.vSQL & " and tktype = " & bmBase.QuotStr(vTkType, False)
        ' The ticket must match both its number and the resolved type. Its chain-store number,
        ' batch and face value are kept for the delete and the batch update.
        vRS = vTKNODB.ExecuteSet(bmADODB.vSQL)
        If vRS.EOF = False Then
            vCsNo = vRS("Csno") & ""                   '連鎖店代號
            vTkBatch = vRS("TKBatch") & ""       '批次號
            vTkAmt = bmBase.ValFS(vRS("TKPrice") & "")  '票面金額
            vTKDateS = vRS("TKDateU") & ""
            vTKDate = vRS("TKDateS") & ""
            vUStoreID = vRS("UstoreID") & "" '已使用過的店號
        Else
            vMsg = "找不到票券資料,無法取消!"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ERR0
        End If

        '檢查是否已使用
        If vUStoreID <> "" Then
            vMsg = bmBase._T("票券已被使用,無法取消!", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ERR0
        End If
        bmADODB.vSQL = "delete from tk_i "
        bmADODB.vSQL = bmADODB.vSQL & " where csno = " & bmBase.QuotStr(vCsNo, False)
        bmADODB.vSQL = bmADODB.vSQL & "  and tkbatch =  " & bmBase.QuotStr(vTkBatch, False)
        bmADODB.vSQL = bmADODB.vSQL & "  and tkno = " & bmBase.QuotStr(vTkNO, False)
        vTKNODB.Execute(bmADODB.vSQL, 0)

        ' The batch header, matched on chain store, batch, type and description, loses one ticket
        ' and that ticket's face value; 10 tickets totalling 5000 minus a 500 ticket leave 9 and
        ' 4500.
        bmADODB.vSQL = " update tk_h set tkcount = tkcount - 1 "
        bmADODB.vSQL = bmADODB.vSQL & " , tkamt = tkamt - " & vTkAmt
        bmADODB.vSQL = bmADODB.vSQL & " , upddate = " & vTKNODB.GetDateString
        bmADODB.vSQL = bmADODB.vSQL & " where csno = " & bmBase.QuotStr(vCsNo, False)
        bmADODB.vSQL = bmADODB.vSQL & " and tkbatch =  " & bmBase.QuotStr(vTkBatch, False)
        bmADODB.vSQL = bmADODB.vSQL & " and tktype = " & bmBase.QuotStr(vTkType, False)
        bmADODB.vSQL = bmADODB.vSQL & " and tkdscp = " & bmBase.QuotStr(vItemType, False)
        vTKNODB.Execute(bmADODB.vSQL, 0)

        vMsg = "刪除銷售票號:" & vTkNO & " 批次號:" & vTkBatch & "/" & vCsNo

        bmBase.WriteLog(gPOSID & "_" & vMsg)

        '品項數量歸零
        ''取消票券販售

        '-------------------取消票券 
        ''取消票券 
        bmADODB.vSQL = "UPDATE ORDERI SET ItemName = ItemName + '[退]'"
        bmADODB.vSQL = bmADODB.vSQL & ",Qty=0"
        bmADODB.vSQL = bmADODB.vSQL & ",Amt=0"
        bmADODB.vSQL = bmADODB.vSQL & ",UpdDate=" & goFC.GetDateString
        bmADODB.vSQL = bmADODB.vSQL & " WHERE RNO =" & bmBase.QuotStr(vRNo, False)
        bmADODB.vSQL = bmADODB.vSQL & " AND OPDate is NULL"
        ' The order-side change goes through goFC, not the ticket connection. The line keeps its
        ' row, gains the [退] suffix, and has quantity and amount zeroed.
        goFC.Execute(bmADODB.vSQL, 0)

        '---------------------
        '將畫面取消
        fgTmp(vRow, 3) = 0
        fgTmp(vRow, 4) = 0
        ' The grid mirrors the stored change: columns 3 and 4 are zeroed and [退] is appended to
        ' the name.
        fgTmp(vRow, 1) = fgTmp(vRow, 1) & "[退]"
        CalcTotal()

ERR0:
        On Error Resume Next
        ' Paths that reach ERR0 close the ticket connection, and On Error Resume Next lets this
        ' run even when the connection never opened.
        vTKNODB.Close()
        vTKNODB = Nothing
        Exit Sub

ERR1:
        bmBase.ErrorProc("void_SaleTK")
        Resume ERR0
        Resume Next
    End Sub

End Class
