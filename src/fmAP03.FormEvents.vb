' Handles the events of the order-entry form: keyboard codes, the exit button, a one-second timer,
' and menu-type buttons that fill the item and note button grids. AddButtonToPanel builds a
' panel's buttons into a list, and DispMenuNote and the menu-type handler later fill that list
' from the MENUType and MENUNote tables. Typed codes collect in msInCode and go to AddOrderByCode
' when Enter is pressed. The timer handles the clock, a kitchen error file, pending-order polling,
' business-date changes, a scrolling message and an automatic daily close. Errors in each handler
' are passed to ErrorProc or ErrorSave and then end the handler quietly.
Imports C1.Win
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports AP03.bmBase
Imports AP03.bmBK3
Imports AP03.bmADODB
Imports AP03.bmJsonUtil

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Timer1_Tick compares this with "Y"; only then, and only without table service, does it poll
    ''' PO_H for open orders.
    ''' </summary>
    Private mvShowMPOStatus As Object
    ''' <summary>
    ''' When "Y", the order poll matches ship dates on or after the business date instead of exactly
    ''' on it.
    ''' </summary>
    Private msNoCheckShipDate As Object
    ''' <summary>
    ''' AddButtonToPanel takes its font sizes from these: type buttons, item and pay buttons, and
    ''' note buttons.
    ''' </summary>
    Private mvMenuTypeFontSize, mvMenuItemFontSize, mvItemNoteFontSize As Object

    ''' <summary>
    ''' Column of fgTmp that holds a row's control flag; cmdExit_Click looks in it for "VA" or "VD".
    ''' </summary>
    Private Const Fgtmp_CtrlFlag As Integer = 15


#Region "  Put Line Note On fgTmp "
    ''' <summary>
    ''' Fills the note buttons for one menu type and pages through them, starting after ListNo
    ''' psListNo, or from the first note when psListNo is empty.
    ''' </summary>
    Private Sub DispMenuNote(psTypeNo As String, psListNo As String)

        Dim loRs As FitsRS, X, MenuNoteCount, RecCount As Integer

        On Error GoTo EH

        pnlMenuNote.Tag = ""
        MenuNoteCount = mNoteButtonList.Count
        If MenuNoteCount > 0 Then

            ' The count covers every note of the type and ignores psListNo, so the choice to page
            ' depends on the total and not on the notes still left.
            vSQL = "SELECT Count(*) as RecCount FROM MENUNote"
            vSQL = vSQL & " WHERE TypeNo = " & psTypeNo

            loRs = goFC.Execute(vSQL, 0)
            RecCount = loRs.Item("RecCount")
            loRs.Close()

            vSQL = "SELECT * FROM MENUNote"
            vSQL = vSQL & " WHERE TypeNo = " & psTypeNo

            If Not psListNo = "" Then
                vSQL = vSQL & " And ListNo > " & psListNo
            End If
            vSQL = vSQL & " ORDER BY ListNo"

            loRs = goFC.Execute(vSQL, 0)

            X = 0
            ' With more notes than buttons, the last button is kept as a next-page button. Example
            ' with 6 buttons and 10 notes: notes 1 to 5 go to buttons 0 to 4, X reaches 5, and
            ' button 5 gets the ListNo of note 5. The next call then starts at note 6.
            If RecCount > MenuNoteCount Then

                Do While Not loRs.EOF
                    mNoteButtonList(X).Text = loRs.Item("ItemNote")
                    mNoteButtonList(X).Tag = loRs.Item("Remark")
                    mNoteButtonList(X).Visible = True
                    X = X + 1
                    ' The recordset has not moved past the note just shown, so the ListNo read
                    ' below is that note's.
                    If X >= MenuNoteCount - 1 Then
                        mNoteButtonList(X).Text = "下一頁"
                        ' The Tag holds the ListNo of the last note shown on this page, and the
                        ' next page's query keeps rows with ListNo > that value.
                        mNoteButtonList(X).Tag = loRs.Item("ListNo")
                        mNoteButtonList(X).Visible = True
                        Exit Do
                    End If
                    loRs.MoveNext()
                Loop

                ' Runs only when the rows ran out before the last slot. It hides the unused slots
                ' before the last one, and while slots are left it sets the last button's Tag to
                ' empty.
                Do While X < MenuNoteCount - 1
                    mNoteButtonList(X).Visible = False
                    X = X + 1
                    If X < MenuNoteCount - 1 Then
                        mNoteButtonList(MenuNoteCount - 1).Text = "下一頁"
                        mNoteButtonList(MenuNoteCount - 1).Tag = ""
                    End If
                Loop

            Else

                ' All notes fit: they fill buttons from index 0, and the loop stops at the button
                ' count.
                Do While Not loRs.EOF
                    mNoteButtonList(X).Text = loRs.Item("ItemNote")
                    mNoteButtonList(X).Tag = loRs.Item("Remark")
                    mNoteButtonList(X).Visible = True
                    X = X + 1
                    If X >= MenuNoteCount Then Exit Do
                    loRs.MoveNext()
                Loop

                Do While X < MenuNoteCount
                    mNoteButtonList(X).Visible = False
                    X = X + 1
                Loop

            End If

        End If

' Closes the recordset with errors ignored. This also covers the path where no query ran because
' there are no note buttons.
Ex:
        On Error Resume Next
        loRs.Close()
        Exit Sub
EH:
        ErrorProc(gPOSID & "_DispMenuNote")
        GoTo Ex
    End Sub
#End Region

    ''' <summary>
    ''' With table service on, the table session is released and the form is hidden so it can be
    ''' reused. Otherwise, after a confirmation, the whole application shuts down.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        '離開程式
        Dim msg As String, ans As String, TblX As Integer

        On Error GoTo EH

        msg = "" : ans = ""
        If (gvCustApp = "MILK") Then
            WriteLog("按下離開按鈕關閉程式")
        End If
        If gsTableService = "Y" Then
            If gvCustCheckType = "FM" Then
                ' Blocks the exit while the order grid holds a row flagged "VA" or "VD", before
                ' any table or work data is cleared.
                For TblX = 0 To fgTmp.Rows - 1
                    Dim tvDate As String = fgTmp.Item(TblX, Fgtmp_CtrlFlag)
                    If tvDate = "VA" Or tvDate = "VD" Then
                        msg = "已有會員儲值金品項,無法離開"    '2013/1/30
                        frmMsg.ShowMsg(msg, "", False)
                        GoTo Ex
                    End If
                Next
            End If
            ' Table status, work data and order control are cleared before the form hides, so the
            ' next table starts empty.
            fmTblInfo.ClearTblStatus(msTblName)
            ClearWorkData()
            fmPOControl.Clear()
            Timer1.Enabled = False
            ' Only the screen-type customer displays need clean-up. "SCREEN" and other types need
            ' no action here.
            Select Case gvCDType
                Case "SCREEN"
                Case "SCREEN2"
                    ClearPOSONfile()    '清除顧客使用畫面
                    fmCustDisp.HideForm()  'fmCustDisp 會 Hide 第一次開機的畫面
                Case "SCREENFS"
                    ClearPOSONfile()    '清除顧客使用畫面
                    fmCustDisp.Hide()
            End Select
            fgTmp.Focus()
            Me.Hide()
        Else
            msg = _T("確定要離開嗎?", "")
            If frmSure.ShowMsg(msg, "", True) Then
                Timer1.Enabled = False
                Select Case gvCDType
                    Case "SCREEN2"
                        ClearPOSONfile()    '清除顧客使用畫面
                    Case "SCREENFS"
                        ClearPOSRUNfile()    '清除顧客使用畫面
                End Select
                ' End stops the process right after Application.Exit, so no code after it runs.
                Me.Close()
                System.Windows.Forms.Application.Exit()
                End

            End If

        End If
