' Runs the stored-value card steps of this order form and updates the order grid fgTmp with the
' results. The card steps are checking top-up amounts against configured limits, taking card
' payments, doing top-ups and balance queries, and redeeming or accruing points through the card
' reader. DoSVCItem picks a branch by item name and gathers amounts through inputSVCAddAmt. It
' then talks to the reader through DoSVCCard or ProcSVC and finishes with CalcTotal or
' SetPayTypeCheck. DoSVCPay handles the two deduction tenders and stores the first card log number
' in mvLogRno. The same form also checks an order before it is sent, looks up a pending order by
' number, tests how close the next shipment is, and handles the extra pay-type and label buttons.
Option Strict Off
Option Explicit On
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region "Local Variant"
#End Region

#Region "精誠卡處理"
    ''' <summary>
    ''' Reads the minimum, maximum and step from the parameters SVC_AMTMIN, SVC_AMTMAX and
    ''' SVC_AMTADD. A missing parameter falls back to 1, 10000 or 1. The operator is then prompted
    ''' for an amount. pdAmt is set and True returned only when the entry passes all three checks; a
    ''' cancelled prompt or any failed check returns False and leaves pdAmt unchanged. Example: with
    ''' min 100, max 10000 and step 100, an entry of 250 passes both range checks but fails the step
    ''' check.
    ''' </summary>
    Private Function inputSVCAddAmt(ByRef pdAmt As Decimal) As Boolean
        On Error GoTo ErrorHandler
        Dim loAmt As Decimal
        Dim msg As String
        inputSVCAddAmt = False
        Dim Msgx As String
        Dim minV, maxV, addV As Integer
        Dim vX As String
        '========================================
        If Not FitsDB.goFC.GetParamValue("SVC_AMTMIN", vX) Then
            minV = 1
        Else
            minV = ValFS(vX)
        End If
        '----------------------------------------
        If Not FitsDB.goFC.GetParamValue("SVC_AMTMAX", vX) Then
            maxV = 10000
        Else
            maxV = ValFS(vX)
        End If
        '----------------------------------------
        If Not FitsDB.goFC.GetParamValue("SVC_AMTADD", vX) Then
            addV = 1
        Else
            addV = ValFS(vX)
        End If
        '========================================
        '23, 14
        Msgx = "請輸入加值金額"
        ' vX, which held the last parameter value, is reused as the buffer for the keyed entry.
        If Not frmNumKey.ShowInput(vX, Msgx, "") Then
            Exit Function
        End If
        loAmt = ValFS(vX)
        If loAmt < minV Then
            Msgx = "單次加值最低不可低於" & "$" & minV & "元"
            frmMsg.ShowMsg(Msgx, "", False)
            Exit Function
        End If
        If loAmt > maxV Then
            Msgx = "單次加值最高不可超過" & "$" & maxV & "元"
            frmMsg.ShowMsg(Msgx, "", False)
            Exit Function
        End If
        ' The amount must be a whole multiple of the step, e.g. 500 Mod 100 = 0 is accepted while
        ' 550 Mod 100 = 50 is rejected.
        If loAmt Mod addV <> 0 Then
            Msgx = "加值金額必須以" & addV & "元為單位"
            frmMsg.ShowMsg(Msgx, "", False)
            Exit Function
        End If
        pdAmt = loAmt
        inputSVCAddAmt = True
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_inputSVCAddAmt")
        Resume Next
    End Function
    ''' <summary>
    ''' Only the stored-value deduction and point deduction item names are handled; any other name
    ''' returns False. When the reader call fails, the operator can confirm that the reader finished
    ''' anyway. ProcessQCardErr then books the transaction by hand with code "81" for stored value
    ''' or "71" for points. If the operator declines, or the manual booking fails, the function
    ''' returns False.
    ''' </summary>
    Private Function DoSVCPay(ByVal piTypeNo As Integer,
                              ByVal psItemName As String,
                              ByVal pdPayAmt As Decimal) As Boolean
        On Error GoTo ErrorHandler
        Dim liLogRNo As Integer
        Dim lsVipNo As String 'ok
        Dim lsResponse As String 'ok
        Dim ldPayAmt As Decimal
        Dim msg As String
        '=====================================
        DoSVCPay = False
        Select Case psItemName
            Case "儲值抵扣" '5
                ldPayAmt = pdPayAmt
                If Not DoSVCCard(psItemName, ldPayAmt, liLogRNo, lsVipNo, lsResponse) Then
                    msg = "與卡機通訊有誤, 是否要繼續作業?"
                    If Not frmSure.ShowMsg(msg, "", True) Then
                        Exit Function
                    End If
                    '-----------------------------------------------------
                    msg = "儲值抵扣交易無法和卡機連線,操作者認定此交易在卡機上已完成"
                    WriteLog(msg)
                    '-----------------------------------------------------
                    If Not ProcessQCardErr("81", ldPayAmt, lsVipNo) Then
                        msg = "儲值抵扣手動補帳錯誤"
                        WriteLog(msg)
                        Exit Function
                    End If
                End If
                '------------------------------------ '43, 5
                If Not HIQSVCCardNoCheck(lsVipNo) Then
                    frmMsg.ShowMsg("XXX", "", False)
                End If

            Case "點數抵扣" '8
                ldPayAmt = pdPayAmt
                If Not DoSVCCard(psItemName, ldPayAmt, liLogRNo, lsVipNo, lsResponse) Then
                    msg = "與卡機通訊有誤, 是否要繼續作業?"
                    If Not frmSure.ShowMsg(msg, "", True) Then
                        Exit Function
                    End If
                    '-----------------------------------------------------
                    msg = "此點數抵扣交易無法和卡機連線,操作者認定此交易在卡機上已完成"
                    WriteLog(msg)
                    '-----------------------------------------------------
                    If Not ProcessQCardErr("71", ldPayAmt, lsVipNo) Then
                        msg = "點數抵扣手動補帳錯誤"
                        WriteLog(msg)
                        Exit Function
                    End If
                End If
                '------------------------------------ '10, 8
                lblVipNo.Text = lsVipNo
            Case Else
                Exit Function
        End Select
        ' Only the first card log number is kept. Once mvLogRno is nonzero, later payments on the
        ' same order do not replace it.
        If mvLogRno = 0 And liLogRNo > 0 Then
            mvLogRno = liLogRNo
        End If
        DoSVCPay = True
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_DoSVCPay")
        Resume Next
    End Function

    ''' <summary>
    ''' Dispatches one card item by name. It disables the form for the whole operation and
    ''' re-enables it at ExitFunction, which every path reaches by GoTo or by falling out of the
    ''' Select. The function returns True only when a branch runs to its end. The two deduction
    ''' names return False here because DoSVCPay handles them. piLogRNo receives the log number from
    ''' the reader or ProcSVC call of the chosen branch.
    ''' </summary>
    Private Function DoSVCItem(ByVal piTypeNo As Integer,
                               ByVal psItemName As String,
                               ByVal piRow As Integer,
                               ByRef piLogRNo As Integer) As Boolean 'OK
        On Error GoTo ErrorHandler
        Dim ldPayAmt As Decimal '新增加值金額
        Dim lsCardNo As String 'OK
        Dim lsResponse As String 'OK
        Dim msg As String, lsDscp As String
        Dim lsBase As String
        Dim i As Integer
        Dim ldAddMoney As Decimal
        '--------------------------------------
        Dim loSVC_IN As UDT_SVC_InData
        Dim loSVC_OUT As UDT_SVC_OutData
        '--------------------------------------
        DoSVCItem = False
        Me.Enabled = False
        ' DoEvents lets the disabled form repaint before the reader calls below block the UI
        ' thread.
        DoEvents()
        '------------------------------ 43, 28
        Select Case psItemName
            Case "儲值抵扣" '5
                GoTo ExitFunction
            Case "點數抵扣" '8
                GoTo ExitFunction
            Case "隨享卡加值", "儲值卡加值", "現金加值"
                ' The loops below start at row 1, so more than two rows means there is another
                ' item next to the top-up, which is refused.
                If fgTmp.Rows > 2 Then
                    '儲值卡加值不可加點其它項目
                    msg = "儲值卡加值不可加點其它項目"
                    frmMsg.ShowMsg(msg, "", False)
                    GoTo ExitFunction
                End If
                '--------------------------------------- 儲值卡加值 P3
                If Not inputSVCAddAmt(ldPayAmt) Then
                    GoTo ExitFunction
                End If
                If Not DoSVCCard("加值", ldPayAmt, piLogRNo, lsCardNo, lsResponse) Then
                    GoTo ExitFunction
                End If

                '   check card no
                '43, 23
                System.Threading.Thread.Sleep(3000)
                If Not HIQSVCCardNoCheck(lsCardNo) Then
                    msg = "精誠卡號 : " & lsCardNo & vbCrLf
                    msg = msg & "查詢開店123會員失敗" & vbCrLf
                    ' This is logged before the operator instructions are added, so the
                    ' application log holds only the card number and the failed lookup.
                    Call WriteAPLog(App.EXEName, "DoSVCItem", msg, Nothing)
                    msg = msg & "請記錄會員編號與帳單號碼" & vbCrLf
                    msg = msg & "並且通知後台調整相關點數作業"
                    frmMsg.ShowMsg(msg, "", False)
                End If

                '43, 23
                fgTmp(piRow, 4) = ldPayAmt
                fgTmp(piRow, 5) = ldPayAmt
                Call CalcTotal()

                '43, 23
                If psItemName = "現金加值" Then   '43, 23
                    '   若是現金加值的話, 
                    '   要按一下確定鈕
                    cmdCashCheck.PerformClick()
                Else
                    '   不是現金加值的話,
                    '   就不要啦
                End If

            ' A credit top-up runs in two stages. First ProcSVC charges the credit card with card
            ' type "10" and transaction type "11" and stores its log number in piLogRNo. Then,
            ' once the operator confirms the terminal is idle, DoSVCCard loads the value onto the
            ' card.
            Case "信用加值"    '43, 6
                If fgTmp.Rows > 2 Then
                    msg = "儲值卡加值不可加點其它項目"
                    frmMsg.ShowMsg(msg, "", False)
                    GoTo ExitFunction
                End If
                If Not inputSVCAddAmt(ldPayAmt) Then
                    GoTo ExitFunction
                End If
                loSVC_IN.TransAmt = ldPayAmt
                '信用卡須帶授權碼
                loSVC_IN.CardType = "10"
                loSVC_OUT.CheckNo = gPOSID
                '---------------------------- 63, 1058
                loSVC_IN.TransType = "11"
                loSVC_IN.CouponID = ""
                msg = "信用加值=>信用卡扣款:" & loSVC_IN.TransAmt
                WriteLog(msg)
                '43, 8 加值行為不可取消
                If Not ProcSVC(loSVC_IN, loSVC_OUT) Then
                    GoTo ExitFunction
                End If
                piLogRNo = loSVC_OUT.VCardLog_RNo
                msg = "信用加值=>OK 授權碼:" & loSVC_OUT.ResponseCode
                WriteLog(msg)
                msg = "!!" & "確認連線作業完成,卡機回到待機畫面後再按確定"
                frmMsg.ShowMsg(msg, "", False)
                '----------------------------
                Do
                    If Not DoSVCCard("信用加值", ldPayAmt, piLogRNo, lsCardNo, lsResponse) Then
                        msg = "信用加值交易錯誤,是否要重試?"
                    Else
                        GoTo CreditAddDone '43, 6
                    End If
                Loop While frmSure.ShowMsg(msg, "", True)
                GoTo ExitFunction
