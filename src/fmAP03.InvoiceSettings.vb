' Sets up the form's invoice printing at load time. It reads the printer type, printer port and
' invoice numbers from the BK3 registry settings. When gvInvE is "Y", it runs a chain of checks on
' the invoice data folder, the number range and its backup; any failure turns printing off through
' mvPrintInvoice and jumps to ExitSub. Otherwise it loads goFC parameters, may ask for the next
' number once per operation date, checks the printer, picks the AP7 module or not, shows the
' invoice controls and starts InvPost once per date. Runtime errors go to ErrHand, which logs them
' and carries on.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    '發票相關
    '===================================

    Private Sub initInvSetting()
        On Error GoTo ErrHand
        Dim X As Object
        Dim vMaxInvNo As String
        Dim vNextInvNo As String
        Dim vInputNo As String
        Dim vInvPrintType As String
        Dim vInvPrintPort As String
        Dim vInvE_AP7 As String
        Dim vDailyCheck_InvE As String
        Dim vRollPoint As Integer
        Dim vMsg As String

        vMsg = ""
        vInvE_AP7 = ""
        ' The controls stay hidden on every early exit and are only shown near the end, once all
        ' checks have passed.
        chkPrintInv.Visible = False
        cmdInvSet.Visible = False
        lblInvBNo.Visible = False
        lblNextInvNo.Visible = False
        mvPrintInvoice = GetSetting("BK3", "IP", "PrintInvoice", "")

        vInvPrintType = GetSetting("BK3", "IP", "InvPrintType", "")
        vInvPrintPort = GetSetting("BK3", "IP", "InvPrintPort", "")
        ' Without both a printer type and a port, printing is left off ("") and nothing else is
        ' set up.
        If vInvPrintType = "" Or vInvPrintPort = "" Then
            mvPrintInvoice = ""
            Exit Sub
        End If

        vNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
        '檢查字軌取號
        If gvInvE = "Y" Then
            '檢查字軌取號
            Call Create_InvE()
            ClearFile(gWorkDir & "\InvPost.log", 4096)
            ClearFile(gWorkDir & "\InvPost.err", 4096)

            mvInvE_Dir = GetSetting("BK3", "IP", "InvE_Dir", "")
            mvInvE_BakDir = GetSetting("BK3", "IP", "InvE_BakDir", "")
            If mvInvE_Dir = "" Then
                vMsg = _T("未設定發票資料路徑,無法開立發票", "")
                mvPrintInvoice = "N"
                Call SaveSetting("BK3", "IP", "PrintInvoice", "N")
                frmMsg.ShowMsg(vMsg, "", False)
                Call WriteLog("initInvSetting:" & vMsg)
                GoTo ExitSub
            End If
            If DirExists(mvInvE_Dir) = False Then
                vMsg = _T("發票資料路徑不存在,無法開立發票", "")
                mvPrintInvoice = "N"
                Call SaveSetting("BK3", "IP", "PrintInvoice", "N")
                frmMsg.ShowMsg(vMsg, "", False)
                Call WriteLog("initInvSetting:" & vMsg)
                GoTo ExitSub
            End If
            ' Unlike the folder checks above, this failure keeps PrintInvoice as saved but blanks
            ' the saved next number, so the later empty-number path reports it; the red title is
            ' the visible sign.
            If CheckINVTerm(mvInvE_Dir) = False Then
                mvPrintInvoice = "N"
                Call WriteLog("CheckINVTerm Fail")
                Call SaveSetting("BK3", "IP", "NextInvNo", "")
                lblTitle.BackColor = Color.Red
                GoTo ExitSub
            End If

            vMaxInvNo = GetSetting("BK3", "IP", "MaxInvNo", "")
            vNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
            '主程式一開始就先檢查
            If CheckInvBackupData(mvInvE_Dir) = False Then
                mvPrintInvoice = "N"
                Call WriteLog("CheckInvBackupData Fail")
                Call SaveSetting("BK3", "IP", "NextInvNo", "")
                lblTitle.BackColor = Color.Red
                GoTo ExitSub
            End If

            ' A maximum number whose length differs from FGTMP_ItemNote, including an empty one,
            ' counts as no range fetched yet.
            If Len(vMaxInvNo) <> FGTMP_ItemNote Then
                vMsg = "尚未取得發票區間號碼"
                mvPrintInvoice = "N"
                Call SaveSetting("BK3", "IP", "PrintInvoice", "N")
                Call WriteLog("InitForm:" & vMsg)
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitSub
            End If
            ' The first two characters are the prefix: for example "AB00000123" against
            ' "AB00000150" passes, while "AC…" would stop here.
            If LeftFS(vNextInvNo, 2) <> LeftFS(vMaxInvNo, 2) Then
                vMsg = "發票字軌不合:本機(" & LeftFS(vNextInvNo, 2) & ")，reg(" & LeftFS(vMaxInvNo, 2) & ")"
                mvPrintInvoice = "N"
                Call SaveSetting("BK3", "IP", "PrintInvoice", "N")
                Call WriteLog("InitForm:" & vMsg)
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitSub
            End If
            ' Only the part from the third character on is compared as a number, so 123 against
            ' 150 passes and 151 would be past the range.
            If ValFS(Mid(vNextInvNo, 3)) > ValFS(Mid(vMaxInvNo, 3)) Then
                vMsg = "下一張發票號碼:" & vNextInvNo & vbCrLf & "超出取號最大號:" & vMaxInvNo
                mvPrintInvoice = "N"
                Call SaveSetting("BK3", "IP", "PrintInvoice", "N")
                Call WriteLog("InitForm:" & vMsg)
                frmMsg.ShowMsg(vMsg, "", False)
                GoTo ExitSub
            End If
            ' X receives the date the clashing number was issued, for the message; here printing
            ' is set to "" and the registry is left unchanged.
            If CheckNextNoDup(vNextInvNo, X) = True Then
                vMsg = "下一張發票號碼重覆!! 無法開立發票!!"
                vMsg &= vbCrLf & "號碼:" & vNextInvNo & ", 開立日期:" & X
                frmMsg.ShowMsg(vMsg, "", False)
                mvPrintInvoice = ""
                GoTo ExitSub
            End If
            Call CheckInvE_Next()
            Call CheckUnSendInv(mvInvE_Dir & "\ADD")
            Call CheckSendInvERR(mvInvE_Dir & "\ERR")
        End If

        ' A parameter that cannot be read becomes blank, and UCase makes a lowercase "y" count as
        ' "Y".
        If Not goFC.GetParamValue("InvNoPrintAmt0", mvInvNoPrintAmt0) Then mvInvNoPrintAmt0 = ""
        mvInvNoPrintAmt0 = UCase(mvInvNoPrintAmt0)
        If Not goFC.GetParamValue("NoInvPayType", mvNoInvPayType) Then mvNoInvPayType = ""
        If Not goFC.GetParamValue("InvLoginCheck", mvInvLoginCheck) Then mvInvLoginCheck = ""
        mvInvLoginCheck = UCase(mvInvLoginCheck)
        If mvInvLoginCheck = "Y" And gvInvE = "" Then
            '處理當天的字軌有使用其他號碼時,需問管理員, 以確認系統有自動忽略後面沒有使用的號碼
            If CheckIDE() = True Then Call SaveSetting("BK3", "IP", "DailyInvCheck", "")
            ' Runs once per operation date; when CheckIDE is true the stamp is cleared first, so
            ' the prompt appears on every start.
            If GetSetting("BK3", "IP", "DailyInvCheck", "") <> gOPDate Then
