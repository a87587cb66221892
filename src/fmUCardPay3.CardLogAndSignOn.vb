' Drives an external card API through file exchange. Each operation fills a udt_UCard_InData
' request, writes it with WriteXMLFile, and starts the API executable unless it is already
' running. It then polls for the response-check file and reads the reply into udt_UCard_OutData
' with ReadXMLFile. The card query and the log read run with C:\BKClient as the current directory
' and also insert rows into UCardLog2 through goFC. The refund wrapper and sign-on return success
' flags; sign-on also records its date in user settings and sets mbConnectOK.
Option Explicit On

Partial Public Class fmUCardPay3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Request record written by WriteXMLFile. Each caller sets only the fields its operation
    ''' needs, and the others stay Nothing.
    ''' </summary>
    Public Structure udt_UCard_InData
        Public MessageType As String
        Public ProcessID As String
        Public TxnAmt As String
        Public TxnSeq As String
        Public TxnTime As String
        Public TxnDate As String
        Public LCDControlFlag As String 'B1 OK B2 Fail B3 :Capapcity B4 :Over 定長30
        Public PurseFlag As String 'PurseFlag = 1 B区首儲(首次圈存) 'PurseFlag = 2 B区转账(再次圈存)
        Public QueryNo As String
        Public BatchNO As String
        Public HostSerialNo As String
        Public TotalAmt As String
        Public TotalTxn As String
    End Structure

    ''' <summary>
    ''' Response record filled by ReadXMLFile. Callers treat any ErrCode other than "0" as failure
    ''' and show ErrMsg.
    ''' </summary>
    Public Structure udt_UCard_OutData
        Public DeviceID As String
        Public CardNo As String
        Public BeforeAmt As String
        Public TxnAmt As String
        Public Balance As String
        Public TxnSeq As String
        Public TxnOK As String 'True or False
        Public ErrMsg As String '錯誤訊息
        Public ErrCode As String '0 成功
        Public AuotAddAmt As String
        Public AddAmt As String
        Public CardLog As String
        Public CArdLog2 As String
        Public AddAmtLog As String
        Public LockLog As String
        Public QueryData As String
        Public UCardData As String
        Public ValidDate As String 'YYYYMMDDHHMMSS 空白代表永久啟用
        Public BatchNO As String
        Public HostSerialNo As String

        ''' <summary>
        ''' The LastDeduct_* values fill the "_D" text boxes of the query screen, and the
        ''' LastAddAmt_* values fill the "_A" boxes.
        ''' </summary>
        Public LastDeduct_Time As String 'YYYYMMDDHHMMSS
        Public LastDeduct_TxnAmt As String
        Public LastDeduct_Balance As String
        Public LastDeduct_BalanceB As String '消費前的餘額
        Public LastAddAmt_Time As String 'YYYYMMDDHHMMSS
        Public LastAddAmt_TxnAmt As String
        Public LastAddAmt_Balance As String
        Public LastAddAmt_BalanceB As String '加值前的餘額
        Public LockCardLog As String
        Public RetryFlag As Boolean
        Public RetryFlag2 As Boolean

        Public PrintCardNo As String
        Public PrintCardNo2 As String
        Public CarrierID As String
        Public RPN As String
        Public SettlementCode As String
        Public SettlementStatus As String

    End Structure

    ''' <summary>
    ''' Queries the inserted card and shows its number, balance, auto-top-up setting, expiry, and
    ''' last deduction and top-up. A locked card is logged to UCardLog2 instead.
    ''' </summary>
    Private Sub cmdQueryCard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdQueryCard.Click
        Dim vParam As udt_UCard_InData
        Dim vUCardOneData As udt_UCard_OutData
        Dim vResult As String
        Dim vCardNo2 As String
        Dim vLastDeduct_Time As Object
        Dim vLastAddAmt_Time As Object
        Dim vExpiryDate As Object
        Dim i As Integer
        On Error GoTo PROC_ERROR

        ' Disabling the form blocks re-entry while DoEvents pumps messages during the polling
        ' below. PROC_EXIT re-enables it on every path.
        Me.Enabled = False
        chkAutoAmt.Checked = False
        chkLocked.Checked = False
        lblMsg.Text = ""

        vMsg = "開始卡片查詢"
        WriteLog(gPOSID & ": " & vMsg)

        ChDir("C:\BKClient")
        DoEvents()

        ' The query sends a zero amount and a zero sequence, with the current local time and date.
        vParam.MessageType = "0200"
        vParam.ProcessID = "296000"
        vParam.TxnSeq = "000000"
        vParam.TxnTime = Format(Now(), "HHmmss")
        vParam.TxnDate = Format(Now(), "yyyyMMdd")
        vParam.HostSerialNo = mvHostSerialNo
        vParam.TxnAmt = "0000"

        ' If the request file cannot be written, nothing is sent and the form only resets.
        If WriteXMLFile(vParam) = False Then GoTo PROC_EXIT

        ' When the API process is already running, no second instance is started. The code only
        ' waits one second and logs it.
        If IsProcessRunning(mvAPI_ExecFileName) Then
            Pause(1.0) : DoEvents()
            vMsg = "API is running."
            WriteLog(gPOSID & " " & vMsg)
        Else
            StartDoc(mvAPI_ExecFile, 0)
        End If

        ' Polls at most 60 times at 0.5 s each, so it waits about 30 seconds for the
        ' response-check file.
        For i = 1 To 60
            If FileExists(mvFileName_RESCHK) = True Then Exit For
            Pause(0.5) : DoEvents()
        Next

        ' On timeout the handler exits without a message to the user.
        If FileExists(mvFileName_RESCHK) = False Then GoTo PROC_EXIT

        ReadXMLFile(vUCardOneData)
        ' A non-empty LockCardLog takes precedence over ErrCode. A '鎖卡' row is written with zero
        ' sequence, amount and balance, LockCardLog as LogData and ErrCode in the AddAmtLog
        ' column, and then ErrMsg is shown.
        If vUCardOneData.LockCardLog <> "" Then
            'LockCardLog OK
            vSQL = "INSERT INTO UCardLog2 ( "
            vSQL = vSQL & " StoreID, "
            vSQL = vSQL & " OPDate, "
            vSQL = vSQL & " TxnType, "
            vSQL = vSQL & " CardID, "
            vSQL = vSQL & " DeviceID, "
            vSQL = vSQL & " TxnSeq, "
            vSQL = vSQL & " TxnAmt, "
            vSQL = vSQL & " BalanceAmt, "
            vSQL = vSQL & " TxnDateTime, "
            vSQL = vSQL & " RefNo, "
            vSQL = vSQL & " LogData, "
            vSQL = vSQL & " AddAmtLog, "
            vSQL = vSQL & " POSID, "
            vSQL = vSQL & " UserID, "
            vSQL = vSQL & " Remark, "
            vSQL = vSQL & " FileDate "
            vSQL = vSQL & " ) VALUES ( "
            vSQL = vSQL & QuotStr(gStoreID, False) & ", "
            vSQL = vSQL & QuotDate(gOPDate, "") & ", "
            vSQL = vSQL & "  '鎖卡' , "
            vSQL = vSQL & QuotStr(vUCardOneData.CardNo, False) & ", "
            vSQL = vSQL & QuotStr(vUCardOneData.DeviceID, False) & ", "
            vSQL = vSQL & " 0 , "
            vSQL = vSQL & " 0 , "
            vSQL = vSQL & " 0 , "
            vSQL = vSQL & QuotStr(Format(Now(), "yyyy/MM/dd HH:mm:ss"), False) & ", "
            vSQL = vSQL & "  '' , "
            vSQL = vSQL & QuotStr(vUCardOneData.LockCardLog, False) & ", "
            vSQL = vSQL & QuotStr(vUCardOneData.ErrCode, False) & " , "
            vSQL = vSQL & QuotStr(gPOSID, False) & ", "
            vSQL = vSQL & QuotStr(gUserID, False) & ", "
            vSQL = vSQL & "  '' , "
            ' gGetDate is appended unquoted, so its text goes into the statement as a raw SQL
            ' value.
            vSQL = vSQL & gGetDate & ") "
            goFC.Execute(vSQL, 0)
            frmMsg.ShowMsg(vUCardOneData.ErrMsg, "", False)
        ElseIf vUCardOneData.ErrCode <> "0" Then
            frmMsg.ShowMsg(vUCardOneData.ErrMsg, "", False)
        Else
            vLastDeduct_Time = vUCardOneData.LastDeduct_Time
            txtCardNo.Text = vUCardOneData.CardNo

            ' The AuotAddAmt string is converted to Boolean. "True" or "False" work; other text
            ' raises an error that ends in PROC_ERROR.
            If vUCardOneData.AuotAddAmt Then
                chkAutoAmt.Checked = True
                vMsg = "自動加值金額:" & vUCardOneData.AddAmt
                DisplblMsg(lblMsg, vMsg, 0)
            Else
                chkAutoAmt.Checked = False
            End If
            ' Val reads the leading number, so "1234" shows as "1,234" and non-numeric text shows
            ' as 0.
            txtBalance.Text = Format(Val(vUCardOneData.Balance), "#,##0")

            vCardNo2 = ""
            ' A 14-character YYYYMMDDHHMMSS value is sliced at positions 1, 5, 7, 9, 11 and 13
            ' into "YYYY/MM/DD HH:MM:SS". A shorter value gives empty pieces for the missing
            ' positions.
            vCardNo2 = vUCardOneData.ValidDate
            If vCardNo2 <> "" Then
                vExpiryDate = Mid(vCardNo2, 1, 4)
                vExpiryDate = vExpiryDate & "/" & Mid(vCardNo2, 5, 2)
                vExpiryDate = vExpiryDate & "/" & Mid(vCardNo2, 7, 2)
                vExpiryDate = vExpiryDate & " " & Mid(vCardNo2, 9, 2)
                vExpiryDate = vExpiryDate & ":" & Mid(vCardNo2, 11, 2)
                vExpiryDate = vExpiryDate & ":" & Mid(vCardNo2, 13, 2)
            Else
                vExpiryDate = ""
            End If
            txtExpiryDate.Text = vExpiryDate

            vResult = ""
            ' The last-deduction and last-top-up times use the same slicing as the expiry date.
            If vLastDeduct_Time <> "" Then
                vResult = Mid(vLastDeduct_Time, 1, 4)
                vResult = vResult & "/" & Mid(vLastDeduct_Time, 5, 2)
                vResult = vResult & "/" & Mid(vLastDeduct_Time, 7, 2)
                vResult = vResult & " " & Mid(vLastDeduct_Time, 9, 2)
                vResult = vResult & ":" & Mid(vLastDeduct_Time, 11, 2)
                vResult = vResult & ":" & Mid(vLastDeduct_Time, 13, 2)
            Else
                vResult = ""
            End If
            txtTxnTime_D.Text = vResult
            txtBalance_EV_D.Text = FormatFS(vUCardOneData.LastDeduct_BalanceB, "#,##0")
            txtTxnAmt_D.Text = FormatFS(vUCardOneData.LastDeduct_TxnAmt, "#,##0")
            txtBalance_D.Text = FormatFS(vUCardOneData.LastDeduct_Balance, "#,##0")

            vLastAddAmt_Time = vUCardOneData.LastAddAmt_Time
            If vLastAddAmt_Time <> "" Then
                vResult = Mid(vLastAddAmt_Time, 1, 4)
                vResult = vResult & "/" & Mid(vLastAddAmt_Time, 5, 2)
                vResult = vResult & "/" & Mid(vLastAddAmt_Time, 7, 2)
                vResult = vResult & " " & Mid(vLastAddAmt_Time, 9, 2)
                vResult = vResult & ":" & Mid(vLastAddAmt_Time, 11, 2)
                vResult = vResult & ":" & Mid(vLastAddAmt_Time, 13, 2)
            Else
                vResult = ""
            End If
            txtTxnTime_A.Text = vResult
            txtBalance_EV_A.Text = FormatFS(vUCardOneData.LastAddAmt_BalanceB, "#,##0")
            txtTxnAmt_A.Text = FormatFS(vUCardOneData.LastAddAmt_TxnAmt, "#,##0")
            txtBalance_A.Text = FormatFS(vUCardOneData.LastAddAmt_Balance, "#,##0")

        End If

