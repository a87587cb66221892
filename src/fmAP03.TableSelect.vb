' Runs table selection for the order form. It loops on the table picker until a normal table is
' chosen or an MPO order is matched to a real table through GetTable. It then shows the table, and
' based on the table name or group it collects phone-order customer data, a delivery time or a
' customer number, and redraws the area menu. Every exit, including errors, passes through
' ExitPro, which focuses fgTmp.
Option Explicit On
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    '訂單欄位
    '輸入時限
    '是否顯示MPO訂單
    '外送時間
    '會員卡號
    '客戶名稱
    '電話1
    '電話2
    '送貨地址
    '訂單備註
    '不檢查外賣日期

    '訂單傳送時間

    '點單方式

    '選桌
    Sub SelectTable()
        Dim lsMsg As String '訊息
        Dim lsCustNo As String '會員編號
        Dim lsSendTime As String '外送時間

        Dim loRS As FitsRS
        Dim lsMNo As String
        Dim lsTblNo As String

        On Error GoTo ErrHand

        '取得區域桌號
        Do While 1 > 0

            ' If the picker returns False, the sub leaves through ExitPro before the group, the
            ' table button or any customer field is updated.
            If fmTblInfo.ShowTbl(msAreaNo, msTblNo, msTblName) Then
            Else
                GoTo ExitPro
            End If

            '顯示未完成的外賣單
            If gsTableService <> "Y" And mvShowMPOStatus = "Y" Then
                ' Open take-out orders only switch cmdPOQuery on or off. When msNoCheckShipDate is
                ' "Y", orders with later ship dates count as well, otherwise only those shipped on
                ' gOPDate.
                vSQL = "Select OrderNo, Status, Amt, Remark  "
                vSQL = vSQL & " From PO_H"
                If msNoCheckShipDate = "Y" Then
                    vSQL = vSQL & " Where ShipDate >= " & goFC.QuotDate(gOPDate)
                Else
                    vSQL = vSQL & " Where ShipDate = " & goFC.QuotDate(gOPDate)
                End If
                vSQL = vSQL & "   And OrderType <> '1' "
                vSQL = vSQL & "   And OrderType <> 'HP' "
                vSQL = vSQL & "   And Status <> '已取貨' "
                vSQL = vSQL & "   And Status <> '已取消' "
                vSQL = vSQL & "   And Status <> '取消' "
                vSQL = vSQL & " Order By OrderNo "

                loRS = goFC.Execute(vSQL, 0)

                If Not loRS.EOF Then
                    '未完成的訂單顯示按鈕
                    cmdPOQuery.Visible = True
                Else
                    cmdPOQuery.Visible = False
                End If

            End If


            ' The MPO pseudo-table is swapped for a real table. If CheckMpoOrder fails, or no free
            ' table matches, control reaches CONTINUED and the picker opens again, so the loop
            ' ends only after a successful MPO load or a normal table choice.
            If gsTableService <> "Y" And msTblName = "MPO訂單" Then '店態非外賣店("Y")的話，設定開桌為mpo單的話

                lsMNo = ""
                lsTblNo = ""
                mvMPO_No = ""
                fgTmp.Rows = 1

                Dim loTI As TBLINFO

                'mpo單
                If Not CheckMpoOrder(lsMNo, lsTblNo) Then
                    GoTo CONTINUED
                End If

                ' The table number from CheckMpoOrder is passed as a table name, because GetTable
                ' matches on tblname.
                loTI = GetTable(lsTblNo)

                If loTI Is Nothing Then
                    frmMsg.ShowMsg(_T("無可用的桌子,無法帶入點單", ""), "", False)
                Else
                    msTblName = loTI.TblName
                    msAreaNo = loTI.AreaNo
                    msTblNo = loTI.TblNo

                    AddOrder_PO(lsMNo, "Y")

                    ' mvMPO_No is set only after AddOrder_PO has run, and it was cleared first, so
                    ' a failed attempt leaves it empty.
                    mvMPO_No = lsMNo

                    Exit Do
                End If
            Else
                Exit Do
            End If

