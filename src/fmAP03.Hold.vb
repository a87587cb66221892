' Holds (parks) the order in the fgTmp grid and recalls it later, and prints a slip of the held
' items. cmdHold_Click branches on mvTblHold: mode "P" stores or recalls the order through
' HoldToPO/HoldToPO_T2 and fmPickPO. Every other mode either hands off to HoldTableService when
' gsTableService is "Y", or saves and loads the grid as a comma-separated text file named from
' gvNoByDate and a hold name. Row 0 of fgTmp is the header, so Rows <= 1 means no items, and that
' test decides between storing and recalling. CheckNewOrder totals head counts and IC amounts over
' unsaved rows, and SaveCustNo writes the member number onto the open ORDERH row with the same
' table-sequence key that HoldTableService builds.
Imports ADODB
Imports C1.Win.C1FlexGrid
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region "Table Service Mode"
    Private Sub cmdHold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHold.Click
        On Error GoTo ErrorHandler
        Dim sMsg As String
        Dim sDate As String
        Dim sHoldTbl As String          '保留桌
        Dim sPO_PICK As String
        Dim sPO_File As String

        sMsg = "" : sHoldTbl = ""

        ' The button stays hidden while the dialogs run so it cannot be pressed twice. ExitSub
        ' shows it again on every path, including after an error.
        sender.visible = False
        DoEvents()

        ' A member transaction in progress blocks holding only for this gvCustApp value.
        If gvCustApp = "MILK" And lblVipNo.Text <> "" Then
            sMsg = "會員交易進行中, 不可暫保留"
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ExitSub
        End If
        Select Case mvTblHold
            Case "P"                    'AP23 PickPO
                ' With an empty grid the click recalls a held order; with items it stores them.
                If fgTmp.Rows <= 1 Then
                    If Not frmDate.PickDate("", "") Then
                        GoTo ExitSub
                    End If
                    sDate = frmDate.DatePicked
                    ' ShowPick fills sPO_PICK. LoadHPCount still runs on cancel so the held-count
                    ' display stays current.
                    If Not fmPickPO.ShowPick(sDate, sPO_PICK) Then
                        LoadHPCount()
                        GoTo ExitSub
                    End If
                    If Not AddOrderPO_2fgTmp(sPO_PICK, False) Then
                        GoTo ExitSub
                    End If
                    ' The recalled key goes into both mvPO_PICK and cmdHold.Tag. A non-empty Tag
                    ' makes the next hold save back to this same order instead of asking for a
                    ' date.
                    mvPO_PICK = sPO_PICK
                    cmdHold.Tag = sPO_PICK
                    If msPickTblHoldLabelOff = "Y" Then chkPrintLabel.Checked = False
                    LoadHPCount()
                    Timer1.Enabled = False
                Else
                    ' Empty Tag means the items were not recalled, so a new date is required. A
                    ' date earlier than today is rejected before anything is written.
                    If cmdHold.Tag = "" Then
                        If Not frmDate.PickDate("", "") Then
                            GoTo ExitSub
                        End If
                        sDate = frmDate.DatePicked
                        If CVDate(sDate) < Today Then
                            sMsg = _T("日期錯誤", "") : frmMsg.ShowMsg(sMsg, "", False)
                            GoTo ExitSub
                        End If
                        If gvCustApp = "T2" Then
                            If HoldToPO_T2(sDate, "") = False Then GoTo ExitSub
                        Else
                            If HoldToPO(sDate, "") = False Then GoTo ExitSub
                        End If
                        LoadHPCount()
                    Else
                        ' If this fails, Tag and mvPO_PICK are kept, so a retry still targets the
                        ' same order. They are cleared only after a successful save.
                        If gvCustApp = "T2" Then
                            If HoldToPO_T2("", cmdHold.Tag) = False Then
                                sMsg = _T("", "")
                                WriteLog(sMsg)
                                GoTo ExitSub
                            End If
                        Else
                            If HoldToPO("", cmdHold.Tag) = False Then
                                sMsg = _T("", "")
                                WriteLog(sMsg)
                                GoTo ExitSub
                            End If
                        End If
                        cmdHold.Tag = ""
                        mvPO_PICK = ""
                        LoadHPCount()
                    End If
                    ' In table-service mode the table status is cleared and the form hides once
                    ' the hold is stored.
                    If gsTableService = "Y" Then
                        fmTblInfo.ClearTblStatus(msTblName)
                        Timer1.Enabled = False
                        Me.Hide()
                    End If
                End If
            Case Else
                ' Table service goes entirely through HoldTableService, and the file-based path
                ' below is skipped.
                If gsTableService = "Y" Then
                    HoldTableService()
                    GoTo ExitSub
                End If

                If fgTmp.Rows <= 1 Then
                    If Not fmPickTblHold.PickItem(sHoldTbl) Then
                        GoTo ExitSub
                    End If
                    ' The path is App.Path, then "HT", then the last six characters of gvNoByDate,
                    ' "_", the hold name and ".txt". For example, with hold name A1 and suffix X
                    ' the file is HTX_A1.txt. HoldTableService uses the same pattern with
                    ' msTblName.
                    sPO_File = App.Path & "\HT" & RightFS(gvNoByDate, 6) & "_" & sHoldTbl & ".txt"
                    fgTmp.LoadGrid(sPO_File, FileFormatEnum.TextComma, FileFlags.None, System.Text.Encoding.Default)
                    ' The file is deleted right after loading, so each held order can be recalled
                    ' only once.
                    System.IO.File.Delete(FSPath(sPO_File))
                    If msPickTblHoldLabelOff = "Y" Then chkPrintLabel.Checked = False
                Else
                    If Not fmPickTblHold.ShowSave(sHoldTbl) Then
                        GoTo ExitSub
                    End If
                    sPO_File = App.Path & "\HT" & RightFS(gvNoByDate, 6) & "_" & sHoldTbl & ".txt"
                    ' Saving under an existing hold name overwrites that file.
                    fgTmp.SaveGrid(sPO_File, FileFormatEnum.TextComma, FileFlags.None, System.Text.Encoding.Default)
                    Dim vMemo As String
                    vMemo = ""
                    ' For this gvCustApp value a memo is asked for, with cancel leaving it empty,
                    ' and the slip is printed twice.
                    If gvCustApp = "LANRAREL" Then
                        If frmANumKey.ShowInput(vMemo, "") = False Then
                            vMemo = ""
                        End If
                    End If
                    If mvTblHoldPrint = "Y" Then
                        PrintPreOrder(sHoldTbl, vMemo)
                        If gvCustApp = "LANRAREL" Then
                            PrintPreOrder(sHoldTbl, vMemo)
                        End If
                    End If
                    ' The grid is reduced to its header only after the file is written and any
                    ' slip printed.
                    fgTmp.Rows = 1
                    frmMsg.ShowMsg(sHoldTbl, "", False)
                End If
                ' Totals are recalculated after the grid was loaded or cleared.
                CalcTotal()
        End Select

