' Handles the member lookup button on the table information form. It picks a lookup route from
' gvCustApp and then gvCustCheckType, and most routes end by showing a message that describes the
' member. Some routes send a request through bmCTK.ProcCTK and show the comma-separated reply, and
' one opens a dialog to query by number type. The default route reads the Cust table. A typed
' number is matched exactly, while an entry with a percent sign, or one that finds no match, is
' searched across name, phone and number columns and then picked from a list. The chosen row is
' then read in full and combined with visit totals from OCHECK. Every exit, including the error
' path, passes through MustLoop, which re-enables the form.
Imports ADODB

Partial Public Class fmTblInfo
    Inherits System.Windows.Forms.Form

    Private Sub cmdVIPNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdVIPNo.Click

        On Error GoTo ErrorHandler

        ' Shared by every Cust and OCHECK query below and replaced at each Execute call, so a
        ' row's fields must be read before the next query runs.
        Dim ar As FitsRS
        Dim lvErrMsg As String = ""
        Dim lvVIPNoI As String = ""
        Dim lvVIPNo As String = ""

        ' gvCustApp is checked first, and gvCustCheckType decides the route only when it is not
        ' TAIHU.
        Select Case gvCustApp

            Case "TAIHU"

                lvErrMsg = _T("請輸入會員編號", "")
                ' A False return from the number pad is treated as a cancel and goes straight to
                ' cleanup.
                If Not frmNumKey.ShowInput(lvVIPNo, lvErrMsg, "") Then GoTo MustLoop
                If Not TKPointQuery(lvVIPNo, 0, True) Then
                End If

            Case Else

                Dim ctkrs As bmCTK.UDT_CTK
                ctkrs = New bmCTK.UDT_CTK

                Select Case gvCustCheckType

                    Case "DRADAVEX" '匯流資訊 會員查詢

                        ' The dialog supplies both the number to query and its NumberType, and
                        ' both are passed to DRADAVEX_NVQuery only when the dialog was not
                        ' cancelled.
                        Dim ap As New fmHIQVIP
                        ap.ShowDialog()
                        If ap.DialogResult <> System.Windows.Forms.DialogResult.Cancel Then
                            If ap.NumberType = "O" Then
                            End If
                            Dim lvVIPNo2 As String = ""
                            Dim lvMemberNo As String
                            ' A failed query shows the queried number to the user and also writes
                            ' it to the log.
                            If Not DRADAVEX_NVQuery(ap.VIPNo, lvVIPNo2, ap.NumberType, lvMemberNo) Then
                                lvErrMsg = "查詢號碼 : " & ap.VIPNo & vbCrLf & vbCrLf
                                lvErrMsg = lvErrMsg & "查詢失敗" & vbCrLf
                                frmMsg.ShowMsg(lvErrMsg, "", False)
                                WriteLog("桌況會員查詢失敗" & ap.VIPNo)
                            End If
                        End If

                    Case "TFM"
                        lvErrMsg = _T("請輸入會員編號", "")
                        If Not frmNumKey.ShowInput(lvVIPNo, lvErrMsg, "") Then GoTo MustLoop
                        ' The form is disabled for the blocking ProcCTK call, and DoEvents lets it
                        ' repaint first. MustLoop re-enables it on every path, including this one.
                        Me.Enabled = False
                        DoEvents()
                        Dim lvCTKrs As bmCTK.UDT_CTK
                        lvCTKrs.TKAPID = "TF_M"
                        lvCTKrs.TxnType = "CUSTDATA"
                        lvCTKrs.CTK_Request = lvVIPNo
                        ' The TF_M request sends the typed number with the CUSTDATA transaction
                        ' type, and on success the service reply is in RMSG.
                        If Not bmCTK.ProcCTK(lvCTKrs, False) Then
                            frmSure.ShowMsg(lvCTKrs.ErrorMsg, "", True)
                            lvErrMsg = "無法連線檢查會員資料, 是否使用此編號?"
                            If Not frmSure.ShowMsg(lvErrMsg, "", True) Then
                            End If
                        Else
                            Dim arData() As String
                            ' For example, a reply of "A1,50" splits into two fields, and both are
                            ' shown. A reply without a comma shows only the first field, because
                            ' the UBound check guards arData(1).
                            arData = Split(lvCTKrs.RMSG, ",")
                            lvErrMsg = _T("會員:", "") & arData(0)
                            If UBound(arData) > 0 Then
                                WriteLog("ar(1):" & arData(1))
                                lvErrMsg = lvErrMsg & _T(", 點數:", "") & arData(1)
                            End If
                            frmMsg.ShowMsg(lvErrMsg, "", False)
                        End If

                    '20121205 by ocbs_custno not empty
                    Case Else
                        ' For OCBS, the member number comes from a USERDATA request with an empty
                        ' payload. If that request fails, the user types a phone number instead.
                        If mvTKAPID = "OCBS" Then
                            Dim lvCTKrs As bmCTK.UDT_CTK
                            lvCTKrs.TKAPID = mvTKAPID
                            lvCTKrs.TxnType = "USERDATA"
                            lvCTKrs.CTK_Request = ""
                            If Not bmCTK.ProcCTK(lvCTKrs, False) Then
                                lvErrMsg = lvCTKrs.ErrorMsg & vbCrLf & _T("請手動輸入會員手機號碼", "")
                                frmMsg.ShowMsg(lvErrMsg, "", False)
                                If Not frmNumKey.ShowInput(lvVIPNoI, "", "") Then
                                Else
                                    lvVIPNo = lvVIPNoI
                                End If
                            Else
                                lvVIPNo = lvCTKrs.RMSG
                            End If
                            ' Exit Select leaves only the gvCustCheckType Select, so the OCBS
                            ' number is neither looked up in Cust nor displayed before cleanup
                            ' runs.
                            Exit Select '20130327 fix bug
                        End If

                        lvErrMsg = _T("請輸入會員編號. (或 %查詢條件% ) ", "")
                        ' Comparison binds tighter than Not, so this branch runs only when
                        ' ShowInput returns True.
                        If Not frmANumKey.ShowInput(lvVIPNoI, "") = False Then
                            ' An entry containing a percent sign is kept only in lvVIPNoI as
                            ' search text, and lvVIPNo stays empty until a row is picked.
                            If InStr(lvVIPNoI, "%") < 1 Then
                                lvVIPNo = lvVIPNoI
                            End If
                            ' An empty entry ends the lookup without querying anything.
                            If lvVIPNoI = "" Then
                                GoTo MustLoop
                            Else
                                ' OCBS2 sends a remote VIPQUERY with the OCBS application ID
                                ' instead of reading Cust, and then leaves the Select.
                                If mvTKAPID = "OCBS2" Then
                                    '20120604
                                    Dim lvCTKRs As bmCTK.UDT_CTK
                                    lvCTKRs.TKAPID = "OCBS"
                                    lvCTKRs.TxnType = "VIPQUERY"
                                    lvCTKRs.CTK_Request = lvVIPNo
                                    ' When a card type is configured, the request becomes
                                    ' "number,cardtype"; otherwise it is the number alone.
                                    If mvOCARDTYPE <> "" Then
                                        lvCTKRs.CTK_Request = lvCTKRs.CTK_Request & "," & mvOCARDTYPE
                                    End If
                                    If Not bmCTK.ProcCTK(lvCTKRs, False) Then
                                        lvErrMsg = lvCTKRs.ErrorMsg
                                        frmMsg.ShowMsg(lvErrMsg, "", False)
                                    Else
                                        Dim arVIP() As String
                                        ' The reply is split on commas. A reply without a comma
                                        ' makes arVIP(1) raise an error, which is handled at
                                        ' ErrorHandler.
                                        arVIP = Split(lvCTKRs.RMSG, ",")
                                        lvErrMsg = "會員查詢OK" & vbCrLf
                                        lvErrMsg = lvErrMsg & "會員姓名 : " & arVIP(0) & vbCrLf
                                        lvErrMsg = lvErrMsg & "剩餘點數 : " & arVIP(1) & vbCrLf
                                        frmMsg.ShowMsg(lvErrMsg, "", False)
                                    End If
                                    Exit Select
                                End If
                                ' A percent sign in the entry means "search". The text is wrapped
                                ' in % wildcards and matched against name, both phones, mobile and
                                ' customer number, sorted by number.
                                If InStr(lvVIPNoI, "%") > 0 Then
                                    vSQL = "Select CustNo, CustName, Tel1, Mobile, CustSex, BirthDate, CustSName "
                                    vSQL = vSQL & " From Cust"
                                    vSQL = vSQL & " Where CustName Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                    vSQL = vSQL & "   or Tel1 Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                    vSQL = vSQL & "   or Tel2 Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                    vSQL = vSQL & "   or Mobile Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                    vSQL = vSQL & "   or CustNo Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                    vSQL = vSQL & " Order By CustNo "
                                    ar = goFC.Execute(vSQL, 0)
                                    ' EOF straight after Execute means no row matched, so the user
                                    ' is told and the lookup stops.
                                    If ar.EOF Then
                                        lvErrMsg = _T("沒有找到符合條件的資料", "") & "(" & lvVIPNoI & ")"
                                        frmMsg.ShowMsg(lvErrMsg, "", False)
                                        GoTo MustLoop
                                    End If
                                    ' The user picks one row from the result list, and PickCode
                                    ' gives the chosen code. Closing the list without a pick ends
                                    ' the lookup.
                                    If Not frmSelect.PickRST(ar, _T("編號|會員名稱|電話|手機||生日|", ""), _T("請選擇會員資料..", ""), False, 0) Then
                                        GoTo MustLoop
                                    Else
                                        lvVIPNo = frmSelect.PickCode
                                    End If
                                Else
                                    ' A plain entry is first tried as an exact customer number.
                                    ' Only when that finds nothing is the same wildcard search run
                                    ' as a fallback.
                                    vSQL = "select * "
                                    vSQL = vSQL & " From CUST "
                                    vSQL = vSQL & " Where CustNo = " & QuotStr(lvVIPNoI, False)
                                    ar = goFC.Execute(vSQL, 0)
                                    If Not ar.EOF Then
                                        lvVIPNo = lvVIPNoI
                                    Else
                                        vSQL = "Select CustNo, CustName, Tel1, Mobile, CustSex, BirthDate "
                                        vSQL = vSQL & " From Cust"
                                        vSQL = vSQL & " Where CustName Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                        vSQL = vSQL & "   or Tel1 Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                        vSQL = vSQL & "   or Tel2 Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                        vSQL = vSQL & "   or Mobile Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                        vSQL = vSQL & "   or CustNo Like " & QuotStr("%" & lvVIPNoI & "%", False)
                                        vSQL = vSQL & " Order By CustNo "
                                        ar = goFC.Execute(vSQL, 0)
                                        If ar.EOF Then
                                            lvErrMsg = _T("沒有找到符合條件的資料", "") & "(" & lvVIPNoI & ")"
                                            frmMsg.ShowMsg(lvErrMsg, "", False)
                                            GoTo MustLoop
                                        End If
                                        If Not frmSelect.PickRST(ar, _T("編號|會員名稱|電話|手機||生日", ""), _T("請選擇會員資料..", ""), False, 0) Then
                                            GoTo MustLoop
                                        Else
                                            lvVIPNo = frmSelect.PickCode
                                        End If
                                    End If
                                End If

                                ' Cust is read again by the final number because the search
                                ' queries fetch only a few columns, while the detail message needs
                                ' the full row.
                                vSQL = "select * "
                                vSQL = vSQL & " From CUST "
                                vSQL = vSQL & " Where CustNo = " & QuotStr(lvVIPNo, False)
                                ar = goFC.Execute(vSQL, 0)
                                If ar.EOF Then
                                    lvErrMsg = _T("卡號", "") & lvVIPNo & _T("查不到此客戶資料", "")
                                    ' A missing customer is reported in the form's label rather
                                    ' than in a dialog box.
                                    DisplblMsg(lblMsg, lvErrMsg, 0)
                                    GoTo MustLoop
                                Else

                                    Dim lvDiscRate As Integer
                                    Dim lvGoodThru As String
                                    Dim lvMsg1 As String
                                    Dim lvAmt As Decimal

                                    lvDiscRate = ValFS(ar.Item("DiscRate") & "")
                                    ' Rates of 200 or more, or below zero, are treated as no
                                    ' discount. For example, 250 becomes 0 and 90 stays 90.
                                    If lvDiscRate >= 200 Or lvDiscRate < 0 Then lvDiscRate = 0

                                    ' Expiry is tested by comparing strings, so GoodThru formatted
                                    ' with gCalendar must sort the same way as gOPDate.
                                    lvGoodThru = FormatFS(ar.Item("GoodThru") & "", gCalendar)
                                    If lvGoodThru <> "" Then
                                        ' An expiry date before the operating date zeroes the
                                        ' discount, so the discount line below is left out.
                                        If lvGoodThru < gOPDate Then
                                            lvMsg1 = _T("  [已過期!!]", "")
                                            lvDiscRate = 0
                                        End If
                                    End If

                                    lvAmt = ValFS(ar.Item("TotalAmt") & "")

                                    ' Optional fields are appended as new lines only when they are
                                    ' non-empty. Appending "" converts each field to a string
                                    ' before the test.
                                    lvErrMsg = _T("會員姓名:", "") & ar.Item("CustName")
                                    If ar.Item("BirthDate") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("生 日:", "") & ar.Item("BirthDate")
                                    lvErrMsg = lvErrMsg & vbCrLf & _T("電 話:", "") & ar.Item("Tel1")
                                    If ar.Item("Mobile") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("手 機:", "") & ar.Item("Mobile")
                                    If ar.Item("CustSName") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("簡 稱:", "") & ar.Item("CustSName")
                                    If ar.Item("GoodThru") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("有效期限:", "") & ar.Item("GoodThru")
                                    If ar.Item("Dept") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("部 門", "") & ar.Item("Dept")
                                    If ar.Item("Title") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("職 稱:", "") & ar.Item("Title")
                                    If ar.Item("BNo") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("統 編:", "") & ar.Item("BNo")
                                    ' Points are shown only when their numeric value is non-zero.
                                    If ValFS(ar.Item("TPoint") & "") <> 0 Then lvErrMsg = lvErrMsg & vbCrLf & _T("累積點數:", "") & ar.Item("TPoint")
                                    If lvDiscRate > 0 Then lvErrMsg = lvErrMsg & vbCrLf & _T("折扣率:", "") & lvDiscRate
                                    ' The creating store is shown only when it differs from this
                                    ' store's gStoreID.
                                    If ar.Item("FmComID") & "" <> gStoreID Then lvErrMsg = lvErrMsg & vbCrLf & _T("建檔店別:", "") & ar.Item("FmComID")
                                    If ar.Item("CustMark") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("特殊註記:", "") & ar.Item("CustMark")
                                    If lvAmt > 0 Then lvErrMsg = lvErrMsg & vbCrLf & _T("累計消費:", "") & lvAmt
                                    If ar.Item("Remark") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("備註", "") & ar.Item("Remark")
                                    If ar.Item("Remark1") & "" <> "" Then lvErrMsg = lvErrMsg & vbCrLf & _T("備註", "") & ar.Item("Remark1")

                                    ' The aggregate returns one row with the member's visit count
                                    ' and the sum of their check amounts. It replaces ar, so every
                                    ' Cust field has already been read into lvErrMsg at this
                                    ' point.
                                    vSQL = "Select Count(*) as CountCheck, Sum(CheckAmt) as SumCheck "
                                    vSQL = vSQL & " From OCHECK "
                                    vSQL = vSQL & " Where VIPNo = " & QuotStr(lvVIPNo, False)
                                    ar = goFC.Execute(vSQL, 0)
                                    If Not ar.EOF Then
                                        lvErrMsg = lvErrMsg & vbCrLf & _T("來店次數:", "") & ar.Item("CountCheck")
                                        lvErrMsg = lvErrMsg & vbCrLf & _T("本店消費:", "") & ar.Item("SumCheck")
                                    End If
                                    frmMsg.ShowMsg(lvErrMsg, "", False)
                                End If

                            End If

                        End If

                End Select

        End Select
' MustLoop is the single exit for normal, cancelled and failed lookups.
MustLoop:
        ' Errors are ignored from here on so that a failure during cleanup cannot jump back into
        ' ErrorHandler and loop.
        On Error Resume Next
        Me.Enabled = True
        Exit Sub

ErrorHandler:

        ' The routine name is passed so that ErrorProc can identify where the error came from, and
        ' control then returns to MustLoop to restore the form.
        Call ErrorProc("fmTblInfo_cmdVIPNo_Click")
        GoTo MustLoop
        Resume Next

    End Sub

End Class
