''' <summary>
''' Second customer display that mirrors fmAP03's order grid and subtotal. frmCustDisp.ShowMsg calls
''' SHOWMSG. When exactly one row was appended and it is the current row, SHOWMSG copies just that
''' row's text; otherwise it copies every data row in one block, then moves the cursor to the end.
''' The FGTMP_ constants name column positions for headers, widths and hiding. initForm places the
''' form under frmCustDisp and sets up the columns.
''' </summary>
Public Class frmCustDisp2L
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' SHOWMSG copies by position, so these indexes label the right data only while fmAP03.fgTmp
    ''' uses the same column order.
    ''' </summary>
    Const FGTMP_ListNo As Integer = 0
    Const FGTMP_ItemName As Integer = 1
    Const FGTMP_PriceCap As Integer = 2
    Const FGTMP_Qty As Integer = 3
    Const FGTMP_Amt As Integer = 4
    Const FGTMP_Price As Integer = 5
    Const FGTMP_PriceType As Integer = 6
    Const FGTMP_ItemType As Integer = 7
    Const FGTMP_TypeNo As Integer = 8
    Const FGTMP_KPType As Integer = 9
    Const FGTMP_ItemNote As Integer = 10
    Const FGTMP_DelMark As Integer = 11
    Const FGTMP_Remark As Integer = 12
    Const FGTMP_AvailQty As Integer = 13
    Const Fgtmp_ItemCode As Integer = 14
    Const Fgtmp_CtrlFlag As Integer = 15
    Const FGTMP_Price1 As Integer = 16
    Const FGTMP_Price2 As Integer = 17
    Const FGTMP_Price3 As Integer = 18
    Const FGTMP_Price1Cap As Integer = 19
    Const FGTMP_Price2Cap As Integer = 20
    Const FGTMP_Price3Cap As Integer = 21
    Const FGTMP_RNo As Integer = 22

    Public Sub SHOWMSG()
        On Error GoTo ErrHandle
        Dim ssLine As String

        ' The total is copied as text from fmAP03's label and is not recalculated here.
        Me.lblTotal.Text = fmAP03.lblSubTotal.Text

        Dim liRow As Object

        With fmAP03.fgTmp
            liRow = .Rows
            ' The column count follows the source on each call, replacing the FGTMP_RNo count set
            ' in initForm.
            Me.fgTmp.Cols = .Cols

            ' Example: the mirror has 5 rows and the source now has 6 with its cursor on row 5, so
            ' only row 5 is copied. A deletion or an edit to an older row takes the full-copy
            ' path.
            If liRow = Me.fgTmp.Rows + 1 And .Row = liRow - 1 Then ' 新增input
                Me.fgTmp.Rows = liRow
                ssLine = .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, liRow - 1, 0, liRow - 1, .Cols - 1)
                Me.fgTmp.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, liRow - 1, 0, liRow - 1, .Cols - 1) = ssLine
            Else
                Me.fgTmp.Rows = liRow
                ' Row 0 is the header, so a grid with one row has no data to copy. Otherwise rows
                ' 1 through the last are copied as one block.
                If liRow > 1 Then
                    ssLine = .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, 1, 0, liRow - 1, .Cols - 1)
                    Me.fgTmp.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, 1, 0, liRow - 1, .Cols - 1) = ssLine
                End If
            End If
        End With
        'S03 For T2
        If bmBK3.gvCustApp = "T2" Then
            ' Only for the T2 app setting, row visibility is copied too, so rows hidden on the
            ' order screen stay hidden here.
            For liIdx As Object = 1 To liRow - 1
                Me.fgTmp.RowHidden(liIdx) = fmAP03.fgTmp.RowHidden(liIdx)
            Next
        End If
NormExit:
        On Error Resume Next
        ' This runs on both normal and error exit, with further errors ignored.
        Me.fgTmp.Row = Me.fgTmp.Rows - 1

        ' FGTMP_Remark (12) is used here only as a row-count threshold. Example: with 15 rows,
        ' TopRow becomes 14, scrolling the newest row into view.
        If liRow > FGTMP_Remark Then
            Me.fgTmp.TopRow = liRow - 1
        End If

        Exit Sub
ErrHandle:
        bmBase.ErrorProc("frmCustDisp2L_ShowMsg")
        GoTo NormExit
        Resume Next
    End Sub

    Private Sub initForm()
        On Error GoTo ErrHandle
        C1SizerLight1.Enabled = False
        StartPosition = FormStartPosition.Manual
        Dim oScreen As Screen
        ' With a second screen, the form fills that screen below frmCustDisp. Otherwise it sits
        ' 180 pixels down on the main screen and keeps its designed size.
        If Screen.AllScreens.Length > 1 Then '有外面的顯示器
            oScreen = Screen.AllScreens(1)
            Me.Left = oScreen.Bounds.Left
            Me.Top = oScreen.Bounds.Top + frmCustDisp.Height
            Me.Height = oScreen.Bounds.Height - frmCustDisp.Height
        Else
            oScreen = Screen.AllScreens(0)
            Me.Left = oScreen.Bounds.Left
            Me.Top = oScreen.Bounds.Top + 180
        End If
        bmBase.initCaption(Me)
        With fgTmp
            ' FGTMP_RNo (22) columns means indexes 0 to 21 exist until SHOWMSG copies the source's
            ' count.
            .Cols = FGTMP_RNo
            ' The grid starts with only the header row.
            .Rows = 1
            .FontSize = 13
            ' Captions pass through bmBase._T. Column 2 (PriceCap) gets no caption.
            .Item(0, 1) = bmBase._T("品名", "")
            .Item(0, 2) = bmBase._T("", "")
            .Item(0, 3) = bmBase._T("數", "")
            .Item(0, 4) = bmBase._T("金額", "")
            .Item(0, FGTMP_ItemNote) = bmBase._T("口味", "")

            ' After hiding, only columns 1 to 4, the note (10) and the remark (12) stay visible.
            .ColHidden(FGTMP_TypeNo) = True
            .ColHidden(FGTMP_Price) = True
            .ColHidden(FGTMP_PriceType) = True
            .ColHidden(FGTMP_ItemType) = True
            .ColHidden(FGTMP_KPType) = True
            .ColHidden(FGTMP_DelMark) = True
            .ColHidden(FGTMP_AvailQty) = True
            .ColHidden(Fgtmp_ItemCode) = True
            .ColHidden(Fgtmp_CtrlFlag) = True
            .ColHidden(FGTMP_Price1) = True
            .ColHidden(FGTMP_Price1Cap) = True
            .ColHidden(FGTMP_Price2) = True
            .ColHidden(FGTMP_Price2Cap) = True
            .ColHidden(FGTMP_Price3) = True
            .ColHidden(FGTMP_Price3Cap) = True
            .ColHidden(FGTMP_ListNo) = True

            .ColWidth(FGTMP_ItemName) = 150
            .ColWidth(FGTMP_PriceCap) = 5
            .ColWidth(FGTMP_Qty) = 36
            .ColWidth(FGTMP_Amt) = 50
            .ColWidth(FGTMP_ItemNote) = 180
        End With
        Me.lblTotal.Text = ""
        Me.lblSub.Text = bmBase._T("消費合計", "")
        Me.Cursor = Cursors.Default
        bmBase.DoEvents()
        C1SizerLight1.Enabled = True
NormExit:
        On Error Resume Next
        Exit Sub
ErrHandle:
        bmBase.ErrorProc("initForm")
        GoTo NormExit
        Resume Next
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        initForm()
    End Sub

#End Region

End Class
