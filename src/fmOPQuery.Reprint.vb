' Reprints kitchen documents for the order selected in fg2, opens that order's query view, and
' reloads single check rows into fg1. Each reprint handler takes the OrderPID from column 4 of the
' selected fg2 row and lists that order's ORDERI batches (by OrderTime and user) where OPDate is
' null. The user picks one batch through frmCombo.PickSQL. The handler then reads a printer
' setting stored under "AP7"/"KP" and sends the batch to one of frmTM88's print routines. Every
' handler reports errors through bmBase.ErrorProc and leaves through its ErrExit label.
Option Strict Off
Option Explicit On
Imports Fits.Base

Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region

#Region "Refresh Multi Row"
    ''' <summary>
    ''' Loads the OCHECK row for one check number into fg1 through GridFunc.FGLoadRow. The literal
    ''' '' as TblName gives the result an empty TblName column next to the OCHECK fields.
    ''' </summary>
    Private Sub RefreshFg1Row(ByVal pvCheckNo As String)
        'Very Important : OCheck Original Field
        On Error GoTo ErrHand
        Dim lvSQL As String = ""

        lvSQL = ""
        lvSQL = lvSQL & "SELECT "
        lvSQL = lvSQL & "  OPDate, CheckDate, ShiftID,"
        lvSQL = lvSQL & "  CheckNo, BillTime, CustTotal, OrderAmt,"
        lvSQL = lvSQL & "  Service, Tax, Discount, DelMark, CheckAmt,"
        lvSQL = lvSQL & "  CashAmt, PayType, VIPNo, "
        lvSQL = lvSQL & "  PayAmt1, PayAmt2, PayAmt3, PayAmt4, "
        lvSQL = lvSQL & "  POSID, Remark, CustNo, "
        lvSQL = lvSQL & "  UserID, FileDate, UpdDate, '' as TblName "
        lvSQL = lvSQL & " From OCHECK "
        ' The check number is joined into the SQL text through bmBase.QuotStr, not passed as a
        ' parameter.
        lvSQL = lvSQL & " WHERE CheckNo = " & bmBase.QuotStr(pvCheckNo, False)
        Call GridFunc.FGLoadRow(fg1, lvSQL, 0)

ErrExit:
        On Error Resume Next
        Exit Sub

ErrHand:
        ' Reports the error under this procedure name, and Resume ErrExit clears it so the Sub
        ' ends quietly.
        Call bmBase.ErrorProc("fmOPQuery_RefreshFg1Row")
        Resume ErrExit

    End Sub
#End Region

#Region "cmd Function"
    Private Sub cmdReDoTxn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReDoTxn.Click
        On Error GoTo ErrHand

        Dim lvSQL As String = ""
        Dim lvMsg As String = ""

        ' The Tag is set before PerformClick so the delete handler can see the request came from
        ' here. Nothing here resets it, so it stays "REDOTXN" after the click unless the delete
        ' handler clears it.
        cmdDelete.Tag = "REDOTXN"
        cmdDelete.PerformClick()
ErrExit:
        On Error Resume Next
        Exit Sub

ErrHand:
        Call bmBase.ErrorProc("cmdReDoTxn_Click")
        Resume ErrExit

    End Sub

    Private Sub cmdQryOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQryOrder.Click
        On Error GoTo ErrHand
        Dim lvSQL As String = ""
        Dim lvMsg As String = ""
        Dim lvRow As Integer
        Dim lvOrderPID As String

        ' A Row of 0 or less does nothing, so only rows 1 and up supply an order id.
        lvRow = fg2.Row
        If lvRow >= 1 Then
            lvOrderPID = fg2.Item(lvRow, 4)
            Call fmQryOrder.QryOrder(bmBK3.gOPDate, lvOrderPID)
        End If

ErrExit:
        On Error Resume Next
        Exit Sub