CONTINUED:

        Loop

        ' This runs after the loop, so for an MPO order the group comes from the real table's name
        ' and area.
        mvTblGroup = SetTblGroup(msTblName, msAreaNo)  '(組別)

        cmdTbl.Text = msTblName '(桌號)

        ' Both branches open the same phone-customer form. Only gvCustApp "T2" copies its fields
        ' into the msPo* order fields, and both phone fields receive the same txtTel value.
        If msTblName = _T("外送+", "") Or msTblName = _T("來電+", "") Then
            '若係外送時, 輸入電話顯示表單
            '寫入VIP暱稱及會員編號

            If gvCustApp = "T2" Then
                If fmTelCust_T2.ShowForm(lsCustNo, lsSendTime) Then

                    lblVipNo.Text = lsCustNo
                    msOrderHSendTime = lsSendTime


                    With fmTelCust_T2
                        msPoShipTime = .txtSendTime.Text  '外送時間()
                        msPoVIPNo = .txtTel.Text  '會員卡號
                        msPoCustName = .txtCustName.Text  '客戶名稱
                        msPoTEL1 = .txtTel.Text '電話1()
                        msPoTEL2 = .txtTel.Text '電話2()
                        msPoShipAddr = .txtBillAddr2.Text  '送貨地址
                        msPoRemark = .txtRemark.Text
                    End With

                End If
            Else
                If fmTelCust_T2.ShowForm(lsCustNo, lsSendTime) Then

                    lblVipNo.Text = lsCustNo
                    msOrderHSendTime = lsSendTime

                End If
            End If

        Else
            ' The platform group needs no extra input.
            If mvTblGroup = _T("平台", "") Then
            ElseIf mvTblGroup = _T("外送", "") Then

                '輸入外送時間, 
                If msNoInputSendTime <> "Y" Then
                    lsSendTime = ""
                    If frmNumKey.ShowInput(lsSendTime, _T("請輸入外送時間", ""), "") Then
                        ' A time such as "18:30" (5 characters) is kept. A 9-character entry shows
                        ' a message and aborts the rest of the setup, although the table button
                        ' already shows the new table.
                        If Len(lsSendTime) > 8 Then
                            lsMsg = _T("資料太長(需小於8碼)", "")
                            frmMsg.ShowMsg(lsMsg, "", False)
                            GoTo ExitPro
                        End If

                        msOrderHSendTime = lsSendTime

                    Else
                        '未輸入外送時間
                        GoTo ExitPro
                    End If

                End If

                Select Case gvCustApp
                    Case "IXLATO"
                        '燒臘 -- 客戶可為空白


                    Case Else

                        '會員編號= 客戶名稱

                        vSQL = "Select * From Cust Where CustName = " & QuotStr(msTblName, False)
                        ' The table name is used as the customer name. A missing Cust row aborts
                        ' the setup, while a match puts its CustNo into lblVipNo.
                        loRS = goFC.Execute(vSQL, 0)
                        If loRS.EOF Then
                            lsMsg = msTblName & _T("未建檔(CUST)", "")
                            frmMsg.ShowMsg(lsMsg, "", False)
                            GoTo ExitPro
                        Else
                            lblVipNo.Text = loRS.Item("CustNo") & ""
                        End If

                End Select

            ElseIf msTblName = _T("支出", "") Then
                ' For the expense table both print options are turned off.
                chkPrintCheck.Checked = False
                chkPrintOrder.Checked = False
            End If

            '顯示區域菜單
            If mvDispMENUByArea = "Y" Then
                Dim lsTypeName As String
                DispMENUTYPE("")
                '增加顯示點單方式狀態視窗
                miTypeNo = ValFS(mTypeButtonList(0).Tag)

                lsTypeName = ""

                vSQL = "SELECT * FROM MENUTYPE"
                vSQL = vSQL & " WHERE TypeNo = " & miTypeNo

                loRS = goFC.Execute(vSQL, 0)

                If loRS.EOF = False Then
                    lsMNo = loRS.Item("Remark") & ""
                    ' Only a Remark starting with "&H" supplies the type name, and only the part
                    ' before "=>" is kept. For example "&H00FF00=>Drinks" gives "&H00FF00". Any
                    ' other Remark leaves the name empty.
                    If Mid(lsMNo, 1, 2) = "&H" Then
                        ' --顏色值的設定不可以超過 & H & HFFFFFF
                        lsTypeName = lsMNo

                        'Win7以後,修改者可增加類別編排=>說明
                        If InStr(lsMNo, "=>") > 0 Then
                            lsTypeName = Mid(lsMNo, 1, InStr(lsMNo, "=>") - 1)
                        Else
                            lsTypeName = lsMNo
                        End If
                    End If
                End If

                DispMenuItem(miTypeNo, lsTypeName, 1)  ''中文名稱為解決顯示問題,必須要茶片處理,因為VB  會把定義的顏色作為背景色.

                DispMenuNote(miTypeNo, "") '清空備註

            End If


            If gvCustApp = "IXLATO" Then
                '燒臘店採外送地址檔
                If ValFS(msAreaNo) >= 90 Then
                    cmdCustTotal.Text = "1" & _T("人", "")
                    cmdCustTotal.Tag = 1
                End If

            End If

            If gvCustApp = "CYT" Then
                lsMsg = "是否為家族卡?"
                ' Answering yes fills in a fixed VIP number, and answering no clears it.
                If frmSure.ShowMsg(lsMsg, "", True) Then
                    lblVipNo.Text = "VIP888"
                Else
                    lblVipNo.Text = ""
                End If

            End If

        End If

ExitPro:
        ' Errors are ignored from here on, so focusing fgTmp cannot start the error handler again.
        On Error Resume Next

        fgTmp.Focus()

        Exit Sub
ErrHand:
        ' After the error is reported, control jumps to the normal exit, so the Resume Next below
        ' is never reached.
        ErrorProc(gPOSID & "_ShowForm")
        GoTo ExitPro
        Resume Next
    End Sub

    '傳回儲入桌號的桌子資料
    Private Function GetTable(ByVal psTblName As String) As TBLINFO
        ' Returns Nothing for an empty name, for no matching row, or after an error is reported.
        ' Only rows with seqcount of 0 or less are matched, and if a name repeats, the first
        ' returned row is used.
        On Error GoTo ErrHand

        Dim loRS As FitsRS
        Dim loTI As TBLINFO

        GetTable = Nothing

        If psTblName = "" Then Exit Function

        '桌號有可能重複
        With goFC
            .SQL = "select * from tblinfo " _
                & " where tblname = " & QuotStr(psTblName, False) _
                & "   and seqcount <= 0 "
            loRS = .Execute("", 0)
        End With

        If loRS.EOF Then Exit Function
        loTI = New TBLINFO(loRS)

        GetTable = loTI

ExitPro:
        On Error Resume Next

        Exit Function
ErrHand:
        ErrorProc("GetTable")
        GoTo ExitPro
        Resume Next

    End Function

End Class
