' Runs a table-selection screen for a point of sale. On load it fills one docking tab per TBLAREA
' row, and each tab change rebuilds that area's table buttons from TBLINFO, coloured and labelled
' by SeqCount. Clicking a button stores its TBLINFO in mSelectedTbl and re-reads the table's
' current row. The click then either toggles a reservation, resolves which open order sequence to
' use, or passes the table to fmAP03. Timer1 is off while a click or tab change is handled and is
' turned back on afterwards, and both handlers redraw the current area through DispTblInfo.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Drawing.Drawing2D

Partial Public Class fmTblInfo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tab index whose AreaNo matches the DispTBLarea setting; it stays -1 when no tab matches, and
    ''' Load then selects the first tab.
    ''' </summary>
    Dim miDispAreaIdx As Integer = -1
    Dim msRunMsgFile As String = App.Path & "\..\DAT\RunMsg.txt"
    Dim msRunMsg As String = ""
    ''' <summary>
    ''' Default layout for tables with no stored position: first column at x=32, columns 107 px
    ''' apart, and buttons 85x71 unless TBLINFO supplies a size.
    ''' </summary>
    Const MarginLeft As Integer = 32
    Const LeftStop As Integer = 107
    Const ButtonWidth As Integer = 85
    Const ButtonHeight As Integer = 71
    ''' <summary>
    ''' Set back to 0 each time DispTblInfo redraws the buttons.
    ''' </summary>
    Dim miAutoRefreshCount As Integer = 0
    Dim mvPrintOrderCopy As String = ""
    Dim mvPrintPackCopy As String = ""
    Dim mvInitCDtext As Object = ""
    ''' <summary>
    ''' Upper bound 4 gives five elements; element 1 is the fallback back colour for a table with
    ''' SeqCount 1 when getTableDisp2 supplies none.
    ''' </summary>
    Dim mcColorST(4) As Color
    Dim mcTSColor(5) As Color
    Dim miCheckTblTime As Integer = 0
    Dim mvNoTblLock As String = ""
    Dim mslblCustTotal01 As String = ""
    Dim mslblCustTotal02 As String = ""
    Dim mslblCustTotal03 As String = ""
    Dim mslblCustTotal04 As String = ""
    ''' <summary>
    ''' Font family name used for every font DispTblInfo creates for a button.
    ''' </summary>
    Dim msTblInfoFont As String = ""

    Public Sub New()
        InitializeComponent()
        InitForm()
    End Sub

    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
        On Error Resume Next

        ' With gsTableService "Y", a confirmed exit ends the whole process (Application.Exit, then
        ' End); otherwise the form closes with Cancel, while a table pick in cmdTbl_Click closes
        ' it with OK.
        If gsTableService = "Y" Then
            Dim lsMsg As String
            lsMsg = _T("確定要離開嗎?", "")
            If frmSure.ShowMsg(lsMsg, "", True) Then
                Application.Exit()
                End
            End If
        Else
            Me.DialogResult = DialogResult.Cancel
        End If

    End Sub

    Private Sub fmTblInfo_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        Dim liCount As Integer
        Dim liIx As Integer
        Dim lipage As Integer
        Dim lop As FitsRS
        Dim lsMsg As String

        Dim lsCT0 As String = ""
        Dim lsCT1 As String = ""

        Dim loTabP As C1.Win.C1Command.C1DockingTabPage, loTabP0 As C1.Win.C1Command.C1DockingTabPage

        ' Every tab starts blank and hidden; only as many tabs as TBLAREA has rows are filled and
        ' shown below, so leftover designer tabs stay hidden.
        For Each loTabP In Me.tabPage.TabPages
            loTabP.Text = ""
            loTabP.Tag = ""
            loTabP.TabVisible = False
        Next

        Dim liDispArea As Integer
        ' Read from the registry under AP7\WS; a value that ValFS turns into 0 or less, including
        ' an empty setting, means no preferred area and becomes -1.
        liDispArea = ValFS(GetSetting("AP7", "WS", "DispTBLarea", ""))
        If liDispArea <= 0 Then liDispArea = -1

        vSQL = "select * from TBLAREA order by AreaNo "
        lop = goFC.Execute(vSQL)
        lipage = 0
        liCount = Me.tabPage.TabCount - 1

        Dim strFile As String = "..\DAT\BackGround.jpg"
        While Not lop.EOF
            ' Areas beyond the last tab are dropped: with 6 tabs liCount is 5, so a 7th TBLAREA
            ' row finds lipage = 6 and ends the loop.
            If lipage > liCount Then Exit While
            loTabP = Me.tabPage.TabPages.Item(lipage)
            loTabP.Text = lop("AreaName") & ""
            ' The AreaNo kept in Tag is what tabPage_SelectedIndexChanged turns back into miAreaNo
            ' with Val.
            loTabP.Tag = lop("AreaNo") & ""
            loTabP.TabVisible = True
            ' If several areas matched the preference, the last one wins.
            If liDispArea > 0 And liDispArea = ValFS(loTabP.Tag) Then
                miDispAreaIdx = lipage
            End If

            ' The path is relative, so it resolves against the process's current directory, not
            ' App.Path; each visible tab loads its own Image from the file.
            If FileExists(strFile) Then
                loTabP.BackgroundImage = Image.FromFile(strFile)
                loTabP.BackgroundImageLayout = ImageLayout.Stretch
            End If

            lipage = lipage + 1
            lop.MoveNext()
        End While

        If miDispAreaIdx >= 0 Then
            Me.tabPage.SelectedIndex = miDispAreaIdx
        Else
            ' Falls back to the first tab when no area matched the saved preference.
            Me.tabPage.SelectedIndex = 0
        End If

