Option Explicit On
''' <summary>
''' Item notes / flavours (口味備註) of a menu type from MENUNOTE (TypeNo, ListNo, ItemNote, Remark).
''' The cashier toggles any number of notes. Remark is the note's extra charge per unit; under
''' type 1001 the notes belong to one item (Remark = the item name) and carry no charge.
''' </summary>
Public Class fmItemNote
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlNote As FlowLayoutPanel
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private lblTitle As Label
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        pnlNote = New FlowLayoutPanel : cmdOK = New Button : cmdExit = New Button : lblTitle = New Label
        Me.Font = New Font("新細明體", 14)
        lblTitle.SetBounds(12, 8, 600, 28)
        pnlNote.SetBounds(12, 40, 760, 430) : pnlNote.AutoScroll = True
        cmdOK.Text = "確定" : cmdOK.SetBounds(530, 480, 118, 44)
        cmdExit.Text = "離開" : cmdExit.SetBounds(654, 480, 118, 44)
        Me.Controls.AddRange(New Control() {lblTitle, pnlNote, cmdOK, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(785, 535)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "口味備註"
    End Sub

    ''' <summary>
    ''' Notes of menu type pvTypeNo (type 1001 with psItemName: that item's notes). True on OK:
    ''' psNote = the picked notes joined by "." ("" when none), psAddPrice = their extra charge per
    ''' unit. False when the cashier leaves or the type has no notes; then both stay as passed.
    ''' </summary>
    Public Function ShowForm(ByVal pvTypeNo As Object, ByRef psNote As String, ByRef psAddPrice As String, Optional ByVal psItemName As String = "") As Boolean
        On Error GoTo L1
        Dim loRS As FitsRS, loChk As CheckBox
        Dim lsNote As String, ldAdd As Decimal
        Dim lbItem As Boolean = (bmBase.ValFS(pvTypeNo) = 1001 And psItemName <> "")
        ShowForm = False
        mbOK = False
        pnlNote.Controls.Clear()
        If lbItem Then
            loRS = bmADODB.ParamQuery(Nothing, "SELECT ItemNote, Remark FROM MENUNOTE WHERE TypeNo = 1001 AND Remark = ? ORDER BY ListNo", psItemName)
        Else
            loRS = bmADODB.ParamQuery(Nothing, "SELECT ItemNote, Remark FROM MENUNOTE WHERE TypeNo = ? ORDER BY ListNo", CInt(bmBase.ValFS(pvTypeNo)))
        End If
        Do While Not loRS.EOF
            loChk = New CheckBox
            loChk.Appearance = Appearance.Button
            loChk.TextAlign = ContentAlignment.MiddleCenter
            loChk.Size = New Size(140, 56)
            loChk.Text = loRS("ItemNote") & ""
            loChk.Tag = IIf(lbItem, 0, bmBase.ValFS(loRS("Remark")))
            If CDec(loChk.Tag) <> 0 Then loChk.Text = loChk.Text & vbCrLf & "+" & loChk.Tag
            pnlNote.Controls.Add(loChk)
            loRS.MoveNext()
        Loop
        If pnlNote.Controls.Count = 0 Then GoTo L0
        lblTitle.Text = IIf(psItemName <> "", psItemName, bmBase._T("類別", "") & " " & pvTypeNo)
        Me.ShowDialog()
        If Not mbOK Then GoTo L0
        lsNote = "" : ldAdd = 0
        For Each loChk In pnlNote.Controls
            If loChk.Checked Then
                lsNote = lsNote & IIf(lsNote = "", "", ".") & Split(loChk.Text, vbCrLf)(0)
                ldAdd = ldAdd + CDec(loChk.Tag)
            End If
        Next
        psNote = lsNote
        psAddPrice = CStr(ldAdd)
        ShowForm = True
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmItemNote.ShowForm") : Resume L0
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub
End Class
