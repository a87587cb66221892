Option Explicit On
''' <summary>
''' Split an order (拆單): the ticked lines of an open sitting move to a new sitting of the same
''' table (number from GetTblSeq). A new ORDERH row is written for it, the lines' OrderPID/TblSeq
''' change, OrderAmt of both sittings is summed again from their lines and TBLINFO.SeqCount grows.
''' </summary>
Public Class fmSplitOrder
    Inherits System.Windows.Forms.Form

    Friend WithEvents lstItem As CheckedListBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private lblTitle As Label
    ''' <summary>
    ''' Set by ShowForm and read by cmdOK_Click, which has no other way to know which sitting is
    ''' being split.
    ''' </summary>
    Private msOrderPID As String = ""
    ''' <summary>
    ''' Runs parallel to lstItem: entry i is the RNo of list item i. cmdOK_Click uses it to turn
    ''' each checked index into the line to move.
    ''' </summary>
    Private mlRNo As New List(Of Integer)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lstItem = New CheckedListBox : cmdOK = New Button : cmdExit = New Button : lblTitle = New Label
        Me.Font = New Font("新細明體", 14)
        lblTitle.SetBounds(12, 8, 520, 28)
        lstItem.SetBounds(12, 40, 520, 420) : lstItem.CheckOnClick = True
        cmdOK.Text = "拆到新桌次" : cmdOK.SetBounds(270, 470, 140, 44)
        cmdExit.Text = "離開" : cmdExit.SetBounds(414, 470, 118, 44)
        Me.Controls.AddRange(New Control() {lblTitle, lstItem, cmdOK, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(545, 525)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "拆單"
    End Sub

    ''' <summary>Shows the lines of open sitting psOrderPID ("TblName-TblSeq") for the split.</summary>
    Public Sub ShowForm(ByVal psOrderPID As String)
        On Error GoTo L1
        Dim loRS As FitsRS
        msOrderPID = psOrderPID
        lblTitle.Text = bmBase._T("桌次", "") & ": " & psOrderPID
        lstItem.Items.Clear()
        mlRNo.Clear()
        ' Only open lines with Qty > 0 are offered, in RNo order, which is also the order of
        ' mlRNo.
        loRS = bmADODB.ParamQuery(Nothing, "SELECT RNo, ItemName, Qty, DelMark, Amt, Remark FROM ORDERI WHERE OrderPID = ? AND OPDate IS NULL AND Qty > 0 ORDER BY RNo", psOrderPID)
        Do While Not loRS.EOF
            mlRNo.Add(CInt(loRS("RNo")))
            ' The quantity shown is Qty less DelMark; for example, Qty 3 with DelMark 1 shows x2.
            ' Amt is shown as stored.
            lstItem.Items.Add(loRS("ItemName") & " x" & (bmBase.ValFS(loRS("Qty")) - bmBase.ValFS(loRS("DelMark"))) & "  " & _
                              bmBase.FormatFS(loRS("Amt"), bmBase.gAmtFmt) & IIf(loRS("Remark") & "" <> "", "  " & loRS("Remark"), ""))
            loRS.MoveNext()
        Loop
        ' With no lines to offer, the dialog is never shown.
        If lstItem.Items.Count = 0 Then
            frmMsg.ShowMsg(bmBase._T("無法讀取點單資料:", "") & psOrderPID, "", False)
            GoTo L0
        End If
        Me.ShowDialog()
L0:     On Error Resume Next
        Exit Sub