Err_Resume:
        On Error Resume Next
        Exit Sub

' Logs through ErrorProc, tagged with the POS id and routine name, then leaves through Err_Resume,
' so the form keeps whatever tabs were already filled.
ErrorHandler:
        ErrorProc(gPosId & "_fmTblInfo_Load")
        Resume Err_Resume
        Resume Next
    End Sub


    ''' <summary>
    ''' Drag support: while the mouse is captured, the control moves by the cursor's offset from the
    ''' MouseDown point. For example, pos.X 10, e.X 25 and Left 100 give a new Left of 115. The new
    ''' Top and Left are also written into the button's TBLINFO.
    ''' </summary>
    Private Sub Button_MouseMove(ByVal s As Object, ByVal e As MouseEventArgs)
        Dim loCtl As Control = CType(s, Control)
        If loCtl.Capture Then
            loCtl.Location = New Point(e.X + loCtl.Location.X - pos.X, e.Y + loCtl.Location.Y - pos.Y)

            Dim cmd As Button = TryCast(s, Button)
            ' Expects a Button whose Tag is a TBLINFO, as DispTblInfo creates them.
            Dim TblInfoT As TBLINFO = TryCast(cmd.Tag, TBLINFO)
            TblInfoT.DispTop = loCtl.Top
            TblInfoT.DispLeft = loCtl.Left
        End If

    End Sub

    ''' <summary>
    ''' Saves the press point that Button_MouseMove subtracts to compute the drag offset.
    ''' </summary>
    Private Sub Button_MouseDown(ByVal s As Object, ByVal e As MouseEventArgs)
        pos = e
    End Sub


    ''' <summary>
    ''' Toggles a reservation from the SeqCount read by cmdTbl_Click: 0 becomes -1 with a remark,
    ''' and -1 becomes 0 with the remark cleared after confirmation; any other value only shows a
    ''' message. Each UPDATE repeats the expected SeqCount in its WHERE clause, so if the row
    ''' changed since it was read, nothing is updated.
    ''' </summary>
    Private Sub ReserveTbl(ByVal sender As Object, ByVal piSeqCount As Integer)
        On Error GoTo ErrorHandler

        Dim lsMsg As String
        Dim lsRemark As Object
        Dim RC As Integer

        If piSeqCount = 0 Then

            ' Cancelling the input leaves the table untouched.
            If frmANumKey.ShowInput2(lsRemark, "請輸入訂位資料(20字內)", "") = False Then Exit Sub

            ' Longer remarks are cut to their first 20 characters; for example, 25 characters
            ' become 20.
            If Len(lsRemark) > 20 Then lsRemark = LeftFS(lsRemark, 20)

            vSQL = " Update TblINFO SET SeqCount = -1 "
            vSQL = vSQL + " , Remark = " & QuotStr(lsRemark, False)
            vSQL = vSQL + " Where TblName = " & QuotStr(mSelectedTbl.TblName, False)
            vSQL = vSQL + " And SeqCount = 0  "
            goFC.Execute(vSQL, RC)

        ElseIf piSeqCount = -1 Then
            lsMsg = "本桌是已訂位保留桌, 確定要取消訂位嗎?"
            If Not frmSure.ShowMsg(lsMsg, "", True) Then Exit Sub

            vSQL = " Update TblINFO SET SeqCount = 0 "
            vSQL = vSQL + " , Remark = '' "
            vSQL = vSQL + " Where TblName = " & QuotStr(mSelectedTbl.TblName, False)
            vSQL = vSQL + " And SeqCount = -1  "
            goFC.Execute(vSQL, RC)

        Else
            lsMsg = "本桌用餐中!"
            frmMsg.ShowMsg(lsMsg, "", False)
            Exit Sub
        End If


