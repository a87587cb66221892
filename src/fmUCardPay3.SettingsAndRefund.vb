' Maintains a card-reader settings screen and runs a card refund. The COM port is saved with
' SaveSetting under BK3/SYS. Host IP, TCP port and store ID are saved through goFC.SetParamValue
' and copied into fields and text boxes. cmdSaveCMASxml_Click fills a sample template, written by
' GenICERINIxml when missing, with those text box values to produce ICERINI.xml.
' cmdReturnTxn_Click confirms an amount and calls UCard_ReturnTxn. That method exchanges request
' and result files with an external program, retries on request, and records the outcome in
' UCardLog2.
Imports System.Xml      'F3000944
Imports ADODB
Imports System.Text
Imports System.IO
Partial Public Class fmUCardPay3
    Inherits System.Windows.Forms.Form

    Private mvSingOnDate As String = ""
    Private mbConnectOK As Boolean = False
    ''' <summary>
    ''' Holds "Y" or another value: "Y" selects the CMAS sample template and puts the reader's RPN
    ''' into the UserID column of a refund row.
    ''' </summary>
    Private mvUCard_CMas As String = ""
    ''' <summary>
    ''' Sent as BatchNO in each refund request and written to the Remark column of every UCardLog2
    ''' row inserted here.
    ''' </summary>
    Private mvUCard_BatchNo As String = ""
    Private mvHostSerialNo As String = ""
    ''' <summary>
    ''' The settings fields below change only after goFC.SetParamValue reports success, so they stay
    ''' in step with the stored parameter.
    ''' </summary>
    Private mvHostIP As String = ""
    Private mvTCPPort As String = ""
    Private mvUCardStoreID As String = ""

    Private Sub fmMain_Load(sender As Object, e As System.EventArgs) Handles Me.Load
    End Sub
    ''' <summary>
    ''' Shows the current clock in 24-hour form on lblMode at each tick, replacing whatever mode
    ''' text was there.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        Dim vTime As String
        vTime = Format(Now, "HH:mm:ss")
        lblMode.Text = vTime
    End Sub
    Private Sub cmdViewLog_Click(sender As System.Object, e As System.EventArgs)
        Dim vPath As String
        On Error GoTo ErrorHandler

        vPath = Application.StartupPath
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdViewLog_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' Shows the running executable's file creation time as a tooltip, looked up by file name in
    ''' the startup folder; a new ToolTip object is made on each click.
    ''' </summary>
    Private Sub lblProgID_Click(sender As Object, e As System.EventArgs) Handles lblProgID.Click
        Dim lsPathFileName As String, lsPath As String, lsExeName As String
        Dim oFile As System.IO.FileInfo
        Dim vModifyTime As Object
        On Error GoTo ErrorHandler

        lsPath = Application.StartupPath
        lsPathFileName = Reflection.Assembly.GetExecutingAssembly.Location
        lsExeName = System.IO.Path.GetFileName(lsPathFileName)

        oFile = My.Computer.FileSystem.GetFileInfo(lsPath & "\" & lsExeName)
        vModifyTime = oFile.CreationTime
        Dim tt As New ToolTip()
        tt.SetToolTip(lblProgID, vModifyTime)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("lblProgID_Click")
        Resume Next
    End Sub

    Public Sub New()
        InitializeComponent()
        initForm()
    End Sub

    Private Sub cmdPortNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPortNo.Click
        Dim fmCombo As frmCombo
        Dim vData As String, vValue As String
        On Error GoTo ErrorHandler
        vData = ""
        vValue = ""
        fmCombo = New frmCombo
        ' Resetting to one row clears earlier entries; column 0 takes almost the whole grid width
        ' and the hidden column 1 carries nothing the user needs.
        fmCombo.fgCode.Rows = 1
        fmCombo.fgCode.ColWidth(0) = fmCombo.fgCode.Width - 3
        fmCombo.fgCode.ColHidden(1) = True
        fmCombo.fgCode.AddItem("")
        fmCombo.fgCode.AddItem("USB")
        fmCombo.fgCode.AddItem("COM1")
        fmCombo.fgCode.AddItem("COM2")
        fmCombo.fgCode.AddItem("COM3")
        fmCombo.fgCode.AddItem("COM4")
        fmCombo.fgCode.AddItem("COM5")
        fmCombo.fgCode.AddItem("...")
        With fmCombo
            ' A False result means the pick was cancelled, and the stored port stays as it was.
            If Not .PickList(vData, "", "", "") Then
                Exit Sub
            End If
            ' "..." lets the user type a port beyond COM5, e.g. COM6; cancelling that keypad also
            ' leaves the setting untouched.
            If vData = "..." Then
                If frmANumKey.ShowInput2(vData, "COM6/COM7/...", "") = False Then
                    Exit Sub
                End If
            End If
            ' Picking the blank row stores an empty port, which later makes cmdSaveCMASxml_Click
            ' stop and ask for it.
            txtPort.Text = vData
            ' The port is kept in per-user application settings, not through goFC like the other
            ' three values.
            SaveSetting("BK3", "SYS", "UCardPort", txtPort.Text)
        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("fmUCardPay3_cmdPortNo_Click")
        Resume Next
    End Sub

    Private Sub cmdHostIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHostIP.Click
        Dim vNewValue As String
        Dim lsErrMsg As String
        On Error GoTo ErrorHandler
        lsErrMsg = ""
        vNewValue = ""
        ' Cancelling the keypad exits with nothing changed; the trimmed text is otherwise stored
        ' without any format check.
        If frmANumKey.ShowInput2(vNewValue, "請輸入伺服器的IP位址", "") = False Then Exit Sub
        vNewValue = Trim(vNewValue)

        ' The key name matches the [UCard_TCPHostIP] placeholder that cmdSaveCMASxml_Click
        ' replaces with txtHostIP.Text.
        If Not goFC.SetParamValue("UCard_TCPHostIP", vNewValue) Then
            lsErrMsg = "設定參數錯誤(UCard_TCPHostIP) "
            frmMsg.ShowMsg(lsErrMsg, "")
        Else
            mvHostIP = vNewValue
            txtHostIP.Text = mvHostIP
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("fmUCardPay3_cmdHostIP_Click")
        Resume Next
    End Sub

    Private Sub cmdTCPPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTCPPort.Click
        Dim vNewValue As String
        Dim lsErrMsg As String
        On Error GoTo ErrorHandler
        lsErrMsg = ""
        vNewValue = ""
        If frmANumKey.ShowInput2(vNewValue, "請輸入TCP連接埠號", "") = False Then Exit Sub
        vNewValue = Trim(vNewValue)

        ' Same flow as the host IP button; on failure the message names the parameter key and the
        ' text box keeps its old value.
        If Not goFC.SetParamValue("UCard_TCPPort", vNewValue) Then
            lsErrMsg = "設定參數錯誤(UCard_TCPPort) "
            frmMsg.ShowMsg(lsErrMsg, "")
        Else
            mvTCPPort = vNewValue
            txtTCPPort.Text = mvTCPPort
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("fmUCardPay3_cmdTCPPort_Click")
        Resume Next
    End Sub
    Private Sub cmdTMLocationID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTMLocationID.Click
        Dim vNewValue As String
        Dim lsErrMsg As String
        On Error GoTo ErrorHandler
        lsErrMsg = ""
        vNewValue = ""
        If frmANumKey.ShowInput2(vNewValue, "請輸入特店店號代碼", "") = False Then Exit Sub
        vNewValue = Trim(vNewValue)

        ' Stored under UCard_StoreID, the same name as the placeholder that fills TMLocationID in
        ' the generated file.
        If Not goFC.SetParamValue("UCard_StoreID", vNewValue) Then
            lsErrMsg = "設定參數錯誤(UCard_StoreID) "
            frmMsg.ShowMsg(lsErrMsg, "")
        Else
            txtTMLocationID.Text = vNewValue
            mvUCardStoreID = vNewValue
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("fmUCardPay2_cmdTMLocationID_Click")
        Resume Next
    End Sub
    ''' <summary>
    ''' Writes one fixed XML template, whichever sample name is passed, overwriting any existing
    ''' file as UTF-8. Bracketed tokens stay in the text for cmdSaveCMASxml_Click to replace.
    ''' [UCard_TCPHostIP] and [UCard_TCPPort] each appear three times, so one host and port serve
    ''' all three address pairs.
    ''' </summary>
    Private Sub GenICERINIxml(psFileName As String)
        Dim lsICER_INI As String
        Dim sr As System.IO.StreamWriter

        On Error GoTo ErrorHandler
        sr = New System.IO.StreamWriter(FSPath(psFileName), False, Encoding.UTF8)
        lsICER_INI = ""
        lsICER_INI = "<?xml version=" & QuotStrDQ("1.0") & " encoding=" & QuotStrDQ("UTF-8") & " standalone=" & QuotStrDQ("yes") & "?>"
        lsICER_INI = lsICER_INI & vbCrLf & "<TransXML>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <LogFlag>1</LogFlag>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <DLLVersion>2</DLLVersion>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <TCPIPTimeOut>10</TCPIPTimeOut>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <LogCnt>30</LogCnt>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ComPort>[UCardPort]</ComPort>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ECC_IP>[UCard_TCPHostIP]</ECC_IP>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ECC_Port>[UCard_TCPPort]</ECC_Port>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ICER_IP>[UCard_TCPHostIP]</ICER_IP>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ICER_Port>[UCard_TCPPort]</ICER_Port>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <CMAS_IP>[UCard_TCPHostIP]</CMAS_IP>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <CMAS_Port>[UCard_TCPPort]</CMAS_Port>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <TMLocationID>[UCard_StoreID]</TMLocationID>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <TMID>01</TMID>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <TMAgentNumber>0001</TMAgentNumber>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <LocationID>0</LocationID>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <NewLocationID>0</NewLocationID>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <SPID>0</SPID>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <NewSPID>0</NewSPID>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <Slot>11</Slot>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <BaudRate>115200</BaudRate>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <OpenCom>4</OpenCom>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <MustSettleDate>10</MustSettleDate>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ReaderMode>1</ReaderMode>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <BatchFlag>1</BatchFlag>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <OnlineFlag>1</OnlineFlag>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ICERDataFlag>1</ICERDataFlag>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <MessageHeader>99909020</MessageHeader>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <DLLMode>0</DLLMode>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <AutoLoadMode>1</AutoLoadMode>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <MaxALAmt>1000</MaxALAmt>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <Dev_Info>1122334455</Dev_Info>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <TCPIP_SSL>1</TCPIP_SSL>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <CMASAdviceVerify>0</CMASAdviceVerify>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <AutoSignOnPercnet>0</AutoSignOnPercnet>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <AutoLoadFunction>0</AutoLoadFunction>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <VerificationCode>0</VerificationCode>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ReSendReaderAVR>0</ReSendReaderAVR>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <XMLHeaderFlag>1</XMLHeaderFlag>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <FolderCreatFlag>1</FolderCreatFlag>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <BLCName>BLC02200A_121207.BIG</BLCName>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <CMASMode>1</CMASMode>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <POS_ID>0</POS_ID>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <AdditionalTcpipData>0</AdditionalTcpipData>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <PacketLenFlag>0</PacketLenFlag>"
        ' The certificate and key file name elements are written as empty elements split over two
        ' lines.
        lsICER_INI = lsICER_INI & vbCrLf & "  <CRT_FileName>"
        lsICER_INI = lsICER_INI & vbCrLf & "  </CRT_FileName>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <Key_FileName>"
        lsICER_INI = lsICER_INI & vbCrLf & "  </Key_FileName>"
        lsICER_INI = lsICER_INI & vbCrLf & "  <ICERFlowDebug>0</ICERFlowDebug>"
        lsICER_INI = lsICER_INI & vbCrLf & "</TransXML>"

        sr.WriteLine(lsICER_INI)
        sr.Close()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("GenICERINIxml")
        Resume Next
    End Sub
    Private Sub cmdSaveCMASxml_Click(sender As System.Object, e As System.EventArgs) Handles cmdSaveCMASxml.Click
        Dim lsResult As String, lsErrMsg As String
        Dim sr As System.IO.StreamReader, sw As System.IO.StreamWriter
        Dim lsICER_INIData As String
        Dim lsICER_INIFile As String, lsSampleINIFile As String

        On Error GoTo ErrorHandler
        ' The sample template is chosen by mvUCard_CMas, but the output file is ICERINI.xml in
        ' both cases.
        If mvUCard_CMas = "Y" Then
            lsSampleINIFile = "D:\UDongle2\CMASINI_Sample.txt"
        Else
            lsSampleINIFile = "D:\UDongle2\ICERINI_Sample.txt"
        End If

        ' A missing sample is generated first; DoEvents lets the UI update before the file is
        ' checked again.
        If FileExists(lsSampleINIFile) = False Then
            Call GenICERINIxml(lsSampleINIFile)
            DoEvents()
        End If

        ' The existence test is repeated because GenICERINIxml reports its errors through
        ' ErrorProc and returns normally, so the sample may still be absent.
        lsICER_INIFile = "D:\UDongle2\ICERINI.xml"

        '檢查樣本檔案是否存在
        If FileExists(lsSampleINIFile) = False Then
            lsErrMsg = "找不到參數檔樣本,無法產生參數檔"
            frmMsg.ShowMsg(lsErrMsg)
            Exit Sub
        End If

        ' Checks run in the order port, store ID, host IP, TCP port. Only the first empty box is
        ' reported, using its button caption in the prompt.
        If txtPort.Text = "" Then
            lsErrMsg = "請輸入" & cmdPortNo.Text
            frmMsg.ShowMsg(lsErrMsg)
            Exit Sub
        End If
        If txtTMLocationID.Text = "" Then
            lsErrMsg = "請輸入" & cmdTMLocationID.Text
            frmMsg.ShowMsg(lsErrMsg)
            Exit Sub
        End If
        If txtHostIP.Text = "" Then
            lsErrMsg = "請輸入" & cmdHostIP.Text
            frmMsg.ShowMsg(lsErrMsg)
            Exit Sub
        End If
        If txtTCPPort.Text = "" Then
            lsErrMsg = "請輸入" & cmdTCPPort.Text
            frmMsg.ShowMsg(lsErrMsg)
            Exit Sub
        End If
        ' 刪除原檔存檔
        If FileExists(lsICER_INIFile) Then Kill(lsICER_INIFile)
        ' The form stays disabled while the file is rebuilt. Any error goes to ErrorProc and
        ' resumes at the next statement, so the steps after it still run, including re-enabling
        ' the form.
        Me.Enabled = False
        lsICER_INIData = ""
        lsResult = ""
        sr = New StreamReader(FSPath(lsSampleINIFile), Encoding.UTF8)
        Do While sr.EndOfStream = False
            ' Each line gets CRLF appended, so the rebuilt text keeps the template's line layout
            ' before the placeholders are swapped.
            lsICER_INIData = lsICER_INIData & sr.ReadLine() & vbCrLf
        Loop
        sr.Close()
        ' USB maps to port 0. Any other choice drops its COM prefix, so "COM3" becomes
        ' "3".
        If txtPort.Text = "USB" Then
            lsICER_INIData = Replace(lsICER_INIData, "[UCardPort]", "0")
        Else
            ' UCase makes the prefix removal case-insensitive, so a typed "com6" also becomes "6".
            lsICER_INIData = Replace(lsICER_INIData, "[UCardPort]", Replace(UCase(txtPort.Text), "COM", ""))
        End If
        lsICER_INIData = Replace(lsICER_INIData, "[UCard_StoreID]", txtTMLocationID.Text)
        ' Replace changes every occurrence, so this single call fills the host address in all
        ' three IP elements.
        lsICER_INIData = Replace(lsICER_INIData, "[UCard_TCPHostIP]", txtHostIP.Text)
        lsICER_INIData = Replace(lsICER_INIData, "[UCard_TCPPort]", txtTCPPort.Text)

        sw = New System.IO.StreamWriter(FSPath(lsICER_INIFile), False, Encoding.UTF8)
        sw.WriteLine(lsICER_INIData)
        sw.Close()
        lsErrMsg = "已產生卡機參數檔:" & lsICER_INIFile
        frmMsg.ShowMsg(lsErrMsg)

        On Error Resume Next
        sr.Close()
        sw.Close()
        Me.Enabled = True
        Exit Sub
ErrorHandler:
        ErrorProc("cmdSaveCMASxml_Click")
        Resume Next
    End Sub

    Private Sub cmdReturnTxn_Click(sender As Object, e As EventArgs) Handles cmdReturnTxn.Click
        Dim vAmt As Object, lbLocked As Boolean, vDefAmt As Object

        On Error GoTo ErrorHandler
        ' The button and form are disabled for the whole flow; every exit path, including errors
        ' through Resume ExitProc, passes ExitProc to enable them again.
        cmdReturnTxn.Enabled = False
        Me.Enabled = False
        lbLocked = False
        vDefAmt = 200
        If frmNumKey.ShowInput(vAmt, "請輸入退款金額") = False Then GoTo ExitProc

        ' Val turns non-numeric input into 0, which the next check rejects. A fractional amount is
        ' rounded when passed to the Integer parameter, e.g. 12.5 becomes 12.
        vAmt = Val(vAmt)
        If vAmt = 0 Then
            frmMsg.ShowMsg("退款金額不可是零")
            GoTo ExitProc
        End If

        ' Amounts of 500 or more need an extra confirmation: 500 asks, 499 does not.
        If vAmt >= 500 Then
            vMsg = "退款金額超過500, 確定輸入正確嗎?"
            If frmSure.ShowMsg(vMsg) = False Then GoTo ExitProc
        End If

        vMsg = "退款金額:" & vAmt & vbCrLf
        vMsg = vMsg & "請注意:退貨交易完成後,不可以取消" & vbCrLf
        vMsg = vMsg & "是否要進行此交易?"
        If frmSure.ShowMsg(vMsg) = False Then GoTo ExitProc

        vMsg = "請將悠遊卡放在卡機上"
        frmMsg.ShowMsg(vMsg)
        WriteAPLog("UCard", "退款", "退款金額:" & vAmt)
        ' lbLocked chooses the locked-card message over the generic failure text.
        If UCard_ReturnTxn(vAmt, lbLocked) Then
            vMsg = "退款完成,將離開此畫面,重新扣款"
            frmMsg.ShowMsg(vMsg)
        Else
            If lbLocked Then
                vMsg = "此卡列入禁用名單，已鎖卡"
            Else
                vMsg = "退款失敗"
            End If
            frmMsg.ShowMsg(vMsg)
        End If
        ' The screen is hidden after any completed attempt, success or failure; only cancellations
        ' and errors leave it open.
        Me.Hide()

ExitProc:
        On Error Resume Next
        cmdReturnTxn.Enabled = True
        Me.Enabled = True
        Exit Sub
ErrorHandler:
        ErrorProc("fmUCardPay2_cmdReturnTxn_Click")
        Resume ExitProc
    End Sub
    ''' <summary>
    ''' Returns True only after a successful refund row is inserted. It returns False when the
    ''' request file cannot be written, when no result file appears, when the user stops retrying,
    ''' and after a lock or a nonzero ErrCode. lvTag marks the current step, so the ErrorProc label
    ''' shows where an error happened.
    ''' </summary>
    Public Function UCard_ReturnTxn(ByVal pvTxnAmt As Integer, ByRef pbLocked As Boolean) As Boolean
        Dim lsErrMsg As String, lnPos As Integer
        Dim lsTransSeq As Object
        Dim ludt_UCard_InData As udt_UCard_InData
        Dim ludt_UCard_OutData As udt_UCard_OutData
        Dim lvRetryCnt As Object
        Dim lvBeforeDTT As Object
        Dim lnParamCnt As Object
        Dim lvNewRNo As Object
        Dim lvUCardLogDT As Object
        Dim lvTag As Object

        On Error GoTo ErrorHandler
        UCard_ReturnTxn = False
        lsErrMsg = ""

        ' The sequence is fixed once from the start time as HHmmss and reused on every retry,
        ' while TxnTime and TxnDate are taken fresh on each pass.
        lsTransSeq = Format(Now, "HHmmss")
        lvRetryCnt = 0
        Do
            '*** 開始設定 UCard_InData
            ludt_UCard_InData.MessageType = "0200"
            ludt_UCard_InData.ProcessID = "620061"
            ludt_UCard_InData.TxnAmt = pvTxnAmt
            ludt_UCard_InData.TxnSeq = lsTransSeq
            ludt_UCard_InData.TxnTime = Format(Now, "HHmmss")
            ludt_UCard_InData.TxnDate = Format(Now, "yyyyMMdd")
            ludt_UCard_InData.BatchNO = mvUCard_BatchNo
            ludt_UCard_InData.HostSerialNo = mvHostSerialNo
            ' Keeps the last attempt's date and time as "yyyyMMdd HHmmss"; this string later fills
            ' TxnDateTime in the log row.
            lvUCardLogDT = ludt_UCard_InData.TxnDate & " " & ludt_UCard_InData.TxnTime
            WriteLog(gPOSID & " 開始退款:" & ludt_UCard_InData.TxnAmt)
            lvBeforeDTT = 0
            lnParamCnt = 0
            lvTag = "1.0"
            If WriteXMLFile(ludt_UCard_InData) = False Then Exit Function
            ' A running API process is not started again; the code waits one second and logs the
            ' fact before polling for its result.
            If IsProcessRunning(mvAPI_ExecFileName) Then
                Pause(1)
                DoEvents()
                vMsg = "API is running."
                WriteLog(gPOSID & " " & vMsg)
            Else
                StartDoc(mvAPI_ExecFile)
            End If

            lvTag = "2.0"
            ' Polls up to 280 times at 0.5 seconds, about 140 seconds in all, for the result file,
            ' and stops early once the file exists.
            For lnPos = 1 To 280
                If FileExists(mvFileName_RESCHK) Then
                    Exit For
                End If
                Pause(0.5)
                DoEvents()
            Next
            If FileExists(mvFileName_RESCHK) = False Then
                Exit Function
            End If
            ReadXMLFile(ludt_UCard_OutData)
            lvTag = "3.0"
            ' Either retry flag repeats the request. Three retries each show the error message; on
            ' the fourth retry result the user is asked, and a yes resets the count for three
            ' more.
            If ludt_UCard_OutData.RetryFlag = True Or ludt_UCard_OutData.RetryFlag2 = True Then
                If lvRetryCnt = 3 Then
                    vMsg = "重試已三次,若再度執行此交易,將視為不同交易,是否要再試一次?"
                    If frmSure.ShowMsg(vMsg) = False Then
                        Exit Function
                    Else
                        lvRetryCnt = 0
                    End If
                Else
                    frmMsg.ShowMsg(ludt_UCard_OutData.ErrMsg)
                    lvRetryCnt = lvRetryCnt + 1
                End If
            Else
                Exit Do
            End If
        Loop

        ' A nonzero ErrCode is shown here before either branch below, so a lock also shows the
        ' reader's message.
        If ludt_UCard_OutData.ErrCode <> "0" Then
            frmMsg.ShowMsg(ludt_UCard_OutData.ErrMsg)
        End If

        lvTag = "4.0"
        ' A non-empty lock log is recorded as a lock row with zero sequence, amount and balance.
        ' The ErrCode goes into AddAmtLog, and the function still returns False.
        If ludt_UCard_OutData.LockCardLog <> "" Then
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
            vSQL = vSQL & QuotStr(gStoreID) & ", "
            vSQL = vSQL & QuotDate(gOPDate) & ", "
            vSQL = vSQL & "  '鎖卡' , "
            vSQL = vSQL & QuotStr(ludt_UCard_OutData.CardNo) & ", "
            vSQL = vSQL & QuotStr(ludt_UCard_OutData.DeviceID) & ", "
            vSQL = vSQL & " 0 , "
            vSQL = vSQL & " 0 , "
            vSQL = vSQL & " 0 , "
            vSQL = vSQL & QuotStr(lvUCardLogDT) & ", "
            vSQL = vSQL & "  '' , "
            vSQL = vSQL & QuotStr(ludt_UCard_OutData.LockCardLog) & ", "
            vSQL = vSQL & QuotStr(ludt_UCard_OutData.ErrCode) & " , "
            vSQL = vSQL & QuotStr(gPOSID) & ", "
            vSQL = vSQL & QuotStr(gUserID) & ", "
            vSQL = vSQL & QuotStr(mvUCard_BatchNo) & ", "
            vSQL = vSQL & gGetDate & ") "
            goFC.Execute(vSQL)
            ' NewRNo takes the new row number only while it is 0, so a value already set is not
            ' overwritten.
            lvNewRNo = goFC.GetNewRNo()
            If NewRNo = 0 Then NewRNo = lvNewRNo
        Else
            lvTag = "5.0"
            ' Without a lock log, any nonzero ErrCode ends here, and no refund row is written.
            If ludt_UCard_OutData.ErrCode <> "0" Then Exit Function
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
            vSQL = vSQL & QuotStr(gStoreID) & ", "
            vSQL = vSQL & QuotDate(gOPDate) & ", "
            vSQL = vSQL & "  '退款' , "
            vSQL = vSQL & QuotStr(ludt_UCard_OutData.CardNo) & ", "
            vSQL = vSQL & QuotStr(ludt_UCard_OutData.DeviceID) & ", "
            ' Val turns missing or non-numeric reader values into 0 instead of breaking the SQL.
            vSQL = vSQL & Val(ludt_UCard_OutData.TxnSeq) & ", "
            vSQL = vSQL & Val(ludt_UCard_OutData.TxnAmt) & ", "
            vSQL = vSQL & Val(ludt_UCard_OutData.Balance) & ", "
            vSQL = vSQL & QuotStr(lvUCardLogDT) & ", "
            vSQL = vSQL & "  '' , "
            vSQL = vSQL & QuotStr(ludt_UCard_OutData.CardLog) & ", "
            vSQL = vSQL & " '', "
            vSQL = vSQL & QuotStr(gPOSID) & ", "
            ' In CMAS mode the UserID column holds the reader's RPN rather than the signed-in
            ' user.
            If mvUCard_CMas = "Y" Then
                vSQL = vSQL & QuotStr(ludt_UCard_OutData.RPN) & ", "
            Else
                vSQL = vSQL & QuotStr(gUserID) & ", "
            End If
            vSQL = vSQL & QuotStr(mvUCard_BatchNo) & ", "
            vSQL = vSQL & gGetDate & ") "
            goFC.Execute(vSQL)
            lvNewRNo = goFC.GetNewRNo()
            If NewRNo = 0 Then NewRNo = lvNewRNo
            vMsg = "已沖正退款"
            ' The before balance, amount and after balance all come from the reader's result, not
            ' from the amount typed in.
            vMsg = vMsg & vbCrLf & "退款前餘額:" & ludt_UCard_OutData.BeforeAmt
            vMsg = vMsg & vbCrLf & "退款金額:" & ludt_UCard_OutData.TxnAmt
            vMsg = vMsg & vbCrLf & "退款後餘額:" & ludt_UCard_OutData.Balance
            frmMsg.ShowMsg(vMsg)
            WriteLog(gPOSID & " 退款完成,餘額:" & ludt_UCard_OutData.Balance)
            UCard_ReturnTxn = True
        End If

        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("fmUCardPay3_UCard_ReturnTxnTag=" & lvTag)
        Resume Next
    End Function
End Class
