' Drives a card form in two modes chosen by tab. ShowDeduct shows the first tab modelessly, runs
' UCard_Deduct on the amount, passes mvBalance back through psBalance and always hides the form.
' ShowForm shows the second tab modally with an exit button, warning when the stored SignOn
' setting differs from today's date. Both return False on any error, after ErrorProc.
Partial Public Class fmUCardPay3
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
#End Region
#Region "Public Variables"
#End Region

#Region "Public Function"
    '抵扣
    Public Function ShowDeduct(ByVal psCheckAmt As String, ByRef psBalance As String) As Boolean
        On Error GoTo lbErr

        ' Set first so a failed deduction or an error reports failure through lbExit.
        ShowDeduct = False
        NewRNo = 0

        Call CCenterForm(Me)
        TabPage.SelectedIndex = 0

        TabPage.TabPages(0).TabVisible = True
        TabPage.TabPages(1).TabVisible = False
        cmdExit.Visible = False
        Me.Show()

        WriteLog("開始抵扣: " & psCheckAmt)
        ' On failure psBalance is left as the caller passed it.
        If Not UCard_Deduct(psCheckAmt) Then GoTo lbExit
        psBalance = mvBalance
        WriteLog("抵扣完成, 餘額: " & psBalance)

        ShowDeduct = True
lbExit:
        ' Success, failure and error all end here, so the form is always hidden.
        On Error Resume Next
        Me.Hide()
        Exit Function
lbErr:
        ErrorProc("fmUCardPay3_ShowDeduct")
        GoTo lbExit
    End Function

    Public Function ShowForm() As Boolean
        On Error GoTo lbErr
        ShowForm = False

        Call CCenterForm(Me)
        TabPage.SelectedIndex = 1
        TabPage.TabPages(0).TabVisible = False
        TabPage.TabPages(1).TabVisible = True

        mvSingOnDate = GetSetting("BK35", "UDongle", "SignOn", "")
        ' A missing setting returns the default, which never matches today's formatted date.
        If mvSingOnDate <> Format(Now, "yyyy/MM/dd") Then
            lblMsg.Text = "悠遊卡機需重新SignOn"
        End If
        cmdExit.Visible = True
        ' Modal, so True is returned only after the user closes the form.
        Me.ShowDialog()
        ShowForm = True
lbExit:
        On Error Resume Next
        Exit Function
lbErr:
        ErrorProc("fmUCardPay3_ShowForm")
        GoTo lbExit
    End Function

#End Region

#Region "Public Sub"
#End Region

#Region "Private Function"
#End Region

End Class