Err_Resume:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPosId & "_ReserveTbl")
        Resume Err_Resume
        Resume Next
    End Sub

    ''' <summary>
    ''' Shared click handler for every table button. The button's Tag, a TBLINFO, becomes
    ''' mSelectedTbl, which ReserveTbl and LoginCheck read afterwards.
    ''' </summary>
    Private Sub cmdTbl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTBL.Click
        On Error GoTo ErrorHandler

        Dim liTblSeq As Integer
        Dim lop As FitsRS
        Dim lsMsg As String
        Dim lsRemark As String

        lsMsg = ""
        Dim lsBillTime As String
        Dim lsTblTag As String = ""

        mSelectedTbl = TryCast(sender, Button).Tag

        ' This special name opens the caller lookup and skips all table handling, but still passes
        ' through Err_Resume for the redraw.
        Select Case mSelectedTbl.TblName
            Case _T("來電查詢", "")
                fmTelCust_T2.ShowTelCustInfo()
                GoTo Err_Resume
        End Select

        ' Timer1 stays off while this click is handled; Err_Resume turns it back on in
        ' table-service mode.
        Timer1.Enabled = False

        ' Outside table-service mode the form only picks a table: it closes with OK, leaving the
        ' choice in mSelectedTbl.
        If gsTableService <> "Y" Then
            Me.DialogResult = DialogResult.OK
            GoTo Err_Resume
        End If

        ClearCD()
        ''Check Table 
        vSQL = "Select * From TblInfo Where TblName = " & QuotStr(mSelectedTbl.TblName, False)
        lop = goFC.Execute(vSQL)
        If lop.EOF Then
            lsMsg = _T("桌號錯誤", "")
            frmMsg.ShowMsg(lsMsg, "", False)
            GoTo Err_Resume
        End If

        Dim liSeqCount As Integer
        Dim lsTblRemark As String
        liSeqCount = ValFS(lop("SeqCount") & "")
        lsTblRemark = lop("Remark") & ""

        Select Case mSelectedTbl.TblName
            ' Of these special names, only the two invoice names leave here; the rest, and the
            ' next case, carry on with normal processing.
            Case _T("收支", ""), _T("收支桌", ""), _T("[後上]", ""), "補開發票", "補發票"
                If mSelectedTbl.TblName = "補開發票" _
                Or mSelectedTbl.TblName = "補發票" Then
                    fmAP03.GenInvoiceNoTxn(mSelectedTbl.AreaNo, mSelectedTbl.TblNo, mSelectedTbl.TblName)
                    GoTo Err_Resume
                End If
            Case _T("號碼單", "")
        End Select

        ' With the remark checkbox ticked, a click manages the reservation instead of opening the
        ' table.
        If chkTblRemark.Checked Then
            ReserveTbl(sender, liSeqCount)
            GoTo Err_Resume
        End If

        Dim liMaxSeq As Integer
        Dim lsBillProcess As String = ""
        lsBillProcess = ""

        Dim lsSendCheckD As String = ""
        ' Compared upper-cased below; it stays empty when the parameter is not found.
        If goFC.GetParamValue("SendCheckD", lsSendCheckD) Then
            lsSendCheckD = UCase(lsSendCheckD)
        End If

        ' The branches treat SeqCount as table state: -1 reserved, 0 free, 1 a single open order,
        ' and more than 1 several open orders to choose from.
        Select Case liSeqCount
            Case -1
                ' A reservation whose Remark is not the hold marker is confirmed first. In INLINE
                ' mode that Remark is then looked up as a CheckNo in OCheck and sent on through
                ' SendCheckINLINE. Only SeqCount is reset here, so the Remark survives, unlike the
                ' hold-marker branch.
                If lsTblRemark <> _T("暫保留", "") Then
                    lsMsg = _T("本桌已訂位保留, 確定要選取本桌嗎?", "")
                    If Not frmSure.ShowMsg(lsMsg, "", True) Then GoTo Err_Resume
                    If lsSendCheckD = "INLINE" Then
                        vSQL = "SELECT * From OCheck"
                        vSQL = vSQL & " WHERE Checkno = " & QuotStr(lsTblRemark, False)
                        lop = goFC.Execute(vSQL)
                        If Not lop.EOF Then
                            Dim lsCheckNo As Object = lop("CheckNo") & ""
                            Dim lvVipNo As Object = lop("VIPNo") & ""
                            Dim lvCheckAmt As Object = lop("CheckAmt") & ""
                            SendCheckINLINE(lsCheckNo, lvVipNo, lvCheckAmt)
                        End If
                    End If
                    vSQL = "UPDATE TBLINFO Set SeqCount = 0 "
                    vSQL = vSQL + " WHERE TblName = " & QuotStr(mSelectedTbl.TblName, False)
                    goFC.Execute(vSQL)
                Else
                    lsMsg = _T("本桌已點單暫保留, 確定要選取本桌嗎?", "")
                    If Not frmSure.ShowMsg(lsMsg, "", True) Then GoTo Err_Resume
                    vSQL = "UPDATE TBLINFO Set SeqCount = 0, Remark = '' "
                    vSQL = vSQL + " WHERE TblName = " & QuotStr(mSelectedTbl.TblName, False)
                    goFC.Execute(vSQL)
                End If
                ' Both reserved branches end by opening the table as new sequence 0.
                liTblSeq = 0
            Case 0
                liTblSeq = 0
            Case 1
                ' Takes the lowest TblSeq among orders not yet processed (OPDate NULL), without a
                ' bill time or check number, and not voided; its Remark goes on as the bill
                ' process. With no match, liTblSeq stays 0 and lsBillProcess stays empty.
                vSQL = "SELECT TblName, TblSeq, CustTotal, FileDate, OrderAmt, Remark "
                vSQL = vSQL + " FROM OrderH "
                vSQL = vSQL + " Where OPDate is NULL "
                vSQL = vSQL + " And TblName = " & QuotStr(mSelectedTbl.TblName, False)
                vSQL = vSQL + " And (BillTime = '' or BillTime is NULL or CheckNo = '' ) "
                vSQL = vSQL + " And Remark <> " & QuotStr(_T("點單作廢", ""), False)
                vSQL = vSQL + " And Remark <> " & QuotStr(_T("作廢點單", ""), False)
                vSQL = vSQL + " ORDER BY TblSeq "
                lop = goFC.Execute(vSQL)
                If Not lop.EOF Then
                    liTblSeq = ValFS(lop("TblSeq") & "")
                    lsBillProcess = lop("Remark") & ""
                End If

            Case Is > 1
                vSQL = "SELECT TblName, TblSeq, CustTotal, OrderAmt, FileDate "
                vSQL = vSQL + " FROM OrderH "
                vSQL = vSQL + " Where OPDate is NULL "
                vSQL = vSQL + " And TblName = " & QuotStr(mSelectedTbl.TblName, False)
                vSQL = vSQL + " And (BillTime = '' or BillTime is NULL or CheckNo = '' ) "
                vSQL = vSQL + " And Remark <> " & QuotStr(_T("點單作廢", ""), False)
                vSQL = vSQL + " And Remark <> " & QuotStr(_T("作廢點單", ""), False)
                vSQL = vSQL + " ORDER BY TblSeq "
                lop = goFC.Execute(vSQL)
                ' The user chooses among the open orders; cancelling aborts, otherwise
                ' frmSelect.PickDscp is converted into the sequence number.
                If frmSelect.PickRST(lop, _T("桌名|序號|客數|金額|時間", ""), _T("請選擇桌次", ""), False, 40) = False Then
                    GoTo Err_Resume
                End If
                liTblSeq = ValFS(frmSelect.PickDscp)
        End Select

        ' When gsLoginCheck is "Y", the operator must pass LoginCheck for this table before
        ' ordering.
        If gsLoginCheck = "Y" Then
            If Not LoginCheck() Then
                GoTo Err_Resume
            End If
        End If

        ' Sequence 0 is passed for free or just released tables, and an existing TblSeq for open
        ' orders.
        fmAP03.POSOrder(mSelectedTbl.AreaNo, mSelectedTbl.TblNo, mSelectedTbl.TblName, liTblSeq, lsBillProcess)


