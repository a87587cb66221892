' Lists the day's pending platform orders from PO_H with their item lines from po_i, and lets the
' operator accept, reject, cancel or bring in the selected order. ShowForm fills the list grid,
' shows the first order's items, then blocks in ShowDialog until a button handler sets
' DialogResult. Each status handler first changes the order on the external side, through
' Proc_NidiStatus for ND or Proc_GoStatus for TGV2, and returns early if that fails. Only then
' does it write the new status to the grid cell and to PO_H by RNo. ChangeStatus sets which
' buttons are visible from the selected row's type and status. After ShowForm returns True, the
' caller reads OrderNo, PayType, BNo, CarrierNo and Table.
Imports System.IO
Imports System.Text

Public Class fmPOControl

    ''' <summary>
    ''' Both grids are created in InitForm around fgList and fgItem; every handler reads the
    ''' selected row through _listGrid.Item(row, column name).
    ''' </summary>
    Private _listGrid As FitsGrid = Nothing
    Private _itemGrid As FitsGrid = Nothing
    ''' <summary>
    ''' cmdOrder_Click fills these from the selected row, and the read-only properties expose them;
    ''' Clear resets every one except mOrderNo.
    ''' </summary>
    Private mOrderNo As String = "", mBNo As String = "", mCarrierNo As String = ""
    Private mPayType As String = ""
    Private mDefArea As String = ""
    ''' <summary>
    ''' ShowForm sets this flag; when it is True, bringing in an order also needs a free table to be
    ''' found into mTbl.
    ''' </summary>
    Private mCallByTblInfo As Boolean = False
    ''' <summary>
    ''' Only cmdOrder_Click assigns this, and only in table mode; otherwise it keeps its earlier
    ''' value, which is Nothing on a new form.
    ''' </summary>
    Private mTbl As TBLINFO
    Public ReadOnly Property Table() As TBLINFO
        Get
            Return mTbl
        End Get
    End Property
    ''' <summary>
    ''' Returns "0" for every order, whatever was selected.
    ''' </summary>
    Public ReadOnly Property CarrierType() As String
        Get
            Return "0"
        End Get
    End Property
    Public ReadOnly Property PayType() As String
        Get
            Return mPayType
        End Get
    End Property
    ''' <summary>
    ''' An empty pay type returns an empty string without a code lookup.
    ''' </summary>
    Public ReadOnly Property PayTypeDscp() As String
        Get
            If mPayType = "" Then Return ""
            Return goFC.CodeDscp("PayType", mPayType)
        End Get
    End Property
    Public ReadOnly Property OrderNo() As String
        Get
            Return mOrderNo
        End Get
    End Property
    Public ReadOnly Property BNo() As String
        Get
            Return mBNo
        End Get
    End Property
    Public ReadOnly Property CarrierNo() As String
        Get
            Return mCarrierNo
        End Get
    End Property

    ''' <summary>
    ''' Runs from the constructor, before ShowForm has set mCallByTblInfo, so ChangeStatus repeats
    ''' the cmdOrder visibility check later.
    ''' </summary>
    Private Sub InitForm()
        On Error GoTo L1

        mPayType = ""
        mCarrierNo = ""
        mBNo = ""
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.None
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AutoSize = False
        ' With no PO_Area default, table mode has no area to fall back on, so the order button is
        ' hidden.
        mDefArea = goFC.Param("PO_Area", "")
        If mCallByTblInfo Then
            If mDefArea = "" Then
                Me.cmdOrder.Visible = False
            End If
        End If
        _listGrid = New FitsGrid(fgList)
        _itemGrid = New FitsGrid(fgItem)

        Me.Text = "訂單管理"

        With _listGrid
            .Rows = 1
            ' In FormatString a leading > right-aligns a column and ^ centres it; ColNames
            ' supplies the keys used by Item(row, name) everywhere in this form.
            .FormatString = "RNo|單號|平台|狀態|付款別|付款狀態|>總金額|^取貨時間|客戶姓名|電話|備註|INVCustName|UBNo|Tel2"
            .ColNames = "RNo|OrderNo|OrderType|Status|PayType|PayStatus|Amt|shipTime|CustName|Tel1|Remark|INVCustName|UBNo|Tel2"
            For i As Integer = 0 To .LastCol
                .FixedColAlign(i) = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            Next
            ' The hidden columns still hold data: INVCustName is the order ID passed to the
            ' platform calls, and UBNo and Tel2 become BNo and CarrierNo.
            .ColHidden(0) = True
            .ColHidden("INVCustName") = True
            .ColHidden("Tel2") = True
            .ColHidden("UBNo") = True
            ' When gvCustApp starts with LY9, the grid shows the PayStatus computed in ShowForm
            ' instead of the raw PayType.
            If LeftFS(gvCustApp, 3) = "LY9" Then
                .ColHidden("PayType") = True
            Else
                .ColHidden("PayStatus") = True
            End If
            .AutoSize(0, -1)
        End With

        With _itemGrid
            .Rows = 1
            .FormatString = "品項名稱|>單價|>數量|>金額|備註"
            .ColNames = "ItemName|Price|Qty|Amt|Remark"
            For i As Integer = 0 To .LastCol
                .FixedColAlign(i) = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            Next
            .ExtendLastCol = True
            .AutoSize(0, -1)
        End With

