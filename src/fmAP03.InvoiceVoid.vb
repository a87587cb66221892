' Voids an existing invoice and records an offsetting reversal, and creates one-line checks that
' get an invoice printed. InvVoidSet must run first: after the user confirms, it voids the chosen
' invoice, reloads that sale's lines from a temp file into fgTmp, recalculates totals and stores
' the voided amount in mbInvVoidAmt. InvVoidCheck then reads fgTmp and mbInvVoidAmt and writes a
' negated check, order header and order lines, plus a refund line. genInvoiceTxnS and
' GenInvoiceNoTxn each write a check, an order header and one order line inside a goFC
' transaction, then print an invoice for that check. All of them share the form's table fields
' (msAreaNo, msTblNo, msTblName) and take check numbers from getNextCheckNo.
Option Strict Off
Option Explicit On
Imports ADODB
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports VSPrinter8Lib

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' fgTmp column holding the item remark; InvVoidSet also uses its value, 10, as the required
    ''' length of an invoice number.
    ''' </summary>
    Private Const FGTMP_ItemNote As Integer = 10
    ''' <summary>
    ''' fgTmp column whose value genInvoiceTxnS copies into ORDERI.ItemCode.
    ''' </summary>
    Private Const Fgtmp_ItemCode As Integer = 14
    Private Const FGTMP_Price2Cap As Integer = 20
    ''' <summary>
    ''' Writes a reversal of the sale loaded into fgTmp by InvVoidSet, with every amount and
    ''' quantity negated. pdRefuncAmt returns the refund, still positive. Returns True only when the
    ''' check, the header, every item line and the refund line were all added.
    ''' </summary>
    Private Function InvVoidCheck(ByVal psNewCheckNo As String, ByVal pdNewCheckAmt As Decimal, ByRef pdRefuncAmt As Decimal) As Boolean
        On Error GoTo LERR
        On Error GoTo LERR
        Dim vlCheckAmt As Decimal
        Dim vlLookup As String
        Dim vlOrderAmt As Decimal
        Dim vlRefuncAmt As Decimal
        Dim vlNewOrderAmt As Decimal
        Dim vlDiffAmt As Decimal

        InvVoidCheck = False
        vlRefuncAmt = 0
        ' A refund exists only when the voided invoice was larger than the new payment. For
        ' example, with mbInvVoidAmt 500 and pdNewCheckAmt 300, the refund is 200 and the user is
        ' shown it; otherwise the refund stays 0.
        If mbInvVoidAmt > pdNewCheckAmt Then
            vlRefuncAmt = mbInvVoidAmt - pdNewCheckAmt
            vlLookup = _T("應退款項:") & vlRefuncAmt
            frmMsg.ShowMsg(vlLookup, "")
        End If
        pdRefuncAmt = vlRefuncAmt

        Dim vlOrderH As ORDERH
        Dim vlOrderI As ORDERI
        Dim vlCheck As OCHECK
        Dim vlRow As Integer
        Dim vlOrderPID As String
        Dim vlBillTime As String
        Dim vlTblSeq As Integer
        Dim vlCheckSeq As Integer
        Dim vlCheckNo As String
        Dim vlBillTime2 As String

        ' The check number and its sequence are reserved before any record is built; if this
        ' fails, nothing is written.
        If Not getNextCheckNo(vlCheckNo, vlCheckSeq) Then
            vlLookup = "編號程序錯誤, 無法作業!"
            frmMsg.ShowMsg(vlLookup, "")
            Exit Function
        End If

        ' BillTime keeps only hours and minutes for the check and header, while the seconds form
        ' below goes to each item's OrderTime.
        vlBillTime = Format(Now, "HH:mm")

        vlTblSeq = 0
        vlBillTime2 = Format(Now, "HH:mm:ss")
        ' With table service on, the table sequence comes from GetTblSeq for the current area and
        ' table. Otherwise the check sequence is reused as the table sequence.
        If gsTableService = "Y" Then
            If Not GetTblSeq(gvNoByDate, msAreaNo, msTblNo, msTblName, vlTblSeq) Then
                vlLookup = _T("取號錯誤") & ":" & msAreaNo & "/" & msTblNo & "/" & msTblName
                WriteAPLog(App.EXEName, "InvVoidCheck", vlLookup)
                frmMsg.ShowMsg(vlLookup, "")
                Exit Function
            End If
        Else
            vlTblSeq = vlCheckSeq
        End If

        ' The order key is the table name plus the sequence, for example "A1-7".
        vlOrderPID = msTblName & "-" & vlTblSeq

        vlOrderAmt = 0
        vlDiffAmt = 0
        ' The refund is added back to both totals. With payment 300, refund 200 and
        ' lblOrderAmt.Tag 450, vlCheckAmt is 500 and vlNewOrderAmt is 650.
        vlCheckAmt = pdNewCheckAmt + vlRefuncAmt
        vlNewOrderAmt = lblOrderAmt.Tag + vlRefuncAmt
        If vlCheckAmt > vlNewOrderAmt Then
            vlOrderAmt = vlNewOrderAmt - vlCheckAmt
        Else
            vlDiffAmt = vlCheckAmt - vlNewOrderAmt
        End If

        ' Negating turns the records into reversals, so in the example CheckAmt and CashAmt are
        ' -500, OrderAmt is -650 and the refund is -200.
        vlCheckAmt = vlCheckAmt * -1
        vlNewOrderAmt = vlNewOrderAmt * -1
        vlRefuncAmt = vlRefuncAmt * -1

        vlOrderH = New ORDERH
        vlOrderI = New ORDERI
        vlCheck = New OCHECK

        vlCheck.CheckNo = vlCheckNo
        vlCheck.BillTime = vlBillTime
        vlCheck.UserID = gUserID
        vlCheck.POSID = gPOSID
        vlCheck.StoreID = gStoreID
        vlCheck.CheckDate = gOPDate
        vlCheck.OrderAmt = vlNewOrderAmt
        vlCheck.CheckAmt = vlCheckAmt
        vlCheck.CashAmt = vlCheckAmt
        vlCheck.PayType = ""
        vlCheck.PayAmt1 = 0
        vlCheck.PayAmt2 = 0
        vlCheck.PayAmt3 = 0
        vlCheck.PayAmt4 = 0
        vlCheck.CustTotal = 0
        vlCheck.CustCount01 = 0
        vlCheck.CustCount02 = 0
        vlCheck.CustCount03 = 0
        vlCheck.CustCount04 = 0

        vlOrderH.OrderPID = vlOrderPID
        vlOrderH.TblSeq = vlTblSeq
        vlOrderH.OrderDate = vlCheck.CheckDate
        vlOrderH.AreaNo = msAreaNo
        vlOrderH.TblNo = msTblNo
        vlOrderH.TblName = msTblName
        vlOrderH.OrderAmt = vlNewOrderAmt
        vlOrderH.CustTotal = 0
        vlOrderH.CustCount01 = 0
        vlOrderH.CustCount02 = 0
        vlOrderH.CustCount03 = 0
        vlOrderH.CustCount04 = 0
        vlOrderH.CheckNo = vlCheckNo
        vlOrderH.BillTime = vlBillTime
        vlOrderH.ServID = gUserID
        vlOrderH.UserID = gUserID
        vlOrderH.POSID = gPOSID
        vlOrderH.StoreID = gStoreID
        vlOrderH.Remark = _T("作廢沖銷")

        ' The check is added first, then the header, then the lines. Each is added straight
        ' through goFC with no transaction here, so an early exit keeps the records already added
        ' and returns False.
        If Not vlCheck.AddNew(goFC) Then
            vlLookup = _T("InvVoidCheck寫入結帳檔錯誤!")
            Exit Function
        End If

        If Not vlOrderH.AddNew(goFC) Then
            vlLookup = _T("InvVoidCheck寫入點單主檔錯誤!")

            Exit Function
        Else
            ' Header fields are copied to vlOrderI once; the same object is then refilled and
            ' added for each grid row.
            vlOrderI.OrderPID = vlOrderH.OrderPID
            vlOrderI.TblName = vlOrderH.TblName
            vlOrderI.TblSeq = vlOrderH.TblSeq
            vlOrderI.OrderDate = vlOrderH.OrderDate
            vlOrderI.OrderTime = vlBillTime2
            vlOrderI.POSID = gPOSID
            vlOrderI.OrderUserID = gUserID
            vlOrderI.RefCheckNo = vlOrderH.CheckNo
            ' Row 0 of fgTmp is skipped and rows 1 to Rows-1 are the sale lines.
            For vlRow = 1 To fgTmp.Rows - 1
                vlOrderI.TypeNo = fgTmp.Item(vlRow, 8)
                vlOrderI.ListNo = fgTmp.Item(vlRow, 0)
                vlOrderI.ItemName = fgTmp.Item(vlRow, 1)
                vlOrderI.ItemType = fgTmp.Item(vlRow, 7)
                vlOrderI.Price = fgTmp.Item(vlRow, 5)
                ' Quantity and amount are negated per line, so a line of qty 2 and amount 180 is
                ' stored as -2 and -180. The unit price keeps its sign.
                vlOrderI.Qty = fgTmp.Item(vlRow, 3) * -1
                vlOrderI.Amt = fgTmp.Item(vlRow, 4) * -1
                vlOrderI.PriceType = fgTmp.Item(vlRow, 6)
                vlOrderI.PriceCap = fgTmp.Item(vlRow, 2)

                vlOrderI.KPort = _T("沖銷")
                vlOrderI.RefKPType = fgTmp.Item(vlRow, 9)
                vlOrderI.Remark = fgTmp.Item(vlRow, FGTMP_ItemNote)
                vlOrderI.DelMark = ""
                vlOrderI.ServType = ""

                If Not vlOrderI.AddNew(goFC) Then
                    vlLookup = _T("InvVoidCheck新增點單明細失敗.")
                    Exit Function
                End If
            Next

            ' A final line records the refund. Its ListNo is fgTmp.Rows, one past the last grid
            ' row; with three sale rows Rows is 4, so this line gets 4.
            vlOrderI.TypeNo = 0
            vlOrderI.ListNo = fgTmp.Rows
            vlOrderI.ItemName = _T("退貨退款")
            vlOrderI.ItemType = "NS"
            ' vlRefuncAmt is already negated here, so a 200 refund is stored as Price and Amt -200
            ' with Qty 1. When there is no refund, this line still gets written, with 0.
            vlOrderI.Price = vlRefuncAmt
            vlOrderI.Qty = 1
            vlOrderI.Amt = vlRefuncAmt
            vlOrderI.PriceType = "1"
            vlOrderI.PriceCap = ""

            vlOrderI.KPort = "沖銷"
            vlOrderI.RefKPType = ""
            vlOrderI.Remark = ""
            vlOrderI.DelMark = ""
            vlOrderI.ServType = ""

            If Not vlOrderI.AddNew(goFC) Then
                vlLookup = _T("InvVoidCheck新增點單明細失敗.")
                Exit Function
            End If

            InvVoidCheck = True
        End If

