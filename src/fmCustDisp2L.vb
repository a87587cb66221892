''' <summary>
''' Mirrors the register form fmAP03's item grid and subtotal onto a separate customer-facing
''' window. The constructor runs initForm, which places and sizes the window, then sets up the grid
''' columns, widths and font from parameters read through goFC. Each later ShowMsg call resyncs the
''' window from fmAP03. It copies the subtotal label and matches the row count, then copies cell
''' text for either the new last row or every data row. For T2 setups it also copies row hidden
''' flags, then scrolls to the last row. Errors in either routine are logged through ErrorSave
''' before leaving through Exit_Sub.
''' </summary>
Public Class fmCustDisp2L
    Const DISP_COLS As Integer = 15
    'TmpItem dimension
    Const FGTMP_ListNo = 0
    Const FGTMP_ItemName = 1
    Const FGTMP_PriceCap = 2
    Const FGTMP_Qty = 3
    Const FGTMP_Amt = 4
    Const FGTMP_Price = 5
    Const FGTMP_PriceType = 6
    Const FGTMP_ItemType = 7
    Const FGTMP_TypeNo = 8
    Const FGTMP_KPType = 9
    Const FGTMP_ItemNote = 10
    Const FGTMP_DelMark = 11
    Const FGTMP_Remark = 12
    Const FGTMP_AvailQty = 13
    Const Fgtmp_ItemCode = 14

    Public Sub ShowMsg()
        Dim lsItemCode As String, ii As Object
        On Error GoTo ErrHandler
        Me.lblTotal.Text = fmAP03.lblSubTotal.Text

        With fmAP03.fgTmp
            ' Add case: the source has exactly one more row and its cursor is on that last row, so
            ' only the new row's text is copied. Example: display has 4 rows, source has 5 with
            ' Row 4 selected, so only row 4 is copied.
            If .Rows = Me.fgTmp.Rows + 1 AndAlso .Row = .Rows - 1 Then
                'add item
                Me.fgTmp.Rows = .Rows
                lsItemCode = .Cell(CellPropertySettings.flexcpText, .Rows - 1, 0, .Rows - 1, Me.Fgtmp_ItemCode)
                Me.fgTmp.Cell(CellPropertySettings.flexcpText, Me.fgTmp.Rows - 1, 0, Me.fgTmp.Rows - 1, Me.Fgtmp_ItemCode) = lsItemCode
            Else
                ' Any other change, including deletions that shift rows up, resizes to the source
                ' and recopies every data row from 1 to the last as one range.
                Me.fgTmp.Rows = .Rows
                'delete item
                'move row up
                If .Rows > 1 Then
                    lsItemCode = .Cell(CellPropertySettings.flexcpText, 1, 0, Me.fgTmp.Rows - 1, Me.Fgtmp_ItemCode)
                    Me.fgTmp.Cell(CellPropertySettings.flexcpText, 1, 0, Me.fgTmp.Rows - 1, Me.Fgtmp_ItemCode) = lsItemCode
                End If
            End If
        End With
        ' Each row's hidden flag follows the register grid, and only for T2 setups.
        If gvCustApp = "T2" Then
L10:        For ii = 1 To fmAP03.fgTmp.Rows - 1
                Me.fgTmp.RowHidden(ii) = fmAP03.fgTmp.RowHidden(ii)
            Next
        End If
Exit_Sub:
        On Error Resume Next
        ' The last row is selected so the newest item is highlighted; TopRow is moved to it only
        ' once the row count exceeds 12.
        Me.fgTmp.Row = Me.fgTmp.Rows - 1
        If Me.fgTmp.Rows > FGTMP_Remark Then Me.fgTmp.TopRow = Me.fgTmp.Rows - 1
        Exit Sub
ErrHandler:    'WNDW-2-WZ0112-003
        Call ErrorSave("frmCustDisp2L_ShowMsg", "")
        GoTo Exit_Sub
        Resume Next
    End Sub
    Private Sub initForm()
        Dim ls0 As String
        Dim sAryParam() As String, S1 As System.Windows.Forms.Screen
        Dim lif0 As Decimal
        Const WIDTH_GOF = 330

        On Error GoTo ErrHandler
        Dim VarTmp1 As String, iWidth As Integer
        'WNDW-2-WZ0112-001
        '讀取 顯示器 寬度
        If Not goFC.GetParamValue("CustDispWidth", VarTmp1) Then
            VarTmp1 = ""
        End If
        iWidth = ValFS(VarTmp1)
        WriteLog("fmCustDisp2L.initForm:" & VarTmp1)
        'WNDW-2-WZ0112-001
        Me.C1SizerLight1.Enabled = False
        Me.StartPosition = FormStartPosition.Manual
        ' With a second monitor the window sits on it below fmCustDisp and takes the remaining
        ' height; otherwise it goes on the primary screen, 180 pixels down.
        If Screen.AllScreens.Length > 1 Then
            '20081225 EDIT 改為置於底部
            S1 = Screen.AllScreens(1)
            Me.Left = S1.Bounds.Left
            Me.Top = S1.Bounds.Top + fmCustDisp.Height
            Me.Height = S1.Bounds.Height - fmCustDisp.Height
            Me.fgTmp.Height = Me.Height
        Else
            S1 = Screen.AllScreens(0)
            Me.Left = S1.Bounds.Left
            Me.Top = S1.Bounds.Top + 180
        End If
        If S1.Bounds.Width > 1024 Then
            ' Width scales 330 per 1024 pixels of screen width, e.g. a 1920-wide screen gives
            ' Int(1920 / 1024 * 330) = 618.
            Me.Width = Int(S1.Bounds.Width / 1024 * WIDTH_GOF)
            Me.fgTmp.Width = Me.Width
        End If

        'WNDW-2-WZ0112-001
        If iWidth > 0 Then
            Me.Width = iWidth
            Me.fgTmp.Width = Me.Width
        End If

        Call initCaption(Me, False)

        Dim sW1 As Integer, sW2 As Integer, sW3 As Integer, sW4 As Integer
        Dim sW5 As Integer, sW6 As Integer

        sW1 = 24
        sW2 = 150
        sW3 = 45
        sW4 = 30
        sW5 = 60
        sW6 = 60

        ' CustDispFmt holds six slash-separated column widths.
        If Not goFC.GetParamValue("CustDispFmt", VarTmp1) Then
            VarTmp1 = ""
        End If

        If Not goFC.GetParamValue("CustDispFontSize", ls0) Then
            ls0 = "13"
        End If
        If ls0 = "" Then ls0 = "13"
        lif0 = ValFS(ls0)
        ' Font sizes outside 7 to 24 fall back to 13.
        If (lif0 < 7) Or (lif0 > 24) Then
            lif0 = 13
        End If

        sAryParam = Split(VarTmp1, "/")
        ' The widths are applied only when there are exactly six parts, and each part replaces its
        ' default only if positive, so "30/0/50/30/60/60" keeps column 1 at 150.
        If UBound(sAryParam) = 5 Then
            If ValFS(sAryParam(0)) > 0 Then sW1 = ValFS(sAryParam(0))
            If ValFS(sAryParam(1)) > 0 Then sW2 = ValFS(sAryParam(1))
            If ValFS(sAryParam(2)) > 0 Then sW3 = ValFS(sAryParam(2))
            If ValFS(sAryParam(3)) > 0 Then sW4 = ValFS(sAryParam(3))
            If ValFS(sAryParam(4)) > 0 Then sW5 = ValFS(sAryParam(4))
            If ValFS(sAryParam(5)) > 0 Then sW6 = ValFS(sAryParam(5))
        End If

        With Me.fgTmp
            .Cols = DISP_COLS
            .Rows = 1
            .FontSize = lif0
            .Cell(CellPropertySettings.flexcpText, 0, 1) = _T("品名", "")
            .Cell(CellPropertySettings.flexcpText, 0, 2) = _T("", "")
            .Cell(CellPropertySettings.flexcpText, 0, 3) = _T("數", "")
            .Cell(CellPropertySettings.flexcpText, 0, 4) = _T("金額", "")
            .Cell(CellPropertySettings.flexcpText, 0, FGTMP_ItemNote) = _T("口味", "")
            ' Columns that only carry data for the copy stay hidden; the list number, name, price
            ' caption, quantity, amount, note and remark stay visible.
            .ColHidden(FGTMP_TypeNo) = True
            .ColHidden(FGTMP_Price) = True
            .ColHidden(FGTMP_PriceType) = True
            .ColHidden(FGTMP_ItemType) = True
            .ColHidden(FGTMP_KPType) = True
            .ColHidden(FGTMP_DelMark) = True

            .ColHidden(FGTMP_AvailQty) = True
            .ColHidden(Fgtmp_ItemCode) = True

            .ColWidth(0) = sW1
            .ColWidth(1) = sW2
            .ColWidth(2) = sW3
            .ColWidth(3) = sW4
            .ColWidth(4) = sW5
            .ColWidth(FGTMP_ItemNote) = sW6

            ' The ALRERIA setup gets its own grid colours and larger bold label fonts.
            If gvCustApp = "ALRERIA" Then
                .BackColorBkg = Color.FromArgb(190, 138, 47)
                .BackColorFixed = Color.FromArgb(162, 31, 45)
                .ForeColorFixed = Color.White
                .BackColorSel = Color.FromArgb(25, 46, 119)
                .ForeColorSel = Color.White
            End If
        End With

        Me.lblTotal.Text = ""
        Me.lblSub.Text = _T("消費合計", "")
        If gvCustApp = "ALRERIA" Then
            Me.lblSub.Font = New Font("新細明體", 17, FontStyle.Bold)
            Me.lblTotal.Font = New Font("新細明體", 18, FontStyle.Bold)
        End If

        '20081225 ADD
        Me.Cursor = Cursors.Default
        DoEvents()
        Me.C1SizerLight1.Enabled = True
Exit_Sub:
        On Error Resume Next
        Exit Sub
ErrHandler:    'WNDW-2-WZ0102-005
        Call ErrorSave("initForm", "")
        GoTo Exit_Sub
        Resume Next
    End Sub

    ''' <summary>
    ''' The grid layout must exist before ShowMsg copies any rows into it.
    ''' </summary>
    Public Sub New()
        ' 設計工具需要這個呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Call initForm()
    End Sub

End Class
