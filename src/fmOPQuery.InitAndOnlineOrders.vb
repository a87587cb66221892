' Handles the order-query form's setup and its side operations: voiding an LPAY card payment,
' sending order status to the NIDI token service or to an external order program, and opening log
' files. ShowForm is the entry point. It sets button visibility and enablement from table-service
' mode and the user group, then lets ChkGrpRightCode override those defaults from the code table,
' loads the current checks and shows the form modally. Proc_GoStatus launches the external
' program, polls its output file through CheckGoOrderOUT, and then reads the result code with
' ReadGoOrder_Out.
Imports C1.Win.C1FlexGrid
Imports System.IO

Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Voids one LPAY payment. It takes the first vcardlog PAYMENT row for the given date and check
    ''' whose remark contains LPAY and sends a REFUND for that row's card number and amount. It
    ''' returns True when there is nothing to refund (no matching row, or a zero amount). It returns
    ''' False when the refund call fails or an error is trapped.
    ''' </summary>
    Private Function Void_LinePayment(ByVal psOPDate As String, ByVal psCheckNo As String) As Boolean
        On Error GoTo ErrHand
        Dim lsErrMsg As String, lcTxnAmt As Decimal
        Dim rs As FitsRS, lsSql As String, lsTkFromNo As String
        Dim lrCTK As bmCTK.UDT_CTK, liRno As Integer

        Void_LinePayment = False

        ' Only the first matching row is read, so a check with several LPAY payment rows has only
        ' one of them refunded per call.
        lsSql = "select * from  vcardlog"
        lsSql = lsSql & " where txndate = " & FitsDB.goFC.QuotDate(psOPDate)
        lsSql = lsSql & " and refcheckno = " & bmBase.QuotStr(psCheckNo, False)
        lsSql = lsSql & " and txntype = 'PAYMENT'"
        lsSql = lsSql & " and remark like '%LPAY%'"
        rs = FitsDB.goFC.Execute(lsSql, 0)
        If rs.EOF Then
            Return True
        End If

        lsTkFromNo = rs("CardNo") & ""
        lcTxnAmt = bmBase.ValFS(rs("TxnAmt") & "")
        liRno = CInt(bmBase.ValFS(rs("Rno") & ""))

        ' The start entry is logged only once a row has been found, so an empty lookup leaves no
        ' trace in the log.
        bmBase.WriteLog("Void_LinePayment start.")

        If lcTxnAmt = 0 Then
            lsErrMsg = "LinePay退款金額為零"
            bmBase.WriteLog(lsErrMsg)
            Return True
        End If


        'VOID TOKENPAY
        lrCTK.TKAPID = "LPAY"
        lrCTK.TxnType = "REFUND"
        ' The request text is card number and amount joined by a comma; for example, card T1 with
        ' amount 250 gives "T1,250".
        lrCTK.CTK_Request = lsTkFromNo & "," & lcTxnAmt
        lrCTK.TxnAmt = lcTxnAmt
        lrCTK.TKNo = lsTkFromNo
        lrCTK.CheckNo = psCheckNo
        If Not bmCTK.ProcCTK(lrCTK, False) Then
            lsErrMsg = lrCTK.ErrorMsg
            frmMsg.ShowMsg(lsErrMsg, "", False)
            bmBase.WriteLog(lsErrMsg)
            Exit Function
        End If
        '先display VCardLog
        bmADODB.vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
        bmADODB.vSQL = bmADODB.vSQL & "    TxnAmt, TxnPoint,"
        bmADODB.vSQL = bmADODB.vSQL & "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
        bmADODB.vSQL = bmADODB.vSQL & " From VCardLog "
        bmADODB.vSQL = bmADODB.vSQL & "   Where TxnDate = " & bmBase.QuotDate(gOPDate, "")
        bmADODB.vSQL = bmADODB.vSQL & "   Order By RNo "
        FGLoad(fgVCardLog, bmADODB.vSQL)

        bmBase.WriteLog("Void_LinePayment done.")

        Void_LinePayment = True

ExitHere:
        On Error Resume Next
        Exit Function

        'end of payment void..
