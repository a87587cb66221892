Option Explicit On
''' <summary>
''' Lines of one order (ORDERI): by check number (QryOrder with 1 arg) or by business date and
''' OrderPID (2 args). On an open order the 退單 button returns a sent line (ItemReturn) and sets
''' ITEM_RETURN_FLAG so that the order screen reloads the order. A return raises ORDERI.DelMark
''' of the line by the returned quantity, lowers its Amt and ORDERH.OrderAmt, and adds a line with
''' the negative quantity (Amt 0, Remark = the reason, OrderTime = the return time) for the kitchen
''' slip and the record.
''' </summary>
Public Class fmQryOrder
    Inherits System.Windows.Forms.Form

    ''' <summary>True when a line was returned since the last QryOrder.</summary>
    Public ITEM_RETURN_FLAG As Boolean

    Friend WithEvents lvList As ListView
    Friend WithEvents cmdReturn As Button
    Friend WithEvents cmdExit As Button
    Private lblTitle As Label
    Private msOrderPID As String = ""
    Private mvOPDate As Object
    Private msCheckNo As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim lsCol As String
        lvList = New ListView : cmdReturn = New Button : cmdExit = New Button : lblTitle = New Label
        Me.Font = New Font("新細明體", 13)
        lblTitle.SetBounds(12, 8, 760, 28)
        lvList.View = View.Details : lvList.FullRowSelect = True : lvList.GridLines = True
        lvList.MultiSelect = False : lvList.HideSelection = False
        lvList.SetBounds(12, 40, 760, 440)
        For Each lsCol In Split("時間|品名|數量|單價|金額|退|備註", "|")
            lvList.Columns.Add(lsCol, IIf(lsCol = "品名" Or lsCol = "備註", 200, 70))
        Next
        cmdReturn.Text = "退單" : cmdReturn.SetBounds(530, 490, 120, 42)
        cmdExit.Text = "離開" : cmdExit.SetBounds(652, 490, 120, 42)
        Me.Controls.AddRange(New Control() {lblTitle, lvList, cmdReturn, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(785, 545)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "點單查詢"
    End Sub

    ''' <summary>
    ''' One arg: the check number (ORDERI.RefCheckNo). Two args: business date and OrderPID (lines
    ''' of that date, or still open). Shows the lines; returns happen on open lines only.
    ''' </summary>
    Public Sub QryOrder(ByVal pvKey As Object, Optional ByVal pvOrderPID As Object = Nothing)
        On Error GoTo L1
        ITEM_RETURN_FLAG = False
        If pvOrderPID Is Nothing Then
            msCheckNo = pvKey & ""
            msOrderPID = ""
            mvOPDate = Nothing
            lblTitle.Text = bmBase._T("帳單號碼", "") & ": " & msCheckNo
        Else
            msCheckNo = ""
            msOrderPID = pvOrderPID & ""
            mvOPDate = pvKey
            lblTitle.Text = bmBase._T("桌次", "") & ": " & msOrderPID & "  " & pvKey
        End If
        If Not LoadList() Then
            frmMsg.ShowMsg(bmBase._T("查無點單資料", "") & ": " & IIf(msCheckNo <> "", msCheckNo, msOrderPID), "", False)
            GoTo L0
        End If
        Me.ShowDialog()
L0:     On Error Resume Next
        Exit Sub
L1:     Call bmBase.ErrorProc("fmQryOrder.QryOrder") : Resume L0
    End Sub

    ''' <summary>Fills the list; False when the order has no lines.</summary>
    Private Function LoadList() As Boolean
        Dim loRS As FitsRS, loItem As ListViewItem
        Dim lbOpen As Boolean = False, ldDate As Date
        Const cSQL As String = "SELECT RNo, OrderTime, ItemName, Qty, DelMark, Price, Amt, Remark, OPDate FROM ORDERI"
        lvList.Items.Clear()
        If msCheckNo <> "" Then
            loRS = bmADODB.ParamQuery(Nothing, cSQL & " WHERE RefCheckNo = ? ORDER BY RNo", msCheckNo)
        ElseIf bmBase.ToDateFS(mvOPDate, ldDate) Then
            loRS = bmADODB.ParamQuery(Nothing, cSQL & " WHERE OrderPID = ? AND (OPDate IS NULL OR OPDate = ?) ORDER BY RNo", msOrderPID, ldDate)
        Else
            loRS = bmADODB.ParamQuery(Nothing, cSQL & " WHERE OrderPID = ? AND OPDate IS NULL ORDER BY RNo", msOrderPID)
        End If
        Do While Not loRS.EOF
            loItem = lvList.Items.Add(loRS("OrderTime") & "")
            loItem.Tag = loRS("RNo")
            loItem.SubItems.Add(loRS("ItemName") & "")
            loItem.SubItems.Add(bmBase.ValFS(loRS("Qty")) - bmBase.ValFS(loRS("DelMark")))
            loItem.SubItems.Add(bmBase.FormatFS(loRS("Price"), bmBase.gAmtFmt))
            loItem.SubItems.Add(bmBase.FormatFS(loRS("Amt"), bmBase.gAmtFmt))
            loItem.SubItems.Add(loRS("DelMark") & "")
            loItem.SubItems.Add(loRS("Remark") & "")
            If IsDBNull(loRS("OPDate")) Then lbOpen = True
            loRS.MoveNext()
        Loop
        ' Returns only on the open order of a table (not on a closed or a check's lines).
        cmdReturn.Visible = lbOpen And msOrderPID <> ""
        LoadList = lvList.Items.Count > 0
    End Function

    Private Sub cmdReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReturn.Click
        On Error GoTo L1
        Dim loItem As ListViewItem, loRS As FitsRS
        Dim lvInput As String = "", lvReason As String = "", lsTime As String
        Dim ldLeft As Decimal, ldQty As Decimal

        If lvList.SelectedItems.Count = 0 Then
            frmMsg.ShowMsg(bmBase._T("請選品項退單", ""), "", False) : Exit Sub
        End If
        loItem = lvList.SelectedItems(0)
        ldLeft = bmBase.ValFS(loItem.SubItems(2).Text)
        If ldLeft <= 0 Then
            frmMsg.ShowMsg(bmBase._T(" 無法再退!", ""), "", False) : Exit Sub
        End If
        If loItem.SubItems(6).Text = "PD" Then
            frmMsg.ShowMsg(bmBase._T("這是促銷自動產生的折價項, 手動調整會造成錯帳", ""), "", False) : Exit Sub
        End If
        If gvReturnPassword <> "" Then
            If frmANumKey.EnterPWD(lvInput, "") = False Then Exit Sub
            If lvInput <> gvReturnPassword Then
                frmMsg.ShowMsg(bmBase._T("退單密碼錯誤", ""), "", False) : Exit Sub
            End If
        End If
        lvInput = ""
        If frmNumKey.ShowInput(lvInput, bmBase._T("請確認退單量", "") & " - " & loItem.SubItems(1).Text, IIf(ldLeft = 1, "1", "")) = False Then Exit Sub
        ldQty = bmBase.ValFS(lvInput)
        If ldQty <= 0 Then Exit Sub
        If ldQty > ldLeft Then
            frmMsg.ShowMsg(bmBase._T("退單數量超過原點數量!", ""), "", False) : Exit Sub
        End If
        loRS = bmADODB.ParamQuery(Nothing, "SELECT Code, Dscp FROM xxCODE WHERE CodeType = ? ORDER BY Code", "RETURNCODE")
        If Not loRS.EOF Then
            If frmCombo.PickRST(loRS, lvInput, lvReason, bmBase._T("代碼", ""), bmBase._T("退菜原因", "")) = False Then Exit Sub
        End If
        lsTime = DateTime.Now.ToString("HH:mm:ss")
        If Not ItemReturn(CInt(loItem.Tag), ldQty, lsTime, lvReason, False) Then Exit Sub
        ItemReturn_Print(msOrderPID, lsTime, False, False)
        LoadList()
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("fmQryOrder.cmdReturn_Click") : Resume L0
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Returns pdQty of the open order line piRNo at psTime for reason psReason. pbNoPrintKB (the
    ''' order screen's 不印廚房單): the return line is marked 補單 instead of for the kitchen printer
    ''' ("P" + RefKPType). True when written.
    ''' </summary>
    Public Function ItemReturn(ByVal piRNo As Integer, ByVal pdQty As Decimal, ByVal psTime As String, ByVal psReason As String, ByVal pbNoPrintKB As Boolean) As Boolean
        On Error GoTo L1
        Dim loRS As FitsRS, loOI As ORDERI
        Dim ldQty As Decimal, ldDel As Decimal, ldPrice As Decimal, ldAmt As Decimal, ldNewAmt As Decimal
        Dim lbTrans As Boolean = False
        ItemReturn = False

        loRS = bmADODB.ParamQuery(Nothing, "SELECT * FROM ORDERI WHERE RNo = ? AND OPDate IS NULL", piRNo)
        If loRS.EOF Then
            frmMsg.ShowMsg(bmBase._T("找不到點單明細", "") & ": " & piRNo, "", False)
            GoTo L0
        End If
        ldQty = bmBase.ValFS(loRS("Qty"))
        ldDel = bmBase.ValFS(loRS("DelMark"))
        ldPrice = bmBase.ValFS(loRS("Price"))
        ldAmt = bmBase.ValFS(loRS("Amt"))
        If pdQty <= 0 Or pdQty > ldQty - ldDel Then
            frmMsg.ShowMsg(bmBase._T("退單數量超過原點數量!", ""), "", False)
            GoTo L0
        End If
        ' A priced line with amount 0 (free) stays 0, as on the order screen.
        If ldPrice <> 0 And ldAmt = 0 Then
            ldNewAmt = 0
        Else
            ldNewAmt = (ldQty - ldDel - pdQty) * ldPrice
        End If

        FitsDB.goFC.BeginTrans()
        lbTrans = True
        bmADODB.ParamExecute(Nothing, "UPDATE ORDERI SET DelMark = ?, Amt = ?, UpdDate = " & FitsDB.goFC.GetDateString & " WHERE RNo = ?", CStr(ldDel + pdQty), ldNewAmt, piRNo)

        loOI = New ORDERI
        loOI.OrderPID = loRS("OrderPID")
        loOI.TblName = loRS("TblName")
        loOI.TblSeq = loRS("TblSeq")
        loOI.OrderDate = loRS("OrderDate")
        loOI.ListNo = loRS("ListNo")
        loOI.TypeNo = loRS("TypeNo")
        loOI.ItemName = loRS("ItemName")
        loOI.ItemCode = loRS("ItemCode")
        loOI.ItemType = loRS("ItemType")
        loOI.RefKPType = loRS("RefKPType")
        loOI.RefCheckNo = loRS("RefCheckNo")
        loOI.PriceType = loRS("PriceType")
        loOI.PriceCap = loRS("PriceCap")
        loOI.ServType = loRS("ServType")
        loOI.StoreID = loRS("StoreID")
        loOI.Price = ldPrice
        loOI.Qty = -pdQty
        loOI.Amt = 0
        loOI.DelMark = ""
        loOI.Remark = IIf(psReason & "" = "", bmBase._T("退單", ""), psReason)
        loOI.OrderTime = psTime
        loOI.OrderUserID = bmBase.gUserID
        loOI.POSID = bmBK3.gPOSID
        If pbNoPrintKB Then
            loOI.KPort = bmBase._T("補單", "")
        Else
            loOI.KPort = "P" & loRS("RefKPType")
        End If
        If Not loOI.AddNew(FitsDB.goFC) Then GoTo L2

        If ldAmt <> ldNewAmt Then
            bmADODB.ParamExecute(Nothing, "UPDATE ORDERH SET OrderAmt = OrderAmt - ?, UpdDate = " & FitsDB.goFC.GetDateString & " WHERE OrderPID = ? AND OPDate IS NULL", ldAmt - ldNewAmt, loRS("OrderPID") & "")
        End If
        FitsDB.goFC.CommitTrans()
        lbTrans = False
        bmADODB.WriteAPLog(App.EXEName, bmBase._T("單項退單", ""), loRS("OrderPID") & "/" & loRS("ItemName") & "/" & piRNo & " x" & pdQty & " " & psReason)
        ITEM_RETURN_FLAG = True
        ItemReturn = True
L0:     On Error Resume Next
        If lbTrans Then FitsDB.goFC.RollbackTrans()
        Exit Function
L1:     Call bmBase.ErrorProc("fmQryOrder.ItemReturn") : Resume L0
L2:     frmMsg.ShowMsg(bmBase._T("新增點單明細失敗", ""), "", False)
        GoTo L0
    End Function

    ''' <summary>
    ''' Slips of the return round psTime of order psOrderPID: the order slip on AP7\KP\OrderPrinter
    ''' unless pbNoPrintOrder, the kitchen and bar lists on AP7\KP\OK_Printer and OB_Printer unless pbNoPrintKB.
    ''' </summary>
    Public Sub ItemReturn_Print(ByVal psOrderPID As String, ByVal psTime As String, ByVal pbNoPrintKB As Boolean, ByVal pbNoPrintOrder As Boolean)
        On Error GoTo L1
        Dim lsPrinter As String
        If Not pbNoPrintOrder Then
            lsPrinter = GetSetting("AP7", "KP", "OrderPrinter", "")
            If lsPrinter <> "" Then frmTM88.PrintOrderS1(psOrderPID, psTime, lsPrinter, "", "", Nothing)
        End If
        If Not pbNoPrintKB Then
            For Each lsPrinter In Printers(GetSetting("AP7", "KP", "OK_Printer", ""))
                If lsPrinter <> "" Then frmTM88.Print_KList(psOrderPID, psTime, lsPrinter, False, "")
            Next
            For Each lsPrinter In Printers(GetSetting("AP7", "KP", "OB_Printer", ""))
                If lsPrinter <> "" Then frmTM88.Print_KList(psOrderPID, psTime, lsPrinter, True, "")
            Next
        End If
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("fmQryOrder.ItemReturn_Print") : Resume L0
    End Sub

    ''' <summary>The printers of a station setting, as the send (SaveNewOrder) reads it: a list split at
    ''' "," or else at "/" (a separator first in the setting is no list).</summary>
    Private Function Printers(ByVal psSetting As String) As String()
        If InStr(psSetting, ",") > 1 Then Return Split(psSetting, ",")
        If InStr(psSetting, "/") > 1 Then Return Split(psSetting, "/")
        Return {psSetting}
    End Function
End Class