Ex:
        On Error Resume Next
        fgTmp.Focus()
        Exit Sub
EH:
        ErrorProc(gPOSID & "_cmdExit_Click")
        GoTo Ex
    End Sub


    Private Sub fmAP03_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '需將Form的KeyPreview設True
        On Error GoTo EH
        Select Case e.KeyCode
            Case Keys.Enter
        End Select
Ex:
        On Error Resume Next
        Exit Sub
EH:
        ErrorProc(gPOSID & "_fmAP03_KeyDown")
        GoTo Ex

    End Sub


    ''' <summary>
    ''' Builds a typed or scanned code one character at a time and shows it in lblMsg. While
    ''' pnlCheck is visible, the buffer is discarded and the key is not handled here.
    ''' </summary>
    Private Sub fmAP03_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        On Error GoTo EH
        If pnlCheck.Visible Then
            msInCode = ""
            Exit Sub
        End If
        Select Case e.KeyChar
            ' The ranges compare characters as strings, so only digits, ASCII letters, space and
            ' hyphen are added to the code.
            Case "0" To "9"
                msInCode = msInCode & e.KeyChar
                e.Handled = True
                lblMsg.Text = msInCode
            Case "a" To "z"
                msInCode = msInCode & e.KeyChar
                e.Handled = True
                lblMsg.Text = msInCode
            Case "A" To "Z"
                msInCode = msInCode & e.KeyChar
                e.Handled = True
                lblMsg.Text = msInCode
            Case " ", "-"
                msInCode = msInCode & e.KeyChar
                e.Handled = True
                lblMsg.Text = msInCode
            ' Enter sends the code to AddOrderByCode and empties the buffer. An Enter with an
            ' empty buffer is only swallowed.
            Case vbCr
                If msInCode <> "" Then
                    lblMsg.Text = _T("輸入代碼: ", "") & msInCode
                    Call AddOrderByCode(msInCode)
                    msInCode = ""
                End If
                e.Handled = True
            Case vbCrLf
                If msInCode <> "" Then
                    lblMsg.Text = _T("輸入代碼: ", "") & msInCode
                    Call AddOrderByCode(msInCode)
                    msInCode = ""
                End If
                e.Handled = True
            ' Other keys change the message label but leave the collected code as it is.
            Case Else
                lblMsg.Text = ".."
        End Select
