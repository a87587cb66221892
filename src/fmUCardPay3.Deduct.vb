' Runs a stored-value card deduction for this form by exchanging files with an external card
' program, and keeps up the UCardLog2 table and the settings that deduction depends on. initForm
' must run first: it fills the form's mv fields (CMAS mode, batch number, host serial number,
' store ID, program and result-file paths), calls CreateTable, and copies BLC*.bin files into a
' local folder. UCard_Deduct then writes a request with WriteXMLFile, launches or reuses
' ICERAPI.exe, polls for the result-check file, and reads the response with ReadXMLFile. From that
' response it inserts UCardLog2 rows, fills the INV_/INVE_ receipt text fields, and records
' NewRNo, mvDeductAmt and mvBalance.
Imports System
Imports System.Data
Imports ADODB
Imports System.IO
Imports C1.Win.C1FlexGrid

Partial Public Class fmUCardPay3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fallback sequence counter for UCard_Deduct. It starts at 0 for each form instance and goes
    ''' up on every deduction attempt, whether or not the number service succeeds.
    ''' </summary>
    Dim u As Integer

    ''' <summary>
    ''' Returns True only when a response was read, it carried no lock-card log, ErrCode was "0",
    ''' and the deduction row was inserted. The amount text is passed through unchanged as TxnAmt.
    ''' </summary>
    Private Function UCard_Deduct(ByVal psDeductAmt As String) As Boolean
        Dim lsLog As String
        Dim lrs As FitsRS
        Dim laUCardData As udt_UCard_InData
        Dim laUCardData2 As udt_UCard_OutData
        Dim i As Integer
        Dim lvBalance As Object
        Dim lvAddAmt As Object
        Dim lvAutoAddAmt As Object
        Dim ln As Integer
        Dim lvTxnDateTime As Object
        Dim lsRNo As String

        On Error GoTo ErrorHandler

        ' Every early jump to ExitSub leaves this False. True is set only as the last step of the
        ' success path.
        UCard_Deduct = False

        lsLog = ""

        ' Only the text length is checked, not its numeric value. "99999" passes; "100000" has six
        ' characters, so it is rejected and the function returns False.
        If Len(psDeductAmt) > 5 Then        '20190610
            lsLog = "金額欄位超過5碼"
            MsgBox(lsLog)
            GoTo ExitSub
        End If

        Call WriteLog(gPOSID & " " & "開始扣款:" & "" & psDeductAmt)

        laUCardData = New udt_UCard_InData
        laUCardData2 = New udt_UCard_OutData

        lvTxnDateTime = 0

        '組輸入檔（.req）
        laUCardData.MessageType = "0200"
        laUCardData.ProcessID = "606100"
        laUCardData.TxnAmt = psDeductAmt

        ' The counter is bumped before the number request. If GetNextXXNo fails on the third call
        ' of this form instance, ln becomes 3 and TxnSeq is "000003".
        u = u + 1
        lsRNo = ""
        If Not goFC.GetNextXXNo("US", gvNoByDate, ln, lsRNo) Then
            lsLog = "fmUCardPay3:取號錯誤"      '20210826
            Call WriteLog(lsLog)
            ln = u
        End If

        ' With the "000000" format the sequence is zero-padded to six digits, so 42 is sent as
        ' "000042".
        laUCardData.TxnSeq = FormatFS(ln, "000000")
        ' Batch number and host serial number go into the request only in CMAS mode. initForm
        ' upper-cases that setting, so "y" also counts.
        If mvUCard_CMas = "Y" Then
            laUCardData.BatchNO = mvUCard_BatchNo
            laUCardData.HostSerialNo = mvHostSerialNo
        End If
        laUCardData.TxnTime = FormatFS(Now, "HHmmss")
        laUCardData.TxnDate = FormatFS(Now, "yyyyMMdd")

        ' This POS-side time, in the form "yyyyMMdd HHmmss" (15 characters, within TxnDateTime's
        ' 20), is stored in every UCardLog2 row of this call.
        lvTxnDateTime = laUCardData.TxnDate + " " + laUCardData.TxnTime
        lvAddAmt = 0
        lvAutoAddAmt = 0

        ' The request must exist before the program is started or reused. If writing it fails, the
        ' program is not touched and the function returns False.
        If WriteXMLFile(laUCardData) = False Then
            GoTo ExitSub
        End If

        lsLog = "fmUCardPay3: Call EXE"
        Call WriteLog(lsLog)

        ' When ICERAPI.exe is already running, no second copy is launched. The code waits one
        ' second and relies on the running instance to pick up the request.
        If IsProcessRunning(mvAPI_ExecFileName) Then        '20210810
            Call Pause(1)
            Call DoEvents()
            vMsg = "API is running."
            Call WriteLog(gPOSID & " " & vMsg)
        Else
            StartDoc(mvAPI_ExecFile, 0)
        End If

        ' Polls up to 60 times at 0.5 s, about 30 seconds in total. DoEvents keeps the form
        ' responsive, and the loop ends as soon as the RES.OK file appears.
        For i = 1 To 60
            If FileExists(mvFileName_RESCHK) Then Exit For
            Call Pause(0.5)
            Call DoEvents()
        Next

        ' A timeout is only logged. No row is written and the function returns False.
        If Not FileExists(mvFileName_RESCHK) Then
            lsLog = "fmUCardPay3_NotFound: " & mvFileName_RESCHK
            Call WriteLog(lsLog)
        Else

            ' Sets these fields to empty strings so that any the response leaves unset still
            ' compare equal to "" in the lock-card test and quote as empty text.
            laUCardData2.LockCardLog = ""
            laUCardData2.AddAmtLog = ""
            laUCardData2.CardLog = ""       '20210811
            laUCardData2.CArdLog2 = ""
            laUCardData2.AuotAddAmt = False

            lsLog = "UCard_Deduct: EXE Done."
            Call WriteLog(lsLog)
            ReadXMLFile(laUCardData2)
            ' A nonzero ErrCode only shows a message here. The lock-card branch below still runs
            ' first, so a lock-card log is stored even when ErrCode is nonzero.
            If laUCardData2.ErrCode <> "0" Then
                frmMsg.ShowMsg(laUCardData2.ErrMsg, "", False)
            End If

            lsLog = "UCard_Deduct: ReadXML Done."
            Call WriteLog(lsLog)

            ' Lock-card branch: writes one row with TxnType '鎖卡', zero sequence, amount and
            ' balance, LockCardLog as LogData, and ErrCode in the AddAmtLog column. The function
            ' then ends False.
            If laUCardData2.LockCardLog <> "" Then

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
                vSQL = vSQL & goFC.QuotDate(gOPDate) & ", "
                vSQL = vSQL & "  '鎖卡' , "
                vSQL = vSQL & QuotStr(laUCardData2.CardNo, False) & ", "
                vSQL = vSQL & QuotStr(laUCardData2.DeviceID, False) & ", "
                vSQL = vSQL & " 0 , "
                vSQL = vSQL & " 0 , "
                vSQL = vSQL & " 0 , "
                vSQL = vSQL & QuotStr(lvTxnDateTime, False) & ", "
                vSQL = vSQL & "  '' , "
                vSQL = vSQL & QuotStr(laUCardData2.LockCardLog, False) & ", "
                vSQL = vSQL & QuotStr(laUCardData2.ErrCode, False) & " , "
                vSQL = vSQL & QuotStr(gPOSID, False) & ", "
                vSQL = vSQL & QuotStr(gUserID, False) & ", "
                vSQL = vSQL & QuotStr(mvUCard_BatchNo, False) & ", "
                vSQL = vSQL & gGetDate & ") "
                Call goFC.Execute(vSQL, 0)


                ' Reads the newest record number after the insert. NewRNo is only set while it is
                ' 0, so it keeps the first RNo obtained, not the latest.
                lrs = goFC.Execute(gGetNEWRNO, 0)
                Dim laRNo As Int64 = ValFS(lrs("NewRNo") & "")
                If NewRNo = 0 Then NewRNo = laRNo

            Else
                ' Without a lock-card log, any nonzero ErrCode exits with no rows written and a
                ' False result.
                If laUCardData2.ErrCode <> "0" Then
                    GoTo ExitSub
                End If

                ' An automatic top-up gets its own '加值' row. Its BalanceAmt is Balance + TxnAmt,
                ' the balance after the top-up but before the deduction. Example: starting at 30,
                ' a top-up of 500 and a deduction of 120 leave Balance 410, so this row stores
                ' 530.
                If ValFS(laUCardData2.AddAmt) > 0 Then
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
                    vSQL = vSQL & goFC.QuotDate(gOPDate) & ", "
                    vSQL = vSQL & "  '加值' , "
                    vSQL = vSQL & QuotStr(laUCardData2.CardNo, False) & ", "
                    vSQL = vSQL & QuotStr(laUCardData2.DeviceID, False) & ", "
                    vSQL = vSQL & ValFS(laUCardData2.TxnSeq) & ", "
                    vSQL = vSQL & ValFS(laUCardData2.AddAmt) & ", "
                    vSQL = vSQL & (ValFS(laUCardData2.Balance) + ValFS(laUCardData2.TxnAmt)) & ", "
                    vSQL = vSQL & QuotStr(lvTxnDateTime, False) & ", "
                    vSQL = vSQL & QuotStr(gPOSID, False) & " , "       '20210818
                    vSQL = vSQL & QuotStr(laUCardData2.AddAmtLog, False) & ", "
                    vSQL = vSQL & " '', "
                    vSQL = vSQL & QuotStr(gPOSID, False) & ", "
                    ' In CMAS mode the UserID column holds the response's RPN instead of the
                    ' logged-in user. The main deduction row below follows the same rule.
                    If mvUCard_CMas = "Y" Then
                        vSQL = vSQL & QuotStr(laUCardData2.RPN, False) & ", "
                    Else
                        vSQL = vSQL & QuotStr(gUserID, False) & ", "
                    End If
                    vSQL = vSQL & QuotStr(mvUCard_BatchNo, False) & ", "
                    vSQL = vSQL & gGetDate & ") "
                    Call goFC.Execute(vSQL, 0)
                End If

                ' Appending "" turns a Nothing field into a string before ValFS converts it. The
                ' converted value is what the receipt lines and the balance formula below use.
                laUCardData2.AddAmt = ValFS(laUCardData2.AddAmt & "")

                ' Recovers the balance before the transaction. With Balance 410, TxnAmt 120 and
                ' AddAmt 500, this gives 410 + 120 − 500 = 30.
                lvBalance = ValFS(laUCardData2.Balance) + ValFS(laUCardData2.TxnAmt) - ValFS(laUCardData2.AddAmt)

                ' The INV_UCARDMSG fields are free-form and are also written to the log. The
                ' INVE_UCARDMSG fields use FixLenRight widths to line values up in columns.
                INV_UCARDMSG_1 = "悠遊卡" & laUCardData2.CardNo
                INV_UCARDMSG_2 = "交易前餘額" & lvBalance & " 扣款" & laUCardData2.TxnAmt & ""
                Call WriteLog(gPOSID & " " & INV_UCARDMSG_1)
                Call WriteLog(gPOSID & " " & INV_UCARDMSG_2)

                INV_UCARDMSG_3 = ""
                If ValFS(laUCardData2.AddAmt) > 0 Then
                    INV_UCARDMSG_3 = "自動加值:" & laUCardData2.AddAmt & " "
                    Call WriteLog(gPOSID & " " & INV_UCARDMSG_3)
                End If
                INV_UCARDMSG_3 = INV_UCARDMSG_3 & "餘額" & laUCardData2.Balance

                If mvUCard_CMas = "Y" Then
                    ' In CMAS mode the batch number takes up part of the line, so the amount field
                    ' narrows from 17 to 11 characters.
                    INVE_UCARDMSG_1 = "批號 " & mvUCard_BatchNo & "    悠遊卡" & FixLenRight(laUCardData2.TxnAmt, 11)  '20201103
                Else
                    INVE_UCARDMSG_1 = "悠遊卡           " & FixLenRight(laUCardData2.TxnAmt, 17)
                End If
                INVE_UCARDMSG_2 = "悠遊卡號         " & FixLenRight(laUCardData2.CardNo, 17)     '20200916
                INVE_UCARDMSG_3 = "序號 " & laUCardData2.TxnSeq & " 卡機  " & laUCardData2.DeviceID  '20221102
                INVE_UCARDMSG_4 = "交易前餘額" & FixLenRight(lvBalance, 6) & " 自動加值  " & FixLenRight(laUCardData2.AddAmt, 7) '20200916
                INVE_UCARDMSG_5 = "扣款      " & FixLenRight(laUCardData2.TxnAmt, 6) & " 餘額      " & FixLenRight(laUCardData2.Balance, 7)   '20200916
                INVE_CARRIER_ID = laUCardData2.CarrierID

                ' Main deduction row: empty TxnType, BalanceAmt is the balance after the
                ' deduction, CardLog goes into LogData, and CArdLog2 goes into the AddAmtLog
                ' column.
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
                vSQL = vSQL & goFC.QuotDate(gOPDate) & ", "
                vSQL = vSQL & "  '' , "
                vSQL = vSQL & QuotStr(laUCardData2.CardNo, False) & ", "
                vSQL = vSQL & QuotStr(laUCardData2.DeviceID, False) & ", "
                vSQL = vSQL & ValFS(laUCardData2.TxnSeq) & ", "
                vSQL = vSQL & ValFS(laUCardData2.TxnAmt) & ", "
                vSQL = vSQL & ValFS(laUCardData2.Balance) & ", "
                vSQL = vSQL & QuotStr(lvTxnDateTime, False) & ", "
                vSQL = vSQL & QuotStr(gPOSID, False) & ", "
                vSQL = vSQL & QuotStr(laUCardData2.CardLog, False) & ", "
                vSQL = vSQL & QuotStr(laUCardData2.CArdLog2, False) & ", "
                vSQL = vSQL & QuotStr(gPOSID, False) & ", "
                If mvUCard_CMas = "Y" Then
                    vSQL = vSQL & QuotStr(laUCardData2.RPN, False) & ", "
                Else
                    vSQL = vSQL & QuotStr(gUserID, False) & ", "
                End If
                vSQL = vSQL & QuotStr(mvUCard_BatchNo, False) & ", "
                vSQL = vSQL & gGetDate & ") "
                Call goFC.Execute(vSQL, 0)

                lrs = goFC.Execute(gGetNEWRNO, 0)
                Dim laRNo As Int64 = ValFS(lrs("NewRNo") & "")
                If NewRNo = 0 Then NewRNo = laRNo
                WriteLog(gPOSID & " 交易完成, NewRNo: " & NewRNo)

                ' Stored for the form's other code only on success. A failed call leaves the
                ' previous values in place.
                mvDeductAmt = laUCardData2.TxnAmt
                mvBalance = laUCardData2.Balance

                UCard_Deduct = True

            End If

        End If

ExitSub:
        ' Resume Next stops a logging failure from raising again. The separator line is written
        ' for every outcome, including timeouts and errors.
        On Error Resume Next
        WriteLog("************")
        Exit Function

' Because setting the result to True is the last statement before ExitSub, any runtime error
' routed here returns False.
ErrorHandler:
        Call ErrorProc("UCard_Deduct")
        Resume ExitSub
    End Function

    ''' <summary>
    ''' Only writes a log line. It returns False only if that logging raises an error.
    ''' </summary>
    Public Function LoadForm() As Boolean

        On Error GoTo ErrorHandler

        LoadForm = False

        Call WriteLog("fmUCardPay3_Load")

        LoadForm = True

ExitSub:
        On Error Resume Next
        Exit Function

ErrorHandler:
        Call ErrorProc("LoadForm")
        Resume ExitSub
    End Function

    ''' <summary>
    ''' Probes UCardLog2 with a query whose condition is never true, so the probe fails only when
    ''' the table cannot be read. Under Resume Next, Err.Number is tested by hand. The result is
    ''' True only when the table was created during this call; an existing table returns False.
    ''' </summary>
    Public Function CreateTable() As Boolean
        Dim lsMsg As String
        Dim lrs As FitsRS

        On Error Resume Next

        CreateTable = False
        lsMsg = ""

        vSQL = "Select * from UCardLog2"
        vSQL = vSQL & " Where 1 <> 1 "

        lrs = goFC.Execute(vSQL, 0)

        If Err.Number <> 0 Then
            'create table
            If goFC.Dscp = DBType.Postgres Then
                ' Postgres uses serial and numeric. The other branch uses IDENTITY, money,
                ' nvarchar and a named primary-key constraint. Both give the same columns that
                ' UCard_Deduct inserts.
                vSQL = " CREATE TABLE UCardLog2 ("
                vSQL = vSQL & " RNo serial PRIMARY KEY ,"
                vSQL = vSQL & " StoreID varchar (12)  NULL  ,"
                vSQL = vSQL & " OPDate date NULL  ,"
                vSQL = vSQL & " TxnType varchar (10)  NULL  ,"
                vSQL = vSQL & " CardID varchar (40)  ,"
                vSQL = vSQL & " DeviceID varchar (40)  ,"
                vSQL = vSQL & " TxnSeq integer NULL  ,"
                vSQL = vSQL & " TxnAmt numeric(15,4) NULL ,"
                vSQL = vSQL & " BalanceAmt numeric(15,4) NULL ,"
                vSQL = vSQL & " TxnDateTime varchar (20)  ,"
                vSQL = vSQL & " RefNo varchar (20)  NULL  ,"
                vSQL = vSQL & " LogData varchar (650)  ,"
                vSQL = vSQL & " AddAmtLog varchar (650)  ,"
                vSQL = vSQL & " POSID varchar (20)  ,"
                vSQL = vSQL & " UserID varchar (20)  ,"
                vSQL = vSQL & " Remark varchar (40)  NULL  ,"
                vSQL = vSQL & " filedate timestamp NULL )"
            Else
                vSQL = " CREATE TABLE UCardLog2 ("
                vSQL = vSQL & " RNo int IDENTITY (1, 1) NOT NULL ,"
                vSQL = vSQL & " StoreID nvarchar (12)  NULL  ,"
                vSQL = vSQL & " OPDate datetime null  , "
                vSQL = vSQL & " TxnType nvarchar (10)  NULL  ,"
                vSQL = vSQL & " CardID nvarchar (40)  ,"
                vSQL = vSQL & " DeviceID nvarchar (40)  ,"
                vSQL = vSQL & " TxnSeq int null  ,"
                vSQL = vSQL & " TxnAmt money null  ,"
                vSQL = vSQL & " BalanceAmt money null  ,"
                vSQL = vSQL & " TxnDateTime nvarchar (20)  ,"
                vSQL = vSQL & " RefNo nvarchar (20)  NULL  ,"
                vSQL = vSQL & " LogData nvarchar (650)  ,"
                vSQL = vSQL & " AddAmtLog nvarchar (650)  ,"
                vSQL = vSQL & " POSID nvarchar (20)  ,"
                vSQL = vSQL & " UserID nvarchar (20)  ,"
                vSQL = vSQL & " Remark nvarchar (40)  NULL  ,"
                vSQL = vSQL & " FileDate datetime NULL ,"
                vSQL = vSQL & " CONSTRAINT [PKeyUCardLog2] PRIMARY KEY ([RNo]) ) "
            End If
            ' Clears the probe's error so that the check after the CREATE reflects only the CREATE
            ' itself.
            Err.Number = 0
            Call goFC.Execute(vSQL, 0)

            If Err.Number <> 0 Then
                lsMsg = "未能建立悠遊卡記錄檔(UCardLog2),無法進行悠遊卡作業"
                Call WriteAPLog(App.EXEName, "建立UCardLog2", lsMsg, Nothing)
                frmMsg.ShowMsg(lsMsg, "", False)
                Exit Function
            Else
                lsMsg = "成功建立悠遊卡記錄檔(UCardLog2)"
                Call WriteAPLog(App.EXEName, "建立UCardLog2", lsMsg, Nothing)
                'Index
                vSQL = " CREATE INDEX idx_UCardLog21 ON UCardLog2 (OPDate) "
                ' Index errors are ignored under Resume Next. CreateTable still reports True once
                ' the table itself was created.
                Call goFC.Execute(vSQL, 0)
                vSQL = " CREATE INDEX idx_UCardLog22 ON UCardLog2 (StoreID, OPDate) "
                Call goFC.Execute(vSQL, 0)
                vSQL = " CREATE INDEX idx_UCardLog23 ON UCardLog2 (CardID) "
                Call goFC.Execute(vSQL, 0)

                CreateTable = True
            End If
        End If

ExitSub:
        On Error Resume Next
        Exit Function

ErrorHandler:
        Call ErrorProc("fmUCard_CreateTable")
        Resume ExitSub
    End Function

    ''' <summary>
    ''' Prepares the form for UCard_Deduct. It locks the layout and shows a wait cursor while it
    ''' ensures the table exists, reads CMAS mode, batch and host serial numbers, sets the file
    ''' paths, syncs blacklist files, and fills the connection text boxes.
    ''' </summary>
    Private Sub initForm()
        Dim lsMsg As String
        Dim lolVar As Object
        Dim lszDestPath As Object
        Dim lszSourceFileName As Object
        Dim lszDestFileName As Object
        Dim lszTargetFileLogDate As Object
        Dim lszTargetFileCopyDate As Object
        Dim lszTargetFilePath As Object


        On Error GoTo ErrorHandler

        C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Call DoEvents()

        Me.Text = ""
        Dim lcTT As New ToolTip
        lcTT.SetToolTip(lblProgID, App.UpdateDate)
        Timer1.Interval = 1000
        Timer1.Enabled = True

        Call initCaption(Me, False)
        Call CreateTable()

        ' If the UCard_CMAS parameter is missing, CMAS mode defaults to "Y". If present, it is
        ' upper-cased so the "Y" comparisons in UCard_Deduct match.
        If Not goFC.GetParamValue("UCard_CMAS", mvUCard_CMas) Then
            mvUCard_CMas = "Y"
        Else
            mvUCard_CMas = UCase(mvUCard_CMas)
        End If

        mvUCard_BatchNo = GetBatchNo()      '20200914

        ' Read from the per-user application settings under BK3/UCARD. It defaults to "000001"
        ' when unset or empty.
        mvHostSerialNo = GetSetting("BK3", "UCARD", "HostSerialNo", "")
        If mvHostSerialNo = "" Then
            mvHostSerialNo = "000001"
        End If

        ' A missing interface folder only shows a warning. The paths below are still set, and
        ' UCard_Deduct would then time out waiting for the result file.
        If Not DirExists("D:\UDongle2") Then
            lsMsg = "未安裝悠遊卡介面程式:(D:\UDongle2)"
            frmMsg.ShowMsg(lsMsg, "", False)
        End If

        mvAPI_ExecFileName = "ICERAPI.exe"
        mvAPI_ExecFile = "D:\UDongle2\" & mvAPI_ExecFileName
        ' UCard_Deduct polls the RES.OK path. The REQ, REQ.OK and RES paths sit beside it in the
        ' same ICERData folder.
        mvFileName_RESCHK = AddBackslash("D:\UDongle2\ICERData", "\") & "ICERAPI.RES.OK"
        mvFileName_RES = AddBackslash("D:\UDongle2\ICERData", "\") & "ICERAPI.RES"
        mvFileName_REQCHK = AddBackslash("D:\UDongle2\ICERData", "\") & "ICERAPI.REQ.OK"
        mvFileName_REQ = AddBackslash("D:\UDongle2\ICERData", "\") & "ICERAPI.REQ"

        '20210525
        '更新黑名單檔
        lszTargetFilePath = App.Path & "\..\DAT"
        ' Copies each BLC*.bin file from the DAT folder next to the application folder into
        ' App.Path\BlcFile. The target folder is created first if missing.
        lszDestPath = App.Path & "\BlcFile"
        If Not DirExists(lszDestPath) Then MkDir(lszDestPath)
        lolVar = Dir(lszTargetFilePath & "\BLC*.bin")
        Do While lolVar <> ""
            lszSourceFileName = lszTargetFilePath & "\" & lolVar
            lszTargetFileCopyDate = FileDateTime(lszSourceFileName)
            lszDestFileName = lszDestPath & "\" & lolVar
            lszTargetFileLogDate = 0

            If FileExists(lszDestFileName) Then
                lszTargetFileLogDate = FileDateTime(lszDestFileName)

                ' Any difference in last-modified time triggers a copy, so an older source file
                ' also overwrites the local one.
                If lszTargetFileCopyDate <> lszTargetFileLogDate Then
                    Call FileCopy(lszSourceFileName, lszDestFileName)
                    vMsg = "更新黑名單檔OK:" & lszDestFileName
                    Call WriteAPLog(App.EXEName, "UCARD", vMsg, Nothing)
                End If

            Else
                Call FileCopy(lszSourceFileName, lszDestFileName)
                vMsg = "更新黑名單檔OK:" & lszDestFileName
                Call WriteAPLog(App.EXEName, "UCARD", vMsg, Nothing)
            End If

            Call DoEvents()
            ' Calling Dir with no arguments continues the BLC*.bin search. The loop stops when it
            ' returns an empty string.
            lolVar = Dir()
        Loop

        ' With no UCard_StoreID parameter the store ID is "0000000001". A configured value is
        ' passed through FixLenRightWith0 with length 10, the same length as that default.
        If Not GetParamValue("UCard_StoreID", mvUCardStoreID, Nothing) Then
            mvUCardStoreID = "0000000001"
        Else
            mvUCardStoreID = FixLenRightWith0(mvUCardStoreID, 10) '20200108
        End If
        txtTMLocationID.Text = mvUCardStoreID

        ' The card reader port comes from application settings under BK3/SYS, and is empty when
        ' unset.
        txtPort.Text = GetSetting("BK3", "SYS", "UCardPort", "")

        ' Missing TCP host or port parameters leave empty text boxes rather than raising an error.
        If Not GetParamValue("UCard_TCPHostIP", mvHostIP, Nothing) Then
            mvHostIP = ""
        End If
        txtHostIP.Text = mvHostIP

        If Not GetParamValue("UCard_TCPPort", mvTCPPort, Nothing) Then
            mvTCPPort = ""
        End If
        txtTCPPort.Text = mvTCPPort

        Me.Cursor = Cursors.Default
        Call DoEvents()
        C1SizerLight1.Enabled = True

' Also reached from the error handler, so the cursor and layout are restored even when setup fails
' partway.
ExitSub:
        On Error Resume Next
        Me.Cursor = Cursors.Default
        C1SizerLight1.Enabled = True
        Exit Sub

ErrorHandler:
        Call ErrorProc("initForm")
        Resume ExitSub
    End Sub

    ''' <summary>
    ''' Hides the form instead of closing it. The instance and its fields, including the u counter
    ''' and NewRNo, stay available if the form is shown again.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        On Error Resume Next

        Me.Hide()

    End Sub

End Class
