''' <summary>
''' A modal, read-only confirmation form for a payment. ShowForm fills it with the payment type,
''' check amount, discount, number and invoice carrier code, waits in ShowDialog and returns mbOK.
''' mbOK becomes True only when the user confirms through frmSure. Declining or exiting with a
''' carrier code shown clears the carrier, love code, amount and carrier-type fields on fmInvE.
''' </summary>
Public Class fmCheck

    ''' <summary>
    ''' Result flag read by ShowForm after ShowDialog returns; reset at each entry point.
    ''' </summary>
    Dim mbOK As Boolean = False
    Private Sub initForm()
        On Error GoTo L1

        C1SizerLight1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        DoEvents()

        ' Every field is display-only, so values come only from ShowForm.
        cmdBno.Enabled = False
        cmdCheckAmt.Enabled = False
        cmdDiscount.Enabled = False
        cmdPayType.Enabled = False
        cmdSetInvE.Enabled = False
        txtBno.Enabled = False
        txtCheckAmt.Enabled = False
        txtDiscountAmt.Enabled = False
        txtInvCarrierCode.Enabled = False
        txtPayType.Enabled = False

        initCaption(Me, False)

        Me.Cursor = Cursors.Default
        DoEvents()

        C1SizerLight1.Enabled = True
L0:
        Exit Sub
L1:     ErrorProc("initForm")
        Resume L0
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        On Error Resume Next
        mbOK = False
        If txtInvCarrierCode.Text <> "" Then
            fmInvE.txtCarrierCode.Text = ""
            fmInvE.mvCarrierType = ""
            fmInvE.txtLoveCode.Text = ""
            fmInvE.txtInvAmt.Text = ""
        End If
        Me.Hide()
    End Sub

    Private Sub fmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        initForm()

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        mbOK = False
        ' ShowForm always writes CStr of a Decimal here, so the text is never empty after it; for
        ' example 0 becomes "0".
        If txtCheckAmt.Text <> "" Then
            If frmSure.ShowMsg("是否確定收款?", "", True) = True Then
                mbOK = True
            Else
                If txtInvCarrierCode.Text <> "" Then
                    fmInvE.txtCarrierCode.Text = ""
                    fmInvE.mvCarrierType = ""
                    fmInvE.txtLoveCode.Text = ""
                    fmInvE.txtInvAmt.Text = ""
                End If
            End If
        End If
        ' Hiding rather than closing ends ShowDialog and keeps the instance reusable.
        Me.Hide()
L0:
        Exit Sub
L1:     ErrorProc("fmCheck_cmdOK_Click")
        Resume L0
    End Sub

    Public Function ShowForm(ByVal psPayTypeDscp As String, ByVal pdCheckAmt As Decimal, Optional ByVal pdDiscoumtAmt As Decimal = 0, Optional ByVal psBNo As String = "", Optional ByVal psInvCarrierCode As String = "") As Boolean
        On Error GoTo L1
        ShowForm = False
        mbOK = False
        CCenterForm(Me)
        txtBno.Text = psBNo
        txtDiscountAmt.Text = CStr(pdDiscoumtAmt)
        txtInvCarrierCode.Text = psInvCarrierCode
        txtPayType.Text = psPayTypeDscp
        txtCheckAmt.Text = CStr(pdCheckAmt)
        Me.ShowDialog()
        ' On an error this line is skipped, so the result stays False.
        ShowForm = mbOK
L0:
        Exit Function
L1:     ErrorProc("fmCheck_ShowForm")
        Resume L0
    End Function

End Class
