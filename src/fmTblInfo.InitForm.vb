' Builds the text and background color for each table tile on a table-status form, loads the
' form's parameters and wait-time color bands, and lets the user pick a table in a modal dialog.
' InitForm reads parameters into module fields and calls InitTSColor, which turns the color
' strings and thresholds into the mcTSColor array and the band level miCheckTblTime. getTableDisp2
' later reads those fields to color each table by the minutes since its open order was filed.
' getTableDisp is a string-color variant driven directly by gvCheckTblTime. Both display functions
' depend on flags and colors that InitForm sets, so InitForm has to run before them.
Imports ADODB
Imports C1.Win.C1FlexGrid
Partial Public Class fmTblInfo
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the table has an open, unbilled order. psText and pCOLOR are reset
    ''' first, so with no order the caller gets the bare table name and mcColorST(1). Only the first
    ''' row by RNo is read, so when one table has several open orders, the lowest RNo decides the
    ''' text and color.
    ''' </summary>
    Public Function getTableDisp2(psTblName As String, ByRef psText As String, ByRef pCOLOR As Color) As Boolean
        '顯示狀態與顏色
        Dim vCHKSTR As String, vRemark As String
        Dim vCh As String, vTotal As String, vOrderAmt As Decimal
        Dim vTimeS As String
        Dim lngDateDiff As Long
        Dim vFileDate As String
        On Error GoTo ErrHand
        getTableDisp2 = False

        psText = psTblName
        pCOLOR = mcColorST(1)
        '有控制時間才變色顯示

        '檢查未送出之單-純為了變色顯示時間
        vSQL = "Select RNo, CheckNo, CustTotal, Remark, OrderAmt, FileDate, UpdDate From ORDERH"
        ' An order counts as open when it has no OPDate and an empty or null BillTime. The table
        ' name goes through QuotStr before it is joined into the SQL.
        vSQL = vSQL & " WHERE OPDate is NULL"
        vSQL = vSQL & "   AND TblName = " & QuotStr(psTblName)
        vSQL = vSQL & "   AND (BillTime = '' or BillTime is NULL) "
        vSQL = vSQL & " Order By RNo"
        Dim vQTable As FitsRS = goFC.Execute(vSQL)
        ' With no open order, the lookup is only logged and the default text and color stay in
        ' place.
        If vQTable.EOF Then
            Dim sMsg As String
            sMsg = "getTableDisp2_EOF: " & vSQL
            WriteLog(sMsg)
        Else
            vFileDate = vQTable("FileDate") & ""
            vTimeS = FormatFS(vFileDate, "HH:mm")
            vCh = vQTable("CheckNo") & ""
            vRemark = vQTable("Remark") & ""
            ' For customer codes starting with LY9, a remark that begins with 09 and is longer
            ' than 8 characters is cut to its last 8 characters. For example, a 10-character
            ' remark keeps characters 3 to 10.
            If (LeftFS(gvCustApp, 3) = "LY9") Then
                If LeftFS(vRemark, 2) = "09" And Len(vRemark) > 8 Then
                    vRemark = RightFS(vRemark, 8)
                End If
            End If
            vOrderAmt = ValFS(vQTable("OrderAmt") & "")

            ' Guest counts above 9 use the short suffix P, so 12 gives 12P. Counts from 1 to 9 use
            ' the translated 位 suffix. Zero or non-numeric counts leave the text empty, which also
            ' changes the layout built below.
            If ValFS(vQTable("CustTotal") & "") > 9 Then
                vTotal = vQTable("CustTotal") & "P"
            ElseIf ValFS(vQTable("CustTotal") & "") > 0 Then
                vTotal = vQTable("CustTotal") & _T("位")
            Else
                vTotal = ""
            End If
            If gvCustApp = "IXLATO" Then
                ' For IXLATO the clock time is replaced by minutes since FileDate, so an order opened
                ' 45 minutes ago shows "(45)".
                lngDateDiff = DateDiff(DateInterval.Minute, CDate(vFileDate), Date.Now)
                vTimeS = "(" & lngDateDiff & ")"
            End If
            '另起一行顯示
            If msShowTableTime = "Y" Then
                ' When table time is shown, the second line reads time-count (for example
                ' 19:05-4位), or -time- when there is no count. When time is not shown, only a
                ' non-empty count is added.
                If vTotal = "" Then
                    psText = psText & vbCrLf & "-" & vTimeS & "-"
                Else
                    psText = psText & vbCrLf & vTimeS & "-" & vTotal
                End If
            Else
                If vTotal = "" Then
                    psText = psText
                Else
                    psText = psText & vbCrLf & vTotal
                End If
            End If

            ' Showing the amount replaces the remark entirely, so an amount of 1234 becomes
            ' [1,234] with the #,##0 format.
            If msShowTableAmt = "Y" Then
                vRemark = "[" & FormatFS(vOrderAmt, "#,##0") & "]"
            End If
            If vRemark <> "" Then
                psText = psText & vbCrLf & vRemark
            End If
            ' A CheckNo longer than 6 characters marks a reservation. It takes mcColorST(4) and
            ' skips the elapsed-time coloring.
            If vCh.Length > 6 Then
                '有訂位單號
                pCOLOR = mcColorST(4)
                getTableDisp2 = True
            Else
                lngDateDiff = DateDiff(DateInterval.Minute, CDate(vFileDate), Date.Now)
                ' miCheckTblTime, set by InitTSColor, is the number of thresholds in use, and
                ' elapsed minutes are checked from the highest threshold down. Example with level
                ' 2, miTSTime1 = 60 and miTSTime2 = 90: 75 minutes gives mcTSColor(1), and 90 or
                ' more gives mcTSColor(2). A level outside 0 to 4 matches no case and keeps
                ' mcColorST(1).
                Select Case miCheckTblTime
                    Case 0  '單一顏色
                        pCOLOR = mcColorST(1)
                    Case 1  '2色
                        Select Case lngDateDiff
                            Case Is >= miTSTime1
                                pCOLOR = mcTSColor(1)
                            Case Else
                                pCOLOR = mcTSColor(0)
                        End Select
                    Case 2  '3個時間
                        Select Case lngDateDiff
                            Case Is >= miTSTime2
                                pCOLOR = mcTSColor(2)
                            Case Is >= miTSTime1
                                pCOLOR = mcTSColor(1)
                            Case Else
                                pCOLOR = mcTSColor(0)
                        End Select
                    Case 3  '4個時間分段
                        Select Case lngDateDiff
                            Case Is >= miTSTime3
                                pCOLOR = mcTSColor(3)
                            Case Is >= miTSTime2
                                pCOLOR = mcTSColor(2)
                            Case Is >= miTSTime1
                                pCOLOR = mcTSColor(1)
                            Case Else
                                pCOLOR = mcTSColor(0)
                        End Select
                    Case 4  '5個時間分段
                        Select Case lngDateDiff
                            Case Is >= miTSTime4
                                pCOLOR = mcTSColor(4)
                            Case Is >= miTSTime3
                                pCOLOR = mcTSColor(3)
                            Case Is >= miTSTime2
                                pCOLOR = mcTSColor(2)
                            Case Is >= miTSTime1
                                pCOLOR = mcTSColor(1)
                            Case Else
                                pCOLOR = mcTSColor(0)
                        End Select
                End Select

                getTableDisp2 = True
            End If
        End If
