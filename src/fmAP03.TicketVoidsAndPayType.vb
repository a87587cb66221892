' Voids ticket redemptions and gift-voucher lines on the order grid fgTmp, registers gift-voucher
' sales or redemptions through ProcCTK, and moves the pending cash amount into a payment slot
' chosen from code tables. The void routines read the selected grid row and update its ORDERI
' record through goFC only while OPDate is still NULL. They then zero grid columns 3 and 4 and
' call CalcTotal so the totals follow. void_UseTK also opens its own connection to a ticket
' database to clear the ticket's usage fields in tk_i. Both ChangePayType routines share one slot
' mapping and then adjust chkPrintInv, as CheckInvPrint_TGV2 does from a slash-separated
' parameter.
Imports ADODB
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reverses the redemption of the ticket on the selected grid row. The row must be saved (RNo
    ''' of 1 or more) and must have a ticket number and a positive quantity. The ticket's usage
    ''' fields in tk_i are cleared first, then the local order line is zeroed and marked. An error
    ''' after the tk_i update reaches ErrorHandler with the ticket already reset.
    ''' </summary>
    Private Sub void_UseTK()
        Dim vMsg As String
        Dim n As Integer
        Dim vTKNo As String
        Dim vTKBatch As String
        Dim vTKPrice As Decimal
        Dim vTKDateS As String
        Dim vTKDateU As String
        Dim vUStoreID As String
        Dim vCode As String
        Dim cn As FitsConnection
        Dim oRs As FitsRS

        Dim vHost As String
        Dim sConn As String
        Dim vPort As String

        Dim vNo As String
        Dim avETKNO() As String
        Dim vETKNO As String

        On Error GoTo ErrorHandler
        n = fgTmp.Row

        If n < 1 Then
            vMsg = _T("請選擇票券品項", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHere
        End If
        ' RNo stays below 1 until the line has been confirmed and stored in ORDERI, so unsaved
        ' lines have nothing to reverse.
        Dim vRNo As Integer = ValFS(fgTmp(n, FGTMP_RNo))
        If vRNo < 1 Then
            vMsg = _T("新輸票券尚未按下[確認],無法取消", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHere
        End If

        vNo = fgTmp.Item(n, 1)
        ' Drops the last two characters of the item name to get the ticket type description
        ' matched against xxCode.Dscp. For example, a six-character name keeps its first four
        ' characters; a name shorter than two characters makes Mid fail and lands in ErrorHandler.
        vNo = Mid(vNo, 1, Len(vNo) - 2)
        ' The item note holds fields separated by "~", and the first field is the electronic
        ' ticket number.
        avETKNO = Split(fgTmp.Item(n, FGTMP_ItemNote), "~")
        vETKNO = avETKNO(0)
        If vETKNO = "" Then
            vMsg = _T("無票券號碼,無法取消!", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHere
        End If
        Dim iQty As Decimal = ValFS(fgTmp.Item(n, 3))
        If iQty <= 0 Then
            vMsg = _T("數量小於零,無法取消!", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHere
        End If

        vHost = goFC.Param("TKHost", "")    '取得票券主機Server Name

        If Not cn Is Nothing Then
            cn.Close()
            cn = Nothing
            DoEvents()
        End If

        ' When the TKHost_Port parameter is absent, the default PostgreSQL port 5432 is used.
        If Not goFC.GetParamValue("TKHost_Port", vPort) Then
            vPort = "5432"
        End If

        sConn = ""
        sConn = "DRIVER={PostgreSQL Unicode};DATABASE=BHQ;SERVER=" & vHost & ";PORT=" & vPort & ";UID=IDSA;PWD=<password>;"
        ' A host of "S" or "(LOCAL)" reuses the local connection string gDS instead of the remote
        ' ticket database.
        If vHost = "S" Or vHost = "(LOCAL)" Then
            sConn = gDS
        End If
        cn = New FitsConnection(sConn)

        If Not cn.IsOpen Then
            vMsg = "無法連線到總部票券資料庫,票券作業不能作業"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHere
        End If

        ' Translates the ticket type description into its TKTYPE code. If no row matches, vCode
        ' stays empty and the tk_i lookup then searches with an empty type.
        cn.SQL = "Select * from xxCode "
        cn.SQL = cn.SQL & " Where upper(codetype) = 'TKTYPE' "
        cn.SQL = cn.SQL & " and Dscp = " & QuotStr(vNo, False)
        oRs = cn.Execute("", 0)
        If Not oRs.EOF Then
            vCode = oRs.Item("Code") & ""
        End If
        vSQL = "select * from tk_i"
        vSQL = vSQL & " where tkno = " & QuotStr(vETKNO, False)
        vSQL = vSQL & " and tktype = " & QuotStr(vCode, False)
        oRs = cn.ExecuteSet(vSQL)
        If Not oRs.EOF Then
            vTKNo = oRs.Item("Csno") & ""
            vTKBatch = oRs.Item("TKBatch") & ""
            vTKPrice = ValFS(oRs.Item("TKPrice") & "")
            vTKDateU = oRs.Item("TKDateU") & ""
            vTKDateS = oRs.Item("TKDateS") & ""
            vUStoreID = oRs.Item("UstoreID") & ""
        Else
            vMsg = "找不到票券資料,無法取消!"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHere
        End If

        ' An empty UstoreID means no store has redeemed the ticket, so there is no use to cancel.
        If vUStoreID = "" Then
            vMsg = _T("票券未使用,無法取消使用!", "")
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitHere
        End If

        ' Returns the ticket to the unused state by clearing the use date, using store, check
        ' number and delete mark. The ticket number plus the type select the row.
        vSQL = " update tk_i set tkdateu = NULL "
        vSQL = vSQL & " , ustoreid = '' "
        vSQL = vSQL & " , CheckNo = '' "
        vSQL = vSQL & " , DelMark = '' "
        vSQL = vSQL & " , upddate = " & cn.GetDateString
        vSQL = vSQL & " where tkno = " & QuotStr(vETKNO, False)
        vSQL = vSQL & " and tktype = " & QuotStr(vCode, False)

        cn.Execute(vSQL, 0)

        vMsg = "取消核銷票號:" & vETKNO & " 批次號:" & vTKBatch & "/" & vTKNo
        WriteLog(gPOSID & "_" & vMsg)

        ' The OPDate IS NULL filter limits the change to order lines that have not yet been closed
        ' into an operating day.
        vSQL = "UPDATE ORDERI SET ItemName = ItemName + '[退]'"
        vSQL = vSQL & ",Qty=0"
        vSQL = vSQL & ",Amt=0"
        vSQL = vSQL & ",UpdDate=" & goFC.GetDateString
        vSQL = vSQL & " WHERE RNO =" & QuotStr(vRNo, False)
        vSQL = vSQL & " AND OPDate is NULL"
        goFC.Execute(vSQL, 0)

        ' Mirrors the database change in the grid: quantity (column 3) and amount (column 4)
        ' become zero and the name gets the same "[退]" suffix, then CalcTotal recomputes the order
        ' totals.
        fgTmp(n, 3) = 0
        fgTmp(n, 4) = 0
        fgTmp(n, 1) = fgTmp(n, 1) & "[退]"
        CalcTotal()

ExitHere:
        ' The connection is closed even on early exits; On Error Resume Next keeps the close quiet
        ' when cn was never opened.
        On Error Resume Next
        cn.Close()
        cn = Nothing
        Exit Sub
ErrorHandler:
        ErrorProc("void_UseTK")
        GoTo ExitHere
        Resume Next
    End Sub

    ''' <summary>
    ''' Cancels a line whose name starts with either of the two six-character prefixes, after the
    ''' user confirms. The ORDERI record is zeroed only when the line has been saved. The grid row
    ''' is zeroed and its note set either way, so unsaved lines are simply neutralised on screen.
    ''' </summary>
    Private Sub void_HIQT()
        Dim n As Integer
        Dim vMsg As String

        Dim vRNo As Integer

        On Error GoTo ErrorHandler

        n = fgTmp.Row
        If n < 1 Then
            Exit Sub
        End If
        Dim vItemName As String = fgTmp(n, 1)
        Select Case LeftFS(vItemName, 6)
            Case "Hi-Q厚道", "Hi-Q健康"
                vMsg = "請確認是否要繼續 [墨攻銷售] 取消作業 ?"
                If Not frmSure.ShowMsg(vMsg, "", True) Then Exit Sub
                vRNo = ValFS(fgTmp.Item(n, FGTMP_RNo))
                If vRNo >= 1 Then
                    vSQL = "UPDATE ORDERI SET Remark = '墨攻銷售取消'"
                    vSQL = vSQL & ",Qty=0"
                    vSQL = vSQL & ",Amt=0"
                    vSQL = vSQL & ",UpdDate=" & goFC.GetDateString
                    vSQL = vSQL & "WHERE RNO =" & QuotStr(vRNo, False)
                    vSQL = vSQL & " AND OPDate is NULL"
                    goFC.Execute(vSQL, 0)
                End If
                fgTmp(n, 3) = 0
                fgTmp(n, 4) = 0
                fgTmp(n, FGTMP_ItemNote) = "墨攻銷售取消"
                CalcTotal()
        End Select

ExitHere:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("void_HIQT")
        GoTo ExitHere
        Resume Next
    End Sub

    ''' <summary>
    ''' Asks for a voucher number and sends a sale or redemption request through ProcCTK, depending
    ''' on psItemName. On success it fills puItem from the reply, writes a VCardLog record and
    ''' returns True. It returns False without touching puItem when the input is cancelled or empty,
    ''' the name is neither voucher item, the voucher was already logged, or ProcCTK fails.
    ''' </summary>
    Private Function Do_HIQT(ByVal psItemName As String, ByRef puItem As OrderItem) As Boolean
        Dim vArea As String
        Dim as1() As String
        Dim uCTK As UDT_CTK
        Dim bRet As Boolean
        Dim oLog As VCardLog
        Dim oRs As FitsRS

        On Error GoTo ErrorHandler

        Do_HIQT = False
        If frmANumKey.ShowInput2(vArea, _T("請輸入票券號碼", ""), "") = False Then Exit Function
        If vArea = "" Then Exit Function

        uCTK = Nothing
        Select Case psItemName
            Case "墨攻禮券銷售"
                uCTK.TxnType = "禮券銷售"
            Case "墨攻禮券核銷"
                uCTK.TxnType = "禮券核銷"
            Case Else
                Exit Function
        End Select

        ' Blocks duplicates: a vcardlog row with the same translated transaction type and card
        ' number means this voucher was already processed for that type.
        goFC.SQL = " select * from vcardlog " _
                 & " where TxnType = " & QuotStr(_T(uCTK.TxnType, ""), False) _
                 & "   and CardNo = " & QuotStr(vArea, False)
        oRs = goFC.Execute("", 0)
        If Not oRs.EOF Then
            frmMsg.ShowMsg("此禮券已登錄過了", "", False)
            Exit Function
        Else
            lblMsg.Text = "票券核銷連線作業中, 請稍候.."
            uCTK.TKAPID = "HIQT"
            uCTK.TKNo = vArea
            ' The request is "<number>,0" followed by ",S" for a sale or ",D" for a redemption,
            ' with a 30-second timeout.
            uCTK.CTK_Request = vArea & ",0"
            uCTK.CALL_TIME_OUT = 30
            If uCTK.TxnType = "禮券銷售" Then
                uCTK.CTK_Request = uCTK.CTK_Request & ",S"
            Else
                uCTK.CTK_Request = uCTK.CTK_Request & ",D"
            End If

            bRet = ProcCTK(uCTK, False)
            If Not bRet Then
                lblMsg.Text = ""
                frmMsg.ShowMsg(uCTK.ErrorMsg, "", False)
                Exit Function
            End If

            lblMsg.Text = ""
            ' The reply is comma-separated: field 1 is the item name and field 2 the price. For
            ' example, a reply "x,Item,500" gives a price of 500 for a sale and -500 for a
            ' redemption, so redemptions reduce the order total.
            as1 = Split(uCTK.RMSG, ",")
            puItem.ItemName = as1(1)
            If uCTK.TxnType = "禮券銷售" Then
                puItem.Price = ValFS(as1(2))
            Else
                puItem.Price = ValFS(as1(2)) * -1
            End If
            puItem.Amt = puItem.Price

            ' The log row is what the duplicate check above finds on the next attempt for the same
            ' number and type.
            oLog = New VCardLog
            oLog.TxnType = _T(uCTK.TxnType, "")
            oLog.Remark = uCTK.TKAPID
            oLog.CardNo = vArea
            oLog.POSID = gPOSID
            oLog.TxnPoint = 1
            oLog.RefCheckNo = gPOSID
            oLog.TxnDate = gOPDate   '1030504 modify 原先抓GetSQLDate會抓到08:00後的時間而非所屬營業日早上06:00(gOPdate)前的時間，如此無法關帳呈現每日日結
            oLog.TxnDept = gStoreID
            oLog.UserID = gUserID
            oLog.AddNew(goFC)


            Do_HIQT = True
        End If
ExitHere:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("Do_HIQT")
        GoTo ExitHere
        Resume Next
    End Function

    ''' <summary>
    ''' Moves the pending cash amount into the payment slot configured for the area pvAreaNo in
    ''' xxCode AreaPayType. Tag carries the numeric amount and Text its display. Codes 1 to 4 always
    ''' map to slots 1 to 4. Other codes go to lblPayExt when msUsePayExt is "Y", or to slots 5 to
    ''' 8. Any unmatched code leaves the cash untouched.
    ''' </summary>
    Private Sub ChangePayType(ByVal pvAreaNo As String)
        Dim vCode As String
        Dim vDscp As String
        Dim oRs As FitsRS

        Dim vStations As Object

        On Error GoTo ErrorHandler
        vSQL = "Select Code From xxCode Where CodeType = 'AreaPayType' "
        vSQL = vSQL & " and Dscp = " & QuotStr(pvAreaNo, False)
        oRs = goFC.Execute(vSQL, 0)
        If oRs.EOF Then Exit Sub
        vCode = oRs.Item("Code") & ""

        ' The description is used only by the extension label; "N/D" stands in when the PayType
        ' code has no description.
        If Not goFC.GetCodeDscp("PayType", vCode, vDscp) Then
            vDscp = "N/D"
        End If
        Select Case vCode
            Case ""
                Exit Sub
            Case "1"
                lblPayAmt1.Tag = lblCashAmt.Tag
                lblPayAmt1.Text = lblCashAmt.Text
            Case "2"
                lblPayAmt2.Tag = lblCashAmt.Tag
                lblPayAmt2.Text = lblCashAmt.Text
            Case "3"
                lblPayAmt3.Tag = lblCashAmt.Tag
                lblPayAmt3.Text = lblCashAmt.Text
            Case "4"
                lblPayAmt4.Tag = lblCashAmt.Tag
                lblPayAmt4.Text = lblCashAmt.Text
            Case Else
                If msUsePayExt = "Y" Then
                    ' The extension label receives the code and its description, not the cash
                    ' amount; the cash is still cleared below.
                    lblPayExt.Tag = vCode
                    lblPayExt.Text = vDscp
                Else
                    Select Case vCode
                        Case "5"
                            lblPayAmt5.Tag = lblCashAmt.Tag
                            lblPayAmt5.Text = lblCashAmt.Text
                        Case "6"
                            lblPayAmt6.Tag = lblCashAmt.Tag
                            lblPayAmt6.Text = lblCashAmt.Text
                        Case "7"
                            lblPayAmt7.Tag = lblCashAmt.Tag
                            lblPayAmt7.Text = lblCashAmt.Text
                        Case "8"
                            lblPayAmt8.Tag = lblCashAmt.Tag
                            lblPayAmt8.Text = lblCashAmt.Text
                        Case Else
                            Exit Sub
                    End Select
                End If
        End Select

        ' Cash is cleared only after a slot took the amount, because every unmatched case exits
        ' earlier.
        lblCashAmt.Tag = 0
        lblCashAmt.Text = ""
        '若付款方式不needinvoice,則自動全部不開發票
        If InStr(1, mvNoInvPayType, vCode) > 0 Then
            chkPrintInv.Checked = False
            chkPrintInv.Tag = "NoInvPayType"
        End If
        ' Runs after the no-invoice check, so a code that equals the PrintInvPayType parameter
        ' turns invoice printing back on even if it was just turned off.
        If Not chkPrintInv.Checked Then
            If Not goFC.GetParamValue("PrintInvPayType", vStations) Then vStations = ""
            If vStations = vCode Then chkPrintInv.Checked = True
        End If
ExitHere:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_fmAP03_ChangePayType")
        GoTo ExitHere
        Resume Next
    End Sub

    ''' <summary>
    ''' Applies the same slot mapping as ChangePayType, but picks the code from the table's type
    ''' through xxCode TblTypePayType. It acts only when no AreaPayType rows exist at all, so
    ''' area-based mapping takes precedence.
    ''' </summary>
    Private Sub ChangePayType_TblType(ByVal pvTblName As String)
        Dim vCode As String
        Dim vDscp As String
        Dim oRs As FitsRS
        Dim vTblType As String = ""

        Dim vStations As Object

        On Error GoTo ErrorHandler

        vSQL = "Select Code From xxCode Where CodeType = 'AreaPayType' "
        oRs = goFC.Execute(vSQL, 0)
        If Not oRs.EOF Then Exit Sub

        ' An unknown table or an empty TblType ends the routine without changes.
        vSQL = "Select TblType From TBLINFO Where TblName = " & QuotStr(pvTblName, False)
        oRs = goFC.Execute(vSQL, 0)
        If Not oRs.EOF Then
            vTblType = oRs.Item("TblType") & ""
        End If

        If vTblType = "" Then Exit Sub

        vSQL = "Select Code From xxCode Where CodeType = 'TblTypePayType' "
        vSQL = vSQL & " and Dscp = " & QuotStr(vTblType, False)
        oRs = goFC.Execute(vSQL, 0)
        If oRs.EOF Then Exit Sub
        vCode = oRs.Item("Code") & ""

        If Not goFC.GetCodeDscp("PayType", vCode, vDscp) Then
            vDscp = "N/D"
        End If
        Select Case vCode
            Case ""
                Exit Sub
            Case "1"
                lblPayAmt1.Tag = lblCashAmt.Tag
                lblPayAmt1.Text = lblCashAmt.Text
            Case "2"
                lblPayAmt2.Tag = lblCashAmt.Tag
                lblPayAmt2.Text = lblCashAmt.Text
            Case "3"
                lblPayAmt3.Tag = lblCashAmt.Tag
                lblPayAmt3.Text = lblCashAmt.Text
            Case "4"
                lblPayAmt4.Tag = lblCashAmt.Tag
                lblPayAmt4.Text = lblCashAmt.Text
            Case Else
                If msUsePayExt = "Y" Then
                    lblPayExt.Tag = vCode
                    lblPayExt.Text = vDscp
                Else
                    Select Case vCode
                        Case "5"
                            lblPayAmt5.Tag = lblCashAmt.Tag
                            lblPayAmt5.Text = lblCashAmt.Text
                        Case "6"
                            lblPayAmt6.Tag = lblCashAmt.Tag
                            lblPayAmt6.Text = lblCashAmt.Text
                        Case "7"
                            lblPayAmt7.Tag = lblCashAmt.Tag
                            lblPayAmt7.Text = lblCashAmt.Text
                        Case "8"
                            lblPayAmt8.Tag = lblCashAmt.Tag
                            lblPayAmt8.Text = lblCashAmt.Text
                        Case Else
                            Exit Sub
                    End Select
                End If
        End Select

        lblCashAmt.Tag = 0
        lblCashAmt.Text = ""
        '若付款方式不needinvoice,則自動全部不開發票
        If InStr(1, mvNoInvPayType, vCode) > 0 Then
            chkPrintInv.Checked = False
            chkPrintInv.Tag = "NoInvPayType"
        End If
        If Not chkPrintInv.Checked Then
            If Not goFC.GetParamValue("PrintInvPayType", vStations) Then vStations = ""
            If vStations = vCode Then chkPrintInv.Checked = True
        End If
ExitHere:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_fmAP03_ChangePayType_TblType")
        GoTo ExitHere
        Resume Next
    End Sub

    ''' <summary>
    ''' Turns invoice printing on when psPayType equals any entry of the slash-separated
    ''' PrintInvPayType_TGV2 parameter. It never turns printing off, and a missing parameter leaves
    ''' the checkbox as it is.
    ''' </summary>
    Private Sub CheckInvPrint_TGV2(ByVal psPayType As String)
        Dim vParam As String
        Dim vStations As Object
        Dim i As Integer
        On Error GoTo ErrorHandler

        If Not goFC.GetParamValue("PrintInvPayType_TGV2", vParam) Then Exit Sub
        vStations = Split(vParam, "/")
        For i = LBound(vStations) To UBound(vStations)
            ' Once the box is checked, the remaining entries are still scanned but change nothing.
            If Not chkPrintInv.Checked Then
                If vStations(i) = psPayType Then chkPrintInv.Checked = True
            End If
        Next

ExitHere:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_fmAP03_CheckInvPrint_TGV2")
        GoTo ExitHere
        Resume Next
    End Sub
End Class
