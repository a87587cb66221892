Option Explicit On
' fmEDC: the credit-card / e-ticket terminal (EDC) dialog.
' The terminal is a device. This form drives it through files and the terminal program
' C:\EDC\EDC.exe (a stand-in console program in stubs/ plays the terminal); all paths go through
' bmBase.FSPath.
'
' File protocol (text, UTF-8, one line each, fields separated by ","):
'   Request  C:\EDC\IN.txt   ReqID,TxnType,Amount,CheckNo,EDCType
'       ReqID    yyyyMMddHHmmss of the request; the answer must carry the same ReqID
'       TxnType  CREDIT | TICKET_U (悠遊卡) | TICKET_Y (一卡通) | TICKET_A (愛金卡) | ECTICKET | ECPAY
'       Amount   whole amount, no separators (e.g. 350)
'       CheckNo  check number if known, else the POS ID
'       EDCType  the terminal type of registry AP7\IP\EDC_Type (e.g. 聯信電票)
'   Answer   C:\EDC\OUT.txt  ReqID,RespCode,AuthCode,CardNo,ECardType,Message
'       RespCode "00" = approved, anything else = declined (Message says why)
'       AuthCode approval code; CardNo masked card number (e.g. 4311********1234)
'       ECardType e-ticket card kind (ECC, IPASS, ICASH ...) or empty for credit cards
'   The form deletes OUT.txt, writes IN.txt, starts C:\EDC\EDC.exe and polls OUT.txt until a line
'   with its ReqID appears or the time-out (registry AP7\IP\EDC_TimeOut seconds, default 60) passes;
'   the terminal program should write OUT.txt in one go (write a temp file and rename it).
Public Class fmEDC
    Inherits System.Windows.Forms.Form

    Public Enum EXT_TxnType
        CreditCard = 0
        Ticket_U = 1
        Ticket_Y = 2
        Ticket_A = 3
        ECTicket = 4
        ECPay = 5
    End Enum

    ''' <summary>Result of one terminal transaction as the checkout reads it.</summary>
    Public Class UDT_EDCData_EXT
        Public ErrorMsg As String = ""
        Public SlipInfo As String = ""
        Public TK_ECardType As String = ""
        Public VCardLog_RNo As String = ""
    End Class

    Const EDC_DIR As String = "C:\EDC"
    Const EDC_EXE As String = "C:\EDC\EDC.exe"

    Friend WithEvents lblMsg As Label
    Friend WithEvents cmdCancel As Button
    Private mbCancel As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lblMsg = New Label
        cmdCancel = New Button
        With lblMsg
            .Location = New Point(12, 12) : .Size = New Size(396, 110)
            .Font = New Font("新細明體", 14) : .TextAlign = ContentAlignment.MiddleCenter
        End With
        With cmdCancel
            .Location = New Point(150, 130) : .Size = New Size(120, 40)
            .Text = "取消" : .Font = New Font("新細明體", 12)
        End With
        Me.ClientSize = New Size(420, 182)
        Me.Controls.Add(lblMsg)
        Me.Controls.Add(cmdCancel)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "EDC"
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        mbCancel = True
    End Sub

    ''' <summary>
    ''' Credit card / e-ticket / e-payment through the terminal. puData is always replaced by a new
    ''' result: on False ErrorMsg says why; on True VCardLog_RNo is the VCARDLOG row written (its
    ''' RefCheckNo holds gPOSID until the checkout puts the check number in).
    ''' </summary>
    Public Function ProcEDC_EXT(ByVal psEDCType As String, ByVal peTxnType As EXT_TxnType, ByVal pdAmt As Decimal, ByRef puData As UDT_EDCData_EXT) As Boolean
        On Error GoTo L1
        Dim lsTxn As String, lsAns() As String
        Dim loLog As VCardLog

        ProcEDC_EXT = False
        puData = New UDT_EDCData_EXT
        lsTxn = TxnCode(peTxnType)

        If Not CallEDC(psEDCType, lsTxn, pdAmt, bmBK3.gPOSID, lsAns, puData.ErrorMsg) Then GoTo L0

        puData.TK_ECardType = lsAns(4)
        puData.SlipInfo = psEDCType & "|" & lsTxn & "|" & lsAns(3) & "|" & lsAns(2) & "|" & Format(Now, "yyyy/MM/dd HH:mm:ss")

        loLog = New VCardLog
        loLog.TxnType = lsTxn
        loLog.CardNo = lsAns(3)
        loLog.TxnAmt = pdAmt
        loLog.TxnPoint = 0
        loLog.RefCheckNo = bmBK3.gPOSID
        loLog.TxnDate = bmBK3.gOPDate
        loLog.TxnDept = bmBK3.gStoreID
        loLog.POSID = bmBK3.gPOSID
        loLog.UserID = bmBase.gUserID
        loLog.Remark = psEDCType & "/" & lsAns(2) & IIf(lsAns(4) <> "", "/" & lsAns(4), "")
        If loLog.AddNew(FitsDB.goFC) = False Then
            ' The terminal has charged the card, so the sale goes on; only the log row is missing.
            bmBase.WriteLog("fmEDC: 寫入VCardLog失敗 " & lsTxn & "/" & pdAmt & "/" & lsAns(2))
        Else
            puData.VCardLog_RNo = CStr(loLog.RNo)
        End If
        ProcEDC_EXT = True
L0:
        Exit Function
L1:     ErrorProc("fmEDC_ProcEDC_EXT")
        puData.ErrorMsg = Err.Description
        Resume L0
    End Function

    ''' <summary>
    ''' Credit-card authorisation on the other terminal types. On True psCardNo is the masked card
    ''' number; on False psErrCode holds the terminal's answer code (or TIMEOUT / CANCEL).
    ''' </summary>
    Public Function ProcCardPay(ByVal psEDCType As String, ByVal pdAmt As Decimal, ByRef psCardNo As String, ByVal psCheckNo As String, ByRef psErrCode As String) As Boolean
        On Error GoTo L1
        Dim lsAns() As String, lsErr As String = ""

        ProcCardPay = False
        If psCheckNo = "" Then psCheckNo = bmBK3.gPOSID
        If Not CallEDC(psEDCType, "CREDIT", pdAmt, psCheckNo, lsAns, lsErr) Then
            If lsAns IsNot Nothing Then psErrCode = lsAns(1) Else psErrCode = lsErr
            GoTo L0
        End If
        psCardNo = lsAns(3)
        psErrCode = ""
        ProcCardPay = True
L0:
        Exit Function
L1:     ErrorProc("fmEDC_ProcCardPay")
        psErrCode = Err.Description
        Resume L0
    End Function

    Private Function TxnCode(ByVal peTxnType As EXT_TxnType) As String
        Select Case peTxnType
            Case EXT_TxnType.Ticket_U : Return "TICKET_U"
            Case EXT_TxnType.Ticket_Y : Return "TICKET_Y"
            Case EXT_TxnType.Ticket_A : Return "TICKET_A"
            Case EXT_TxnType.ECTicket : Return "ECTICKET"
            Case EXT_TxnType.ECPay : Return "ECPAY"
            Case Else : Return "CREDIT"
        End Select
    End Function

    ''' <summary>
    ''' One request/answer round with the terminal program. True only for RespCode "00"; then
    ''' pAns holds the six answer fields. On a decline pAns is filled too and psErr is the message.
    ''' </summary>
    Private Function CallEDC(ByVal psEDCType As String, ByVal psTxn As String, ByVal pdAmt As Decimal, ByVal psCheckNo As String, ByRef pAns() As String, ByRef psErr As String) As Boolean
        On Error GoTo L1
        Dim lsIn As String, lsOut As String, lsReq As String, lsLine As String
        Dim ldEnd As Date, liTimeOut As Integer

        CallEDC = False
        pAns = Nothing
        lsIn = bmBase.FSPath(EDC_DIR & "\IN.txt")
        lsOut = bmBase.FSPath(EDC_DIR & "\OUT.txt")
        liTimeOut = Val(GetSetting("AP7", "IP", "EDC_TimeOut", "60"))
        If liTimeOut <= 0 Then liTimeOut = 60

        IO.Directory.CreateDirectory(bmBase.FSPath(EDC_DIR))
        If IO.File.Exists(lsOut) Then IO.File.Delete(lsOut)
        lsReq = Format(Now, "yyyyMMddHHmmss")
        IO.File.WriteAllText(lsIn, lsReq & "," & psTxn & "," & Format(pdAmt, "0") & "," & psCheckNo & "," & psEDCType & vbCrLf, New System.Text.UTF8Encoding(False))
        bmBase.WriteLog("fmEDC IN:" & lsReq & "," & psTxn & "," & pdAmt & "," & psCheckNo)

        mbCancel = False
        lblMsg.Text = psEDCType & vbCrLf & _T("請刷卡/感應卡片") & vbCrLf & _T("金額") & ": " & Format(pdAmt, "#,##0")
        Me.Show()
        bmBase.DoEvents()
        bmBase.StartProg(EDC_EXE, "", 0)

        ldEnd = Now.AddSeconds(liTimeOut)
        lsLine = ""
        Do While Now < ldEnd And Not mbCancel
            If IO.File.Exists(lsOut) Then
                lsLine = ReadAnswer(lsOut)
                If Split(lsLine, ",")(0) = lsReq Then Exit Do
                lsLine = ""
            End If
            bmBase.Pause(0.2)
            bmBase.DoEvents()
        Loop
        Me.Hide()

        If lsLine = "" Then
            If mbCancel Then psErr = "CANCEL" Else psErr = "TIMEOUT"
            psErr = psErr & " " & _T("刷卡機無回應")
            bmBase.WriteLog("fmEDC OUT:" & psErr)
            GoTo L0
        End If
        bmBase.WriteLog("fmEDC OUT:" & lsLine)
        pAns = Split(lsLine, ",", 6)
        If UBound(pAns) < 5 Then ReDim Preserve pAns(5)
        If pAns(1) <> "00" Then
            psErr = pAns(1) & " " & pAns(5)
            GoTo L0
        End If
        CallEDC = True
L0:
        Exit Function
L1:     ErrorProc("fmEDC_CallEDC")
        psErr = Err.Description
        Me.Hide()
        Resume L0
    End Function

    Private Function ReadAnswer(ByVal psFile As String) As String
        ' The terminal may still hold the file open; then the next poll tries again.
        Try
            Return Trim(Replace(Replace(IO.File.ReadAllText(psFile, System.Text.Encoding.UTF8), vbCr, ""), vbLf, ""))
        Catch
            Return ""
        End Try
    End Function

End Class