Ex:
        On Error Resume Next
        Exit Sub
EH:
        ErrorProc(gPOSID & "_fmAP03_KeyPress")
        GoTo Ex

    End Sub

    ''' <summary>
    ''' Clicking the first type button in code loads that type's items and notes when the form
    ''' opens. mTypeButtonList must already hold at least one button at this point.
    ''' </summary>
    Private Sub fmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mTypeButtonList(0).PerformClick()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '每秒鐘檢查
        Dim lsPrevDate, lsTime, msg As String
        Dim lsPOPDATE As Object
        Dim loRs As FitsRS
        Dim lsAutoClose As String

        On Error GoTo EH

        ' The static counters keep their values between ticks. viTimer1Cnt cycles 1 to 5 then 0,
        ' and viTimer15Cnt triggers on every 11th tick.
        Static viTimer1Cnt As Integer = 0, viTimer15Cnt As Integer = 0
        Static viRunMsg As Integer

        lsTime = Format(System.DateTime.Now, "HH:mm:ss")
        lblMode.Text = lsTime

        viTimer1Cnt = viTimer1Cnt + 1
        viTimer15Cnt = viTimer15Cnt + 1

        Select Case gvCDPort
            Case "", "SCREEN", "SCREENFS", "SCREEN2"
                If viTimer1Cnt > 5 Then viTimer1Cnt = 0
            Case Else
                ' The customer display on a port is redrawn every 6 ticks. Screen displays only
                ' reset viTimer1Cnt, so the kitchen-error check below also runs every 6 ticks.
                If viTimer1Cnt > 5 Then
                    DispCD(gvCDType, gvCDPort, mvInitCDtext, "", "")
                    viTimer1Cnt = 0
                End If
        End Select
        ' The error file name contains gvNoByDate. After a business-date change below, the check
        ' moves to the new day's file.
        If viTimer1Cnt = 1 Then
            msg = gBK35EXEPATH & "\KP_ERR_" & gvNoByDate & ".TXT"
            If FileExists(msg) Then
                lblTitle.BackColor = Color.Red
                lsPrevDate = _T("廚房出單有問題,請按[AP03收銀作業]查詢", "")
                Call DisplblMsg(lblMsg, lsPrevDate, 0)
            Else
                lblTitle.BackColor = Color.LightYellow
            End If
        End If

        ' Runs on every 11th tick, since the counter is reset only after it passes 10.
        If viTimer15Cnt > 10 Then
            If gsTableService = "Y" Then
            Else
                If mvShowMPOStatus = "Y" Then
                    vSQL = "Select OrderNo, Status, Amt, Remark  "
                    vSQL = vSQL & " From PO_H"
                    If msNoCheckShipDate = "Y" Then
                        vSQL = vSQL & " Where ShipDate >= " & goFC.QuotDate(gOPDate)
                    Else
                        vSQL = vSQL & " Where ShipDate = " & goFC.QuotDate(gOPDate)
                    End If
                    vSQL = vSQL & "   And OrderType <> '1' "
                    vSQL = vSQL & "   And OrderType <> 'HP' "
                    vSQL = vSQL & "   And Status <> '已取貨' "
                    vSQL = vSQL & "   And Status <> '已取消' "
                    vSQL = vSQL & "   And Status <> '取消' "
                    vSQL = vSQL & " Order By OrderNo "

                    loRs = goFC.Execute(vSQL, 0)
                    ' Any matching open order shows the query button and plays the alert sound if
                    ' it is present. The button turns red when CheckShipTime reports an order
                    ' within the 5-unit alert window.
                    If Not loRs.EOF Then
                        cmdPOQuery.Visible = True
                        Dim oAlertTime As Integer = 5
                        If CheckShipTime(oAlertTime) Then
                            cmdPOQuery.BackColor = Color.Red
                        Else
                            cmdPOQuery.BackColor = Color.FromArgb(255, 128, 255)
                        End If
                        loRs.Close()
                        If FileExists(App.Path & "\..\DAT\NewPO.wav") Then
                            My.Computer.Audio.Play(App.Path & "\..\DAT\NewPO.wav")
                        End If
                    Else
                        cmdPOQuery.Visible = False
                        loRs.Close()
                        WriteLog("NO PO")
                        DoEvents()
                    End If
                End If
            End If
            viTimer15Cnt = 0
        End If

        ' Table-service stations skip the business date, hold count and running message, and go
        ' straight to the daily-close check.
        If gsTableService = "Y" Then
            GoTo CheckClose
        End If

        ' Follows a business date changed elsewhere. The new value is accepted only if it parses
        ' as a date, and it then updates gOPDate, the date label and gvNoByDate.
        If goFC.GetParamValue("OPDATE", lsPOPDATE) Then
            If gOPDate <> lsPOPDATE Then
                If IsDate(lsPOPDATE) Then
                    WriteLog(gPOSID & _T("營業日調整", "") & gOPDate & "=>" & lsPOPDATE)
                    WriteAPLog(App.EXEName, "營業日調整", gOPDate & "=>" & lsPOPDATE, Nothing)
                    gOPDate = lsPOPDATE
                    gvNoByDate = FormatFS(lsPOPDATE, "yyyyMMdd")  '系統序號用
                    lblDate.Text = gOPDate
                End If
            End If
        End If

        'AP03_PO_F.bas
        If mvTblHold = "P" Then
            LoadHPCount()
        End If

        ' viRunMsg counts ticks since the message file was last read. Resetting it at 300 makes
        ' the file be re-read about every 300 ticks while it exists.
        If viRunMsg >= 300 Then
            viRunMsg = 0
        End If

        If FileExists(msRunMsgFile) Then
            If viRunMsg = 0 Then
                msRunMsg = My.Computer.FileSystem.ReadAllText(FSPath(msRunMsgFile), System.Text.Encoding.Default)
                If Not msRunMsg = "" Then
                    ' Five trailing spaces separate the end of the message from its next repeat.
                    ' The label is cleared to 50 spaces so the text scrolls in from the right.
                    msRunMsg = msRunMsg & Space(5)
                    lblMsg.Text = Space(50)
                End If
            End If

            viRunMsg = viRunMsg + 1

            Static viPlayCnt As Integer = 1
            Dim vMsg As String, vText As String

            ' Each tick appends the next 5 characters and drops the first 5 of the label, so the
            ' text moves left. Example with a 12-character message: the ticks take characters 1–5,
            ' 6–10 and 11–12, then viPlayCnt is 16, which is past the length, so it restarts at 1.
            If msRunMsg <> "" Then
                If viPlayCnt > Len(msRunMsg) Then
                    viPlayCnt = 1
                End If

                vMsg = Mid(msRunMsg, viPlayCnt, 5)
                vText = lblMsg.Text
                vText += vMsg
                lblMsg.Text = Mid(vText, 6)

                viPlayCnt = viPlayCnt + 5
            End If
        End If

