' Saves the lines in the order grid fgTmp as a held order of type "HP", or records a prepayment as
' a "PP" order and adds a matching line to the grid. HoldToPO and HoldToPO_T2 differ only in where
' a new order's header data comes from: HoldToPO asks fmToPO through ShowSave, while HoldToPO_T2
' reads the form's msPo* fields. Given an existing order number, both update the PO_H amount and
' replace its PO_I lines. Otherwise they take a daily sequence number and insert a new header.
' Either way they then insert one PO_I per grid row inside a transaction, remember paid orders in
' the registry, print the slip through frmTM88 and clear the work grid.
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid.Classic.C1FlexGridClassic

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    Private Const FGTMP_RNo As Integer = 23
    '--------------------------------------------------------------------
    Private Function HoldToPO(psShipDate As String, psOrderNo As String) As Boolean
        ' Any runtime error jumps to ErrorHandler, which logs under the POS id and resumes at
        ' ExitProc. The function then returns False and any open transaction is rolled back.
        On Error GoTo ErrorHandler
        Dim lPO As PO_H, lPOI As PO_I
        Dim lSysPId As String
        Dim lrsTmp As FitsRS, lsMsg As String
        Dim liRow As Integer
        Dim liSeq As Integer
        Dim lsSeqFea As String
        Dim lsOrderNo As String
        Dim lsOrderDate As String
        Dim llListNo As Long
        Dim lbTrans As Boolean
        Dim lfrmPO As fmToPO
        Dim lbShip As Boolean
        Dim lsSourceNO As String
        Dim lsPrintFlag As Object

        ' Every early exit goes through ExitProc, so the result stays False unless the final step
        ' is reached.
        HoldToPO = False

        ' Row 0 is the grid header, so a grid with one row or fewer has no order lines and nothing
        ' is written.
        If fgTmp.Rows <= 1 Then
            lsMsg = _T("請先點單...")
            frmMsg.ShowMsg(lsMsg)
            GoTo ExitProc
        End If

        lPO = New PO_H

        ' A non-empty psOrderNo means re-holding an existing order, so its header keys are copied
        ' from PO_H instead of being renumbered.
        If psOrderNo <> "" Then
            '舊預點單
            vSQL = "Select * From PO_H Where orderno = " & QuotStr(psOrderNo)
            lrsTmp = goFC.Execute(vSQL)
            ' EOF means the order number is not in PO_H; the routine exits before any transaction
            ' is opened.
            If lrsTmp.EOF Then
                lsMsg = _T("沒找到預點單") & ":" & psOrderNo
                frmMsg.ShowMsg(lsMsg)
                GoTo ExitProc
            End If

            '直接copy
            lPO.OrderNo = lrsTmp("OrderNo")
            lPO.OrderType = lrsTmp("OrderType")
            lPO.OrderDate = lrsTmp("OrderDate")
            lPO.AreaCode = lrsTmp("AreaCode")
            lPO.ShipDate = lrsTmp("ShipDate")
            lPO.ShipTime = lrsTmp("ShipTime")
            ' The order total is read from lblOrderAmt.Tag, not from its displayed text.
            lPO.Amt = ValFS(lblOrderAmt.Tag)

            vSQL = "Update PO_H Set Amt = " & lPO.Amt
            vSQL = vSQL & " Where orderno = " & QuotStr(psOrderNo)
            ' The amount update and the line delete share the transaction with the item inserts
            ' below, so a failed insert undoes all of them. lbTrans is set right after BeginTrans
            ' so ExitProc knows to roll back.
            goFC.BeginTrans()
            lbTrans = True
            goFC.Execute(vSQL)

            ' The old lines are removed so that the current grid rows become the complete item
            ' list.
            vSQL = "Delete From PO_I Where OrderNo = " & QuotStr(psOrderNo)
            goFC.Execute(vSQL)
        Else
            '新預點單
            lsOrderDate = psShipDate
            ' lbShip is passed to ShowSave and is False only when gvCustApp is "T2".
            lbShip = True
            If gvCustApp = "T2" Then
                lbShip = False
            End If
            ' When ShowSave returns False the hold is abandoned and nothing is written.
            If Not fmToPO.ShowSave(lsOrderDate, "", lblVipNo.Text, lbShip) Then GoTo ExitProc

            ' The sequence key is the ship date as yyyyMMdd. Mid$(…, 3, 6) below keeps yyMMdd, and
            ' sequence 7 formats as "007", giving numbers shaped like HPyyMMdd-007.
            lSysPId = FormatFS(lsOrderDate, "yyyyMMdd")
            ' GetNextXXNo returns the next sequence for prefix "HP" and this date key in liSeq. A
            ' failure stops the routine before anything is written.
            If Not goFC.GetNextXXNo("HP", lSysPId, liSeq, lsSeqFea) Then
                lsMsg = _T("取號錯誤")
                frmMsg.ShowMsg(lsMsg)
                GoTo ExitProc
            End If

            lsOrderNo = "HP" & Mid$(lSysPId, 3, 6) & "-" & FormatFS(liSeq, "000")

            lfrmPO = fmToPO
            lPO.OrderNo = lsOrderNo
            lPO.OrderType = "HP"
            ' The sequence number doubles as AreaCode and appears in the customer label, e.g.
            ' sequence 7 gives 預點7號.
            lPO.AreaCode = liSeq
            lPO.ShipCustName = _T("預點") & lPO.AreaCode & _T("號")
            lPO.INVCustName = lPO.ShipCustName
            ' OrderDate is the operating date gOPDate, while the number key and ShipDate come from
            ' the ship date.
            lPO.OrderDate = gOPDate
            lPO.ShipDate = lfrmPO.txtShipDate.Text
            lPO.ShipTime = lfrmPO.txtShipTime.Text
            lPO.ShipTerm = lfrmPO.txtShipTerm.Text
            lPO.VIPNo = lfrmPO.txtVIPNo.Text
            lPO.CustName = lfrmPO.txtCustName.Text
            lPO.TEL1 = lfrmPO.txtTEL1.Text
            lPO.TEL2 = lfrmPO.txtTEL2.Text
            ' The ship phone numbers are copied from the customer phone fields.
            lPO.ShipTEL1 = lfrmPO.txtTEL1.Text
            lPO.ShipTEL2 = lfrmPO.txtTEL2.Text
            lPO.PayedAmt = ValFS(lfrmPO.txtPayedAmt.Text)
            lPO.Amt = ValFS(lblOrderAmt.Tag)
            lPO.SourceID = gStoreID
            lPO.ShipAddr = lfrmPO.txtShipAddr.Text
            lPO.UserID = gUserID
            lPO.Remark = lfrmPO.txtRemark.Text

            lPO.StoreID = gStoreID

            ' Only the local reference is dropped; the dialog values were already copied into lPO.
            lfrmPO = Nothing

            If Not lPO.AddNew(goFC) Then GoTo ExitProc
        End If

        ' For an existing order the transaction is already open; otherwise it starts here. In both
        ' cases lbTrans covers the item inserts for ExitProc.
        If Not lbTrans Then goFC.BeginTrans()
        lbTrans = True
        ' One PO_I object is reused for every row; each field is overwritten before each AddNew.
        lPOI = New PO_I
        For liRow = 1 To fgTmp.Rows - 1
            llListNo = ValFS(fgTmp(liRow, FGTMP_RNo))

            lPOI.OrderNo = lPO.OrderNo
            lPOI.OrderType = lPO.OrderType
            lPOI.OrderDate = lPO.OrderDate
            lPOI.AreaCode = lPO.AreaCode
            lPOI.ShipDate = lPO.ShipDate
            lPOI.ShipTime = lPO.ShipTime
            ' Grid columns: 0 list number, 1 name, 2 price caption, 3 quantity, 4 amount, 5 price,
            ' 6 price type, 7 item type, 8 type number, 9 KP type.
            lPOI.ListNo = ValFS(fgTmp(liRow, 0))
            ' Item SourceID is the POS id, whereas the header SourceID is the store id.
            lPOI.SourceID = gPOSID
            lPOI.ListNo = fgTmp(liRow, 0)
            lPOI.TypeNo = fgTmp(liRow, 8)
            lPOI.ItemName = fgTmp(liRow, 1)
            lPOI.Price = ValFS(fgTmp(liRow, 5))
            lPOI.PriceType = fgTmp(liRow, 6)
            lPOI.PriceCap = fgTmp(liRow, 2)
            lPOI.Qty = ValFS(fgTmp(liRow, 3))
            lPOI.Amt = ValFS(fgTmp(liRow, 4))
            lPOI.KPType = fgTmp(liRow, 9)
            lPOI.ItemType = fgTmp(liRow, 7)
            lPOI.ItemCode = fgTmp(liRow, Fgtmp_ItemCode)
            lPOI.Remark = fgTmp(liRow, FGTMP_ItemNote)

            lPOI.POSID = gPOSID
            lPOI.UserID = gUserID
            lPOI.StoreID = gStoreID

            ' A single failed insert leaves through ExitProc, which rolls back every insert made
            ' so far.
            If Not lPOI.AddNew(goFC) Then
                GoTo ExitProc
            End If

        Next
        goFC.CommitTrans()
        ' lbTrans is cleared after the commit so ExitProc does not roll back a saved order.
        lbTrans = False

        ' Only orders with a paid amount above zero are recorded under AP601/LASTPO in the VB
        ' registry store.
        If lPO.PayedAmt > 0 Then
            SaveSetting("AP601", "LASTPO", "ORDERNO", lPO.OrderNo)
            SaveSetting("AP601", "LASTPO", "ORDERDATE", gvNoByDate)
            SaveSetting("AP601", "LASTPO", "PAID", CStr(lPO.PayedAmt))
        End If

        Dim lsPrinter As String

        ' The bill printer name comes from AP7/KP/BillPrinter and is empty when unset.
        lsPrinter = GetSetting("AP7", "KP", "BillPrinter", "")

        frmTM88.Print_PH(lsPrinter, lPO.OrderNo)

        ' A second copy prints only when the parameter PrintHoldCopy is "Y" in any case; UCase is
        ' applied only if GetParamValue succeeds.
        If goFC.GetParamValue("PrintHoldCopy", lsPrintFlag) Then
            lsPrintFlag = UCase(lsPrintFlag)
        End If

        If lsPrintFlag = "Y" Then
            frmTM88.Print_PH(lsPrinter, lPO.OrderNo)
        End If

        ' The grid is cleared only after the commit and printing, so a failure leaves the lines in
        ' place for a retry.
        ClearWorkData()

        fgTmp.Focus()
        HoldToPO = True

