' Sets up the order-entry form's panels and devices at start-up, and backs up production orders at
' day end. The layout code sizes and stacks the menu-type, function, item and note panels and
' fills them with buttons. The payment-key panel is then filled from a payment menu type, found in
' MENUTYPE or in a parameter, and DispPayItem pages those keys, so the pay button list must be
' built before anything can show. Other routines pick a colour theme from a parameter, restore the
' default table from the registry, test the customer-display and scale ports, and export changed
' PO_H orders into a backup folder. Every routine traps errors, passes a tag to bmBase.ErrorProc
' and then leaves, so a failed step leaves the form partly set up rather than stopping start-up.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Private f As Integer

    '將各按鈕的背景色改為 淺灰色，象Word 的色碼
    Private Sub SetBackStyle()
        Dim vBackStyle As String
        On Error GoTo PROC_ERR
        vBackStyle = ""
        goFC.GetParamValue("BackStyle", vBackStyle)
        ' An empty or missing BackStyle leaves the designer colours as they are. Any value other
        ' than SGREY or FITS falls through the Select and changes nothing either.
        If vBackStyle = "" Then Exit Sub
        Select Case vBackStyle
            ' SGREY turns the panels pale blue-grey and the main command keys gold, gives the
            ' quantity, order and check keys pastel groups, and sets the grid background to the
            ' panel colour.
            Case "SGREY"
                pnlMenuType.BackColor = Color.FromArgb(214, 230, 232)
                pnlFunc.BackColor = Color.FromArgb(214, 230, 232)
                pnlMenuNote.BackColor = Color.FromArgb(214, 230, 232)
                pnlMenuItem.BackColor = Color.FromArgb(214, 230, 232)
                pnlItemAdjust.BackColor = Color.FromArgb(214, 230, 232)
                pnlCheck.BackColor = Color.FromArgb(214, 230, 232)
                pnlOrder.BackColor = Color.FromArgb(214, 230, 232)
                pnlPayItem.BackColor = Color.FromArgb(214, 230, 232)
                cmdPrevPage.BackColor = Color.FromArgb(243, 243, 243)
                cmdNextPage.BackColor = Color.FromArgb(243, 243, 243)
                cmdCashDrawer.BackColor = Color.Gold
                lblProgID.BackColor = Color.Gold
                cmdShowCheck.BackColor = Color.Gold
                cmdOK.BackColor = Color.Gold
                cmdMultiDiscount.BackColor = Color.Gold
                cmdItemDO.BackColor = Color.Gold
                cmdItemDiscount.BackColor = Color.Gold
                cmdCashCheck.BackColor = Color.Gold
                cmdLogOut.BackColor = Color.Gold
                cmdItemReturn.BackColor = Color.Gold
                pnlTop.BackColor = Color.FromArgb(239, 246, 253)
                cmdTakeOut.BackColor = Color.FromArgb(255, 255, 192)
                cmdFree.BackColor = Color.FromArgb(255, 255, 192)
                cmdQtyMinus.BackColor = Color.FromArgb(192, 255, 255)
                cmdQtyAdd.BackColor = Color.FromArgb(192, 255, 255)
                cmdQty.BackColor = Color.FromArgb(192, 255, 255)
                chkChangeItem.BackColor = Color.FromArgb(255, 255, 192)
                cmdItemNote.BackColor = Color.FromArgb(255, 255, 192)
                cmdHold.BackColor = Color.FromArgb(255, 255, 192)
                cmdExtPay.BackColor = Color.FromArgb(255, 192, 192)
                lblTitle.BackColor = Color.FromArgb(172, 209, 209)
                cmdJoinCheck.BackColor = Color.FromArgb(255, 224, 192)
                cmdSplitCheck.BackColor = Color.FromArgb(255, 224, 192)
                lblInvAlert.BackColor = Color.FromArgb(255, 192, 255)
                cmdSplitOrder.BackColor = Color.FromArgb(255, 255, 192)
                chkNoPrintKB.BackColor = Color.FromArgb(239, 246, 253)
                chkPrintOrder.BackColor = Color.FromArgb(239, 246, 253)
                chkPrintLabel.BackColor = Color.FromArgb(239, 246, 253)

                fgTmp.BackColorBkg = Color.FromArgb(214, 230, 232)
            ' FITS recolours only the panels, the top strip and the grid background; button
            ' colours stay as designed.
            Case "FITS"
                pnlMenuType.BackColor = Color.FromArgb(107, 148, 166)
                pnlFunc.BackColor = Color.FromArgb(107, 148, 166)
                pnlMenuNote.BackColor = Color.FromArgb(107, 148, 166)
                pnlMenuItem.BackColor = Color.FromArgb(107, 148, 166)
                pnlItemAdjust.BackColor = Color.FromArgb(107, 148, 166)
                pnlCheck.BackColor = Color.FromArgb(107, 148, 166)
                pnlOrder.BackColor = Color.FromArgb(107, 148, 166)
                pnlPayItem.BackColor = Color.FromArgb(107, 148, 166)
                pnlTop.BackColor = Color.FromArgb(239, 246, 253)
                fgTmp.BackColorBkg = Color.FromArgb(107, 148, 166)
        End Select

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Call bmBase.ErrorProc("SetBackStyle")
        Resume PROC_EXIT
    End Sub
    Private Sub initPayItemDisp()
        Dim iPos As Integer
        Dim lvRs As FitsRS
        Dim lvTmp As String
        Dim i As String
        On Error GoTo PROC_ERR

        lvTmp = ""
        i = ""
        ' msPayTypeNo is cleared first, so an empty query result is detected below instead of
        ' keeping a type from an earlier call.
        msPayTypeNo = ""
        vSQL = "SELECT TypeNO FROM MENUTYPE"
        ' Looks for a menu type whose name starts with either payment prefix. Only the first
        ' returned row is used, and with no ORDER BY the database decides which row comes first
        ' when several match.
        vSQL = vSQL & " WHERE TypeName Like " & QuotStr(_T("支付", "") & "%", False)
        vSQL = vSQL & "    or TypeName Like " & QuotStr(_T("付款", "") & "%", False)
        lvRs = goFC.Execute(vSQL, 0)
        If Not lvRs.EOF Then
            msPayTypeNo = lvRs("TypeNo")
        End If
        If msPayTypeNo = "" Then
            ' Falls back to the CheckPayTypeNo parameter. If that is missing too, the type stays
            ' empty, a log line is written and the pay panel is not made visible.
            If goFC.GetParamValue("CheckPayTypeNo", msPayTypeNo) = False Then
                msPayTypeNo = ""
            End If
        End If

        If msPayTypeNo = "" Then
            Call bmBase.WriteLog("沒有支付類項目")
        Else
            ' A value may list several types separated by slash or comma, and only the first is
            ' kept: "12/15" becomes "12,15" and then "12".
            msPayTypeNo = msPayTypeNo.Replace("/", ",")
            iPos = InStr(msPayTypeNo, ",")
            If iPos > 0 Then
                msPayTypeNo = Mid(msPayTypeNo, 1, iPos - 1)
            End If
            ' An empty item number draws the first page. DispPayItem draws nothing unless
            ' initMenuDisp has already filled mPayItemList.
            Call DispPayItem(msPayTypeNo, "")
            pnlPayItem.Visible = True
        End If
PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Call bmBase.ErrorProc(gPOSID & "_initPayItemDisp")
        Resume PROC_EXIT

    End Sub
    Private Sub DispPayItem(ByVal psTypeNo As String, ByVal psItemNo As String)
        Dim i As Integer
        Dim piUbnd As Integer
        Dim plRecCount As Integer
        Dim lvRs As FitsRS

        On Error GoTo PROC_ERR

        '第一顆按鈕紀錄總頁數，多頁時，最後一顆紀錄 下一頁的 itemNo
        piUbnd = mPayItemList.Count
        ' With no pay buttons created the routine does nothing, so AddButtonToPanel for pnlPayItem
        ' must run first.
        If piUbnd > 0 Then
            vSQL = "SELECT Count(*) as RecCount FROM MENUITEM "
            ' Val keeps only the leading number, so the type goes into the SQL as a bare integer;
            ' text with no leading digits becomes 0.
            vSQL = vSQL & " WHERE TypeNo = " & CStr(Val(psTypeNo))
            lvRs = goFC.Execute(vSQL, 0)
            ' The count covers every item of the type, not only those from psItemNo on. Once a
            ' type needs paging, every later page of it also takes the paging branch.
            plRecCount = CInt(lvRs("RecCount"))

            vSQL = "SELECT * FROM MENUItem"
            vSQL = vSQL & " WHERE TypeNo = " & CStr(Val(psTypeNo))
            If psItemNo = "" Then ''畫首頁
            Else
                ' A later page restarts from the ItemNo stored in the next-page key's Tag.
                vSQL = vSQL & " And ItemNo >= " & CStr(Val(psItemNo))
            End If
            vSQL = vSQL & " ORDER BY ItemNo"
            lvRs = goFC.Execute(vSQL, 0)
            i = 0
            If plRecCount > piUbnd Then '有多頁的需求
                Do While Not lvRs.EOF
                    mPayItemList(i).Text = lvRs("ItemName")
                    mPayItemList(i).Tag = lvRs("Remark")
                    mPayItemList(i).Visible = True
                    i = i + 1
                    ' The last button becomes a next-page key, and its Tag holds the ItemNo of the
                    ' record after the one just shown. The next call filters ItemNo >= that value,
                    ' so the next page starts from that item. For example, 15 buttons and 20 items put items
                    ' on buttons 0 to 13 and the next-page key on button 14.
                    If i >= piUbnd - 1 Then '最後一頁按鈕 下一頁的itemNo
                        mPayItemList(i).Text = "下一頁"
                        lvRs.MoveNext()
                        If lvRs.EOF Then
                            mPayItemList(i).Tag = ""
                        Else
                            mPayItemList(i).Tag = lvRs("ItemNo")
                        End If
                        Exit Do
                    End If
                    lvRs.MoveNext()
                Loop
                ' When the rows run out before the next-page slot, this hides the unused buttons
                ' before the last one and labels the last button next-page with an empty Tag. For
                ' example, with 15 buttons and 20 items the second page fills buttons 0 to 5,
                ' hides 6 to 13 and leaves button 14 as next-page with an empty Tag.
                Do While i < piUbnd - 1
                    mPayItemList(i).Visible = False
                    i = i + 1
                    If i < piUbnd - 1 Then
                        mPayItemList(piUbnd - 1).Text = "下一頁"
                        mPayItemList(piUbnd - 1).Tag = ""
                    End If
                Loop
            Else
                ' Single page: each button gets an item name with its Remark in the Tag, and the
                ' loop stops once every button is used.
                Do While Not lvRs.EOF
                    mPayItemList(i).Text = lvRs("ItemName")
                    mPayItemList(i).Tag = lvRs("Remark")
                    mPayItemList(i).Visible = True
                    i = i + 1
                    If i >= piUbnd Then Exit Do
                    lvRs.MoveNext()
                Loop
                ' Hides the buttons left over after the last item, so names from an earlier type
                ' do not stay on screen.
                Do While i < piUbnd
                    mPayItemList(i).Visible = False
                    i = i + 1
                Loop
            End If
        End If
PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Call bmBase.ErrorProc(gPOSID & "_DispPayItem")
        Resume PROC_EXIT
    End Sub
    Public Sub initMenuDisp()
        Dim plItemRowCount, plTypeRowCount, plNoteRowCount As Integer
        Dim lvTmp As String
        Dim vReturn As String
        Dim vUnused As String
        On Error GoTo PROC_ERR

        vReturn = ""
        vUnused = ""

        ' The menu panel and the check panel are placed at the same corner and overlap, so the one
        ' in front is what the cashier sees.
        pnlMenu.Top = 3
        pnlMenu.Left = 3

        '訂位轉初使畫面. 要等資料讀到畫面才顯示
        pnlCheck.Top = 3
        pnlCheck.Left = 3
        pnlCheck.SendToBack()

        ' Item rows default to 5. MenuItemRow replaces the default only when it is greater than 1,
        ' so 0 or 1 keeps 5.
        plItemRowCount = 5
        plTypeRowCount = SetTypeRow()  '該欄原開單，品項類都放在同一欄. 可設不同欄時，更改此程式
        plNoteRowCount = SetNoteRow()

        msMenuFontName = goFC.Param("MenuFontName", "")

        lvTmp = goFC.Param("MenuItemRow", "")
        If ValFS(lvTmp) > 1 Then
            plItemRowCount = CType(ValFS(lvTmp), Integer)
        End If

        ' The three areas together may not exceed FGTMP_MenuRemark rows, and the item area gives
        ' up rows to fit. For example, a limit of 10 with 3 type rows and 2 note rows cuts item
        ' rows to 5. If type and note rows alone reach the limit, the item count becomes zero or
        ' less.
        If plItemRowCount + plTypeRowCount + plNoteRowCount > FGTMP_MenuRemark Then
            plItemRowCount = FGTMP_MenuRemark - (plTypeRowCount + plNoteRowCount)
            vReturn = _T("自動調整品項顯示列數:" & plItemRowCount, "")
            Call bmBase.WriteLog(vReturn)
        End If

        '20130115
        pnlMenuNote.Height = plNoteRowCount * 40

        '20130115: 統一註記或功能鍵之高度
        '   統一註記區需與功能區相同高度.
        If plNoteRowCount < 1 Then
            ' Without a note area, fewer type rows get taller buttons: 55 px per row up to 3 rows,
            ' 50 px at 4 rows and 45 px from 5 rows. With a note area, type rows are always 45 px.
            If plTypeRowCount < 4 Then
                pnlMenuType.Height = plTypeRowCount * 55
            ElseIf plTypeRowCount < 5 Then
                pnlMenuType.Height = plTypeRowCount * 50
            Else
                pnlMenuType.Height = plTypeRowCount * 45
            End If

        Else ' 有 "統一註記" 
            pnlMenuType.Height = plTypeRowCount * 45
        End If
        ' Panels stack top to bottom as type, function, items, notes. The item panel takes what is
        ' left of 670 px after the type height, the note height and 110 px more. For example, 3
        ' type rows and no notes give a 165 px type panel and a 395 px item panel.
        pnlFunc.Top = pnlMenuType.Height
        pnlMenuItem.Top = pnlFunc.Top + pnlFunc.Height
        pnlMenuItem.Height = 670 - pnlMenuType.Height - pnlMenuNote.Height - 110

        pnlMenuNote.Top = pnlMenuItem.Top + pnlMenuItem.Height

        ' Buttons are created only after the panel sizes are set. The item panel gets 7 as its
        ' third argument for the T2 customer setting and 6 otherwise.
        Call AddButtonToPanel(pnlMenuType, plTypeRowCount, 6, mTypeButtonList)
        If gvCustApp = "T2" Then
            Call AddButtonToPanel(pnlMenuItem, plItemRowCount, 7, mItemButtonList)
        Else
            Call AddButtonToPanel(pnlMenuItem, plItemRowCount, 6, mItemButtonList)
        End If

        Call AddButtonToPanel(pnlMenuNote, plNoteRowCount, 8, mNoteButtonList)
        Call DispMENUTYPE("")

        '付款key 
        Call AddButtonToPanel(pnlPayItem, 3, 5, mPayItemList)

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Call bmBase.ErrorProc(gPOSID & "_initMenuDisp")
        Resume PROC_EXIT
    End Sub
    Private Sub initDefTblNo()
        Dim lvAreaNo As String
        Dim lvRs As FitsRS

        On Error GoTo PROC_ERR

        ' The area comes from the AP7/WS/DispTBLarea registry value and defaults to area 1 when
        ' blank.
        lvAreaNo = GetSetting("AP7", "WS", "DispTBLarea", "")
        If Trim(lvAreaNo) = "" Then
            lvAreaNo = "1"
        End If

        vSQL = "Select * From TBLINFO"
        vSQL = vSQL & " WHERE AreaNo = " & CStr(Val(lvAreaNo))
        ' mvDefTblNo goes through Val like the area, so an empty default table becomes 0 in the
        ' query.
        vSQL = vSQL & "   and TblNo = " & CStr(Val(mvDefTblNo))
        lvRs = goFC.Execute(vSQL, 0)
        If Not lvRs.EOF Then
            ' mvDefTblName is set only when the table row exists; otherwise it keeps any earlier
            ' value.
            mvDefTblName = lvRs("TblName") & ""
        End If

        mvDefAreaNo = lvAreaNo
        ' The current table fields and the table button change only when both a default table
        ' number and a name are present. The area is stored as the default either way.
        If mvDefTblNo <> "" And mvDefTblName <> "" Then
            msTblNo = CStr(Val(mvDefTblNo))
            msAreaNo = mvDefAreaNo
            msTblName = mvDefTblName
            cmdTbl.Text = msTblName
        End If

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Call bmBase.ErrorProc(gPOSID & "_initDefTblNo")
        Resume PROC_EXIT
    End Sub
    Private Sub initCDport()
        Dim KD_Port As IntPtr
        Dim lvCDspeed As Integer
        Dim lvMsg As String
        Dim lvTmp As String
        Dim vParam As String
        On Error GoTo PROC_ERR

        lvMsg = ""
        lvTmp = ""
        lvCDspeed = 9600

        vParam = ""
        ' A missing InitCDtext parameter is created with a welcome text and stored, so later runs
        ' read it back.
        If goFC.GetParamValue("InitCDtext", vParam) = False Then
            vParam = "<<< Welcome >>>"
            goFC.SetParamValue("InitCDtext", vParam)
        End If

        ' LED8N runs at 2400 baud and other serial types at 9600. SCREEN, SCREENFS, SCREEN2 and an
        ' empty type never open a port; only SCREEN writes the run marker file and shows the two
        ' display forms.
        Select Case gvCDType
            Case "LED8N"
                lvCDspeed = 2400
            Case "SCREEN"
                WriteText("S", "C:\Image\POS.RUN", Nothing)
                fmCustDisp.Show()
                fmCustDisp2L.Show()

                Exit Sub
            Case "SCREENFS", "SCREEN2"
                Exit Sub
            Case ""
                Exit Sub
        End Select

        ' The port is opened only as a test and closed again at once. DispCD is then given the
        ' port name, not this handle.
        If PortOpen(gvCDPort, KD_Port, lvCDspeed, 0, 1000, 8) = False Then
            lvMsg = _T("客顯器通訊埠開啟錯誤", "")
            frmMsg.ShowMsg(lvMsg, "", False)
            Call bmBase.WriteLog(lvMsg)
        Else
            Call PortClose(KD_Port)
            Pause(0.1)
            lvMsg = _T("CD通訊埠:", "") & gvCDPort & _T("型別:", "") & gvCDType
            Call bmBase.WriteLog((lvMsg))
            '    2009.12.9  顯示聯拓設備開櫃後顯示  LED8N "貴賓您好"
            ' LED 客顯機秦命令置為後 固定顯示金額為 0.0
            If gvCDType = "LED8N" Then
                vParam = "0.0"
            End If
            DispCD(gvCDType, gvCDPort, vParam, "", "")

        End If

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Call bmBase.ErrorProc(gPOSID & "_initCDport")
        Resume PROC_EXIT
    End Sub
    Private Sub initWeightScale()
        Dim lvPortStr As IntPtr
        Dim lvMsg As String
        Dim lvAP7 As String

        On Error GoTo PROC_ERR
        lvMsg = ""
        lvAP7 = ""

        ' Scale type and port come from the AP7/Weight registry section, and with no port
        ' configured nothing is checked.
        msWeightType = GetSetting("AP7", "Weight", "WeightType", "")
        msWeightPort = GetSetting("AP7", "Weight", "WeightPort", "")
        '20100907從   AE3-30A 秤重機送來的資料. 全為 ascii 數字值 30h ~ 39h.  要轉成資料值 0~9
        If msWeightPort = "" Then
        Else
            ' 20100916 加不同秤重機 
            Select Case msWeightType
                Case ""
                ' Only these scale models are tested at 9600 baud, and the port is closed straight
                ' after. Failure shows a message, success only writes a log line, and any other
                ' type is ignored without a message.
                Case "AE3-30", "AM3", "ACS-V1", "AWH3", "AE3-30A", "DI-166"
                    If PortOpen(msWeightPort, lvPortStr, 9600, 0, 1000, 8) = False Then
                        lvMsg = _T("連接秤重機失敗", "") & msWeightPort
                        frmMsg.ShowMsg(lvMsg, "", False)
                    Else
                        PortClose(lvPortStr)
                        lvMsg = _T("連接秤重機:", "") & msWeightType & "/" & msWeightPort
                        bmBase.WriteLog(lvMsg)
                    End If
            End Select
        End If

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Call bmBase.ErrorProc(gPOSID & "_initWeightScale")
        Resume PROC_EXIT
    End Sub
    Private Sub genProdOrder(ByVal pvOPDate As Object, ByVal pvBakPath As Object)
        Dim lvRs As FitsRS
        Dim lvMsg As String
        Dim lvCopyFile
        Dim lvOrderNo
        Dim lvStatus
        Dim lvUpdDate

        On Error GoTo PROC_ERR

        '當日+中日+預約 => 當日+當日預約+異日預約
        vSQL = "Select OrderNo, Status  , amt, UpdDate from PO_H "
        ' Picks orders that ship or were ordered on the operation date, except OrderType 1. With
        ' no such orders the routine returns without logging.
        vSQL = vSQL & " Where (ShipDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & "    or OrderDate = " & goFC.QuotDate(pvOPDate)
        vSQL = vSQL & " ) And OrderType <> '1' "
        vSQL = vSQL & " Order by orderno "
        lvRs = goFC.Execute(vSQL, 0)
        If lvRs.EOF Then
            Exit Sub
        End If

        lvMsg = _T("處理PO備份", "") & ":genProdOrder"
        Call bmBase.WriteLog(lvMsg)

        Do While Not lvRs.EOF
            lvOrderNo = lvRs("OrderNo") & ""
            lvStatus = lvRs("Status") & ""
            lvUpdDate = lvRs("UpdDate") & ""
            ' Orders with an empty Status or an empty UpdDate are skipped with a log line; only
            ' the rest are exported.
            If lvStatus = "" Then
                lvMsg = _T("無異動", "") & ":" & lvOrderNo
                Call bmBase.WriteLog(lvMsg)
            Else
                If lvUpdDate = "" Then
                    lvMsg = _T("無更新", "") & ":" & lvOrderNo
                    Call bmBase.WriteLog(lvMsg)
                Else
                    ' On export failure the error goes to the application log and the loop moves
                    ' on to the next order.
                    If GenPOFile(App.Path & "\..\DAT", lvOrderNo) = False Then '產生POxxxx.txt
                        lvMsg = _T("GenPOFile失敗", "") & ":" & lvOrderNo
                        WriteAPLog(App.EXEName, _T("日結備份PO檔", ""), lvMsg, Nothing)
                    Else
                        ' The backup file name joins order and store: order 1001 at store 05 gives
                        ' PO1001_05.txt, copied from the DAT folder.
                        lvCopyFile = "PO" & lvOrderNo & "_" & gStoreID & ".txt"

                        ' Folder creation, deletion of an older copy and the copy itself run with
                        ' errors ignored, so a failed copy for one order does not stop the others.
                        ' Normal error trapping is restored afterwards.
                        On Error Resume Next
                        If DirExists(pvBakPath & "\PO") = False Then  '日結備份目錄
                            MkDir(pvBakPath & "\PO")
                        End If

                        ' An existing backup of the same order is deleted first, so FileCopy
                        ' replaces it.
                        If FileExists(pvBakPath & "\PO\" & lvCopyFile) = True Then
                            Kill(pvBakPath & "\PO\" & lvCopyFile)
                        End If
                        FileCopy(App.Path & "\..\DAT\" & lvCopyFile, pvBakPath & "\PO\" & lvCopyFile)
                        On Error GoTo PROC_ERR
                    End If
                End If
            End If
            lvRs.MoveNext()
        Loop

PROC_EXIT:
        On Error Resume Next
        Exit Sub

PROC_ERR:
        Call bmBase.ErrorProc("fmAP03_genProdOrder")
        Resume PROC_EXIT

    End Sub

End Class
