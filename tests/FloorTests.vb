Imports System.Drawing
Imports Xunit

' Session and floor (exit, log-in, menu, timers, tables, split).
Public Class FloorTests
    Implements IDisposable

    Public Sub New()
        Harness.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Harness.Restore()
    End Sub

    ' Types a user and password into the log-in dialog and confirms.
    Private Shared Sub AnswerLogin(ByVal psUser As String, ByVal psPwd As String)
        Harness.Reply(Of fmAPLogin)("確定", pvFill:=Sub(f)
                                                    f.txtUserID.Text = psUser
                                                    f.txtPwd.Text = psPwd
                                                End Sub)
    End Sub

    ' Log out on the order screen logs in again (fmAPLogin) and shows the new user.
    <Fact>
    Public Sub LogOutLogsInAgain()
        Dim lvForm = Harness.OrderScreen()
        lvForm.lblUserID.Text = ""
        AnswerLogin("ADMIN", "1234")
        lvForm.cmdLogOut.PerformClick()
        Assert.Equal("ADMIN", lvForm.lblUserID.Text)
        Assert.Equal("ADMIN", gGrpID)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With StartPOS = Y the program label opens the menu (fmAPMenu); 點單作業 returns.
    <Fact>
    Public Sub ProgramLabelOpensMenu()
        Dim lvForm = Harness.OrderScreen()
        Dim lsOld = gsStartPOS
        gsStartPOS = "Y"
        Try
            Harness.Click(Of fmAPMenu)("點單作業")
            Harness.Raise(lvForm.lblProgID, "OnClick")
            Assert.True(lvForm.Visible)
            Assert.Empty(Harness.Unexpected)
        Finally
            gsStartPOS = lsOld
        End Try
    End Sub

    ' ADMIN clicks the user label and reads the day's log.
    <Fact>
    Public Sub UserLabelShowsLog()
        Dim lvForm = Harness.OrderScreen()
        WriteLog("FloorTests log line")
        Harness.Reply(Of frmMsg)("確定")
        Harness.Raise(lvForm.lblUserID, "OnClick")
        Assert.Contains("FloorTests log line", Harness.Texts.Last)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' Opens a table on the floor map (table service) and leaves its order screen with 結束;
    ' returns the table the order screen showed.
    Private Shared Function OpenTable(ByVal pvMap As fmTblInfo, ByVal psTable As String) As String
        Dim lsTable = ""
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmAP03 OrElse Not f.Visible OrElse Not f.Enabled Then Return False
                           lsTable = CType(f, fmAP03).cmdTbl.Text
                           CType(f, fmAP03).cmdExit.PerformClick()
                           Return True
                       End Function)
        Harness.ClickButton(pvMap.tabPage, psTable)
        Return lsTable
    End Function

    ' The floor map of table service (the home screen), shown; the order screen hidden.
    Private Shared Function ShowMap() As fmTblInfo
        gsTableService = "Y"
        Harness.Forms.fmAP03.Dispose()
        SetTableServiceForms()
        Dim lvMap = Harness.Forms.fmTblInfo
        lvMap.Show()
        Application.DoEvents()
        Return lvMap
    End Function

    Private Shared Sub CloseMap(ByVal pvMap As fmTblInfo)
        gsTableService = "N"
        pvMap.Dispose()
        Harness.Forms.fmAP03.Dispose()
    End Sub

    ' Table service: a table on the floor map opens the order screen for it; 結束 there
    ' only hides the order screen, frees the table, and the map takes the next table.
    <Fact>
    Public Sub TableButtonOpensOrder()
        Dim lvMap = ShowMap()
        Try
            Assert.Equal("A3", OpenTable(lvMap, "A3"))
            Assert.Equal("", Harness.Scalar("SELECT Status FROM TBLINFO WHERE TblName = 'A3'"))
            Assert.Equal("A3", OpenTable(lvMap, "A3"))
            Assert.Empty(Harness.Unexpected)
        Finally
            CloseMap(lvMap)
        End Try
    End Sub

    ' Counter service: 桌號 opens the table picker (fmTblInfo.ShowTbl); the picked table
    ' becomes the order's table. 客數 takes the guest count.
    <Fact>
    Public Sub CounterPicksTableAndGuests()
        Dim lvForm = Harness.OrderScreen()
        Dim lbShown = False
        Dim lvShown As EventHandler = Sub() lbShown = True
        AddHandler Harness.Forms.fmTblInfo.Shown, lvShown
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmTblInfo OrElse Not lbShown Then Return False
                           Harness.FindButton(f, "A2").PerformClick()
                           Return True
                       End Function)
        lvForm.cmdTbl.PerformClick()
        RemoveHandler Harness.Forms.fmTblInfo.Shown, lvShown
        Assert.Equal("A2", lvForm.cmdTbl.Text)
        Harness.Key("4")
        lvForm.cmdCustTotal.PerformClick()
        Assert.Equal("4人", lvForm.cmdCustTotal.Text)
        Assert.True(lvForm.Enabled)
        Assert.Empty(Harness.Unexpected)
    End Sub

    ' With 訂位/備註 ticked a free table is reserved with the typed remark; 重新整理 shows it.
    <Fact>
    Public Sub ReserveTable()
        Dim lvMap = ShowMap()
        Try
            lvMap.tabPage.SelectedIndex = 1     '二樓
            lvMap.chkTblRemark.Checked = True
            Harness.Key("王先生 7點")
            Harness.ClickButton(lvMap.tabPage, "B1")
            Assert.Equal(-1, CInt(Harness.Scalar("SELECT SeqCount FROM TBLINFO WHERE TblName = 'B1'")))
            lvMap.cmdRefresh.PerformClick()
            Assert.NotNull(Harness.FindButton(lvMap.tabPage, "B1" & vbCrLf & "王先生 7點"))
            Assert.Empty(Harness.Unexpected)
        Finally
            Harness.Scalar("UPDATE TBLINFO SET SeqCount = 0, Remark = '' WHERE TblName = 'B1' RETURNING 1")
            CloseMap(lvMap)
        End Try
    End Sub

    ' Tables F1 and F2 (area 2) with the open sittings F1-1 (牛肉麵 180) and F2-1 (紅茶 50).
    Private Shared Sub SeedSittings()
        DropSittings()
        goFC.Execute("INSERT INTO TBLINFO (AreaNo, TblNo, TblName, SeqCount) VALUES (2, 11, 'F1', 1), (2, 12, 'F2', 1)")
        goFC.Execute("INSERT INTO ORDERH (OrderPID, TblName, TblSeq, AreaNo, TblNo, CustTotal, OrderAmt) VALUES ('F1-1', 'F1', 1, 2, 11, 2, 180), ('F2-1', 'F2', 1, 2, 12, 1, 50)")
        goFC.Execute("INSERT INTO ORDERI (OrderPID, TblName, TblSeq, TypeNo, ItemName, Qty, Price, Amt) VALUES ('F1-1', 'F1', 1, 1, '牛肉麵', 1, 180, 180), ('F1-1', 'F1', 1, 1, '炒青菜', 1, 80, 80), ('F2-1', 'F2', 1, 2, '紅茶', 1, 50, 50)")
        goFC.Execute("UPDATE ORDERH SET OrderAmt = 260 WHERE OrderPID = 'F1-1'")
    End Sub

    Private Shared Sub DropSittings()
        goFC.Execute("DELETE FROM OCHECK WHERE CheckNo IN (SELECT CheckNo FROM ORDERH WHERE TblName IN ('F1', 'F2'))")
        goFC.Execute("DELETE FROM ORDERI WHERE TblName IN ('F1', 'F2')")
        goFC.Execute("DELETE FROM ORDERH WHERE TblName IN ('F1', 'F2')")
        goFC.Execute("DELETE FROM TBLINFO WHERE TblName IN ('F1', 'F2')")
    End Sub

    ' Opens table F1 on the floor map and runs pvDo on its order screen once it is up; pvAnswers
    ' queues the answers to the dialogs that pvDo opens.
    Private Shared Sub OnTableF1(ByVal pvMap As fmTblInfo, ByVal pvDo As Action(Of fmAP03), ByVal pvAnswers As Action)
        pvMap.tabPage.SelectedIndex = 1     '二樓
        Harness.Answer(Function(f)
                           If TypeOf f IsNot fmAP03 OrElse Not f.Visible OrElse Not f.Enabled Then Return False
                           f.BeginInvoke(New Action(Sub() pvDo(CType(f, fmAP03))))
                           Return True
                       End Function)
        pvAnswers()
        pvMap.tabPage.SelectedTab.Controls.OfType(Of Button).First(Function(b) CType(b.Tag, TBLINFO).TblName = "F1").PerformClick()
    End Sub

    ' 換桌 moves sitting F1-1 to the free table A4 (fmChangeTBL).
    <Fact>
    Public Sub ChangeTableMovesSitting()
        SeedSittings()
        Dim lvMap = ShowMap()
        Try
            Harness.Answer(Function(f)
                               If TypeOf f IsNot fmChangeTBL OrElse Not f.Visible Then Return False
                               Dim lvChg = CType(f, fmChangeTBL)
                               lvChg.lstFrom.SelectedIndex = lvChg.lstFrom.FindString("F1-1")
                               lvChg.lstTo.SelectedIndex = lvChg.lstTo.FindStringExact("F2")
                               f.BeginInvoke(New Action(AddressOf lvChg.cmdOK.PerformClick))
                               Return True
                           End Function)
            Harness.Click(Of frmSure)("是")
            lvMap.cmdChgTable.PerformClick()
            Assert.Equal(2, CInt(Harness.Scalar("SELECT COUNT(*) FROM ORDERI WHERE OrderPID = 'F2-2' AND TblName = 'F2'")))
            Assert.Equal("0 2", Harness.Scalar("SELECT string_agg(SeqCount::text, ' ' ORDER BY TblName) FROM TBLINFO WHERE TblName IN ('F1', 'F2')"))
            Assert.Empty(Harness.Unexpected)
        Finally
            CloseMap(lvMap)
            DropSittings()
        End Try
    End Sub

    ' 併桌結帳 moves the balance of F1-1 to F2-1 (fmSelectTBL) and frees F1, unlocked.
    <Fact>
    Public Sub JoinCheckMovesBalance()
        SeedSittings()
        Dim lvMap = ShowMap()
        Try
            OnTableF1(lvMap, Sub(pvForm)
                                 pvForm.cmdShowCheck.PerformClick()      '結帳 opens the checkout panel
                                 pvForm.cmdJoinCheck.PerformClick()
                             End Sub,
                      Sub()
                          Harness.Reply(Of fmSelectTBL)("確定", pvFill:=Sub(f) f.lvList.FindItemWithText("F2-1").Selected = True)
                          Harness.Click(Of frmMsg)("確定")
                      End Sub)
            Assert.Equal(310D, CDec(Harness.Scalar("SELECT OrderAmt FROM ORDERH WHERE OrderPID = 'F2-1'")))
            Assert.Equal(0D, CDec(Harness.Scalar("SELECT OrderAmt FROM ORDERH WHERE OrderPID = 'F1-1'")))
            Assert.Equal("0|", Harness.Scalar("SELECT SeqCount || '|' || Status FROM TBLINFO WHERE TblName = 'F1'"))
            Assert.Empty(Harness.Unexpected)
        Finally
            CloseMap(lvMap)
            DropSittings()
        End Try
    End Sub

    ' 拆單 moves the ticked line of F1-1 to the new sitting F1-2 (fmSplitOrder).
    <Fact>
    Public Sub SplitOrderMovesLine()
        SeedSittings()
        Dim lvMap = ShowMap()
        Try
            OnTableF1(lvMap, Sub(pvForm) pvForm.cmdSplitOrder.PerformClick(),
                      Sub()
                          Harness.Answer(Function(f)
                                             If TypeOf f IsNot fmSplitOrder OrElse Not f.Visible Then Return False
                                             CType(f, fmSplitOrder).lstItem.SetItemChecked(1, True)
                                             f.BeginInvoke(New Action(AddressOf CType(f, fmSplitOrder).cmdOK.PerformClick))
                                             Return True
                                         End Function)
                          Harness.Click(Of frmMsg)("確定")
                      End Sub)
            Assert.Equal("炒青菜", Harness.Scalar("SELECT ItemName FROM ORDERI WHERE OrderPID = 'F1-2'"))
            Assert.Equal("180.00 80.00", Harness.Scalar("SELECT string_agg(OrderAmt::text, ' ' ORDER BY OrderPID) FROM ORDERH WHERE TblName = 'F1'"))
            Assert.Equal(2, CInt(Harness.Scalar("SELECT SeqCount FROM TBLINFO WHERE TblName = 'F1'")))
            Assert.Empty(Harness.Unexpected)
        Finally
            CloseMap(lvMap)
            DropSittings()
        End Try
    End Sub

    ' 拆帳 splits the balance of F1-1 (260) in two: the new sitting F1-2 takes 130.
    <Fact>
    Public Sub SplitCheckInTwo()
        SeedSittings()
        Dim lvMap = ShowMap()
        Try
            OnTableF1(lvMap, Sub(pvForm)
                                 pvForm.cmdShowCheck.PerformClick()
                                 pvForm.cmdSplitCheck.PerformClick()
                             End Sub,
                      Sub()
                          Harness.Key("2")
                          Harness.Click(Of fmSlipInvoice)("確定拆帳")
                          Harness.Click(Of frmMsg)("確定")
                      End Sub)
            Assert.Equal("130.00 130.00", Harness.Scalar("SELECT string_agg(OrderAmt::text, ' ' ORDER BY OrderPID) FROM ORDERH WHERE TblName = 'F1'"))
            Assert.Equal(2, CInt(Harness.Scalar("SELECT SeqCount FROM TBLINFO WHERE TblName = 'F1'")))
            Assert.Empty(Harness.Unexpected)
        Finally
            CloseMap(lvMap)
            DropSittings()
        End Try
    End Sub

    ' A FuncA button captioned 拆單 splits one unit of the picked line into a line of its own.
    <Fact>
    Public Sub FuncSplitItemTakesOneUnit()
        Harness.Param("FuncA", "拆單")
        Dim lvForm = Harness.OrderScreen("牛肉麵")
        lvForm.fgTmp.Row = 1
        lvForm.cmdQtyAdd.PerformClick()
        lvForm.fgTmp.Row = 1
        lvForm.cmdFuncA.PerformClick()
        Assert.Equal("牛肉麵 1 牛肉麵 1", lvForm.fgTmp(1, 1) & " " & lvForm.fgTmp(1, 3) & " " & lvForm.fgTmp(2, 1) & " " & lvForm.fgTmp(2, 3))
        Assert.Empty(Harness.Unexpected)
        lvForm.Dispose()
    End Sub

    ' The order screen's timer takes a new business date from xxPARAM, shows 訂單 for an
    ' open pre-order, counts the held pre-orders on 預點單 and scrolls the notice of RunMsg.txt.
    <Fact>
    Public Sub OrderTimerSyncsAndAlerts()
        Dim lsOPDate = gOPDate, lsNoByDate = gvNoByDate
        Dim lsNewDate = Format(CDate(gOPDate).AddDays(1), "yyyy/MM/dd")
        Dim lsMsgFile = FSPath(App.Path & "\..\DAT\RunMsg.txt")
        Dim lsNotice = "今日公休提早打烊, 請於八點前結帳, 謝謝大家的配合"
        Harness.Param("ShowMPOStatus", "Y")
        Harness.Param("TblHold", "P")
        Dim lsShip = lsNewDate     'the form the timer's queries compare ShipDate with (QuotDate)
        goFC.Execute("INSERT INTO PO_H (OrderNo, OrderType, Status, ShipDate) VALUES ('G1PO1', 'ND', '新訂單', '" & lsShip & "'), ('G1HP1', 'HP', '', '" & lsShip & "')")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(lsMsgFile))
        IO.File.WriteAllText(lsMsgFile, lsNotice)
        Dim lvForm = Harness.OrderScreen()
        Try
            Harness.Param("OPDate", lsNewDate)
            For liTick As Integer = 1 To 11
                Harness.Raise(lvForm.Timer1, "OnTick")
            Next
            Assert.Equal(lsNewDate, lvForm.lblDate.Text)
            Assert.True(lvForm.cmdPOQuery.Visible)
            Assert.Equal("預點單(1)", lvForm.cmdHold.Text)
            Assert.Contains("請於八點前結帳", lvForm.lblMsg.Text)      'the notice scrolls through the 50 wide message line
            Assert.Empty(Harness.Unexpected)
        Finally
            gOPDate = lsOPDate : gvNoByDate = lsNoByDate
            goFC.Execute("DELETE FROM PO_H WHERE OrderNo IN ('G1PO1', 'G1HP1')")
            IO.File.Delete(lsMsgFile)
            lvForm.Dispose()
        End Try
    End Sub

    ' While the day's KP_ERR file exists the floor map's timer turns the title red, and the
    ' title opens the file.
    <Fact>
    Public Sub KitchenErrorTurnsTitleRed()
        Dim lsFile = FSPath(gBK35EXEPATH & "\KP_ERR_" & gvNoByDate & ".TXT")
        IO.File.WriteAllText(lsFile, "KP1 列印失敗 A1 牛肉麵")
        Dim lvMap = ShowMap()
        Try
            For liTick As Integer = 1 To 20
                Harness.Raise(lvMap.Timer1, "OnTick")
            Next
            Assert.Equal(Color.Red, lvMap.lblTitle.BackColor)
            Harness.Reply(Of frmMsg)("確定")
            Harness.Raise(lvMap.lblTitle, "OnClick")
            Assert.Contains("列印失敗", Harness.Texts.Last)
            Assert.Empty(Harness.Unexpected)
        Finally
            IO.File.Delete(lsFile)
            CloseMap(lvMap)
        End Try
    End Sub

    ' MILK: the daily close stamps the open sitting with the business date, frees its
    ' table, moves xxPARAM OPDate on and writes the day's DD file.
    <Fact>
    Public Sub AutoDailyCloseStampsTheDay()
        Dim lsOPDate = gOPDate
        Harness.Param("OPDate", lsOPDate)      ' the close moves it on
        Dim lsDDFile = FSPath(App.Path & "\..\DAT\DD" & Format(CDate(gOPDate), "yyyyMMdd") & "_" & gStoreID & ".TXT")
        SeedSittings()
        Dim lvForm = Harness.Forms.fmAP03
        Try
            lvForm.AutoDailyClose()
            Assert.Equal(Format(CDate(lsOPDate).AddDays(1), "yyyy/MM/dd"), Harness.Scalar("SELECT ParamValue FROM xxPARAM WHERE ParamID = 'OPDate'"))
            Assert.Equal(CDate(lsOPDate), CDate(Harness.Scalar("SELECT OPDate FROM ORDERH WHERE OrderPID = 'F1-1'")))
            Assert.Equal(0, CInt(Harness.Scalar("SELECT SeqCount FROM TBLINFO WHERE TblName = 'F1'")))
            Assert.True(IO.File.Exists(lsDDFile))
            Assert.Empty(Harness.Unexpected)
        Finally
            DropSittings()
            IO.File.Delete(lsDDFile)
            lvForm.Dispose()
        End Try
    End Sub

End Class
