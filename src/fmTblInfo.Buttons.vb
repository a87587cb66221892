' Runs the table-status form's periodic timer and its button handlers. Each Timer1 tick raises
' miAutoRefreshCount. When it reaches mvAutoRefreshTime, the tick redraws the layout through
' DispTblInfo, syncs the business date, polls PO_H for pending orders and checks for a
' kitchen-print error file. On every tick a running message can also scroll through lblMsg. Most
' buttons call DispTblInfo(miAreaNo, False) after their dialog so the layout shows the change, and
' each handler sends errors to ErrHandler2, which logs them and leaves through the shared
' ErrHandler exit.
Imports C1.Win.C1Command
Imports ADODB

Partial Public Class fmTblInfo
    Inherits System.Windows.Forms.Form

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        On Error GoTo ErrHandler2
        Dim msg As String, file As String
        Dim vOPDate
        Dim runMsg As String, vText As String
        ' Keeps its value across ticks and goes back to 0 at 300, so the running-message file is
        ' reread on ticks 0, 300, 600 and so on.
        Static iCount As Integer

        lblMode.Text = Format(Now, "HH:mm:ss")
        ' The timer is off while the tick runs, so the modal dialog and Pause below cannot
        ' re-enter this handler; ErrHandler turns it back on at every exit.
        Timer1.Enabled = False
        miAutoRefreshCount += 1

        ' With mvAutoRefreshTime = 10 the heavy refresh runs on every tenth tick, and the counter
        ' then restarts from 0.
        If miAutoRefreshCount >= mvAutoRefreshTime Then
            miAutoRefreshCount = 0
            DispTblInfo(miAreaNo, False)

            ' Only an OPDATE value that differs from gOPDate and parses as a date is taken;
            ' gvNoByDate then gets its yyyyMMdd form, which names the kitchen error file below.
            If goFC.GetParamValue("OPDATE", vOPDate) Then
                If gOPDate <> vOPDate Then
                    If IsDate(vOPDate) Then
                        WriteLog(gPOSID & _T("營業日調整TS", "") & gOPDate & "=>" & vOPDate)
                        WriteAPLog(App.EXEName, "營業日調整TS", gOPDate & "=>" & vOPDate, Nothing)

                        gOPDate = vOPDate
                        gvNoByDate = FormatFS(vOPDate, "yyyyMMdd")
                        lblDate.Text = gOPDate
                    End If
                End If
            End If

            ' Finds orders shipping on the business date, or on or after it when msNoCheckShipDate
            ' is "Y", that are not of type '1' or 'HP' and not picked up or cancelled. Any row
            ' shows cmdPOQuery and plays NewPO.wav if it exists.
            If mvShowMPOStatus = "Y" Then
                vSQL = "Select OrderNo, Status, Amt, Remark  "
                vSQL += " From PO_H"
                If msNoCheckShipDate = "Y" Then
                    vSQL += " Where ShipDate >= " & goFC.QuotDate(gOPDate)
                Else
                    vSQL += " Where ShipDate = " & goFC.QuotDate(gOPDate)
                End If
                vSQL += "   And OrderType <> '1' "
                vSQL += "   And OrderType <> 'HP' "
                vSQL += "   And Status <> '已取貨' "
                vSQL += "   And Status <> '已取消' "
                vSQL += "   And Status <> '取消' "
                vSQL += " Order By OrderNo "
                With goFC.Execute(vSQL)
                    If Not .EOF Then
                        cmdPOQuery.Visible = True
                        Call .Close()
                        If FileExists(App.Path & "\..\DAT\NewPO.wav") Then
                            My.Computer.Audio.Play(App.Path & "\..\DAT\NewPO.wav")
                        End If
                        ' For LY9 apps the order-control dialog opens by itself unless the
                        ' POControlOFF setting is "Y". Cancelling it jumps to ErrHandler, which
                        ' skips the kitchen-file check and the marquee for this tick.
                        If LeftFS(gvCustApp, 3) = "LY9" Then
                            Dim ShowOrder As String
                            If GetSetting("AP7", "WS", "POControlOFF", "") = "Y" Then
                                ShowOrder = "Y"
                            Else
                                ShowOrder = "N"
                            End If

                            If ShowOrder <> "Y" Then
                                If Not fmPOControl.ShowForm(True) Then
                                    GoTo ErrHandler
                                End If
                                Call AddOrder_PO(fmPOControl.OrderNo, fmPOControl.Table)
                                Call DoEvents()
                                Call Pause(0.5)
                                Call DispTblInfo(miAreaNo, False)
                            End If
                        End If
                    Else
                        cmdPOQuery.Visible = False
                    End If
                End With
            End If
            ' From here on errors are ignored rather than logged, so a failed file check only
            ' leaves the colours unchanged.
            On Error Resume Next
            file = gBK35EXEPATH & "\KP_ERR_" & gvNoByDate & ".TXT"
            ' The title and the query button stay red for as long as the error file for the
            ' current business date exists.
            If FileExists(file) Then
                lblTitle.BackColor = Color.Red
                cmdKPQuery.BackColor = Color.Red
                msg = _T("廚房出單有問題,請按[出單查詢]檢查錯誤", "")
                Call DisplblMsg(lblMsg, msg, 0)
            Else
                lblTitle.BackColor = Color.LightYellow
                cmdKPQuery.BackColor = Color.LightBlue
            End If
        End If

        If iCount >= 300 Then
            iCount = 0
        End If

        ' On a reload, five spaces are appended as a gap between repeats, and lblMsg is reset to
        ' 50 blanks so the text scrolls in from the right.
        If iCount = 0 Then
            If FileExists(msRunMsgFile) Then
                msRunMsg = My.Computer.FileSystem.ReadAllText(FSPath(msRunMsgFile), System.Text.Encoding.Default)
            End If
            If msRunMsg <> "" Then
                msRunMsg = msRunMsg & Space(5)
                lblMsg.Text = Space(50)
            End If
        End If
        iCount += 1

        ' runPOS is the next position to read in msRunMsg. Each tick appends five characters and
        ' drops the first five, so the label length stays the same: 50 blanks plus "ABCDE", taken
        ' from position 6, gives 45 blanks plus "ABCDE". Past the end it wraps to 1.
        Static runPOS As Integer = 1
        If msRunMsg <> "" Then
            If runPOS > Len(msRunMsg) Then
                runPOS = 1
            End If
            runMsg = Mid(msRunMsg, runPOS, 5)
            vText = lblMsg.Text
            vText = vText & runMsg
            lblMsg.Text = Mid(vText, 6)
            runPOS += 5
        End If