' Passes only when the seconds are "00", so the auto-close check runs once a minute. It compares
' the parameter with HH:mm; for example, "23:30:00" gives "23:30".
CheckClose:
        'AP01
        If RightFS(lsTime, 2) <> "00" Then GoTo Ex
        If gvCustApp = "MILK" Then
            If goFC.GetParamValue("AutoDailyCloseTime", lsAutoClose) = False Then lsAutoClose = ""
            If lsAutoClose = LeftFS(lsTime, 5) Then
                AutoDailyClose()
            End If
        End If

Ex:
        On Error Resume Next
        Exit Sub
EH:
        Call ErrorSave(gPOSID & ":Timer1_Tick", "")
        GoTo Ex
    End Sub


    ''' <summary>
    ''' Returns from the check panel to the menu panel, copying lblOrderAmt.Tag into cmdOrder.Tag.
    ''' Under table service it marks the table with status "O". Every error is ignored here.
    ''' </summary>
    Private Sub btnOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOrder.Click
        On Error Resume Next
        pnlCheck.Visible = False
        pnlMenu.Visible = True
        cmdOrder.Tag = lblOrderAmt.Tag
        fgTmp.Focus()
        'AP03_TBL_F.bas
        If gsTableService = "Y" Then
            fmTblInfo.CheckTblStatus(msTblName, "O")
        End If

    End Sub