ErrHand:
        bmBase.ErrorSave("fmOPQuery_Void_LinePayment", "")
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Reports an order status to the NIDI token service and returns True only when ProcCTK
    ''' succeeds. On failure it shows the service's error message and returns False.
    ''' </summary>
    Private Function Proc_NidiStatus(ByVal psTxnType As String, ByVal psOrderID As String, Optional ByVal psOrderNo As String = "") As Boolean
        On Error GoTo ErrHand
        Dim lrCTK As bmCTK.UDT_CTK, lbRet As Boolean

        lbRet = False
        lrCTK = New bmCTK.UDT_CTK
        lrCTK.TKAPID = "NIDI"

        Select Case psTxnType
            Case "ACCEPTOR"
                ' For ACCEPTOR the token number is "OrderID,OrderNo,POSID", for example
                ' "A1,N5,P01"; every other type sends "OrderID," with a trailing comma and no
                ' order number.
                lrCTK.TKNo = psOrderID & "," & psOrderNo & "," & gPOSID 'OrderID,OrderNo,AcceptorID
            Case Else
                lrCTK.TKNo = psOrderID & ","
        End Select

        lrCTK.TxnType = psTxnType
        ' The timeout value is passed through to ProcCTK as given.
        lrCTK.CALL_TIME_OUT = 30

        If Not bmCTK.ProcCTK(lrCTK, False) Then
            frmMsg.ShowMsg(lrCTK.ErrorMsg, "", False)
            Exit Function
        End If

        lbRet = True

ExitHere:
        On Error Resume Next
        Return lbRet

ErrHand:
        bmBase.ErrorSave("Proc_NidiStatus", "")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs the external order program with "&lt;status&gt; &lt;order no&gt;" as its arguments,
    ''' waits for its reply file, and returns True only when the reply starts with 0000.
    ''' </summary>
    Private Function Proc_GoStatus(ByVal psStatus As String, ByVal psOrderNo As String) As Boolean
        On Error GoTo ErrHand
        Dim liCnt As Integer

        Dim lbRet As Boolean

        Dim lsMsgNo As String, lsProgram As String

        lbRet = False

        lsMsgNo = ""

        ' If the program is not installed, the user sees a message and the function returns False
        ' without touching the output file.
        If Not bmBase.FileExists("C:\GoBK\GoOrder.exe") Then
            bmBase.vMsg = "未安裝GoOrder,無法執行"
            frmMsg.ShowMsg(bmBase.vMsg, "", False)
            Exit Function
        End If
        ' The previous reply file is deleted first so that the polling below cannot pick up an old
        ' answer. If the delete fails, for example because no file exists, the handler records the
        ' error and Resume Next carries on with the launch.
        Kill("C:\GoBK\Out.txt")

        lsProgram = psStatus & " " & psOrderNo
        StartProg("C:\GoBK\GoOrder.exe", lsProgram, 0)

        ' Polls at most 30 times with a 0.2-second pause between checks, so it waits about 6
        ' seconds in all. DoEvents keeps the form responsive while it waits.
        For liCnt = 1 To 30
            If CheckGoOrderOUT() Then
                Exit For
            End If
            bmBase.Pause(0.2)
            bmBase.DoEvents()
        Next

        ' The reply is read even when polling timed out. A missing or empty file then produces the
        ' "no reply" message, and any code other than 0000 produces the host-error message.
        If Not ReadGoOrder_Out(lsMsgNo) Then
            bmBase.vMsg = "未得到主機回覆,請重試"
            frmMsg.ShowMsg(bmBase.vMsg, "", False)
        ElseIf lsMsgNo <> "0000" Then
            'ErrMSG
            bmBase.vMsg = "主機回覆錯誤,請重試或聯絡客服"
            frmMsg.ShowMsg(bmBase.vMsg, "", False)
        Else
            lbRet = True
        End If

ExitHere:
        On Error Resume Next
        Return lbRet

