' Settles the current card batch and reprints its settlement slip. The settlement handler totals
' the batch's logged transactions in ucardlog2 by type and passes a settlement request to an
' external API process through an XML file exchange. On success it stores a pipe-delimited summary
' in xxAPLOG, keyed by workstation, operating date and batch number. PrintCheck lays out a slip
' from that nine-field summary, and the reprint handler reads a stored summary back from xxAPLOG,
' so both paths print the same layout. The batch number, held in mvUCard_BatchNo and in the
' BK3/UCARD settings, is cleared only after a successful settlement, and then the program exits.
Partial Public Class fmUCardPay3
    Inherits System.Windows.Forms.Form

    Private Sub cmdClear_Click(sender As Object, e As System.EventArgs) Handles cmdClear.Click
        On Error GoTo ErrorHandler

        ' Disabling the form blocks a second click while the external process runs; the
        ' ErrorHandler_Exit route re-enables it.
        Me.Enabled = False

        ' 結清機

        Dim InData As udt_UCard_InData
        Dim OutData As udt_UCard_OutData

        Dim vFile_XML
        vFile_XML = "D:\UDongle2\ICERData\ICERAPI_CMAS.adv"

        Dim rs As FitsRS

        ' Three aggregate queries split the batch's rows by txntype: blank for ordinary purchases,
        ' then refunds, then top-ups. The remark column holds the batch number.
        bmADODB.vSQL = "Select sum(txnamt) as sumAmt , count(*) as CountRS from ucardlog2 "
        bmADODB.vSQL = bmADODB.vSQL & " where remark = " & QuotStr(mvUCard_BatchNo, False)
        bmADODB.vSQL = bmADODB.vSQL & "   and txntype = '' "
        rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)

        Dim SumAmt0, SumAmt1, SumAmt2 As Object
        Dim CountRS0, CountRS1, CountRS2 As Object
        ' Prefixing an empty string before Val turns a NULL sum from an empty group into 0, so a
        ' type with no rows reports 0 amount and 0 rows.
        SumAmt0 = Val("" & rs("SumAmt"))
        CountRS0 = Val("" & rs("countRS"))

        bmADODB.vSQL = "Select sum(txnamt) as sumAmt , count(*) as CountRS from ucardlog2 "
        bmADODB.vSQL = bmADODB.vSQL & " where remark = " & QuotStr(mvUCard_BatchNo, False)
        bmADODB.vSQL = bmADODB.vSQL & "   and txntype = '退款' "
        rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)

        SumAmt1 = Val("" & rs("SumAmt"))
        CountRS1 = Val("" & rs("countRS"))

        bmADODB.vSQL = "Select sum(txnamt) as sumAmt , count(*) as CountRS from ucardlog2 "
        bmADODB.vSQL = bmADODB.vSQL & " where remark = " & QuotStr(mvUCard_BatchNo, False)
        bmADODB.vSQL = bmADODB.vSQL & "   and txntype = '加值' "
        rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)

        SumAmt2 = Val("" & rs("SumAmt"))
        CountRS2 = Val("" & rs("countRS"))

        ' The grand totals sent to the host combine all three types. For example, purchases of 500
        ' over 3 rows, refunds of 100 over 1 and top-ups of 200 over 2 give TotalAmt 800 and
        ' TotalTxn 6, with refunds added as stored in txnamt.
        Dim vSumAmt = SumAmt0 + SumAmt2 + SumAmt1
        Dim CountRS = CountRS0 + CountRS2 + CountRS1

        vMsg = "開始清機結帳作業"
        WriteLog(gPOSID & ": " & vMsg)
        WriteAPLog("UCARD", "清機", vMsg, Nothing)
        ChDir("C:\BKClient")
        bmBase.DoEvents()

        InData.MessageType = "0500"
        InData.ProcessID = "900099"
        InData.TxnSeq = "000001"
        InData.HostSerialNo = mvHostSerialNo
        InData.TxnTime = Format(Now, "HHmmss")
        InData.TxnDate = Format(Now, "yyyyMMdd")
        InData.BatchNO = mvUCard_BatchNo
        InData.TotalAmt = vSumAmt
        InData.TotalTxn = CountRS

        Dim CountRS1Send As Object
        CountRS1Send = 0


        Dim II As Integer

        ' If the request file cannot be written, settlement is abandoned before the API is
        ' launched and the batch stays untouched.
        If Not WriteXMLFile(InData) Then GoTo ErrorHandler_Exit

        ' Call API 
        If Not (IsProcessRunning(mvAPI_ExecFileName)) Then
            StartDoc(mvAPI_ExecFile, 0)
        Else
            ' When the API is already running, no new instance is started; the pause only yields
            ' before polling begins.
            Pause(1)
            bmBase.DoEvents()
            vMsg = "API is running."
            WriteLog(gPOSID & " " & vMsg)
        End If
        ' Polls for the response-check file 60 times at half-second intervals, about 30 seconds in
        ' all, and keeps the UI pumping messages. On a timeout it exits without recording
        ' anything.
        For II = 1 To 60
            If FileExists(mvFileName_RESCHK) Then Exit For
            Pause(0.5)
            bmBase.DoEvents()
        Next
        If Not FileExists(mvFileName_RESCHK) Then
            GoTo ErrorHandler_Exit
        End If

        ' read output  
        ReadXMLFile(OutData)
        ' The device ID is saved before any result check, so it is kept even when the host reports
        ' an error.
        SaveSetting("BK3", "UCARD", "DeviceID", OutData.DeviceID)

        ' An unbalanced settlement status is only logged; whether the batch is closed depends on
        ' ErrCode alone.
        If OutData.SettlementStatus <> "0" Then
            vMsg = mvUCard_BatchNo & " 帳務不平"
            WriteAPLog("UCARD", "清機", vMsg, Nothing)
        End If


        If OutData.ErrCode <> "0" Then
            frmMsg.ShowMsg(OutData.ErrMsg, "", False)
        Else

            Dim vPrnData, LogTime, vRemark
            LogTime = Format(Now, "yyyyMMddHHmmss")
            ' The record holds nine fields in this order: device ID, purchase sum, purchase count,
            ' refund sum, refund count, top-up sum, top-up count, log time and host serial.
            ' PrintCheck reads them by position, and the record is stored as-is for reprints.
            vPrnData = OutData.DeviceID & "||" & SumAmt0 & "||"
            vPrnData = vPrnData & CountRS0 & "||" & SumAmt1 & "||"
            vPrnData = vPrnData & CountRS1 & "||" & SumAmt2 & "||" & CountRS2 & "||"
            vPrnData = vPrnData & LogTime & "||" & InData.HostSerialNo

            vRemark = mvUCard_BatchNo

            bmADODB.vSQL = "INSERT INTO xxAPLOG ( "
            bmADODB.vSQL = bmADODB.vSQL & " UserID, "
            bmADODB.vSQL = bmADODB.vSQL & " LoginWS, "
            bmADODB.vSQL = bmADODB.vSQL & " ProgID, "
            bmADODB.vSQL = bmADODB.vSQL & " ActionID, "
            bmADODB.vSQL = bmADODB.vSQL & " LogMsg, "
            bmADODB.vSQL = bmADODB.vSQL & " Remark, "
            bmADODB.vSQL = bmADODB.vSQL & " FileDate "
            bmADODB.vSQL = bmADODB.vSQL & " ) VALUES ( "
            bmADODB.vSQL = bmADODB.vSQL & "" & QuotStr(gUserID, False) & ", "
            bmADODB.vSQL = bmADODB.vSQL & "" & QuotStr(gPOSID, False) & ", "
            bmADODB.vSQL = bmADODB.vSQL & "" & QuotStr("UCARD_CLEAR", False) & ", "
            ' ActionID holds the operating date as yyyy/MM/dd, the exact string
            ' cmdPrintCheck_Click matches. Remark holds the batch number, used to choose between
            ' several settlements on one date.
            bmADODB.vSQL = bmADODB.vSQL & "" & QuotStr(Format(CDate(gOPDate), "yyyy/MM/dd"), False) & ", "
            bmADODB.vSQL = bmADODB.vSQL & "" & QuotStr(vPrnData, False) & ", "
            bmADODB.vSQL = bmADODB.vSQL & "" & QuotStr(vRemark, False) & ", "
            bmADODB.vSQL = bmADODB.vSQL & "" & gGetDate & ") "
            FitsDB.goFC.Execute(bmADODB.vSQL, 0)


            PrintCheck(gPOSID, gUserID, mvUCard_BatchNo, vPrnData)

            ' The batch is cleared only after the log row has been inserted; an error in the
            ' insert jumps to ErrorHandler and keeps the batch for another attempt.
            SaveSetting("BK3", "UCARD", "BatchNo", "")
            mvUCard_BatchNo = ""
            vMsg = "悠遊卡清機作業完成,程式即將關閉"
            frmMsg.ShowMsg(vMsg, "", False)
            WriteAPLog("UCARD", "清機", vMsg, Nothing)
            ' End terminates the whole application right after a successful settlement, so nothing
            ' below runs on that path.
            Me.Enabled = True
            End
        End If

