Option Explicit On
''' <summary>
''' Change or merge tables (換桌/併桌). Left: the open sittings (ORDERH with OPDate NULL). Right:
''' the open sittings (merge into that sitting) and the tables of TBLINFO (move to a new sitting
''' there, numbered by GetTblSeq). ORDERH, ORDERI and TBLINFO.SeqCount are updated in one
''' transaction. A sitting moved off a pre-order table (name 預點...) leaves FROM_PREORDER (its old
''' OrderPID) and NEW_ORDERPID set, so that the floor map opens the order screen for it.
''' </summary>
Public Class fmChangeTBL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cleared on each ShowChgTbl call and set only after a committed change whose source table
    ''' name starts with 預點; both stay empty after a cancel or a failure.
    ''' </summary>
    Public FROM_PREORDER As String = ""
    Public NEW_ORDERPID As String = ""

    Friend WithEvents lstFrom As ListBox
    Friend WithEvents lstTo As ListBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private lblFrom As Label
    Private lblTo As Label
    Private mbOK As Boolean

    ''' <summary>One entry of the lists: an open sitting (OrderPID set) or a table.</summary>
    Private Class TblEntry
        ''' <summary>
        ''' An empty OrderPID marks a TBLINFO table entry, which fills only the area, table number,
        ''' name and SeqCount; sitting entries fill TblSeq, CheckNo and the amounts.
        ''' </summary>
        Public OrderPID As String = ""
        Public AreaNo As Object, TblNo As Object
        Public TblName As String = ""
        Public TblSeq As Integer
        Public SeqCount As Integer
        Public CheckNo As String = ""
        Public OrderAmt As Decimal
        Public CustTotal As Decimal
        Public Overrides Function ToString() As String
            ' A sitting shows its OrderPID and amount, with " *" once a bill number is set; a
            ' table with a negative SeqCount gets the reservation suffix.
            If OrderPID <> "" Then Return OrderPID & "  $" & Format(OrderAmt, bmBase.gAmtFmt) & IIf(CheckNo <> "", " *", "")
            Return TblName & IIf(SeqCount < 0, " (" & bmBase._T("訂位", "") & ")", "")
        End Function
    End Class

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lstFrom = New ListBox : lstTo = New ListBox : cmdOK = New Button : cmdExit = New Button
        lblFrom = New Label : lblTo = New Label
        Me.Font = New Font("新細明體", 14)
        lblFrom.Text = "原桌次" : lblFrom.SetBounds(12, 8, 300, 26)
        lblTo.Text = "換到桌號 / 併入桌次" : lblTo.SetBounds(330, 8, 300, 26)
        lstFrom.SetBounds(12, 38, 300, 420)
        lstTo.SetBounds(330, 38, 300, 420)
        cmdOK.Text = "確定" : cmdOK.SetBounds(388, 468, 118, 44)
        cmdExit.Text = "離開" : cmdExit.SetBounds(512, 468, 118, 44)
        Me.Controls.AddRange(New Control() {lblFrom, lblTo, lstFrom, lstTo, cmdOK, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(645, 525)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "換桌"
    End Sub

    ''' <summary>True when a sitting was moved or merged.</summary>
    Public Function ShowChgTbl() As Boolean
        On Error GoTo L1
        Dim loRS As FitsRS, loE As TblEntry
        ShowChgTbl = False
        mbOK = False
        FROM_PREORDER = ""
        NEW_ORDERPID = ""
        lstFrom.Items.Clear()
        lstTo.Items.Clear()
        ' The same entry object goes into both lists, so any open sitting can be picked as a
        ' source or as a merge target.
        loRS = bmADODB.ParamQuery(Nothing, "SELECT OrderPID, AreaNo, TblNo, TblName, TblSeq, CheckNo, OrderAmt, CustTotal FROM ORDERH WHERE OPDate IS NULL AND TblSeq > 0 ORDER BY TblName, TblSeq")
        Do While Not loRS.EOF
            loE = New TblEntry
            loE.OrderPID = loRS("OrderPID") & ""
            loE.AreaNo = loRS("AreaNo") : loE.TblNo = loRS("TblNo")
            loE.TblName = loRS("TblName") & ""
            loE.TblSeq = bmBase.ValFS(loRS("TblSeq"))
            loE.CheckNo = loRS("CheckNo") & ""
            loE.OrderAmt = bmBase.ValFS(loRS("OrderAmt"))
            loE.CustTotal = bmBase.ValFS(loRS("CustTotal"))
            lstFrom.Items.Add(loE)
            lstTo.Items.Add(loE)
            loRS.MoveNext()
        Loop
        ' Tables are added only to the right list, after the sittings.
        loRS = bmADODB.ParamQuery(Nothing, "SELECT AreaNo, TblNo, TblName, SeqCount FROM TBLINFO ORDER BY AreaNo, TblNo")
        Do While Not loRS.EOF
            loE = New TblEntry
            loE.AreaNo = loRS("AreaNo") : loE.TblNo = loRS("TblNo")
            loE.TblName = loRS("TblName") & ""
            loE.SeqCount = bmBase.ValFS(loRS("SeqCount"))
            lstTo.Items.Add(loE)
            loRS.MoveNext()
        Loop
        ' With no open sittings the dialog is never shown and the function returns False.
        If lstFrom.Items.Count = 0 Then
            frmMsg.ShowMsg(bmBase._T("目前沒有未結帳的桌次", ""), "", False)
            GoTo L0
        End If
        Me.ShowDialog()
        ShowChgTbl = mbOK
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmChangeTBL.ShowChgTbl") : Resume L0
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim loFrom As TblEntry, loTo As TblEntry
        Dim lsMsg As String, lsNewPID As String, liSeq As Integer
        Dim lbTrans As Boolean = False

        loFrom = lstFrom.SelectedItem
        loTo = lstTo.SelectedItem
        If loFrom Is Nothing Or loTo Is Nothing Then
            frmMsg.ShowMsg(bmBase._T("請選擇原桌次及新桌號", ""), "", False) : GoTo L0
        End If
        ' A table entry with the source's name is rejected, and so is the source sitting itself;
        ' another open sitting on the same table passes as a merge target.
        If loTo.TblName = loFrom.TblName And (loTo.OrderPID = "" Or loTo.OrderPID = loFrom.OrderPID) Then
            frmMsg.ShowMsg(bmBase._T("不能換到同桌", ""), "", False) : GoTo L0
        End If

        ' A target with an OrderPID means a merge, which is refused while either side has a
        ' printed bill.
        If loTo.OrderPID <> "" Then
            '=== 併桌: the lines go to the target sitting, the source sitting is removed
            If loFrom.CheckNo <> "" Or loTo.CheckNo <> "" Then
                frmMsg.ShowMsg(bmBase._T("已印過帳單, 請先取消帳單", ""), "", False) : GoTo L0
            End If
            lsMsg = loFrom.OrderPID & " " & bmBase._T("併入", "") & " " & loTo.OrderPID & " ?"
            If Not frmSure.ShowMsg(lsMsg, "", True) Then GoTo L0
            lsNewPID = loTo.OrderPID
            FitsDB.goFC.BeginTrans() : lbTrans = True
            ' Order inside the transaction: the source's lines are moved first, then the source
            ' totals are added to the target header, then the source header is deleted. For
            ' example, 200/2 merged into 300/3 leaves 500/5.
            bmADODB.ParamExecute(Nothing, "UPDATE ORDERI SET OrderPID = ?, TblName = ?, TblSeq = ? WHERE OrderPID = ? AND OPDate IS NULL", lsNewPID, loTo.TblName, loTo.TblSeq, loFrom.OrderPID)
            bmADODB.ParamExecute(Nothing, "UPDATE ORDERH SET OrderAmt = OrderAmt + ?, CustTotal = CustTotal + ?, UpdDate = " & FitsDB.goFC.GetDateString & " WHERE OrderPID = ? AND OPDate IS NULL", loFrom.OrderAmt, loFrom.CustTotal, lsNewPID)
            bmADODB.ParamExecute(Nothing, "DELETE FROM ORDERH WHERE OrderPID = ? AND OPDate IS NULL", loFrom.OrderPID)
        Else
            '=== 換桌: the sitting gets a new number at the target table
            If loTo.SeqCount < 0 Then
                frmMsg.ShowMsg(bmBase._T("不能換到訂位桌", ""), "", False) : GoTo L0
            End If
            lsMsg = loFrom.OrderPID & " " & bmBase._T("換到", "") & " " & loTo.TblName & " ?"
            If Not frmSure.ShowMsg(lsMsg, "", True) Then GoTo L0
            ' GetTblSeq fills liSeq; a failure here happens before BeginTrans, so nothing has been
            ' written.
            If Not GetTblSeq(bmBK3.gvNoByDate, loTo.AreaNo, loTo.TblNo, loTo.TblName, liSeq) Then
                lsMsg = bmBase._T("取號錯誤", "") & ":" & loTo.AreaNo & "/" & loTo.TblNo & "/" & loTo.TblName
                frmMsg.ShowMsg(lsMsg, "", False) : GoTo L0
            End If
            ' For example, table A1 with sequence 3 gives the new OrderPID "A1-3".
            lsNewPID = loTo.TblName & "-" & liSeq
            FitsDB.goFC.BeginTrans() : lbTrans = True
            bmADODB.ParamExecute(Nothing, "UPDATE ORDERH SET OrderPID = ?, AreaNo = ?, TblNo = ?, TblName = ?, TblSeq = ?, UpdDate = " & FitsDB.goFC.GetDateString & " WHERE OrderPID = ? AND OPDate IS NULL", lsNewPID, loTo.AreaNo, loTo.TblNo, loTo.TblName, liSeq, loFrom.OrderPID)
            bmADODB.ParamExecute(Nothing, "UPDATE ORDERI SET OrderPID = ?, TblName = ?, TblSeq = ? WHERE OrderPID = ? AND OPDate IS NULL", lsNewPID, loTo.TblName, liSeq, loFrom.OrderPID)
            ' The SeqCount >= 0 condition leaves a reservation table's negative marker unchanged.
            bmADODB.ParamExecute(Nothing, "UPDATE TBLINFO SET SeqCount = SeqCount + 1 WHERE TblName = ? AND SeqCount >= 0", loTo.TblName)
        End If
        ' Runs in both branches: the source table's count drops by one, and the > 0 condition
        ' keeps it from going below zero.
        bmADODB.ParamExecute(Nothing, "UPDATE TBLINFO SET SeqCount = SeqCount - 1 WHERE TblName = ? AND SeqCount > 0", loFrom.TblName)
        ' Clearing the flag after the commit stops the rollback at L0; any error between
        ' BeginTrans and this line reaches L0 with the flag set, so all the updates are undone.
        FitsDB.goFC.CommitTrans() : lbTrans = False

        lsMsg = loFrom.OrderPID & "=>" & lsNewPID
        bmADODB.WriteAPLog(App.EXEName, bmBase._T("換桌", ""), lsMsg)
        bmBase.WriteLog(bmBK3.gPOSID & ":" & bmBase._T("換桌", "") & "=>" & lsMsg)
        ' Only the first two characters of the old table name are compared with the pre-order
        ' prefix.
        If bmBase.LeftFS(loFrom.TblName, 2) = bmBase._T("預點", "") Then
            FROM_PREORDER = loFrom.OrderPID
            NEW_ORDERPID = lsNewPID
        End If
        mbOK = True
        Me.DialogResult = DialogResult.OK
L0:     On Error Resume Next
        If lbTrans Then FitsDB.goFC.RollbackTrans()
        Exit Sub
L1:     Call bmBase.ErrorProc("fmChangeTBL.cmdOK_Click") : Resume L0
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