ErrHand:
        bmBase.ErrorSave("fmOPQuery_Proc_GoStatus", "")
        Resume Next
    End Function


    ''' <summary>
    ''' Reads the first non-blank line of the reply file and returns its first four characters
    ''' through psRes. It returns False, with a log entry, when the file is missing or holds no
    ''' data.
    ''' </summary>
    Private Function ReadGoOrder_Out(ByRef psRes As String) As Boolean
        Dim lsOutFile As String, lsLine As String
        Dim rd As StreamReader

        On Error GoTo ErrHand

        ReadGoOrder_Out = False
        lsOutFile = "C:\GoBK\OUT.txt"
        lsLine = ""

        If Not bmBase.FileExists(lsOutFile) Then
            bmBase.vMsg = gPOSID & " : 找不到檔案" & lsOutFile
            bmBase.WriteLog(bmBase.vMsg)
            Exit Function
        End If

        rd = New StreamReader(lsOutFile, System.Text.Encoding.Default)
        While Not rd.EndOfStream
            lsLine = rd.ReadLine()
            If lsLine.Trim <> "" Then Exit While
        End While
        ' Null characters are removed before logging and before the empty test, so a line made
        ' only of nulls counts as no data.
        lsLine = lsLine.Replace(vbNullChar, "")
        bmBase.WriteLog(gPOSID & " Out.txt:" & lsLine)
        If lsLine = "" Then
            bmBase.vMsg = gPOSID & " : 讀不到資料"
            bmBase.WriteLog(bmBase.vMsg)
        Else
            psRes = Mid(lsLine, 1, 4)
            ReadGoOrder_Out = True
        End If

ExitHere:
        On Error Resume Next
        ' Reached only after the reader has been opened. The early exit for a missing file returns
        ' before this point, so it never closes a reader that does not exist.
        rd.Close()
        Exit Function

ErrHand:
        bmBase.ErrorProc("fmOPQuery_ReadGoOrder_Out")
        Resume ExitHere

    End Function

    ''' <summary>
    ''' Returns True once the reply file exists and contains a non-blank line. Proc_GoStatus uses it
    ''' to decide when to stop polling.
    ''' </summary>
    Private Function CheckGoOrderOUT() As Boolean
        Dim lsOutFile As String, lsLine As String
        Dim rd As StreamReader

        On Error GoTo ErrHand

        CheckGoOrderOUT = False
        lsOutFile = "C:\GoBK\OUT.txt"
        lsLine = ""

        If Not bmBase.FileExists(lsOutFile) Then Exit Function

        Dim lsCopy As String
        lsCopy = "C:\GoBK\OUT_2.txt"
        ' The check reads a copy of the reply file, so this polling never holds the reply file
        ' itself open.
        FileCopy(lsOutFile, lsCopy)

        rd = New StreamReader(lsCopy, System.Text.Encoding.Default)
        While Not rd.EndOfStream
            lsLine = rd.ReadLine()
            If lsLine.Trim <> "" Then Exit While
        End While

        ' A missing or all-blank file means the reply is not complete yet, so the function returns
        ' False and polling continues.
        If lsLine = "" Then
            'File 未寫完
        Else
            CheckGoOrderOUT = True
        End If

ExitHere:
        On Error Resume Next
        rd.Close()
        Exit Function


ErrHand:
        bmBase.ErrorSave("fmOPQuery_CheckGoOrderOUT", "")
        Resume ExitHere
    End Function

    ''' <summary>
    ''' Applies per-feature rights from XXCODE rows whose CodeType is the user's group or ALL. A
    ''' Dscp of v or V enables the matching control, x or X disables it, and any other Dscp leaves
    ''' that control unchanged.
    ''' </summary>
    Private Sub ChkGrpRightCode()
        Dim lrs As FitsRS, lbVflag As Boolean
        Dim lsDscp As String, lsCode As String
        On Error GoTo ErrHand
        ' The query sets no row order. When several rows name the same code, whichever is read
        ' last decides that control's state.
        bmADODB.vSQL = "Select * From XXCODE" _
            & " Where CodeType = " & bmBase.QuotStr(bmBase.gGrpID, False) _
            & " Or CodeType = 'ALL' "
        lrs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
        If lrs.EOF Then
            GoTo ExitHere
        End If
        While Not lrs.EOF
            lsCode = lrs("Code") & ""
            lsDscp = lrs("Dscp") & ""
            Select Case lsDscp
                Case "v", "V" : lbVflag = True
                Case "x", "X" : lbVflag = False
                Case Else
                    GoTo ENextRec
            End Select
            Select Case lsCode
                ' Codes are compared with the translated label text from _T, so the Code values
                ' stored in the table must match the translated labels.
                Case bmBase._T("店況", "")
                    Me.tabPage.TabPages(0).Enabled = lbVflag
                Case bmBase._T("收款表", "")
                    Me.cmdPrint.Enabled = lbVflag
                Case bmBase._T("帳單作廢", "")
                    Me.cmdDelete.Enabled = lbVflag
                Case bmBase._T("發票作廢", "")
                    Me.cmdUpdate.Enabled = lbVflag
                Case bmBase._T("設定作廢記號", "")
                    Me.cmdInvDelMark.Enabled = lbVflag
                Case bmBase._T("作廢重開", "")
                    Me.cmdReDoTxn.Enabled = lbVflag
                Case bmBase._T("帳單取消", "")
                    Me.cmdCancelCheck.Enabled = lbVflag
                Case bmBase._T("修改付款方式", "")
                    Me.cmdUpdPayType.Enabled = lbVflag
                Case bmBase._T("補印發票", "")
                    Me.cmdRePrintInv.Enabled = lbVflag
                Case bmBase._T("LinePay退款", "")
                    Me.cmdVoidLinePay.Enabled = lbVflag
            End Select