' Every path ends here, errors included. The redraw disposes the button that raised this click, so
' sender must not be used past this point.
Err_Resume:
        On Error Resume Next
        DispTblInfo(miAreaNo, False)
        lblUserID.Text = gUserID
        If gsTableService = "Y" Then
            Timer1.Enabled = True
        End If
        Exit Sub

ErrorHandler:
        ErrorProc(gPosId & "_cmdTbl_Click")
        Resume Err_Resume
        Resume Next
    End Sub

    ''' <summary>
    ''' Sends empty text to the display given by gvCDType and gvCDPort before a table is opened.
    ''' </summary>
    Private Sub ClearCD()
        Dim TransCloseMsg As String = ""
        On Error GoTo ErrorHandler

        Dim CD20_2x20Go0 As String = ""
        Dim CD20_2x20Go1 As Object = ""
        Dim CD20_2x20Go2 As Object = ""
        Dim CD20_2x20Go3 As Object = ""

        DispCD(gvCDType, gvCDPort, "", "", "")

Err_Resume:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPosId & "_ClearCD")
        Resume Err_Resume
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True unless an error reaches ErrorHandler, which leaves the False set first.
    ''' </summary>
    Private Function InputCustCheck() As Boolean
        On Error GoTo ErrorHandler

        Dim TransCloseMsg As String = ""
        Dim lsTblName As String = ""
        InputCustCheck = False

        InputCustCheck = True