' L0 is the normal exit; on an error, L1 logs it and Resume Next carries on at the statement after
' the one that failed.
L0:
        On Error Resume Next
        Exit Sub

L1:
        ErrorProc("InitForm")
        Resume Next

    End Sub

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        InitForm()

    End Sub

    ''' <summary>
    ''' Brings in the selected order when its status is empty or accepted. It rechecks PO_H,
    ''' confirms a ship date that differs from today, picks a table in table mode and accepts a
    ''' still-pending platform order. Then it sets the outputs and closes the form with OK.
    ''' </summary>
    Private Sub cmdOrder_Click(sender As Object, e As EventArgs) Handles cmdOrder.Click
        On Error GoTo L2

        Dim i As Integer
        i = _listGrid.Row
        ' Row 0 is the header, so when no data row is selected nothing happens and the form stays
        ' open.
        If i >= 1 And i <= _listGrid.LastRow Then
            Me.Enabled = False
            Dim lsOType As String = _listGrid.Item(i, "OrderType")
            Dim lsStatus As String = _listGrid.Item(i, "Status")
            Dim lsINVCustName As String = _listGrid.Item(i, "INVCustName")
            Dim lsRemark As String = _listGrid.Item(i, "Remark")

            Dim lsTblID As String = goFC.Param("PO_TblID", "")
            Dim lsAUID As String = "", lsTblNo As String = ""
            ' The second comma-separated part of Remark carries area and table: characters 1–3
            ' give the area and characters 4–5 the table, each passed through ValFS. For example,
            ' "x,01203" splits into "012" and "03".
            If lsRemark <> "" Then
                Dim asRemark As String()
                asRemark = Split(lsRemark, ",")
                If UBound(asRemark) >= 1 Then
                    If asRemark(1) <> "" Then
                        lsAUID = ValFS(Mid(asRemark(1), 1, 3))
                        lsTblNo = ValFS(Mid(asRemark(1), 4, 2))
                    End If
                End If
            End If

            ' Any status other than empty or accepted leaves without setting DialogResult.
            If lsStatus <> "" AndAlso lsStatus <> "已接單" Then
                GoTo L1
            End If
            Dim oRs As FitsRS
            Dim lnRNo As Integer = CInt(ValFS(_listGrid.Item(i, "RNo")))
            ' These two are assigned before the later checks, so an abort further down leaves them
            ' set even though the form does not return OK.
            mOrderNo = _listGrid.Item(i, "OrderNo")
            mPayType = _listGrid.Item(i, "PayType")
            Dim sts As String
            Dim sdt As String

            ' The status is read again from PO_H rather than the grid; an order already picked up
            ' closes the form with Cancel.
            Dim sql As String = "select Status,ShipDate from po_h"
            sql &= " where orderno = " & QuotStr(mOrderNo, False)
            oRs = goFC.ExecuteSet(sql)
            If oRs.EOF = False Then
                sts = oRs("Status") & ""
                sdt = oRs("ShipDate") & ""
            End If
            If sts = "已取貨" Then
                DialogResult = Windows.Forms.DialogResult.Cancel
                WriteLog(gPOSID & "_訂單帶入:" & mOrderNo & "/該筆訂單已取貨,自動結束畫面")
                GoTo L1
            End If

            ' ShipDate is compared with gOPDate as text. A mismatch, such as a later date listed
            ' when NoCheckShipDate is Y, needs the operator's confirmation.
            If sdt <> gOPDate Then
                Dim lsMsg1 = "此訂單取貨日:" & sdt & vbCrLf
                lsMsg1 = lsMsg1 & "請確認是否要帶入訂單?"
                If Not frmSure.ShowMsg(lsMsg1, "", True) Then
                    GoTo L1
                End If
            End If
            WriteLog(gPOSID & "_OrderNo:" & mOrderNo & "/AreaNo:" & lsAUID & "/TblNo:" & lsTblNo)

            Dim pArea As String
            ' The area comes from the PO_AREA_<order type> parameter, falling back to mDefArea. A
            ' specific table is asked for only when PO_TblID is Y and both the area and table
            ' parts of Remark are present.
            If mCallByTblInfo Then
                pArea = goFC.Param("PO_AREA_" & lsOType, "")
                If pArea = "" Then pArea = mDefArea
                If lsTblID = "Y" And lsAUID <> "" And lsTblNo <> "" Then
                    mTbl = GetTable(lsAUID, lsTblNo)
                Else
                    mTbl = GetTable(pArea, "")
                End If
                ' If no free table is found, a message is shown, the attempt is logged and the
                ' order is not brought in.
                If mTbl Is Nothing Then
                    frmMsg.ShowMsg(_T("無可用的桌子,無法帶入點單", ""), "", False)
                    WriteLog(gPOSID & "_OrderNo:" & mOrderNo & "/AreaNo:" & lsAUID & "/TblNo:" & lsTblNo & "_無可用的桌子,無法帶入點單")
                    GoTo L1
                End If
            End If

            ' A pending platform order is accepted on the platform before it is brought in; if
            ' that fails, nothing is returned. The grid and PO_H status are not changed here.
            If lsStatus = "" Then
                Select Case lsOType
                    Case "ND"
                        If Not Proc_NidiStatus("ACCEPTOR", lsINVCustName, mOrderNo) Then
                            GoTo L1
                        End If
                    Case "TGV2"
                        If Not Proc_GoStatus("accept", lsINVCustName) Then
                            GoTo L1
                        End If
                End Select
            End If

            ' BNo comes from the hidden UBNo column and CarrierNo from the hidden Tel2 column.
            mBNo = _listGrid.Item(i, "UBNo")
            mCarrierNo = _listGrid.Item(i, "Tel2")
            '--------------------------------------
            DialogResult = Windows.Forms.DialogResult.OK
            '--------------------------------------
        End If

' Every abort path lands here, and so does the error path after Resume Next, so the form is always
' re-enabled.
L1:
        On Error Resume Next

        Me.Enabled = True
        Exit Sub

L2:
        ErrorProc("cmdOrder_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Accepts a pending ND or TGV2 order. It makes the platform call first, then updates the grid
    ''' cell, the buttons and the PO_H row matched by RNo, and can then print the order.
    ''' </summary>
    Private Sub cmdAccept_Click(sender As Object, e As EventArgs) Handles cmdAccept.Click
        On Error GoTo L1

        Dim i As Integer
        i = _listGrid.Row
        If i >= 1 And i <= _listGrid.LastRow Then
            Me.Enabled = False
            Dim lsOType As String = _listGrid.Item(i, "OrderType")
            Dim lsStatus As String = _listGrid.Item(i, "Status")
            Dim lsINVCustName As String = _listGrid.Item(i, "INVCustName")
            Dim lsOrderNo As String = _listGrid.Item(i, "OrderNo")

            Dim sPrintP As String
            ' Only orders with an empty status, meaning not yet handled, can be accepted.
            If lsStatus <> "" Then
                GoTo L0
            End If

            If lsOType <> "ND" And lsOType <> "TGV2" Then
                GoTo L0
            End If
            Dim lnRNo As Integer = CInt(ValFS(_listGrid.Item(i, "RNo")))

            If lsOType = "ND" Then
                ' Nidi acceptance also sends the local order number, so TKNo becomes
                ' "orderID,orderNo,POSID".
                If Not Proc_NidiStatus("ACCEPTOR", lsINVCustName, lsOrderNo) Then
                    GoTo L0
                End If
            End If

            If lsOType = "TGV2" Then
                If Not Proc_GoStatus("accept", lsINVCustName) Then
                    GoTo L0
                End If
            End If

            ' The grid is updated before ChangeStatus so the buttons switch to order and cancel
            ' straight away.
            Dim lsStatusNew = "已接單"
            _listGrid.Item(i, "Status") = lsStatusNew
            ChangeStatus(lsOType, lsStatusNew)
            goFC.SQL = "Update po_h set status = " & QuotStr(lsStatusNew, False) & " where rno =  " & lnRNo
            goFC.Execute("", 0)

            ' PrintPOderAccept is compared without regard to case, so "y" also turns printing on;
            ' a missing parameter means no printing.
            If goFC.GetParamValue("PrintPOderAccept", sPrintP) = False Then '訂單按下接受時,是否要列印/Y:是/預設N
                sPrintP = ""
            Else
                sPrintP = UCase(sPrintP)
            End If

            Dim Printer As String = ""
            Dim sLog As String = ""
            If sPrintP = "Y" Then
                ' The printer name is read from the AP7/KP/OrderPrinter registry setting. If that
                ' printer is not installed, only a message is shown; the accepted status has
                ' already been saved.
                Printer = GetSetting("AP7", "KP", "OrderPrinter", "")
                If IsPrinterInstalled(Printer) = False Then
                    sLog = "未安裝印表機:" & Printer
                    frmMsg.ShowMsg(sLog, "", False)
                    GoTo L0
                End If

                frmTM88.PrintOrderMPO(lsOrderNo, Printer)
            End If
        End If

L0:
        On Error Resume Next

        Me.Enabled = True
        Exit Sub

L1:
        ErrorProc("cmdAccept_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Rejects a pending ND or TGV2 order. Its status becomes the rejected value, which ShowForm
    ''' leaves out the next time the list loads.
    ''' </summary>
    Private Sub cmdReject_Click(sender As Object, e As EventArgs) Handles cmdReject.Click
        On Error GoTo L1

        Dim i As Integer
        i = _listGrid.Row
        If i >= 1 And i <= _listGrid.LastRow Then
            Me.Enabled = False
            Dim lsOType As String = _listGrid.Item(i, "OrderType")
            Dim lsStatus As String = _listGrid.Item(i, "Status")
            Dim lsINVCustName As String = _listGrid.Item(i, "INVCustName")

            If lsStatus <> "" Then
                GoTo L0
            End If

            If lsOType <> "ND" And lsOType <> "TGV2" Then
                GoTo L0
            End If
            Dim lnRNo As Integer = CInt(ValFS(_listGrid.Item(i, "RNo")))

            If lsOType = "ND" Then
                ' For rejection the Nidi request carries no order number, so TKNo is "orderID,".
                If Not Proc_NidiStatus("REJECTOR", lsINVCustName, "") Then
                    GoTo L0
                End If
            End If

            If lsOType = "TGV2" Then
                If Not Proc_GoStatus("deny", lsINVCustName) Then
                    GoTo L0
                End If
            End If

            Dim lsStatusNew = "已取消"
            _listGrid.Item(i, "Status") = lsStatusNew
            ChangeStatus(lsOType, lsStatusNew)
            goFC.SQL = "Update po_h set status = " & QuotStr(lsStatusNew, False) & " where rno =  " & lnRNo
            goFC.Execute("", 0)

        End If

L0:
        On Error Resume Next

        Me.Enabled = True
        Exit Sub

L1:
        ErrorProc("cmdReject_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Cancels an accepted ND or TGV2 order after the operator confirms. It makes the platform call
    ''' first, then writes the cancelled status, which ShowForm's filter also leaves out.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        On Error GoTo L1

        Dim i As Integer
        i = _listGrid.Row
        If i >= 1 And i <= _listGrid.LastRow Then
            Me.Enabled = False
            Dim lsOType As String = _listGrid.Item(i, "OrderType")
            Dim lsStatus As String = _listGrid.Item(i, "Status")
            Dim lsINVCustName As String = _listGrid.Item(i, "INVCustName")

            If lsStatus <> "已接單" Then
                GoTo L0
            End If

            If lsOType <> "ND" And lsOType <> "TGV2" Then
                GoTo L0
            End If

            If Not frmSure.ShowMsg("是否取消訂單?", "", True) Then
                GoTo L0
            End If

            Dim lnRNo As Integer = CInt(ValFS(_listGrid.Item(i, "RNo")))

            If lsOType = "ND" Then
                If Not Proc_NidiStatus("CANCELOR", lsINVCustName, "") Then
                    GoTo L0
                End If
            End If

            If lsOType = "TGV2" Then
                If Not Proc_GoStatus("cancel", lsINVCustName) Then
                    GoTo L0
                End If
            End If

            Dim lsStatusNew = "取消"
            _listGrid.Item(i, "Status") = lsStatusNew
            ChangeStatus(lsOType, lsStatusNew)
            goFC.SQL = "Update po_h set status = " & QuotStr(lsStatusNew, False) & " where rno =  " & lnRNo
            goFC.Execute("", 0)

        End If