ExitProc:
        On Error Resume Next
        ' Resume Next keeps a failing rollback from raising again inside the handler.
        If lbTrans Then goFC.RollbackTrans()
        Exit Function

ErrorHandler:
        ErrorProc(gPOSID & "_" & "HoldToPO")

        Resume ExitProc
    End Function
    '--------------------------------------------------------------------
    Private Function HoldToPO_T2(psShipDate As String, psOrderNo As String) As Boolean
        ' Same flow as HoldToPO, but a new order takes its header from the msPo* fields without a
        ' dialog, and ShipTerm is written empty.
        On Error GoTo ErrorHandler
        Dim lPO As PO_H, lPOI As PO_I
        Dim lSysPId As String
        Dim lrsTmp As FitsRS, lsMsg As String
        Dim liRow As Integer
        Dim liSeq As Integer
        Dim lsSeqFea As String
        Dim lsOrderNo As String
        Dim lsOrderDate As String
        Dim llListNo As Long
        Dim lbTrans As Boolean

        Dim lbShip As Boolean
        Dim lsSourceNO As String
        Dim lsPrintFlag As Object

        HoldToPO_T2 = False

        If fgTmp.Rows <= 1 Then
            lsMsg = _T("請先點單...")
            frmMsg.ShowMsg(lsMsg)
            GoTo ExitProc
        End If

        lPO = New PO_H

        ' The existing-order path matches HoldToPO: copy the keys, then update the amount and
        ' delete the lines within one transaction.
        If psOrderNo <> "" Then
            '舊預點單
            vSQL = "Select * From PO_H Where orderno = " & QuotStr(psOrderNo)
            lrsTmp = goFC.Execute(vSQL)
            If lrsTmp.EOF Then
                lsMsg = _T("沒找到預點單") & ":" & psOrderNo
                frmMsg.ShowMsg(lsMsg)
                GoTo ExitProc
            End If

            '直接copy
            lPO.OrderNo = lrsTmp("OrderNo")
            lPO.OrderType = lrsTmp("OrderType")
            lPO.OrderDate = lrsTmp("OrderDate")
            lPO.AreaCode = lrsTmp("AreaCode")
            lPO.ShipDate = lrsTmp("ShipDate")
            lPO.ShipTime = lrsTmp("ShipTime")
            lPO.Amt = ValFS(lblOrderAmt.Tag)

            vSQL = "Update PO_H Set Amt = " & lPO.Amt
            vSQL = vSQL & " Where orderno = " & QuotStr(psOrderNo)
            goFC.BeginTrans()
            lbTrans = True
            goFC.Execute(vSQL)

            vSQL = "Delete From PO_I Where OrderNo = " & QuotStr(psOrderNo)
            goFC.Execute(vSQL)
        Else
            '新預點單
            lsOrderDate = psShipDate
            ' With no dialog, both the sequence key and ShipDate come straight from psShipDate.
            lSysPId = FormatFS(lsOrderDate, "yyyyMMdd")
            If Not goFC.GetNextXXNo("HP", lSysPId, liSeq, lsSeqFea) Then
                lsMsg = _T("取號錯誤")
                frmMsg.ShowMsg(lsMsg)
                GoTo ExitProc
            End If

            lsOrderNo = "HP" & Mid$(lSysPId, 3, 6) & "-" & FormatFS(liSeq, "000")

            lPO.OrderNo = lsOrderNo
            lPO.OrderType = "HP"
            lPO.AreaCode = liSeq
            lPO.ShipCustName = _T("預點") & lPO.AreaCode & _T("號")
            lPO.INVCustName = lPO.ShipCustName
            lPO.OrderDate = gOPDate
            lPO.ShipDate = lsOrderDate
            ' Customer and delivery details are read from the form's msPo* fields, and the TEL1
            ' value fills both phone columns.
            lPO.ShipTime = msPoShipTime
            lPO.ShipTerm = ""
            lPO.VIPNo = msPoVIPNo
            lPO.CustName = msPoCustName
            lPO.TEL1 = msPoTEL1
            lPO.ShipTEL1 = msPoTEL1
            lPO.Amt = ValFS(lblOrderAmt.Tag)
            lPO.SourceID = gStoreID
            lPO.ShipAddr = msPoShipAddr
            lPO.UserID = gUserID
            lPO.Remark = msPoRemark

            lPO.StoreID = gStoreID

            If Not lPO.AddNew(goFC) Then GoTo ExitProc
        End If

        ' Opens the transaction for a new order, or continues the one already opened for an
        ' existing order.
        If Not lbTrans Then goFC.BeginTrans()
        lbTrans = True
        lPOI = New PO_I
        For liRow = 1 To fgTmp.Rows - 1
            llListNo = ValFS(fgTmp(liRow, FGTMP_RNo))

            lPOI.OrderNo = lPO.OrderNo
            lPOI.OrderType = lPO.OrderType
            lPOI.OrderDate = lPO.OrderDate
            lPOI.AreaCode = lPO.AreaCode
            lPOI.ShipDate = lPO.ShipDate
            lPOI.ShipTime = lPO.ShipTime
            lPOI.ListNo = ValFS(fgTmp(liRow, 0))
            lPOI.SourceID = gPOSID
            lPOI.ListNo = fgTmp(liRow, 0)
            lPOI.TypeNo = fgTmp(liRow, 8)
            lPOI.ItemName = fgTmp(liRow, 1)
            lPOI.Price = ValFS(fgTmp(liRow, 5))
            lPOI.PriceType = fgTmp(liRow, 6)
            lPOI.PriceCap = fgTmp(liRow, 2)
            lPOI.Qty = ValFS(fgTmp(liRow, 3))
            lPOI.Amt = ValFS(fgTmp(liRow, 4))
            lPOI.KPType = fgTmp(liRow, 9)
            lPOI.ItemType = fgTmp(liRow, 7)
            lPOI.ItemCode = fgTmp(liRow, Fgtmp_ItemCode)
            lPOI.Remark = fgTmp(liRow, FGTMP_ItemNote)

            lPOI.POSID = gPOSID
            lPOI.UserID = gUserID
            lPOI.StoreID = gStoreID

            If Not lPOI.AddNew(goFC) Then
                GoTo ExitProc
            End If

        Next
        ' Commit, then clear lbTrans so that ExitProc skips the rollback.
        goFC.CommitTrans()
        lbTrans = False

        If lPO.PayedAmt > 0 Then
            SaveSetting("AP601", "LASTPO", "ORDERNO", lPO.OrderNo)
            SaveSetting("AP601", "LASTPO", "ORDERDATE", gvNoByDate)
            SaveSetting("AP601", "LASTPO", "PAID", CStr(lPO.PayedAmt))
        End If

        Dim lsPrinter As String

        lsPrinter = GetSetting("AP7", "KP", "BillPrinter", "")

        frmTM88.Print_PH(lsPrinter, lPO.OrderNo)

        If goFC.GetParamValue("PrintHoldCopy", lsPrintFlag) Then
            lsPrintFlag = UCase(lsPrintFlag)
        End If

        If lsPrintFlag = "Y" Then
            frmTM88.Print_PH(lsPrinter, lPO.OrderNo)
        End If

        ' Clearing happens only on full success, as in HoldToPO.
        ClearWorkData()

        fgTmp.Focus()
        HoldToPO_T2 = True

