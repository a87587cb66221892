Option Explicit On
''' <summary>
''' Bill discount (總額折扣): the cashier picks a discount from xxCODE Discount (Code "90%" or "90"
''' = 90 percent is charged, Code "S" = an amount typed in, Dscp = the name kept as the discount
''' remark), or 取消折扣. With a rate passed in (member discount) there is no dialog. The base is the
''' amount passed in less the order lines that take no discount (type 100 and up, ND/TD/PD lines,
''' discounted price types "D.." and names ending in *ND).
''' </summary>
Public Class fmDiscountType
    Inherits System.Windows.Forms.Form

    Friend WithEvents lstCode As ListBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdNone As Button
    Friend WithEvents cmdExit As Button
    Private lblBase As Label
    Private msPick As String          'OK / NONE / ""
    Private mlCodes As New List(Of String)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lstCode = New ListBox : cmdOK = New Button : cmdNone = New Button : cmdExit = New Button : lblBase = New Label
        Me.Font = New Font("新細明體", 16)
        lblBase.SetBounds(12, 10, 360, 30)
        lstCode.SetBounds(12, 45, 360, 330)
        cmdOK.Text = "確定" : cmdOK.SetBounds(12, 385, 115, 46)
        cmdNone.Text = "取消折扣" : cmdNone.SetBounds(135, 385, 115, 46)
        cmdExit.Text = "離開" : cmdExit.SetBounds(257, 385, 115, 46)
        Me.Controls.AddRange(New Control() {lblBase, lstCode, cmdOK, cmdNone, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(385, 445)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "折扣"
    End Sub

    ''' <summary>
    ''' Discount of the bill of table psTblName-piTblSeq on pvOrderAmt (pvServiceAmt shown only).
    ''' True with pdDiscAmt (the discount, positive) and psDiscType (its name, "" for none) set;
    ''' False when the cashier leaves, and then both stay as passed.
    ''' </summary>
    Public Function CalcDiscount03(ByVal psAreaNo As String, ByVal psTblName As String, ByVal piTblSeq As Integer, _
                                   ByVal pvOrderAmt As Object, ByVal pvServiceAmt As Object, _
                                   ByRef pdDiscAmt As Decimal, ByRef psDiscType As String, _
                                   ByVal poGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal piDiscRate As Integer) As Boolean
        On Error GoTo L1
        Dim ldBase As Decimal, loRS As FitsRS, lsCode As String, lsDscp As String, lvInput As String = ""
        Dim ldRate As Decimal
        CalcDiscount03 = False

        ldBase = DiscountBase(bmBase.ValFS(pvOrderAmt), poGrid)
        If piDiscRate > 0 Then
            pdDiscAmt = ldBase - RoundAmt(ldBase * piDiscRate / 100)
            psDiscType = bmBase._T("會員", "") & piDiscRate & "%"
            CalcDiscount03 = True
            GoTo L0
        End If

        lstCode.Items.Clear()
        mlCodes.Clear()
        loRS = bmADODB.ParamQuery(Nothing, "SELECT Code, Dscp FROM xxCODE WHERE CodeType = ? ORDER BY Code DESC", "Discount")
        Do While Not loRS.EOF
            mlCodes.Add(loRS("Code") & "")
            lstCode.Items.Add(loRS("Code") & "  " & loRS("Dscp"))
            loRS.MoveNext()
        Loop
        lblBase.Text = psTblName & IIf(piTblSeq > 0, "-" & piTblSeq, "") & "  " & bmBase._T("可折金額", "") & ": " & Format(ldBase, bmBase.gAmtFmt) & _
            IIf(bmBase.ValFS(pvServiceAmt) <> 0, "  (" & bmBase._T("服務費", "") & " " & Format(bmBase.ValFS(pvServiceAmt), bmBase.gAmtFmt) & ")", "")
        msPick = ""
        Me.ShowDialog()
        Select Case msPick
            Case "NONE"
                pdDiscAmt = 0
                psDiscType = ""
                CalcDiscount03 = True
            Case "OK"
                lsCode = mlCodes(lstCode.SelectedIndex)
                lsDscp = Trim(Mid(lstCode.SelectedItem & "", Len(lsCode) + 1))
                If lsDscp = "" Then lsDscp = lsCode
                If UCase(lsCode) = "S" Then
                    If Not frmNumKey.ShowInput(lvInput, bmBase._T("輸入折扣金額", ""), "") Then GoTo L0
                    If bmBase.ValFS(lvInput) < 0 Or bmBase.ValFS(lvInput) > ldBase Then
                        frmMsg.ShowMsg(bmBase._T("輸入值錯誤", ""), "", False) : GoTo L0
                    End If
                    pdDiscAmt = RoundAmt(bmBase.ValFS(lvInput))
                Else
                    ldRate = bmBase.ValFS(Replace(lsCode, "%", ""))
                    If ldRate < 0 Or ldRate > 100 Then
                        frmMsg.ShowMsg(bmBase._T("折扣率設定錯誤", ""), "", False) : GoTo L0
                    End If
                    pdDiscAmt = ldBase - RoundAmt(ldBase * ldRate / 100)
                End If
                psDiscType = lsDscp
                CalcDiscount03 = True
        End Select
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmDiscountType.CalcDiscount03") : Resume L0
    End Function

    ''' <summary>The amount less the (positive) lines of the order grid that take no bill discount.</summary>
    Private Function DiscountBase(ByVal pdAmt As Decimal, ByVal poGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic) As Decimal
        Dim liRow As Integer, ldNo As Decimal = 0
        Dim lsItemType As String, lsNote As String
        If poGrid IsNot Nothing Then
            For liRow = 1 To poGrid.Rows - 1
                lsItemType = UCase(poGrid(liRow, 7) & "")
                lsNote = poGrid(liRow, 10) & ""
                ' Only lines that add to the bill are kept out; minus lines (promotions, coupons)
                ' stay in the base.
                If bmBase.ValFS(poGrid(liRow, 4)) <= 0 Then Continue For
                If bmBase.ValFS(poGrid(liRow, 8)) >= 100 Or lsItemType = "ND" Or lsItemType = "TD" Or lsItemType = "PD" Or lsNote = "PD" _
                   Or Mid(poGrid(liRow, 6) & "", 1, 1) = "D" Or InStr(poGrid(liRow, 2) & "", "ND") > 0 _
                   Or bmBase.RightFS(poGrid(liRow, 1), 3) = "*ND" Then
                    ldNo = ldNo + bmBase.ValFS(poGrid(liRow, 4))
                End If
            Next
        End If
        DiscountBase = pdAmt - ldNo
        If DiscountBase < 0 Then DiscountBase = 0
    End Function

    ''' <summary>Rounds an amount as xxPARAM DiscountRound says: 1 down, 2 up, else half up.</summary>
    Private Function RoundAmt(ByVal pdAmt As Decimal) As Decimal
        Select Case UCase(FitsDB.goFC.Param("DiscountRound", ""))
            Case "1" : RoundAmt = Int(pdAmt)
            Case "2" : RoundAmt = -Int(-pdAmt)
            Case Else : RoundAmt = Int(pdAmt + 0.5D)
        End Select
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click, lstCode.DoubleClick
        If lstCode.SelectedIndex < 0 Then Exit Sub
        msPick = "OK"
        Me.Hide()
    End Sub

    Private Sub cmdNone_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNone.Click
        msPick = "NONE"
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        msPick = ""
        Me.Hide()
    End Sub
End Class