ENextRec:
            lrs.MoveNext()
        End While
ExitHere:
        On Error Resume Next
        Exit Sub
ErrHand:
        bmBase.ErrorProc("fmOPQuery_ChkGrpRightCode")
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Prepares and shows the form modally. On return it sets psFlag to REDOTXN when the dialog
    ''' ended with that tag, and otherwise leaves the caller's value unchanged.
    ''' </summary>
    Public Sub ShowForm(ByRef psFlag As String)
        On Error GoTo ErrHand

        Me.WindowState = FormWindowState.Maximized

        ' With table service on, the cancel-check button replaces the redo button; without it, the
        ' reverse. Only the visible one matters for the enablement set below.
        If gsTableService = "Y" Then
            cmdCancelCheck.Visible = True
            cmdReDoTxn.Visible = False
        Else
            cmdCancelCheck.Visible = False
            cmdReDoTxn.Visible = True
        End If

        Select Case gGrpID
            Case "ADMIN"
                tabPage.TabPages(0).Enabled = True
                cmdDelete.Enabled = True
                cmdReDoTxn.Enabled = True
                cmdCancelCheck.Enabled = True
            Case "CASHER", "POS"
                cmdDelete.Enabled = True
                cmdReDoTxn.Enabled = True
                cmdCancelCheck.Enabled = True

                ' Within the CASHER and POS groups, the user ID CASHERLT also loses the first tab
                ' and printing.
                If gUserID = "CASHERLT" Then
                    tabPage.TabPages(0).Enabled = False
                    cmdPrint.Enabled = False
                Else
                    tabPage.TabPages(0).Enabled = True
                    cmdPrint.Enabled = True
                End If

            Case "FMGR", "CASHERLT", "SERVICE"
                tabPage.TabPages(0).Enabled = False
                cmdDelete.Enabled = False
                cmdReDoTxn.Enabled = False
                cmdCancelCheck.Enabled = False

            Case Else
                tabPage.TabPages(0).Enabled = False
                cmdDelete.Enabled = False
                cmdReDoTxn.Enabled = False
                cmdCancelCheck.Enabled = False
        End Select
        ' This runs after the group defaults so the code table overrides them. The DRADAVEX rule
        ' below runs last so no code row can re-enable cancel check.
        ChkGrpRightCode()

        Select Case gvCustApp
            Case "DRADAVEX"
                cmdCancelCheck.Enabled = False
        End Select

        ' Tab 1 is selected before DispOCheck loads the checks, so the form opens on that page.
        tabPage.SelectedIndex = 1
        DispOCheck()

        ' Tag is cleared before showing the form, so only a value set during this showing can
        ' change psFlag.
        Me.Tag = ""
        Me.ShowDialog()
        If Me.Tag = "REDOTXN" Then
            psFlag = "REDOTXN"
        End If
ExitHere:
        On Error Resume Next
        Exit Sub
