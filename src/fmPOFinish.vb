''' <summary>
''' Lists orders from PO_H for the operating date gOPDate that have type TGV2, status 已取貨 and no
''' InvType of 'F'. It shows the selected order's lines from PO_I and lets the user mark that order
''' finished. ShowForm loads the list grid, fills the item grid for the first row and shows the form
''' as a modal dialog; after that, each row change in the list reloads the items through ShowItem.
''' cmdFinish_Click re-checks the stored InvType. For TGV2 orders it first runs Proc_GoStatus, which
''' starts an external executable and waits for it to write a reply file, and only then sets InvType
''' to 'F'. Both grid wrappers are created in InitForm, so the constructor must run before any other
''' member touches them.
''' </summary>
Public Class fmPOFinish
    ''' <summary>
    ''' Wraps fgList. Row 0 is the header, so data rows start at 1 and row 0 means nothing is
    ''' selected.
    ''' </summary>
    Private _listGrid As FitsGrid = Nothing
    Private _itemGrid As FitsGrid = Nothing

    ''' <summary>
    ''' These back the read-only properties below. InitForm and Clear reset the pay type, carrier
    ''' number and BNo to empty strings.
    ''' </summary>
    Private mOrderNo As String = ""
    Private mBNo As String = ""
    Private mCarrierNo As String = ""
    Private mPayType As String = ""
    Private mDefArea As String = ""
    Private mCallByTblInfo As Boolean = False

    Private mTbl As TBLINFO
    Public ReadOnly Property Table As TBLINFO
        Get
            Return mTbl
        End Get
    End Property

    ''' <summary>
    ''' Returns the constant "0" whatever the form's state.
    ''' </summary>
    Public ReadOnly Property CarrierType As String
        Get
            Return "0"

        End Get
    End Property

    Public ReadOnly Property PayType As String
        Get
            Return mPayType
        End Get
    End Property

    ''' <summary>
    ''' An empty pay type returns "" without a lookup; any other value is looked up by goFC.CodeDscp
    ''' under the code category "PayType".
    ''' </summary>
    Public ReadOnly Property PayTypeDscp As String
        Get
            If mPayType = "" Then Return ""
            Return goFC.CodeDscp("PayType", mPayType)
        End Get
    End Property

    Public ReadOnly Property OrderNo As String
        Get
            Return mOrderNo
        End Get
    End Property

    Public ReadOnly Property BNo As String
        Get
            Return mBNo
        End Get
    End Property

    Public ReadOnly Property CarrierNo As String
        Get
            Return mCarrierNo
        End Get
    End Property

    ''' <summary>
    ''' Resets the exposed values, wraps both designer grids and defines their columns. Names in
    ''' ColNames must stay in the same order and count as the headings in FormatString, because all
    ''' later cell access goes by column name.
    ''' </summary>
    Private Sub InitForm()
        On Error GoTo ErrorHandler

        mPayType = ""
        mCarrierNo = ""
        mBNo = ""

        _listGrid = New FitsGrid(fgList)
        _itemGrid = New FitsGrid(fgItem)

        Me.Text = "訂單管理"

        With _listGrid
            .Rows = 1
            ' In C1FlexGrid format strings, a leading '>' right-aligns a column and '^' centres
            ' it.
            .FormatString = "RNo|單號|平台|狀態|付款別|>總金額|^取貨時間|客戶姓名|電話|備註|INVCustName|UBNo|Tel2"
            .ColNames = "RNo|OrderNo|OrderType|Status|PayType|Amt|shipTime|CustName|Tel1|Remark|INVCustName|UBNo|Tel2"

            Dim intX As Integer
            For intX = 0 To .LastCol
                .FixedColAlign(intX) = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            Next

            ' RNo stays hidden but is still read as the PO_H key in cmdFinish_Click, as are the
            ' hidden INVCustName, UBNo and Tel2 columns.
            .ColHidden(0) = True
            .ColHidden("INVCustName") = True
            .ColHidden("Tel2") = True
            .ColHidden("UBNo") = True

            .AutoSize(0, -1)
        End With

        With _itemGrid
            .Rows = 1
            .FormatString = "品項名稱|>單價|>數量|>金額|備註"
            .ColNames = "ItemName|Price|Qty|Amt|Remark"

            Dim intX As Integer
            For intX = 0 To .LastCol
                .FixedColAlign(intX) = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            Next


            ' Lets the remark column take up the remaining grid width.
            .ExtendLastCol = True
            .AutoSize(0, -1)

        End With

