Imports System.Windows.Forms
Imports Xunit

' Test helpers: opens the program's settings and database once, and answers the program's modal
' dialogs from a timer that ticks inside their message loop.
Friend Module Harness

    Private mbReady As Boolean = False
    Private ReadOnly mvAnswers As New Queue(Of Func(Of Form, Boolean))
    Private WithEvents mvTimer As Timer
    Private ReadOnly mvSeen As New Dictionary(Of Form, Date)

    ''' <summary>The texts of the modal dialogs that no queued answer took: closed after 3 s.</summary>
    Public ReadOnly Unexpected As New List(Of String)

    ''' <summary>The texts of the dialogs that Reply answered, in order.</summary>
    Public ReadOnly Texts As New List(Of String)

    Private mdStart As Date
    Private ReadOnly mvUndo As New List(Of Action)

    Public Sub Init()
        mvAnswers.Clear()
        Unexpected.Clear()
        Texts.Clear()
        mdStart = Now.AddSeconds(-1)
        TaskkillDone()
        If mbReady Then Return
        bmMain.LoadSettings()
        ' Mono flushes the VB registry (SaveSetting) on a timer due 3 s after a write; unloading the tests'
        ' domain as such a timer fires can hang Mono, so the run ends after they have fired.
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub(s, e) Threading.Thread.Sleep(3500)
        gUserID = "ADMIN"
        gGrpID = "ADMIN"
        StartTimer()
        mbReady = True
    End Sub

    ''' <summary>Waits for the taskkill that the program starts, not waited for, after a CTK query: a user
    ''' acts after it has run (a CTK.exe started sooner would be ended too).</summary>
    Public Sub TaskkillDone()
        Dim lvWatch = Stopwatch.StartNew()
        Do While lvWatch.ElapsedMilliseconds < 5000 AndAlso IO.Directory.GetDirectories("/proc").Any(
                Function(d)
                    Try
                        Return IO.File.ReadAllText(d & "/cmdline").Split(ChrW(0)).Any(Function(a) IO.Path.GetFileName(a) = "taskkill")
                    Catch
                        Return False    ' not a process, or ended meanwhile
                    End Try
                End Function)
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>The program's default form instances (fmAP03, fmTblInfo, frmMsg ...).</summary>
    Public ReadOnly Property Forms As AP03.My.MyProject.MyForms
        Get
            Return AP03.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>Queues an answer: the next open form for which pvAnswer returns True is done with.</summary>
    Public Sub Answer(ByVal pvAnswer As Func(Of Form, Boolean))
        mvAnswers.Enqueue(pvAnswer)
        StartTimer()
    End Sub

    Private Sub StartTimer()
        If mvTimer Is Nothing Then
            mvTimer = New Timer With {.Interval = 50}
            mvTimer.Start()
        End If
    End Sub

    ''' <summary>Queues a click on the button with this text on the next form of type T.</summary>
    Public Sub Click(Of T As Form)(ByVal psButtonText As String)
        Answer(Function(f)
                   If TypeOf f IsNot T OrElse Not f.Visible Then Return False
                   Dim lvButton = FindButton(f, psButtonText)
                   If lvButton Is Nothing Then Return False
                   lvButton.PerformClick()
                   Return True
               End Function)
    End Sub

    Public Function FindButton(ByVal pvParent As Control, ByVal psText As String) As Button
        For Each lvControl As Control In pvParent.Controls
            If TypeOf lvControl Is Button AndAlso lvControl.Text.Replace("&", "") = psText Then Return lvControl
            Dim lvFound = FindButton(lvControl, psText)
            If lvFound IsNot Nothing Then Return lvFound
        Next
        Return Nothing
    End Function

    ''' <summary>Clicks the button with this text on the form (or panel).</summary>
    Public Sub ClickButton(ByVal pvParent As Control, ByVal psText As String)
        Dim lvButton = FindButton(pvParent, psText)
        If lvButton Is Nothing Then Throw New Exception("no button " & psText)
        lvButton.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The texts of a form's labels and text boxes.</summary>
    Public Function AllText(ByVal pvParent As Control) As String
        Dim lsText As String = ""
        For Each lvControl As Control In pvParent.Controls
            If TypeOf lvControl Is Label OrElse TypeOf lvControl Is TextBox Then lsText &= lvControl.Text & " "
            lsText &= AllText(lvControl)
        Next
        Return lsText
    End Function

    Private Sub mvTimer_Tick(sender As Object, e As EventArgs) Handles mvTimer.Tick
        ' a dialog already hidden whose ShowDialog has not returned yet: the next answer waits for it
        Dim lbClosing = Application.OpenForms.Cast(Of Form).Any(Function(o) o.Modal AndAlso Not o.Visible)
        For Each lvForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If mvAnswers.Count > 0 AndAlso Not lbClosing AndAlso mvAnswers.Peek()(lvForm) Then
                mvAnswers.Dequeue()
                mvSeen.Clear()
                Exit For
            End If
            If lvForm.Visible AndAlso lvForm.Modal Then
                If Not mvSeen.ContainsKey(lvForm) Then mvSeen(lvForm) = Now
                If Now.Subtract(mvSeen(lvForm)).TotalSeconds > 3 Then
                    mvSeen.Remove(lvForm)
                    Unexpected.Add(lvForm.Name & ": " & AllText(lvForm))
                    lvForm.Hide()
                End If
            End If
        Next
    End Sub

    ''' <summary>Queues: the next form T, once enabled, has its text kept in Texts, pvFill run on it and
    ''' the button clicked after this tick (the click may open the next dialog); psText: only a form
    ''' whose text holds it.</summary>
    Public Sub Reply(Of T As Form)(ByVal psButton As String, Optional ByVal psText As String = "", Optional ByVal pvFill As Action(Of T) = Nothing)
        Answer(Function(f)
                   If TypeOf f IsNot T OrElse Not f.Visible OrElse Not f.Enabled OrElse Not AllText(f).Contains(psText) Then Return False
                   Dim lvButton = FindButton(f, psButton)
                   If lvButton Is Nothing OrElse Not lvButton.Enabled Then Return False
                   Dim lvPage As Control = lvButton
                   Do Until lvPage Is Nothing
                       If TypeOf lvPage Is TabPage Then CType(lvPage.Parent, TabControl).SelectedTab = lvPage
                       lvPage = lvPage.Parent
                   Loop
                   Texts.Add(AllText(f))
                   If pvFill IsNot Nothing Then pvFill(CType(f, T))
                   f.BeginInvoke(New Action(AddressOf lvButton.PerformClick))
                   Return True
               End Function)
    End Sub

    ''' <summary>Queues: psValue typed into the next keypad (frmNumKey or frmANumKey) and OK.</summary>
    Public Sub Key(ByVal psValue As String)
        Answer(Function(f)
                   If Not f.Visible OrElse Not f.Enabled Then Return False
                   If TypeOf f Is frmNumKey Then
                       CType(f, frmNumKey).txtInput.Text = psValue
                       CType(f, frmNumKey).cmdOK.PerformClick()
                   ElseIf TypeOf f Is frmANumKey Then
                       CType(f, frmANumKey).txtInput.Text = psValue
                       CType(f, frmANumKey).cmdOK.PerformClick()
                   Else
                       Return False
                   End If
                   Return True
               End Function)
    End Sub

    ''' <summary>Queues: row piRow of the next frmCombo list picked and OK.</summary>
    Public Sub Pick(ByVal piRow As Integer)
        Answer(Function(f)
                   If TypeOf f IsNot frmCombo OrElse Not f.Visible Then Return False
                   CType(f, frmCombo).fgCode.Row = piRow
                   CType(f, frmCombo).cmdOK.PerformClick()
                   Return True
               End Function)
    End Sub

    ''' <summary>Raises a control's or a timer's own event (psOnEvent: "OnClick", "OnDoubleClick", "OnTick").</summary>
    Public Sub Raise(ByVal pvTarget As Object, ByVal psOnEvent As String)
        pvTarget.GetType().GetMethod(psOnEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pvTarget, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>Types keys on a form as the keyboard or a barcode scanner does (KeyPreview).</summary>
    Public Sub TypeKeys(ByVal pvForm As Form, ByVal psKeys As String)
        Dim lvOnKeyPress = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each lc As Char In psKeys
            lvOnKeyPress.Invoke(pvForm, {New KeyPressEventArgs(lc)})
        Next
    End Sub

    ''' <summary>Sets a registry value for this test; Restore puts the old one back.</summary>
    Public Sub Setting(ByVal psApp As String, ByVal psSection As String, ByVal psKey As String, ByVal psValue As String)
        Dim lsOld As String = GetSetting(psApp, psSection, psKey, Chr(0))
        mvUndo.Insert(0, Sub() If lsOld = Chr(0) Then DeleteSetting(psApp, psSection, psKey) Else SaveSetting(psApp, psSection, psKey, lsOld))
        SaveSetting(psApp, psSection, psKey, psValue)
    End Sub

    ''' <summary>Sets an xxPARAM value for this test; Restore puts the old one back.</summary>
    Public Sub Param(ByVal psID As String, ByVal psValue As String)
        Dim lvOld = Scalar("SELECT ParamValue FROM xxPARAM WHERE ParamID = '" & psID & "'")
        mvUndo.Insert(0, Sub() If lvOld Is Nothing Then goFC.Execute("DELETE FROM xxPARAM WHERE ParamID = '" & psID & "'") Else goFC.Execute("UPDATE xxPARAM SET ParamValue = '" & lvOld & "' WHERE ParamID = '" & psID & "'"))
        goFC.Execute("INSERT INTO xxPARAM (ParamID, ParamValue) VALUES ('" & psID & "', '" & psValue & "') ON CONFLICT (ParamID) DO UPDATE SET ParamValue = EXCLUDED.ParamValue")
    End Sub

    ''' <summary>Runs psSQL when the test is done (Restore).</summary>
    Public Sub Undo(ByVal psSQL As String)
        mvUndo.Add(Sub() goFC.Execute(psSQL))
    End Sub

    ''' <summary>For the Dispose of a test class: lets the clicks still posted run, then puts back what
    ''' Setting, Param and Undo changed.</summary>
    Public Sub Restore()
        Dim ldEnd = Now.AddMilliseconds(300)
        Do While Now < ldEnd
            Application.DoEvents()
        Loop
        For Each lvUndo In mvUndo
            lvUndo()
        Next
        mvUndo.Clear()
    End Sub

    ''' <summary>A fresh order screen (it reads the settings when made), shown, with these menu items clicked.</summary>
    Public Function OrderScreen(ParamArray psItems() As String) As fmAP03
        Forms.fmAP03.Dispose()
        Dim lvForm = Forms.fmAP03
        lvForm.Show()
        Application.DoEvents()
        For Each lsItem In psItems
            ClickButton(lvForm.pnlMenu, lsItem)
        Next
        Return lvForm
    End Function

    ''' <summary>A fresh order screen of table psTable (of area psAreaNo) at sitting piSeq, opened as the
    ''' floor map opens it (POSOrder, modal; hidden at once and shown again modeless here).</summary>
    Public Function TableScreen(ByVal psTable As String, ByVal psTblNo As String, ByVal piSeq As Integer, Optional ByVal psAreaNo As String = "1") As fmAP03
        Forms.fmAP03.Dispose()
        Dim lvForm = Forms.fmAP03
        Answer(Function(f)
                   If f IsNot lvForm OrElse Not f.Visible OrElse Not f.Modal Then Return False
                   f.Hide()
                   Return True
               End Function)
        lvForm.POSOrder(psAreaNo, psTblNo, psTable, piSeq)
        lvForm.Show()
        Application.DoEvents()
        Return lvForm
    End Function

    ''' <summary>The order screen (TableScreen) of a table of its own (its TBLINFO row made, its rows removed
    ''' in Restore) in table service: its lines are saved as they are added.</summary>
    Public Function TableOrder(ByVal psTable As String, ByVal psTblNo As String) As fmAP03
        Dim lsTS As String = gsTableService
        mvUndo.Add(Sub() gsTableService = lsTS)
        gsTableService = "Y"
        For Each lsSQL In {"DELETE FROM ORDERI WHERE TblName = '#'", "DELETE FROM ORDERH WHERE TblName = '#'", "DELETE FROM TBLINFO WHERE TblName = '#'"}
            goFC.Execute(lsSQL.Replace("#", psTable))
            Undo(lsSQL.Replace("#", psTable))
        Next
        goFC.Execute("INSERT INTO TBLINFO (AreaNo, TblNo, TblName, SeqCount) VALUES (1, " & psTblNo & ", '" & psTable & "', 1)")
        Return TableScreen(psTable, psTblNo, 1)
    End Function

    ''' <summary>A fresh order screen with these items, on its checkout panel (結帳).</summary>
    Public Function Checkout(ParamArray psItems() As String) As fmAP03
        Dim lvForm = OrderScreen(psItems)
        lvForm.cmdShowCheck.PerformClick()
        Application.DoEvents()
        Return lvForm
    End Function

    ''' <summary>Clicks the pay item psName of the checkout panel, turning its pages (下一頁) to it.</summary>
    Public Sub PayItem(ByVal pvForm As fmAP03, ByVal psName As String)
        For liPage = 1 To 4
            Dim lvButton = FindButton(pvForm.pnlPayItem, psName)
            If lvButton IsNot Nothing AndAlso lvButton.Visible Then Exit For
            ClickButton(pvForm.pnlPayItem, "下一頁")
        Next
        ClickButton(pvForm.pnlPayItem, psName)
    End Sub

    ''' <summary>Splits a bill of 330 on the checkout panel: 130 on pvPart, 200 on pvRest (which first takes
    ''' the whole bill, as a pay button does while nothing is paid).</summary>
    Public Sub SplitTender(ByVal pvRest As Button, ByVal pvPart As Button)
        pvRest.PerformClick()
        Key("130")
        pvPart.PerformClick()
        Key("200")
        pvRest.PerformClick()
    End Sub

    ''' <summary>Columns of the newest OCHECK row, joined with "|".</summary>
    Public Function LastCheck(ByVal psCols As String) As String
        Return Scalar("SELECT concat_ws('|', " & psCols & ") FROM OCHECK ORDER BY RNo DESC LIMIT 1") & ""
    End Function

    ''' <summary>The text of the newest file of the print folder written in this test whose name matches
    ''' psPattern and whose text holds psText, waiting up to 5 s for a program started apart ("" if none).</summary>
    Public Function Printed(ByVal psPattern As String, Optional ByVal psText As String = "") As String
        Dim lvWatch = Stopwatch.StartNew()
        Do
            For Each lsFile In IO.Directory.GetFiles(gPrintDir, psPattern).Where(Function(s) IO.File.GetLastWriteTime(s) >= mdStart).OrderByDescending(Function(s) IO.File.GetLastWriteTime(s))
                Dim lsText = IO.File.ReadAllText(lsFile)
                If lsText <> "" AndAlso lsText.Contains(psText) Then Return lsText    ' "": made, not yet written
            Next
            Threading.Thread.Sleep(100)
        Loop While lvWatch.ElapsedMilliseconds < 5000
        Return ""
    End Function

    ''' <summary>Deletes the print folder's files whose name matches psPattern.</summary>
    Public Sub ClearPrinted(ByVal psPattern As String)
        For Each lsFile In IO.Directory.GetFiles(gPrintDir, psPattern)
            IO.File.Delete(lsFile)
        Next
    End Sub

    ''' <summary>The after-sale screen opened as the order screen's 查詢 does (New fmOPQuery, ShowForm): the
    ''' modal ShowForm is left through 離開 and the same form shown again to click on.</summary>
    Public Function QueryScreen() As fmOPQuery
        TaskkillDone()      ' a checkout's CTK call ends with one; the user opens 查詢 after it has run
        Dim lsFlag As String = ""
        Dim lvForm = New fmOPQuery
        Click(Of fmOPQuery)("離開")
        lvForm.ShowForm(lsFlag)
        lvForm.Show()
        Application.DoEvents()
        Return lvForm
    End Function

    ''' <summary>Selects the row holding psText in column piCol of the grid.</summary>
    Public Sub SelectRow(ByVal pvGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psText As String, ByVal piCol As Integer)
        Dim liRow As Integer = pvGrid.FindRow(psText, 1, piCol)
        Assert.True(liRow > 0, "no row " & psText)
        pvGrid.Row = liRow
    End Sub

    ''' <summary>A new key for this run (ticket, member, bar code), so that runs do not meet.</summary>
    Public Function NewKey(ByVal psPrefix As String) As String
        Return psPrefix & (Now.Ticks Mod 100000000L)
    End Function

    ''' <summary>A state file of the CTK stand-in (CTK.log, CTK.payments, CTK.tickets, CTK.members); "" if none.</summary>
    Public Function CTKState(ByVal psFile As String) As String
        Dim lsFile = FSPath("C:\CTK\" & psFile)
        Return If(IO.File.Exists(lsFile), IO.File.ReadAllText(lsFile), "")
    End Function

    ''' <summary>A ticket in the issuer's list of the CTK stand-in: psData "ItemCode,Price,Status,Name".</summary>
    Public Sub CTKTicket(ByVal psTK As String, ByVal psData As String)
        IO.File.AppendAllText(FSPath("C:\CTK\CTK.tickets"), psTK & "=" & psData & vbCrLf)
    End Sub

    ''' <summary>A member of the CTK stand-in with its points; psMore: the further fields of its record
    ''' (",CardType,Amount,Status,Mobile,Birthday,NextTier,Threshold,PointType,Tags").</summary>
    Public Sub CTKMember(ByVal psVIP As String, ByVal psName As String, ByVal piPoints As Integer, Optional ByVal psMore As String = "")
        IO.File.AppendAllText(FSPath("C:\CTK\CTK.members"), psVIP & "=" & psName & "," & piPoints & psMore & vbCrLf)
    End Sub

    ''' <summary>A payment of 300 for check psCheckNo that the CTK stand-in approved; its transaction ID.
    ''' The card log row that CTK wrote for it is the check's only one.</summary>
    Public Function CTKPaid(ByVal psAPID As String, ByVal psCheckNo As String) As String
        Dim lvCTK As New bmCTK.UDT_CTK With {.TKAPID = psAPID, .TxnType = "PAYMENT", .TxnAmt = 300, .CheckNo = psCheckNo}
        Assert.True(bmCTK.ProcCTK(lvCTK))
        goFC.Execute("DELETE FROM VCARDLOG WHERE RefCheckNo = '" & psCheckNo & "' AND RNo <> " & lvCTK.VCardLog_RNo)
        Return lvCTK.CTK_TxnID
    End Function

    ''' <summary>The member database FITSCRM with a fresh member psCustNo (no DWNPAY rows); the caller closes it.</summary>
    Public Function CRMMember(ByVal psCustNo As String, ByVal psName As String) As FitsConnection
        Dim lvCRM As New FitsConnection("DRIVER={PostgreSQL Unicode};DATABASE=FITSCRM;SERVER=" & goFC.Param("VIPHost") & ";PORT=5432;UID=fits;")
        lvCRM.Execute("DELETE FROM DWNPAY WHERE CustNo = '" & psCustNo & "'")
        lvCRM.Execute("DELETE FROM CUST WHERE CustNo = '" & psCustNo & "'")
        lvCRM.Execute("INSERT INTO CUST (CustNo, CustName) VALUES ('" & psCustNo & "', '" & psName & "')")
        Return lvCRM
    End Function

    ''' <summary>One value from the main database.</summary>
    Public Function Scalar(ByVal psSQL As String) As Object
        Dim lvRS = goFC.Execute(psSQL)
        If lvRS.EOF Then Return Nothing
        Return lvRS(0)
    End Function

End Module