LEXIT:
        On Error Resume Next
        Exit Function
LERR:
        ErrorProc(gPOSID & "_InvVoidCheck")
        GoTo LEXIT
        Resume Next
    End Function

    ''' <summary>
    ''' Asks for an invoice number, shows its stored details, and voids it once the user confirms.
    ''' It then loads that sale into fgTmp and sets mbInvVoidAmt, which InvVoidCheck later needs.
    ''' Returns True only after all of this succeeds.
    ''' </summary>
    Private Function InvVoidSet() As Boolean

        On Error GoTo LERR
        Dim vlLookup As String
        Dim vlInvNo As String
        Dim vlInvAmt As String
        Dim vlInvDate As String
        Dim vlBNo As String
        Dim vlFileName As String
        Dim vlCheckNo As String
        Dim vlRS As FitsRS
        Dim vlSQL As String

        vlLookup = _T("請輸入要作廢重開的發票號碼")
        ' If the user cancels input, the function returns False without a message.
        If frmANumKey.ShowInput2(vlInvNo, vlLookup) = False Then
            Exit Function
        End If

        ' Only input exactly 10 characters long is accepted, for example "AB12345678".
        If Len(vlInvNo) <> FGTMP_ItemNote Then
            vlLookup = _T("輸入號碼錯誤:") & vlInvNo
            frmMsg.ShowMsg(vlLookup, "")
            Exit Function
        End If

        ' QuotStr wraps the number for the SQL literal. The first matching Invoice row supplies
        ' the date, amount, business number and check number.
        vlSQL = "Select * From Invoice Where InvNo = " & QuotStr(vlInvNo)
        vlRS = goFC.Execute(vlSQL)
        If vlRS.EOF Then
            vlLookup = _T("找不到發票資料:") & vlInvNo
            frmMsg.ShowMsg(vlLookup, "")

            Exit Function
        End If

        ' Appending "" turns a null field into an empty string.
        vlInvDate = (vlRS("InvDate") & "")
        vlInvAmt = (vlRS("InvAmt") & "")
        vlBNo = (vlRS("BNo") & "")
        vlInvNo = (vlRS("invNo") & "")
        vlCheckNo = (vlRS("CheckNo") & "")

        vlLookup = "發票號碼:" & vlInvNo
        vlLookup = vlLookup & vbCrLf & "發票日期:" & vlInvDate
        vlLookup = vlLookup & vbCrLf & "統編:" & vlBNo
        vlLookup = vlLookup & vbCrLf & "金額:" & vlInvAmt
        vlLookup = vlLookup & vbCrLf & "確定要作廢重開嗎?"

        If Not frmSure.ShowMsg(vlLookup, "", True) Then
            Exit Function
        End If

        ' The jump to LCHK happens only after InvoiceVoid reports success; a failed void is logged
        ' and the function stops.
        If InvoiceVoid(vlInvNo) Then
            WriteAPLog(App.EXEName, _T("發票作廢"), _T("發票號碼:") & vlInvNo)
            GoTo LCHK
        Else
            WriteAPLog(App.EXEName, _T("發票作廢失敗"), _T("發票號碼:") & vlInvNo)
            Exit Function
        End If

LCHK:
        ' TxnTmpFileSave writes the voided check's lines to TxnTmp_<POSID>.txt in the application
        ' folder. That file must exist before it is loaded into the grid.
        If TxnTmpFileSave(vlInvDate, vlCheckNo) = False Then
            vlLookup = _T("產生TxnTmp_") & gPOSID & ".txt" & _T("失敗")
            frmMsg.ShowMsg(vlLookup, "")
            WriteAPLog(App.EXEName, _T("作廢重開"), vlLookup)
            Exit Function
        End If

        vlFileName = App.Path & "\TxnTmp_" & gPOSID & ".txt"

        If Not FileExists(vlFileName) Then
            vlLookup = _T("找不到暫存檔:" & vlFileName)
            WriteAPLog(App.EXEName, _T("作廢重開"), vlLookup)
            Exit Function
        End If

        ' Replaces the grid contents with the voided sale's lines; CalcTotal then recomputes the
        ' form totals from them.
        TxnTmpFileLoad(fgTmp)

        CalcTotal()

        WriteAPLog(App.EXEName, _T("作廢重開"), _T("進入發票重開/退貨退款模式"))
        ' The voided amount is stored last, so mbInvVoidAmt is set only when the grid was
        ' reloaded.
        mbInvVoidAmt = ValFS(vlInvAmt)

        InvVoidSet = True
LEXIT:
        On Error Resume Next
        Exit Function
LERR:
        ErrorProc(gPOSID & "_InvVoidSet")
        GoTo LEXIT
        Resume Next

    End Function

    ''' <summary>
    ''' Creates a one-line check, header and item from row 1 of fgTmp in one transaction, then
    ''' prints its invoice. Returns True once the transaction commits, even if printing reports an
    ''' error.
    ''' </summary>
    Private Function genInvoiceTxnS() As Boolean
        On Error GoTo LERR
        Dim vlRow As Integer
        Dim vlLookup As String
        Dim vlCheckNo As String
        Dim vlTblSeq As Integer
        Dim vlItemName As String
        Dim vlAmt As Decimal
        Dim vlItemType As String
        Dim vlOrderPID As String
        Dim vlBillTime As String
        Dim vlOrderH As ORDERH
        Dim vlOrderI As ORDERI
        Dim vlCheck As OCHECK
        Dim vlTx As Boolean

        vlTx = False
        ' Only grid row 1 is used; its column 5 amount becomes the price, order total, check total
        ' and cash amount.
        vlRow = 1
        vlItemType = fgTmp.Item(vlRow, 3)
        vlItemName = fgTmp.Item(vlRow, 1)
        vlAmt = ValFS(fgTmp.Item(vlRow, 5))

        ' Here getNextCheckNo's sequence output becomes the table sequence, which is also stored
        ' in miTblSeq and cmdTbl.Tag.
        If Not getNextCheckNo(vlCheckNo, vlTblSeq) Then
            vlLookup = _T("取帳單號失敗")
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If

        miTblSeq = vlTblSeq
        cmdTbl.Tag = vlTblSeq

        vlOrderPID = msTblName & "-" & miTblSeq
        vlBillTime = Format(Now, "HH:mm")
        vlCheck = New OCHECK
        vlCheck.CheckNo = vlCheckNo
        vlCheck.CheckDate = gOPDate
        vlCheck.OrderAmt = vlAmt
        vlCheck.Service = 0
        vlCheck.Tax = 0
        vlCheck.Discount = 0
        vlCheck.CheckAmt = vlAmt
        vlCheck.VIPNO = ""
        vlCheck.Remark = ""
        vlCheck.PayType = ""
        vlCheck.CashAmt = vlAmt
        vlCheck.PayAmt1 = 0
        vlCheck.PayAmt2 = 0
        vlCheck.PayAmt3 = 0
        vlCheck.PayAmt4 = 0
        vlCheck.CustNo = ""
        vlCheck.BillTime = vlBillTime
        vlCheck.UserID = gUserID
        vlCheck.POSID = gPOSID
        vlCheck.StoreID = gStoreID
        vlCheck.CustTotal = 1
        vlCheck.CustCount01 = 0
        vlCheck.CustCount02 = 0
        vlCheck.CustCount03 = 0
        vlCheck.CustCount04 = 0

        vlOrderH = New ORDERH
        vlOrderH.OrderPID = vlOrderPID
        vlOrderH.TblSeq = vlTblSeq
        vlOrderH.OrderDate = gOPDate
        vlOrderH.AreaNo = msAreaNo
        vlOrderH.TblNo = msTblNo
        vlOrderH.TblName = msTblName
        vlOrderH.OrderAmt = vlAmt
        vlOrderH.CustTotal = 1
        vlOrderH.CustCount01 = 0
        vlOrderH.CustCount02 = 0
        vlOrderH.CustCount03 = 0
        vlOrderH.CustCount04 = 0
        vlOrderH.CheckNo = vlCheckNo
        vlOrderH.BillTime = vlBillTime
        vlOrderH.ServID = ""
        vlOrderH.UserID = gUserID
        vlOrderH.POSID = gPOSID
        vlOrderH.StoreID = gStoreID
        vlOrderH.Remark = ""

        vlOrderI = New ORDERI
        vlOrderI.OrderPID = vlOrderH.OrderPID
        vlOrderI.TblName = vlOrderH.TblName
        vlOrderI.TblSeq = vlOrderH.TblSeq
        vlOrderI.OrderDate = gOPDate
        vlOrderI.OrderTime = vlBillTime
        vlOrderI.TypeNo = fgTmp.Item(vlRow, 8)
        vlOrderI.ListNo = 1
        vlOrderI.ItemName = vlItemName
        vlOrderI.ItemType = fgTmp.Item(vlRow, 7)
        vlOrderI.Price = vlAmt
        vlOrderI.Qty = 1
        vlOrderI.Amt = vlOrderI.Price
        vlOrderI.PriceType = "1"
        vlOrderI.PriceCap = ""
        vlOrderI.KPort = "補單"
        vlOrderI.RefKPType = fgTmp.Item(vlRow, 9)
        vlOrderI.POSID = gPOSID
        vlOrderI.OrderUserID = gUserID
        vlOrderI.DelMark = ""
        vlOrderI.RefCheckNo = vlOrderH.CheckNo
        vlOrderI.ServType = _T("外帶")
        vlOrderI.ItemCode = fgTmp.Item(vlRow, Fgtmp_ItemCode)

        ' vlTx is set before BeginTrans. It stays True until the commit, so any exit through LEXIT
        ' before then, from a failed AddNew or a runtime error, rolls back.
        vlTx = True

        goFC.BeginTrans()
        If Not vlCheck.AddNew(goFC) Then
            vlLookup = "寫入結帳檔錯誤!"
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If

        If Not vlOrderH.AddNew(goFC) Then
            vlLookup = "寫入點單主檔錯誤!"
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If

        If Not vlOrderI.AddNew(goFC) Then
            vlLookup = "寫入點單明細失敗"
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If
        ' After the commit, vlTx is cleared so LEXIT does not roll back work already saved.
        goFC.CommitTrans()
        vlTx = False

        ' When mbInvE_AP7 is set, ProcInvoice handles the check. Otherwise BKInvoice prints it,
        ' after the connection string and user ID are saved to registry settings.
        If mbInvE_AP7 Then
            ProcInvoice(vlCheck)
        Else
            Dim vlBK As BKInvoice
            vlBK = New BKInvoice
            vlBK.CheckNo = vlCheck.CheckNo
            vlBK.BNo = ""
            SaveSetting("ID_KIT", "ADOCntStr", "AP7", gCntStr)
            SaveSetting("SYS", "ID", "UserID", gUserID)
            ' A print failure is logged, written to the AP log and shown, but the function still
            ' returns True.
            If Not vlBK.PrintInv() Then
                vlLookup = _T("發票列印錯誤:") & vlBK.ErrorMsg
                WriteLog(vlLookup)
                WriteAPLog("AP03", "genInvoiceTxnS", vlLookup)
                frmMsg.ShowMsg(vlLookup, "")
            End If
        End If

        genInvoiceTxnS = True