CreditAddDone:
                '----------------------------
                If Not SetPayTypeCheck("1") Then   '信用卡是直接加進去的一行內顯示..所以直接+ 1
                    GoTo ExitFunction
                End If
            ' A balance query always jumps to ExitFunction, so it returns False whether or not the
            ' reader call succeeds, and it changes nothing in the grid.
            Case "餘額查詢", "查詢餘額"
                If Not DoSVCCard(psItemName, ldPayAmt, piLogRNo, lsCardNo, lsResponse) Then
                    GoTo ExitFunction
                End If
                GoTo ExitFunction
            ' Adds up the points for rows whose column 7 is "BP", each being the FGTMP_MenuRemark
            ' value times the quantity in column 3. Example: a row with 50 times 2 and a row with
            ' 30 times 1 give 130. A total of zero or less stops here. Otherwise the operator
            ' confirms the total, it is sent to the reader, and SetPayTypeCheck is called with an
            ' empty code.
            Case "多卡兌換"
                Dim AddPoint As Decimal = 0
                Dim GPoint As Decimal = 0 'Modi 2017/01/13
                Dim RPoint As Integer = 0 'Modi 2017/01/13
                Dim CodeType As String   'Modi 2017/01/13
                For idx As Integer = 1 To fgTmp.Rows - 1
                    CodeType = fgTmp(idx, 7)      'Modi 2017/01/13
                    RPoint = ValFS(fgTmp(idx, 3))  'Modi 2017/01/13
                    If CodeType = "BP" Then
                        GPoint = ValFS(fgTmp(idx, FGTMP_MenuRemark)) * RPoint
                        AddPoint = AddPoint + GPoint
                    End If
                Next
                If AddPoint <= 0 Then
                    msg = "點數不得為0，請先選擇可兌換禮品"
                    frmMsg.ShowMsg(msg, "", False)
                    GoTo ExitFunction
                End If
                msg = "是否進行兌換點數: " & AddPoint
                If Not frmSure.ShowMsg(msg, "", True) Then
                    GoTo ExitFunction
                End If
                If Not DoSVCCard(psItemName, AddPoint, piLogRNo, lsCardNo, lsResponse) Then
                    GoTo ExitFunction
                End If

                If Not SetPayTypeCheck("") Then '原需+1 改為不+1 Modi 2016/07/05
                    GoTo ExitFunction
                End If
            ' Totals points the same way as the multi-card branch but asks for no confirmation. It
            ' writes the total into the last row, prompts for a card swipe in lblMsg, and calls no
            ' pay-type check afterwards.
            Case "點數兌換"
                Dim AddPoint As Decimal = 0
                Dim GPoint As Decimal = 0 'Modi 2016/06/29
                Dim RPoint As Integer = 0 'Modi 2016/06/29
                Dim CodeType As String   'Modi 2016/06/29
                For idx As Integer = 1 To fgTmp.Rows - 1
                    CodeType = fgTmp(idx, 7)      'Modi 2016/06/29
                    RPoint = ValFS(fgTmp(idx, 3))  'Modi 2016/06/29
                    If CodeType = "BP" Then
                        GPoint = ValFS(fgTmp(idx, FGTMP_MenuRemark)) * RPoint
                        AddPoint = AddPoint + GPoint
                    End If
                Next
                If AddPoint <= 0 Then
                    msg = "點數不得為0，請先選擇禮品"
                    frmMsg.ShowMsg(msg, "", False)
                    GoTo ExitFunction
                End If
                ' Column 3 of the last grid row is overwritten with the point total, replacing
                ' whatever quantity that row held.
                i = fgTmp.Rows - 1 '最後一行
                fgTmp(i, 3) = AddPoint
                msg = "兌換點數: " & AddPoint & ", 請刷卡.."
                DisplblMsg(lblMsg, msg, 0)
                If Not DoSVCCard(psItemName, AddPoint, piLogRNo, lsCardNo, lsResponse) Then
                    GoTo ExitFunction
                End If

            ' Prompts for a whole number of points to accrue. An entry of 0 ends the function with
            ' False before the reader is called.
            Case "點數積點"
                i = fgTmp.Rows - 1 '最後一行
                Dim AddPoint As Integer
                If Not frmNumKey.ShowInput(AddPoint, "請輸入點數", "") Then
                    GoTo ExitFunction
                End If
                If ValFS(CStr(AddPoint)) = 0 Then
                    GoTo ExitFunction
                Else
                    AddPoint = ValFS(CStr(AddPoint))
                End If
                msg = "積點: " & AddPoint & ", 請刷卡.."
                DisplblMsg(lblMsg, msg, 0)
                If Not DoSVCCard(psItemName, AddPoint, piLogRNo, lsCardNo, lsResponse) Then
                    GoTo ExitFunction
                End If
        End Select
        DoSVCItem = True