ErrorHandler_Exit:
        On Error Resume Next
        Me.Enabled = True
        Exit Sub
ErrorHandler:
        ' Errors are reported through ErrorProc and then routed to the common exit, so the form is
        ' re-enabled; the trailing Resume Next is never reached.
        ErrorProc("fmUCardPay3_cmdClear_Click")
        Resume ErrorHandler_Exit
        Resume Next
    End Sub

    Private Sub PrintCheck(pvPOSID, pvUserID, pvBatchNo, pvData)
        On Error GoTo ErrorHandler

        Dim I As Object

        '顯示,列印購貨證明
        Dim vArr, vPOSNo As Object, vPrnData, vTxAmt, vTxBonus, vLaPrice, vCNT0, vCNT1, vCNT2

        Dim vTxData4, vTxData9 As Object


        ' pvData must carry at least nine ||-separated fields. With fewer, an index error goes to
        ' ErrorProc and nothing prints.
        vArr = Split(pvData, "||")

        ' Positions map as follows: index 1 and 2 are the purchase sum and count, 3 and 4 the
        ' refund sum and count, 5 and 6 the top-up sum and count, 7 the log time and 8 the host
        ' serial number.
        vPOSNo = vArr(0)
        vTxAmt = Val(vArr(1))
        vTxBonus = Val(vArr(2))
        vCNT0 = Val(vArr(3))
        vCNT1 = Val(vArr(4))
        vCNT2 = Val(vArr(5))
        vLaPrice = Val(vArr(6))
        vTxData4 = vArr(7)
        vTxData9 = vArr(8)

        ' Reformats the 14-digit yyyyMMddHHmmss log time as yyyy/MM/dd HH:mm:ss for display.
        vTxData4 = LeftFS(vTxData4, 4) & _
                   "/" & Mid(vTxData4, 5, 2) & _
                   "/" & Mid(vTxData4, 7, 2) & _
                   " " & Mid(vTxData4, 9, 2) & _
                   ":" & Mid(vTxData4, 11, 2) & _
                   ":" & Mid(vTxData4, 13, 2)

        ' The slip printer name comes from the BK3/KP CPrinter setting; if that printer is not
        ' installed, the user is told and nothing prints.
        I = GetSetting("BK3", "KP", "CPrinter", "")
        If Not frmVSPBlank.IsPrinterInstalled(I) Then
            vMsg = "帳單印表機未安裝:" & I
            MsgBox(vMsg, vbInformation)
            Exit Sub
        End If
        Cursor = Cursors.WaitCursor


        frmVSPBlank.ResetPage(12, "")
        With frmVSPBlank.vsp
            .Device = I
            ' With this separator, # splits cells and ; ends a row in the AddTable strings below.
            .TableSep = "#;"
            .StartDoc()

            .MarginLeft = 250
            .MarginRight = 250
            .MarginTop = 500

            .FontName = "細明體"
            .FontBold = True
            .LineSpacing = 100
            .SpaceBefore = 201 '加大行與行間距

            '列印店名
            '置中
            .TextAlign = 7
            .FontSize = 12
            vPrnData = gCustName
            .Paragraph = vPrnData

            vPrnData = "結帳憑證"
            .Paragraph = vPrnData

            '恢復文字左上對齊
            .CurrentY = .CurrentY + 150

            .FontSize = 10
            .TextAlign = 6
            .TableBorder = 0
            Dim vCellFmt
            ' Two left-aligned columns with widths 1600 and 1900, one for the label and one for
            ' the value in each label#value row.
            vCellFmt = "<1600#<1900;"

            '印出 門號: 
            vPrnData = "門市:#" & gStoreID & ";"
            .AddTable(vCellFmt, "", vPrnData)
            '印出 POS機號: 
            vPrnData = "收銀機號:#" & pvPOSID & ";"
            .AddTable(vCellFmt, "", vPrnData)
            '印出 交易序號: 
            vPrnData = "交易序號:#" & vTxData9 & ";"
            .AddTable(vCellFmt, "", vPrnData)
            '印出 收銀員號: 
            vPrnData = "收銀員:#" & pvUserID & ";"
            .AddTable(vCellFmt, "", vPrnData)

            .CurrentY = .CurrentY + 150

            '印出 Print Time: 
            vPrnData = "交易時間:#" & vTxData4 & ";"
            .AddTable(vCellFmt, "", vPrnData)
            '印出 批次號碼: 
            vPrnData = "批次號碼:#" & pvBatchNo & ";"
            .AddTable(vCellFmt, "", vPrnData)
            '印出 設備編號: 
            vPrnData = "設備編號:#" & vPOSNo & ";"
            .AddTable(vCellFmt, "", vPrnData)

            '印出 交易總額: 
            vPrnData = "購貨筆數:" & vTxBonus & "#" & "總額:$" & vTxAmt & ";"
            .AddTable(vCellFmt, "", vPrnData)
            '印出 交易總額: 
            vPrnData = "退貨筆數:" & vCNT1 & "#" & "總額:$" & vCNT0 & ";"
            .AddTable(vCellFmt, "", vPrnData)
            '印出 交易總額: 
            vPrnData = "自動加值筆數:" & vLaPrice & "#" & "總額:$" & vCNT2 & ";"
            .AddTable(vCellFmt, "", vPrnData)

            .CurrentY = .CurrentY + 200
            '印出 交易總額: 
            vPrnData = "交易總筆數:#" & (vTxBonus + vLaPrice + vCNT1) & ";"
            .AddTable(vCellFmt, "", vPrnData)
            '印出 交易總額: 
            vPrnData = "交易總額:#$" & (vTxAmt + vCNT2 + vCNT0) & ";"
            .AddTable(vCellFmt, "", vPrnData)
            vPrnData = "交易總淨額:#$" & (vTxAmt - vCNT0) & ";"
            .AddTable(vCellFmt, "", vPrnData)

            .CurrentY = .CurrentY + 200

            .EndDoc()
        End With

        Cursor = Cursors.Arrow
        ' Printing happens only after EndDoc has closed the document and the cursor has been
        ' restored.
        frmVSPBlank.vsp.PrintDoc()

