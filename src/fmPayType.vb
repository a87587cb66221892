Option Explicit On
''' <summary>
''' Changes the payment type of a closed check (after-sale screen): the cashier picks a pay type
''' of xxCODE PayType; the whole check amount goes to that type (cash, or slot PayAmt1-4 for codes
''' 1-4, as a single-pay-type checkout stores it).
''' </summary>
Public Class fmPayType
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows a pick list of cash plus the PayType codes in xxCODE, then on confirm rewrites the
    ''' check's PayType and all five amount columns in OCHECK and writes an AP03 log entry. ShowForm
    ''' must run first: it stores the check number and amount, fills mlCodes in step with the list,
    ''' and returns mbOK once the modal dialog is hidden. Only cmdOK sets mbOK to True.
    ''' </summary>
    Friend WithEvents lblCheck As Label
    Friend WithEvents lstPayType As ListBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private mbOK As Boolean
    Private msCheckNo As String
    Private mdCheckAmt As Decimal
    ''' <summary>
    ''' Holds the code of each list item at the same index, with "" for cash at index 0.
    ''' </summary>
    Private mlCodes As New List(Of String)

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lblCheck = New Label : lstPayType = New ListBox : cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        lblCheck.SetBounds(12, 12, 360, 50)
        lstPayType.SetBounds(12, 66, 360, 280)
        cmdOK.Text = "確認" : cmdOK.SetBounds(160, 356, 100, 40)
        cmdExit.Text = "離開" : cmdExit.SetBounds(270, 356, 100, 40)
        Me.Controls.AddRange(New Control() {lblCheck, lstPayType, cmdOK, cmdExit})
        Me.ClientSize = New Size(385, 408)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "修改付款方式"
    End Sub

    ''' <summary>True when OCHECK of psCheckNo was updated to the picked pay type.</summary>
    Public Function ShowForm(ByVal psCheckNo As String, ByVal pdCheckAmt As Decimal) As Boolean
        On Error GoTo L1
        Dim loRs As FitsRS

        ShowForm = False
        mbOK = False
        msCheckNo = psCheckNo
        mdCheckAmt = pdCheckAmt
        lblCheck.Text = _T("帳單號碼:") & psCheckNo & vbCrLf & _T("金額") & ": " & Format(pdCheckAmt, bmBase.gAmtFmt)

        lstPayType.Items.Clear()
        mlCodes.Clear()
        lstPayType.Items.Add(_T("現金")) : mlCodes.Add("")
        ' A null Remark counts as empty, so that code is still listed; only 'X' hides one.
        loRs = FitsDB.goFC.Execute("Select Code, Dscp From xxCODE Where CodeType = 'PayType' And Coalesce(Remark, '') <> 'X' Order By Code")
        Do While Not loRs.EOF
            lstPayType.Items.Add(loRs("Code") & " " & loRs("Dscp"))
            mlCodes.Add(loRs("Code") & "")
            loRs.MoveNext()
        Loop
        ' Cash is preselected, so confirming at once sets the check to cash.
        lstPayType.SelectedIndex = 0
        Me.ShowDialog()
        ShowForm = mbOK
L0:
        Exit Function
L1:     ErrorProc("fmPayType_ShowForm")
        Resume L0
    End Function

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim lsCode As String, ldAmt(4) As Decimal, liSlot As Integer

        If lstPayType.SelectedIndex < 0 Then GoTo L0
        lsCode = mlCodes(lstPayType.SelectedIndex)
        If Not frmSure.ShowMsg(_T("帳單號碼:") & msCheckNo & vbCrLf & _T("付款方式改為:") & lstPayType.Text, "", True) Then GoTo L0

        ' Index 0 is cash; codes 1 to 4 fill their PayAmt slot; any other code keeps all at 0.
        liSlot = Val(lsCode)
        ' Example: code "2" gives slot 2 and matches CStr, so PayAmt2 gets the amount; code "02"
        ' also gives 2 but fails the CStr match, so every amount stays 0.
        If lsCode = "" Then
            ldAmt(0) = mdCheckAmt
        ElseIf liSlot >= 1 And liSlot <= 4 And CStr(liSlot) = lsCode Then
            ldAmt(liSlot) = mdCheckAmt
        End If

        ' All amount columns are written, so any earlier split payment is cleared.
        bmADODB.ParamExecute(Nothing, "Update OCHECK Set PayType = ?, CashAmt = ?, PayAmt1 = ?, PayAmt2 = ?, PayAmt3 = ?, PayAmt4 = ?, UpdDate = CURRENT_TIMESTAMP Where CheckNo = ?",
                             lsCode, ldAmt(0), ldAmt(1), ldAmt(2), ldAmt(3), ldAmt(4), msCheckNo)

        bmADODB.WriteAPLog("AP03", _T("修改付款方式"), msCheckNo & ":" & lsCode & "/" & mdCheckAmt)
        mbOK = True
        Me.Hide()
L0:
        Exit Sub
L1:     ErrorProc("fmPayType_cmdOK_Click")
        Resume L0
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub

End Class
