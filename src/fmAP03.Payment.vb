' Wraps a pay button and its amount label as a Payment, defines the OrderItem record for order
' rows, and cancels a selected ticket row before checkout. DALDATO_CancelT reads the current row
' of fgTmp and runs its checks in order, stopping at the first one that fails. It then zeroes the
' matching ORDERI record, mirrors that change in the grid, recalculates totals and saves the
' order. Payment keeps no copy of its own: every read goes to the live controls, and the paid flag
' lives in the button's Tag.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Public Class Payment
        Private _payButton As Button
        Private _payLabel As Label

        Sub New(ByRef pButton As Button, ByRef pLabel As Label)
            _payButton = pButton
            _payLabel = pLabel
        End Sub

        Public ReadOnly Property PayDscp() As String
            Get
                Return _payButton.Text
            End Get
        End Property

        Public ReadOnly Property PayAmt() As Decimal
            Get
                ' The label text is passed through FormatFS with the "#0" pattern before ValFS
                ' converts it, so the amount follows whatever the label shows when it is read.
                Return ValFS(FormatFS(_payLabel.Text, "#0"))
            End Get
        End Property

        Public Property Paid() As Boolean
            Get
                ' Only a Tag equal to "Y" counts as paid; any other Tag value reads as unpaid.
                If _payButton.Tag = "Y" Then
                    Return True
                Else
                    Return False
                End If
            End Get

            Set(ByVal bPaid As Boolean)
                If bPaid = True Then
                    _payButton.Tag = "Y"
                Else
                    ' Clearing stores an empty string, which the getter reads back as unpaid.
                    _payButton.Tag = ""
                End If
            End Set
        End Property
    End Class

    '//20140603 新增欄位, 對應 DB 欄位TRANS_DETAIL.RNO

    Public Structure OrderItem
        Public ListNo As Integer
        Public ItemName As String
        Public PriceCap As String
        Public Qty As Decimal
        Public Amt As Decimal
        Public Price As Decimal
        Public PriceType As String         '免費,特惠 -1,0,1,2,3
        Public ItemType As String          '品項類別 F&B, ROOM
        Public TypeNo As Integer           '類別編號
        Public KPType As String            '廚房出單機編號 By 美語 廚房 櫃檯
        Public ItemNote As String
        Public DelMark As String
        Public Remark As String
        Public AvailQty As Integer
        Public ItemCode As String
        Public CtrlFlag As String          '第一碼:配料/第二碼:規格/第三碼:套餐成員/第四碼:特價品/第五碼:加點
        Public ServType As String          '服務費 0:無服務費 1:內用單計服務費
        Public Price1 As Decimal
        Public Price2 As Decimal
        Public Price3 As Decimal
        Public Price1Cap As String
        Public Price2Cap As String
        Public Price3Cap As String
        '//20140603 新增欄位, 對應 DB 欄位TRANS_DETAIL.RNO
        Public RNo As Long
        '//20140603 新增欄位, 1 為舊資料 0 為 no data
        Public RowData As String
        Public OrderUserID As String
    End Structure

    Public Function DALDATO_CancelT()
        Dim lRow As Integer
        Dim lngRNo As Integer, sItemName As String
        On Error GoTo ErrHand
        ' Set first so that each early exit after a failed check returns False.
        DALDATO_CancelT = False
        lRow = fgTmp.Row

        '傳入Row小於1，判斷為沒有選擇要沖正的票券內容
        If lRow < 1 Then
            sItemName = _T("請選擇票券沖正", "")
            frmMsg.ShowMsg(sItemName, "", False)
            Exit Function
        End If
        '取得RNo
        lngRNo = ValFS(fgTmp(lRow, FGTMP_RNo))
        ' The UPDATE below matches on RNO, so a row without a positive RNo has no ORDERI record to
        ' change and is refused.
        If lngRNo < 1 Then
            sItemName = _T("新點品項無法沖正", "")
            frmMsg.ShowMsg(sItemName, "", False)
            Exit Function
        End If
        '20150512 檢查是否為一般品項
        Dim sItemType = CStr(fgTmp(lRow, 8))
        ' Only rows whose column 8 holds "998" can be cancelled here.
        If sItemType <> "998" Then
            sItemName = _T("一般品項無法沖正", "")
            frmMsg.ShowMsg(sItemName, "", False)
            Exit Function
        End If

        '檢查數量是否<=0
        If FitsUtil.ConvertableToNumeric(fgTmp(lRow, 3)) Then
            If fgTmp(lRow, 3) <= 0 Then
                sItemName = _T("品項數量小於1, 無法沖正", "")
                frmMsg.ShowMsg(sItemName, "", False)
                Exit Function
            End If
        End If
        '檢查ItemNote是否已經被刪去
        If fgTmp(lRow, FGTMP_ItemNote) = "操作取消" Then
            sItemName = _T("已經被沖正過, 無法沖正", "")
            frmMsg.ShowMsg(sItemName, "", False)
            Exit Function
        End If

        'Update ORDERI, 數量及金額改成 0, 以計算發票金額
        vSQL = "UPDATE ORDERI set Remark = '操作取消'"
        vSQL = vSQL & ",Qty=0"
        vSQL = vSQL & ",Amt=0"
        vSQL = vSQL & ",ItemName = '票券結帳前取消'"
        vSQL = vSQL & " WHERE RNO =" & QuotStr(CStr(lngRNo), False)
        '//20140523 更新時用 RNO, 修改資料檢查. OPDate = null 為沒有結帳的資料
        vSQL = vSQL & " AND OPDate is NULL"
        FitsDB.goFC.Execute(vSQL, 0)
        ' The grid is updated to match the database so that CalcTotal totals the zeroed quantity
        ' and amount.
        fgTmp(lRow, 3) = 0
        fgTmp(lRow, 4) = 0
        fgTmp(lRow, FGTMP_ItemNote) = "操作取消"
        fgTmp(lRow, 1) = "票券結帳前取消"
        CalcTotal()
        ' If the save fails, the ORDERI update above is already done; the error is shown and
        ' logged, and the function returns False.
        If SaveNewOrder(gOPDate, miTblSeq, "", "") = False Then
            sItemName = _T("沖正票券完成, 但是更新點單資料錯誤", "")
            frmMsg.ShowMsg(sItemName, "", False)
            WriteAPLog(App.EXEName, "沖正票券完成但是更新清單錯誤", "SaveNewOrder Error", Nothing)
            Exit Function
        End If
        DALDATO_CancelT = True
        Exit Function
ErrHand:
        ErrorProc("DALDATO_CancelT")
        ' After ErrorProc logs the error, the function returns False without running the
        ' remaining statements.
        Exit Function
    End Function

End Class