ExitSub:
        On Error Resume Next
        sender.visible = True
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_cmdHold_Click")
        GoTo ExitSub
        Resume Next
    End Sub

    ''' <summary>
    ''' Holds the current table in table-service mode. It records or marks the table in the
    ''' database, saves the grid to the HT file, clears the grid and table status, and hides the
    ''' form.
    ''' </summary>
    Private Sub HoldTableService()
        On Error GoTo ErrorHandler
        Dim i As Integer
        Dim iSEQ As Integer
        Dim sMsg As String
        Dim sFile As String
        Dim sFileMemo As String
        Dim oOH1 As ORDERH

        sMsg = ""
        sFileMemo = ""

        ' An empty grid only shows a message and changes nothing.
        If fgTmp.Rows <= 1 Then
            sMsg = _T("還沒有點菜, 保留什麼呢?", "") : DisplblMsg(lblMsg, sMsg, 0)
            GoTo ErrorExit
        End If

        oOH1 = New ORDERH
        ' Tables whose name starts with the pre-order prefix get an ORDERH record and a printed
        ' slip. All other tables are only marked in TBLINFO.
        If LeftFS(msTblName, 2) = _T("預點", "") Then
            ' miTblSeq 0 means no sequence has been assigned yet, so GetTblSeq supplies one.
            ' OrderPID is the table name, a dash and the sequence; table "X" with sequence 3 gives
            ' "X-3", the same key SaveCustNo uses.
            If miTblSeq = 0 Then
                If Not GetTblSeq(gvNoByDate, msAreaNo, msTblNo, msTblName, iSEQ) Then
                    sMsg = _T("取號錯誤", "") & ":" & msAreaNo & "/" & msTblNo & "/" & msTblName
                    WriteAPLog(App.EXEName, "HoldTableService", sMsg, Nothing)
                    frmMsg.ShowMsg(sMsg, "", False)
                    GoTo ErrorExit
                End If
                miTblSeq = iSEQ
                oOH1.OrderPID = msTblName & "-" & CStr(miTblSeq)
                oOH1.TblSeq = miTblSeq
                oOH1.OrderDate = gOPDate
                oOH1.AreaNo = CInt(Val(msAreaNo))
                oOH1.TblNo = CInt(Val(msTblNo))
                oOH1.TblName = msTblName
                oOH1.TblSeq = miTblSeq
                oOH1.OrderAmt = lblOrderAmt.Tag
                oOH1.CustTotal = cmdCustTotal.Tag
                oOH1.CustCount01 = mvCustCount01
                oOH1.CustCount02 = mvCustCount02
                oOH1.CustCount03 = mvCustCount03
                oOH1.CustCount04 = mvCustCount04
                oOH1.Remark = _T("暫保留", "")
                oOH1.StoreID = gStoreID
                oOH1.UserID = gUserID
                oOH1.POSID = gPOSID
                oOH1.AddNew(goFC)

                ' i receives the affected row count. Anything other than one row is logged and
                ' shown, but the hold still continues. The SeqCount >= 0 condition leaves rows set
                ' to -1 untouched.
                vSQL = "UPDATE TBLINFO SET SeqCount = SeqCount + 1"
                vSQL = vSQL & " WHERE TblName = " & QuotStr(msTblName, False)
                vSQL = vSQL & " And SeqCount >= 0 "
                goFC.Execute(vSQL, i)
                If i <> 1 Then
                    sMsg = _T("更新桌次輪序失敗", "")
                    DisplblMsg(lblMsg, sMsg, 0)
                    WriteLog("HoldTableService" & sMsg)
                End If
            End If
            ' When a sequence already existed, no new record is added, and the key is rebuilt here
            ' so the slip can still print.
            If oOH1.OrderPID = "" Then oOH1.OrderPID = msTblName & "-" & CStr(miTblSeq)
            WriteLog("HoldTableService:PrintPreOrder")
            PrintPreOrder(oOH1.OrderPID, "")
        Else
            ' The memo comes from lblTitle.Tag, with the default hold text used when it is empty.
            If lblTitle.Tag = "" Then
                sFileMemo = _T("暫保留", "")
            Else
                sFileMemo = lblTitle.Tag
            End If
            ' Only a row whose SeqCount is still 0 is changed, so a table already numbered or
            ' already marked is left as it is.
            vSQL = " Update TblINFO SET SeqCount = -1 "
            vSQL = vSQL & " , Remark = " & QuotStr(sFileMemo, False)
            vSQL = vSQL & " Where AreaNo = " & msAreaNo
            vSQL = vSQL & " And TblNo = " & msTblNo
            vSQL = vSQL & " And SeqCount = 0  "
            goFC.Execute(vSQL, i)   '狀態-1表已結單
        End If

        ' The file is named as in cmdHold_Click with msTblName as the hold name, so the same file
        ' pattern can reload it there.
        sFile = App.Path & "\HT" & RightFS(gvNoByDate, 6) & "_" & msTblName & ".txt"
        fgTmp.SaveGrid(sFile, FileFormatEnum.TextComma, FileFlags.None, System.Text.Encoding.Default)
        fgTmp.Rows = 1

        ' The table status is cleared by area and name whichever branch ran above.
        vSQL = "Update tblinfo set status = '' "
        vSQL = vSQL & " Where AreaNo = " & msAreaNo
        vSQL = vSQL & "   And TblName = " & QuotStr(msTblName, False)
        goFC.Execute(vSQL, i)
        Timer1.Enabled = False
        Me.Hide()
ExitSub:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_HoldTableService")
' Validation failures jump here, skipping ErrorProc, and leave through the same exit.
ErrorExit:
        GoTo ExitSub
        Resume Next
    End Sub
#End Region

    ''' <summary>
    ''' Prints a slip headed by psOrderPID, with an optional memo, the time, the user and every
    ''' fgTmp row. If no usable printer is found it logs and returns without printing.
    ''' </summary>
    Private Sub PrintPreOrder(ByVal psOrderPID As String, ByVal psMemo As String)
        On Error GoTo ErrorHandler
        Dim sMsg As String
        Dim iCnt As Integer
        Dim sPrinter As String

        ' The printer is chosen in this order: order printer, bill printer, then the CPrinter
        ' registry value under AP7, then under BK3.
        sPrinter = msOrderPrinter
        If sPrinter = "" Then sPrinter = msBillPrinter
        If sPrinter = "" Then sPrinter = GetSetting(AppName:="AP7", Section:="KP", Key:="CPrinter")
        If sPrinter = "" Then sPrinter = GetSetting(AppName:="BK3", Section:="KP", Key:="CPrinter")

        If sPrinter = "" Then
            sMsg = _T("PrintPreOrder:未設定出單機", "")
            WriteLog(sMsg)
            GoTo ExitSub
        End If
        If frmTM88.IsPrinterInstalled(sPrinter) = False Then
            sMsg = _T("PrintPreOrder:出單機未安裝:", "") & sPrinter
            WriteLog(sMsg)
            GoTo ExitSub
        End If

        With frmTM88.vsp
            .Device = sPrinter
            .StartDoc()
            ' With this separator, "#" splits columns and ";" ends a row in every AddTable string
            ' below.
            .TableSep = "#;"
            Dim iLeft As Integer = 90
            Dim iTop As Integer = 100

            Dim sFmt As String
            Dim sPrtData As String
            iCnt = 0
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterBottom

            ' Positions are absolute from iTop and iLeft. The rule lines run from iLeft to iLeft +
            ' 3650 to match the table width.
            .CurrentY = iTop + 100
            .CurrentX = iLeft + 500
            .FontSize = 15
            .FontBold = True
            .Paragraph = psOrderPID
            .LineSpacing = 110
            .SpaceBefore = 50
            .FontSize = 12
            If psMemo <> "" Then
                .CurrentY = .CurrentY + 100
                .Paragraph = psMemo
            End If
            .CurrentY = .CurrentY + 100
            .Paragraph = _T("時間: ", "") & FormatFS(Now(), "HH:mm:ss")
            .Paragraph = _T("人員: ", "") & gUserID & vbCrLf

            .CurrentY = .CurrentY + 50
            .DrawLine(iLeft, .CurrentY, iLeft + 3650, .CurrentY)
            .FontBold = False
            .TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
            ' The column header row is left, centre and right aligned with widths 2250, 700 and
            ' 700.
            sFmt = "<2250#^700#>700"
            sPrtData = "      品名#數量#金額;"
            .AddTable(sFmt, "", sPrtData)

            .FontBold = False
            .DrawLine(iLeft, .CurrentY, iLeft + 3650, .CurrentY)
            .CurrentY = .CurrentY + 100
            sFmt = "2400#>450#>800"
            Dim iRec As Integer
            Dim sItemName As String
            Dim sItemNote As String
            Dim sTmpQty1 As String
            Dim sTmpQty2 As String
            Dim sTmpQty3 As String

            ' Each row prints column 1 as the name, with column 2 appended after a dash when
            ' present, then column 3, then column 4. For example, "Tea", "L", "2", "60" becomes
            ' "Tea-L#2#60;".
            For iRec = 1 To fgTmp.Rows - 1
                sPrtData = ""
                sItemName = fgTmp(iRec, 1)
                sTmpQty3 = fgTmp(iRec, 3)
                sTmpQty1 = fgTmp(iRec, 4)
                sTmpQty2 = fgTmp(iRec, 2)
                sItemNote = fgTmp(iRec, FGTMP_ItemNote)

                If sTmpQty2 = "" Then
                    sPrtData = sPrtData & sItemName & "#"
                Else
                    sPrtData = sPrtData & sItemName & "-" & sTmpQty2 & "#"
                End If
                sPrtData = sPrtData & sTmpQty3 & "#"
                sPrtData = sPrtData & sTmpQty1 & ";"
                .AddTable(sFmt, "", sPrtData)
                iCnt = iCnt + 1

                ' A note prints as its own indented row and is not included in iCnt.
                If sItemNote <> "" Then
                    sPrtData = "   " & sItemNote & ";"
                    .AddTable("<3500;", "", sPrtData)
                End If
            Next

            .DrawLine(iLeft, .CurrentY, iLeft + 3650, .CurrentY)

            .FontSize = 12
            .FontBold = False
            .CurrentY = .CurrentY + 50
            ' The footer count equals the number of grid rows printed.
            .Paragraph = _T(" <共", "") & CStr(iCnt) & _T("項>", "")

            .EndDoc()
        End With
ExitSub:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_PrintPreOrder")
        GoTo ExitSub
        Resume Next
    End Sub

    ''' <summary>
    ''' Switches the form's buttons into table-service layout. In msPOS02Mode "Y", OK and Query are
    ''' hidden; otherwise OK is shown and Query is relabelled.
    ''' </summary>
    Public Sub SetTableServie()
        On Error GoTo ErrorHandler
        Dim sMsg As String
        Dim sFile As String

        sMsg = "" : sFile = ""
        lblProgID.Visible = False
        cmdExit.Text = _T("離開", "")
        cmdCashCheck.Visible = False
        cmdCustTotal.Visible = True
        If msPOS02Mode = "Y" Then
            cmdOK.Visible = False
            cmdQuery.Visible = False
        Else
            cmdOK.Visible = True
            cmdQuery.Text = _T("查單", "")
        End If
ExitSub:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_SetTableService")
        GoTo ExitSub
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True unless an availability check fails or an error occurs, and sets pbHasNewItem
    ''' when any unsaved row exists. mvIC_ADDAMT and mvIC_DEDUCT restart at zero on each call, while
    ''' mvCustCount01 to 04 are added to without a reset.
    ''' </summary>
    Private Function CheckNewOrder(ByRef pbHasNewItem As Boolean) As Boolean
        On Error GoTo ErrorHandler
        Dim dAmt As Decimal
        Dim iCustCount As Integer
        Dim iCustTotal As Integer
        Dim iRec As Integer
        Dim iRNo As Integer
        Dim sItemCode As String
        Dim dPrice As Decimal
        Dim dAvailQty As Decimal
        Dim iRC As Integer
        Dim sCode As String
        Dim sTmpQty As String
        Dim sTmpName As String
        Dim sTmpPrice As String
        Dim sTmpTaste As String
        Dim dTmpQty As Decimal
        Dim sParent As String
        Dim sTmpType As String
        Dim dCustCount As Decimal
        Dim iC1 As Integer
        Dim dCount As Decimal
        Dim dCashQty As Decimal
        Dim f As Object
        Dim sDelMark As String
        Dim bKeepHc As Boolean

        CheckNewOrder = False : dAmt = 0
        pbHasNewItem = False : bKeepHc = False
        f = 0
        mvIC_ADDAMT = 0 : mvIC_DEDUCT = 0
        iCustCount = 0
        ' The existing head count from cmdCustTotal.Tag is the baseline that new heads are added
        ' to.
        iCustTotal = ValFS(cmdCustTotal.Tag)
        For iRec = 1 To fgTmp.Rows - 1
            '處理新增之商品
            iRNo = ValFS(fgTmp(iRec, FGTMP_RNo))
            ' A record number of 0 marks a row not yet saved, and only such rows are examined.
            If iRNo = 0 Then
                pbHasNewItem = True
                sTmpName = fgTmp(iRec, 1)
                sTmpType = fgTmp(iRec, 7)
                sParent = fgTmp(iRec, 6)
                dPrice = ValFS(fgTmp(iRec, 5))
                dTmpQty = ValFS(fgTmp(iRec, 4))
                dAmt = dAmt + dTmpQty
                dCustCount = ValFS(fgTmp(iRec, 3))
                dAvailQty = ValFS(fgTmp(iRec, FGTMP_AvailQty))
                sDelMark = fgTmp(iRec, FGTMP_DelMark)
                sTmpTaste = fgTmp(iRec, 9)

                sCode = fgTmp(iRec, 2)
                sItemCode = fgTmp(iRec, Fgtmp_ItemCode)

                ' Column 3 acts as the head count. HC rows, H1 to H4 rows, and S1/SN/SD rows whose
                ' code is "(人)" add heads. H1 to H4 also feed their own per-category totals.
                Select Case sTmpType
                    Case "S1", "SN", "SD"
                        If sCode = "(人)" Then
                            iCustCount = iCustCount + dCustCount
                        End If
                    Case "HC"
                        iCustCount = iCustCount + dCustCount
                    Case "S2", "SX"
                        dCashQty = dCashQty + dCustCount
                    Case "H1"
                        mvCustCount01 = mvCustCount01 + dCustCount
                        iCustCount = iCustCount + dCustCount
                    Case "H2"
                        mvCustCount02 = mvCustCount02 + dCustCount
                        iCustCount = iCustCount + dCustCount
                    Case "H3"
                        mvCustCount03 = mvCustCount03 + dCustCount
                        iCustCount = iCustCount + dCustCount
                    Case "H4"
                        mvCustCount04 = mvCustCount04 + dCustCount
                        iCustCount = iCustCount + dCustCount
                End Select
                Select Case fgTmp(iRec, 2)
                    Case "S2", "SX"
                        bKeepHc = True
                        dCashQty = dCashQty + dCustCount
                End Select

                ' Stock is checked only for a positive available quantity. A failure returns False
                ' at once, so cmdCustTotal is not updated.
                If dAvailQty > 0 Then
                    If Not CheckAvailQty(fgTmp(iRec, 8), sTmpName, dAvailQty, dCustCount) Then
                        GoTo ExitSub
                    End If
                End If

                '增加會員卡加值及抵扣金額之確認
                If gvICType <> "" Then
                    ' For a top-up row with sParent "N", the amount is column 4. Otherwise it is
                    ' read from the name starting at character 6, times the quantity; a name
                    ' ending in 500 with quantity 2 adds 1000.
                    If LeftFS(sTmpName, 4) = _T("IC加值", "") Then
                        If sParent = "N" Then
                            mvIC_ADDAMT = mvIC_ADDAMT + dTmpQty
                        Else
                            Dim dAddAmt As Decimal
                            dAddAmt = ValFS(Mid(sTmpName, 6))
                            dAddAmt = dAddAmt * dCustCount
                            mvIC_ADDAMT = mvIC_ADDAMT + dAddAmt
                        End If
                    End If
                    If LeftFS(sTmpName, 4) = _T("IC抵扣", "") Then
                        mvIC_DEDUCT = mvIC_DEDUCT + dTmpQty
                    End If
                End If
            End If
        Next
        ' The total changes only when new heads were found; for example, a Tag of 4 plus 3 new
        ' heads shows 7.
        If iCustCount > 0 Then
            cmdCustTotal.Tag = iCustTotal + iCustCount
            cmdCustTotal.Text = cmdCustTotal.Tag & _T("人", "")
        End If
        CheckNewOrder = True