' Reached on success, failure and error alike. It restores the form, the working directory and
' selects tab index 2.
PROC_EXIT:
        On Error Resume Next
        Me.Enabled = True
        ChDir(App.Path)
        TabPage.SelectedIndex = 2
        Exit Sub

' ErrorProc reports the error, then control jumps to PROC_EXIT for cleanup.
PROC_ERROR:
        ErrorProc("fmUCardPay2_cmdQueryCard_Click")
        GoTo PROC_EXIT
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads the first log sequence number for cmdReadCardLog from the numeric keypad. It only
    ''' updates txtStartLog.
    ''' </summary>
    Private Sub cmdStartLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStartLog.Click
        Dim vStartLog As Object
        Dim vResult As Boolean
        On Error GoTo PROC_ERROR

        vResult = frmNumKey.ShowInput(vStartLog, "請輸入1-1000之間的整數", "")
        ' Cancelling the keypad leaves txtStartLog unchanged.
        If vResult = False Then GoTo PROC_EXIT

        vStartLog = Val(vStartLog)
        ' The bounds are inclusive: 1 and 1000 are accepted, while 0 and 1001 show the prompt
        ' again as an error.
        If vStartLog < 1 Or vStartLog > 1000 Then
            frmMsg.ShowMsg("請輸入1-1000之間的整數", "", False)
            GoTo PROC_EXIT
        End If

        txtStartLog.Text = vStartLog

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERROR:
        ErrorProc("fmUCardPay2_cmdStartLog_Click")
        GoTo PROC_EXIT
        Resume Next
    End Sub

    ''' <summary>
    ''' Same as cmdStartLog_Click but sets the last sequence number in txtEndLog.
    ''' </summary>
    Private Sub cmdEndLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEndLog.Click
        Dim vEndLog As Object
        Dim vResult As Boolean
        On Error GoTo PROC_ERROR

        vResult = frmNumKey.ShowInput(vEndLog, "請輸入1-1000之間的整數", "")
        If vResult = False Then GoTo PROC_EXIT

        vEndLog = Val(vEndLog)
        If vEndLog < 1 Or vEndLog > 1000 Then
            frmMsg.ShowMsg("請輸入1-1000之間的整數", "", False)
            GoTo PROC_EXIT
        End If

        txtEndLog.Text = vEndLog

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERROR:
        ErrorProc("fmUCardPay2_cmdEndLog_Click")
        GoTo PROC_EXIT
        Resume Next
    End Sub

    ''' <summary>
    ''' Reads card-machine log entries one by one, from txtStartLog to txtEndLog. Each entry is
    ''' inserted into UCardLog2 and added to the fgDongle_Log grid.
    ''' </summary>
    Private Sub cmdReadCardLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReadCardLog.Click
        Dim vStartLog As Object
        Dim vEndLog As Object
        Dim vParam As udt_UCard_InData
        Dim vUCardOneData As udt_UCard_OutData
        Dim vCardLog As Object
        Dim vRefNo As String
        Dim vResult As Object
        Dim i As Integer
        On Error GoTo PROC_ERROR

        ChDir("C:\BKClient")
        DoEvents()

        ' Val turns blank boxes into 0, so an untouched range is 0 to 0.
        vStartLog = Val(txtStartLog.Text)
        vEndLog = Val(txtEndLog.Text)

        ' Equal bounds are allowed and read exactly one entry.
        If vStartLog > vEndLog Then
            vMsg = "交易起始序號大於結束序號"
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo PROC_EXIT
        End If

        ' The button stays disabled while the loop runs, and the grid is cut back to its header
        ' row.
        cmdReadCardLog.Enabled = False
        fgDongle_Log.Rows = 1

        ' Each iteration is a full request, launch, poll and read round trip for one QueryNo.
        For vResult = vStartLog To vEndLog
            vParam.MessageType = "0200"
            vParam.ProcessID = "214100"
            vParam.TxnSeq = "000000"
            vParam.TxnTime = Format(Now(), "HHmmss")
            vParam.TxnDate = Format(Now(), "yyyyMMdd")
            vParam.QueryNo = vResult

            ' Any failure (write, timeout or nonzero ErrCode) stops the loop. Rows already
            ' inserted and listed stay.
            If WriteXMLFile(vParam) = False Then Exit For

            If IsProcessRunning(mvAPI_ExecFileName) Then
                Pause(1.0) : DoEvents()
                vMsg = "API is running."
                WriteLog(gPOSID & " " & vMsg)
            Else
                StartDoc(mvAPI_ExecFile, 0)
            End If

            For i = 1 To 60
                If FileExists(mvFileName_RESCHK) = True Then Exit For
                Pause(0.5) : DoEvents()
            Next
            If FileExists(mvFileName_RESCHK) = False Then Exit For

            ReadXMLFile(vUCardOneData)
            If vUCardOneData.ErrCode <> "0" Then Exit For

            ' RefNo is the query number minus one, padded to five digits. For example, entry 7
            ' gives "00006".
            vRefNo = Format(vResult - 1, "00000")
            vCardLog = vResult
            vCardLog = vCardLog & vbTab & vUCardOneData.CardNo
            ' Grid columns are tab-separated: query number, card number, 14 trimmed characters
            ' from position 375 of CardLog, 8 characters from position 59, then QueryData.
            vCardLog = vCardLog & vbTab & Trim(Mid(vUCardOneData.CardLog, 375, 14))
            vCardLog = vCardLog & vbTab & Mid(vUCardOneData.CardLog, 59, 8)
            vCardLog = vCardLog & vbTab & vUCardOneData.QueryData

            vSQL = "INSERT INTO UCardLog2 ( "
            vSQL = vSQL & " StoreID, "
            vSQL = vSQL & " OPDate, "
            vSQL = vSQL & " TxnType, "
            vSQL = vSQL & " CardID, "
            vSQL = vSQL & " DeviceID, "
            vSQL = vSQL & " TxnSeq, "
            vSQL = vSQL & " TxnAmt, "
            vSQL = vSQL & " BalanceAmt, "
            vSQL = vSQL & " TxnDateTime, "
            vSQL = vSQL & " RefNo, "
            vSQL = vSQL & " LogData, "
            vSQL = vSQL & " AddAmtLog, "
            vSQL = vSQL & " POSID, "
            vSQL = vSQL & " UserID, "
            vSQL = vSQL & " Remark, "
            vSQL = vSQL & " FileDate "
            vSQL = vSQL & " ) VALUES ( "
            vSQL = vSQL & QuotStr(gStoreID, False) & ", "
            vSQL = vSQL & QuotDate(gOPDate, "") & ", "
            vSQL = vSQL & "  '卡機' , "
            vSQL = vSQL & QuotStr(vUCardOneData.CardNo, False) & ", "
            vSQL = vSQL & QuotStr(vUCardOneData.DeviceID, False) & ", "
            ' Val puts plain numbers into the numeric columns, with non-numeric text becoming 0.
            vSQL = vSQL & Val(vUCardOneData.TxnSeq) & ", "
            vSQL = vSQL & Val(vUCardOneData.TxnAmt) & ", "
            vSQL = vSQL & Val(vUCardOneData.Balance) & ", "
            vSQL = vSQL & QuotStr(Format(Now(), "yyyy/MM/dd HH:mm:ss"), False) & ", "
            vSQL = vSQL & QuotStr(vRefNo, False) & ", "
            ' CardLog goes into LogData and CArdLog2 into AddAmtLog.
            vSQL = vSQL & QuotStr(vUCardOneData.CardLog, False) & ", "
            vSQL = vSQL & QuotStr(vUCardOneData.CArdLog2, False) & ", "
            vSQL = vSQL & QuotStr(gPOSID, False) & ", "
            vSQL = vSQL & QuotStr(gUserID, False) & ", "
            vSQL = vSQL & "  '' , "
            vSQL = vSQL & gGetDate & ") "
            goFC.Execute(vSQL, 0)

            ' A grid row is added only after its insert ran.
            fgDongle_Log.AddItem(vCardLog)
        Next

PROC_EXIT:
        On Error Resume Next
        ' Columns are resized even when the loop stopped early, so partial results stay readable.
        fgDongle_Log.AutoSize(0, fgDongle_Log.Cols - 1)
        cmdReadCardLog.Enabled = True
        ChDir(App.Path)
        Exit Sub

PROC_ERROR:
        ErrorProc("fmUCardPay2_cmdReadCardLog_Click")
        GoTo PROC_EXIT
        Resume Next
    End Sub

    ''' <summary>
    ''' Refund entry point for callers outside the form. It wraps UCard_ReturnTxn and returns True
    ''' only when that call succeeds. pbLocked is passed through ByRef, so the caller sees the lock
    ''' state set by UCard_ReturnTxn.
    ''' </summary>
    Public Function ShowTxnReturn(ByVal pvTxnAmt As Integer, ByRef pbLocked As Boolean) As Object
        On Error GoTo PROC_ERROR

        ShowTxnReturn = False

        ' NewRNo is reset before every refund attempt, whatever the outcome.
        NewRNo = 0

        ChDir("C:\BKClient")
        DoEvents()

        If UCard_ReturnTxn(pvTxnAmt, pbLocked) = False Then
            ' On failure the message depends on pbLocked: the card-locked text when it is set,
            ' otherwise the generic refund failure.
            If pbLocked Then
                vMsg = "此卡列入禁用名單，已鎖卡"
                frmMsg.ShowMsg(vMsg, "", False)
            Else
                vMsg = "退款失敗"
                frmMsg.ShowMsg(vMsg, "", False)
            End If
        Else
            WriteLog("ECK_" & gPOSID & ": 退款UCard_ReturnTxn OK")
            ShowTxnReturn = True
        End If

