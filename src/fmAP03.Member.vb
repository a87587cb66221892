' Identifies the member or customer for the current bill when the member button is clicked. It
' stores the resulting number in lblVipNo.Text, and in some paths puts points in lblVipNo.Tag. The
' lookup is chosen by gvCustApp first, then by gvCustCheckType, and for the general case by
' mvTKAPID. Depending on the path, it uses a local CUST table query, a card-service call through
' ProcCTK, or a dedicated query routine. Only the general card-reader path reads a discount rate,
' stores it in cmdVipNo.Tag and reprices the bill through CalcAutoDiscount and CalcCheckAmt. Every
' exit, including errors, passes through EndProc, which re-enables the form and returns focus to
' fgTmp.
Imports C1.Win.C1FlexGrid

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    Private Sub cmdVIPNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdVipNo.Click
        ' Runtime errors jump to ErrHand, which logs them and resumes at EndProc, so the form is
        ' re-enabled even after a failure.
        On Error GoTo ErrHand
        Dim s As String
        ' Fixed rate applied to 12CM members whose card level appears in the VIPDiscountLV_12CM
        ' parameter. vDisc3 carries it until it overrides vDisc near the end.
        Const c_visa As Integer = 90
        Dim vDisc3 As Integer = 0
        Dim vDisc As Integer
        Dim vPoint As Integer

        Dim oRs As FitsRS
        Dim vDate As String
        Dim v As String, vNo As String, vA As String = ""
        Dim vBDiscount As Decimal
        Dim vTCust As bmCTK.UDT_CTK
        Dim oCombo As frmCombo
        Dim vStrCheckOK As String
        Dim vTemp As String
        Dim vStrCrFB() As String
        Dim vStr12() As String
        Dim vName As String
        Dim vLV As Object, vK As Object

        s = ""
        vNo = ""
        ' IXLATO and TAIHU only set the member number (and points for TAIHU); neither applies a
        ' discount.
        Select Case gvCustApp
            Case "IXLATO"
                ' Employee tables are recognised by the first two characters of the table label.
                ' Other tables get a fixed list of member and discount categories instead.
                If LeftFS(cmdTbl.Text, 2) = "員工" Then
                    s = _T("請輸入員工編號", "")
                    ' The number is checked against CUST. If it is not found, the cashier can
                    ' still keep it after confirming.
                    If frmANumKey.ShowInput(vNo, "") = False Then GoTo EndProc
                    vSQL = "select * "
                    vSQL &= " From CUST "
                    vSQL &= " Where CustNo = " & QuotStr(vNo, False)
                    oRs = goFC.Execute(vSQL, 0)
                    If oRs.EOF Then
                        s = _T("編號", "") & vNo & _T("查不到此員工資料,是否帶入編號?", "")
                        If Not frmSure.ShowMsg(s, "", True) Then
                            Me.lblVipNo.Text = ""
                        Else
                            Me.lblVipNo.Text = vNo
                        End If
                    Else
                        s = _T("員工姓名:", "") & oRs.Item("CustName")
                        frmMsg.ShowMsg(s, "", False)
                        Me.lblVipNo.Text = vNo
                    End If
                Else
                    ' Each row is "code<Tab>description". SelectItem returns the chosen code in
                    ' vNo, and cancelling clears the label.
                    oCombo = New frmCombo
                    oCombo.fgCode.AddItem("DP" & vbTab & "異業合作")
                    oCombo.fgCode.AddItem("CM" & vbTab & "老顧客")
                    oCombo.fgCode.AddItem("OG" & vbTab & "金級會員")
                    oCombo.fgCode.AddItem("OP" & vbTab & "鉑金會員")
                    oCombo.fgCode.AddItem("OS" & vbTab & "員工9折")
                    oCombo.fgCode.AddItem("CA" & vbTab & "信用卡9折")
                    oCombo.fgCode.AddItem("CB" & vbTab & "95折活動")
                    oCombo.fgCode.AddItem("CC" & vbTab & "9折活動")
                    oCombo.fgCode.AddItem("OSA" & vbTab & "員工85折")
                    oCombo.fgCode.AddItem("OSB" & vbTab & "員工8折")
                    oCombo.fgCode.AddItem("OSC" & vbTab & "員工75折")
                    oCombo.fgCode.AddItem("CD" & vbTab & "85折活動")
                    oCombo.fgCode.AddItem("CE" & vbTab & "8折活動")
                    oCombo.fgCode.AddItem("CF" & vbTab & "75折活動")
                    If oCombo.SelectItem(vNo, "", "", "") Then
                        Me.lblVipNo.Text = vNo
                    Else
                        Me.lblVipNo.Text = ""
                    End If
                End If
            Case "TAIHU"
                '智慧二維(掃描第一/二TAG)會有關聯機器人及會員點數回傳，輸入會員號碼/手機號碼要請機器人回傳會員編號及點數
                s = _T("請輸入會員編號", "")
                If Not frmNumKey.ShowInput(vNo, s, "") Then GoTo EndProc
                ' If the points query fails, the handler leaves without touching the label. On
                ' success the returned points are kept in lblVipNo.Tag next to the number.
                If Not TKPointQuery(vNo, vPoint, True) Then GoTo EndProc
                Me.lblVipNo.Text = vNo
                Me.lblVipNo.Tag = vPoint
            Case Else
                ' Fresh request record for the ProcCTK calls below. Its TKAPID, TxnType and
                ' CTK_Request are filled per branch, and RMSG or ErrorMsg are read back.
                vTCust = New bmCTK.UDT_CTK()
                vStrCheckOK = ""
                Select Case gvCustCheckType
                    Case "DRADAVEX"
                        Dim oForm As New fmHIQVIP

                        vTemp = ""
                        ' With an empty label the dialog asks for a number. With a number already
                        ' on the label, it is re-queried as number type "C" without showing the
                        ' dialog.
                        If lblVipNo.Text = "" Then
                            oForm.ShowDialog()
                            If oForm.DialogResult = DialogResult.Cancel Then GoTo EndProc
                            If oForm.NumberType = "O" Then
                                lblVipNo.Text = oForm.VIPNo
                            End If
                            lblVipNo.Text = oForm.VIPNo

                        Else
                            oForm.NumberType = "C"
                            oForm.VIPNo = lblVipNo.Text
                        End If


                        ' Tag items for this table are cleared before the query, so a failed or
                        ' different member does not keep the previous member's tags.
                        DRADAVEX_ClearTagItem(cmdTbl.Text)
                        ' On success the query returns the number to display in vStrCheckOK and
                        ' tag data in vTemp. VIPTagCheck then applies that tag data to the table.
                        If DRADAVEX_NVQuery(oForm.VIPNo, vStrCheckOK, oForm.NumberType, vTemp) Then
                            lblVipNo.Text = vStrCheckOK
                            If DRADAVEX_VIPTagCheck(vTemp, cmdTbl.Text) Then
                            End If
                        Else
                            s = "查詢號碼 : " & oForm.VIPNo & vbCrLf & vbCrLf
                            s &= "查詢失敗" & vbCrLf
                            s &= "請與相關單位聯繫"
                            frmMsg.ShowMsg(s, "", False)
                            ' A failed query clears the label and writes the queried number to the
                            ' log.
                            lblVipNo.Text = ""
                            WriteLog("查詢失敗" & oForm.VIPNo)
                        End If
                    Case "TFM"
                        s = _T("請輸入會員編號", "")
                        If Not frmNumKey.ShowInput(vNo, s, "") Then GoTo EndProc
                        ' The form is disabled while the card service is contacted. EndProc
                        ' re-enables it on every exit.
                        Me.Enabled = False
                        DoEvents()
                        vTCust.TKAPID = "TF_M"
                        vTCust.TxnType = "CUSTDATA"
                        vTCust.CTK_Request = vNo
                        ' If the service cannot be reached, the cashier may keep the number
                        ' anyway. It is then stored with a leading asterisk, which sets it apart
                        ' from a number the service confirmed.
                        If Not ProcCTK(vTCust, False) Then
                            frmSure.ShowMsg(vTCust.ErrorMsg, "", True)
                            s = "無法連線檢查會員資料, 是否使用此編號?"
                            If Not frmSure.ShowMsg(s, "", True) Then
                                lblVipNo.Text = ""
                            Else
                                lblVipNo.Text = "*" & vNo
                            End If
                        Else
                            lblVipNo.Text = vNo
                            ' RMSG is comma-separated: field 0 is the member name and the optional
                            ' field 1 the points. For example, "NAME,120" sets lblVipNo.Tag to 120
                            ' and shows both.
                            vStrCrFB = Split(vTCust.RMSG, ",")
                            s = _T("會員:", "") & vStrCrFB(0)
                            If UBound(vStrCrFB) > 0 Then
                                lblVipNo.Tag = ValFS(vStrCrFB(1))
                                WriteLog("lblVipNo.tag:" & lblVipNo.Tag)
                                s = s & _T(", 點數:", "") & lblVipNo.Tag
                            End If
                            frmMsg.ShowMsg(s, "", False)
                        End If
                    Case Else
                        ' OCBS reads the number from the card device with an empty request. If
                        ' that call fails, the cashier types a mobile number instead, and the
                        ' handler exits without a discount.
                        If mvTKAPID = "OCBS" Then
                            '-- Compose vIn, vRequest
                            vTCust.TKAPID = mvTKAPID
                            vTCust.TxnType = "USERDATA"
                            vTCust.CTK_Request = ""

                            '-- Execute to CTK
                            If ProcCTK(vTCust, False) = False Then
                                s = vTCust.ErrorMsg & vbCrLf & _
                                    _T("請手動輸入會員手機號碼", "")
                                frmMsg.ShowMsg(s, "", False)
                                If Not frmNumKey.ShowInput(vA, "", "") Then GoTo EndProc
                                vNo = vA
                            Else
                                vNo = vTCust.RMSG
                            End If
                            Me.lblVipNo.Text = vNo
                            GoTo EndProc
                        ElseIf mvTKAPID = "OCBS2" Then
                            ' 以傳統人員輸入為會員點數主要來源
                            s = _T("請輸入會員編號", "")
                            ' OCBS2 takes a typed number and then queries the OCBS service with
                            ' VIPQUERY.
                            If Not frmNumKey.ShowInput(vA, s, "") Then GoTo EndProc
                            vNo = vA

                            '-- Compose vIn, vRequest
                            vTCust.TKAPID = "OCBS"
                            vTCust.TxnType = "VIPQUERY"
                            vTCust.CTK_Request = vNo
                            If mvOCARDTYPE <> "" Then   'Queryh會員卡別
                                ' The card type is appended as a second request field. For
                                ' example, number 12345 with type "2" sends "12345,2".
                                vTCust.CTK_Request = vTCust.CTK_Request & "," & mvOCARDTYPE
                            End If

                            '-- Execute to CTK
                            If Not ProcCTK(vTCust, False) Then
                                s = vTCust.ErrorMsg
                                frmMsg.ShowMsg(s, "", False)
                                GoTo EndProc
                            End If
                            Dim sa() As String
                            ' Reply fields are name, remaining points and, only for card type "2"
                            ' with a third field present, a redeemable amount.
                            sa = Split(vTCust.RMSG, ",")
                            s = "會員查詢OK" & vbCrLf
                            s &= "會員姓名 : " & sa(0) & vbCrLf
                            s &= "剩餘點數 : " & sa(1) & vbCrLf
                            If mvOCARDTYPE = "2" And UBound(sa) > 1 Then
                                s &= "可扣抵金額 : " & sa(2)
                            End If

                            frmMsg.ShowMsg(s, "", False)
                            ' The member is passed to CheckAddCust with the returned name. Its
                            ' result is not checked, and the label is set either way.
                            CheckAddCust(vNo, sa(0))
                            Me.lblVipNo.Text = vNo
                        ElseIf mvTKAPID = "TAOD" Then
                            s = _T("請輸入手機號碼", "")
                            If Not frmNumKey.ShowInput(vA, s, "") Then GoTo EndProc
                            ' An empty mobile number is rejected before VIPQuery_TAOD is called.
                            ' The label is cleared when that query fails.
                            If vA = "" Then
                                s = "輸入資料有誤"
                                frmMsg.ShowMsg(s, "", False)
                                GoTo EndProc
                            End If
                            vNo = vA
                            If VIPQuery_TAOD(vNo) Then
                                Me.lblVipNo.Text = vNo
                            Else
                                Me.lblVipNo.Text = ""
                            End If
                        Else    '一般卡機

                            vDisc3 = 0
                            ' 12CM looks the member up by mobile number through the card service.
                            ' Any other TKAPID falls through to the local CUST table lookup.
                            If mvTKAPID = "12CM" Then
                                s = _T("請輸入手機號碼", "")
                                If Not frmNumKey.ShowInput(vA, s, "") Then GoTo EndProc
                                If vA = "" Then
                                    s = "輸入資料有誤"
                                    frmMsg.ShowMsg(s, "", False)
                                    GoTo EndProc
                                End If
                                vNo = vA

                                '-- Compose vIn, vRequest
                                vTCust.TKAPID = "12CM"
                                vTCust.TxnType = "QUERYVIP"
                                vTCust.CTK_Request = vNo

                                '-- Execute to CTK
                                If Not ProcCTK(vTCust, False) Then
                                    ' A service failure always ends the handler. A message appears
                                    ' only when the service supplied error text.
                                    s = vTCust.ErrorMsg
                                    If s <> "" Then
                                        frmMsg.ShowMsg(s, "", False)
                                        GoTo EndProc
                                    Else
                                        GoTo EndProc
                                    End If
                                End If
                                ' The reply must carry five comma-separated fields: name, card
                                ' level, points, accumulated amount and status. Points and amount
                                ' are formatted with gAmtFmt.
                                vStr12 = Split(vTCust.RMSG, ",")
                                vName = vStr12(0)
                                vMsg = "會員查詢OK" & vbCrLf
                                vMsg &= "會員姓名:" & vStr12(0) & vbCrLf
                                vMsg &= "會員卡別:" & vStr12(1) & vbCrLf
                                vMsg &= "累積點數:" & Format(Val(vStr12(2)), gAmtFmt) & vbCrLf
                                vMsg &= "累積金額:" & Format(Val(vStr12(3)), gAmtFmt) & vbCrLf
                                vMsg &= "狀態:" & vStr12(4) & vbCrLf
                                frmMsg.ShowMsg(vMsg, "", False)
                                ' The parameter is a "/"-separated list of card levels. For
                                ' example, "GOLD/VIP" with a member level of "VIP" sets vDisc3 to
                                ' 90, and a level missing from the list leaves it 0.
                                If GetParamValue("VIPDiscountLV_12CM", vA, Nothing) Then
                                    vLV = Split(vA, "/")
                                    For vK = LBound(vLV) To UBound(vLV)
                                        If vLV(vK) = vStr12(1) Then
                                            vDisc3 = c_visa
                                            Exit For
                                        End If
                                    Next
                                End If
                                Me.lblVipNo.Text = vNo
                            Else
                                s = _T("請輸入會員編號. (或 %查詢條件% ) ", "")
                                If frmANumKey.ShowInput(vA, "") = False Then GoTo EndProc
                                ' Input without "%" is taken as a member number, and empty input
                                ' clears the label. Input containing "%" is treated as search
                                ' text.
                                If InStr(vA, "%") < 1 Then
                                    vNo = vA
                                    If vNo = "" Then
                                        Me.lblVipNo.Text = vNo
                                        GoTo EndProc
                                    End If
                                End If

                                If InStr(vA, "%") > 0 Then
                                    '找尋 CustomerName
                                    vSQL = "Select CustNo, CustName, Tel1, Mobile, CustSex, BirthDate, CustSName "
                                    vSQL &= " From Cust"
                                    ' The whole input, including its own % signs, is wrapped in %
                                    ' again. So "%0912%" becomes "%%0912%%" and matches any name,
                                    ' phone, mobile or number containing 0912.
                                    vSQL &= " Where CustName Like " & QuotStr("%" & vA & "%", False)
                                    vSQL &= "   or Tel1 Like " & QuotStr("%" & vA & "%", False)
                                    vSQL &= "   or Tel2 Like " & QuotStr("%" & vA & "%", False)
                                    vSQL &= "   or Mobile Like " & QuotStr("%" & vA & "%", False)
                                    vSQL &= "   or CustNo Like " & QuotStr("%" & vA & "%", False)
                                    vSQL &= " Order By CustNo "
                                    oRs = goFC.Execute(vSQL, 0)
                                    If oRs.EOF Then
                                        s = _T("沒有找到符合條件的資料", "") & "(" & vA & ")"
                                        frmMsg.ShowMsg(s, "", False)
                                        GoTo EndProc
                                    Else
                                        ' The cashier picks one matching row. PickCode returns the
                                        ' first column, the customer number, which becomes vNo.
                                        If Not frmSelect.PickRST(oRs, _T("編號|會員名稱|電話|手機||生日|", ""), _T("請選擇會員資料..", ""), False, 0) Then
                                            GoTo EndProc
                                        Else
                                            vNo = CType(frmSelect.PickCode, String)
                                        End If
                                    End If
                                Else
                                    ' Direct-number handling depends on gvCustCheckType. A and B
                                    ' go through CheckAddCust, FM through VIPQuery, and anything
                                    ' else through the CUST table.
                                    Select Case gvCustCheckType
                                        Case "A", "B"
                                            If CheckAddCust(vA, "") Then
                                                vNo = vA
                                                ' Exit Select leaves only this inner Select, so
                                                ' execution continues to the common display and
                                                ' discount code below.
                                                Exit Select
                                            Else
                                                GoTo EndProc
                                            End If
                                        Case "FM"
                                            Dim vTerm As String = ""
                                            ' FM sets the label from VIPQuery's success and exits
                                            ' before any CUST lookup or discount.
                                            If Not VIPQuery(vA, vTerm) Then GoTo EndProc

                                            Me.lblVipNo.Text = vA
                                            GoTo EndProc
                                        Case Else
                                            vSQL = "select * "
                                            vSQL &= " From CUST "
                                            vSQL &= " Where CustNo = " & QuotStr(vA, False)
                                            oRs = goFC.Execute(vSQL, 0)
                                            ' An exact CustNo match is used directly. Otherwise
                                            ' TZRX offers to add the customer, and the other apps
                                            ' fall back to the fuzzy search below with the input
                                            ' as the pattern.
                                            If Not oRs.EOF Then
                                                vNo = vA
                                            Else
                                                If gvCustApp = "TZRX" Then
                                                    If CheckAddCust(vA, "") Then
                                                        vNo = vA
                                                        Exit Select
                                                    Else
                                                        GoTo EndProc
                                                    End If
                                                End If

                                                '找尋 CustomerName
                                                vSQL = "Select CustNo, CustName, Tel1, Mobile, CustSex, BirthDate "
                                                vSQL &= " From Cust"
                                                vSQL &= " Where CustName Like " & QuotStr("%" & vA & "%", False)
                                                vSQL &= "   or Tel1 Like " & QuotStr("%" & vA & "%", False)
                                                vSQL &= "   or Tel2 Like " & QuotStr("%" & vA & "%", False)
                                                vSQL &= "   or Mobile Like " & QuotStr("%" & vA & "%", False)
                                                vSQL &= "   or CustNo Like " & QuotStr("%" & vA & "%", False)
                                                vSQL &= " Order By CustNo "
                                                oRs = goFC.Execute(vSQL, 0)
                                                If oRs.EOF Then
                                                    s = _T("沒有找到符合條件的資料", "") & "(" & vA & ")"
                                                    frmMsg.ShowMsg(s, "", False)
                                                    GoTo EndProc
                                                Else
                                                    If Not frmSelect.PickRST(oRs, _T("編號|會員名稱|電話|手機||生日", ""), _T("請選擇會員資料..", ""), False, 0) Then
                                                        GoTo EndProc
                                                    Else
                                                        vNo = CType(frmSelect.PickCode, String)
                                                    End If
                                                End If
                                            End If
                                    End Select
                                End If

                                Me.lblVipNo.Text = vNo

                                ' In table-service mode the chosen customer is also saved with the
                                ' table through SaveCustNo.
                                If gsTableService = "Y" Then    '2010/6/8
                                    SaveCustNo()
                                End If

                                vSQL = "select * "
                                vSQL &= " From CUST "
                                vSQL &= " Where CustNo = " & QuotStr(vNo, False)
                                oRs = goFC.Execute(vSQL, 0)
                                ' The number was already written to the label above. A missing
                                ' CUST row only shows a note in lblMsg and ends without a
                                ' discount.
                                If oRs.EOF Then
                                    s = _T("卡號", "") & vNo & _T("查不到此客戶資料", "")
                                    DisplblMsg(Me.lblMsg, s, 0)
                                    GoTo EndProc
                                Else
                                    ' Appending "" lets a missing DiscRate read as text. Rates of
                                    ' 200 or more, or below 0, are treated as no discount, so 250
                                    ' becomes 0.
                                    vDisc = CType(ValFS(oRs("DiscRate") & ""), Integer)
                                    If vDisc >= 200 Or vDisc < 0 Then vDisc = 0
                                    vDate = FormatFS(oRs("GoodThru") & "", gCalendar)
                                    If vDate <> "" Then
                                        ' A GoodThru date earlier than the operating date cancels
                                        ' the discount. It also sets v, which marks the expiry
                                        ' date as expired in the summary.
                                        If vDate < gOPDate Then v = _T("  [已過期!!]", "") : vDisc = 0
                                    End If
                                    vBDiscount = ValFS(oRs("TotalAmt") & "")
                                End If

                                ' Builds the summary shown to the cashier. Optional fields are
                                ' added only when non-empty, and GoodThru carries the expired
                                ' marker from v.
                                s = _T("會員姓名:", "") & oRs.Item("CustName")
                                If (oRs.Item("BirthDate") & "") <> "" Then s &= vbCrLf & _T("生 日:", "") & oRs.Item("BirthDate") & ""
                                s &= vbCrLf & _T("電 話:", "") & oRs.Item("Tel1")
                                If (oRs.Item("Mobile") & "") <> "" Then s &= vbCrLf & _T("手 機:", "") & oRs.Item("Mobile")
                                If (oRs.Item("CustSName") & "") <> "" Then s &= vbCrLf & _T("簡 稱:", "") & oRs.Item("CustSName")
                                If (oRs.Item("GoodThru") & "") <> "" Then s &= vbCrLf & _T("有效期限:", "") & oRs.Item("GoodThru") & v
                                If (oRs.Item("Dept") & "") <> "" Then s &= vbCrLf & _T("部 門", "") & oRs.Item("Dept")
                                If (oRs.Item("Title") & "") <> "" Then s &= vbCrLf & _T("職 稱:", "") & oRs.Item("Title")
                                If (oRs.Item("BNo") & "") <> "" Then
                                    s &= vbCrLf & _T("統 編:", "") & oRs.Item("BNo")
                                    ' The member's tax ID fills the invoice tax-ID label only when
                                    ' it is empty. For RPSC it always replaces it, even with a
                                    ' blank value.
                                    If lblInvBNo.Text = "" Then lblInvBNo.Text = (oRs.Item("BNo") & "")
                                End If
                                If gvCustApp = "RPSC" Then
                                    lblInvBNo.Text = (oRs.Item("BNo") & "")
                                End If
                                If ValFS(oRs.Item("TPoint") & "") <> 0 Then
                                    s &= vbCrLf & _T("累積點數:", "") & oRs.Item("TPoint")
                                End If
                                If vDisc > 0 Then
                                    s &= vbCrLf & _T("折扣率:", "") & vDisc
                                End If
                                ' The creating store is shown only when the record came from a
                                ' store other than this one.
                                If (oRs.Item("FmComID") & "") <> gStoreID Then
                                    s &= vbCrLf & _T("建檔店別:", "") & oRs.Item("FmComID")
                                End If
                                If (oRs.Item("CustMark") & "") <> "" Then
                                    s &= vbCrLf & _T("特殊註記:", "") & oRs.Item("CustMark")
                                End If
                                If vBDiscount > 0 Then
                                    s &= vbCrLf & _T("累計消費:", "") & vBDiscount
                                End If
                                If (oRs.Item("Remark") & "") <> "" Then
                                    s &= vbCrLf & _T("備註", "") & oRs.Item("Remark")
                                End If
                                If (oRs.Item("Remark1") & "") <> "" Then
                                    s &= vbCrLf & _T("備註", "") & oRs.Item("Remark1")
                                End If

                                ' Visit count and total spend for this member come from OCHECK
                                ' rows whose VIPNo matches.
                                vSQL = "Select Count(*) as CountCheck, Sum(CheckAmt) as SumCheck "
                                vSQL &= " From OCHECK "
                                vSQL &= " Where VIPNo = " & QuotStr(vNo, False)
                                oRs = goFC.Execute(vSQL, 0)
                                If Not oRs.EOF Then
                                    s &= vbCrLf & _T("來店次數:", "") & oRs.Item("CountCheck")
                                    s &= vbCrLf & _T("本店消費:", "") & oRs.Item("SumCheck")
                                End If
                                frmMsg.ShowMsg(s, "", False)
                            End If
                            ' A matched 12CM card level overrides the rate. In the 12CM path vDisc
                            ' was never read from CUST, so there it comes only from vDisc3.
                            If vDisc3 > 0 Then vDisc = vDisc3

                            '-- end of 一般卡機
                            '--- 12CM 聯名合作專案
                            cmdVipNo.Tag = vDisc
                            ' cmdVipNo.Tag keeps the member's own rate before this fallback. Only
                            ' the amount applied to the bill falls back to miVIPDiscount when the
                            ' member has no positive rate.
                            If vDisc <= 0 AndAlso miVIPDiscount > 0 Then vDisc = miVIPDiscount
                            ' A discount of zero or less leaves the bill untouched. Only the
                            ' general card-reader branch reaches this point; IXLATO, TAIHU, DRADAVEX, TFM,
                            ' OCBS, OCBS2, TAOD and FM never apply a discount here.
                            If vDisc > 0 Then
                                ' The discount is spread over the items first, and the bill total
                                ' is recalculated afterwards, so the total reflects the discounted
                                ' items.
                                CalcAutoDiscount(vDisc)
                                CalcCheckAmt()
                            End If
                        End If

                End Select
        End Select

EndProc:
        ' Cleanup ignores further errors so a failure here cannot re-enter ErrHand in a loop.
        On Error Resume Next
        ' Undoes the disable from the TFM path. It is harmless on other paths, where the form
        ' stayed enabled.
        Me.Enabled = True
        Me.fgTmp.Focus()
        Exit Sub

ErrHand:
        ' The log entry is tagged with the POS ID and the handler name. Control then returns to
        ' EndProc for the same cleanup as a normal exit.
        ErrorProc(gPOSID & "_cmdVIPNo_Click")
        Resume EndProc
        Resume Next

    End Sub

End Class