Err_Resume:
        On Error Resume Next
        Exit Function

ErrorHandler:
        ErrorProc(gPosId & "_InputCustCheck")
        Resume Err_Resume
        Resume Next
        Return InputCustCheck
    End Function

    ''' <summary>
    ''' Two gates apply. Tables whose first two characters match the 收支 label are open only to the
    ''' listed groups. Then every group except ADMIN must log in through fmAPLogin, and CASHER only
    ''' when gsCasherNeedCard is "Y". The result is True only when both gates pass; a failure or an
    ''' error keeps the initial False.
    ''' </summary>
    Private Function LoginCheck() As Boolean
        On Error GoTo ErrorHandler

        Dim TransCloseMsg As String = ""
        Dim lsTblName As String = ""
        Dim lsMsg As String
        LoginCheck = False
        If LeftFS(mSelectedTbl.TblName, 2) = _T("收支", "") Then
            Select Case gGrpID
                ' The empty cases are the allowed groups; only Case Else rejects.
                Case "ADMIN"
                Case "IDKIT"
                Case "CASHER"
                Case "POS"
                Case "CHECK"
                Case "CASHERLT"
                Case Else
                    lsMsg = _T("沒有權限使用本桌號", "")
                    frmMsg.ShowMsg(lsMsg, "", False)
                    GoTo Err_Resume
            End Select
        End If


        Select Case gGrpID
            Case "ADMIN"
            Case "CASHER"
                If gsCasherNeedCard = "Y" Then
                    If Not fmAPLogin.ShowLogin(goFC_IDMENU, "") Then GoTo Err_Resume
                End If
            Case Else
                If Not fmAPLogin.ShowLogin(goFC_IDMENU, "") Then GoTo Err_Resume
        End Select
        LoginCheck = True

