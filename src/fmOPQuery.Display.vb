' Builds the read-only views of a form that shows one operating day's data. Changing tabs rebuilds
' that tab's SQL, usually filtered to rows whose OPDate is null or equals gOPDate. It loads the
' result through GridFunc.FGLoad and, when mvCheckNo is set, scrolls to the matching row.
' DispOrderH fills fg2 and DispOCheck fills fg1. StoreView returns a fixed-width text summary of
' the day's totals through its ByRef message. Each routine sends runtime errors to ErrorProc with
' its own name and then exits.
Imports C1.Win.C1FlexGrid
Imports AP03.bmADODB

Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Object-typed switch read on tab 0: a value above zero sends the daily report to StoreViewOD,
    ''' any other value to StoreView.
    ''' </summary>
    Private mvStoreViewRate As Object
    ''' <summary>
    ''' TblName is the 26th field DispOCheck selects, so it is index 25 when the first field is
    ''' column 0. The CheckNo search on tab 1 uses column 3 on the same basis.
    ''' </summary>
    Private Const FG1_TblName As Integer = 25

    ''' <summary>
    ''' Loads the ORDERH rows for the operating day into fg2, leaving out rows whose TblName is the
    ''' 換桌 marker. It then tints each row that fails a minimum check: crimson when spending per
    ''' guest is too low, cyan when the order is below the table's room price.
    ''' </summary>
    Private Sub DispOrderH()
        On Error GoTo ErrorHandler
        Dim I As Integer, vColor As Color, vBackColor As Color
        Dim rs As FitsRS, vAreaNo As String
        Dim vSQL As String
        Dim vCheckNo As String
        Dim vMsg As String = ""
        Dim sMinAmtCust As String = "", MinAmtCust As Decimal
        Dim MinAmtCust2 As Decimal
        Dim nCustTotal As Integer, nOrderAmt As Decimal, nMinCustTotal As Decimal
        Dim nRoomPrice As Decimal, nRoomPriceS As Decimal
        Dim vTblName As String

        vSQL = "SELECT RNo, AreaNo, TblNo, TblName, "
        vSQL += " OrderPID, CustTotal, OrderAmt, CheckNo, BillTime, ServID, "
        vSQL += " Remark, FileDate, UpdDate  "
        vSQL += " FROM ORDERH "
        vSQL += "  WHERE ( OPDate is Null "
        vSQL &= "     OR OPDate  = " & goFC.QuotDate(gOPDate) & " )"
        vSQL &= "   AND TblName <>  " & QuotStr(_T("換桌", ""), False)
        vSQL += " ORDER BY AreaNo, TblNo, OrderPID Desc "
        GridFunc.FGLoad(fg2, vSQL)
        '大於消費額則顯示為紅色
        If fg2.Rows > 1 Then
            ' Autosizes only from column 3 onward, so the first three columns keep their widths.
            fg2.AutoSize(3, fg2.Cols - 1)
            vColor = Color.Crimson
            vBackColor = Color.Cyan

            If GetParamValue("MinAmtCust", sMinAmtCust, Nothing) Then
                MinAmtCust = ValFS(sMinAmtCust)
                If MinAmtCust < 0 Then
                    MinAmtCust = 0
                End If
            Else
                MinAmtCust = 0
            End If

            If GetParamValue("MinAmtCust2", sMinAmtCust, Nothing) Then
                MinAmtCust2 = ValFS(sMinAmtCust)
                If MinAmtCust2 < 0 Then
                    MinAmtCust2 = 0
                End If
            Else
                MinAmtCust2 = 0
            End If

            ' Row 0 is the header, so only data rows are checked. Columns follow the SELECT order:
            ' 5 is CustTotal, 6 is OrderAmt, 1 is AreaNo and 3 is TblName.
            For I = 1 To fg2.Rows - 1
                nCustTotal = ValFS(fg2(I, 5))
                nOrderAmt = ValFS(fg2(I, 6))
                vAreaNo = fg2(I, 1)
                vTblName = fg2(I, 3)
                ' Column 8 is read here. Any non-empty value skips both color checks for that row.
                vCheckNo = fg2(I, 8)
                If vCheckNo <> "" Then     '已買單則不列入檢查
                    Continue For
                End If

                If MinAmtCust > 0 Then
                    ' Example: 4 guests with a 300 minimum give 1200, which is more than an order
                    ' of 1000, so the row turns crimson.
                    nMinCustTotal = nCustTotal * MinAmtCust
                    If nMinCustTotal > nOrderAmt Then
                        fg2.Cell(Classic.CellPropertySettings.flexcpBackColor, I, 0, I, fg2.Cols - 1) = vColor
                    End If
                End If

                ' The prices are reset for every row, so a table with no TBLINFO match gets 0
                ' instead of the previous row's price. With 0 the cyan test stays off unless
                ' OrderAmt is negative.
                nRoomPrice = 0
                nRoomPriceS = 0
                vSQL = "Select * From TBLINFO"
                vSQL &= " WHERE TblName = " & QuotStr(vTblName, False)
                ' AreaNo is appended without quotes, so the grid value must be a numeric literal
                ' for the query to parse.
                vSQL &= "   AND AreaNo = " & vAreaNo
                rs = goFC.Execute(vSQL, 0)
                If Not rs.EOF Then
                    nRoomPrice = ValFS(rs("RoomPrice") & "")
                    nRoomPriceS = ValFS(rs("RoomPriceS") & "")
                End If
                ' This runs after the crimson check, so cyan replaces crimson when a row fails
                ' both tests.
                If nRoomPrice > nOrderAmt Then
                    fg2.Cell(Classic.CellPropertySettings.flexcpBackColor, I, 0, I, fg2.Cols - 1) = vBackColor
                End If
            Next

            ' Moves the selection to the header row, so no data row starts out highlighted.
            fg2.Row = 0
        End If
ExitProc:
        On Error Resume Next
        Exit Sub
' The error path reports the routine name and leaves through ExitProc. Any rows already loaded or
' colored stay as they are.
ErrorHandler:
        ErrorProc("DispOrderH")
        GoTo ExitProc
        Resume Next
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' Hiding instead of closing keeps this form instance and its grids available for the next
        ' show.
        Me.Hide()
    End Sub

    Private Sub fmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim sNow As String
        ' Shows the clock in 24-hour form, for example 14:05:09.
        sNow = Format(Now, "HH:mm:ss")
        lblMode.Text = sNow
    End Sub

    ''' <summary>
    ''' Reloads only the tab being shown, so every switch runs its queries again against the
    ''' database. Each case then tries to bring the row matching mvCheckNo into view.
    ''' </summary>
    Private Sub tabPage_SelectedTabChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabPage.SelectedTabChanged
        On Error GoTo ErrorHandler
        Dim I As Integer, sSQL As String, vOPDate As String, vMsg As String = ""
        vOPDate = gOPDate
        Select Case tabPage.SelectedIndex
            Case 0 ' 營業日報表
                If mvStoreViewRate > 0 Then
                    StoreViewOD(gOPDate, vMsg)
                Else
                    StoreView(gOPDate, vMsg)
                End If

                txtMsg.Text = vMsg

            Case 1 '單頭檔
                DispOCheck()

                If mvCheckNo <> "" Then
                    ' The search starts at row 1 and looks in column 3, the CheckNo position in
                    ' DispOCheck's SELECT. A result of 0 or below leaves the selection as
                    ' DispOCheck set it.
                    I = fg1.FindRow(mvCheckNo, 1, 3)
                    If I > 0 Then
                        fg1.Row = I
                        fg1.TopRow = I
                    End If
                End If
            Case 2 ' 入座客戶
                DispOrderH()

                If mvCheckNo <> "" Then
                    ' For fg2 the search starts at row 0 in column 7, the CheckNo position in
                    ' DispOrderH's SELECT.
                    I = fg2.FindRow(mvCheckNo, 0, 7)
                    If I > 0 Then
                        fg2.Row = I
                        fg2.TopRow = I
                    End If
                End If
            Case 3 ' 品項匯總
                sSQL = ""
                ' Sums quantity and amount per item for the day. The left join keeps items whose
                ' TypeNo has no MenuType row, and their TypeName comes back null.
                sSQL &= "Select  i.TypeNo, t.TypeName, i.ItemName, Sum(Qty) as SumQty , Sum(Amt) as SumAmt"
                sSQL &= "   From ORDERI i Left Join MenuType t "
                sSQL &= "     On i.TypeNo = t.TypeNo  "

                sSQL &= "  WHERE ( OPDate is Null "
                sSQL &= "     OR OPDate  = " & goFC.QuotDate(vOPDate) & " ) "
                sSQL &= "  Group By  i.TypeNo, t.TypeName,  i.ItemName "
                sSQL &= "  Order By  i.TypeNo, t.TypeName,  i.ItemName "
                GridFunc.FGLoad(fgItemSum, sSQL)
                fgItemSum.AutoSize(0, fgItemSum.Cols - 1)

            Case 4 '帳單明細
                ' The base SELECT comes from mvSQLINV. The date filter and the optional POS filter
                ' are appended here, with the same null-or-equal rule as the other tabs.
                vSQL = mvSQLINV
                vSQL += "  WHERE ( OPDate is Null "
                vSQL &= "     OR OPDate  = " & goFC.QuotDate(vOPDate) & " ) "
                If chkPOSview.Checked Then
                    vSQL &= "  AND POSID = " & QuotStr(gPOSID, False)
                End If
                vSQL += "  ORDER BY InvNo "
                ' Column 3 is typed as String before loading, so its values are kept as text
                ' rather than converted.
                fgInv.ColDataType(3) = GetType(String)
                GridFunc.FGLoad(fgInv, vSQL)
                fgInv.AutoSize(0, fgInv.Cols - 1)
                With fgInv
                    If .Rows > 1 Then
                        ' Selects the last invoice by default. A match on mvCheckNo in column 4
                        ' then overrides this.
                        .Row = .Rows - 1
                        .TopRow = .Row
                    End If
                End With
                If mvCheckNo <> "" Then
                    I = fgInv.FindRow(mvCheckNo, 0, 4)
                    If I > 0 Then
                        fgInv.Row = I
                        fgInv.TopRow = fgInv.Row
                    End If
                End If
            Case 5
                vSQL = " Select RNo, RefCheckNo, TxnType, CardNo, "
                vSQL &= "    TxnAmt, TxnPoint,"
                vSQL &= "    POSID , UserID, Remark, FileDate, TxnDept, TxnDate "
                vSQL &= " From VCardLog "
                ' Unlike the other tabs, this filter uses only an exact TxnDate match, with no
                ' null-date branch.
                vSQL &= "   Where TxnDate = " & goFC.QuotDate(vOPDate)
                vSQL &= "   Order By RNo "
                GridFunc.FGLoad(fgVCardLog, vSQL)
                fgVCardLog.AutoSize(0, fgVCardLog.Cols - 1)
                ' The RefCheckNo search in column 1 runs only when mvCheckNo is longer than 6
                ' characters.
                If Len(mvCheckNo) > 6 Then
                    I = fgVCardLog.FindRow(mvCheckNo, 0, 1)
                    If I > 0 Then
                        fgVCardLog.Row = I
                        fgVCardLog.TopRow = fgVCardLog.Row
                    End If
                End If
        End Select
ExitProc:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("tabPage_SelectedTabChanged")
        GoTo ExitProc
        Resume Next
    End Sub

    ''' <summary>
    ''' Loads the day's OCHECK rows into fg1 in CheckNo order, limited to the current POSID when
    ''' chkPOSview is checked.
    ''' </summary>
    Private Sub DispOCheck()
        On Error GoTo ErrorHandler
        Dim vSQL As String
        Dim vOPDate As Object
        vOPDate = gOPDate
        ' Cuts the grid back to its header row before loading, so no rows from the previous load
        ' remain if the load fails.
        fg1.Rows = 1
        vSQL = "SELECT "
        vSQL &= "  OPDate, CheckDate, ShiftID,"
        vSQL &= "  CheckNo, BillTime, CustTotal, OrderAmt,"
        vSQL &= "  Service, Tax, Discount, DelMark, CheckAmt,"
        vSQL &= "  CashAmt, PayType, VIPNo, "
        vSQL &= "  PayAmt1, PayAmt2, PayAmt3, PayAmt4, "
        vSQL &= "  POSID, Remark, CustNo, "
        vSQL &= "  UserID, FileDate, UpdDate, '' as TblName "
        vSQL &= "  From OCHECK"
        vSQL &= "  WHERE ( OPDate is Null "
        vSQL &= "     OR OPDate  = " & goFC.QuotDate(vOPDate) & " )"
        If chkPOSview.Checked Then
            vSQL &= "  AND POSID = " & QuotStr(gPOSID, False)
        End If
        vSQL &= "  ORDER BY CheckNo "
        GridFunc.FGLoad(fg1, vSQL)

        With fg1
            If .Rows > 1 Then
                .AutoSize(0, .Cols - 1)
                ' Scrolls to the newest check and keeps column 5 (CustTotal) on screen.
                .Row = .Rows - 1
                .TopRow = fg1.Row
                .ShowCell(.Row, 5)
                .ColHidden(FG1_TblName) = True
            End If
        End With
ExitProc:
        On Error Resume Next
        Exit Sub
ErrorHandler:
        ErrorProc("fmOPQuery_DispOCheck")
        GoTo ExitProc
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds the daily summary text in psRtnMsg. It returns False up front and True only after
    ''' every query has finished.
    ''' </summary>
    Public Function StoreView(ByVal pvOPDate As String, ByRef psRtnMsg As String)
        On Error GoTo ErrorHandler
        Dim rs As FitsRS, rs2 As FitsRS
        Dim vMsg As String, vSQL As String
        StoreView = False

        vMsg = ""
        psRtnMsg = ""

        '=== 收銀總金額 ===========================
        Dim nSumAmt As Object, nSumTax As Integer
        Dim sCondi As Object
        ' For the current operating day, checks with no OPDate yet are included; a past date needs
        ' an exact match. Both cases require a non-empty BillTime. Every query that uses sCondi
        ' must alias OCHECK as c.
        If pvOPDate = gOPDate Then
            sCondi = "  Where ( c.OPDate is NULL "
            sCondi &= "  OR c.OPDate = " & goFC.QuotDate(pvOPDate) & ")"
            sCondi &= "  AND c.BillTime <> '' "
        Else
            sCondi = " Where c.OPDate = " & goFC.QuotDate(pvOPDate)
            sCondi &= "  AND c.BillTime <> '' "
        End If

        nSumAmt = 0
        nSumTax = 0
        vSQL = "SELECT Sum(c.Tax) as SumTax , Sum(c.CheckAmt) as SumAmt "
        vSQL &= "  FROM OCHECK c "
        vSQL &= sCondi
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            nSumAmt = ValFS(rs("SumAmt") & "")
            nSumTax = ValFS(rs("SumTax") & "")
        End If

        ' Only the check total is printed here. nSumTax is kept for the net figure and the 溢收 line
        ' further down.
        vMsg = _T("目前收銀總金額:", "") & Format(nSumAmt, gAmtFmt)
        psRtnMsg &= vMsg & vbCrLf
        vMsg = ""

        psRtnMsg &= vMsg & vbCrLf

        '=== 支出總金額 ===========================
        Dim nSumAmt2 As Integer
        nSumAmt2 = 0
        ' Expense items are ORDERI rows whose ItemName starts with 支出, tied to checks through
        ' RefCheckNo. Because sCondi filters on c columns, items with no matching check drop out.
        vSQL = "SELECT Sum(i.Amt) as SumAmt "
        vSQL &= "  FROM ORDERI i LEFT JOIN OCHECK c "
        vSQL &= "    ON i.Refcheckno = c.checkno "
        vSQL &= sCondi
        vSQL &= "   And i.ItemName like '支出%' "
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            nSumAmt2 = ValFS(rs("SumAmt") & "")
        End If

        vMsg = _T("    支出總金額:", "") & Format(nSumAmt2, gAmtFmt)
        psRtnMsg &= vMsg & vbCrLf

        '=== 預收代收金額 =========================
        Dim nSumAmt3 As Object
        nSumAmt3 = 0
        vSQL = "SELECT Sum(i.Amt) as SumAmt "
        vSQL &= "  FROM ORDERI i LEFT JOIN OCHECK c "
        vSQL &= "    ON i.Refcheckno = c.checkno "
        vSQL &= sCondi
        ' The NI and negative-price totals are added to the text only when they are nonzero, but
        ' both are always subtracted in the net figure.
        vSQL &= "  AND i.RefKPtype = 'NI' "
        vSQL &= "  AND Not ( i.ItemName  like '支出%' ) "
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            nSumAmt3 = ValFS(rs("SumAmt") & "")
        End If
        If nSumAmt3 <> 0 Then
            vMsg = _T("  預收代收金額:", "") & Format(nSumAmt3, gAmtFmt)
            psRtnMsg &= vMsg & vbCrLf
        End If

        '=== 預收抵扣金額 =========================
        Dim nSumAmt4 As Object
        nSumAmt4 = 0
        vSQL = "SELECT Sum(i.Amt) as SumAmt "
        vSQL &= "  FROM ORDERI i LEFT JOIN OCHECK c "
        vSQL &= "    ON i.Refcheckno = c.checkno "
        vSQL &= sCondi
        vSQL &= "  AND i.RefKPtype = ''  "
        vSQL &= "  AND i.Price < 0 "
        vSQL &= "  AND Not ( i.ItemName  like '支出%' ) "
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            nSumAmt4 = ValFS(rs("SumAmt") & "")
        End If
        If nSumAmt4 <> 0 Then
            vMsg = _T("  預收抵扣金額:", "") & Format(nSumAmt4, gAmtFmt)
            psRtnMsg &= vMsg & vbCrLf
        End If


        vMsg = ""
        psRtnMsg &= vMsg & vbCrLf

        Dim nSumAMt5 As Object, nSumAMt6 As Object, nSumAMt7 As Object

        nSumAMt7 = 0

        nSumAMt6 = 0
        vMsg = _T("各班收銀(不含支出)", "")
        psRtnMsg &= vMsg & vbCrLf
        psRtnMsg &= "==================" & vbCrLf

        Dim sShiftName As Object, sShiftID As Object
        ' Groups checks by shift. For each shift, a separate recordset rs2 sums that shift's
        ' negative-priced 支出 items, so the outer rs keeps its place.
        vSQL = "Select ShiftID, ShiftName, Sum(CheckAmt) as SumCheckAmt"
        vSQL &= "  From OCHECK c "
        vSQL &= sCondi
        vSQL &= "  GROUP BY ShiftID, ShiftName "
        vSQL &= "  Order BY ShiftID"
        rs = goFC.Execute(vSQL, 0)
        nSumAMt5 = 0
        Do While Not rs.EOF
            nSumAMt6 = ValFS(rs("SumCheckAmt") & "")
            nSumAMt6 = Format(nSumAMt6, gAmtFmt)
            sShiftName = rs("ShiftName") & ""
            sShiftID = rs("ShiftID") & ""
            If sShiftName = "" Then
                sShiftName = _T("當班收銀", "")
            End If
            ' nSumAmt2 is reused here, which overwrites the day-wide expense total; that total has
            ' already been printed.
            nSumAmt2 = 0
            vSQL = "SELECT Sum(i.Amt) as SumAmt "
            vSQL &= "  FROM ORDERI i LEFT JOIN OCHECK c "
            vSQL &= "    ON i.Refcheckno = c.checkno "
            vSQL &= sCondi
            vSQL &= "  AND c.ShiftID = " & QuotStr(sShiftID, False)
            vSQL &= "  AND ( i.ItemName  like '支出%' ) "
            vSQL &= "   AND i.Price < 0 "
            rs2 = goFC.Execute(vSQL, 0)
            If Not rs2.EOF Then
                nSumAmt2 = ValFS(rs2("SumAmt") & "")
            End If
            ' Example: a shift with 5000 in checks and expense items totalling -300 gives 5000 -
            ' (-300) = 5300. That figure is added to the running nSumAMt5.
            nSumAMt6 = nSumAMt6 - nSumAmt2
            nSumAMt5 = nSumAMt5 + nSumAMt6
            nSumAMt6 = Format(nSumAMt6, gAmtFmt)
            ' FixLenRight pads the label to 14 and the amount to 10, so the shift lines line up.
            vMsg = FixLenRight(sShiftName, 14) & ":" & FixLenRight(nSumAMt6, 10)
            If nSumAmt2 <> 0 Then
                vMsg = vMsg & "  (" & _T("支出", "") & ")" & nSumAmt2 & ")"
            End If
            psRtnMsg &= vMsg & vbCrLf
            rs.MoveNext()
        Loop

        '=== 未買單金額 ===========================
        vSQL = "SELECT Sum(h.OrderAmt) as SumAmt "
        ' Unpaid orders are open ORDERH rows (null OPDate, empty BillTime) whose TblName does not
        ' start with 支出 or 收支. This figure does not depend on pvOPDate and is added to the running
        ' total.
        vSQL &= "  FROM ORDERH h "
        vSQL &= "  Where 1 = 1 "
        vSQL &= "  AND OPDate is NULL "
        vSQL &= "  AND ( h.BillTime = '' )"
        vSQL &= "  AND Not (h.TblName like '支出%' ) "
        vSQL &= "  AND Not (h.TblName like '收支%' ) "
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            nSumAMt7 = ValFS(rs("SumAmt") & "")
            nSumAMt5 = nSumAMt5 + nSumAMt7
        End If
        psRtnMsg &= vbCrLf
        vMsg = FixLenRight(_T("未買單金額", ""), 14) & ":" & FixLenRight(Format(nSumAMt7, gAmtFmt), 10)
        psRtnMsg &= vMsg & vbCrLf

        vMsg = ""
        psRtnMsg &= vMsg & vbCrLf

        '=== 當日總收入 ===========================
        nSumAMt5 = nSumAMt5 - nSumAmt3 - nSumAmt4 - nSumTax

        ' The net is the shift totals plus unpaid orders, minus the NI total, the negative-price
        ' total and the tax. Example: 5300 + 800 - 200 - (-100) - 50 = 5950.
        vMsg = FixLenRight("當日累計營收淨額", 14) & ":" & FixLenRight(Format(nSumAMt5, gAmtFmt), 10)
        psRtnMsg &= vMsg & vbCrLf

        If nSumTax <> 0 Then
            vMsg = _T("      溢收金額:", "") & FixLenRight(Format(nSumTax, gAmtFmt), 10)
            psRtnMsg &= vMsg & vbCrLf
        End If

        psRtnMsg &= vbCrLf

        Dim nCust As Integer, nCust2 As Object

        '=== 已入座總客數 ==============================
        nCust = 0
        nCust2 = 0
        ' Seated guests are unbilled ORDERH rows whose OrderDate equals pvOPDate. nCust2 keeps
        ' this count because nCust is reused for paid guests.
        vSQL = "SELECT Sum(h.CustTotal) as SumCustTotal "
        vSQL &= "  FROM ORDERH h "
        vSQL &= "  Where 1 = 1 "
        vSQL &= "  AND h.OrderDate = " & goFC.QuotDate(pvOPDate)
        vSQL &= "  AND ( h.BillTime = '' )"
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            nCust = ValFS(rs("SumCustTotal") & "")
            nCust2 = nCust
        End If
        If nCust > 0 Then
            psRtnMsg &= vbCrLf
            vMsg = FixLenRight(_T("入座總客數", ""), 14) & ":" & FixLenRight(nCust2, 10)
            psRtnMsg &= vMsg & vbCrLf
        End If

        '=== 已買單總客數 ==============================
        vSQL = "SELECT Sum(CustTotal) as SumTotal "
        ' Paid guests use the same sCondi filter as the amount totals, so they cover exactly the
        ' checks counted above.
        vSQL &= "  FROM OCHECK c "
        vSQL &= sCondi
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            nCust = ValFS(rs("SumTotal") & "")
        Else
            nCust = 0
        End If
        If nCust > 0 Then
            vMsg = FixLenRight(_T("已買單客數", ""), 14) & ":" & FixLenRight(nCust, 10)
            psRtnMsg &= vMsg & vbCrLf
        End If

        '== 2021-03-09 ADD CUSTSEAT  ==============
        Dim nCustSeat As Integer
        nCustSeat = 0
        ' Total seating capacity is the sum of TblSeat over every TBLINFO row.
        vSQL = "SELECT Sum(TblSeat) as SumTotal "
        vSQL &= "  FROM TBLINFO "
        vSQL &= "  Where 1 = 1 "
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            nCustSeat = ValFS(rs("SumTotal") & "")
        End If

        ' Both counts must be positive, which also prevents dividing by zero. Example: 37 seated
        ' guests and 120 seats give 37 / 120 * 100 = 30.83, rounded to 30.8%.
        If nCust2 > 0 And nCustSeat > 0 Then
            Dim nCustRate As Object
            nCustRate = Math.Round(nCust2 / nCustSeat * 100, 1)
            psRtnMsg &= vbCrLf
            vMsg = FixLenRight(_T("入座率(", "") & nCustSeat & _T("位)", ""), 14) & ":  " & nCustRate & "%"
            psRtnMsg &= vMsg & vbCrLf
        End If

        StoreView = True
ExitProc:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("StoreView")
        GoTo ExitProc
        Resume Next
    End Function

End Class