ExitProc:
        On Error Resume Next
        If lbTrans Then goFC.RollbackTrans()
        Exit Function

ErrorHandler:
        ErrorProc(gPOSID & "_" & "HoldToPO_T2")

        Resume ExitProc
    End Function
    '--------------------------------------------------------------------
    Private Function PrePayToPO(piTypeNO As Integer, psItemName As String) As Boolean
        ' Creates a "PP" header with no PO_I lines, prints two slips, then adds one grid line
        ' carrying the paid amount and recomputes the total.
        On Error GoTo ErrorHandler
        Dim lPO As New PO_H, lsMsg As String
        Dim liSeq As Integer
        Dim lsSeqFea As String
        Dim lsSysPID As String
        Dim lsOrderNo As String
        Dim lrsTmp As FitsRS, lfrmPO As fmToPO
        Dim lOI As OrderItem
        Dim lsPrinter As String

        PrePayToPO = False

        ' When ShowPrePaySave returns False nothing is numbered or saved.
        If Not fmToPO.ShowPrePaySave(lblVipNo.Text) Then GoTo ExitProc

        ' Unlike the hold routines, the sequence key here is the operating date gOPDate, giving
        ' numbers shaped like PPyyMMdd-NNN.
        lsSysPID = FormatFS(gOPDate, "yyyyMMdd")
        If Not goFC.GetNextXXNo("PP", lsSysPID, liSeq, lsSeqFea) Then
            lsMsg = _T("取號錯誤")
            frmMsg.ShowMsg(lsMsg)
            GoTo ExitProc
        End If

        lsOrderNo = "PP" & Mid$(lsSysPID, 3, 6) & "-" & FormatFS(liSeq, "000")

        lfrmPO = fmToPO
        lPO.OrderNo = lsOrderNo
        lPO.OrderType = "PP"
        lPO.AreaCode = liSeq
        lPO.OrderDate = gOPDate
        lPO.ShipDate = lfrmPO.txtShipDate.Text
        lPO.ShipTime = lfrmPO.txtShipTime.Text
        lPO.VIPNo = lfrmPO.txtVIPNo.Text
        lPO.CustName = lfrmPO.txtCustName.Text
        lPO.TEL1 = lfrmPO.txtTEL1.Text
        lPO.TEL2 = lfrmPO.txtTEL2.Text
        lPO.PayedAmt = ValFS(lfrmPO.txtPayedAmt.Text)
        ' Amt equals PayedAmt, so the whole order amount counts as prepaid.
        lPO.Amt = ValFS(lfrmPO.txtPayedAmt.Text)
        lPO.SourceID = gStoreID
        lPO.UserID = gUserID
        lPO.Remark = lfrmPO.txtRemark.Text

        lPO.StoreID = gStoreID

        lfrmPO = Nothing

        ' A single header insert with no transaction; on failure nothing else is done.
        If Not lPO.AddNew(goFC) Then GoTo ExitProc

        If lPO.PayedAmt > 0 Then
            SaveSetting("AP601", "LASTPO", "ORDERNO", lPO.OrderNo)
            SaveSetting("AP601", "LASTPO", "ORDERDATE", gvNoByDate)
            SaveSetting("AP601", "LASTPO", "PAID", CStr(lPO.PayedAmt))
        End If

        lsPrinter = GetSetting("AP7", "KP", "BillPrinter", "")

        ' Two slips are printed, the accounting copy and then the customer copy; DoEvents lets the
        ' form process pending messages between them.
        frmTM88.Print_PP(lsPrinter, lPO.OrderNo, "會計聯")

        DoEvents()

        frmTM88.Print_PP(lsPrinter, lPO.OrderNo, "顧客聯")

        '加item
        lOI = New OrderItem

        ' Looks up the menu item by exact type number and name. The integer piTypeNO is
        ' concatenated directly, while the name is quoted through QuotStr.
        vSQL = "SELECT i.*"
        vSQL = vSQL & " FROM MENUITEM i "
        vSQL = vSQL & " WHERE i.TypeNo = " & piTypeNO
        vSQL = vSQL & "   AND i.ItemName = " & QuotStr(psItemName)

        lrsTmp = goFC.Execute(vSQL)

        ' When no menu item matches, the line gets an empty code, KPType "NI" and ItemType "NS".
        If lrsTmp.EOF Then
            lOI.ItemCode = ""
            lOI.CtrlFlag = ""
            lOI.KPType = "NI"
            lOI.ItemType = "NS"
        Else
            lOI.ItemCode = lrsTmp("ItemCode")
            lOI.CtrlFlag = lrsTmp("CtrlFlag")
            lOI.KPType = lrsTmp("KPtype")
            lOI.ItemType = lrsTmp("ItemType")
        End If

        lOI.ItemName = psItemName
        lOI.TypeNo = piTypeNO
        lOI.Remark = ""
        ' ItemNote links the grid line to the prepayment order number.
        lOI.ItemNote = "PO:" & lsOrderNo
        ' The list prices are set to 0.01, while Price carries the paid amount; a payment of 500
        ' gives Price 500, Qty 1 and Amt 500.
        lOI.Price1 = 0.01D
        lOI.Price2 = 0.01D
        lOI.Price3 = 0.01D
        lOI.Price1Cap = ""
        lOI.Price2Cap = ""
        lOI.Price3Cap = ""
        lOI.Price = lPO.PayedAmt
        lOI.PriceCap = ""
        lOI.PriceType = "1"
        lOI.Qty = 1
        lOI.Amt = lOI.Price
        lOI.RowData = "LK"

        AddFgTmp(lOI)

        ' Moves the grid selection to the last row before CalcTotal recomputes the order total.
        fgTmp.Row = fgTmp.Rows - 1

        CalcTotal()

        PrePayToPO = True

ExitProc:
        ' No transaction is opened in this routine, so ExitProc only leaves the function.
        On Error Resume Next
        Exit Function

ErrorHandler:
        ErrorProc(gPOSID & "_" & "PrePayToPO")

        Resume ExitProc
    End Function
    '--------------------------------------------------------------------

End Class