PROC_EXIT:
        On Error Resume Next
        ChDir(App.Path)
        Exit Function

PROC_ERROR:
        Call ErrorProc("fmUCardPay2_ShowForm")
        GoTo PROC_EXIT
        Resume Next

    End Function

    ''' <summary>
    ''' Runs sign-on and, only on success, stores the date, persists it under BK35/UDongle/SignOn
    ''' and sets mbConnectOK.
    ''' </summary>
    Private Sub cmdSignOn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSignOn.Click
        Dim vDate As Object
        Dim vRTCode As Object

        On Error GoTo PROC_ERROR

        lblMsg.Text = ""
        Me.Enabled = False

        ' The date is taken before the call, in yyyy/MM/dd form.
        vDate = Format(Now(), "yyyy/MM/dd")

        ' vRTCode is filled only when the API returned a nonzero ErrCode. After a timeout or write
        ' failure the message ends without a code.
        If UCard_SignOn(vRTCode) = False Then
            vMsg = "悠遊卡機SignOn失敗: " & vRTCode
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo PROC_EXIT
        End If

        vMsg = "悠遊卡機SignOnOK"
        WriteLog("ECK_" & gPOSID & ": " & vMsg)
        mvSingOnDate = vDate
        SaveSetting("BK35", "UDongle", "SignOn", mvSingOnDate)
        mbConnectOK = True