ExitSub:
        On Error Resume Next
        Exit Function
' ErrorProc reports the failure, then Resume Next continues with the statement after the one that
' failed. Later steps therefore still run, and the function can still return True.
ErrHand:
        ErrorProc(gPOSID & "_getTableDisp2")
        Resume Next
    End Function
    ''' <summary>
    ''' This variant returns one of the mv color strings instead of a Color. Its coloring follows
    ''' gvCheckTblTime rather than the bands built by InitTSColor. It returns True only when an
    ''' open, unbilled order exists for the table, and it returns False silently when there is none.
    ''' </summary>
    Public Function getTableDisp(psTblName As String, ByRef psText As String, ByRef psColor As String) As Boolean
        '顯示狀態與顏色
        Dim vCustAmt As String
        Dim vCHKSTR As String, vRemark As String
        Dim vCh As String, vTotal As String
        Dim vTmp As String, vTimeS As String
        Dim lngDateDiff As Long, lngTSTime As Long, lngDiffTime As Long
        Dim vDotS As String
        On Error GoTo ErrHand
        getTableDisp = False

        psText = psTblName
        psColor = mvColorS1
        '有控制時間才變色顯示

        '檢查未送出之單-純為了變色顯示時間
        vSQL = "Select RNo, CheckNo, CustTotal, Remark, OrderAmt, FileDate, UpdDate From ORDERH"
        vSQL = vSQL & " WHERE OPDate is NULL"
        vSQL = vSQL & "   AND TblName = " & QuotStr(psTblName)
        vSQL = vSQL & "   AND (BillTime = '' or BillTime is NULL) "
        vSQL = vSQL & " Order By RNo"
        Dim vQTable As FitsRS = goFC.Execute(vSQL)
        If vQTable.EOF Then
        Else
            ' vCustAmt holds the order's FileDate here. Its HH:mm form is displayed, and it is
            ' also the start point for the elapsed minutes.
            vCustAmt = vQTable("FileDate") & ""
            vTimeS = FormatFS(vCustAmt, "HH:mm")
            vCh = vQTable("CheckNo") & ""
            vRemark = vQTable("Remark") & ""
            If ValFS(vQTable("CustTotal") & "") > 0 Then
                vTotal = vQTable("CustTotal") & "位"
            Else
                vTotal = ""
            End If
            ' Reservations take mvColorS4, and their time and count lines are added only when
            ' ShowTableTime is Y.
            If vCh.Length > 6 Then
                '有訂位單號
                psColor = mvColorS4
                If msShowTableTime = "Y" Then
                    psText = psText & vbCr & "<" & vTimeS & ">" & vbCr & vTotal
                End If
                getTableDisp = True
            Else
                ' Without ShowTableTime, no time text or wait coloring is applied, so the tile
                ' keeps mvColorS1.
                If msShowTableTime <> "Y" Then
                    getTableDisp = True
                Else
                    psText = psText & vbCr & "<" & vTimeS & ">" & vbCr & vTotal
                    lngDiffTime = DateDiff(DateInterval.Minute, CDate(vCustAmt), Date.Now)
                    Select Case gvCheckTblTime
                        ' TS5 leaves the color unchanged for the first 180 minutes and then steps
                        ' through fixed limits. Up to 4800 minutes gives mvTSColor2, up to 5400
                        ' gives mvTSColor3, up to 7200 gives mvTSColor4, and anything beyond gives
                        ' mvTSColor5.
                        Case "TS5"
                            lngDiffTime = DateDiff(DateInterval.Minute, CDate(vCustAmt), Date.Now)
                            Select Case lngDiffTime
                                Case Is > 180
                                    Select Case lngDiffTime
                                        Case Is <= 4800
                                            psColor = mvTSColor2
                                        Case Is <= 5400
                                            psColor = mvTSColor3
                                        Case Is <= 7200
                                            psColor = mvTSColor4
                                        Case Is > 7200
                                            psColor = mvTSColor5
                                    End Select
                            End Select
                        ' An empty gvCheckTblTime applies no wait coloring.
                        Case ""
                        Case Else
                            ' Any other value is read as a time limit in minutes and compared with
                            ' the minutes elapsed. Past the limit, the name gets a * prefix and
                            ' mvTSColor5. With fewer than 10 minutes left, it gets ! and
                            ' mvColorS3. Example: a limit of 90 with 85 elapsed leaves 5, so the
                            ' text becomes !name. A limit of 0 or a non-numeric value skips this
                            ' check.
                            lngTSTime = Convert.ToInt64(ValFS(gvCheckTblTime))
                            If lngTSTime > 0 Then
                                lngDateDiff = lngTSTime - lngDiffTime
                                If lngDateDiff < 0 Then
                                    psText = "*" & psText
                                    psColor = mvTSColor5
                                ElseIf lngDateDiff < 10 Then
                                    psText = "!" & psText
                                    psColor = mvColorS3
                                End If
                            End If
                    End Select

                    getTableDisp = True
                End If
            End If
        End If
ExitSub:
        On Error Resume Next
        Exit Function
ErrHand:
        ErrorProc(gPOSID & "_getTableDisp")
        Resume Next
    End Function
    ''' <summary>
    ''' Shows the table-service buttons and applies group rights through ChkGrpRightCode. Before
    ''' that, when POS02Mode is Y and POSDefTblNo is not blank, it opens ordering directly on that
    ''' default table. POS02Mode is uppercased and the table number trimmed, so y counts as Y and
    ''' blanks are ignored.
    ''' </summary>
    Public Sub SetTableService()
        Dim vPOS02Mode As String
        Dim sMsg As String = ""
        Dim vValue As String = ""
        On Error GoTo ErrHand
        cmdExit.Text = _T("結束")
        lblProgID.Visible = True
        cmdQuery.Visible = True
        cmdRefresh.Visible = True
        cmdChgTable.Visible = True
        cmdLogOut.Visible = True

        If Not goFC.GetParamValue("POS02Mode", vPOS02Mode) Then
            vPOS02Mode = ""
        Else
            vPOS02Mode = UCase(vPOS02Mode)
        End If
        If vPOS02Mode = "Y" Then
            Dim vTblNo As String
            If Not goFC.GetParamValue("POSDefTblNo", vTblNo) Then
                vTblNo = ""
            Else
                vTblNo = Trim(vTblNo)
            End If
            If vTblNo <> "" Then
                SetDefTable(vTblNo)
            End If
        End If
        ChkGrpRightCode()
ExitSub:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_SetTableService")
        Resume Next
    End Sub
    ''' <summary>
    ''' Looks up the default table's TBLINFO row in the display area stored in the
    ''' AP7/WS/DispTBLarea setting, using 1 when that setting is blank. It then passes the area,
    ''' table number and name to fmAP03.POSOrder. For the call, both numbers go through Val, which
    ''' turns non-numeric text into 0.
    ''' </summary>
    Private Sub SetDefTable(psDefTblNo As String)
        Dim vAreaNo As String
        Dim vAreaNoI As Integer
        Dim sMsg As String
        Dim vTblNo As String
        Dim vTblNoI As Integer
        Dim vTblName As String
        Dim vTable As FitsRS
        On Error GoTo ErrHand
        vAreaNo = GetSetting("AP7", "WS", "DispTBLarea")
        If Trim(vAreaNo) = "" Then vAreaNo = "1"
        sMsg = "setDefTable:" & psDefTblNo & "/AreaNo:" & vAreaNo
        WriteLog(sMsg)
        vSQL = "Select * From TBLINFO"
        vSQL = vSQL & " WHERE AreaNo = " & ValFS(vAreaNo)
        vSQL = vSQL & "   and TblNo = " & ValFS(psDefTblNo)
        vTable = goFC.Execute(vSQL)
        ' If no row matches, the failure is logged and no order screen opens.
        If vTable.EOF Then
            sMsg = _T("桌號查詢錯誤, 無法設定預設桌號") & ":" & psDefTblNo & "/AreaNo:" & vAreaNo
            WriteLog(sMsg)
            GoTo ExitSub
        Else
            vTblName = vTable("TblName") & ""
        End If

        vAreaNoI = Val(vAreaNo)
        vTblNoI = Val(psDefTblNo)
        fmAP03.POSOrder(vAreaNoI, vTblNoI, vTblName, 0, "")

ExitSub:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_SetDefTable")
        Resume Next
    End Sub
    ''' <summary>
    ''' Most flags are uppercased after reading, so a lowercase y in a parameter still matches the
    ''' later = "Y" checks. A parameter that cannot be read falls back to the empty string or to the
    ''' default assigned in its branch.
    ''' </summary>
    Public Sub InitForm()

        Dim vValue As String
        On Error GoTo ErrHand
        Dim Tip As New ToolTip()
        Tip.SetToolTip(lblProgID, App.UpdateDate)
        Me.Text = ""
        Call initCaption(Me, gbUseCaptionFile)
        mvNoTblLock = goFC.Param("NoTblLock")

        If Not goFC.GetParamValue("TKAPID", mvTKAPID) Then
            mvTKAPID = ""
        Else
            mvTKAPID = UCase(mvTKAPID)
        End If
        If Not GetParamValue("OCARDTYPE", mvOCARDTYPE) Then
            mvOCARDTYPE = ""
        Else
            mvOCARDTYPE = UCase(mvOCARDTYPE)
        End If

        ' The base tile colors are &H hex strings, and TranlateColor converts each into mcColorST
        ' with AliceBlue as its second argument. mvColorS1 must be set before InitTSColor runs,
        ' because InitTSColor reuses it as the color for waits under the first threshold.
        msTblInfoFont = "Times New Roman"
        mvColorS0 = "&HFFFFC0"
        mvColorS1 = "&H80C0FF"
        mvColorS2 = "&HC0C0FF"
        mvColorS3 = "&HFF80FF"
        mvColorS4 = "&HFFFF"

        mcColorST(0) = TranlateColor(mvColorS0, System.Drawing.Color.AliceBlue)
        mcColorST(1) = TranlateColor(mvColorS1, System.Drawing.Color.AliceBlue)
        mcColorST(2) = TranlateColor(mvColorS2, System.Drawing.Color.AliceBlue)
        mcColorST(3) = TranlateColor(mvColorS3, System.Drawing.Color.AliceBlue)
        mcColorST(4) = TranlateColor(mvColorS4, System.Drawing.Color.AliceBlue)

        InitTSColor()
        ' The timer starts with a one-second tick, and ShowTbl turns it off while the selection
        ' dialog is open.
        Timer1.Interval = 1000
        Timer1.Enabled = True
        If Not goFC.GetParamValue("ShowMPOStatus", mvShowMPOStatus) Then
            mvShowMPOStatus = ""
        Else
            mvShowMPOStatus = UCase(mvShowMPOStatus)
        End If
        WriteLog("ShowMPOStatus: " & mvShowMPOStatus)
        If mvShowMPOStatus = "Y" Then
            cmdPOFinish.Visible = True
        Else
            cmdPOFinish.Visible = False
        End If
        If Not goFC.GetParamValue("UseKPortSrv", vValue) Then
            vValue = ""
        Else
            vValue = UCase(vValue)
        End If
        If vValue = "Y" Then
            cmdKPQuery.Visible = True
        End If

        ' TblShowBKPunch = Y hides the KP query button and shows the punch button instead,
        ' overriding the UseKPortSrv check above.
        If goFC.GetParamValue("TblShowBKPunch", msTblShowBKPunch) Then
            If msTblShowBKPunch = "Y" Then
                cmdKPQuery.Visible = False
                cmdBKPunch.Visible = True
            End If
        End If

        If Not goFC.GetParamValue("AutoRefreshTime", vValue) Then
            mvAutoRefreshTime = 20
        Else
            mvAutoRefreshTime = Convert.ToInt32(ValFS(vValue))
        End If

        ' Refresh times of 5 or less, including the 0 that a non-numeric value yields, fall back
        ' to 20.
        If mvAutoRefreshTime <= 5 Then mvAutoRefreshTime = 20

        If Not goFC.GetParamValue("ShowTableTime", msShowTableTime) Then
            msShowTableTime = ""
        Else
            msShowTableTime = UCase(msShowTableTime)
        End If

        If Not goFC.GetParamValue("NoCheckShipDate", msNoCheckShipDate) Then
            msNoCheckShipDate = ""
        End If

        If Not goFC.GetParamValue("ShowTableAmt", msShowTableAmt) Then
            msShowTableAmt = ""
        Else
            msShowTableAmt = UCase(msShowTableAmt)
        End If

        If Not goFC.GetParamValue("PrintOrderCopy", mvPrintOrderCopy) Then
            mvPrintOrderCopy = "N"
        Else
            mvPrintOrderCopy = UCase(mvPrintOrderCopy)
        End If

        If Not goFC.GetParamValue("PrintPackCopy", mvPrintPackCopy) Then
            mvPrintPackCopy = "N"
        Else
            mvPrintPackCopy = UCase(mvPrintPackCopy)
        End If
        ' The cash drawer type and port come from the local AP7/WS settings rather than from goFC
        ' parameters. When no port is set, the drawer button is hidden.
        mvCashDrawerType = GetSetting("AP7", "WS", "DrawerType")
        mvCashDrawerPort = GetSetting("AP7", "WS", "DrawerPort")
        If mvCashDrawerPort = "" Then
            cmdCashDrawer.Visible = False
        End If
        If Not goFC.GetParamValue("CashDrawerOpen", mvCashDrawerOpen) Then
            mvCashDrawerOpen = ""
        Else
            mvCashDrawerOpen = UCase(mvCashDrawerOpen)
        End If

        miTblInfoFontSize0 = 16
        miTblInfoFontSize1 = 12

        ' Font sizes default to 16 and 12 and are replaced only by parameter values above 5.
        If Not goFC.GetParamValue("TblFontSize_0", vValue) Then
            vValue = ""
        End If
        If ValFS(vValue) > 5 Then
            miTblInfoFontSize0 = Convert.ToInt32(ValFS(vValue))
        End If

        If Not goFC.GetParamValue("TblFontSize_1", vValue) Then
            vValue = ""
        End If
        If ValFS(vValue) > 5 Then
            miTblInfoFontSize1 = Convert.ToInt32(ValFS(vValue))
        End If

        lblDate.Text = gOPDate
        lblUserID.Text = gUserID

        ' SQLite databases add [S] to the program label, and any other database type tints the
        ' label light yellow instead.
        If goFC.Dscp = DBType.SQLite Then
            lblProgID.Text = lblProgID.Text & "[S]"
        Else
            lblProgID.BackColor = System.Drawing.Color.LightYellow
        End If
        SetBackStyle()
        ChkGrpRightCode()
