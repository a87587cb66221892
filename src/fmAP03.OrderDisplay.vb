' Loads one open order into the form's fgTmp grid and header controls, and computes the service
' charge, the minimum-spend top-up and the menu button row counts. DispOrderI reads the header
' from ORDERH and the lines from ORDERI, adds each line through AddFgTmp, and then calls
' CalcTotal. CheckMinAmt reads grid columns 4, 5 and 7 from those rows and may append one top-up
' row before calling CalcTotal again. CalcService works from lblOrderAmt.Tag, so that tag must be
' filled before it runs. Every routine sends errors to ErrorProc and then uses Resume Next, so a
' failing statement is skipped and the routine carries on.
Imports AP03.bmModule
Imports AP03.bmBase
Imports ADODB

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Private Const FGTMP_MenuRemark As Integer = 12
    Private Const FGTMP_Price3 As Integer = 18
    Private Const FGTMP_PromoFlag As Integer = 24

    '---------------------------------------------------------------
    '顯示點單內容
    '---------------------------------------------------------------
    Public Sub DispOrderI(ByVal pvOrderPID As String)

        Dim rsOrderH As FitsRS
        Dim rsOrderI As FitsRS
        Dim i As Integer
        Dim vMsgText As String
        Dim vCheckNo As String
        Dim vInvoBuyNo As String
        Dim vCustTotal As Integer
        Dim vTableTime As String
        Dim vRemark As Object
        Dim vVipNo As String
        Dim udtItem As OrderItem
        Dim vAmt As Decimal
        Dim vUptAmt As Decimal
        Dim vTaxRate As Decimal
        Dim vTaxAmt As Decimal
        Dim vItemDelMark As String
        Dim vDiscType As String
        Dim vFixPrice As String
        ' With Resume Next in the handler, a bad field or a failed query leaves whatever was
        ' already set on the form and moves on to the next statement.
        On Error GoTo ErrorHandler

        mvPO_PICK = ""
        udtItem = New OrderItem

        ' The header query reads the order ID back from cmdTbl.Text, so this assignment has to
        ' come first.
        cmdTbl.Text = pvOrderPID

        vSQL = "Select * From ORDERH"
        vSQL = vSQL & " WHERE OrderPID = " & QuotStr(cmdTbl.Text, False)
        vSQL = vSQL & "   AND OPDate is NULL"

        rsOrderH = goFC.Execute(vSQL, 0)
        ' If no open header is found, only a message is shown. fgTmp is not cleared, because the
        ' reset happens only in the Else branch.
        If rsOrderH.EOF Then
            vMsgText = _T("無法讀取點單資料:", "") & cmdTbl.Text
            DisplblMsg(lblMsg, vMsgText, 0)
        Else
            vCustTotal = ValFS(rsOrderH.Item("CustTotal") & "")
            vTableTime = Format(rsOrderH.Item("FileDate") & "", "HH:mm")

            vRemark = rsOrderH.Item("Remark") & ""
            ' A remark such as "CN:A123" puts "A123" into lblVipNo. Any other non-empty remark is
            ' shown as a message instead.
            If Mid(vRemark, 1, 3) = "CN:" Then
                lblVipNo.Text = Mid(vRemark, 4)
            ElseIf LeftFS(vRemark, 1) <> "" Then
                vMsgText = vRemark
                DisplblMsg(lblMsg, vMsgText, 0)
            End If

            vCheckNo = rsOrderH.Item("CheckNo") & ""
            ' Only a CheckNo longer than 6 characters triggers the OCHECK lookup. A shorter value
            ' leaves cmdCheck.Tag unchanged.
            If Len(vCheckNo) > 6 Then
                cmdCheck.Tag = vCheckNo
                vMsgText = "帳單號碼: " & vCheckNo
                lblMsg.Text = vMsgText
                vSQL = "Select * From OCHECK Where CheckNo = " & QuotStr(vCheckNo, False)
                ' This reuses the rsOrderI variable, which is overwritten later by the item query.
                rsOrderI = goFC.Execute(vSQL, 0)

                If Not rsOrderI.EOF Then
                    'Invoice Buy No
                    vVipNo = rsOrderI.Item("VipNo") & ""
                    vInvoBuyNo = rsOrderI.Item("CustNo") & ""

                    'Table Msg
                    lblVipNo.Text = vVipNo
                    ' The buyer number is shown only when it is exactly 8 characters long.
                    ' Otherwise lblInvBNo keeps its earlier text, while lblVipNo is always
                    ' replaced by the OCHECK VipNo.
                    If vInvoBuyNo.Length = 8 Then
                        lblInvBNo.Text = vInvoBuyNo
                    End If
                End If
            End If

            '開帳單時間
            mvTblEnterTime = FormatFS(rsOrderH.Item("FileDate") & "", "HH:mm")

            '客數
            cmdCustTotal.Tag = vCustTotal
            ' With zero customers, the four per-category counts are reset rather than read from
            ' the header.
            If vCustTotal = 0 Then
                cmdCustTotal.Text = _T("客數", "")
                mvCustCount01 = 0
                mvCustCount02 = 0
                mvCustCount03 = 0
                mvCustCount04 = 0
            Else
                cmdCustTotal.Text = vCustTotal & _T("人", "")
                mvCustCount01 = ValFS(rsOrderH.Item("CustCount01") & "")
                mvCustCount02 = ValFS(rsOrderH.Item("CustCount02") & "")
                mvCustCount03 = ValFS(rsOrderH.Item("CustCount03") & "")
                mvCustCount04 = ValFS(rsOrderH.Item("CustCount04") & "")
            End If

            ' Resets the grid to its header row only, so the loop below rebuilds every line.
            fgTmp.Rows = 1

            vSQL = "SELECT * FROM ORDERI"
            vSQL = vSQL & " WHERE  OPDate is NULL "
            vSQL = vSQL & "   AND ORDERPID = " & QuotStr(pvOrderPID, False)
            ' Rows with negative quantity and S3 items are left out. Sorting by RNo keeps the grid
            ' in entry order.
            vSQL = vSQL & "   And Qty >= 0 "
            vSQL = vSQL & "   And ItemType <> 'S3' "
            vSQL = vSQL & " ORDER BY RNo "
            rsOrderI = goFC.Execute(vSQL, 0)

            '點單資料
            vAmt = 0
            vUptAmt = 0
            vTaxRate = 0
            vTaxAmt = 0
            Do Until rsOrderI.EOF
                vDiscType = ""

                'Order Detl
                udtItem.ListNo = rsOrderI.Item("ListNo")
                udtItem.ItemName = rsOrderI.Item("ItemName")
                udtItem.TypeNo = rsOrderI.Item("TypeNo")
                udtItem.ItemCode = rsOrderI.Item("ItemCode")
                udtItem.KPType = rsOrderI.Item("RefKPtype")
                udtItem.ItemType = rsOrderI.Item("ItemType")
                udtItem.DelMark = rsOrderI.Item("DelMark")

                udtItem.Price = rsOrderI.Item("Price")
                udtItem.PriceCap = rsOrderI.Item("PriceCap")
                udtItem.PriceType = rsOrderI.Item("PriceType")
                udtItem.Qty = ValFS(rsOrderI.Item("Qty"))
                udtItem.Amt = rsOrderI.Item("Amt")
                udtItem.ServType = rsOrderI.Item("ServType")
                udtItem.RNo = rsOrderI.Item("RNo")
                udtItem.ItemNote = rsOrderI.Item("Remark")
                udtItem.RowData = ""
                ' An "開桌" line entered by "InLine" with a note overrides lblVipNo with that note.
                If udtItem.ItemName = "開桌" Then
                    udtItem.OrderUserID = rsOrderI.Item("OrderUserID")
                    If udtItem.OrderUserID = "InLine" And udtItem.ItemNote <> "" Then lblVipNo.Text = udtItem.ItemNote
                End If

                ' S2 and SX lines take CtrlFlag from the StoreID column. The S3 case cannot match
                ' here because the query excludes S3. Every other line gets CtrlFlag and Remark
                ' from getItemInfo.
                Select Case udtItem.ItemType
                    Case "S2", "S3", "SX"
                        udtItem.CtrlFlag = rsOrderI.Item("StoreID")
                    Case Else
                        getItemInfo(udtItem.TypeNo, udtItem.ItemName, udtItem.CtrlFlag, udtItem.Remark)
                End Select

                Select Case LeftFS(udtItem.CtrlFlag, 2)
                    Case "TK", "TM", "P+", "P-", "TS", "TU" '無刪除鈕
                        udtItem.RowData = "LK"
                End Select

                AddFgTmp(udtItem, 0)
                ' Each row is hidden when its column 3 evaluates to 0. A row is also hidden when
                ' its price and amount are both 0 and its name ends in "..", for example "Soup..".
                If ValFS(fgTmp(fgTmp.Rows - 1, 3)) = 0 Then
                    fgTmp.RowHidden(fgTmp.Rows - 1) = True
                ElseIf udtItem.Price = 0 Then
                    If udtItem.Amt = 0 And RightFS(udtItem.ItemName, 2) = ".." Then
                        fgTmp.RowHidden(fgTmp.Rows - 1) = True
                    End If
                End If

                rsOrderI.MoveNext()
            Loop

            DoEvents()

            ' Stores the number of data rows loaded, hidden rows included. For example, 5 lines
            ' give Rows 6 and Tag 5.
            fgTmp.Tag = fgTmp.Rows - 1

            'Calc Total
            CalcTotal()

            fgTmp.Row = 0
        End If
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_fmAP03_DispOrderI")
        Resume Next
    End Sub

    '---------------------------------------------------------------
    '計算服務費
    '---------------------------------------------------------------
    Private Sub CalcService(ByVal pdNoServiceAmt As Decimal)
        Dim msTableCodeType As String
        Dim msMsgText1 As String
        Dim mvNoServiceAmt As Decimal
        Dim vOrderAmt As Decimal
        Dim vService As Decimal

        On Error GoTo ErrorHandler

        msTableCodeType = ""
        msMsgText1 = ""
        vService = 0
        mvNoServiceAmt = pdNoServiceAmt
        vOrderAmt = lblOrderAmt.Tag

        '先看 Parameter Table 才會秀出此項階層
        If msCalcService = "Y" Then
            If RightFS(msTblName, 2) = "+S" Then
                ' If the order amount is 1000, the exempt amount is 200 and mvServiceRate is "10",
                ' then 800*10/100+0.5 = 80.5, and Int gives 80. A "+S" table with msCalcService
                ' "Y" is charged double, giving 160.
                vService = Int((vOrderAmt - mvNoServiceAmt) * Val(mvServiceRate) * 2 / 100 + 0.5)
            Else
                vService = Int((vOrderAmt - mvNoServiceAmt) * Val(mvServiceRate) / 100 + 0.5)
            End If
        Else
            ' When msCalcService is not "Y", only "+S" tables are charged, and they pay the single
            ' rate.
            If RightFS(msTblName, 2) = "+S" Then
                vService = Int((vOrderAmt - mvNoServiceAmt) * Val(mvServiceRate) / 100 + 0.5)
            Else
                vService = 0
            End If
        End If

        ' For a BX table with gsTableService "Y", a fixed 15% replaces whatever was computed
        ' above.
        If gsTableService = "Y" Then
            Select Case uTblInfo.TblType
                Case "BX"
                    vService = Int(((vOrderAmt - mvNoServiceAmt) * 15) / 100 + 0.5)
            End Select
        End If

        lblService.Tag = vService

        ' A zero charge shows as a blank label instead of a formatted 0.
        If lblService.Tag = 0 Then
            lblService.Text = ""
        Else
            lblService.Text = FormatFS(lblService.Tag, gAmtFmt)
        End If
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_CalcService")
        Resume Next
    End Sub

    Private Function CheckMinAmt() As Boolean
        Dim orderRECs As FitsRS
        Dim msMsgText As String = ""
        Dim mvNoServiceAmt As Decimal
        Dim vBackPrice As Decimal
        Dim vOrderAmt As Decimal
        Dim RemainDiff As Decimal
        Dim DefAmt As Decimal
        Dim vPriceAmt As Decimal
        Dim iCustTotal As Integer
        Dim vTableCode As String
        Dim combineBackAmt As Decimal
        Dim vSkipCustMin As Boolean
        Dim udtItem As fmAP03.OrderItem
        On Error GoTo ErrorHandler

        ' Declining the top-up prompt exits with False. All other paths reach the True at the end.
        CheckMinAmt = False

        iCustTotal = ValFS(cmdCustTotal.Tag)
        RemainDiff = 0
        DefAmt = 0

        '計算不含稅額
        vPriceAmt = 0 '不含稅額
        vBackPrice = 0
        vTableCode = ""
        ' Sums column 4 over the grid rows, hidden rows included. A row is skipped when its column
        ' 7 is NI or NM, or when its column 5 is negative.
        For i As Integer = 1 To fgTmp.Rows - 1
            vTableCode = fgTmp(i, 7)
            DefAmt = ValFS(fgTmp(i, 5))
            vPriceAmt = ValFS(fgTmp(i, 4))

            Select Case vTableCode
                Case "NI", "NM"
                Case Else
                    If DefAmt < 0 Then Continue For
                    vBackPrice = vBackPrice + vPriceAmt
            End Select

        Next

        '抓訂金
        vSQL = "Select * From TBLINFO"
        vSQL = vSQL & " WHERE TblName = " & QuotStr(msTblName, False)
        combineBackAmt = 0
        orderRECs = goFC.Execute(vSQL, 0)
        If Not orderRECs.EOF Then
            ' The table's RoomPrice becomes the starting minimum when it is positive.
            combineBackAmt = ValFS(orderRECs.Item("RoomPrice") & "")
        End If

        If combineBackAmt > 0 Then
            'RemainDiff 看有沒有必要補低消
            RemainDiff = combineBackAmt
            msMsgText = _T("補包廂低消", "")
        End If

        vSkipCustMin = False
        If msMinAmtTimeB <> "" And mvTblEnterTime <> "" Then
            ' HH:mm strings compare correctly as text because they have a fixed width. A table
            ' opened strictly between "05:30" and msMinAmtTimeB skips the per-customer minimum.
            If mvTblEnterTime > "05:30" And mvTblEnterTime < msMinAmtTimeB Then vSkipCustMin = True
        End If

        If Not vSkipCustMin And miMinAmtCust > 0 Then
            If miMinAmtCust2 > 0 Then
                ' With 5 customers, 2 of them in mvCustCount02, and rates of 300 and 150, the
                ' minimum is 3*300 + 2*150 = 1200.
                vOrderAmt = (iCustTotal - mvCustCount02) * miMinAmtCust + mvCustCount02 * miMinAmtCust2
            Else
                vOrderAmt = iCustTotal * miMinAmtCust
            End If

            ' The larger of the room minimum and the per-customer minimum wins, and the message
            ' follows the winner.
            If vOrderAmt > 0 And vOrderAmt > RemainDiff Then
                RemainDiff = vOrderAmt
                msMsgText = _T("補個人低消", "")
            End If
        End If

        If RemainDiff > 0 And RemainDiff > vBackPrice Then

            ' With a minimum of 1200 and a counted spend of 900, the prompt offers a top-up of
            ' 300.
            DefAmt = RemainDiff - vBackPrice
            Dim msgTxt As String
            msgTxt = msMsgText & vbCrLf & _T("  原消費額:", "") & vBackPrice
            msgTxt = msgTxt & vbCrLf & _T(" 最低消費:", "") & RemainDiff
            msgTxt = msgTxt & vbCrLf & _T(" 是否要補差額:", "") & DefAmt
            If Not frmSure.ShowMsg(msgTxt, _T("是否要補低消", ""), True) Then Exit Function

            ' The top-up is a single NS line of type 111. It has Qty 1, its price and amount both
            ' equal the shortfall, and all three list prices are 0.01.
            udtItem = New OrderItem
            udtItem.ListNo = 1
            udtItem.ItemName = msMsgText
            udtItem.TypeNo = 111
            udtItem.ItemNote = _T("最低消費:", "") & RemainDiff

            udtItem.ItemCode = ""
            udtItem.CtrlFlag = ""
            udtItem.KPType = ""

            udtItem.ItemType = "NS"

            udtItem.Price1 = 0.01D
            udtItem.Price2 = 0.01D
            udtItem.Price3 = 0.01D

            udtItem.Price1Cap = ""
            udtItem.Price2Cap = ""
            udtItem.Price3Cap = ""
            udtItem.Price = DefAmt
            udtItem.PriceCap = ""
            udtItem.PriceType = "1"
            udtItem.Qty = 1
            udtItem.Amt = udtItem.Price

            AddFgTmp(udtItem, 0)

            ' Totals are recalculated so they include the new top-up row.
            CalcTotal()
        End If

        CheckMinAmt = True

        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_CheckMinAmt")
        Resume Next
    End Function

    Private Function SetTypeRow() As Integer
        Dim iTypeRowCount As Integer
        Dim CountType As Integer
        Dim strTypeRow As String
        Dim addSQL, strMenuID As String
        Dim typeRECs As FitsRS
        On Error GoTo ErrorHandler

        '設定menu 一行顯示幾個 type按鈕
        If goFC.GetParamValue("MenuTypeRow", strTypeRow) = False Then
            strTypeRow = ""
        Else
            strTypeRow = Trim(strTypeRow)
        End If

        iTypeRowCount = Val(strTypeRow)

        ' A MenuTypeRow value from 1 to 6 is used as it is. A missing or out-of-range value is
        ' derived from the number of menu types.
        If iTypeRowCount < 1 OrElse iTypeRowCount > 6 Then

            ' The value 5 stays as the result if the count query returns no row.
            SetTypeRow = 5

            '取得menu type 按鈕排法
            addSQL = ""
            addSQL = "Select Count(*) as TypeCount From MenuType"
            strMenuID = ""
            If goFC.GetParamValue("MenuID", strMenuID) = False Then
                strMenuID = ""
            Else
                strMenuID = UCase(Trim(strMenuID))
            End If

            ' Counts types with TypeNo below 900 whose remark is not 'X'. When MenuID is set
            ' (trimmed and uppercased), only types whose remark is empty or contains that ID are
            ' counted.
            addSQL = "SELECT Count(TypeName) as CountType FROM MENUTYPE"
            addSQL = addSQL & " WHERE TypeNo < 900 "
            addSQL = addSQL & " and remark <> 'X' "
            If strMenuID <> "" Then
                addSQL = addSQL & " and ( remark = '' or remark like " & QuotStr("%" & strMenuID & "%", False) & " ) "
            End If

            typeRECs = goFC.Execute(addSQL, 0)
            If Not typeRECs.EOF Then

                CountType = typeRECs.Item("CountType")

                ' For example, 20 types give 4 per row, 12 or fewer give 2, and more than 30 give
                ' 6.
                If CountType > 30 Then
                    SetTypeRow = 6
                ElseIf CountType > 24 Then
                    SetTypeRow = 5
                ElseIf CountType > 18 Then
                    SetTypeRow = 4
                ElseIf CountType > 12 Then
                    SetTypeRow = 3
                Else
                    SetTypeRow = 2
                End If

            End If
        Else
            SetTypeRow = iTypeRowCount
        End If

        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_SetTypeRow")
        Resume Next
    End Function

    Private Function SetNoteRow() As Integer
        Dim strNoteRow As String = ""
        On Error GoTo ErrorHandler

        ' A missing or blank MenuNoteRow gives 0. Otherwise the result is Val of the text, so "3x"
        ' gives 3 and "abc" gives 0, with no range check.
        SetNoteRow = 0
        If goFC.GetParamValue("MenuNoteRow", strNoteRow) = False Then
            strNoteRow = ""
        Else
            strNoteRow = Trim(strNoteRow)
        End If

        If strNoteRow = "" Then
            'Do nothing
        Else
            SetNoteRow = Val(strNoteRow)
        End If

        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_SetNoteRow")
        Resume Next
    End Function
End Class
