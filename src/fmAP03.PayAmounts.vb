' This partial form fills a check record's payment breakdown from amounts kept in label Tag
' values, and finds or registers a customer by number. SetCheckPayAmt writes an OCHECK in one of
' three modes (cash, a single given pay code, or the mixed amounts on screen). It checks that the
' amounts add up and records the credit-card and UnionPay portions in the form fields
' mdCCardPayAmt and mdCUP_PayAmt. getPayTypeAmt reads the amount for one pay code from the same
' labels. CheckAddCust queries CUST and inserts a row when the number is not found.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when puRec has been filled and the tendered total equals CheckAmt. Any
    ''' early Exit or runtime error leaves the result False, so callers must not save puRec on
    ''' False.
    ''' </summary>
    Private Function SetCheckPayAmt(ByVal puRec As OCHECK, ByVal pbCashCheck As Boolean, _
            Optional ByVal psPayType As String = "") As Boolean

        On Error GoTo ErrorHandler
        Dim ldPayAmt As Decimal
        Dim liCnt As Integer
        Dim psMsg As String

        SetCheckPayAmt = False

        ' Cash mode puts the whole check amount into CashAmt and forces Service to 0 without
        ' reading lblService.
        If pbCashCheck Then            '現金結帳
            puRec.OrderAmt = lblOrderAmt.Tag
            puRec.CheckAmt = lblCheckAmt.Tag
            puRec.PayType = ""
            puRec.CashAmt = lblCheckAmt.Tag
            puRec.PayAmt1 = 0
            puRec.PayAmt2 = 0
            puRec.PayAmt3 = 0
            puRec.PayAmt4 = 0
            puRec.Tax = lblTax.Tag
            puRec.Discount = lblDiscount.Tag
            puRec.Service = 0
            SetCheckPayAmt = True
            Exit Function
        End If

        ' Single-code mode ignores tax, discount and service, so CheckAmt equals OrderAmt and all
        ' of it goes to the matching slot. A code outside 1–4 leaves every slot at 0 and still
        ' returns True.
        If psPayType <> "" Then
            puRec.OrderAmt = lblOrderAmt.Tag
            puRec.CheckAmt = puRec.OrderAmt
            puRec.PayType = psPayType
            puRec.CashAmt = 0
            puRec.PayAmt1 = 0
            puRec.PayAmt2 = 0
            puRec.PayAmt3 = 0
            puRec.PayAmt4 = 0
            puRec.Tax = 0
            puRec.Discount = 0
            puRec.Service = 0
            Select Case psPayType
                Case "1"
                    puRec.PayAmt1 = puRec.CheckAmt
                Case "2"
                    puRec.PayAmt2 = puRec.CheckAmt
                Case "3"
                    puRec.PayAmt3 = puRec.CheckAmt
                Case "4"
                    puRec.PayAmt4 = puRec.CheckAmt
            End Select
            SetCheckPayAmt = True
            Exit Function
        End If

        puRec.CheckAmt = lblCheckAmt.Tag
        puRec.OrderAmt = lblOrderAmt.Tag
        puRec.Tax = lblTax.Tag
        puRec.Discount = lblDiscount.Tag
        puRec.Service = lblService.Tag
        puRec.CashAmt = lblCashAmt.Tag
        puRec.PayAmt1 = lblPayAmt1.Tag
        puRec.PayAmt2 = lblPayAmt2.Tag
        puRec.PayAmt3 = lblPayAmt3.Tag
        puRec.PayAmt4 = lblPayAmt4.Tag

        ' The check amount must equal order + tax + service − discount, for example 1000 + 50 +
        ' 100 − 30 = 1120. A mismatch is logged and the function returns False.
        If puRec.CheckAmt <> puRec.OrderAmt + _
                puRec.Tax + puRec.Service - puRec.Discount Then
            WriteLog("SetCheckPayAmt:OrderAmt: " & puRec.OrderAmt & "/CheckAmt:" & puRec.CheckAmt)
            Exit Function
        End If

        '檢查付款碼是否合併使用
        ldPayAmt = 0
        ldPayAmt = puRec.CashAmt

        ' The card amounts are reset before the scan, so values from an earlier call cannot
        ' outlive this one.
        mdCCardPayAmt = 0
        mdCUP_PayAmt = 0

        liCnt = 0
        ' Each nonzero slot from 1 to 4 adds to the total and sets PayType to its own code, so the
        ' last nonzero slot wins. If that code is the configured credit-card or UnionPay type, the
        ' slot amount is also kept for later card handling.
        If puRec.PayAmt1 <> 0 Then
            ldPayAmt = ldPayAmt + puRec.PayAmt1
            liCnt = liCnt + 1
            puRec.PayType = "1"
            If msCCardPayType = puRec.PayType Then
                mdCCardPayAmt = puRec.PayAmt1  '信用卡使用金額
            ElseIf msCUP_PayType = puRec.PayType Then
                mdCUP_PayAmt = puRec.PayAmt1  '銀聯卡使用金額
            End If
        End If

        If puRec.PayAmt2 <> 0 Then
            ldPayAmt = ldPayAmt + puRec.PayAmt2
            liCnt = liCnt + 1
            puRec.PayType = "2"
            If msCCardPayType = puRec.PayType Then
                mdCCardPayAmt = puRec.PayAmt2  '信用卡使用金額
            ElseIf msCUP_PayType = puRec.PayType Then
                mdCUP_PayAmt = puRec.PayAmt2  '銀聯卡使用金額
            End If
        End If
        If puRec.PayAmt3 <> 0 Then
            ldPayAmt = ldPayAmt + puRec.PayAmt3
            liCnt = liCnt + 1
            puRec.PayType = "3"
            If msCCardPayType = puRec.PayType Then
                mdCCardPayAmt = puRec.PayAmt3  '信用卡使用金額
            ElseIf msCUP_PayType = puRec.PayType Then
                mdCUP_PayAmt = puRec.PayAmt3  '銀聯卡使用金額
            End If
        End If
        If puRec.PayAmt4 <> 0 Then
            ldPayAmt = ldPayAmt + puRec.PayAmt4
            liCnt = liCnt + 1
            puRec.PayType = "4"
            If msCCardPayType = puRec.PayType Then
                mdCCardPayAmt = puRec.PayAmt4  '信用卡使用金額
            ElseIf msCUP_PayType = puRec.PayType Then
                mdCUP_PayAmt = puRec.PayAmt4  '銀聯卡使用金額
            End If
        End If
        ' Two or more nonzero slots from 1 to 4 mark the check as mixed payment. Cash is not
        ' counted here.
        If liCnt > 1 Then
            puRec.PayType = "X"
        End If

        ' Slots 5–8 are added to the total but are not counted in liCnt or the card amounts. They
        ' run after the "X" step, so any nonzero one overwrites PayType, even "X".
        If lblPayAmt5.Tag <> 0 Then
            puRec.PayType = "5"
            ldPayAmt = ldPayAmt + lblPayAmt5.Tag
        End If
        If lblPayAmt6.Tag <> 0 Then
            puRec.PayType = "6"
            ldPayAmt = ldPayAmt + lblPayAmt6.Tag
        End If
        If lblPayAmt7.Tag <> 0 Then
            puRec.PayType = "7"
            ldPayAmt = ldPayAmt + lblPayAmt7.Tag
        End If
        If lblPayAmt8.Tag <> 0 Then
            puRec.PayType = "8"
            ldPayAmt = ldPayAmt + lblPayAmt8.Tag
        End If

        ' Text in lblPayExt means an extra pay type that must be the only payment. Any positive
        ' total from cash or slots 1–8 is rejected with a message. Otherwise PayType is taken from
        ' its Tag and the total is taken to be the full check amount.
        If lblPayExt.Text <> "" Then
            If ldPayAmt > 0 Then
                psMsg = _T(lblPayExt.Text & "付款不能與其它付款合併使用, 請檢查修改!", "")
                frmMsg.ShowMsg(psMsg, "", False)
                Exit Function
            End If
            puRec.PayType = lblPayExt.Tag
            ldPayAmt = puRec.CheckAmt
        End If

        ' When the user confirms overpayment, the excess becomes Tax and CheckAmt rises to the
        ' amount paid. For example, a check of 1120 paid with 1200 gives Tax 80 and CheckAmt 1200.
        ' If the user declines, the function returns False.
        If ldPayAmt > puRec.CheckAmt Then           '付款金額大於應收金額
            psMsg = _T("付款金額大於應收金額, 是否自動調整為溢收?", "")
            If frmSure.ShowMsg(psMsg, "", True) = False Then Exit Function
            puRec.Tax = ldPayAmt - puRec.CheckAmt
            puRec.CheckAmt = ldPayAmt
        End If

        ' An underpaid total returns False without a message.
        If ldPayAmt <> puRec.CheckAmt Then
            Exit Function
        End If

        SetCheckPayAmt = True
' Errors are sent to ErrorProc under a tagged name and the function then leaves through ExitProc,
' keeping whatever result was already set.
ExitProc:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_SetCheckPayAmt")
        GoTo ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Codes "1" to "8" map to the Tags of lblPayAmt1 to lblPayAmt8. Any other code yields 0, and
    ''' so does an error.
    ''' </summary>
    Private Function getPayTypeAmt(ByVal pvPayType As String, ByVal pvCheckAmt As Decimal) As Decimal
        On Error GoTo ErrorHandler
        Dim ldPayAmt As Decimal

        getPayTypeAmt = 0

        Select Case pvPayType
            Case "1"
                ldPayAmt = lblPayAmt1.Tag
            Case "2"
                ldPayAmt = lblPayAmt2.Tag
            Case "3"
                ldPayAmt = lblPayAmt3.Tag
            Case "4"
                ldPayAmt = lblPayAmt4.Tag
            Case "5"
                ldPayAmt = lblPayAmt5.Tag
            Case "6"
                ldPayAmt = lblPayAmt6.Tag
            Case "7"
                ldPayAmt = lblPayAmt7.Tag
            Case "8"
                ldPayAmt = lblPayAmt8.Tag
            Case Else
                ldPayAmt = 0
        End Select

        getPayTypeAmt = ldPayAmt

ExitProc:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_fmAP03_getPayTypeAmt")
        GoTo ExitProc
        Resume Next
    End Function

    ''' <summary>
    ''' Returns True when the customer already exists or was inserted. Returns False when the user
    ''' cancels a prompt or an error occurs.
    ''' </summary>
    Public Function CheckAddCust(ByVal pvVIPNo As String, _
            Optional ByVal psVipName As String = "") As Boolean
        On Error GoTo ErrorHandler
        Dim rsM As FitsRS
        Dim ls2, lsVipTel, lsVipMob As String
        Dim lbPrompt As Boolean
        Dim lsVipName As String = ""

        lsVipName = psVipName
        CheckAddCust = False
        lsVipTel = ""
        lsVipMob = ""

        '看是否為輸入的電話號碼
        If (Mid(pvVIPNo, 1, 1) = "0") And (Len(pvVIPNo) = 10) Then
            lsVipMob = pvVIPNo
        Else
            lsVipMob = ""
        End If

        '設定不提示
        lbPrompt = False

        vSQL = "select * "
        vSQL = vSQL & " From CUST "
        vSQL = vSQL & " Where CustNo = " & QuotStr(pvVIPNo, False)
        rsM = goFC.Execute(vSQL, 0)

        If rsM.EOF Then  '沒找到客戶資料

            ' Customer check type "A" asks for a name, and "B" asks for a phone number that
            ' replaces the detected mobile. Cancelling either prompt exits before any insert.
            If gvCustCheckType = "A" Then
                ls2 = _T("請輸入客戶名稱", "")
                '請輸入客戶名稱
                If frmANumKey.ShowInput2(lsVipName, ls2, "") = False Then Exit Function
            End If
            If gvCustCheckType = "B" Then
                ls2 = _T("請輸入電話號碼", "")
                '請輸入電話號碼
                If frmANumKey.ShowInput2(lsVipTel, ls2, "") = False Then Exit Function
                lsVipMob = lsVipTel
            End If

            ' IsuDate is the operating date gOPDate, and FileDate is gGetDate appended directly
            ' into the SQL text.
            vSQL = "INSERT INTO CUST ( "
            vSQL = vSQL & " CustNO, "
            vSQL = vSQL & " CustName, "
            vSQL = vSQL & " Tel1, "
            vSQL = vSQL & " IsuDate, "
            vSQL = vSQL & " Mobile, "
            vSQL = vSQL & " FmComID, "
            vSQL = vSQL & " UserID, "
            vSQL = vSQL & " FileDate "
            vSQL = vSQL & " ) VALUES ( "
            vSQL = vSQL & QuotStr(pvVIPNo, False) & ", "           'CustNO, 
            vSQL = vSQL & QuotStr(lsVipName, False) & ", "         'CustName, 
            vSQL = vSQL & QuotStr(lsVipTel, False) & ", "          'Tel1, 
            vSQL = vSQL & goFC.QuotDate(gOPDate) & ", "            'IsuDate, 
            vSQL = vSQL & QuotStr(lsVipMob, False) & ", "          'Mobile, 
            vSQL = vSQL & QuotStr(gStoreID, False) & ", "          'FmComID
            vSQL = vSQL & QuotStr(gUserID, False) & ", "           'UserID
            vSQL = vSQL & gGetDate & ") "                          '加入時間
            goFC.Execute(vSQL, 0)

            ls2 = "新增會員資料:" & pvVIPNo
            ls2 = ls2 & vbCrLf & "會員姓名:" & lsVipName
            WriteLog(ls2)
            ' lbPrompt is set to False above, so the new-customer summary only reaches the log.
            If lbPrompt = True Then
                frmMsg.ShowMsg(ls2, "", False)
            End If
        Else
            ' For an existing customer the summary is built from the row, with TPoint converted
            ' through ValFS. It is shown only when lbPrompt is True.
            ls2 = "會員編號:" & rsM.Item("CustNO")
            ls2 = ls2 & vbCrLf & "會員姓名:" & rsM.Item("CustName")
            ls2 = ls2 & vbCrLf & "累積點數:" & ValFS(rsM.Item("TPoint") & "")
            If ValFS(rsM.Item("TPoint") & "") > 0 Then
                ls2 = ls2 & vbCrLf & "累積點數:" & ValFS(rsM.Item("TPoint") & "")
            End If
            If lbPrompt = True Then
                frmMsg.ShowMsg(ls2, "", False)
            End If
        End If

        CheckAddCust = True

ExitProc:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_CheckAddCust")
        GoTo ExitProc
        Resume Next
    End Function

End Class