' Error trapping is switched to Resume Next here, so re-enabling the form cannot jump back into
' ErrorHandler.
ExitFunction:
        On Error Resume Next
        Me.Enabled = True
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_DoSVCItem")
        Resume Next
    End Function
#End Region

    ''' <summary>
    ''' The click handler only writes a log line and does not change the check state.
    ''' </summary>
    Private Sub chkPrintInv_Click(sender As Object, e As EventArgs) Handles chkPrintInv.Click
        On Error Resume Next
        WriteLog("chkPrintInv_Click..")

    End Sub

    Private Sub chkPrintInv_CheckedChanged(sender As Object, e As EventArgs) Handles chkPrintInv.CheckedChanged

    End Sub

    ''' <summary>
    ''' Before an order is accepted, it requires a table name and at least one item row below the
    ''' header. The customer count is enforced only when gvInputCustCheck is "Y". For the CYT and
    ''' LYSG apps, an area of 80 or above or an existing count passes; otherwise the count defaults
    ''' to one person and the check still passes. Other apps pass on an area of 90 or above, on
    ''' certain table-name prefixes, or when parameter InputCustCount0 is "Y". Failing those, a zero
    ''' count blocks the order.
    ''' </summary>
    Private Function CheckInputData() As Boolean
        Dim lsMsg As String
        Dim rsData As FitsRS
        Dim liTotal As Decimal
        '#######################################
        On Error GoTo ErrorHandler
        CheckInputData = False
        If msTblName = "" Then
            lsMsg = _T("請先選擇桌號...", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Function
        End If
        If fgTmp.Rows <= 1 Then
            lsMsg = _T("請先點菜...", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Function
        End If
        If gvInputCustCheck = "Y" Then
            Select Case gvCustApp
                Case "CYT", "LYSG"
                    If ValFS(msAreaNo) >= 80 Then '24, 45
                        GoTo LogonOK
                    End If
                    If ValFS(cmdCustTotal.Tag) > 0 Then
                        GoTo LogonOK
                    End If
                    ' Both the button caption and its Tag are set, because the later checks read
                    ' the count from Tag.
                    cmdCustTotal.Text = "1" & _T("人", "")
                    cmdCustTotal.Tag = 1
                Case Else
                    If ValFS(msAreaNo) >= 90 Then '24, 45
                        GoTo LogonOK
                    End If
                    '43, 34
                    Dim miCust As Decimal
                    ' The first two characters of the table name are compared with take-out,
                    ' expense, test, pre-order and deposit prefixes, and with "TO"; any of these
                    ' skips the customer count.
                    Select Case LeftFS(msTblName, 2)
                        Case _T("外賣", ""), _T("外帶", ""), _T("外送", "")
                            GoTo LogonOK
                        Case _T("收支", ""), _T("支出", "")
                            GoTo LogonOK
                        Case _T("試單", ""), _T("預點", ""), _T("測試", ""), _T("訂金", "")
                            GoTo LogonOK
                        Case "TO"
                            GoTo LogonOK
                        Case Else
                            Dim vRemark As String
                            '====================================
                            vRemark = FitsDB.goFC.Param("InputCustCount0", "")
                            If vRemark = "Y" Then
                                GoTo LogonOK
                            End If

                            If ValFS(cmdCustTotal.Tag) <= 0 Then
                                lsMsg = _T("沒有輸入客數", "")
                                frmMsg.ShowMsg(lsMsg, "", False)
                                Exit Function
                            End If
                    End Select
            End Select
        End If
LogonOK:
        '-----------------------------------------
        CheckInputData = True
        Exit Function
ErrorHandler:
        '//error handler for this function
        ErrorProc(gPOSID & "_CheckInputData")
        Resume Next
    End Function

    ''' <summary>
    ''' Prompts for an order number and looks it up in po_h, leaving out order types '1' and 'HP'
    ''' and picked-up or cancelled orders. The table name is the second comma-separated field of
    ''' Remark. Example: Remark "x,A12" gives A12, while "x" or "x," is rejected. psOrderNo and
    ''' psTblName are set only on success.
    ''' </summary>
    Private Function CheckMpoOrder(ByRef psOrderNo As String, ByRef psTblName As String) As Boolean
        Dim msg As String = ""
        Dim rsData As FitsRS
        Dim vRemark As String
        Dim lsOrderNo As String
        '---------------------------------------
        On Error GoTo ErrorHandler
        CheckMpoOrder = False
        If frmANumKey.ShowInput2(lsOrderNo, "請輸入訂單編號", "") = False Then
            Exit Function
        End If
        vSQL = "select * from po_h"
        vSQL = vSQL & " where orderno = " & QuotStr(lsOrderNo, False)
        vSQL = vSQL & "   And OrderType <> '1' "
        vSQL = vSQL & "   And OrderType <> 'HP' "
        vSQL = vSQL & "   And Status <> '已取貨' "
        vSQL = vSQL & "   And Status <> '已取消' "
        vSQL = vSQL & "   And Status <> '取消' "
        rsData = goFC.ExecuteSet(vSQL)
        If rsData.EOF Then
            msg = "找不到訂單編號!"
            frmMsg.ShowMsg(msg, "", False)
            Exit Function
        End If
        vRemark = rsData("Remark") & ""
        Dim tblName As String = ""
        If vRemark <> "" Then
            Dim p() As String
            p = Split(vRemark, ",")
            If UBound(p) >= 1 Then
                If p(1) <> "" Then
                    tblName = p(1)
                Else
                    msg = "沒有對應桌號"
                    frmMsg.ShowMsg(msg, "", False)
                    Exit Function
                End If
            Else
                msg = "沒有對應桌號"
                frmMsg.ShowMsg(msg, "", False)
                Exit Function
            End If
        Else
            msg = "沒有對應桌號"
            frmMsg.ShowMsg(msg, "", False)
            Exit Function
        End If

        psTblName = tblName
        psOrderNo = lsOrderNo
        CheckMpoOrder = True
        Exit Function
ErrorHandler:
        '//error handler for this function
        ErrorProc(gPOSID & "_CheckMpoOrder")
        Resume Next
    End Function
#Region "現場出貨-"
    ''' <summary>
    ''' Returns True when the earliest open shipment for gOPDate is no more than piCheckMinutes
    ''' after the current time. Rows are ordered by ShipTime, so the first row is the earliest time.
    ''' ShipTime must look like HH:mm, or the function returns False. Example: now 10:00, ship time
    ''' 10:25, limit 30 gives 25 &lt;= 30, so True. A ship time already passed gives a negative
    ''' difference and also returns True.
    ''' </summary>
    Private Function CheckShipTime(ByVal piCheckMinutes) As Boolean '現場出貨-
        '#######################################
        Dim loObj As Object
        Dim vTime As String
        Dim vNow As String
        Dim piMinutes As Integer
        Dim idxMM As Integer
        Dim idxSS As Integer
        Dim idxTimeDiff As Integer
        Dim rsData As FitsRS
        '----------------------------------------
        On Error GoTo ErrorHandler
        CheckShipTime = False
        vSQL = "Select TOP 1 OrderNo, Status, Amt, ShipTime, Remark  " ' Modi 2018/10/22 '30,1   
        vSQL = vSQL & " From PO_H"
        vSQL = vSQL & " Where ShipDate = " & goFC.QuotDate(gOPDate)
        vSQL = vSQL & "   And OrderType <> '1' "
        vSQL = vSQL & "   And Status <> '已取貨' " '30,3
        vSQL = vSQL & "   And Status <> '已取消' "
        vSQL = vSQL & "   And Status <> '取消' "  '30,3
        vSQL = vSQL & "   And ShipTime <> '' "    '30,2
        vSQL = vSQL & " Order By ShipTime "        '30,2
        '----------------------------------------
        piMinutes = piCheckMinutes
        '30, 1
        vTime = ""
        vNow = Format(Now, "HH:mm")
        rsData = goFC.Execute(vSQL, 0)
        If Not rsData.EOF Then
            vTime = "" & rsData("ShipTime") '30, 1
        End If
        '----------------------------------------
        If vTime = "" Then
            Exit Function
        End If
        '----------------------------------------
        idxMM = Val(Mid(vTime, 1, 2))
        idxSS = Val(Mid(vTime, 4, 2))
        If (idxMM < 0 Or idxMM > 23) Then
            Exit Function
        End If
        If (idxSS < 0 Or idxSS > 59) Then
            Exit Function
        End If
        If Mid(vTime, 3, 1) <> ":" Then
            Exit Function
        End If
        idxTimeDiff = CalcMinutes(vNow, vTime)
        If idxTimeDiff <= piMinutes Then
            CheckShipTime = True
        End If
        '----------------------------------------
        Exit Function