ErrHand:
        Call bmBase.ErrorProc("cmdQryOrder_Click")
        Resume ErrExit
    End Sub

    Private Sub cmdRePrintOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRePrintOrder.Click
        On Error GoTo ErrHand
        Dim lvSQL As String

        Dim lvMsg As String = ""
        Dim rs As FitsRS
        Dim lvRow As Integer
        Dim lvOrderPID As String
        Dim lvOrderTime As String = ""
        Dim lvOrderUserID As String = ""
        Dim lvTblName As String

        lvRow = fg2.Row
        If lvRow >= 1 Then

            lvOrderPID = fg2.Item(lvRow, 4)
            ' Column 3 of the fg2 row holds the table name, which is used only for the
            ' area-printer lookup below.
            lvTblName = fg2.Item(lvRow, 3)

            ' Group By turns the ORDERI lines into one entry per OrderTime/OrderUserID pair,
            ' listed oldest first, so each batch appears once in the pick list.
            lvSQL = "select OrderTime, OrderUserID "
            lvSQL = lvSQL & " From ORDERI"
            lvSQL = lvSQL & " Where OPDate Is Null "
            lvSQL = lvSQL & "   AND OrderPID = " & bmBase.QuotStr(lvOrderPID, False)
            lvSQL = lvSQL & " Group By OrderTime, OrderUserID "
            lvSQL = lvSQL & " Order By OrderTime "

            ' PickSQL fills lvOrderTime and lvOrderUserID. A False result or an empty time ends
            ' the handler without printing.
            If Not frmCombo.PickSQL(lvSQL, lvOrderTime, lvOrderUserID, "點單時間", "點單人") Then
                GoTo ErrExit
            End If
            If lvOrderTime = "" Then GoTo ErrExit

            Dim lvPrinter As String
            ' GetSetting returns "" when the key is missing, which the first Case reports as no
            ' printer configured.
            lvPrinter = GetSetting("AP7", "KP", "OrderPrinter")
            Select Case lvPrinter
                Case ""
                    lvMsg = bmBase._T("未設定點單出單機", "")
                    frmMsg.ShowMsg(lvMsg, "", False)
                ' Port names go to the line/serial routine. Any other value is treated as a
                ' printer name for PrintOrderS1.
                Case "LPT1", "LPT2", "COM1", "COM2", "COM3", "COM4"
                    frmTM88.TM_LPTorder(lvOrderPID, lvOrderTime, lvPrinter, "", "")
                Case Else

                    ' In area mode, the table's TblType is looked up, then the xxcode
                    ' 'AreaPrinter' row with that code. That row's Dscp replaces the configured
                    ' printer. If either lookup finds nothing, the configured printer is kept.
                    If mvPrintOrderByArea = "Y" Then
                        Dim lvAreaName As String

                        lvAreaName = ""
                        lvSQL = "Select *  From TblInfo "
                        lvSQL = lvSQL & " Where TblName = " & bmBase.QuotStr(lvTblName, False)
                        rs = FitsDB.goFC.Execute(lvSQL, 0)
                        If Not rs.EOF Then
                            ' Appending "" turns a Null field into an empty string.
                            lvAreaName = rs("TblType") & ""
                        End If

                        lvSQL = "select code , Dscp  , Remark from xxcode "
                        lvSQL = lvSQL & " where codetype = 'AreaPrinter' "
                        lvSQL = lvSQL & "   And Code = " & bmBase.QuotStr(lvAreaName, False)
                        rs = FitsDB.goFC.Execute(lvSQL, 0)
                        If Not rs.EOF Then
                            lvPrinter = rs("Dscp") & ""
                        End If
                        ' Dscp "X" returns at once without printing. Exit Sub skips ErrExit, which
                        ' has nothing to clean up.
                        If lvPrinter = "X" Then Exit Sub

                        frmTM88.PrintOrderS1(lvOrderPID, lvOrderTime, lvPrinter, "", "", Nothing, "")
                    Else
                        frmTM88.PrintOrderS1(lvOrderPID, lvOrderTime, lvPrinter, "", "", Nothing, "")

                    End If

            End Select

        End If
ErrExit:
        On Error Resume Next
        Exit Sub

ErrHand:
        Call bmBase.ErrorProc("cmdRePrintOrder_Click")
        Resume ErrExit
    End Sub

    Private Sub cmdRePrintKList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRePrintKList.Click
        On Error GoTo ErrHand
        Dim lvSQL As String = ""
        Dim lvMsg As String = ""
        Dim lvRow As Integer
        Dim lvOrderPID As String
        Dim lvOrderTime As String = ""
        Dim lvOrderUserID As String = ""

        lvRow = fg2.Row
        If lvRow >= 1 Then
            lvOrderPID = fg2.Item(lvRow, 4)

            lvSQL = "select OrderTime, OrderUserID "
            lvSQL = lvSQL & " From ORDERI"
            lvSQL = lvSQL & " Where OPDate Is Null"
            lvSQL = lvSQL & "   AND OrderPID = " & bmBase.QuotStr(lvOrderPID, False)
            lvSQL = lvSQL & " Group By OrderTime, OrderUserID "
            lvSQL = lvSQL & " Order By OrderTime "

            If Not frmCombo.PickSQL(lvSQL, lvOrderTime, lvOrderUserID, "點單時間", "點單人") Then
                GoTo ErrExit
            End If
            If lvOrderTime = "" Then GoTo ErrExit

            ' Declared without a type, so lvPrinter is an Object holding the string from
            ' GetSetting.
            Dim lvPrinter
            lvPrinter = GetSetting("AP7", "KP", "OK_Printer")
            Select Case lvPrinter
                Case ""
                    lvMsg = bmBase._T("未設定菜口單出單機", "")
                    frmMsg.ShowMsg(lvMsg, "", False)
                ' Unlike the order reprint, port names are rejected here with a message, and the
                ' list also includes COM5 and COM6.
                Case "LPT1", "LPT2", "COM1", "COM2", "COM3", "COM4", "COM5", "COM6"
                    lvMsg = bmBase._T("菜口單出單機設定錯誤", "")
                    frmMsg.ShowMsg(lvMsg, "", False)

                Case Else
                    Dim i As Integer
                    ' InStr > 1 requires the separator after the first character, so a value
                    ' starting with "," falls through to the single print below. The comma is
                    ' tested before "/": "K1,K2" prints to K1 then K2, while "A,B/C" prints to "A"
                    ' and "B/C".
                    If InStr(lvPrinter, ",", CompareMethod.Text) > 1 Then
                        Dim ArrPrinter() As String
                        ArrPrinter = Split(lvPrinter, ",")
                        For i = 0 To UBound(ArrPrinter)
                            lvPrinter = ArrPrinter(i)
                            ' The fourth argument is False here and True in the drink-list
                            ' reprint. That flag is the only argument that differs between the two
                            ' calls.
                            frmTM88.Print_KList(lvOrderPID, lvOrderTime, lvPrinter, False, "", Nothing)

                        Next
                    ElseIf InStr(lvPrinter, "/", CompareMethod.Text) > 1 Then
                        Dim ArrPrinter() As String
                        ArrPrinter = Split(lvPrinter, "/")
                        For i = 0 To UBound(ArrPrinter)
                            lvPrinter = ArrPrinter(i)
                            frmTM88.Print_KList(lvOrderPID, lvOrderTime, lvPrinter, False, "", Nothing)

                        Next
                    Else
                        frmTM88.Print_KList(lvOrderPID, lvOrderTime, lvPrinter, False, "", Nothing)
                    End If

            End Select

        End If