L0:
        On Error Resume Next

        Me.Enabled = True
        Exit Sub

L1:
        ErrorProc("cmdCancel_Click")
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads the list, shows the form modally and returns True only if a handler closed it with OK.
    ''' With no matching rows it returns False without showing anything.
    ''' </summary>
    Public Function ShowForm(Optional ByVal pbCallByTblInfo As Boolean = False) As Boolean
        On Error GoTo L0

        ShowForm = False

        Dim rs As FitsRS
        mCallByTblInfo = pbCallByTblInfo
        Dim lsNoCheckShipDate As String
        ' When NoCheckShipDate is Y, the list includes every ShipDate on or after the operating
        ' date, not just that date.
        If goFC.GetParamValue("NoCheckShipDate", lsNoCheckShipDate) = False Then
            lsNoCheckShipDate = ""
        End If
        ' PayStatus is selected as an empty literal so the grid has the column; it is filled in
        ' below for LY9.
        goFC.SQL = "Select RNo,OrderNo,OrderType,Status,PayType,'' as PayStatus,Amt,ShipTime,CustName,Tel1,Remark "
        goFC.SQL &= ",INVCustName,Tel2,UBNo"
        goFC.SQL &= " From PO_H"
        If lsNoCheckShipDate = "Y" Then
            goFC.SQL &= " Where ShipDate >= " & goFC.QuotDate(gOPDate)
        Else
            goFC.SQL &= " Where ShipDate = " & goFC.QuotDate(gOPDate)
        End If
        ' Order types 1 and HP are excluded, and so are orders already picked up, rejected or
        ' cancelled.
        goFC.SQL &= "   And OrderType <> '1' "
        goFC.SQL &= "   And OrderType <> 'HP' "
        goFC.SQL &= "   And Status <> '已取貨' "
        goFC.SQL &= "   And Status <> '已取消' "
        goFC.SQL &= "   And Status <> '取消' "
        goFC.SQL &= " Order By OrderNo "
        rs = goFC.Execute("", 0)
        If rs.EOF Then Exit Function

        _listGrid.LoadRecordSet(rs, False)

        If LeftFS(gvCustApp, 3) = "LY9" Then
            Dim lsPayType As String
            ' An order with any PayType counts as paid and one with an empty PayType as unpaid.
            For i As Integer = 1 To _listGrid.Rows - 1
                lsPayType = _listGrid.Item(i, "PayType")
                If lsPayType <> "" Then
                    _listGrid.Item(i, "PayStatus") = "已付款"
                Else
                    _listGrid.Item(i, "PayStatus") = "未付款"
                End If
            Next
        End If

        _listGrid.AutoSize(0, -1)
        ' Setting Row to 0 and then to 1 makes selecting the first order a real change, so
        ' AfterRowColChange sets the buttons for that order.
        _listGrid.Row = 0
        If _listGrid.Rows > 1 Then
            Dim lsOrderNo As String = _listGrid.Item(1, "OrderNo")
            ShowItem(lsOrderNo)
            _listGrid.Row = 1
        Else
            _itemGrid.Rows = 1
        End If
        Me.WindowState = FormWindowState.Normal
        CCenterForm(Me)
        DoEvents()
        ' ShowDialog blocks until cmdOrder, cmdExit or Proc_GoStatus sets DialogResult.
        Dim lnRes As Windows.Forms.DialogResult = Me.ShowDialog()

        If lnRes <> Windows.Forms.DialogResult.OK Then
            Exit Function
        End If

        ShowForm = True

        Exit Function


