Option Explicit On
''' <summary>
''' Picks a held pre-order (預點單, PO_H OrderType HP) of a ship date that is not picked up,
''' cancelled or voided, for recall into the order screen.
''' </summary>
Public Class fmPickPO
    Inherits System.Windows.Forms.Form

    Friend WithEvents lvList As ListView
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private lblTitle As Label
    ''' <summary>
    ''' Set True only by cmdOK_Click once a row is selected; ShowPick clears it before showing the
    ''' form and reads it after ShowDialog returns, so a pick from an earlier call never carries
    ''' over.
    ''' </summary>
    Private mbOK As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim lsCol As String
        lvList = New ListView : cmdOK = New Button : cmdExit = New Button : lblTitle = New Label
        Me.Font = New Font("新細明體", 14)
        lblTitle.SetBounds(12, 8, 500, 28)
        lvList.View = View.Details : lvList.FullRowSelect = True : lvList.GridLines = True
        lvList.MultiSelect = False : lvList.HideSelection = False
        lvList.SetBounds(12, 40, 760, 430)
        For Each lsCol In Split("單號|取貨時間|名稱|客戶|電話|金額|狀態", "|")
            lvList.Columns.Add(lsCol, IIf(lsCol = "單號" Or lsCol = "名稱" Or lsCol = "客戶", 140, 90))
        Next
        cmdOK.Text = "確定" : cmdOK.SetBounds(530, 480, 118, 44)
        cmdExit.Text = "離開" : cmdExit.SetBounds(654, 480, 118, 44)
        Me.Controls.AddRange(New Control() {lblTitle, lvList, cmdOK, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(785, 535)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "預點單"
    End Sub

    ''' <summary>Pre-orders of ship date psDate (PO_H.ShipDate is date text); True with psOrderNo = the picked OrderNo.</summary>
    Public Function ShowPick(ByVal psDate As String, ByRef psOrderNo As String) As Boolean
        On Error GoTo L1
        Dim loRS As FitsRS, loItem As ListViewItem, ldDate As Date
        ShowPick = False
        mbOK = False
        If Not bmBase.ToDateFS(psDate, ldDate) Then
            frmMsg.ShowMsg(bmBase._T("日期錯誤", ""), "", False) : GoTo L0
        End If
        lblTitle.Text = bmBase._T("取貨日期", "") & ": " & Format(ldDate, "yyyy/MM/dd")
        lvList.Items.Clear()
        ' PO_H.ShipDate is text, so the date is matched in both its yyyy/MM/dd and yyyy-MM-dd
        ' forms; COALESCE keeps orders with a NULL Status in the list instead of dropping them at
        ' the NOT IN test.
        loRS = bmADODB.ParamQuery(Nothing, "SELECT OrderNo, ShipTime, ShipCustName, CustName, TEL1, Amt, Status FROM PO_H" & _
            " WHERE ShipDate IN (?, ?) AND OrderType = 'HP' AND COALESCE(Status, '') NOT IN (?, ?, ?, ?) ORDER BY OrderNo", _
            Format(ldDate, "yyyy/MM/dd"), Format(ldDate, "yyyy-MM-dd"), bmBase._T("已取貨", ""), bmBase._T("已取消", ""), bmBase._T("已作廢", ""), bmBase._T("取消", ""))
        Do While Not loRS.EOF
            ' Appending an empty string turns a NULL column into empty text for the list.
            loItem = lvList.Items.Add(loRS("OrderNo") & "")
            loItem.SubItems.Add(loRS("ShipTime") & "")
            loItem.SubItems.Add(loRS("ShipCustName") & "")
            loItem.SubItems.Add(loRS("CustName") & "")
            loItem.SubItems.Add(loRS("TEL1") & "")
            loItem.SubItems.Add(bmBase.FormatFS(loRS("Amt"), bmBase.gAmtFmt))
            loItem.SubItems.Add(loRS("Status") & "")
            loRS.MoveNext()
        Loop
        ' With no rows the dialog is never shown and ShowPick returns False.
        If lvList.Items.Count = 0 Then
            frmMsg.ShowMsg(bmBase._T("沒找到預點單", "") & ": " & Format(ldDate, "yyyy/MM/dd"), "", False)
            GoTo L0
        End If
        Me.ShowDialog()
        If mbOK Then
            ' mbOK is True only when a row was selected, so SelectedItems(0) exists here; its Text
            ' is the OrderNo column.
            psOrderNo = lvList.SelectedItems(0).Text
            ShowPick = True
        End If
L0:     On Error Resume Next
        Exit Function
' Any runtime error is reported and control resumes at L0, leaving the result False.
L1:     Call bmBase.ErrorProc("fmPickPO.ShowPick") : Resume L0
    End Function

    ''' <summary>
    ''' A double-click on a row confirms the same way as the OK button.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click, lvList.DoubleClick
        If lvList.SelectedItems.Count = 0 Then Exit Sub
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub
End Class