PROC_EXIT:
        On Error Resume Next
        Me.Enabled = True
        TabPage.SelectedIndex = 0
        ' Every exit writes a 12-asterisk separator line to the log.
        WriteLog("ECK_" & gPOSID & ": " & New String("*"c, 12))
        Exit Sub

PROC_ERROR:
        Call ErrorProc("fmUCardPay2_cmdSignOn_Click")
        GoTo PROC_EXIT
        Resume Next
    End Sub

    ''' <summary>
    ''' Sends the sign-on request and returns True only when a response arrives with ErrCode "0". It
    ''' shows its own success or error message, so callers may show a second one.
    ''' </summary>
    Private Function UCard_SignOn(ByRef pvRTCode As Object) As Object
        Dim vParam As udt_UCard_InData
        Dim vUCardOneData As udt_UCard_OutData
        Dim i As Integer
        On Error GoTo PROC_ERROR

        UCard_SignOn = False

        vParam.MessageType = "0800"
        vParam.ProcessID = "881999"
        vParam.TxnSeq = "000000"
        vParam.TxnTime = Format(Now(), "HHmmss")
        vParam.TxnDate = Format(Now(), "yyyyMMdd")
        ' HostSerialNo is sent only when mvUCard_CMas is "Y"; otherwise it stays Nothing.
        If mvUCard_CMas = "Y" Then
            vParam.HostSerialNo = mvHostSerialNo
        End If

        If WriteXMLFile(vParam) = False Then GoTo PROC_EXIT

        If IsProcessRunning(mvAPI_ExecFileName) Then
            Pause(1.0) : DoEvents()
            vMsg = "API is running."
            WriteLog(gPOSID & " " & vMsg)
        Else
            StartDoc(mvAPI_ExecFile, 0)
        End If

        For i = 1 To 60
            If FileExists(mvFileName_RESCHK) = True Then Exit For
            Pause(0.5) : DoEvents()
        Next

        ' If no response arrives within about 30 seconds, the function returns False and leaves
        ' pvRTCode untouched.
        If FileExists(mvFileName_RESCHK) = False Then GoTo PROC_EXIT

        ReadXMLFile(vUCardOneData)
        If vUCardOneData.ErrCode <> "0" Then
            ' The error code is handed back before the message, so the caller can include it in
            ' its own text.
            pvRTCode = vUCardOneData.ErrCode
            frmMsg.ShowMsg(vUCardOneData.ErrMsg, "", False)
            GoTo PROC_EXIT
        End If

        vMsg = "SingOn 完成"
        frmMsg.ShowMsg(vMsg, "", False)
        UCard_SignOn = True

PROC_EXIT:
        On Error Resume Next
        Exit Function

PROC_ERROR:
        ' Errors are reported under the tag "3" and the function returns False.
        Call ErrorProc("3")
        GoTo PROC_EXIT
        Resume Next
    End Function

End Class
