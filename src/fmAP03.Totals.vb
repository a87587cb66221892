' Totals the lines of the order grid fgTmp, shows the amount and a quantity count on the form, and
' sends the selected line and the running total to the configured customer display. It also looks
' up a scanned or typed code in MENUITEM and passes the matching item to AddOrderTmp, and tests
' whether the current day and time fall inside an item's orderable window. CalcTotal reads fgTmp
' columns by number: 1 is the name, 3 the quantity, 4 the line amount, 5 the unit price and 7 a
' type code. Each routine logs errors through bmBase.ErrorProc and then resumes at the next
' statement.
Imports ADODB
Imports C1.Win.C1FlexGrid.Classic
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Text
Imports System.Security.Cryptography

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    '20090421.1 顯示數量
    Private Sub CalcTotal()
        Dim iCnt As Integer
        Dim fAmt As Decimal
        Dim vItemPrice As Decimal
        Dim fFd As Decimal, fRt As Decimal
        Dim vMsg As String, vMsg1 As String, vMsg2 As String
        Dim vLine As String
        Dim vItem As String, vPrice As String, vQty As String, vUPD As String
        Dim iRow As Integer
        Dim vCnt As Object, vModeAmt As Object

        On Error GoTo ErrProc

        fAmt = 0
        fFd = 0
        fRt = 0
        vItemPrice = 0

        ' Row 0 is the grid header, so data rows start at 1. Column 4 is added to the total, and
        ' column 5 is read as the unit price.
        For iCnt = 1 To fgTmp.Rows - 1
            fAmt += bmBase.ValFS(fgTmp.Item(iCnt, 4))
            vItemPrice = bmBase.ValFS(fgTmp.Item(iCnt, 5))

            ' A row with a negative unit price adds to fRt, and any other row adds to fFd.
            If vItemPrice < 0 Then fRt += bmBase.ValFS(fgTmp.Item(iCnt, 4)) Else fFd += bmBase.ValFS(fgTmp.Item(iCnt, 4))

            ' vModeAmt counts the quantities of rows whose unit price is not negative. Rows typed
            ' S1, SN, SD, A1, T1 or LI are left out. vModeAmt starts as Nothing, and late-bound
            ' addition treats that as zero.
            If mvCountItem = "Y" Then
                Select Case fgTmp.Item(iCnt, 7)
                    Case "HC"       '升級
                        vCnt = vCnt + Val(fgTmp.Item(iCnt, 3))
                        If Val(fgTmp.Item(iCnt, 5)) >= 0 Then
                            vModeAmt = vModeAmt + Val(fgTmp.Item(iCnt, 3))
                        End If

                    Case "S1", "SN", "SD"       '鍋底*1, N字頭, D字頭

                    Case "S2", "SX"     'S2 or SX
                        If Val(fgTmp.Item(iCnt, 5)) >= 0 Then
                            vModeAmt = vModeAmt + Val(fgTmp.Item(iCnt, 3))
                        End If

                    Case "A1", "T1", "LI"       'A1, T1, LI

                    Case Else
                        If bmBase.ValFS(fgTmp.Item(iCnt, 5)) >= 0 Then
                            vModeAmt = vModeAmt + bmBase.ValFS(fgTmp.Item(iCnt, 3))
                        End If

                End Select
            End If
        Next iCnt

        ' The total goes through bmBK3.TrimAmtFS before it is stored or shown.
        fAmt = bmBK3.TrimAmtFS(fAmt)

        ' The Tag holds the numeric amount, and the Text holds the formatted string.
        lblOrderAmt.Tag = fAmt
        lblSubTotal.Text = VB.Format(fAmt, bmBase.gAmtFmt)
        lblOrderAmt.Text = VB.Format(fAmt, bmBase.gAmtFmt)

        'Display vModeAmt at lblMsg
        If vModeAmt > 0 Then
            ' The average price is the integer part of amount divided by count. For example, 350
            ' over 3 items shows 116.
            lblMsg.Text = _T("數量", "") & ": " & vModeAmt & "  (" & _T("均價", "") & ":" & VB.Int(fAmt / vModeAmt) & ")"
            lblMode.Text = _T("數量", "") & ": " & vModeAmt
        End If
        ' A grid with only the header row has no lines. The messages and the screen display are
        ' cleared, and mvPO_PICK and fvPO_UBNo are reset.
        If fgTmp.Rows <= 1 Then
            lblMsg.Text = ""
            lblMode.Text = ""
            If bmBK3.gvCDType = "SCREEN" Then fmCustDisp.ShowMsg("", "", "")
            mvPO_PICK = ""
            fvPO_UBNo = ""
        Else
            ' The display is driven only when a port is configured. The text is laid out
            ' differently for each device type.
            If bmBK3.gvCDPort <> "" Then
                vMsg = ""
                vMsg1 = bmADODB.IDMsg("Total", "", "", "") & ": "
                ' Without a selected data row, vMsg stays empty and only the "Total" label reaches
                ' the device.
                If fgTmp.Row > 0 Then
                    vQty = fgTmp.Item(fgTmp.Row, 3)
                    vPrice = fgTmp.Item(fgTmp.Row, 4)
                    vItem = fgTmp.Item(fgTmp.Row, 5)
                    Select Case bmBK3.gvCDType
                        Case "SCREEN"
                            vMsg = bmBase.LeftFS(fgTmp.Item(fgTmp.Row, 1), 12) & " X" & vQty & " = " & vPrice
                            vMsg1 = vMsg1 & lblOrderAmt.Text
                            fmCustDisp.ShowMsg(vMsg, vMsg1, vMsg2)

                        Case "WD304"
                            vMsg = bmBase.LeftFS(fgTmp.Item(fgTmp.Row, 1), FGTMP_ItemNote) & " X" & vQty & " = " & vPrice
                            vMsg1 = vMsg1 & lblOrderAmt.Text

                        Case "CD7110"
                            vMsg = "Qx" & vQty & " =" & vPrice
                            vMsg1 = vMsg1 & lblOrderAmt.Text

                        Case "PD7220"
                            vMsg = vItem & "x" & vQty & "=" & vPrice
                            vMsg1 = vMsg1 & lblOrderAmt.Text

                        Case "LED8N"
                            vMsg = vItem
                            vMsg1 = bmBase._T("單價", "")

                        Case Else
                            vMsg = vItem & " X " & vQty & "  = " & vPrice
                            vMsg1 = vMsg1 & lblOrderAmt.Text

                    End Select
                End If
                ' DispCD is called here for every device type, including SCREEN, which was already
                ' sent its lines through ShowMsg above.
                Call bmBase.DispCD(bmBK3.gvCDType, bmBK3.gvCDPort, vMsg, vMsg1, "")
            End If
            If bmBK3.gvCDType = "SCREEN" Then
                ' Takes the newest two rows, newest first. The newest fills vMsg1 and the older
                ' row then fills vMsg.
                vMsg = ""
                vMsg1 = ""
                ' The loop walks down from the last two grid rows, and index 0 is skipped as the
                ' header. With 3 rows, row 2 fills vMsg1 and row 1 fills vMsg. With 2 rows, only
                ' row 1 fills vMsg1.
                For iRow = fgTmp.Rows - 1 To fgTmp.Rows - 2 Step -1
                    vQty = fgTmp.Item(iRow, 3)
                    vPrice = fgTmp.Item(iRow, 4)
                    vUPD = fgTmp.Item(iRow, 5)
                    vItem = fgTmp.Item(iRow, 1)
                    vLine = ""
                    If iRow > 0 Then
                        vLine = Format(iRow, "00") & ". " & vItem & " -> " & vUPD & _T("元 x ", "") & vQty & "  = " & vPrice
                        If vMsg1 = "" Then
                            vMsg1 = vLine
                        Else
                            vMsg = vLine
                        End If
                    End If
                Next iRow
                If fgTmp.Rows > 1 Then
                    vMsg2 = _T("合計: ", "") & lblSubTotal.Text
                End If
                ' With only one line, that line moves up into vMsg, so it appears first and the
                ' second line is empty.
                If vMsg = "" Then
                    vMsg = vMsg1
                    vMsg1 = ""
                End If
                fmCustDisp.ShowMsg(vMsg, vMsg1, vMsg2)
            End If
        End If