ExitSub:
        On Error Resume Next
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_InitForm")
        Resume Next
    End Sub
    ''' <summary>
    ''' Starts the four band colors and thresholds at defaults of 60, 90, 120 and 150 minutes, then
    ''' lets the TSColor code entries Color1 to Color4 override them. miCheckTblTime counts how many
    ''' entries were found, not which ones. For example, finding only Color1 and Color3 gives level
    ''' 2, and getTableDisp2 then still uses miTSTime1 and miTSTime2.
    ''' </summary>
    Private Sub InitTSColor()
        '分色顯示等待時間
        Dim sMsg As String
        Dim vValue As String
        Dim vColor As String
        Dim i As Integer

        On Error GoTo ErrHand
        mvTSColor1 = "&H8080FF"
        mvTSColor2 = "&HFF80FF"
        mvTSColor3 = "&H8000FF"
        mvTSColor4 = "&H0000FF"
        miTSTime1 = 60
        miTSTime2 = 90
        miTSTime3 = 120
        miTSTime4 = 150
        miCheckTblTime = 0

        If Not bmADODB.GetCodeDscp("TSColor", "Color1", vColor, vValue) Then
            vColor = ""
            vValue = ""
        Else
            miCheckTblTime = miCheckTblTime + 1

        End If
        ' A code color replaces the default only when it starts with &, and a time only when it is
        ' above 0. A found entry with bad values still raises the level.
        If vColor <> "" And Mid(vColor, 1, 1) = "&" Then
            mvTSColor1 = vColor
        End If
        If ValFS(vValue) > 0 Then
            miTSTime1 = Convert.ToInt32(ValFS(vValue))
        End If

        If Not bmADODB.GetCodeDscp("TSColor", "Color2", vColor, vValue) Then
            vColor = ""
            vValue = ""
        Else
            miCheckTblTime = miCheckTblTime + 1
        End If
        If vColor <> "" And Mid(vColor, 1, 1) = "&" Then
            mvTSColor2 = vColor
        End If
        If ValFS(vValue) > 0 Then
            miTSTime2 = Convert.ToInt32(ValFS(vValue))
        End If

        If Not bmADODB.GetCodeDscp("TSColor", "Color3", vColor, vValue) Then
            vColor = ""
            vValue = ""
        Else
            miCheckTblTime = miCheckTblTime + 1
        End If
        If vColor <> "" And Mid(vColor, 1, 1) = "&" Then
            mvTSColor3 = vColor
        End If
        If ValFS(vValue) > 0 Then
            miTSTime3 = Convert.ToInt32(ValFS(vValue))
        End If

        If Not bmADODB.GetCodeDscp("TSColor", "Color4", vColor, vValue) Then
            vColor = ""
            vValue = ""
        Else
            miCheckTblTime = miCheckTblTime + 1
        End If
        If vColor <> "" And Mid(vColor, 1, 1) = "&" Then
            mvTSColor4 = vColor
        End If
        If ValFS(vValue) > 0 Then
            miTSTime4 = Convert.ToInt32(ValFS(vValue))
        End If

        ' When no TSColor entries exist, gvCheckTblTime supplies the thresholds as minutes
        ' separated by /. A single positive value gives one threshold, while several values set
        ' the level to their count and fill the thresholds in order. Example: 45/80/110 gives
        ' level 3 with thresholds 45, 80 and 110. A value of 0 or a non-numeric value is logged,
        ' and that threshold keeps its default.
        If miCheckTblTime <= 0 Then
            Dim aStr() As String
            aStr = Split(gvCheckTblTime, "/") '1,2,3,4
            Console.WriteLine(aStr(0))
            Select Case aStr.Length
                Case 0
                Case 1
                    If ValFS(aStr(0)) > 0 Then
                        miCheckTblTime = 1
                        miTSTime1 = Convert.ToInt32(ValFS(aStr(0)))
                    End If
                    '2,3,4,5
                Case Else
                    ' Values beyond the fourth still count toward the level but set no threshold.
                    miCheckTblTime = aStr.Length
                    For x As Integer = 0 To aStr.Length - 1
                        If ValFS(aStr(x)) <= 0 Then
                            WriteLog("CheckTblTime" & _T("參數設定錯誤") & gvCheckTblTime)
                        Else
                            Select Case x
                                Case 0
                                    miTSTime1 = Convert.ToInt32(ValFS(aStr(x)))
                                Case 1
                                    miTSTime2 = Convert.ToInt32(ValFS(aStr(x)))
                                Case 2
                                    miTSTime3 = Convert.ToInt32(ValFS(aStr(x)))
                                Case 3
                                    miTSTime4 = Convert.ToInt32(ValFS(aStr(x)))
                            End Select
                        End If
                    Next
            End Select

            Select Case gvCheckTblTime
                Case "TS4S"

            End Select
        End If


