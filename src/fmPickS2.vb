Option Explicit On
''' <summary>
''' The later choice inside a set meal (稍後...): a set part is a MENUITEM row of the set's menu
''' type with ItemNo &gt;= 900 and Remark = the set's item name (as fmSetAuto adds them). The
''' placeholder part saved its set name and CtrlFlag as "set::ctrlflag"; the choices are the other
''' parts of that set with the same CtrlFlag (all parts of the set when none has it), placeholders
''' (names starting 稍後) left out.
''' </summary>
Public Class fmPickS2
    Inherits System.Windows.Forms.Form

    Friend WithEvents pnlItem As FlowLayoutPanel
    Friend WithEvents cmdExit As Button
    Private lblTitle As Label
    Private moPicked As Object()

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        pnlItem = New FlowLayoutPanel : cmdExit = New Button : lblTitle = New Label
        Me.Font = New Font("新細明體", 15)
        lblTitle.SetBounds(12, 8, 600, 28)
        pnlItem.SetBounds(12, 40, 760, 430) : pnlItem.AutoScroll = True
        cmdExit.Text = "離開" : cmdExit.SetBounds(654, 480, 118, 44)
        Me.Controls.AddRange(New Control() {lblTitle, pnlItem, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(785, 535)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "套餐選項"
    End Sub

    ''' <summary>
    ''' Choices of set psSetName (menu type psTypeNo) for the part with CtrlFlag psCtrlFlag. True
    ''' when one was picked: psItemName, psRefKPType (its KPType) and psNewItemCode (its ItemCode)
    ''' are the picked item's, psTypeNo its menu type.
    ''' </summary>
    Public Function PickS2Item(ByVal psSetName As String, ByRef psTypeNo As String, ByVal psCtrlFlag As String, _
                               ByRef psItemName As String, ByRef psRefKPType As String, ByRef psNewItemCode As String) As Boolean
        On Error GoTo L1
        Dim loRS As FitsRS, loBtn As Button, lbFlag As Boolean
        Const cSQL As String = "SELECT TypeNo, ItemName, KPType, ItemCode, CtrlFlag FROM MENUITEM WHERE TypeNo = ? AND ItemNo >= 900 AND Remark = ? AND ItemName NOT LIKE ?"
        PickS2Item = False
        moPicked = Nothing
        pnlItem.Controls.Clear()
        psCtrlFlag = psCtrlFlag & ""
        For Each lbFlag In New Boolean() {True, False}
            If lbFlag And psCtrlFlag = "" Then Continue For
            If lbFlag Then
                loRS = bmADODB.ParamQuery(Nothing, cSQL & " AND CtrlFlag = ? ORDER BY ItemNo", CInt(bmBase.ValFS(psTypeNo)), psSetName & "", bmBase._T("稍後", "") & "%", psCtrlFlag)
            Else
                loRS = bmADODB.ParamQuery(Nothing, cSQL & " ORDER BY ItemNo", CInt(bmBase.ValFS(psTypeNo)), psSetName & "", bmBase._T("稍後", "") & "%")
            End If
            Do While Not loRS.EOF
                loBtn = New Button
                loBtn.Size = New Size(140, 60)
                loBtn.Text = loRS("ItemName") & ""
                loBtn.Tag = New Object() {loRS("TypeNo") & "", loRS("ItemName") & "", loRS("KPType") & "", loRS("ItemCode") & ""}
                AddHandler loBtn.Click, AddressOf cmdItem_Click
                pnlItem.Controls.Add(loBtn)
                loRS.MoveNext()
            Loop
            If pnlItem.Controls.Count > 0 Then Exit For
        Next
        If pnlItem.Controls.Count = 0 Then
            frmMsg.ShowMsg(bmBase._T("沒有可選的套餐品項", "") & ": " & psSetName, "", False)
            GoTo L0
        End If
        lblTitle.Text = psSetName & " - " & psItemName
        Me.ShowDialog()
        If moPicked IsNot Nothing Then
            psTypeNo = moPicked(0)
            psItemName = moPicked(1)
            psRefKPType = moPicked(2)
            psNewItemCode = moPicked(3)
            PickS2Item = True
        End If
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmPickS2.PickS2Item") : Resume L0
    End Function

    Private Sub cmdItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        moPicked = CType(sender, Button).Tag
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        moPicked = Nothing
        Me.Hide()
    End Sub
End Class