ExitSub:
        On Error Resume Next
        Exit Function

ErrorHandler:
        ErrorProc(gPOSID & "_CheckNewOrder")
        GoTo ExitSub
        Resume Next
    End Function

    ''' <summary>
    ''' Writes "CN:" and the member number into the Remark of the open ORDERH row keyed by table
    ''' name and sequence. It runs only when both a sequence and a member number exist.
    ''' </summary>
    Private Sub SaveCustNo()
        On Error GoTo ErrorHandler
        Dim s As String
        Dim sMsg As String

        s = msTblName & "-" & miTblSeq

        If miTblSeq > 0 And lblVipNo.Text <> "" Then
            Dim remark As String
            remark = "CN:" & lblVipNo.Text

            vSQL = "UPDATE ORDERH SET Remark = " & QuotStr(remark, False)
            vSQL = vSQL & " WHERE OrderPID = " & QuotStr(s, False)
            ' OPDate IS NULL restricts the update to an order not yet closed. Zero or several
            ' matches show a message instead of failing.
            vSQL = vSQL & "   AND OPDate IS NULL"
            goFC.Execute(vSQL, vRecAffected)
            If vRecAffected <> 1 Then
                sMsg = _T("無法將會員編號寫入備註", "")
                DisplblMsg(lblMsg, sMsg, 0)
            End If
        End If

ExitSub:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_SaveCustNo")
        GoTo ExitSub
        Resume Next
    End Sub
End Class