' Focus is returned to the grid on every exit path.
ExitProc:
        On Error Resume Next
        fgTmp.Focus()
        Exit Sub

ErrProc:
        Call bmBase.ErrorProc(bmBK3.gPOSID & "_CalcTotal")
        ' Resume Next continues after the failing statement, so an error does not stop the
        ' remaining display updates.
        Resume Next
    End Sub

    Private Sub AddOrderByCode(ByVal psItemCode As String)
        Dim oRs As FitsRS
        Dim vItemCode As String
        Dim sMsg As String
        Dim sTypeNo As String
        Dim sItemName As String

        On Error GoTo ErrProc

        ' For GARBEVIA, the barcode must be at least 23 characters long, and its first 6
        ' characters are the item code. For every other app, the whole input is the code.
        Select Case bmBK3.gvCustApp     '20081204 Patch
            Case "GARBEVIA"
                If VB.Len(psItemCode) < 23 Then
                    sMsg = "條碼格式錯誤. 需23碼以上"
                    Call bmBase.DisplblMsg(lblMsg, sMsg, 0)
                    GoTo ExitProc
                End If
                vItemCode = VB.Mid(psItemCode, 1, 6)
            Case Else
                vItemCode = psItemCode
        End Select

        ' The code is quoted through QuotStr before it is placed in the SQL text.
        goFC.SQL = "SELECT i.*  From MENUITEM i " & " WHERE i.ItemCode = " & QuotStr(vItemCode, False)
        oRs = goFC.Execute("", 0)

        If oRs.EOF Then
            sMsg = _T("找不到對應品項", "") & vbCrLf & _T("代碼", "") & ":" & vItemCode
            frmMsg.ShowMsg(sMsg, "", False)
        Else
            sTypeNo = oRs.Item("TypeNo")        '20080918
            sItemName = oRs.Item("ItemName")

            ' The full original code is passed on, not the trimmed item code. The text TypeNo is
            ' converted to a number with Val.
            Call AddOrderTmp(Val(sTypeNo), sItemName, psItemCode)    '05水果..: 05, 水果件數.., 3800xxxxxxxxxxx
        End If