Exit_Sub:
        On Error Resume Next
        Exit Sub
' Errors are reported through ErrorProc and then resumed at Exit_Sub, so the constructor does not
' throw on a grid setup failure.
ErrorHandler:
        ErrorProc("InitForm")
        Resume Exit_Sub
    End Sub

    ''' <summary>
    ''' InitForm must follow InitializeComponent, because fgList and fgItem only exist after the
    ''' designer code has run.
    ''' </summary>
    Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        InitForm()

    End Sub

    Private Sub cmdFinish_Click(sender As System.Object, e As System.EventArgs) Handles cmdFinish.Click
        On Error GoTo ErrorHandler
        Dim rsTmp As FitsRS
        Dim lngNo As Integer
        Dim vMsg As String = ""
        Dim intRow As Integer
        Dim stInv As String
        intRow = _listGrid.Row

        ' Acts only when a data row is selected; the header row 0 and out-of-range rows do
        ' nothing.
        If intRow >= 1 AndAlso intRow <= _listGrid.LastRow Then

            Dim stOTYpe = _listGrid(intRow, "OrderType")
            Dim stStatus = _listGrid(intRow, "Status")
            Dim stInvCustNm = _listGrid(intRow, "INVCustName")
            Dim stOrderNo As String
            stOrderNo = _listGrid(intRow, "OrderNo")
            lngNo = ValFS(_listGrid(intRow, "RNo"))
            stInv = ""
            ' InvType is read again from the database, so the check uses the value stored at click
            ' time rather than the state when the list was loaded.
            vSQL = "Select InvType From PO_H Where rno = " & lngNo
            rsTmp = goFC.Execute(vSQL, 0)
            If Not rsTmp.EOF Then
                ' Appending "" turns a null InvType into an empty string, so such an order counts
                ' as not yet finished.
                stInv = rsTmp("InvType") & ""
            End If

            If stInv = "F" Then
                vMsg = "該訂單已完成通知!"
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
            End If

            ' Only TGV2 orders go through the external program, and they pass the INVCustName cell
            ' as its order argument. On failure the method exits before the update, so the order
            ' stays unfinished and can be tried again.
            If stOTYpe = "TGV2" Then
                If Proc_GoStatus("finish", stInvCustNm) = False Then
                    Exit Sub
                End If
            End If

            ' The grid row is not removed. Pressing the button again on the same row stops at the
            ' 'F' check above.
            goFC.SQL = "Update po_h set InvType = 'F'  where rno =  " & lngNo
            goFC.Execute("", 0)

            vMsg = "訂單完成通知成功"
            frmMsg.ShowMsg(vMsg, "", False)

        End If