ErrorHandler_Exit:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("fmUCardPay3_PrintCheck")
        Resume ErrorHandler_Exit
        Resume Next
    End Sub

    Private Sub cmdPrintCheck_Click(sender As Object, e As System.EventArgs) Handles cmdPrintCheck.Click
        On Error GoTo ErrorHandler

        Dim vDate
        ' Cancelling the date picker ends the reprint with nothing printed.
        If Not frmDate.PickDate("", "") Then Exit Sub
        vDate = Format(frmDate.DatePicked, "yyyy/MM/dd")

        Dim rs As FitsRS
        Dim RecCount As Integer

        ' Counting first decides whether the user must choose a batch: none exits, one prints
        ' directly, and several open a picker of distinct batch numbers.
        bmADODB.vSQL = "Select count( *) as countRS from xxaplog "
        bmADODB.vSQL = bmADODB.vSQL & " where loginWS =  " & QuotStr(gPOSID, False)
        bmADODB.vSQL = bmADODB.vSQL & "   and ProgID = 'UCARD_CLEAR' "
        bmADODB.vSQL = bmADODB.vSQL & "   and ActionID = " & QuotStr(vDate, False)

        rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)
        Dim vRemark, vUserID, vData
        RecCount = Val("" & rs("countRS"))

        If RecCount = 0 Then Exit Sub

        vRemark = ""
        If RecCount > 1 Then

            bmADODB.vSQL = "Select distinct remark  from xxaplog "
            bmADODB.vSQL = bmADODB.vSQL & " where loginWS =  " & QuotStr(gPOSID, False)
            bmADODB.vSQL = bmADODB.vSQL & "   and ProgID = 'UCARD_CLEAR' "
            bmADODB.vSQL = bmADODB.vSQL & "   and ActionID = " & QuotStr(vDate, False)
            bmADODB.vSQL = bmADODB.vSQL & " order by remark "
            ' The picked batch number fills vRemark; cancelling the picker exits.
            If Not frmCombo.PickItem(bmADODB.vSQL, vRemark, "", "", "") Then Exit Sub

        End If


        bmADODB.vSQL = "Select * from xxaplog "
        bmADODB.vSQL = bmADODB.vSQL & " where loginWS =  " & QuotStr(gPOSID, False)
        bmADODB.vSQL = bmADODB.vSQL & "   and ProgID = 'UCARD_CLEAR' "
        bmADODB.vSQL = bmADODB.vSQL & "   and ActionID = " & QuotStr(vDate, False)
        ' With a single settlement, vRemark stays empty and no batch filter is added.
        If vRemark <> "" Then
            bmADODB.vSQL = bmADODB.vSQL & "   and remark = " & QuotStr(vRemark, False)
        End If

        rs = FitsDB.goFC.Execute(bmADODB.vSQL, 0)

        ' Only the first matching row is printed. Its LogMsg is the record the settlement wrote,
        ' so the reprint shows the stored figures and serial, while the POS ID comes from the
        ' current workstation.
        If rs.EOF Then Exit Sub
        vUserID = "" & rs("UserID")
        vData = "" & rs("LogMsg")


        PrintCheck(gPOSID, vUserID, "" & rs("Remark"), vData)


ErrorHandler_Exit:
        On Error Resume Next

        Exit Sub
ErrorHandler:
        ErrorProc("fmUCardPay3_cmdPrintCheck_Click")
        Resume ErrorHandler_Exit
        Resume Next
    End Sub
End Class