Err_Resume:
        On Error Resume Next
        Exit Function

ErrorHandler:
        ErrorProc(gPosId & "_LoginCheck")
        Resume Err_Resume
        Resume Next
        Return LoginCheck
    End Function

    ''' <summary>
    ''' Rebuilds the buttons for one area on the currently selected tab, whatever piAreaNo is;
    ''' callers pass miAreaNo, the selected tab's area. One button is made per TBLINFO row whose
    ''' Remark does not start with X, in TblNo order.
    ''' </summary>
    Private Sub DispTblInfo(ByVal piAreaNo As Integer, Optional ByVal pbShowDetail As Boolean = False)
        On Error GoTo ErrorHandler

        Dim liRecNo As Integer
        Dim lop As FitsRS
        Dim lsBillTime As String = ""
        Dim lsTblTag As String = ""

        miAutoRefreshCount = 0
        Dim loBtn As Button
        Dim lvTblInfo As TBLINFO

        ' Copies the controls first, so removing them does not alter the collection being looped
        ' over.
        Dim loOldCtls(Me.tabPage.SelectedTab.Controls.Count - 1) As Control
        Me.tabPage.SelectedTab.Controls.CopyTo(loOldCtls, 0)
        For Each loOldCtl As Control In loOldCtls
            ' A font inherited from the tab is shared and must stay alive; only a button's own font is released.
            Dim loOldFont As Font = Nothing
            If loOldCtl.Font IsNot Me.tabPage.SelectedTab.Font Then loOldFont = loOldCtl.Font
            Me.tabPage.SelectedTab.Controls.Remove(loOldCtl)
            loOldCtl.Dispose()
            If loOldFont IsNot Nothing Then loOldFont.Dispose()
        Next
        Me.tabPage.SelectedTab.Controls.Clear()

        ' Lets pending UI messages run and pauses before querying.
        DoEvents()
        Pause(0.2)

        vSQL = "select * from tblinfo "
        vSQL = vSQL & " where areano = " & piAreaNo
        vSQL = vSQL + " And not (Remark like 'X%') "
        vSQL = vSQL & " order by tblno "

        lop = goFC.Execute(vSQL)
        liRecNo = 0

        Dim lcColor As Color
        Dim lsText As String
        Dim lcColor2 As Color
        Dim lsText2 As String

        While Not lop.EOF

            lvTblInfo = New TBLINFO(lop)
            ' A name or TblType starting with r gives a RoundButton on light grey; otherwise a
            ' flat rectangular Button. The state colour below then replaces the base colour.
            If LeftFS(lvTblInfo.TblName, 1).ToLower = "r" Then
                loBtn = New RoundButton
                loBtn.BackColor = Color.LightGray
            Else
                If lvTblInfo.TblType.ToLower = "r" Then
                    loBtn = New RoundButton
                    loBtn.BackColor = Color.LightGray
                Else
                    loBtn = New Button
                    loBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
                End If
            End If


            ' Hidden while sized, coloured and labelled, then shown just before it is added to the
            ' tab.
            loBtn.Visible = False

            loBtn.Text = lvTblInfo.TblName
            loBtn.Tag = lvTblInfo
            ''Set Basic Control width posx posy
            If lvTblInfo.DispWidth <= 0 Then
                loBtn.Width = ButtonWidth
            Else
                loBtn.Width = lvTblInfo.DispWidth
            End If
            If lvTblInfo.DispHeight <= 0 Then
                loBtn.Height = ButtonHeight
            Else
                loBtn.Height = lvTblInfo.DispHeight
            End If
            ' Without a stored Top, the button goes on a 9-column grid by row position. For
            ' example, liRecNo 11 gives Top Int(11/9)*89+23 = 112 and Left 32+(11 Mod 9)*107 =
            ' 246. liRecNo also counts buttons that have stored positions.
            If lvTblInfo.DispTop <= 0 Then
                loBtn.Top = ((Int(liRecNo / 9)) * 89) + (23)
                loBtn.Left = (MarginLeft + (liRecNo Mod 9) * LeftStop)
            Else
                loBtn.Top = lvTblInfo.DispTop
                loBtn.Left = lvTblInfo.DispLeft
            End If

            Select Case lvTblInfo.SeqCount
                Case Is < 0 '- 保留 )
                    loBtn.BackColor = TransLateColor(mvColorS3, Color.AliceBlue)
                    loBtn.Font = New Font(msTblInfoFont, miTblInfoFontSize1)

                    loBtn.TextAlign = ContentAlignment.MiddleCenter
                    ' getTableDisp3 may supply the whole label; otherwise the Remark goes on a
                    ' second line, and a Remark ending in % turns the button red.
                    If Not getTableDisp3(lvTblInfo.TblName, lsText, lcColor) Then
                        loBtn.Text = loBtn.Text & vbCrLf & lvTblInfo.Remark
                        If RightFS(lvTblInfo.Remark, 1) = "%" Then
                            loBtn.BackColor = Color.Red
                        End If
                    Else
                        loBtn.Text = lsText
                    End If

                Case 0  ''free
                    loBtn.Font = New Font(msTblInfoFont, miTblInfoFontSize0, FontStyle.Bold)
                    loBtn.BackColor = TransLateColor(mvColorS0, Color.AliceBlue)

                Case 1 '- 點單中)
                    Dim lsColor As String
                    ' Without getTableDisp2 data, the button uses the fallback status colour and a
                    ' label of the name followed by (?).
                    If Not getTableDisp2(lvTblInfo.TblName, lsText2, lcColor2) Then
                        lsColor = mvColorS1
                        lcColor2 = mcColorST(1)
                        lsText2 = lvTblInfo.TblName & "(?)"
                    End If
                    loBtn.Font = New Font(msTblInfoFont, miTblInfoFontSize1)
                    loBtn.TextAlign = ContentAlignment.MiddleCenter
                    loBtn.BackColor = lcColor2
                    loBtn.Text = lsText2
    
                ' The label shows the open-order count, so A1 with SeqCount 3 reads A1(3). No own
                ' font is created, so the button inherits the tab's font, which the cleanup loop
                ' above leaves undisposed.
                Case Is > 1 '( 用餐中 2,3,4, )
                    loBtn.BackColor = TranlateColor(mvColorS2, Color.AliceBlue, True)
                    Dim lsText1 As String
                    lsText1 = lvTblInfo.TblName & "(" & lvTblInfo.SeqCount & ")"
                    loBtn.Text = lsText1
            End Select
            liRecNo = liRecNo + 1

            ' Every button shares cmdTbl_Click, which reads the TBLINFO back from Tag.
            AddHandler loBtn.Click, AddressOf cmdTbl_Click

            ' Only names starting with r skip ButtonRectangle; a RoundButton chosen through
            ' TblType still goes through it.
            If LeftFS(lvTblInfo.TblName, 1).ToLower <> "r" Then
                ButtonRectangle(loBtn)
            End If

            loBtn.Visible = True
            Me.tabPage.SelectedTab.Controls.Add(loBtn)

            lop.MoveNext()
        End While

Err_Resume:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPosId & "_DispTblInfo")
        Resume Err_Resume
        Resume Next
    End Sub

    Private Sub tabPage_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabPage.Resize

    End Sub

    ''' <summary>
    ''' Stops Timer1, turns the new tab's Tag (its AreaNo) into miAreaNo, which cmdTbl_Click also
    ''' redraws from, and rebuilds that area. Err_Resume re-enables Timer1 in every case, even
    ''' outside table-service mode.
    ''' </summary>
    Private Sub tabPage_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabPage.SelectedIndexChanged
        On Error GoTo ErrorHandler

        Dim TransCloseMsg As String = ""
        Dim lsTblName As String = ""

        If Me.tabPage.SelectedIndex >= 0 Then
            Timer1.Enabled = False
            miAreaNo = Val(tabPage.SelectedTab.Tag)
            DispTblInfo(miAreaNo)
            DoEvents()
        End If

Err_Resume:
        On Error Resume Next
        DoEvents()
        Timer1.Enabled = True
        Exit Sub

ErrorHandler:
        ErrorProc(gPosId & "_tabPage_SelectedIndexChanged")
        Resume Err_Resume
        Resume Next
    End Sub

End Class