Exit_Sub:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("cmdAccept_Click")
        Resume Exit_Sub
    End Sub

    ''' <summary>
    ''' Returns False without showing the form when no order matches. Otherwise it returns True only
    ''' when the dialog closes with OK.
    ''' </summary>
    Public Function ShowForm() As Boolean
        On Error GoTo ErrorHandler

        Dim res As DialogResult
        Dim rsTmp As FitsRS
        Dim stOrderNo As String

        ShowForm = False

        goFC.SQL = "Select RNo,OrderNo,OrderType,Status,PayType,Amt,ShipTime,CustName,Tel1,Remark "
        goFC.SQL = goFC.SQL & ",INVCustName,Tel2,UBNo"
        goFC.SQL = goFC.SQL & " From PO_H"
        goFC.SQL = goFC.SQL & " Where ShipDate = " & goFC.QuotDate(gOPDate)
        goFC.SQL = goFC.SQL & "   And OrderType = 'TGV2' "
        goFC.SQL = goFC.SQL & "   And Status = '已取貨' "
        ' Treats a null InvType as not finished, matching the check in cmdFinish_Click.
        goFC.SQL = goFC.SQL & "   And (InvType is null or InvType <> 'F') "
        goFC.SQL = goFC.SQL & " Order By OrderNo "
        rsTmp = goFC.Execute("", 0)

        If rsTmp.EOF Then
            Exit Function
        End If

        _listGrid.LoadRecordSet(rsTmp, False)
        _listGrid.AutoSize(0, -1)

        ' The item grid is filled for row 1 directly before that row is selected, so the items are
        ' shown as the dialog opens.
        _listGrid.Row = 0

        If _listGrid.Rows > 1 Then
            stOrderNo = _listGrid(1, "OrderNo")
            ShowItem(stOrderNo)
            _listGrid.Row = 1
        Else
            _itemGrid.Rows = 1
        End If

        Me.WindowState = FormWindowState.Normal
        CCenterForm(Me)
        DoEvents()

        res = Me.ShowDialog()
        If res <> Windows.Forms.DialogResult.OK Then
            Exit Function
        End If

        ShowForm = True

Exit_Sub:
        Exit Function
ErrorHandler:
        ErrorProc("fmPOControl_PickRST")
        Resume Exit_Sub

    End Function

    ''' <summary>
    ''' Clears the item grid back to its header row, then adds one row per PO_I record of the given
    ''' order in rno order. If there are no records, only the header remains.
    ''' </summary>
    Private Sub ShowItem(ByVal psOrderNo As String)
        On Error GoTo ErrorHandler

        Dim rsTmp As FitsRS
        Dim stItemName As String
        Dim curPrice As Decimal
        Dim intQty As Integer
        Dim curAmt As Decimal
        Dim stRemark As String

        _itemGrid.Rows = 1

        goFC.SQL = "select * from po_i where orderno = " & QuotStr(psOrderNo, False)
        goFC.SQL = goFC.SQL & " order by rno "
        rsTmp = goFC.Execute("", 0)

        If rsTmp.EOF Then Exit Sub

        Do While Not rsTmp.EOF
            stItemName = rsTmp("ItemName")
            ' ValFS turns the stored fields into numbers before they go into the grid.
            curPrice = ValFS(rsTmp("Price"))
            intQty = ValFS(rsTmp("Qty"))
            curAmt = ValFS(rsTmp("Amt"))
            stRemark = rsTmp("Remark")

            _itemGrid.AddRow("")
            _itemGrid(_itemGrid.LastRow, "ItemName") = stItemName
            _itemGrid(_itemGrid.LastRow, "Price") = curPrice
            _itemGrid(_itemGrid.LastRow, "Amt") = curAmt
            _itemGrid(_itemGrid.LastRow, "Qty") = intQty
            _itemGrid(_itemGrid.LastRow, "Remark") = stRemark

            rsTmp.MoveNext()
        Loop

        _itemGrid.AutoSize(0, -1)

Exit_Sub:
        Exit Sub