' An error is logged and execution resumes; ShowForm stays False unless the OK path was reached.
L0:
        ErrorProc("fmPOControl_PickRST")
        Resume Next
    End Function


    ''' <summary>
    ''' Resets the item grid to its header row, then adds one row per po_i line of the order,
    ''' ordered by rno; an unknown order leaves only the header.
    ''' </summary>
    Private Sub ShowItem(ByVal psOrderNo As String)
        On Error GoTo L0

        _itemGrid.Rows = 1

        Dim lsItemName As String, lnPrice As Decimal, lnQty As Integer, lnAmt As Decimal, lsRemark As String

        goFC.SQL = "select * from po_i where orderno = " & QuotStr(psOrderNo, False)
        goFC.SQL &= " order by rno "
        Dim rs As FitsRS
        rs = goFC.Execute("", 0)
        If rs.EOF Then Exit Sub

        Do Until rs.EOF
            lsItemName = rs("ItemName")
            ' The numeric fields go through ValFS; the quantity is stored in an Integer.
            lnPrice = ValFS(rs("Price"))
            lnQty = ValFS(rs("Qty"))
            lnAmt = ValFS(rs("Amt"))
            lsRemark = rs("Remark")

            _itemGrid.AddRow("")
            _itemGrid.Item(_itemGrid.LastRow, "ItemName") = lsItemName
            _itemGrid.Item(_itemGrid.LastRow, "Price") = lnPrice
            _itemGrid.Item(_itemGrid.LastRow, "Amt") = lnAmt
            _itemGrid.Item(_itemGrid.LastRow, "Qty") = lnQty
            _itemGrid.Item(_itemGrid.LastRow, "Remark") = lsRemark

            rs.MoveNext()
        Loop

        _itemGrid.AutoSize(0, -1)

        Exit Sub