' Reached by normal fall-through as well as after errors, so the timer is re-enabled on either
' path.
ErrHandler:
        On Error Resume Next
        Timer1.Enabled = True
        Exit Sub
' Logs through ErrorSave, then leaves through ErrHandler so the timer restarts.
ErrHandler2:
        ErrorSave(gPOSID & "_Timer1_Tick", "")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub lblProgID_Click(sender As Object, e As EventArgs) Handles lblProgID.Click
        On Error GoTo ErrHandler2
        Dim vvArg2 As String
        Dim vvArg1 As String

        vvArg1 = ""
        vvArg2 = ""

        ' With StartPOS set to "Y" the form stays open: the menu is shown, fmAP03 parameters are
        ' reloaded and the layout is refreshed. Otherwise the form is closed and disposed.
        If GetSetting("AP7", "AP03", "StartPOS", "") = "Y" Then
            Call fmAPMenu.ShowForm()
            fmAP03.initParamReg()
            Me.BringToFront()
            Call DispTblInfo(miAreaNo, False)
        Else
            Me.Hide()
            Me.Close()
            Me.Dispose()
        End If
ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_lblProgID_Click")
        GoTo ErrHandler
        Resume Next

    End Sub

    Private Sub cmdCashDrawer_Click(sender As Object, e As EventArgs) Handles cmdCashDrawer.Click
        On Error GoTo ErrHandler2
        Dim msg As String, MSG2 As String
        Dim vPwd As String

        msg = "" : MSG2 = "" : vPwd = ""
        ' An empty password opens the drawer without a prompt. "USER" or "CARD" compares the
        ' IDCryptB form of the typed password with gUserPwd. Any other value is itself the
        ' expected password. A cancelled prompt or a mismatch leaves the drawer shut.
        Select Case gvCashDrawerPassword
            Case ""
            Case "USER", "CARD"
                If frmANumKey.EnterPWD(vPwd, "") = False Then GoTo ErrHandler
                If gUserPwd <> IDCryptB(vPwd) Then
                    msg = _T("密碼檢查錯誤", "")
                    Call frmMsg.ShowMsg(msg, "", False)
                    GoTo ErrHandler
                End If
            Case Else
                If frmANumKey.EnterPWD(vPwd, "") = False Then GoTo ErrHandler
                If vPwd <> gvCashDrawerPassword Then
                    msg = _T("開錢箱密碼錯誤", "")
                    Call frmMsg.ShowMsg(msg, "", False)
                    GoTo ErrHandler
                End If
        End Select

        Call OPENCASHDRAWER(mvCashDrawerType, mvCashDrawerPort)
ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_cmdCashDrawer_Click")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        On Error GoTo ErrHandler2
        Dim MSG2 As String, msg As String

        msg = "" : MSG2 = ""

        Call DispTblInfo(miAreaNo, False)

ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_cmdRefresh_Click")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub cmdQuery_Click(sender As Object, e As EventArgs) Handles cmdQuery.Click
        On Error GoTo ErrHandler2
        Dim fm As fmOPQuery
        Dim msg As String, MSG2 As String

        msg = "" : MSG2 = ""

        ' A new query form is created for each click, and the layout is refreshed after it closes.
        fm = New fmOPQuery
        Call fm.ShowForm(MSG2)
        fm = Nothing
        Call DispTblInfo(miAreaNo, False)

ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_cmdQuery_Click")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub cmdChgTable_Click(sender As System.Object, e As System.EventArgs) Handles cmdChgTable.Click
        On Error GoTo ErrHandler2
        Dim msg As String, MSG2 As String
        Dim vLoginChgTable As String

        msg = "" : MSG2 = ""
        ' The LoginChgTable parameter is compared in upper case. When it is "Y", the user must log
        ' in again first, and the new user ID shows in lblMsg.
        If Not goFC.GetParamValue("LoginChgTable", vLoginChgTable) Then
            vLoginChgTable = ""
        Else
            vLoginChgTable = UCase(vLoginChgTable)
        End If

        If vLoginChgTable = "Y" Then
            If Not fmAPLogin.ShowLogin(gIDMENUCNTSTR) Then
                GoTo ErrHandler
            End If
            lblMsg.Text = gUserID
        End If

        If fmChangeTBL.ShowChgTbl() Then
            ' When the change came from a preorder and produced a new order PID, that order is
            ' opened for ordering in place of a plain refresh.
            If fmChangeTBL.FROM_PREORDER <> "" And fmChangeTBL.NEW_ORDERPID <> "" Then
                Call SendPreOrder(fmChangeTBL.FROM_PREORDER, fmChangeTBL.NEW_ORDERPID)
            Else
                Call DispTblInfo(miAreaNo, False)
            End If
        End If

ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_cmdChgTable_Click")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub SendPreOrder(pvFromPreOrder As String, pvNewOrderPID As String)
        On Error GoTo ErrHandler2
        Dim vAreaID As String, vTblNO As String, vTblName As String
        Dim vTblSeq As Integer

        WriteLog("SendPreOrder:" & pvFromPreOrder & "=>" & pvNewOrderPID)

        ' Looks up the open order (OPDate null) with this PID. With no row it does nothing;
        ' otherwise its area, table number, name and sequence go to fmAP03.POSOrder. Appending ""
        ' turns Null fields into empty strings.
        vSQL = "Select * From OrderH Where Opdate is null and orderpid = " & QuotStr(pvNewOrderPID, False)
        With goFC.Execute(vSQL)
            If .EOF Then
                GoTo ErrHandler
            End If
            vAreaID = !AreaNo & ""
            vTblNO = !TblNo & ""
            vTblName = !TblName & ""
            vTblSeq = ValFS(!TblSeq & "")
        End With
        Call fmAP03.POSOrder(vAreaID, vTblNO, vTblName, vTblSeq, "")
ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_fmBKPOS01_SendPreOrder")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub cmdLogOut_Click(sender As Object, e As EventArgs) Handles cmdLogOut.Click
        On Error GoTo ErrHandler2

        ' Cancelling this login ends the whole application through End, not just this handler.
        If Not fmAPLogin.ShowLogin(goFC_IDMENU, "") Then
            End
        End If
        lblUserID.Text = gUserID

ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_cmdLogOut_Click")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub lblTitle_Click(sender As Object, e As EventArgs) Handles lblTitle.Click
        On Error GoTo ErrHandler2
        Dim msg As String, MSG2 As String
        Dim file As String

        msg = "" : MSG2 = ""

        Call CheckIDE()

        ' This is the same per-date error file that turns the title red in Timer1_Tick; clicking
        ' the title opens it.
        file = gBK35EXEPATH & "\KP_ERR_" & gvNoByDate & ".TXT"
        If FileExists(file) Then
            Call OpenTxtFile(file)
        End If

ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_lblTitle_Click")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub cmdKPQuery_Click(sender As System.Object, e As System.EventArgs) Handles cmdKPQuery.Click
        On Error Resume Next
        ' The button is hidden while the query form is open. On Error Resume Next makes sure it is
        ' shown again even if ShowQry raises.
        sender.visible = False
        DoEvents()

        fmKPQuery.ShowQry()

        sender.visible = True
    End Sub

    Private Sub tabPage_SelectedIndexChanging(sender As Object, e As SelectedIndexChangingEventArgs) Handles tabPage.SelectedIndexChanging
        On Error GoTo ErrHandler2
        Dim msg As String, msg2 As String
        Dim newIdx As Integer

        msg = "" : msg2 = ""
        newIdx = e.NewIndex
        msg = "Page " & tabPage.SelectedIndex & "=>" & newIdx
        ' An index of -1 on either side means there is no real page, so the change passes with no
        ' message.
        If newIdx = -1 Or tabPage.SelectedIndex = -1 Then
            Exit Sub
        End If

        ' When miDispAreaIdx is 0 or more, only that tab or tabs whose Tag value is 90 or more can
        ' be selected. A Tag of "95" passes, while "3" or an empty Tag (Val gives 0) is cancelled.
        If miDispAreaIdx >= 0 Then
            Select Case newIdx
                Case miDispAreaIdx
                    'OK
                Case Else
                    If Val(tabPage.TabPages(newIdx).Tag) >= 90 Then
                        'OK
                    Else
                        e.Cancel = True
                        msg = _T("定位顯示, 無法切換", "")
                        Call DisplblMsg(lblMsg, msg, 0)
                        GoTo ErrHandler
                    End If
            End Select
        End If
        ' For an allowed change the message shows the old and new page, such as "Page 0=>2".
        Call DisplblMsg(lblMsg, msg, 0)