ErrorHandler:
        ErrorProc("fmPOControl_ShowItem")
        Resume Exit_Sub
    End Sub

    ''' <summary>
    ''' r1 of the new range is the newly selected row. Row 0 clears the items; any other row reloads
    ''' them for that row's order number.
    ''' </summary>
    Private Sub fgList_AfterRowColChange(sender As System.Object, e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgList.AfterRowColChange
        On Error GoTo ErrorHandler

        Dim intRow As Integer
        Dim stOrderNo As String
        Dim stOTYpe As String
        Dim stStatus As String

        With e.NewRange
            intRow = .r1
            If intRow = 0 Then
                _itemGrid.Rows = 1
                Exit Sub
            End If

            stOrderNo = _listGrid(intRow, "OrderNo")
            ShowItem(stOrderNo)

            stOTYpe = _listGrid(intRow, "OrderType")
            stStatus = _listGrid(intRow, "Status")
        End With

Exit_Sub:
        Exit Sub
ErrorHandler:
        ErrorProc("fgList_AfterRowColChange")
        Resume Exit_Sub
    End Sub

    Private Sub ChangeStatus(ByVal psOrderType As String, ByVal psStatus As String)

        Select Case psOrderType
            Case "ND", "TGV2"
                Select Case psStatus
                    Case ""
                    Case "已接單"

                    Case Else
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Setting DialogResult to Cancel closes the modal dialog, so ShowForm returns False.
    ''' </summary>
    Private Sub cmdExit_Click(sender As System.Object, e As System.EventArgs) Handles cmdExit.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Sends a status request with application id "NIDI" through ProcCTK and returns True on
    ''' success. For "ACCEPTOR" the key is order id, order number and gPOSID joined by commas; for
    ''' example "A1", "B2" and "01" give "A1,B2,01". Any other type sends the order id followed by
    ''' one comma. On failure it shows tCTK.ErrorMsg and returns False.
    ''' </summary>
    Private Function Proc_NidiStatus(ByVal psTxnType As String, _
                                     ByVal psOrderID As String, _
                                     Optional ByVal psOrderNo As String = "") As Boolean
        On Error GoTo ErrorHandler

        Dim tCTK As UDT_CTK

        Proc_NidiStatus = False

        tCTK.TKAPID = "NIDI"
        Select Case psTxnType
            Case "ACCEPTOR"
                tCTK.TKNo = psOrderID & "," & psOrderNo & "," & gPOSID
            Case Else
                tCTK.TKNo = psOrderID + ","
        End Select
        tCTK.TxnType = psTxnType
        tCTK.CALL_TIME_OUT = 30

        If ProcCTK(tCTK, False) = False Then
            frmMsg.ShowMsg(tCTK.ErrorMsg, "", False)
            Exit Function
        End If

        Proc_NidiStatus = True

Exit_Sub:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorSave("Proc_NidiStatus", "")
        Resume Exit_Sub
    End Function

    ''' <summary>
    ''' Runs the external executable with the arguments "status order", for example "finish X123".
    ''' It polls for a reply up to 30 times, with Pause(0.2) and DoEvents between checks so the form
    ''' stays responsive. It returns True only when the reply starts with "0000". The reply file is
    ''' read even when polling ran out; a missing file then yields the no-reply message.
    ''' </summary>
    Private Function Proc_GoStatus(ByVal psStatus As String, ByVal psOrderNo As String) As Boolean
        On Error GoTo ErrorHandler

        Dim stPara As String
        Dim i As Integer
        Dim stRes As String = ""

        Proc_GoStatus = False

        If FileExists("C:\GoBK\GoOrder.exe") = False Then
            vMsg = "未安裝GoOrder,無法執行"
            Call frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If

        ' The old reply file is deleted before launching, so a reply from an earlier call cannot
        ' be read as this one's answer. Windows file names ignore case, so "out.txt" and "Out.txt"
        ' are the same file.
        If FileExists("C:\GoBK\out.txt") Then
            Call Kill("C:\GoBK\Out.txt")
        End If

        stPara = psStatus & " " & psOrderNo
        Call StartProg("C:\GoBK\GoOrder.exe", stPara, 0)

        Call WriteLog(stPara)

        For i = 1 To 30
            If CheckGoOrderOUT() Then Exit For
            Call Pause(0.2)
            DoEvents()
        Next

        If ReadGoOrder_Out(stRes) = False Then
            vMsg = "未得到主機回覆,請重試"
            Call frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        ElseIf stRes <> "0000" Then
            vMsg = "主機回覆錯誤,請重試或聯絡客服"
            Call frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If

        Proc_GoStatus = True

Exit_Sub:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorSave("Proc_GoStatus", "")
        Resume Exit_Sub
    End Function

    ''' <summary>
    ''' Returns True once OUT.txt exists and contains a non-empty line. It reads a copy, OUT_2.txt,
    ''' rather than the file itself, so the reader never holds open the file the external program
    ''' writes. An error, such as a failed copy, leaves the result False and the caller keeps
    ''' polling.
    ''' </summary>
    Private Function CheckGoOrderOUT() As Boolean
        On Error GoTo ErrorHandler

        Dim stFileName As String = "C:\GoBK\OUT.txt"
        Dim stFileName2 As String = ""
        Dim stMsg As String
        Dim RdSt As System.IO.StreamReader

        CheckGoOrderOUT = False

        If FileExists(stFileName) = False Then Exit Function

        stFileName2 = "C:\GoBK\OUT_2.txt"
        FileCopy(stFileName, stFileName2)
        stMsg = ""
        RdSt = New System.IO.StreamReader(FSPath(stFileName2), System.Text.Encoding.Default)
        Do While Not RdSt.EndOfStream
            stMsg = RdSt.ReadLine
            If stMsg.Trim <> "" Then
                Exit Do
            End If
        Loop

        If stMsg = "" Then GoTo Exit_Sub

        CheckGoOrderOUT = True

Exit_Sub:
        On Error Resume Next
        ' Resume Next covers the case where RdSt was never opened.
        RdSt.Close()
        Exit Function

ErrorHandler:
        ErrorSave("CheckGoOrderOUT", "")
        Resume Exit_Sub
    End Function

    ''' <summary>
    ''' Reads the first non-blank line of OUT.txt, removes NUL characters, logs it and returns its
    ''' first four characters in psRes; for example "0000 OK" gives "0000". A missing file or an
    ''' empty line returns False and leaves psRes unchanged.
    ''' </summary>
    Private Function ReadGoOrder_Out(ByRef psRes As String) As Boolean
        On Error GoTo ErrorHandler

        Dim stFileName As String = "C:\GoBK\OUT.txt"
        Dim stMsg As String = ""
        Dim RdSt As System.IO.StreamReader

        ReadGoOrder_Out = False

        If FileExists(stFileName) = False Then
            vMsg = gPOSID & " : 找不到檔案" & stFileName
            Call WriteLog(vMsg)
            Exit Function
        End If


        RdSt = New System.IO.StreamReader(FSPath(stFileName), System.Text.Encoding.Default)
        Do While Not RdSt.EndOfStream
            stMsg = RdSt.ReadLine
            If stMsg.Trim <> "" Then
                Exit Do
            End If
        Loop
        stMsg = stMsg.Replace(Chr(0), "")
        Call WriteLog(gPOSID & " Out.txt:" & stMsg)

        If stMsg = "" Then
            vMsg = gPOSID & " : 讀不到資料"
            Call WriteLog(vMsg)
            GoTo Exit_Sub
        Else
            psRes = Mid(stMsg, 1, 4)
        End If

        ReadGoOrder_Out = True

Exit_Sub:
        On Error Resume Next
        RdSt.Close()
        Exit Function
ErrorHandler:
        ErrorProc("ReadGoOrder_Out")
        Resume Exit_Sub
    End Function

    ''' <summary>
    ''' Resets the same three values that InitForm clears at startup.
    ''' </summary>
    Public Sub Clear()
        mPayType = ""
        mCarrierNo = ""
        mBNo = ""
    End Sub

    ''' <summary>
    ''' Returns the tblinfo row for an area number whose seqcount is at most 0, or Nothing when
    ''' there is no match.
    ''' </summary>
    Private Function GetTable(ByVal psAreaNo As String) As TBLINFO
        On Error GoTo ErrorHandler

        Dim tbl As TBLINFO
        Dim rsTmp As FitsRS

        GetTable = Nothing

        If psAreaNo = "" Then
            Exit Function
        End If

        ' The pattern matches any string with a non-digit character, so "1A" is rejected while
        ' "12" passes. Only digit strings reach the unquoted SQL below.
        If psAreaNo Like "*[!0-9]*" Then
            Exit Function
        End If

        goFC.SQL = "select * from tblinfo " _
            & " where areano = " & psAreaNo _
            & "   and seqcount <= 0 "
        rsTmp = goFC.Execute("", 0)

        If rsTmp.EOF Then Exit Function

        tbl = New TBLINFO(rsTmp)
        GetTable = tbl

Exit_Sub:
        On Error Resume Next
        Exit Function

ErrorHandler:
        ErrorProc("GetTable")
        Resume Exit_Sub
    End Function


End Class