#Region "  Add Button To Panel  "
    ''' <summary>
    ''' Replaces the panel's controls with a piRows by piCols grid of equal buttons and appends each
    ''' button to pList in row-major order, so row r, column c is at index r*piCols+c of the added
    ''' block. Nothing is cleared when piRows is 0 or less.
    ''' </summary>
    Private Sub AddButtonToPanel(ByRef pPanel As Panel, piRows As Integer, piCols As Integer, ByRef pList As List(Of System.Windows.Forms.Button))
        Dim cb As System.Windows.Forms.Button
        Dim FontNow As System.Drawing.Font

        Dim Row, Col As Integer
        Dim RowHeight, ColWidth, iBtnSpace, StartY As Integer, fontName As String

        On Error GoTo EH
        If piRows <= 0 Then
            Exit Sub
        End If

        ' Disposing a control removes it from the panel, which is what makes this loop finish.
        Do While pPanel.Controls.Count > 0
            pPanel.Controls(0).Dispose()
        Loop
        pPanel.Controls.Clear()

        iBtnSpace = 2    '按鈕距離
        StartY = 0

        If pPanel.Name = "pnlMenuType" Then
            iBtnSpace = miMenuButtonSpace
        ElseIf pPanel.Name = "pnlMenuItem" Then
            iBtnSpace = miMenuButtonSpace
        End If

        ' The spacing is taken off before dividing. Example: height 400, 4 rows, spacing 2 gives
        ' Int((400-10)/4) = 97, and row r starts at 2 + r*99.
        StartY = (piRows + 1) * iBtnSpace
        RowHeight = Int((pPanel.Height - StartY) / piRows)

        StartY = (piCols + 1) * iBtnSpace
        ColWidth = Int((pPanel.Width - StartY) / piCols)

        If msMenuFontName = "" Then
            fontName = "新細明體"
        Else
            fontName = msMenuFontName
        End If

        For Row = 0 To piRows - 1
            For Col = 0 To piCols - 1
                cb = New System.Windows.Forms.Button
                cb.FlatStyle = FlatStyle.Flat

                ' A RectangleButton replaces the button created above, so the Flat style set on
                ' that first button does not carry over.
                If gbButtonRectangle Then cb = New RectangleButton

                cb.Width = ColWidth
                cb.Height = RowHeight
                cb.Left = iBtnSpace + Col * (iBtnSpace + ColWidth)
                cb.Top = iBtnSpace + Row * (iBtnSpace + RowHeight)
                FontNow = cb.Font

                cb.FlatAppearance.BorderSize = 0
                pPanel.Controls.Add(cb)

                ' The panel name picks the font, colour and click handler. A panel with any other
                ' name gets buttons with no click handler.
                If pPanel.Name = "pnlMenuType" Then
                    cb.Font = New Font(fontName, mvMenuTypeFontSize)
                    cb.BackColor = Color.Yellow
                    AddHandler cb.Click, AddressOf cmdMenuType_Click
                ElseIf pPanel.Name = "pnlMenuNote" Then
                    cb.Font = New Font(fontName, mvItemNoteFontSize)
                    cb.BackColor = Color.Ivory
                    AddHandler cb.Click, AddressOf cmdMenuNote_Click
                ElseIf pPanel.Name = "pnlMenuItem" Then
                    If msShowItemJPG = "Y" Then
                        cb.Font = New Font(fontName, mvMenuItemFontSize, FontStyle.Bold) '顯示品項圖片時子品項字型用粗體
                        cb.BackColor = Color.Ivory
                    Else
                        cb.Font = New Font(fontName, mvMenuItemFontSize)
                        cb.BackColor = Color.Ivory
                    End If
                    AddHandler cb.Click, AddressOf cmdMenuItem_Click
                ElseIf pPanel.Name = "pnlPayItem" Then
                    cb.Font = New Font(fontName, mvMenuItemFontSize)
                    cb.BackColor = cmdPayItem.BackColor
                    AddHandler cb.Click, AddressOf cmdPayItem_Click
                End If
                pList.Add(cb)
            Next
        Next

Ex:
        On Error Resume Next
        Exit Sub

EH:
        ErrorProc(gPOSID & "_AddButtonToPanel")
        GoTo Ex
    End Sub

#End Region

#Region "  Process For Menu Type Click  "

    ''' <summary>
    ''' The button's Tag holds the menu type number. A next-page button first pages the type buttons
    ''' with DispMENUTYPE, and then the first type on the new page is selected.
    ''' </summary>
    Private Sub cmdMenuType_Click(sender As System.Object, e As System.EventArgs) Handles cmdMenuType.Click
        Dim cb As System.Windows.Forms.Button
        Dim loRs As FitsRS, ItemInRemark As String
        Dim tvMsg As String

        On Error GoTo EH

        cb = TryCast(sender, Button)
        miTypeNo = Val(cb.Tag)
        tvMsg = cb.Text
        msTypeName = cb.Text

        If (cb.Text = _T("下一頁", "") Or cb.Text = _T("下頁", "")) Then
            Call DispMENUTYPE(miTypeNo)
            miTypeNo = ValFS(mTypeButtonList(0).Tag)
        ElseIf cb.Text = _T("代碼輸入", "") Then
        End If

        ItemInRemark = ""
        vSQL = "SELECT * FROM MENUTYPE"
        vSQL = vSQL & " WHERE TypeNo = " & miTypeNo
        loRs = goFC.Execute(vSQL, 0)
        If Not loRs.EOF Then
            Dim tvRemark As String = loRs("Remark") & ""
            ' A Remark that starts with "&H" is passed to DispMenuItem. Only the text before "=>"
            ' is passed, so "&Habc=>rest" gives "&Habc".
            If Mid(tvRemark, 1, 2) = "&H" Then
                ItemInRemark = tvRemark
                If InStr(tvRemark, "=>") > 0 Then
                    ItemInRemark = Mid(tvRemark, 1, InStr(tvRemark, "=>") - 1)
                Else
                    ItemInRemark = tvRemark
                End If
            End If
        End If

        'AP03_PO_F.bas
        Call DispMenuItem(miTypeNo, ItemInRemark, 1)
        Call DispMenuNote(miTypeNo, "")

        ' Item paging restarts at page 1 for this type, so the previous-page button is hidden.
        cmdPrevPage.Tag = miTypeNo
        cmdNextPage.Tag = 1

        cmdPrevPage.Visible = False
        fgTmp.Focus()
Ex:
        On Error Resume Next
        Exit Sub
EH:
        ErrorProc(gPOSID & "_cmdMenuType_Click")
        GoTo Ex
    End Sub

#End Region

End Class