ErrHandler:
        On Error Resume Next
        Exit Sub

ErrHandler2:
        Call ErrorProc(gPOSID & "_tabPage_SelectedIndexChanging")
        GoTo ErrHandler
        Resume Next
    End Sub

    Private Sub cmdPOQuery_Click(sender As Object, e As EventArgs) Handles cmdPOQuery.Click
        On Error GoTo ErrHandler2
        Dim msg As String

        ' Unlike the timer's query, this one does not exclude 'HP' orders. An empty result only
        ' shows a message, and the order dialog still opens.
        Timer1.Enabled = False
        vSQL = "Select OrderNo, Status, Amt, CustName, PayType, shiptime, Tel1, Remark  "
        vSQL += " From PO_H"
        If msNoCheckShipDate = "Y" Then
            vSQL += " Where ShipDate >= " & goFC.QuotDate(gOPDate)
        Else
            vSQL += " Where ShipDate = " & goFC.QuotDate(gOPDate)
        End If
        vSQL += "   And OrderType <> '1' "
        vSQL += "   And Status <> '已取貨' "
        vSQL += "   And Status <> '已取消' "
        vSQL += "   And Status <> '取消' "
        vSQL += " Order By OrderNo "
        With goFC.Execute(vSQL)
            If .EOF Then
                msg = "沒有找到新訂單"
                Call frmMsg.ShowMsg(msg, "", False)
            End If
        End With
        If fmPOControl.ShowForm(True) Then
            Call AddOrder_PO(fmPOControl.OrderNo, fmPOControl.Table)
        End If
ErrHandler:
        On Error Resume Next
        ' The timer is restarted only when gsTableService is "Y"; otherwise it stays off after
        ' this button is used.
        If gsTableService = "Y" Then
            Timer1.Enabled = True
        End If
        Exit Sub
ErrHandler2:
        Call ErrorProc("cmdPOQuery_Click")
        GoTo ErrHandler
        Resume Next
    End Sub
End Class