ErrHand:
        bmBase.ErrorProc("ShowForm")
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds the grid layouts and sets feature buttons from parameters, code tables and registry
    ''' settings. lsCode records the current stage, so an error is logged as "initForm:" plus that
    ''' stage. Because of Resume Next, setup goes on past a failing step.
    ''' </summary>
    Private Sub initForm()
        Dim lrs As FitsRS
        Dim lsCode As String, lsHdr As String

        On Error GoTo ErrHand
        ' Layout resizing is switched off and the wait cursor is shown until ExitHere restores
        ' both, which it reaches after an error as well.
        C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        DoEvents()

        Me.Text = ""
        bmBase.initCaption(Me, False)

        lsCode = "01"
        lblDate.Text = Format(Now, gCalendar)
        lblMode.Text = gUserID

        Me.Timer1.Interval = 1000
        Me.Timer1.Enabled = False

        ' StoreViewRate is kept only when it lies between 1 and 99. For example, 25 stays 25,
        ' while 150, 0 or a missing parameter all become 0.
        If Not FitsDB.goFC.GetParamValue("StoreViewRate", mvStoreViewRate) Then
            mvStoreViewRate = 0
        Else
            mvStoreViewRate = Val(mvStoreViewRate)
            If mvStoreViewRate > 99 Or mvStoreViewRate < 1 Then
                mvStoreViewRate = 0
            End If
        End If

        mvPrintOrderByArea = GetSetting("AP7", "KP", "PrintOrderByArea", "")

        ' InvVoidLinePay is stored in upper case, so its stored value is upper case whatever case
        ' the parameter was entered in.
        If Not FitsDB.goFC.GetParamValue("InvVoidLinePay", mvInvVoidLinePay) Then
            mvInvVoidLinePay = ""
        Else
            mvInvVoidLinePay = UCase(mvInvVoidLinePay)
        End If

        If GetSetting("AP7", "OPQuery", "chkPOSview", "") = "Y" Then
            chkPOSview.Checked = True
        Else
            chkPOSview.Checked = False
        End If

        '==== FG1
        lsCode = "02"
        Dim lsVoidPayAmt1 As String, lsVoidPayType1 As String
        Dim lsVoidPayAmt2 As String, lsVoidPayType2 As String

        ' getMainPayType supplies the captions for the four optional payment columns. An empty
        ' caption hides its column below, so sites without those pay types see no blank columns.
        getMainPayType(lsVoidPayAmt1, lsVoidPayType1, lsVoidPayAmt2, lsVoidPayType2)

        ' The header is built as a single row with | turned into tabs and added as row 0, which
        ' FixedRows then turns into the fixed header.
        With fg1
            .Cols = 26
            .Rows = 0
            .ExtendLastCol = True

            lsHdr = _T("營業日期|帳單日期|班別|帳單號碼|結帳時間|", "")
            lsHdr = lsHdr & _T("客數|消費額|服務費|加計|折扣額|作廢", "")
            lsHdr = lsHdr & _T("|結帳金額|現收金額|付款別|會員編號|", "")

            lsHdr = lsHdr & lsVoidPayAmt1 & "|" & lsVoidPayType1 & "|" & lsVoidPayAmt2 & "|" & lsVoidPayType2
            lsHdr = lsHdr & _T("|POSID|備註說明|客戶編號|作業人員|建檔時間|更修時間", "")
            lsHdr = lsHdr & "|" & _T("桌別", "") & ";"

            lsHdr = Replace(lsHdr, "|", vbTab)
            .AddItem(lsHdr)

            .FixedRows = 1
            .ColHidden(0) = True
            .ColHidden(FG1_TblName) = True

            If lsVoidPayAmt1 = "" Then .ColHidden(15) = True
            If lsVoidPayType1 = "" Then .ColHidden(16) = True
            If lsVoidPayAmt2 = "" Then .ColHidden(FG1_PayAmt3) = True
            If lsVoidPayType2 = "" Then .ColHidden(FG1_PayAmt4) = True
            .ColHidden(10) = True

        End With
        '== Format Grid
        lsCode = "11"
        fg1.ColDataType(12) = GetType(Decimal)
        fg1.ColDataType(11) = GetType(Decimal)
        fg1.ColDataType(5) = GetType(Decimal)
        fg1.ColDataType(9) = GetType(Decimal)
        fg1.ColDataType(6) = GetType(Decimal)

        fg1.ColDataType(15) = GetType(Decimal)
        fg1.ColDataType(16) = GetType(Decimal)
        fg1.ColDataType(FG1_PayAmt3) = GetType(Decimal)
        fg1.ColDataType(FG1_PayAmt4) = GetType(Decimal)

        fg1.ColDataType(7) = GetType(Decimal)
        fg1.ColDataType(8) = GetType(Decimal)

        '===== FG2
        lsCode = "12"
        With Me.fg2
            .Cols = 13
            lsHdr = "^序號|區|桌號|桌名|桌次代號|^客數|>消費額|帳單號碼|結帳時間|服務人員|備註|入座點單|最近點單時間"
            FGSetHeader(fg2, _T(lsHdr, ""))
            .ColHidden(0) = True   'SeqNo
            .ColWidth(1) = 40   '區名稱
            .ColWidth(2) = 60   '桌號
        End With
        '== Format Grid
        fg2.ColDataType(6) = GetType(Decimal)
        fg2.ColDataType(0) = GetType(Decimal)
        fg2.ColDataType(5) = GetType(Decimal)

        lsCode = "13"
        '== FG3
        With fgItemSum
            .Cols = 5
            .Rows = 0
            .ExtendLastCol = True
            lsHdr = _T("類別|名稱|品項|數量|當日小計", "")
            lsHdr = Replace(lsHdr, "|", vbTab)
            .AddItem(lsHdr)
            .FixedRows = 1
        End With
        fgItemSum.ColDataType(0) = GetType(Decimal)
        fgItemSum.ColDataType(3) = GetType(Decimal)       'Tot Qty
        fgItemSum.ColDataType(4) = GetType(Decimal)

        lsCode = "14"
        ' The invoice select has no WHERE clause at this point. It is kept in mvSQLINV, and
        ' nothing else uses it in this routine.
        bmADODB.vSQL = " SELECT RNo, DelMark, InvNo, BNo , CheckNo, "
        bmADODB.vSQL = bmADODB.vSQL & " InvMonth, InvDate, InvType,"
        bmADODB.vSQL = bmADODB.vSQL & " OPDate, SCharge, InvAmt," _
            & "  UserID,"
        bmADODB.vSQL = bmADODB.vSQL & " Remark , CardType, POSID, FileDate, UpdDate"
        bmADODB.vSQL = bmADODB.vSQL & " FROM INVOICE"
        mvSQLINV = bmADODB.vSQL
        ' The invoice grid and the e-invoice registry flag are set up only when LLID is empty;
        ' otherwise the invoice tab is hidden.
        If LLID = "" Then
            With fgInv
                lsHdr = _T("序號|作廢|發票號碼|客戶統編|帳單號|發票月份|>發票日期|類別|>營業日期|服務費|發票金額|作業人員|備註說明|卡別|POSID|建檔時間|更修時間", "")
                .ExtendLastCol = True
                FGSetHeader(fgInv, lsHdr)
                .ColHidden(8) = True
                .ColHidden(9) = True
                .ColHidden(5) = True
            End With
            Dim lsInvE_AP7 As String
            lsInvE_AP7 = GetSetting("AP7", "IP", "InvE_AP7", "")
            ' mbInvE_AP7 is True only when the registry value is exactly Y.
            mbInvE_AP7 = (lsInvE_AP7 = "Y")

            lsCode = "21"
            fgInv.ColDataType(10) = GetType(Decimal)
            fgInv.ColDataType(0) = GetType(Decimal)
        Else
            tabPage.TabPages(4).TabVisible = False
        End If
        '== Format Grid
        lsCode = "22"
        lsHdr = _T("記錄號|參考單號|交易別|卡號|交易金額|點數|POSID|作業人員|備註|建檔日期|TxnDept|Ext02", "")
        FGSetHeader(fgVCardLog, lsHdr)
        fgVCardLog.ColHidden(11) = True
        fgVCardLog.ColDataType(0) = GetType(Decimal)
        fgVCardLog.ColDataType(4) = GetType(Decimal)
        fgVCardLog.ColDataType(5) = GetType(Decimal)

        lsCode = "23"
        tabPage.TabPages(5).TabVisible = True
        '==查詢是否訂Line pay付款方式
        Dim LineType As String
        LineType = ""
        ' The refund button appears when any PayType row has one of the four listed descriptions.
        ' The Code read from the row is used only to test that one exists.
        bmADODB.vSQL = "SELECT Code, Dscp FROM xxCODE"
        bmADODB.vSQL = bmADODB.vSQL & " WHERE CodeType = 'PayType'"
        bmADODB.vSQL = bmADODB.vSQL & "   And (Dscp = 'LINEPAY' or Dscp = 'LINE Pay' or Dscp = 'LINECK' or Dscp = '創科支付')"
        lrs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
        If Not lrs.EOF Then
            LineType = lrs("Code") & ""
        End If

        If LineType <> "" Then
            cmdVoidLinePay.Visible = True
        Else
            cmdVoidLinePay.Visible = False
        End If

        bmADODB.vSQL = "SELECT Code, Dscp FROM xxCODE"
        bmADODB.vSQL = bmADODB.vSQL & " WHERE CodeType = 'PayType'"
        bmADODB.vSQL = bmADODB.vSQL & "   And Dscp = 'IPASSMONEY' "
        lrs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
        ' The IPASS, TAOD and 12CM void buttons are only ever shown here, never hidden, so
        ' otherwise they keep whatever visibility they already have.
        If Not lrs.EOF Then
            cmdVoidIPASS.Visible = True
        End If
        '==enable uPay
        Dim lsVoidUPay As String
        ' The uPay void button is shown only when the UPayType parameter exists and is exactly Y;
        ' lower-case y hides it.
        If Not FitsDB.goFC.GetParamValue("UPayType", lsVoidUPay) Then
            cmdVoidUPay.Visible = False
        Else
            If lsVoidUPay = "Y" Then
                cmdVoidUPay.Visible = True
            Else
                cmdVoidUPay.Visible = False
            End If
        End If

        If Not FitsDB.goFC.GetParamValue("TKAPID", mvTKAPID) Then
            mvTKAPID = ""
        Else
            ' TKAPID is upper-cased before matching, so taod or 12cm also show their void buttons.
            mvTKAPID = UCase(mvTKAPID)
        End If

        Select Case mvTKAPID
            Case "TAOD" : cmdVoidTAOD.Visible = True
            Case "12CM" : cmdVoid12CM.Visible = True
        End Select

        ' mvVoidTK is read with an empty default and is not used anywhere else in this routine.
        mvVoidTK = FitsDB.goFC.Param("VoidTK", "")

        '==CD Pay
        lsCode = "24"
        ' The first PayType whose description starts with the given prefix gives its Code to
        ' cmdCDPay.Tag. With no such row, the button is hidden.
        bmADODB.vSQL = "Select * From xxCode" _
            & " Where CodeType = 'PayType'" _
            & " and Dscp like " & bmBase.QuotStr("外送%", False)
        lrs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
        If Not lrs.EOF Then
            cmdCDPay.Tag = lrs("Code") & ""
            cmdCDPay.Visible = True
        Else
            cmdCDPay.Visible = False
        End If
        Console.WriteLine("InitForm rows:" & fg1.Rows)

        '== 補印發票
        lsCode = "25"
        cmdRePrintInv.Visible = False
        cmdPrintInvEList.Visible = False
        ' Both invoice reprint buttons are shown only when gvInvE is non-empty.
        If gvInvE <> "" Then
            cmdRePrintInv.Visible = True
            cmdPrintInvEList.Visible = True
        End If

ExitHere:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        DoEvents()

        C1SizerLight1.Enabled = True
        Exit Sub

ErrHand:
        bmBase.ErrorProc("initForm:" & lsCode)
        Resume Next
    End Sub


    ''' <summary>
    ''' Double-clicking the date label opens the application log file, or shows the missing file's
    ''' name in lblMsg.
    ''' </summary>
    Private Sub lblDate_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDate.DoubleClick
        Dim lsMsg As String, lsPgm As String
        On Error GoTo ErrHand

        lsMsg = ""
        lsPgm = ""

        If FileExists(gLOGFile) Then
            OpenTxtFile(gLOGFile)
        Else
            lsMsg = _T("沒找到檔案:", "") & gLOGFile
            DisplblMsg(lblMsg, lsMsg, 0)
        End If
ExitHere:
        On Error Resume Next
        Exit Sub
ErrHand:
        bmBase.ErrorProc("lblDate_DoubleClick")
        Resume ExitHere
    End Sub

    ''' <summary>
    ''' Double-clicking the user label does the same for the error file named by gERRFile.
    ''' </summary>
    Private Sub lblMode_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMode.DoubleClick
        Dim lsMsg As String, lsPgm As String
        On Error GoTo ErrHand

        lsMsg = ""
        lsPgm = ""

        If FileExists(gERRFile) Then
            OpenTxtFile(gERRFile)
        Else
            lsMsg = _T("沒找到檔案:", "") & gERRFile
            DisplblMsg(lblMsg, lsMsg, 0)
        End If
ExitHere:
        On Error Resume Next
        Exit Sub
ErrHand:
        bmBase.ErrorProc("lblMode_DoubleClick")
        Resume ExitHere
    End Sub


End Class