' Normal flow falls through to this point, so the color array is built on every call. mcTSColor(0)
' is the base mvColorS1, and entries 1 to 4 are the band colors.
ExitSub:
        On Error Resume Next
        mcTSColor(0) = TransLateColor(mvColorS1, System.Drawing.Color.AliceBlue)
        mcTSColor(1) = TransLateColor(mvTSColor1, System.Drawing.Color.AliceBlue)
        mcTSColor(2) = TransLateColor(mvTSColor2, System.Drawing.Color.AliceBlue)
        mcTSColor(3) = TransLateColor(mvTSColor3, System.Drawing.Color.AliceBlue)
        mcTSColor(4) = TransLateColor(mvTSColor4, System.Drawing.Color.AliceBlue)

        ' The logged count is the number of thresholds plus one, because n thresholds split the
        ' wait into n+1 bands.
        If miCheckTblTime > 0 Then
            sMsg = _T("桌況分時段變色顯示, 時段數: " & (miCheckTblTime + 1))
            WriteLog(sMsg)
        End If
        Exit Sub
ErrHand:
        ErrorProc(gPOSID & "_fmAP03_InitTSColor")
        Resume Next
    End Sub
    ''' <summary>
    ''' Opens the form modally in table-selection mode, with the remark checkbox hidden and the
    ''' refresh timer stopped. On OK, the chosen table's area, number and name are copied from
    ''' mSelectedTbl into the ByRef arguments and True is returned. On any other result, the
    ''' arguments are left untouched and False is returned.
    ''' </summary>
    Public Function ShowTbl(ByRef psAreaNo As String, ByRef psTblNo As String, ByRef psTblName As String) As Boolean
        On Error GoTo ErrHand
        ShowTbl = False
        msMODE = _T("選擇桌號")
        chkTblRemark.Visible = False
        Timer1.Enabled = False
        lblMode.Text = ""
        Me.Text = ""
        lblTitle.Text = msMODE
        If Me.ShowDialog() <> DialogResult.OK Then
            GoTo ExitSub
        Else
            psTblName = mSelectedTbl.TblName
            psAreaNo = mSelectedTbl.AreaNo
            psTblNo = mSelectedTbl.TblNo
        End If
        ShowTbl = True
ExitSub:
        On Error Resume Next
        Exit Function
ErrHand:
        ErrorProc(gPOSID & "_ShowTbl")
        Resume Next
    End Function
End Class
