Option Explicit On
''' <summary>
''' Split the bill (拆帳) of an open sitting into N parts paid separately. The balance is the sum of
''' its lines less the discount plus the service charge; parts 2..N become new sittings of the same
''' table (GetTblSeq), each with one 拆帳 line (ItemType NS, no kitchen print) of Int(balance / N),
''' and the sitting gets one 拆帳-轉出 line of minus that amount per part, so that it keeps part 1
''' (the remainder) with its own discount and service charge. Same booking as the join check.
''' </summary>
Public Class fmSlipInvoice
    Inherits System.Windows.Forms.Form

    Friend WithEvents lstPart As ListBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private lblTitle As Label
    ''' <summary>
    ''' Set only by the two buttons. ShowForm clears it before ShowDialog and writes nothing unless
    ''' it is True afterwards.
    ''' </summary>
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lstPart = New ListBox : cmdOK = New Button : cmdExit = New Button : lblTitle = New Label
        Me.Font = New Font("新細明體", 15)
        lblTitle.SetBounds(12, 8, 400, 56)
        lstPart.SetBounds(12, 70, 400, 300)
        cmdOK.Text = "確定拆帳" : cmdOK.SetBounds(150, 380, 130, 46)
        cmdExit.Text = "離開" : cmdExit.SetBounds(288, 380, 124, 46)
        Me.Controls.AddRange(New Control() {lblTitle, lstPart, cmdOK, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(425, 440)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "拆帳"
    End Sub

    ''' <summary>
    ''' Splits sitting psOrderPID ("TblName-TblSeq") with service pvService and discount pvDiscount
    ''' into piParts parts. True when the parts were written.
    ''' </summary>
    Public Function ShowForm(ByVal psOrderPID As String, ByVal pvService As Object, ByVal pvDiscount As Object, ByVal piParts As Integer) As Boolean
        On Error GoTo L1
        Dim loRS As FitsRS, loOH As ORDERH, loOI As ORDERI
        Dim ldBalance As Decimal, ldShare As Decimal, liPart As Integer, liSeq As Integer
        Dim lsNewPID As String, lsMsg As String, lsTime As String, lbTrans As Boolean = False
        ShowForm = False

        ' The part count must be 2 to 20. Anything else is refused before the database is read.
        If piParts < 2 Or piParts > 20 Then
            frmMsg.ShowMsg(bmBase._T("拆帳數錯誤", ""), "", False) : GoTo L0
        End If
        ' SumAmt adds only the sitting's open lines, and COALESCE gives 0 when there are none. EOF
        ' here means the sitting is missing or already closed.
        loRS = bmADODB.ParamQuery(Nothing, "SELECT h.AreaNo, h.TblNo, h.TblName, h.TblSeq, h.CheckNo, (SELECT COALESCE(SUM(i.Amt), 0) FROM ORDERI i WHERE i.OrderPID = h.OrderPID AND i.OPDate IS NULL) AS SumAmt FROM ORDERH h WHERE h.OrderPID = ? AND h.OPDate IS NULL", psOrderPID)
        If loRS.EOF Then
            frmMsg.ShowMsg(bmBase._T("無法讀取點單資料:", "") & psOrderPID, "", False) : GoTo L0
        End If
        ' A sitting that already has a CheckNo (bill printed) cannot be split.
        If loRS("CheckNo") & "" <> "" Then
            frmMsg.ShowMsg(bmBase._T("已印過帳單, 請先取消帳單", ""), "", False) : GoTo L0
        End If
        ldBalance = bmBase.ValFS(loRS("SumAmt")) - bmBase.ValFS(pvDiscount) + bmBase.ValFS(pvService)
        ' Int rounds down, and the remainder stays with part 1. Example: a balance of 1000 in 3
        ' parts gives a share of 333, and part 1 keeps 1000 - 333*2 = 334. A balance of 5 in 6
        ' parts gives 0, and a negative balance gives a negative share; both are refused.
        ldShare = Int(ldBalance / piParts)
        If ldShare <= 0 Then
            frmMsg.ShowMsg(bmBase._T("金額不足, 無法拆帳", ""), "", False) : GoTo L0
        End If

        lblTitle.Text = psOrderPID & "  " & bmBase._T("待結金額", "") & ": " & Format(ldBalance, bmBase.gAmtFmt) & vbCrLf & bmBase._T("拆帳數", "") & ": " & piParts
        lstPart.Items.Clear()
        ' This is the same remainder the booking leaves on the source sitting once its OrderAmt
        ' has been reduced by the share for each new part.
        lstPart.Items.Add("1. " & psOrderPID & "  " & Format(ldBalance - ldShare * (piParts - 1), bmBase.gAmtFmt))
        For liPart = 2 To piParts
            lstPart.Items.Add(liPart & ". " & bmBase._T("新桌次", "") & "  " & Format(ldShare, bmBase.gAmtFmt))
        Next
        mbOK = False
        Me.ShowDialog()
        If Not mbOK Then GoTo L0

        ' One time string is taken after confirmation and shared by every line this split writes.
        lsTime = DateTime.Now.ToString("HH:mm:ss")
        lsMsg = ""
        ' Each new part gets its own sequence number and its own transaction. If the loop stops at
        ' part k, parts 2 to k-1 stay written.
        For liPart = 2 To piParts
            ' GetTblSeq runs before the transaction begins and returns the new sitting's number in
            ' liSeq.
            If Not GetTblSeq(bmBK3.gvNoByDate, loRS("AreaNo"), loRS("TblNo"), loRS("TblName") & "", liSeq) Then
                frmMsg.ShowMsg(bmBase._T("取號錯誤", "") & ":" & loRS("TblName"), "", False) : GoTo L0
            End If
            lsNewPID = loRS("TblName") & "-" & liSeq
            ' lbTrans marks an open transaction, so any exit through L0 before CommitTrans rolls
            ' this part back.
            FitsDB.goFC.BeginTrans() : lbTrans = True
            loOH = New ORDERH
            loOH.OrderPID = lsNewPID
            loOH.AreaNo = loRS("AreaNo") : loOH.TblNo = loRS("TblNo") : loOH.TblName = loRS("TblName")
            loOH.TblSeq = liSeq
            loOH.OrderDate = bmBK3.gOPDate
            ' The new sitting's OrderAmt is set straight to the share, matching its single 拆帳
            ' line.
            loOH.OrderAmt = ldShare
            loOH.CustTotal = 0
            loOH.Remark = bmBase._T("拆帳", "") & ":" & psOrderPID
            loOH.StoreID = bmBK3.gStoreID : loOH.UserID = bmBase.gUserID : loOH.POSID = bmBK3.gPOSID
            If Not loOH.AddNew(FitsDB.goFC) Then GoTo L2
            ' Two lines are written per part. The new sitting gets +share with the source PID as
            ' its remark, and the source gets -share with the new PID as its remark, so the two
            ' sittings point at each other.
            For Each lvPart As Object() In New Object()() {New Object() {lsNewPID, liSeq, ldShare, bmBase._T("拆帳", ""), psOrderPID}, _
                                                          New Object() {psOrderPID, loRS("TblSeq"), -ldShare, bmBase._T("拆帳", "") & "-" & bmBase._T("轉出", ""), lsNewPID}}
                loOI = New ORDERI
                loOI.OrderPID = lvPart(0) : loOI.TblName = loRS("TblName") : loOI.TblSeq = lvPart(1)
                loOI.Price = lvPart(2) : loOI.Amt = lvPart(2) : loOI.Qty = 1
                loOI.ItemName = lvPart(3) : loOI.Remark = lvPart(4)
                loOI.OrderDate = bmBK3.gOPDate : loOI.OrderTime = lsTime
                loOI.POSID = bmBK3.gPOSID : loOI.OrderUserID = bmBase.gUserID : loOI.StoreID = bmBK3.gStoreID
                ' Both lines use TypeNo 199, ItemType NS and RefKPType NI, with an empty KPort.
                loOI.ListNo = 1 : loOI.TypeNo = 199 : loOI.ItemCode = "" : loOI.ItemType = "NS"
                loOI.PriceType = "" : loOI.PriceCap = "" : loOI.KPort = "" : loOI.RefKPType = "NI"
                loOI.DelMark = "" : loOI.ServType = ""
                If Not loOI.AddNew(FitsDB.goFC) Then GoTo L2
            Next
            ' The source OrderAmt drops by one share per part, so after N parts it has dropped by
            ' share*(N-1).
            bmADODB.ParamExecute(Nothing, "UPDATE ORDERH SET OrderAmt = OrderAmt - ?, UpdDate = " & FitsDB.goFC.GetDateString & " WHERE OrderPID = ? AND OPDate IS NULL", ldShare, psOrderPID)
            ' SeqCount grows by one for each new sitting. Rows whose SeqCount is negative are left
            ' as they are.
            bmADODB.ParamExecute(Nothing, "UPDATE TBLINFO SET SeqCount = SeqCount + 1 WHERE TblName = ? AND SeqCount >= 0", loRS("TblName") & "")
            FitsDB.goFC.CommitTrans() : lbTrans = False
            lsMsg = lsMsg & lsNewPID & " "
        Next
        ' The log lists every new PID and the share each one took.
        bmADODB.WriteAPLog(App.EXEName, bmBase._T("拆帳", ""), psOrderPID & "=>" & lsMsg & "/" & ldShare)
        frmMsg.ShowMsg(bmBase._T("已拆到", "") & ": " & lsMsg, "", False)
        ShowForm = True
L0:     On Error Resume Next
        ' This only rolls back when the last part's transaction is still open, that is, after an
        ' error or an L2 jump.
        If lbTrans Then FitsDB.goFC.RollbackTrans()
        Exit Function
L1:     Call bmBase.ErrorProc("fmSlipInvoice.ShowForm") : Resume L0
' Reached when AddNew fails for either the ORDERH row or an ORDERI line. It then goes to L0, which
' rolls back the current part.
L2:     frmMsg.ShowMsg(bmBase._T("新增點單明細失敗", ""), "", False)
        GoTo L0
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        mbOK = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