ErrExit:
        On Error Resume Next
        Exit Sub

ErrHand:
        Call bmBase.ErrorProc("cmdRePrintKList_Click")
        Resume ErrExit

    End Sub

    Private Sub cmdRePrintBList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRePrintBList.Click
        On Error GoTo ErrHand
        Dim lvSQL As String = ""
        Dim lvMsg As String = ""
        Dim lvRow As Integer
        Dim lvOrderPID As String
        Dim lvOrderTime As String = ""
        Dim lvOrderUserID As String = ""

        lvRow = fg2.Row
        If lvRow >= 1 Then
            lvOrderPID = fg2.Item(lvRow, 4)

            lvSQL = "select OrderTime, OrderUserID "
            lvSQL = lvSQL & " From ORDERI"
            lvSQL = lvSQL & " Where OPDate Is Null"
            lvSQL = lvSQL & "   AND OrderPID = " & bmBase.QuotStr(lvOrderPID, False)
            lvSQL = lvSQL & " Group By OrderTime, OrderUserID "
            lvSQL = lvSQL & " Order By OrderTime "

            If Not frmCombo.PickSQL(lvSQL, lvOrderTime, lvOrderUserID, "點單時間", "點單人") Then
                GoTo ErrExit
            End If
            If lvOrderTime = "" Then GoTo ErrExit

            Dim lvPrinter As String
            ' Only an empty setting is rejected, so port names and lists are passed to Print_KList
            ' as they are.
            lvPrinter = GetSetting("AP7", "KP", "OB_Printer")
            Select Case lvPrinter
                Case ""
                    lvMsg = bmBase._T("未設定飲料單出單機", "")
                    frmMsg.ShowMsg(lvMsg, "", False)

                Case Else
                    frmTM88.Print_KList(lvOrderPID, lvOrderTime, lvPrinter, True, "", Nothing)
                    ' DoEvents after printing lets the form process pending messages before the
                    ' handler returns.
                    bmBase.DoEvents()
            End Select
        End If
ErrExit:
        On Error Resume Next
        Exit Sub

ErrHand:
        Call bmBase.ErrorProc("cmdRePrintBList_Click")
        Resume ErrExit

    End Sub

#End Region

#Region "Event Function"
    Private Sub fg2_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fg2.DoubleClick
        On Error GoTo ErrHand
        Dim lvSQL As String = ""
        Dim lvMsg As String = ""
        Dim lvRow
        Dim lvOrderPID As String = ""
        Dim lvOPDate As String

        ' A grid whose Rows is 1 is skipped. Otherwise the next test keeps the selected row
        ' between 1 and the last row.
        If fg2.Rows <> 1 Then

            lvRow = fg2.Row

            If lvRow < 1 Or lvRow > fg2.Rows - 1 Then GoTo ErrExit

            lvOrderPID = fg2.Item(lvRow, 4)
            lvOPDate = bmBK3.gOPDate
            ' The order id is shown in lblMsg before the query view opens, using the same gOPDate
            ' as cmdQryOrder.
            lblMsg.Text = lvOrderPID
            fmQryOrder.QryOrder(lvOPDate, lvOrderPID)
        End If
ErrExit:
        On Error Resume Next
        Exit Sub

ErrHand:
        Call bmBase.ErrorProc("fg2_DoubleClick")
        Resume ErrExit

    End Sub

#End Region
End Class