ExitProc:
        On Error Resume Next
        Exit Sub

ErrProc:
        Call bmBase.ErrorProc(bmBK3.gPOSID & "_AddOrderByCode")
        Resume Next
    End Sub

    ''' <summary>
    ''' Two formats are accepted. One is "[DC] days from~to", with a digit list of weekdays and an
    ''' optional time range. The other is a list of 9-character "hhmm~hhmm" windows. The function
    ''' returns True when ordering is allowed. It returns False after showing a message, or when the
    ''' user declines the prompt.
    ''' </summary>
    Public Function OrderTimeCheck(ByVal psAvailTime As String)
        Dim bTemp As Boolean
        Dim vTimes() As String
        Dim iLoop As Object
        Dim vFr As String, vTo As String
        '[DC] 1,3,5 11:30~20:00
        Dim vOpDay As String
        Dim vWeekDay As String
        Dim vNowTime As String
        Dim sMsg As String
        Dim vAns As String

        On Error GoTo ErrProc

        OrderTimeCheck = False
        sMsg = ""
        vAns = ""
        If bmBase.LeftFS(psAvailTime, 4) = "[DC]" Then
            vTimes = Split(Trim(VB.Mid(psAvailTime, 5)), " ")
            vOpDay = vTimes(0)
            ' Monday counts as 1 through Sunday as 7, taken from the business date gOPDate rather
            ' than the clock. The day passes if its digit appears in the day list.
            vWeekDay = VB.Weekday(CDate(bmBK3.gOPDate), FirstDayOfWeek.Monday)
            ' The day check is a plain substring test. "1,3,5" passes on a Wednesday (3) and fails
            ' on a Tuesday (2).
            bTemp = (InStr(1, vOpDay, vWeekDay) > 0)
            ' Without a time part, only the day check decides.
            If bTemp And UBound(vTimes) >= 1 Then
                vNowTime = bmBase.FormatFS(Now(), "hhmm")
                ' Removing the colons turns "11:30~20:00" into "1130~2000". Both ends are then
                ' compared as 4-digit strings, which orders them like times.
                vTimes = Split(Replace(vTimes(1), ":", ""), "~")
                vFr = vTimes(0)
                vTo = vTimes(UBound(vTimes))
                ' When from is earlier than to, the window is inclusive on both ends. Otherwise it
                ' wraps past midnight. For "2200~0200" at 0100, 0100 is not after 0200, so it is
                ' inside the window.
                If vFr < vTo Then
                    bTemp = Not (vNowTime < vFr Or vNowTime > vTo)
                Else
                    bTemp = Not (vNowTime < vFr And vNowTime > vTo)
                End If
            End If
            ' For RENRAZO, an out-of-window order can still go ahead if the user confirms. Other
            ' apps only show the allowed range.
            If bTemp = False Then
                If bmBK3.gvCustApp = "RENRAZO" Then        '20110923 P1.1 暫時慢初期階段給, 要求讓行政可加點
                    sMsg = "超過可點時間或日期, 是否要繼續 ?"
                    If frmSure.ShowMsg(sMsg, "", True) = False Then
                        GoTo ExitProc
                    Else
                        OrderTimeCheck = True
                    End If
                Else
                    sMsg = "本品項可點日期:" & psAvailTime & vbCrLf & "請檢查設定."
                    frmMsg.ShowMsg(sMsg, "", False)
                End If
            Else
                OrderTimeCheck = True
            End If
        Else
            'OPTIONITEM.availTime
            If VB.InStr(1, psAvailTime, "/", CompareMethod.Text) > 1 Then
                vTimes = Split(psAvailTime, "/")
            Else
                vTimes = Split(psAvailTime, ",")
            End If
            vNowTime = bmBase.FormatFS(Now(), "hhmm")
            bTemp = False
            For iLoop = 0 To UBound(vTimes)
                ' An entry that is not exactly 9 characters is reported and skipped, and the loop
                ' goes on to the next entry.
                If VB.Len(vTimes(iLoop)) <> 9 Then
                    sMsg = bmBase._T("可點時間設定錯誤:", "") & vTimes(iLoop)
                    frmMsg.ShowMsg(sMsg, "", False)
                Else
                    ' The first and last 4 characters are the start and end. The middle character
                    ' is not checked.
                    vFr = bmBase.LeftFS(vTimes(iLoop), 4)
                    vTo = bmBase.RightFS(vTimes(iLoop), 4)
                    If vFr < vTo Then
                        If vNowTime < vFr Or vNowTime > vTo Then
                        Else
                            ' The first window that contains the current time allows the order.
                            bTemp = True
                            Exit For
                        End If
                    Else
                        If vNowTime < vFr And vNowTime > vTo Then
                        Else
                            bTemp = True
                            Exit For
                        End If
                    End If
                End If
            Next iLoop
            If bTemp = False Then
                If bmBK3.gvCustApp = "RENRAZO" Then        '20110923 P1.1 暫時慢初期階段給, 要求讓行政可加點
                    sMsg = "超過可點時間或日期, 是否要繼續 ?"
                    If frmSure.ShowMsg(sMsg, "", True) = False Then
                        GoTo ExitProc
                    Else
                        OrderTimeCheck = True
                    End If
                Else
                    sMsg = _T("本品項可點時段:", "") & psAvailTime & vbCrLf & _T("請檢查時間", "")
                    frmMsg.ShowMsg(sMsg, "", False)
                End If
            Else
                OrderTimeCheck = True
            End If
        End If

ExitProc:
        On Error Resume Next
        Exit Function

ErrProc:
        Call bmBase.ErrorProc(bmBK3.gPOSID & "_OrderTimeCheck")
        Resume Next
    End Function
End Class