LEXIT:
        On Error Resume Next
        ' Rolls back only when the transaction was started but not committed.
        If vlTx Then
            goFC.RollbackTrans()
        End If
        Exit Function
LERR:
        ErrorProc("genInvoiceTxnS")
        GoTo LEXIT
        Resume Next
    End Function


    ''' <summary>
    ''' Records a manual invoice for a user-entered amount under the given area, table and name,
    ''' then prints it with an optional customer business number. The check, header and item all
    ''' store 0; the amount appears only in the item remark.
    ''' </summary>
    Function GenInvoiceNoTxn(ByVal pvAreaNo As Object, ByVal pvTblNo As Object, ByVal pvTblName As Object) As Boolean
        On Error GoTo LERR
        Dim vlLookup As String
        Dim vlInvNo As String
        Dim vlBNo As String
        Dim vlAmt As Decimal
        Dim vlAmtStr As String
        Dim vlInvDate As String

        GenInvoiceNoTxn = False

        ' Cancelling the business-number prompt is ignored and the flow continues with whatever
        ' vlBNo holds.
        If frmANumKey.ShowInput2(vlBNo, _T("請輸入客戶統編")) = False Then
        End If
        ' An entry of 0 or 1 characters means no business number. Any longer entry must be exactly
        ' 8 characters, so "1234567" is rejected.
        If Len(vlBNo) > 1 And Len(vlBNo) <> 8 Then
            vlLookup = "客戶統編必需輸入8碼"
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If

        ' The checksum test runs only when the chkCheckBNo setting is "Y".
        If Len(vlBNo) > 1 And GetSetting("BK3", "IP", "chkCheckBNo", "") = "Y" Then
            If Not CheckBNo(vlBNo) Then
                vlLookup = _T("統編公式檢查錯誤.")
                frmMsg.ShowMsg(vlLookup, "")
                GoTo LEXIT
            End If
        End If

        If frmNumKey.ShowInput(vlAmtStr, _T("請輸入發票金額")) = False Then
            GoTo LEXIT
        End If

        ' Zero, negative or unparsable amounts are rejected. Cancelling the amount prompt also
        ' ends the function with False.
        vlAmt = ValFS(vlAmtStr)
        If vlAmt <= 0 Then
            vlLookup = _T("必需輸入金額")
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If

        Dim vlTblSeq As Integer
        Dim vlCheckNo As String
        If Not getNextCheckNo(vlCheckNo, vlTblSeq) Then
            vlLookup = _T("取帳單號失敗")
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If

        ' The passed area, table and name overwrite the form's fields, so later operations on this
        ' form use this table.
        msAreaNo = pvAreaNo
        msTblNo = pvTblNo
        msTblName = pvTblName
        miTblSeq = vlTblSeq
        cmdTbl.Tag = vlTblSeq

        Dim vlOrderH As ORDERH
        Dim vlOrderI As ORDERI
        Dim vlCheck As OCHECK
        Dim vlInvPost As BKInvoice
        Dim vlOrderPID As Object
        Dim vlBillTime As Object
        Dim vlTx As Object

        vlOrderPID = msTblName & "-" & miTblSeq
        vlBillTime = Format(Now, "HH:mm")
        vlCheck = New OCHECK
        vlCheck.CheckNo = vlCheckNo
        vlCheck.CheckDate = gOPDate
        vlCheck.OrderAmt = 0
        vlCheck.Service = 0
        vlCheck.Tax = 0
        vlCheck.Discount = 0
        vlCheck.CheckAmt = 0
        vlCheck.VIPNO = ""
        vlCheck.Remark = ""
        vlCheck.PayType = ""
        vlCheck.CashAmt = 0
        vlCheck.PayAmt1 = 0
        vlCheck.PayAmt2 = 0
        vlCheck.PayAmt3 = 0
        vlCheck.PayAmt4 = 0
        vlCheck.CustNo = ""
        vlCheck.BillTime = vlBillTime
        vlCheck.UserID = gUserID
        vlCheck.POSID = gPOSID
        vlCheck.StoreID = gStoreID
        vlCheck.CustTotal = 0
        vlCheck.CustCount01 = 0
        vlCheck.CustCount02 = 0
        vlCheck.CustCount03 = 0
        vlCheck.CustCount04 = 0

        vlOrderH = New ORDERH
        vlOrderH.OrderPID = vlOrderPID
        vlOrderH.TblSeq = vlTblSeq
        vlOrderH.OrderDate = gOPDate
        vlOrderH.AreaNo = pvAreaNo
        vlOrderH.TblNo = pvTblNo
        vlOrderH.TblName = pvTblName
        vlOrderH.OrderAmt = 0
        vlOrderH.CustTotal = 0
        vlOrderH.CustCount01 = 0
        vlOrderH.CustCount02 = 0
        vlOrderH.CustCount03 = 0
        vlOrderH.CustCount04 = 0
        vlOrderH.CheckNo = vlCheckNo
        vlOrderH.BillTime = vlBillTime
        vlOrderH.ServID = ""
        vlOrderH.UserID = gUserID
        vlOrderH.POSID = gPOSID
        vlOrderH.StoreID = gStoreID
        vlOrderH.Remark = ""

        vlOrderI = New ORDERI
        vlOrderI.OrderPID = vlOrderH.OrderPID
        vlOrderI.TblName = vlOrderH.TblName
        vlOrderI.TblSeq = vlOrderH.TblSeq
        vlOrderI.OrderDate = gOPDate
        vlOrderI.OrderTime = vlBillTime
        ' Item type number 999, price 0 and the table name as item name mark this as a manual
        ' entry line. The real amount is kept only in the remark, for example "Name:350".
        vlOrderI.TypeNo = 999
        vlOrderI.ListNo = 1
        vlOrderI.ItemName = pvTblName
        vlOrderI.ItemType = ""
        vlOrderI.Price = 0
        vlOrderI.Qty = 1
        vlOrderI.Amt = 0
        vlOrderI.PriceType = "1"
        vlOrderI.PriceCap = ""
        vlOrderI.KPort = "補單"
        vlOrderI.RefKPType = ""
        vlOrderI.Remark = pvTblName & ":" & vlAmt
        vlOrderI.POSID = gPOSID
        vlOrderI.OrderUserID = gUserID
        vlOrderI.DelMark = ""
        vlOrderI.RefCheckNo = vlOrderH.CheckNo
        vlOrderI.ServType = ""
        vlOrderI.ItemCode = ""

        ' As in genInvoiceTxnS, this flag makes LEXIT roll back unless CommitTrans has been
        ' reached.
        vlTx = True

        goFC.BeginTrans()
        If Not vlCheck.AddNew(goFC) Then
            vlLookup = "寫入結帳檔錯誤!"
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If

        If Not vlOrderH.AddNew(goFC) Then
            vlLookup = "寫入點單主檔錯誤!"
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If

        If Not vlOrderI.AddNew(goFC) Then
            vlLookup = "寫入點單明細失敗"
            frmMsg.ShowMsg(vlLookup, "")
            GoTo LEXIT
        End If
        goFC.CommitTrans()
        vlTx = False

        ' The invoice is printed for the new check with the entered business number, which may be
        ' empty.
        vlInvPost = New BKInvoice
        vlInvPost.CheckNo = vlCheck.CheckNo
        vlInvPost.BNo = vlBNo
        If Not vlInvPost.PrintInv() Then
            vlLookup = _T("發票列印錯誤:") & vlInvPost.ErrorMsg
            frmMsg.ShowMsg(vlLookup, "")
        Else
            ' Number upkeep runs only after a successful print and only when gvInvE is "Y"; an
            ' empty gvInvE skips it.
            Select Case gvInvE
                Case ""
                    '不取號, 不列印
                Case "Y"
                    Dim vlNextInvNo As String
                    vlNextInvNo = GetSetting("BK3", "IP", "NextInvNo", "")
                    ' An empty next-number setting means the numbers are used up. If
                    ' ChangeNextInvNo fails, invoice printing is switched off on the form. In both
                    ' cases InvPost.exe is started and the user is told to wait 20 seconds.
                    If vlNextInvNo = "" Then
                        If Not ChangeNextInvNo() Then
                            mvPrintInvoice = "N"
                            chkPrintInv.Enabled = False
                        End If
                        StartProg("InvPost.exe", "", 0)
                        vlLookup = "發票號碼用完了, 系統取號中, 請等待20秒後再進行作業"
                        frmMsg.ShowMsg(vlLookup, 20, True)
                    Else
                        ' With numbers still available, InvPost.exe is started only when
                        ' CheckInvNOBENext returns True.
                        If CheckInvNOBENext() Then
                            StartProg("InvPost.exe", "", 0)
                        End If
                    End If

            End Select
        End If
        ' The label shows the stored next invoice number after any update above.
        lblNextInvNo.Text = GetSetting("BK3", "IP", "NextInvNo", "")
        GenInvoiceNoTxn = True
LEXIT:
        On Error Resume Next
        ' vlTx is declared As Object, so it is compared with True explicitly before rolling back.
        If vlTx = True Then
            goFC.RollbackTrans()
        End If
        Exit Function
LERR:
        ErrorProc(gPOSID & "_GenInvoiceNoTxn")
        GoTo LEXIT
        Resume Next
    End Function
End Class