ErrorHandler:
        '//error handler for this function
        ErrorProc(gPOSID & "_CheckShipTime")
        Resume Next
    End Function
#End Region
    ''' <summary>
    ''' Returns the whole minutes from pvTimeB to pvTimeE. It takes the DateDiff in seconds, divides
    ''' by 60 and floors with Int. Example: "10:00" to "10:25" is 1500 seconds, giving 25. Negative
    ''' spans round down, so -90 seconds gives -2. An empty argument returns 0.
    ''' </summary>
    Private Function CalcMinutes(ByVal pvTimeB,
                                 ByVal pvTimeE) As Decimal 'OK

        Dim ldUnit As Decimal
        Dim ldTime As Decimal
        On Error GoTo ErrorHandler
        If pvTimeB = "" Or pvTimeE = "" Then
            CalcMinutes = 0
            Exit Function
        End If
        ldTime = DateDiff("S", pvTimeB, pvTimeE)
        ldUnit = Int(ldTime / 60)
        CalcMinutes = ldUnit
        Exit Function
ErrorHandler:
        '//error handler for this function
        ErrorProc("_CalcMinutes")
        Resume Next
    End Function

    Private Sub cmdPayExt_Click(sender As Object, e As EventArgs) Handles cmdPayExt.Click
        On Error GoTo ErrorHandler
        Dim lsCode As String
        Dim lsDscp As String
        Dim lsWhere As String = ""
        Dim lsOKey As String = ""
        Dim loPick As frmCombo
        Dim ldCheckAmt As Decimal
        Dim ldCashAmt As Decimal
        Dim lsSQL As String

        ' For apps whose code starts with LY9, an extension pay type already chosen with a code
        ' starting N, L, E or D cannot be changed.
        If LeftFS(gvCustApp, 3) = "LY9" Then
            Select Case Mid(lblPayExt.Tag, 1, 1)
                Case "N", "L", "E", "D"
                    Exit Sub
            End Select
        End If

        ldCheckAmt = lblCheckAmt.Tag
        ldCashAmt = lblCashAmt.Tag
        '現金全部拿掉..
        lblPayAmt1.Tag = 0
        lblPayAmt2.Tag = 0
        lblPayAmt3.Tag = 0
        lblPayAmt4.Tag = 0
        lblPayAmt1.Text = ""
        lblPayAmt2.Text = ""
        lblPayAmt3.Text = ""
        lblPayAmt4.Text = ""
        lblCashAmt.Text = ""
        lblCashAmt.Tag = 0
        ' The picker lists PayType codes other than blank and 1 to 4, and leaves out those whose
        ' remark is 'X'. It sorts them by code.
        lsSQL = "Select Code, Dscp From xxCode where codetype = 'PayType' "
        lsSQL = lsSQL & " and code <> '' "
        lsSQL = lsSQL & " and code <> '1' "
        lsSQL = lsSQL & " and code <> '2' "
        lsSQL = lsSQL & " and code <> '3' "
        lsSQL = lsSQL & " and code <> '4' "
        lsSQL = lsSQL & " and remark <> 'X' "
        lsSQL = lsSQL & " Order By Code "
        loPick = New frmCombo
        ' Cancelling the picker also clears any extension pay type chosen earlier.
        If Not loPick.PickSQL(lsSQL, lsCode, lsDscp, lsWhere, lsOKey) Then
            lblPayExt.Tag = ""
            lblPayExt.Text = ""
            Exit Sub
        End If
        WriteLog(gPOSID & "_cmdPayExt:" & lsDscp)
        '43, 1
        lblPayExt.Tag = lsCode
        lblPayExt.Text = lsDscp

        Exit Sub
ErrorHandler:
        '//error handler for this event
        ErrorProc("cmdPayExt_Click")
        Resume Next

    End Sub

    ''' <summary>
    ''' Prints labels through PrintLabel, always passing a quantity of 0.
    ''' </summary>
    Private Sub cmdPrintLabel_Click(sender As Object, e As EventArgs) Handles cmdPrintLabel.Click
        On Error GoTo ErrorHandler
        Dim printqty As Integer = 0

        PrintLabel(printqty)
        Exit Sub
ErrorHandler:
        '//error handler for this event
        ErrorProc("cmdPrintLabel_Click")
        Resume Next

    End Sub

End Class