LoginCheck:
                ' Both the input and the confirmation loop back on cancel, so the only way on is
                ' to enter a number and confirm it.
                If frmANumKey.ShowInput2(vInputNo, "", "") = False Then GoTo LoginCheck
                vMsg = _T("確定將下一張發票號碼設定為:", "") & vInputNo
                If frmSure.ShowMsg(vMsg, "", True) = False Then GoTo LoginCheck
                Call SaveSetting("BK3", "IP", "NextInvNo", vInputNo)
                Call SaveSetting("BK3", "IP", "DailyInvCheck", gOPDate)
            End If
        End If

        '==========下一個發票處理=================
        Select Case vInvPrintType
            Case "RP420"
                ' A True result hides the alert; otherwise vRollPoint holds a count, and only
                ' fewer than 10 sheets (for example 7) is shown.
                If CheckINVRollEnd(vRollPoint) = True Then
                    lblInvAlert.Text = ""
                    lblInvAlert.Visible = False
                Else
                    If vRollPoint < 10 Then
                        vMsg = "發票紙卷還剩" & CStr(vRollPoint) & "張"
                        lblInvAlert.Text = vMsg
                        lblInvAlert.Visible = True
                    Else
                        lblInvAlert.Text = ""
                        lblInvAlert.Visible = False
                    End If
                End If

                ' The status check only runs for serial ports whose name starts with "COM"; a
                ' failure only warns and does not turn printing off.
                If LeftFS(vInvPrintPort, 3) = "COM" Then
                    If CheckINVPrint(vInvPrintType, vInvPrintPort) = False Then
                        vMsg = "發票機無法連線" & vbCrLf
                        vMsg = vMsg & "紙卷位置不正常或其它狀態錯誤"
                        vMsg = vMsg & "請把發票機關機重開"
                        frmMsg.ShowMsg(vMsg, "", False)
                    End If
                End If
            Case "T70E2"
                If LeftFS(vInvPrintPort, 3) = "COM" Then
                    If CheckINVPrint(vInvPrintType, vInvPrintPort) = False Then
                        vMsg = "發票機無法連線" & vbCrLf
                        vMsg = vMsg & "紙卷位置不正常或其它狀態錯誤"
                        vMsg = vMsg & "請把發票機關機重開"
                        frmMsg.ShowMsg(vMsg, "", False)
                    End If
                End If
        End Select
        ' Re-read so that a number saved by the daily prompt above is the one shown and checked.
        vNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
        If vNextInvNo = "" Then
            If gvInvE = "Y" Then
                vMsg = "發票號碼已用完, 需取下一批號碼使用"
            Else
                vMsg = "沒有設下一張發票號碼, 無法開立發票"
            End If
            mvPrintInvoice = ""
            frmMsg.ShowMsg(vMsg, "", False)
            GoTo ExitSub
        End If

        vMsg = _T("下一張發票號:", "") & vNextInvNo
        If gvInvE <> "" Then
            ' Remaining sheets include both ends: with max …150 and next …123 this gives 150 - 123
            ' + 1 = 28.
            vMsg = vMsg & " 本批剩餘張數:" & ValFS(Mid(vMaxInvNo, 3)) - ValFS(Mid(vNextInvNo, 3)) + 1
        End If
        lblMsg.Text = vMsg

        '顯示是否使用AP7發票
        '=============================
        vInvE_AP7 = GetSetting("AP7", "IP", "InvE_AP7", "")
        If vInvE_AP7 = "Y" Then
            mbInvE_AP7 = True
        Else
            mbInvE_AP7 = False
        End If
        ' On a machine with no server ID, or under the "AP" menu title, a T70E2 printer forces AP7
        ' on and saves that choice for later starts.
        If gsServerID = "" Or gIDMENUTitle = "AP" Then
            If vInvPrintType = "T70E2" Then
                mbInvE_AP7 = True
                Call SaveSetting("AP7", "IP", "InvE_AP7", "Y")
            End If
        End If
        If mbInvE_AP7 Then
            moInvPrn = New InvPrinter
            ' T70E2 is the only type AP7 handles; any other type shows a message and falls back to
            ' the BKInvoice path.
            Select Case vInvPrintType
                Case "T70E2"
                    setInvPrinter(vInvPrintType, vInvPrintPort, moInvPrn)
                Case Else
                    vMsg = "AP7模式不支援此型別:" & vInvPrintType & vbCrLf
                    vMsg = vMsg & "改用BKInvoice模組處理"
                    frmMsg.ShowMsg(vMsg, "", False)
                    mbInvE_AP7 = False
            End Select
        End If
        If mbInvE_AP7 Then
            Call WriteLog("=>" & _T("[使用AP7發票模組]", ""))
        End If

        vMsg = ""
        chkPrintInv.Visible = True
        cmdInvBNo.Visible = True
        cmdInvSet.Visible = True
        lblInvBNo.Visible = True
        lblNextInvNo.Visible = True
        lblNextInvNo.Text = vNextInvNo

        ' A forced invoice setting locks the checkbox, so its state comes only from mvPrintInvoice
        ' below.
        If GetSetting("BK3", "IP", "chkForceInvoice", "") = "Y" Then
            chkPrintInv.Enabled = False
        End If
        If mvPrintInvoice = "Y" Then
            chkPrintInv.Checked = True
        Else
            chkPrintInv.Checked = False
        End If

        Dim vNextOPDate As Date
        Dim vTmpNo As String
        Dim vMaxNo As String
        ' On the first day of an odd month, vNextOPDate is set to the day before (1 March gives
        ' the last day of February). If that day's highest invoice number has the same prefix as
        ' the next number, a warning is shown that the new period's numbers may not be set.
        If Day(gOPDate) = 1 Then
            If Month(gOPDate) Mod 2 = 1 Then
                vNextOPDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, CVDate(gOPDate))
                vTmpNo = LeftFS(vNextInvNo, 2)
                vMaxNo = ""
                vSQL = "Select max(invno) as MaxNo "
                vSQL = vSQL & " from invoice"
                vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(vNextOPDate)
                With goFC.Execute(vSQL, 0)
                    ' Appending "" turns a Null MAX, when there are no rows for that date, into an
                    ' empty string.
                    If Not (.EOF) Then vMaxNo = LeftFS(CStr(!MaxNo & ""), 2)
                End With
                If vTmpNo = vMaxNo Then
                    vMsg = _T("發票字軌檢查..", "") & vbCrLf
                    vMsg = vMsg & _T("使用號碼與上月同字軌!", "") & vbCrLf
                    vMsg = vMsg & _T("確定本月份新的發票號碼已設定!", "")
                    frmMsg.ShowMsg(vMsg, "", False)
                End If
            End If
        End If

        '檢查字軌取號補傳資料
        '======================================
        If gvInvE = "Y" Then
            vDailyCheck_InvE = GetSetting("BK3", "IP", "DailyCheck_InvE", "")
            Call WriteLog("DailyCheckInvE=>" & vDailyCheck_InvE)
            ' Once per operation date; InvPost.exe is started with "DU" only when an earlier date
            ' was stored, so the very first run just records the date.
            If vDailyCheck_InvE <> gOPDate Then
                If vDailyCheck_InvE <> "" Then
                    Call WriteLog("作廢發票上傳InvPost DU=>" & App.Path)
                    Call StartProg("InvPost.exe", "DU", 0)
                End If
                Call SaveSetting("BK3", "IP", "DailyCheck_InvE", gOPDate)
            End If
        End If

ExitSub:
        ' Errors during exit are ignored so cleanup never loops back into ErrHand.
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_initInvSetting")
        ' Execution continues with the statement after the failing one, so one failing step does
        ' not stop the rest of the setup.
        Resume Next
    End Sub

End Class
