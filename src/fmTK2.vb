Option Explicit On
''' <summary>
''' Ticket sale (TS) and ticket use (TU) on the head-office ticket database BHQ (xxPARAM TKHost /
''' TKHost_Port; "S" or "(LOCAL)" = the main database). The cashier enters a start and an end
''' ticket number (the last 5 characters are the running number, the prefix comes from the start
''' number); 檢查 lists every number of the range in fgTK with its state (column 1 ticket number,
''' column 2 "OK" or the reason it can't be used). 確認 writes BHQ and returns:
'''  TS: every ticket of the range must be unsold; each gets a tk_i row (sold at this store on the
'''      operating date, batch yyyyMMdd) and tk_h of that batch counts them (tkcount / tkamt).
'''  TU: the OK tickets (sold, not yet used) are marked used (TKDateU, UStoreID, CheckNo = table).
''' The ticket type is the xxCode TKTYPE code whose Dscp is the item name (TU: the item name
''' without its last two characters, e.g. "禮券使用" -> "禮券", else the full name).
''' </summary>
Public Class fmTK2
    Inherits System.Windows.Forms.Form

    Public WithEvents fgTK As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents lblTitle As Label
    Friend WithEvents txtTKNoS As TextBox
    Friend WithEvents txtTKNoE As TextBox
    Friend WithEvents cmdCheck As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private mbOK As Boolean
    Private mbSale As Boolean
    Private msTblSeq As String
    Private msItemName As String
    Private mdPrice As Decimal
    Private msTKType As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim loLbl1 As New Label, loLbl2 As New Label
        fgTK = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        lblTitle = New Label : txtTKNoS = New TextBox : txtTKNoE = New TextBox
        cmdCheck = New Button : cmdOK = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 14)
        lblTitle.SetBounds(12, 8, 560, 30)
        loLbl1.Text = "起始票號" : loLbl1.SetBounds(12, 48, 110, 28)
        txtTKNoS.SetBounds(125, 45, 200, 30)
        loLbl2.Text = "結束票號" : loLbl2.SetBounds(12, 88, 110, 28)
        txtTKNoE.SetBounds(125, 85, 200, 30)
        cmdCheck.Text = "檢查" : cmdCheck.SetBounds(340, 60, 100, 42)
        fgTK.SetBounds(12, 130, 560, 300)
        fgTK.Cols = 3
        fgTK.Rows = 1
        fgTK(0, 0) = "No" : fgTK(0, 1) = "票號" : fgTK(0, 2) = "狀態"
        cmdOK.Text = "確認" : cmdOK.SetBounds(340, 440, 110, 42)
        cmdExit.Text = "離開" : cmdExit.SetBounds(462, 440, 110, 42)
        Me.Controls.AddRange(New Control() {lblTitle, loLbl1, txtTKNoS, loLbl2, txtTKNoE, cmdCheck, fgTK, cmdOK, cmdExit})
        Me.ClientSize = New Size(585, 495)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "票券"
    End Sub

    ''' <summary>Ticket sale. On True: piQty tickets psTKNoS..psTKNoE are sold.</summary>
    Public Function ShowFormTS(ByVal psTblSeq As String, ByVal psItemName As String, ByVal pdPrice As Decimal, ByRef piQty As Integer, ByRef psTKNoS As String, ByRef psTKNoE As String) As Boolean
        On Error GoTo L1
        ShowFormTS = False
        If Not Prepare(True, psTblSeq, psItemName, pdPrice) Then GoTo L0
        lblTitle.Text = _T("銷售票券") & ": " & psItemName & "  " & Format(pdPrice, "#,##0")
        Me.ShowDialog()
        If mbOK Then ShowFormTS = Result(piQty, psTKNoS, psTKNoE)
L0:
        Exit Function
L1:     ErrorProc("fmTK2_ShowFormTS")
        Resume L0
    End Function

    ''' <summary>Ticket use. On True: the fgTK rows marked "OK" are used; piQty counts them.</summary>
    Public Function ShowFormTU(ByVal psTblSeq As String, ByVal psItemName As String, ByRef piQty As Integer, ByRef psTKNoS As String, ByRef psTKNoE As String) As Boolean
        On Error GoTo L1
        ShowFormTU = False
        If Not Prepare(False, psTblSeq, psItemName, 0) Then GoTo L0
        lblTitle.Text = _T("使用票券") & ": " & psItemName
        Me.ShowDialog()
        If mbOK Then ShowFormTU = Result(piQty, psTKNoS, psTKNoE)
L0:
        Exit Function
L1:     ErrorProc("fmTK2_ShowFormTU")
        Resume L0
    End Function

    Private Function Result(ByRef piQty As Integer, ByRef psTKNoS As String, ByRef psTKNoE As String) As Boolean
        Dim liRow As Integer
        piQty = 0 : psTKNoS = "" : psTKNoE = ""
        For liRow = 1 To fgTK.Rows - 1
            If fgTK(liRow, 2) & "" = "OK" Then
                piQty += 1
                If psTKNoS = "" Then psTKNoS = fgTK(liRow, 1) & ""
                psTKNoE = fgTK(liRow, 1) & ""
            End If
        Next
        Return piQty > 0
    End Function

    Private Function Prepare(ByVal pbSale As Boolean, ByVal psTblSeq As String, ByVal psItemName As String, ByVal pdPrice As Decimal) As Boolean
        Dim lsDscp As String

        Prepare = False
        mbOK = False
        mbSale = pbSale
        msTblSeq = psTblSeq
        msItemName = psItemName
        mdPrice = pdPrice
        txtTKNoS.Text = "" : txtTKNoE.Text = ""
        fgTK.Rows = 1

        msTKType = ""
        lsDscp = psItemName
        If Not pbSale And Len(psItemName) > 2 Then lsDscp = Mid(psItemName, 1, Len(psItemName) - 2)
        msTKType = TKType(lsDscp)
        If msTKType = "" Then msTKType = TKType(psItemName)
        If msTKType = "" Then
            frmMsg.ShowMsg(_T("找不到票券類別(xxCode TKTYPE)") & ": " & psItemName, "", False)
            Exit Function
        End If
        Prepare = True
    End Function

    Private Function TKType(ByVal psDscp As String) As String
        Dim loRS As FitsRS
        loRS = GetTable("Select Code From xxCode Where upper(CodeType) = 'TKTYPE' And Dscp = ?", psDscp)
        If loRS.EOF Then Return ""
        Return loRS(0) & ""
    End Function

    ''' <summary>Runs a statement on the HQ ticket database.</summary>
    Private Function GetTable(ByVal psSQL As String, ByVal ParamArray pvArgs() As Object) As FitsRS
        Return bmADODB.ParamQuery(My.Application.TKConnection, psSQL, pvArgs)
    End Function

    ''' <summary>Lists the range start..end with each ticket's state.</summary>
    Private Sub cmdCheck_Click(sender As Object, e As EventArgs) Handles cmdCheck.Click
        On Error GoTo L1
        Dim lsS As String, lsE As String, lsPrefix As String, lsNo As String, lsState As String
        Dim liS As Integer, liE As Integer, liNo As Integer
        Dim loTbl As FitsRS

        fgTK.Rows = 1
        lsS = UCase(Trim(txtTKNoS.Text))
        lsE = UCase(Trim(txtTKNoE.Text))
        If lsE = "" Then lsE = lsS
        If lsS = "" Then GoTo L0
        liS = Val(Strings.Right(lsS, 5))
        liE = Val(Strings.Right(lsE, 5))
        If Len(lsS) > 5 Then lsPrefix = Mid(lsS, 1, Len(lsS) - 5) Else lsPrefix = ""
        If liE < liS Or liE - liS >= 500 Then
            frmMsg.ShowMsg(_T("票號區間錯誤"), "", False)
            GoTo L0
        End If
        For liNo = liS To liE
            lsNo = lsPrefix & Format(liNo, "00000")
            loTbl = GetTable("Select Coalesce(UStoreID, '') as UStoreID From tk_i Where TKNo = ? And TKType = ?", lsNo, msTKType)
            If mbSale Then
                If loTbl.EOF Then lsState = "OK" Else lsState = _T("已售出")
            ElseIf loTbl.EOF Then
                lsState = _T("票號不存在")
            ElseIf loTbl(0) & "" <> "" Then
                lsState = _T("已使用")
            Else
                lsState = "OK"
            End If
            fgTK.AddItem(CStr(fgTK.Rows) & vbTab & lsNo & vbTab & lsState)
        Next
L0:
        Exit Sub
L1:     ErrorProc("fmTK2_cmdCheck_Click")
        Resume L0
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        On Error GoTo L1
        Dim liRow As Integer, liOK As Integer, lsBatch As String, lsNo As String

        cmdCheck_Click(sender, e)
        liOK = 0
        For liRow = 1 To fgTK.Rows - 1
            If fgTK(liRow, 2) & "" = "OK" Then liOK += 1
        Next
        If liOK = 0 Or (mbSale And liOK <> fgTK.Rows - 1) Then
            frmMsg.ShowMsg(_T("票號不可使用,請檢查"), "", False)
            GoTo L0
        End If

        lsBatch = FormatFS(bmBK3.gOPDate, "yyyyMMdd")
        For liRow = 1 To fgTK.Rows - 1
            If fgTK(liRow, 2) & "" <> "OK" Then Continue For
            lsNo = fgTK(liRow, 1) & ""
            If mbSale Then
                GetTable("Insert Into tk_i (CsNo, TKBatch, TKNo, TKType, TKPrice, TKDateS, UStoreID, CheckNo, DelMark, UpdDate) Values (?, ?, ?, ?, ?, ?, '', ?, '', CURRENT_TIMESTAMP)", _
                         bmBK3.gStoreID, lsBatch, lsNo, msTKType, mdPrice, CDate(bmBK3.gOPDate), msTblSeq)
            Else
                GetTable("Update tk_i Set TKDateU = ?, UStoreID = ?, CheckNo = ?, UpdDate = CURRENT_TIMESTAMP Where TKNo = ? And TKType = ? And Coalesce(UStoreID, '') = ''", _
                         CDate(bmBK3.gOPDate), bmBK3.gStoreID, msTblSeq, lsNo, msTKType)
            End If
            bmBase.WriteLog(bmBK3.gPOSID & "_" & IIf(mbSale, "銷售票號:", "核銷票號:") & lsNo & "/" & msTKType & "/" & msTblSeq)
        Next
        If mbSale Then
            If GetTable("Select TKCount From tk_h Where CsNo = ? And TKBatch = ? And TKType = ? And TKDscp = ?", bmBK3.gStoreID, lsBatch, msTKType, msItemName).EOF Then
                GetTable("Insert Into tk_h (CsNo, TKBatch, TKType, TKDscp, TKCount, TKAmt, UpdDate) Values (?, ?, ?, ?, 0, 0, CURRENT_TIMESTAMP)", bmBK3.gStoreID, lsBatch, msTKType, msItemName)
            End If
            GetTable("Update tk_h Set TKCount = TKCount + ?, TKAmt = TKAmt + ?, UpdDate = CURRENT_TIMESTAMP Where CsNo = ? And TKBatch = ? And TKType = ? And TKDscp = ?", _
                     liOK, liOK * mdPrice, bmBK3.gStoreID, lsBatch, msTKType, msItemName)
        End If
        mbOK = True
        Me.Hide()
L0:
        Exit Sub
L1:     ErrorProc("fmTK2_cmdOK_Click")
        Resume L0
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub

End Class