L0:
        ErrorProc("fmPOControl_ShowItem")
        Resume Next
    End Sub

    ''' <summary>
    ''' r1 of the new range is the selected row. Choosing the header clears the items; any other row
    ''' reloads its items and resets the buttons.
    ''' </summary>
    Private Sub fgList_AfterRowColChange(sender As Object, e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgList.AfterRowColChange
        On Error GoTo L0

        Dim lnRow As Integer
        With e.NewRange
            lnRow = .r1
        End With

        If lnRow = 0 Then
            _itemGrid.Rows = 1
            Exit Sub
        End If

        Dim lsOrderNo As String = _listGrid.Item(lnRow, "OrderNo")
        ShowItem(lsOrderNo)
        Dim lsOrderType As String = _listGrid.Item(lnRow, "OrderType")
        Dim lsStatus As String = _listGrid.Item(lnRow, "Status")

        ChangeStatus(lsOrderType, lsStatus)
        Exit Sub

L0:
        ErrorProc("fgList_AfterRowColChange")
        Resume Next
    End Sub

    ''' <summary>
    ''' For ND and TGV2, an empty status shows order, accept and reject; an accepted status shows
    ''' order and cancel; any other status hides all four. Other order types show only the order
    ''' button. Finally, table mode with no default area hides the order button.
    ''' </summary>
    Private Sub ChangeStatus(ByVal psOrderType As String, ByVal psStatus As String)

        Select Case psOrderType
            Case "ND", "TGV2"

                Select Case psStatus
                    Case ""
                        Me.cmdOrder.Visible = True
                        Me.cmdAccept.Visible = True
                        Me.cmdCancel.Visible = False
                        Me.cmdReject.Visible = True
                    Case "已接單"
                        Me.cmdOrder.Visible = True
                        Me.cmdAccept.Visible = False
                        Me.cmdCancel.Visible = True
                        Me.cmdReject.Visible = False
                    Case Else

                        Me.cmdOrder.Visible = False
                        Me.cmdAccept.Visible = False
                        Me.cmdCancel.Visible = False
                        Me.cmdReject.Visible = False
                End Select
            Case Else
                Me.cmdOrder.Visible = True
                Me.cmdAccept.Visible = False
                Me.cmdCancel.Visible = False
                Me.cmdReject.Visible = False
        End Select

        If mCallByTblInfo Then
            If mDefArea = "" Then
                Me.cmdOrder.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Closing with Cancel makes ShowForm return False.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Builds a NIDI request with the given transaction type and a call timeout of 30. ProcCTK
    ''' sends it, and if it fails, CTK.ErrorMsg is shown and False is returned.
    ''' </summary>
    Private Function Proc_NidiStatus(ByVal psTxnType As String, ByVal psOrderID As String, Optional psOrderNo As String = "") As Boolean
        On Error GoTo L1
        Dim CTK As UDT_CTK
        Proc_NidiStatus = False

        CTK.TKAPID = "NIDI"
        Select Case psTxnType
            Case "ACCEPTOR"
                CTK.TKNo = psOrderID & "," & psOrderNo & "," & gPOSID
            Case Else
                CTK.TKNo = psOrderID & ","
        End Select
        CTK.TxnType = psTxnType
        CTK.CALL_TIME_OUT = 30
        If ProcCTK(CTK, False) = False Then
            frmMsg.ShowMsg(CTK.ErrorMsg, "", False)
            Exit Function
        End If
        Proc_NidiStatus = True

L0:
        On Error Resume Next
        Exit Function
L1:
        ErrorSave("Proc_NidiStatus", "")
        Resume Next
    End Function

    ''' <summary>
    ''' Runs C:\GoBK\GoOrder.exe with "status orderID" as its arguments, then waits for its output
    ''' file. The change succeeds only when the first four characters of that file are "0000".
    ''' </summary>
    Private Function Proc_GoStatus(ByVal psStatus As String, ByVal psOrderNo As String) As Boolean
        'psStatus= accept/deny/cancel
        On Error GoTo L1
        Dim i As Integer
        Dim lsTemp As String
        Dim lsRes As String = ""

        Proc_GoStatus = False

        If FileExists("C:\GoBK\GoOrder.exe") = False Then
            vMsg = "未安裝GoOrder,無法執行"
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If

        ' The old output is deleted first so polling cannot pick up a previous reply. If there is
        ' no file to delete, Kill raises an error, which goes through L1 and resumes.
        Kill("C:\GoBK\Out.txt")

        lsTemp = psStatus & " " & psOrderNo

        StartProg("C:\GoBK\GoOrder.exe", lsTemp, 0)

        ' Polls up to 30 times, 0.2 seconds apart, for about 6 seconds in all. Even after a
        ' timeout the file is still read below.
        For i = 1 To 30
            If CheckGoOrderOUT() = True Then
                Exit For
            End If
            Pause(0.2)
            DoEvents()
        Next

        If ReadGoOrder_Out(lsRes) = False Then
            vMsg = "未得到主機回覆,請重試"
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If

        ' When gvCustApp starts with LY9, a failed reply closes the whole form with Cancel and is
        ' logged; otherwise a message is shown. Either way the function returns False.
        If lsRes <> "0000" Then
            If LeftFS(gvCustApp, 3) = "LY9" Then
                DialogResult = Windows.Forms.DialogResult.Cancel
                WriteLog("TGV2主機回覆錯誤,自動結束畫面")
            Else
                vMsg = "主機回覆錯誤,請重試或聯絡客服"
                frmMsg.ShowMsg(vMsg, "", False)
            End If

            Exit Function
        End If
        Proc_GoStatus = True
L0:
        On Error Resume Next
        Exit Function

L1:
        ErrorSave("Proc_GoStatus", "")
        Resume Next
    End Function

    '----------------------------------------------------
    Private Function CheckGoOrderOUT() As Boolean
        ' Copies OUT.txt to OUT_2.txt and reads the copy rather than the file itself. It returns
        ' True once a line that is not blank has been read.
        On Error GoTo L1

        Dim swLog As StreamReader
        Dim sEndwLog As String, sEndwLog2 As String
        Dim lsData As String

        CheckGoOrderOUT = False

        sEndwLog = "C:\GoBK\OUT.txt"
        If FileExists(sEndwLog) = False Then
            Exit Function
        End If

        sEndwLog2 = "C:\GoBK\OUT_2.txt"

        FileCopy(sEndwLog, sEndwLog2)

        lsData = ""

        swLog = New StreamReader(FSPath(sEndwLog2), Encoding.Default)
        Do While swLog.EndOfStream = False
            lsData = swLog.ReadLine()
            If lsData.Trim <> "" Then
                Exit Do
            End If
        Loop
        If lsData = "" Then
            GoTo L0
        End If

        CheckGoOrderOUT = True
L0:
        On Error Resume Next
        ' The reader is closed on every path; any error from Close is ignored.
        swLog.Close()
        Exit Function

L1:
        ErrorSave("CheckGoOrderOUT", "")
        Resume Next
    End Function

    '-------------------------------------------------------
    Private Function ReadGoOrder_Out(ByRef psRes As String) As Boolean
        'psRes = 0000:修改狀態完成,else 是有問題
        On Error GoTo L1

        ' Takes the first line of OUT.txt that is not blank, strips null characters and logs it,
        ' then returns its first four characters in psRes. For example, "0000 done" gives "0000".
        Dim swLog As StreamReader
        Dim sEndwLog As String

        Dim lsData As String

        ReadGoOrder_Out = False

        sEndwLog = "C:\GoBK\OUT.txt"
        lsData = ""
        If FileExists(sEndwLog) = False Then
            vMsg = gPOSID & " : 找不到檔案" & sEndwLog
            WriteLog(vMsg)
            Exit Function
        End If

        swLog = New StreamReader(FSPath(sEndwLog), Encoding.Default)
        Do While swLog.EndOfStream = False
            lsData = swLog.ReadLine()
            If lsData.Trim <> "" Then
                Exit Do
            End If
        Loop
        lsData = lsData.Replace(vbNullChar, "")
        WriteLog(gPOSID & " Out.txt:" & lsData)
        If lsData = "" Then
            vMsg = gPOSID & " : 讀不到資料"
            WriteLog(vMsg)
            GoTo L0
        End If

        psRes = Mid(lsData, 1, 4)

        ReadGoOrder_Out = True
L0:
        On Error Resume Next
        swLog.Close()
        Exit Function

L1:
        ErrorProc("ReadGoOrder_Out")
        Resume Next
    End Function

    ''' <summary>
    ''' Resets pay type, carrier and BNo before another use; the order number and table are left as
    ''' they are.
    ''' </summary>
    Public Sub Clear()
        mPayType = ""
        mCarrierNo = ""
        mBNo = ""
    End Sub

    ''' <summary>
    ''' Returns the first tblinfo row with seqcount &lt;= 0 in the area, and in the given table if
    ''' one is passed, wrapped as a TBLINFO. It returns Nothing for an empty area or when no row
    ''' matches. Val turns "012" into 12, so the query matches areano = 12.
    ''' </summary>
    Private Function GetTable(ByVal psAreaNo As String, Optional ByVal psTblNo As String = "") As TBLINFO
        On Error GoTo L1

        GetTable = Nothing

        If psAreaNo = "" Then
            GoTo L0
        End If

        Dim rs As FitsRS
        If psTblNo <> "" Then
            goFC.SQL = "select * from tblinfo  where areano = " & CStr(Val(psAreaNo)) & "   and tblno = " & CStr(Val(psTblNo)) & "   and seqcount <= 0 "
        Else
            goFC.SQL = "select * from tblinfo  where areano = " & CStr(Val(psAreaNo)) & "   and seqcount <= 0 "
        End If
        rs = goFC.Execute("", 0)
        If rs.EOF Then Exit Function
        Dim lTbl As TBLINFO = New TBLINFO(rs)
        GetTable = lTbl


L0:
        On Error Resume Next
        Exit Function
L1:
        ErrorProc("GetTable")
        Resume Next
    End Function
End Class