L1:     Call bmBase.ErrorProc("fmSplitOrder.ShowForm") : Resume L0
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim loRS As FitsRS, loOH As ORDERH
        Dim liSeq As Integer, lsNewPID As String, lsMsg As String
        Dim lbTrans As Boolean = False

        If lstItem.CheckedIndices.Count = 0 Then
            frmMsg.ShowMsg(bmBase._T("請選擇要拆出的品項", ""), "", False) : GoTo L0
        End If
        ' At least one line must stay on the source sitting, so ticking every line is refused.
        If lstItem.CheckedIndices.Count = lstItem.Items.Count Then
            frmMsg.ShowMsg(bmBase._T("不能拆出全部品項", ""), "", False) : GoTo L0
        End If
        ' The sitting is read again at click time, so a sitting that has since closed or been
        ' billed is caught here.
        loRS = bmADODB.ParamQuery(Nothing, "SELECT AreaNo, TblNo, TblName, CheckNo FROM ORDERH WHERE OrderPID = ? AND OPDate IS NULL", msOrderPID)
        If loRS.EOF Then
            frmMsg.ShowMsg(bmBase._T("無法讀取點單資料:", "") & msOrderPID, "", False) : GoTo L0
        End If
        If loRS("CheckNo") & "" <> "" Then
            frmMsg.ShowMsg(bmBase._T("已印過帳單, 請先取消帳單", ""), "", False) : GoTo L0
        End If
        ' The new number is fetched before the transaction. A failure stops the split with nothing
        ' written.
        If Not GetTblSeq(bmBK3.gvNoByDate, loRS("AreaNo"), loRS("TblNo"), loRS("TblName") & "", liSeq) Then
            lsMsg = bmBase._T("取號錯誤", "") & ":" & loRS("AreaNo") & "/" & loRS("TblNo") & "/" & loRS("TblName")
            frmMsg.ShowMsg(lsMsg, "", False) : GoTo L0
        End If
        lsNewPID = loRS("TblName") & "-" & liSeq

        ' lbTrans marks the open transaction, so every exit through L0 before CommitTrans rolls
        ' back the new header and the moved lines.
        FitsDB.goFC.BeginTrans() : lbTrans = True
        loOH = New ORDERH
        loOH.OrderPID = lsNewPID
        loOH.AreaNo = loRS("AreaNo")
        loOH.TblNo = loRS("TblNo")
        loOH.TblName = loRS("TblName")
        loOH.TblSeq = liSeq
        loOH.OrderDate = bmBK3.gOPDate
        ' This starts at 0 and is set from the moved lines by the recount below.
        loOH.OrderAmt = 0
        loOH.CustTotal = 0
        loOH.Remark = bmBase._T("拆單", "") & ":" & msOrderPID
        loOH.StoreID = bmBK3.gStoreID
        loOH.UserID = bmBase.gUserID
        loOH.POSID = bmBK3.gPOSID
        If Not loOH.AddNew(FitsDB.goFC) Then
            frmMsg.ShowMsg(bmBase._T("新增點單失敗", ""), "", False) : GoTo L0
        End If
        For Each liIdx As Integer In lstItem.CheckedIndices
            ' A line moves by its RNo, and only while it is still open. The new sitting's TblSeq
            ' is written along with the new OrderPID.
            bmADODB.ParamExecute(Nothing, "UPDATE ORDERI SET OrderPID = ?, TblSeq = ? WHERE RNo = ? AND OPDate IS NULL", lsNewPID, liSeq, mlRNo(liIdx))
        Next
        For Each lsPID As String In New String() {msOrderPID, lsNewPID}
            ' Both sittings are recounted from their open lines inside the same transaction.
            ' COALESCE makes a sitting with no open lines total 0.
            bmADODB.ParamExecute(Nothing, "UPDATE ORDERH SET OrderAmt = (SELECT COALESCE(SUM(Amt), 0) FROM ORDERI WHERE OrderPID = ? AND OPDate IS NULL), UpdDate = " & FitsDB.goFC.GetDateString & " WHERE OrderPID = ? AND OPDate IS NULL", lsPID, lsPID)
        Next
        ' SeqCount grows by one for the new sitting. Rows whose SeqCount is negative are left as
        ' they are.
        bmADODB.ParamExecute(Nothing, "UPDATE TBLINFO SET SeqCount = SeqCount + 1 WHERE TblName = ? AND SeqCount >= 0", loRS("TblName") & "")
        FitsDB.goFC.CommitTrans() : lbTrans = False

        lsMsg = msOrderPID & "=>" & lsNewPID & " (" & lstItem.CheckedIndices.Count & ")"
        bmADODB.WriteAPLog(App.EXEName, bmBase._T("拆單", ""), lsMsg)
        frmMsg.ShowMsg(bmBase._T("已拆到", "") & ": " & lsNewPID, "", False)
        ' The dialog closes only after a commit. On any refusal or failure it stays open, so the
        ' cashier can try again or leave.
        Me.DialogResult = DialogResult.OK
' This rolls back only while the transaction is still open, that is, after an error or a failed
' AddNew.
L0:     On Error Resume Next
        If lbTrans Then FitsDB.goFC.RollbackTrans()
        Exit Sub
L1:     Call bmBase.ErrorProc("fmSplitOrder.cmdOK_Click") : Resume L0
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
