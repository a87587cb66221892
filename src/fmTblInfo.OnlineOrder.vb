' Turns one stored online order (a PO_H row and its PO_I lines) into a local table order, then
' prints it. It takes a table sequence number and a check number, then writes an OCHECK. Paid
' orders also get a VCardLog entry. It then writes ORDERI rows: a zero-amount header, one row per
' PO_I line plus optional department and side-dish rows, customer-info rows, and a discount row
' that makes the total match PO_H.Amt. Last it writes the ORDERH, marks the PO_H row as picked up,
' and prints to each printer named in the "AP7"/"KP" settings; any runtime error jumps to PROC_ERR
' and then PROC_EXIT.
Partial Public Class fmTblInfo
    Inherits System.Windows.Forms.Form

    Private Sub AddOrder_PO(ByVal psOrderNo As String, ByVal pTbl As TBLINFO)
        '//Ticket#2016090502000017 外送app整合 20160927
        Dim loRec As FitsRS, loRec2 As FitsRS, loRec3 As FitsRS
        ' lcOrderNo and lcSF are Object, so they take whatever ORDERI hands them without
        ' conversion.
        Dim lcSuffix As String, lcOrderNo As Object, lcOrderPID As String, lcPayType As String
        Dim liSeqNo As Integer, liPrice As Integer, liAmt As Integer, lnTotal As Integer
        Dim loPO_H As PO_H, loOCHECK As OCHECK
        Dim loOH As ORDERH
        Dim loOI As ORDERI, loOI2 As ORDERI, loOI3 As ORDERI
        Dim loACLog As VCardLog
        Dim liRow As Integer, liListNo As Integer, liAmtTotal As Integer, lcKSMark As String, lcSVRShipTime As Object
        Dim ltToday As String, lcCheckNo As String, lcScreenMsg As String, lcPrinter As String, lcShipTime As String
        Dim lcKPrinter As String, lcOKPrinter As String, lcPackPrinter As String, lcOBPrinter As String
        Dim lcPrintPackTime As String, lcPOSID As String, lcREMARK As String, lcTele As String, lcSF As Object
        Dim loPO_I As PO_I, lcItemName As String, lcKTypeC As String, lcKPort As String, lcKPort_C As String
        Dim lcKPTypeP As String, liTypeNo As Integer, lcCustName As Object, lcOrderNote As Object, lcTel1 As Object, lcTel2 As Object, lcShipTel As Object, lcShipAddr As Object, lcRefCheckNo As Object
        Dim liKPType As Integer, lcStr() As String, lcStr2() As String, lcPayTypeYN As String
        Dim i As Integer, j As Integer
        ' lvKeep holds eight ORDERI fields while the same object is reused for the extra
        ' department row. lvListNo carries the last list number out of the item loop.
        Dim lbTakeOut As Boolean, lvListNo As Object, lvKeep() As Object

        ' Every failure after this point goes through ErrorProc and then PROC_EXIT, so the form is
        ' always re-enabled.
        On Error GoTo PROC_ERR


        vSQL = "Select * "
        vSQL = vSQL & " From PO_H"
        vSQL = vSQL & " Where OrderNo = " & QuotStr(psOrderNo)
        ' loRec stays open to the end, because the customer-info rows near the bottom read
        ' CustName, TEL1, TEL2, ShipAddr, ShipTEL1, remark and shiptime from it.
        loRec = goFC.Execute(vSQL)
        ' An unknown order number exits without writing anything.
        If loRec.EOF Then GoTo PROC_EXIT '//找不到外送叫號單資料
        loPO_H = New PO_H(loRec)

        ' Forces a zero or negative SeqCount back to 1 before GetTblSeq runs, so the sequence
        ' taken below starts from a positive counter.
        goFC.SQL = "UPDATE TBLINFO SET SeqCount =  1  WHERE TblName = " & QuotStr(pTbl.TblName) & "  and seqcount <= 0 "
        goFC.Execute()

        liSeqNo = 0
        ' GetTblSeq fills liSeqNo by reference. On failure the message is written to both logs and
        ' shown on screen, and nothing else is written.
        If Not GetTblSeq(gvNoByDate, pTbl.AreaNo, pTbl.TblNo, pTbl.TblName, liSeqNo) Then
            lcScreenMsg = gPOSID & "_" & _T("取號錯誤") & ":" & pTbl.AreaNo & "/" & pTbl.TblNo & "/" & pTbl.TblName
            WriteLog(lcScreenMsg)
            WriteAPLog(App.EXEName, "AddOrder_PO", lcScreenMsg)
            frmMsg.ShowMsg(lcScreenMsg)
            GoTo PROC_EXIT
        Else
            ' Order PID is table name, dash, sequence; for example table "A1" with sequence 5
            ' gives "A1-5". Every ORDERI and the ORDERH below share it.
            lcOrderPID = pTbl.TblName & "-" & liSeqNo
        End If

        lcCheckNo = ""
        liListNo = 0
        ' One timestamp is taken once and stamped as OrderTime on every ORDERI row. The print
        ' calls pass the same value to pick out this batch.
        lcShipTime = Format(Now, "HH:mm:ss")
        ' getNextCheckNo fills both the check number and liListNo. If it returns False the order
        ' is abandoned before any row is added.
        If getNextCheckNo(lcCheckNo, liListNo) = False Then GoTo PROC_EXIT
        ' The paid flag is passed to the order print only when the PrintOrderShowPOPaid parameter
        ' exists; a missing parameter leaves lcPayTypeYN empty.
        If Not goFC.GetParamValue("PrintOrderShowPOPaid", lcPayTypeYN) Then
            lcPayTypeYN = ""
        Else
            lcPayTypeYN = UCase(lcPayTypeYN)
        End If

        ' An empty PayType counts as unpaid ("N"); any value counts as paid online ("Y").
        If loPO_H.PayType = "" Then
            lcPayType = "N"
        Else
            lcPayType = "Y"
        End If

        ' Takeout is set by a remark starting with "外帶" or by either of two ShipTerm values. It
        ' controls the remark prefix added to item lines below.
        If LeftFS(loPO_H.Remark, 2) = "外帶" Then
            lbTakeOut = True
        ElseIf loPO_H.ShipTerm = "外送" Or loPO_H.ShipTerm = "來店自取" Then
            lbTakeOut = True
        Else
            lbTakeOut = False
        End If

        '建立 OCHECK
        loOCHECK = New OCHECK
        loOCHECK.BillTime = ""
        loOCHECK.PayType = loPO_H.PayType
        loOCHECK.CashAmt = 0
        loOCHECK.CheckAmt = loPO_H.Amt
        loOCHECK.CheckDate = gOPDate
        loOCHECK.CheckNo = ""
        loOCHECK.CustCount01 = 0
        loOCHECK.CustCount02 = 0
        loOCHECK.CustCount03 = 0
        loOCHECK.CustCount04 = 0
        loOCHECK.CheckNo = lcCheckNo
        loOCHECK.CustNo = ""
        loOCHECK.CustTotal = 1
        loOCHECK.DeductAmt = 0
        loOCHECK.DelMark = ""
        loOCHECK.Discount = 0
        loOCHECK.POSID = gPOSID
        loOCHECK.VIPNO = ""
        loOCHECK.OrderAmt = loPO_H.Amt
        loOCHECK.PayAmt1 = 0
        loOCHECK.PayAmt2 = 0
        loOCHECK.PayAmt3 = 0
        loOCHECK.PayAmt4 = 0
        loOCHECK.Service = 0
        loOCHECK.ServID = ""
        loOCHECK.ShiftID = ""
        loOCHECK.ShiftName = ""
        loOCHECK.StoreID = ""
        loOCHECK.Tax = 0
        loOCHECK.UserID = gUserID
        ' With no PayType the whole amount is booked as cash. For example Amt 350 gives CashAmt
        ' 350; a paid order keeps CashAmt 0.
        If loOCHECK.PayType = "" Then
            loOCHECK.CashAmt = loOCHECK.CheckAmt
        End If

        loOCHECK.AddNew(goFC)
        ' Only online-paid orders get a VCardLog entry. Its TxnType depends on OrderType, and the
        ' PO order number is stored in CardNo.
        If loOCHECK.PayType <> "" Then
            '//Ticket#2016090502000017 外送app整合 20160927
            loACLog = New VCardLog
            If loPO_H.OrderType = "TGV2" Then
                loACLog.TxnType = "TGV2線上付款"
            ElseIf loPO_H.OrderType = "ND" Then
                loACLog.TxnType = "ND線上付款"
            Else
                loACLog.TxnType = "線上付款"
            End If
            loACLog.Remark = loPO_H.INVCustName
            loACLog.CardNo = psOrderNo
            loACLog.POSID = gPOSID
            loACLog.TxnPoint = 0
            loACLog.TxnAmt = loPO_H.Amt
            loACLog.RefCheckNo = lcCheckNo
            loACLog.TxnDate = gOPDate
            loACLog.TxnDept = gStoreID
            loACLog.UserID = gUserID
            ' A failed VCardLog write is only logged; the order import carries on.
            If loACLog.AddNew(goFC) = False Then
                lcScreenMsg = gPOSID & "_AddOrder_PO: " & lcCheckNo & _T(" : 寫入VCardLog失敗")
                WriteLog(lcScreenMsg)
            End If
            '//end 20160927
        End If

        ' Lines are read in rno order, so ListNo follows the order's own line sequence.
        goFC.SQL = "Select * from po_i where orderno = " & QuotStr(psOrderNo) & " order by rno "
        loRec2 = goFC.Execute()
        liAmtTotal = 0
        lnTotal = 0

        ' The header row goes in only when the order has lines. It takes ListNo 1 with zero price
        ' and amount.
        If Not loRec2.EOF Then
            loOI2 = New ORDERI
            lnTotal = lnTotal + 1
            loOI2.Amt = 0
            loOI2.CtrlFlag = ""
            loOI2.DelMark = ""
            loOI2.ItemCode = ""
            loOI2.ItemName = loPO_H.OrderType & _T("點單")
            loOI2.ItemRemark = "PO:" & loPO_H.OrderNo
            loOI2.ItemType = "-"
            loOI2.KPMark = ""
            loOI2.KPort = "P"
            loOI2.Remark = "PO:" & loPO_H.OrderNo
            loOI2.ServType = ""
            loOI2.StoreID = ""
            loOI2.TblName = pTbl.TblName
            loOI2.TblSeq = liSeqNo
            loOI2.TypeNo = 0
            loOI2.UserID = gUserID

            loOI2.RefKPType = ""
            loOI2.Qty = 1
            loOI2.Price = 0
            loOI2.PriceCap = ""
            loOI2.PriceType = "1"
            loOI2.POSID = gPOSID
            loOI2.OrderUserID = gUserID
            loOI2.OrderTime = lcShipTime
            loOI2.OrderPID = lcOrderPID
            loOI2.OrderDate = gOPDate
            loOI2.ListNo = lnTotal
            loOI2.KSMark = ""
            loOI2.RefCheckNo = lcCheckNo

            loOI2.AddNew(goFC)
        End If

        loRec3 = goFC.Execute(vSQL)
        While Not loRec2.EOF
            loPO_I = New PO_I(loRec2)
            loOI = New ORDERI

            ' TypeNo as a number; 900 and above skips the takeout remark prefix below.
            liKPType = CInt(ValFS(loPO_I.TypeNo))
            lcKTypeC = loPO_I.KPType

            lnTotal = lnTotal + 1
            loOI.Amt = ValFS(loPO_I.Amt)
            loOI.CtrlFlag = ""
            loOI.DelMark = ""
            loOI.ItemCode = loPO_I.ItemCode
            loOI.ItemName = loPO_I.ItemName
            loOI.ItemRemark = loPO_I.Remark
            loOI.ItemType = loPO_I.ItemType
            loOI.KPMark = ""
            ' KPort is "P" followed by the raw KPType, slash included when there is one.
            loOI.KPort = "P" & loPO_I.KPType  '//標記點菜完成時是否印出明細
            loOI.Remark = loPO_I.Remark
            loOI.ServType = ""

            ' The prefix text depends on gvCustApp. For "LY9T" no prefix is added when KPType is
            ' "B".
            If lbTakeOut And liKPType < 900 Then
                Select Case gvCustApp
                    Case "LY9Y"
                        loOI.Remark = "外帶/" & loPO_I.Remark
                    Case "LY9T"
                        If lcKTypeC <> "B" Then
                            loOI.Remark = "外帶盒/" & loPO_I.Remark
                        End If
                End Select
            End If


            '//備註自動帶入 註記小菜.... 
            If LeftFS(gvCustApp, 3) = "LY9" Then
                ' Strips price tags from remarks. "$100" is removed before "$10", and "$10" and
                ' "$5" come last. Otherwise "$100" would leave "0" behind and "$55" would leave
                ' "5".
                If InStr(loOI.Remark, "$") > 0 Then
                    loOI.Remark = Replace(loOI.Remark, "$" & "15", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "20", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "25", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "30", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "35", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "40", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "45", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "50", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "55", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "60", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "65", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "70", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "75", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "80", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "85", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "90", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "95", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "100", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "10", "")
                    loOI.Remark = Replace(loOI.Remark, "$" & "5", "")
                End If
            End If

            ' ServType is set to "外帶" by a remark prefix, by an area number of 90 or more, or by a
            ' table name starting with "外帶" or "外送". Otherwise it stays empty.
            If LeftFS(loOI.Remark, 2) = _T("外帶") Then
                loOI.ServType = _T("外帶")
            ElseIf Val(pTbl.AreaNo) >= 90 Then
                loOI.ServType = _T("外帶")
            Else
                Select Case LeftFS(pTbl.TblName, 2)
                    Case _T("外帶"), _T("外送")
                        loOI.ServType = _T("外帶")
                End Select
            End If

            loOI.StoreID = ""
            loOI.TblName = pTbl.TblName
            loOI.TblSeq = liSeqNo
            loOI.TypeNo = loPO_I.TypeNo
            loOI.UserID = gUserID

            loOI.RefKPType = loPO_I.KPType
            loOI.Qty = loPO_I.Qty
            loOI.Price = loPO_I.Price
            loOI.PriceCap = loPO_I.PriceCap
            loOI.PriceType = loPO_I.PriceType
            loOI.POSID = gPOSID
            loOI.OrderUserID = gUserID
            loOI.OrderTime = lcShipTime
            loOI.OrderPID = lcOrderPID
            loOI.OrderDate = gOPDate
            loOI.ListNo = lnTotal
            loOI.KSMark = ""
            loOI.RefCheckNo = lcCheckNo


            ' A KPType such as "A/B" names two kitchen departments. liRow is 2, lcKPort becomes
            ' "AB" and RefKPType becomes "A". Without a slash lcKPort stays empty and no extra row
            ' is made.
            liRow = InStr(1, loPO_I.KPType, "/")
            lcKPort = ""
            If liRow > 0 Then
                lcKPort = Mid(loPO_I.KPType, 1, 1) & Mid(loPO_I.KPType, liRow + 1)
                loOI.RefKPType = Mid(loPO_I.KPType, 1, liRow - 1)
            End If
            loOI.AddNew(goFC)
            ' The total is taken before any side-dish split. Splitting moves value between rows
            ' without changing their sum when Amt equals Price times Qty.
            liAmtTotal = liAmtTotal + loOI.Amt
            '//多部門處理
            If lcKPort <> "" And loOI.KPort <> "補單" Then
                lvKeep = New Object() {loOI.TypeNo, loOI.Price, loOI.Amt, loOI.ItemName, loOI.KPort, loOI.RefKPType, loOI.ItemCode, loOI.RNo}
                loOI.TypeNo = 999
                loOI.Price = 0
                loOI.Amt = 0
                loOI.ItemName = loOI.ItemName & ".."
                loOI.KPort = "P" & lcKPort
                loOI.RefKPType = lcKPort
                loOI.ItemCode = ""
                If loOI.AddNew(goFC) = False Then WriteLog(_T("新增多部門出單明細失敗."))
                ' All eight saved fields, RNo included, are put back, so the side-dish step below
                ' works on the item's own price, amount and row key.
                loOI.TypeNo = lvKeep(0)
                loOI.Price = lvKeep(1)
                loOI.Amt = lvKeep(2)
                loOI.ItemName = lvKeep(3)
                loOI.KPort = lvKeep(4)
                loOI.RefKPType = lvKeep(5)
                loOI.ItemCode = lvKeep(6)
                loOI.RNo = lvKeep(7)
            End If '//end 多部門處理
            '//自動轉入小菜
            If loPO_H.OrderType = "ND" Then
                lcSF = loOI.TblSeq
                lcOrderNo = loOI.OrderPID
                lcRefCheckNo = loOI.RefCheckNo
                lcCustName = loRec("CustName")
                lcTel2 = loRec("TEL2")
                lcTel1 = loRec("TEL1")
                lcShipAddr = loRec("ShipAddr")
                lcShipTel = loRec("ShipTEL1")
                lcOrderNote = loRec("remark")
                lcSVRShipTime = loRec("shiptime")
                If loOI.Remark <> "" Then
                    lcStr = Split(loOI.Remark, ".")
                    For i = 0 To UBound(lcStr)
                        'begin 判斷有無小菜產生
                        vSQL = "Select * from menuitem"
                        vSQL = vSQL & " where typeno ='999' and itemname = " & QuotStr(lcStr(i))
                        loRec3 = goFC.Execute(vSQL)
                        If Not loRec3.EOF Then
                            loOI3 = New ORDERI
                            lnTotal = lnTotal + 1
                            ' Worked example: remark "X.Y", where "Y" is priced 15, on an item
                            ' with Price 100 and Qty 2. The side row gets Amt 30. The main row
                            ' becomes Price 85, Amt 170, remark "X".
                            loOI3.Amt = Val(loRec3("price1")) * Val(loOI.Qty)
                            loOI3.CtrlFlag = ""
                            loOI3.DelMark = ""
                            loOI3.ItemCode = ""
                            loOI3.ItemName = loRec3("itemname")
                            loOI3.ItemRemark = loRec3("remark")
                            loOI3.ItemType = loRec3("itemtype")
                            loOI3.KPMark = ""
                            loOI3.KPort = "P" & loRec3("kptype")  '//標記點菜完成時是否印出明細
                            loOI3.Remark = loRec3("remark")
                            loOI3.ServType = loOI.ServType
                            loOI3.StoreID = loOI.StoreID
                            loOI3.TblName = pTbl.TblName
                            loOI3.TblSeq = loOI.TblSeq
                            loOI3.TypeNo = 199
                            loOI3.UserID = gUserID
                            loOI3.RefKPType = ""
                            loOI3.Qty = loOI.Qty
                            loOI3.Price = loRec3("price1")
                            loOI3.PriceCap = ""
                            loOI3.PriceType = "1"
                            loOI3.POSID = gPOSID
                            loOI3.OrderUserID = gUserID
                            loOI3.OrderTime = lcShipTime
                            loOI3.OrderPID = loOI.OrderPID
                            loOI3.OrderDate = gOPDate
                            loOI3.ListNo = lnTotal
                            loOI3.KSMark = ""

                            loOI3.RefCheckNo = loOI.RefCheckNo

                            loOI3.AddNew(goFC)

                            ' Adding a "." before replacing makes the last piece match too. The
                            ' leftover trailing dot is then trimmed.
                            loOI.Remark = Replace(loOI.Remark & ".", lcStr(i) & ".", "")
                            If loOI.Remark.EndsWith(".") Then loOI.Remark = Mid(loOI.Remark, 1, Len(loOI.Remark) - 1)
                            loOI.Price = Val(loOI.Price) - Val(loOI3.Price)
                            loOI.Amt = Val(loOI.Price) * Val(loOI.Qty)

                            ' The main row is already stored, so its new remark, price and amount
                            ' are written back by RNo.
                            vSQL = "UPDATE ORDERI SET REMARK = " & QuotStr(loOI.Remark)
                            vSQL = vSQL & " , price = " & loOI.Price
                            vSQL = vSQL & ", amt = " & loOI.Amt
                            vSQL = vSQL & " WHERE RNO = " & QuotStr(loOI.RNo)
                            goFC.Execute(vSQL)
                        End If
                        'end 判斷有無小菜產生
                    Next
                End If
            End If '//END 自動轉入小菜

            ' Records the last list number used, including side-dish rows, so the customer-info
            ' rows continue from it.
            lvListNo = lnTotal
            loRec2.MoveNext()
        End While

        ' The customer-info rows reuse one ORDERI object. Only ItemName and ListNo change between
        ' AddNew calls, so each row keeps zero price, TypeNo 999 and KPort "P".
        loOI = New ORDERI
        lvListNo = lvListNo + 1
        loOI.Amt = 0
        loOI.CtrlFlag = ""
        loOI.DelMark = ""
        loOI.ItemCode = ""
        loOI.ItemName = "顧客:" & loRec("CustName")
        loOI.ItemRemark = ""
        loOI.ItemType = ""
        loOI.KPMark = ""
        loOI.KPort = "P" '//標記點菜完成時是否印出明細
        loOI.Remark = ""
        loOI.ServType = ""
        loOI.StoreID = ""
        loOI.TblName = pTbl.TblName
        loOI.TblSeq = liSeqNo
        loOI.TypeNo = 999
        loOI.UserID = gUserID

        loOI.RefKPType = ""
        loOI.Qty = 1
        loOI.Price = 0
        loOI.PriceCap = ""
        loOI.PriceType = ""
        loOI.POSID = gPOSID
        loOI.OrderUserID = gUserID
        loOI.OrderTime = lcShipTime
        loOI.OrderPID = lcOrderPID
        loOI.OrderDate = gOPDate
        loOI.ListNo = lvListNo
        loOI.KSMark = ""
        loOI.RefCheckNo = lcCheckNo

        loOI.AddNew(goFC)

        lvListNo = lvListNo + 1
        loOI.ItemName = "載具:" & loRec("TEL2")
        loOI.ListNo = lvListNo
        loOI.AddNew(goFC)

        lvListNo = lvListNo + 1
        loOI.ItemName = "電話:" & loRec("TEL1")
        loOI.ListNo = lvListNo
        loOI.AddNew(goFC)

        lvListNo = lvListNo + 1
        loOI.ItemName = "收貨地址:" & loRec("ShipAddr")
        loOI.ListNo = lvListNo
        loOI.AddNew(goFC)

        lvListNo = lvListNo + 1
        loOI.ItemName = "收貨電話:" & loRec("ShipTEL1")
        loOI.ListNo = lvListNo
        loOI.AddNew(goFC)

        lvListNo = lvListNo + 1
        loOI.ItemName = "備註:" & loRec("remark")
        loOI.ListNo = lvListNo
        loOI.AddNew(goFC)

        lvListNo = lvListNo + 1
        loOI.ItemName = "取餐時間:" & loRec("shiptime")
        loOI.ListNo = lvListNo
        loOI.AddNew(goFC)

        ' Any gap between the order total and the summed item amounts becomes a "點單折扣" row. For
        ' example Amt 300 against items totalling 320 gives a row of -20; equal totals add no row.
        liPrice = loPO_H.Amt - liAmtTotal
        If liPrice <> 0 Then
            loOI2 = New ORDERI
            ' The discount row takes the number right after the last customer-info row. lvListNo
            ' itself is not advanced.
            lnTotal = lvListNo + 1
            loOI2.Amt = liPrice
            loOI2.CtrlFlag = ""
            loOI2.DelMark = ""
            loOI2.ItemCode = ""
            loOI2.ItemName = "點單折扣"
            loOI2.ItemRemark = "PO:" & loPO_H.OrderNo
            loOI2.ItemType = "-"
            loOI2.KPMark = ""
            loOI2.KPort = "P"
            loOI2.Remark = "PO:" & loPO_H.OrderNo
            loOI2.ServType = ""
            loOI2.StoreID = ""
            loOI2.TblName = pTbl.TblName
            loOI2.TblSeq = liSeqNo
            loOI2.TypeNo = 0
            loOI2.UserID = gUserID

            loOI2.RefKPType = "DO"
            loOI2.Qty = 1
            loOI2.Price = liPrice
            loOI2.PriceCap = ""
            loOI2.PriceType = "1"
            loOI2.POSID = gPOSID
            loOI2.OrderUserID = gUserID
            loOI2.OrderTime = lcShipTime
            loOI2.OrderPID = lcOrderPID
            loOI2.OrderDate = gOPDate
            loOI2.ListNo = lnTotal
            loOI2.KSMark = ""
            loOI2.RefCheckNo = lcCheckNo

            loOI2.AddNew(goFC)
        End If

        loOH = New ORDERH

        lcREMARK = ""
        ' The ORDERH remark is the order number's text before the first "_"; for example "ABC_123"
        ' gives "ABC". With no underscore it is empty.
        liRow = InStr(loPO_H.OrderNo, "_")
        If liRow > 0 Then lcREMARK = Mid(loPO_H.OrderNo, 1, liRow - 1)
        '外場電話
        lcTele = loPO_H.TEL1

        loOH.AreaNo = pTbl.AreaNo
        loOH.BillTime = ""
        loOH.CustCount01 = 0
        loOH.CustCount02 = 0
        loOH.CustCount03 = 0
        loOH.CustCount04 = 0
        loOH.CustTotal = 1
        loOH.OrderAmt = loPO_H.Amt
        loOH.OrderDate = gOPDate
        loOH.OrderPID = lcOrderPID
        loOH.POSID = gPOSID

        loOH.Remark = lcREMARK
        ' For LY9 customers an empty remark falls back to the order's TEL1.
        If LeftFS(gvCustApp, 3) = "LY9" Then
            If lcREMARK = "" And lcTele <> "" Then loOH.Remark = lcTele

        End If
        loOH.ServID = ""
        loOH.StoreID = ""
        loOH.TblName = pTbl.TblName
        loOH.TblNo = pTbl.TblNo
        loOH.TblSeq = liSeqNo
        loOH.UserID = gUserID
        loOH.CheckNo = lcCheckNo

        loOH.AddNew(goFC)

        '//更新PO.status
        vSQL = "Update PO_H set status =" & QuotStr("已取貨")
        vSQL = vSQL & " , UpdUserID = " & QuotStr(gUserID)
        vSQL = vSQL & " , UpdDate = " & gGetDate
        '//Ticket#2016090502000017 外送app整合 20160927
        vSQL = vSQL & " , InvType = '' "
        vSQL = vSQL & " Where OrderNo = " & QuotStr(psOrderNo)
        goFC.Execute(vSQL)
        '//end 更新PO.status

        lcPrinter = GetSetting("AP7", "KP", "OrderPrinter", "")
        ' An empty OrderPrinter setting skips the order print. With mvPrintOrderCopy "Y" the same
        ' ticket prints twice, and the paid flag goes to both copies when enabled.
        Select Case lcPrinter
            Case ""
            Case Else
                If lcPayTypeYN = "" Then
                    Call frmTM88.PrintOrderS1(lcOrderPID, lcShipTime, lcPrinter)
                Else
                    Call frmTM88.PrintOrderS1(lcOrderPID, lcShipTime, lcPrinter, , , , lcPayType)
                End If
                If mvPrintOrderCopy = "Y" Then
                    If lcPayTypeYN = "" Then
                        Call frmTM88.PrintOrderS1(lcOrderPID, lcShipTime, lcPrinter)
                    Else
                        Call frmTM88.PrintOrderS1(lcOrderPID, lcShipTime, lcPrinter, , , , lcPayType)
                    End If
                End If
        End Select

        '----------出單到生產線-----------
        lcKPrinter = GetSetting("AP7", "KP", "OK_Printer", "")
        Select Case lcKPrinter
            Case ""
            Case Else
                ' Several printer names can be split by "," or "/"; the comma is checked first.
                ' InStr must be above 1, so a list that starts with a separator is sent as one
                ' name. For example "K1,K2" makes two Print_KList calls.
                If InStr(lcKPrinter, ",", CompareMethod.Text) > 1 Then
                    lcStr = Split(lcKPrinter, ",")
                    For i = 0 To UBound(lcStr)
                        lcKPrinter = lcStr(i)
                        Call frmTM88.Print_KList(lcOrderPID, lcShipTime, lcKPrinter)
                    Next
                ElseIf InStr(lcKPrinter, "/", CompareMethod.Text) > 1 Then
                    lcStr = Split(lcKPrinter, "/")
                    For i = 0 To UBound(lcStr)
                        lcKPrinter = lcStr(i)
                        Call frmTM88.Print_KList(lcOrderPID, lcShipTime, lcKPrinter)
                    Next
                Else
                    Call frmTM88.Print_KList(lcOrderPID, lcShipTime, lcKPrinter)
                End If
        End Select

        '本廚列印
        lcOBPrinter = GetSetting("AP7", "KP", "OB_Printer", "")
        ' Same list handling as the kitchen printers. The extra True argument to Print_KList marks
        ' these prints as the OB printer kind.
        Select Case lcOBPrinter
            Case ""
            Case Else
                If InStr(lcOBPrinter, ",", CompareMethod.Text) > 1 Then
                    lcStr = Split(lcOBPrinter, ",")
                    For i = 0 To UBound(lcStr)
                        lcOBPrinter = lcStr(i)
                        Call frmTM88.Print_KList(lcOrderPID, lcShipTime, lcOBPrinter, True)
                    Next
                ElseIf InStr(lcOBPrinter, "/", CompareMethod.Text) > 1 Then
                    lcStr = Split(lcOBPrinter, "/")
                    For i = 0 To UBound(lcStr)
                        lcOBPrinter = lcStr(i)
                        Call frmTM88.Print_KList(lcOrderPID, lcShipTime, lcOBPrinter, True)
                    Next
                Else
                    Call frmTM88.Print_KList(lcOrderPID, lcShipTime, lcOBPrinter, True)
                End If

        End Select

        '//列印打包單
        If gvPrintPackALL = "Y" Then
            lcPrintPackTime = ""
        Else
            lcPrintPackTime = Format(Now, "HH:mm:ss")
        End If

        lcPackPrinter = GetSetting("AP7", "KP", "PackPrinter", "")
        ' The pack slip prints only when PackPrinter is set, and a second copy prints when
        ' mvPrintPackCopy is "Y".
        Select Case lcPackPrinter
            Case ""
            Case Else
                Call frmTM88.PrintPack(lcOrderPID, lcPrintPackTime, lcPackPrinter)
                If mvPrintPackCopy = "Y" Then
                    Call frmTM88.PrintPack(lcOrderPID, lcPrintPackTime, lcPackPrinter)
                End If
        End Select

' Normal exit, early exits and errors all come here. Errors are ignored while the form is
' re-enabled.
PROC_EXIT:
        On Error Resume Next
        Enabled = True
        Exit Sub

PROC_ERR:
        ' ErrorProc gets the routine name. Control then goes to PROC_EXIT, so the Resume Next
        ' after it is never reached.
        ErrorProc("fmTblInfo_AddOrder_PO")
        GoTo PROC_EXIT
        Resume Next
    End Sub

End Class
