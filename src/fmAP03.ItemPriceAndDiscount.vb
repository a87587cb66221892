' Lets the user change the price and discount of single order lines in the grid fgTmp, and saves
' each change to ORDERI rows through goFC. The price-type buttons call SetPriceType, in some
' setups after a lock check. A grid click can turn a pending S2 line into a chosen item and add a
' zero-priced follow-up line. SendItemDiscount applies a chosen rate or a typed price; it either
' rewrites the line or splits the discounted units into a new ORDERI row, rounds through
' RoundDiscount and then calls CalcTotal. All of these share the grid column layout, the table
' fields msTblName and miTblSeq, and the amounts held in label Tags.
Imports C1.Win.C1FlexGrid
Imports ADODB

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True when no open ORDERI row (OPDate null) for check pvCheckNo has a FileDate later
    ''' than pvCheckLastUpdate. It returns False when a later row exists, which shows the check was
    ''' changed after the caller loaded it.
    ''' </summary>
    Private Function IsOCheckDataOK(ByVal pvCheckLastUpdate As String, _
                                    ByVal pvCheckNo As String) As Boolean
        On Error GoTo ErrorHandler
        ' If the query returns no row, the result stays False.
        IsOCheckDataOK = False
        Dim rs As FitsRS
        Dim vFileDate

        vSQL = "SELECT max(FileDate) as filedate " & " From ORDERI "
        vSQL = vSQL & " WHERE OPDate is NULL"
        vSQL = vSQL & "   AND RefCheckNo = " & QuotStr(pvCheckNo, False)
        rs = goFC.Execute(vSQL, 0)
        If Not rs.EOF Then
            ' Appending "" turns a database Null into an empty string, and an empty MAX means
            ' there are no open rows, which counts as OK.
            vFileDate = rs("FileDate") & ""
            If vFileDate = "" Then
                IsOCheckDataOK = True
            ElseIf CVDate(vFileDate) > CVDate(pvCheckLastUpdate) Then
                Exit Function
            Else
                IsOCheckDataOK = True
            End If
        End If
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_fmAP03_IsOCheckDataOK")
        ' ErrorProc logs the error and Resume Next goes on with the next statement, so the result
        ' is whatever had been set before the failure.
        Resume Next
    End Function

    ''' <summary>
    ''' Computes an automatic discount at rate piDiscRate through fmDiscountType.CalcDiscount03. It
    ''' keeps the settlement number in cmdDiscount.Tag and the amount in lblDiscount.Tag.
    ''' </summary>
    Private Sub CalcAutoDiscount(ByVal piDiscRate As Integer)
        On Error GoTo ErrorHandler
        Dim vDiscountDesc As String = ""
        Dim vMsg As String = ""
        Dim vOrderAmt As Decimal
        Dim vDiscountAmt As Decimal
        Dim vServicePrice As Decimal
        Dim vDiscountSettleNo As String

        vOrderAmt = CDec(lblOrderAmt.Tag)
        ' With msDiscountNoService = "Y" the discount base leaves out the service charge. Example:
        ' order 1000 and service 100 give a base of 1000 with "Y" and 1100 otherwise.
        If msDiscountNoService = "Y" Then
            ' ok
        Else
            vOrderAmt = vOrderAmt + lblService.Tag
        End If

        vDiscountSettleNo = ""
        vDiscountAmt = 0
        vServicePrice = lblService.Tag
        ' The discount controls change only when CalcDiscount03 returns True, and they take the
        ' values held in vDiscountAmt and vDiscountSettleNo after the call.
        If fmDiscountType.CalcDiscount03(msAreaNo, msTblName, miTblSeq, vOrderAmt, vServicePrice, vDiscountAmt, vDiscountSettleNo, fgTmp, piDiscRate) Then
            cmdDiscount.Tag = vDiscountSettleNo
            lblDiscount.Tag = vDiscountAmt
            ' A zero discount blanks the label text, while the Tag still holds 0 for later
            ' arithmetic.
            If vDiscountAmt = 0 Then
                lblDiscount.Text = ""
            Else
                lblDiscount.Text = Format(vDiscountAmt, gAmtFmt)
            End If

        End If
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_CalcAutoDiscount")
        Resume Next
    End Sub

    Private Sub lblProgID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblProgID.Click

        On Error GoTo ErrorHandler
        Dim vMsg As String = ""
        Dim vDiscountDesc As String = ""

        ' With gsStartPOS = "Y" this form stays alive: the menu is shown, parameters are reloaded
        ' and focus returns to the grid. Otherwise the form is hidden, closed and disposed.
        If gsStartPOS = "Y" Then
            fmAPMenu.ShowForm()
            Call initParamReg()
            Me.BringToFront()
            fgTmp.Focus()
        Else

            Me.Hide()
            Me.Close()
            Me.Dispose()
        End If
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_lblProgID_Click")
        Resume Next
    End Sub


    Private Sub fgTmp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles fgTmp.Click
        On Error GoTo ErrorHandler
        Dim vMsg As String = ""
        Dim vDiscountDesc As String = ""
        Dim vPrice As Decimal
        Dim vRow As Integer
        Dim vRNo As Integer
        Dim rs As FitsRS
        Dim vItemName As String
        Dim vItemType As String
        Dim vTypeNo As String
        Dim vItemNote As String
        Dim vRefKPType As String

        ' Row 0 is the grid header, so clicks on it, or with no row selected, do nothing.
        vRow = fgTmp.Row
        If vRow < 1 Then
            Exit Sub
        End If

        vRNo = bmBase.ValFS(fgTmp.Item(vRow, FGTMP_RNo))
        If vRNo > 0 Then
        End If

        ' Here column 8 is the type number, 1 the item name, 7 the item type and 3 a numeric
        ' value. Only S2 rows whose name starts with the given two-character literal go further.
        vTypeNo = fgTmp.Item(vRow, 8)
        vItemName = fgTmp.Item(vRow, 1)
        vItemType = fgTmp.Item(vRow, 7)
        vPrice = bmBase.ValFS(fgTmp.Item(vRow, 3))

        If vItemType <> "S2" Then Exit Sub
        If vPrice = 0 Then
        End If
        If bmBase.LeftFS(vItemName, 2) = _T("稍後", "") Then

            lblMsg.Text = "RNo:" & vRNo
            Dim bvItemNote As String
            Dim vItemCode As String
            Dim vItemNo As String
            Dim vNewItemCode As String
            Dim vNoteRef As String

            bvItemNote = fgTmp.Item(vRow, FGTMP_ItemNote)
            ' The ItemNote column holds "itemcode::itemno". Without "::" the whole text is the
            ' item code and vItemNo stays unset.
            Dim arrr() As String = Split(bvItemNote, "::")
            vItemCode = arrr(0)
            If arrr.Length > 1 Then
                vItemNo = arrr(1)
            End If

            ' The picker supplies the chosen name, kitchen print type and new item code. If it
            ' returns False, the method leaves the database and the grid untouched.
            If Not fmPickS2.PickS2Item(vItemCode, vTypeNo, vItemNo, vItemName, vRefKPType, vNewItemCode) Then Exit Sub

            vSQL = "SELECT ItemNote, Remark, ListNo "
            vSQL = vSQL & " From MENUNOTE"
            vSQL = vSQL & " Where TypeNo = " & Val(vTypeNo)
            vSQL = vSQL & " ORDER BY ListNo"
            rs = goFC.Execute(vSQL, 0)
            ' The note form opens only when the type has MENUNOTE entries. vItemNote starts empty,
            ' and whatever it holds afterwards becomes the remark.
            vItemNote = ""

            If Not rs.EOF Then
                fmItemNote.ShowForm(vTypeNo, vItemNote, vNoteRef, "")
            End If
            Dim aOrderI As New ORDERI

            Dim vTime As String

            vTime = FormatFS(Now, "HH:mm:ss")
            lblMsg.Text = vItemName & "." & vItemNote
            ' Rewrites the existing ORDERI row, matched by RNo, with the picked item, note, code
            ' and print type, and stamps the user and update time.
            vSQL = "UPDATE ORDERI SET ItemName = " & bmBase.QuotStr(vItemName, False)
            vSQL = vSQL & " , Remark = " & bmBase.QuotStr(vItemNote, False)
            vSQL = vSQL & " , ItemCode = " & bmBase.QuotStr(vNewItemCode, False)
            vSQL = vSQL & " , RefKPType = " & bmBase.QuotStr(vRefKPType, False)
            vSQL = vSQL & " , OrderUserID = " & bmBase.QuotStr(gUserID, False)
            vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
            vSQL = vSQL & " WHERE RNo = " & bmBase.QuotStr(vRNo, False)
            goFC.Execute(vSQL, vRecAffected)

            ' Adds a second row: an S3 line of type 999 with quantity 1, price 0 and the name
            ' prefixed ">>", for the resolved item.
            aOrderI.OrderPID = cmdTbl.Text

            aOrderI.TblName = msTblName
            aOrderI.TblSeq = miTblSeq
            aOrderI.OrderDate = gOPDate
            aOrderI.OrderTime = vTime
            aOrderI.TypeNo = "999" '補單
            aOrderI.ListNo = 1
            aOrderI.ItemName = ">>" & vItemName
            aOrderI.ItemCode = vNewItemCode
            aOrderI.RefKPType = vRefKPType
            aOrderI.Price = 0
            aOrderI.Qty = 1
            aOrderI.Amt = 0
            aOrderI.PriceType = "1"

            aOrderI.PriceCap = ""
            aOrderI.ItemType = "S3"
            ' Kitchen port example: area "02" and print type "A" give "P02A" when mvKPbyArea is
            ' "Y", and "PA" otherwise.
            If mvKPbyArea = "Y" Then
                aOrderI.KPort = "P" & msAreaNo & vRefKPType
            Else
                aOrderI.KPort = "P" & vRefKPType
            End If
            aOrderI.POSID = gPOSID
            aOrderI.OrderUserID = gUserID
            aOrderI.Remark = vItemNote
            aOrderI.DelMark = ""
            aOrderI.StoreID = ""

            ' If the insert fails, the UPDATE above has already run, and the grid columns below
            ' are left unchanged.
            If Not aOrderI.AddNew(goFC) Then
                vMsg = _T("新增點單明細失敗.", "")
                DisplblMsg(lblMsg, vMsg, 0)
                Exit Sub
            End If

            ' The grid row takes the new name, note and print type (column 9) only after both
            ' database writes.
            fgTmp.Item(vRow, 1) = vItemName
            fgTmp.Item(vRow, FGTMP_ItemNote) = vItemNote
            fgTmp.Item(vRow, 9) = vRefKPType

        End If
        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_fgTmp_Click")
        Resume Next

    End Sub


    Private Sub cmdPrice1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrice1.Click
        Dim vRow As String

        vRow = fgTmp.Row
        ' For this fixed list of gvCustApp codes, a row marked "LK" in RowData cannot switch to
        ' price type 1.
        If (gvCustApp = "DRADAVEX" Or gvCustApp = "LY9Y" Or gvCustApp = "LYST" Or _
            gvCustApp = "LY9T" Or gvCustApp = "LYSD" Or gvCustApp = "LYSG") Then
            If CheckLockItem(vRow) Then Exit Sub
        End If
        ' MILK加飲/加糖...折扣後剩0元的情況,出現價別1 的按键,但改價別無效
        If gvCustApp = "MILK" Then
            If fgTmp.Item(fgTmp.Row, 8) = "988" Then
                Exit Sub
            End If
        End If

        Call SetPriceType("1")

    End Sub

    ''' <summary>
    ''' Price types 2 and 3 go straight to SetPriceType, with none of the lock or type-988 checks
    ''' that price type 1 applies.
    ''' </summary>
    Private Sub cmdPrice2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrice2.Click
        Call SetPriceType("2")

    End Sub

    Private Sub cmdPrice3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrice3.Click
        Call SetPriceType("3")

    End Sub

    ''' <summary>
    ''' Returns True and shows a message when the row's RowData is "LK". Unlocked rows and indexes
    ''' below 1 give False.
    ''' </summary>
    Private Function CheckLockItem(ByVal piRow As Integer) As Boolean
        On Error GoTo ErrorHandler
        Dim vMsg As String = ""
        Dim vCheck As String = ""
        Dim vSpecialType As String
        CheckLockItem = False

        If piRow >= 1 Then
            vSpecialType = fgTmp.RowData(piRow)
            If vSpecialType = "LK" Then
                vMsg = _T("本品項不能調整", "")
                frmMsg.ShowMsg(vMsg, "", False)
                CheckLockItem = True
                Exit Function
            End If
        End If
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_CheckLockItem")
        Resume Next
    End Function


    ''' <summary>
    ''' Returns True only for a selected row (index 1 or more) whose FGTMP_RNo value is not
    ''' positive. Other rows get a message and False.
    ''' </summary>
    Private Function CheckSendItem(ByVal piRow As Integer) As Boolean
        On Error GoTo ErrorHandler
        Dim vMsg As String = ""
        Dim vCheck As String = ""
        Dim vRNo As Integer

        lblMsg.Text = ""
        vRNo = bmBase.ValFS(fgTmp.Item(piRow, FGTMP_RNo))

        CheckSendItem = False
        If piRow < 1 Then
            vMsg = _T("請選品項", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If
        If vRNo > 0 Then

            vMsg = _T("已送單品項無法調整", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Function
        End If

        CheckSendItem = True

        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_CheckSendItem")
        Resume Next

    End Function

    ''' <summary>
    ''' The psRoundType parameter is not read: the mode comes from mvDiscountRound and the precision
    ''' from gAmtFmt.
    ''' </summary>
    Public Function RoundDiscount(ByVal pdAmt As Decimal, ByVal psRoundType As String) As Decimal

        On Error GoTo ErrorHandler
        Dim vAmt As Decimal
        RoundDiscount = pdAmt
        vAmt = pdAmt

        ' Whole-number format: "1" truncates (12.7 becomes 12), "2" raises any fraction (12.1
        ' becomes 13), and any other mode rounds half up (12.5 becomes 13, 12.4 becomes 12).
        If gAmtFmt = "#,##0" Then
            Select Case mvDiscountRound
                Case "1"
                    vAmt = Int(vAmt)
                Case "2"
                    If Int(vAmt) < vAmt Then
                        vAmt = Int(vAmt) + 1
                    End If
                Case Else
                    vAmt = CDec(Int(CDbl(vAmt) + 0.5))
            End Select
        ElseIf UCase(gAmtFmt) = "GENERAL NUMBER" Then
            ' One-decimal format: "1" truncates (12.37 becomes 12.3), "R" rounds to a whole number
            ' (12.5 becomes 13), and any other mode rounds half up to one decimal (12.36 + 0.05 =
            ' 12.41, which becomes 12.4).
            Select Case mvDiscountRound
                Case "1"
                    vAmt = Int(vAmt * 10) / 10
                Case "R"
                    vAmt = Int(CDbl(vAmt) + 0.5)
                Case Else
                    vAmt = Int(CDbl(vAmt + 0.05) * 10) / 10
            End Select
        Else
            ' Any other format rounds by formatting the value with gAmtFmt and parsing the text
            ' back, so the result has that format's precision.
            vAmt = ValFS(FormatFS(vAmt, gAmtFmt))
        End If
        RoundDiscount = vAmt
        Exit Function
ErrorHandler:
        ErrorProc(gPOSID & "_RoundDiscount")
        Resume Next
    End Function

    ''' <summary>
    ''' Discounts the grid row piRow, whose ORDERI record is piRNo. It either reprices the whole
    ''' line in place or moves the chosen units to a new discounted ORDERI row.
    ''' </summary>
    Private Sub SendItemDiscount(ByVal piRow As Integer, ByVal piRNo As Integer)

        On Error GoTo ErrorHandler
        Dim vMsg As String
        Dim vTypeNo As String
        Dim vItemPrice As Decimal
        Dim vDiscountRate As Integer
        Dim vAmt As Decimal
        Dim vPrice As Decimal
        Dim vRow As Integer
        Dim vQty As Decimal
        Dim vDiscountDataType As String
        Dim vDiscountDataCap As String
        Dim vItemName As String
        Dim vCode As String

        Dim vValue As String
        Dim vPriceType As String
        Dim vNewQty As Decimal
        Dim vDelQty As Decimal
        Dim vOrgPrice As Decimal

        ' Columns read: 1 name, 2 price caption, 3 quantity, 5 unit price, 6 price type, 7 item
        ' type, 8 type number. FGTMP_DelMark is read as a quantity.
        vRow = piRow
        vTypeNo = fgTmp.Item(vRow, 8)
        vItemName = fgTmp.Item(vRow, 1)
        vQty = Val(fgTmp.Item(vRow, 3))
        vItemPrice = Val(fgTmp.Item(vRow, 5))
        vOrgPrice = vItemPrice
        vPriceType = fgTmp.Item(vRow, 6)
        vDiscountDataCap = fgTmp.Item(vRow, 2)
        vDelQty = bmBase.ValFS(fgTmp.Item(vRow, FGTMP_DelMark))

        ' A zero price is refused as well as a negative one.
        If vItemPrice <= 0 Then
            vMsg = _T("單價為負, 無法折扣", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        If vQty <= 0 Then
            vMsg = _T("數量為負, 無法折扣", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        ' A price type starting with "D" marks an earlier discount. After the user confirms, the
        ' list price from MENUITEM is restored, but only when price1 is at least 1 and neither
        ' price2 nor price3 is at least 1. Example: price1 120 with price2 and price3 at 0
        ' restores 120 and clears the type and caption columns.
        If Mid(vPriceType, 1, 1) = "D" Then
            vMsg = _T("本品項已折扣過是否要重新折扣?", "")
            If Not frmSure.ShowMsg(vMsg, "", True) Then Exit Sub
            Dim vPlist1, vPlist2, vPlist3 As Decimal
            vPlist1 = 0
            vPlist2 = 0
            vPlist3 = 0

            vSQL = "select * from menuitem"
            vSQL = vSQL & " where typeno = " & Val(vTypeNo)
            vSQL = vSQL & " and itemname = " & bmBase.QuotStr(vItemName, False)
            Dim rs As FitsRS
            rs = goFC.ExecuteSet(vSQL)
            If Not rs.EOF Then
                vPlist1 = bmBase.ValFS(rs("price1") & "")
                vPlist2 = bmBase.ValFS(rs("price2") & "")
                vPlist3 = bmBase.ValFS(rs("price3") & "")

            End If

            If vPlist2 >= 1 Or vPlist3 >= 1 Then
                vMsg = _T("有其他價別金額,無法恢復原價重新折扣!", "")
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
            End If

            If vPlist1 < 1 Then
                vMsg = _T("無法恢復原價重新折扣!", "")
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
            End If
            vItemPrice = vPlist1
            vDiscountDataCap = ""
            fgTmp.Item(vRow, 5) = vPlist1
            fgTmp.Item(vRow, 6) = ""
            fgTmp.Item(vRow, 2) = ""
        End If

        ' A caption containing "ND" blocks any further discount.
        If InStr(1, vDiscountDataCap, "ND") <> 0 Then
            vMsg = _T("本品項已折價過.", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        vDiscountDataType = fgTmp.Item(vRow, 7)
        ' Type numbers of 100 or more, and item type "ND", can never be discounted.
        If Val(vTypeNo) >= 100 Or vDiscountDataType = "ND" Then
            vMsg = _T("本品項已設定不能折扣", "")
            frmMsg.ShowMsg(vMsg, "", False)
            Exit Sub
        End If

        ' With more than one unit, the user picks how many units to discount, from 1 to the line
        ' quantity. Example: for quantity 3, entering 2 discounts two units.
        If vQty > 1 Then
            vMsg = _T("輸入要折扣的份數", "")
            vValue = vQty
            If Not frmNumKey.ShowInput(vValue, vMsg, "") Then Exit Sub
            vNewQty = ValFS(vValue)
            If vNewQty <= 0 Then
                vMsg = _T("輸入份數需大於0", "")
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
            End If
            If vNewQty > vQty Then
                vMsg = _T("輸入份數大於>原點數量", "")
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
            End If
        Else
            vNewQty = vQty ' 原數量
        End If

        vSQL = "Select Code, Dscp"
        vSQL = vSQL & " From xxCODE"
        vSQL = vSQL & " WHERE CodeType = 'Discount' "

        ' Discount choices are the xxCODE rows of CodeType 'Discount'. A registry setting of "Y"
        ' reverses their order by Code.
        If GetSetting("AP7", "WS", "chkCodeSortDesc", "") = "Y" Then
            vSQL = vSQL & " Order By Code Desc "
        End If


        vCode = ""
        If Not frmCombo.PickItem(vSQL, vCode, "", "", "") Then Exit Sub

        ' Code "S" takes a typed unit price. Any other code is a percentage of the unit price once
        ' "%" is removed: "80%" on a price of 150 gives 120.
        If vCode = "S" Then
            If Not frmNumKey.ShowInput(vValue, _T("輸入要設定的單價", ""), "") Then Exit Sub
            vPrice = ValFS(vValue)
        Else
            vCode = Replace(vCode, "%", "")
            vDiscountRate = CInt(Val(vCode))
            vPrice = vItemPrice * vDiscountRate / 100
        End If

        vPrice = RoundDiscount(vPrice, mvDiscountRound)
        vDiscountDataType = "D"
        ' The caption adds the code plus "%" to any existing caption. Example: an empty caption
        ' with code 80 becomes "80%".
        vDiscountDataCap = vDiscountDataCap & vCode & "%"

        ' When no quantity is marked deleted and every unit is chosen, the row is rewritten in
        ' place. Example: new price 120 with quantity 2 gives Amt 240.
        If vDelQty = 0 And vNewQty = vQty Then  '原品項折扣
            vAmt = vPrice * vQty

            vSQL = "UPDATE ORDERI SET Price = " & vPrice
            vSQL = vSQL & " , Amt = " & vAmt

            vSQL = vSQL & " , PriceType = " & bmBase.QuotStr(vDiscountDataType, False)
            vSQL = vSQL & " , PriceCap = " & bmBase.QuotStr(vDiscountDataCap, False)
            vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
            vSQL = vSQL & " Where RNo = " & piRNo
            goFC.Execute(vSQL, 0)

            fgTmp.Item(vRow, 5) = vPrice
            fgTmp.Item(vRow, 6) = vDiscountDataType
            fgTmp.Item(vRow, 2) = vDiscountDataCap
            fgTmp.Item(vRow, 4) = vAmt

            Call CalcTotal()

        Else    '補送一單Price+N%
            ' Partial discount example: quantity 3 at 150 with 2 units at 80%. The new row is
            ' price 120, quantity 2, amount 240, and the original loses 300 in Amt and 2 in Qty.
            Dim aOrderI As New ORDERI
            Dim vTblName As String
            vTblName = msTblName & "-" & miTblSeq

            aOrderI.RefCheckNo = cmdCheck.Tag
            aOrderI.OrderPID = vTblName
            aOrderI.TblName = msTblName
            aOrderI.OrderDate = gOPDate
            aOrderI.TblSeq = miTblSeq
            aOrderI.POSID = gPOSID
            aOrderI.OrderUserID = gUserID
            aOrderI.StoreID = gStoreID
            aOrderI.OrderTime = DateTime.Now.ToString("HH:mm:ss")
            aOrderI.ListNo = 1
            aOrderI.TypeNo = Val(fgTmp.Item(vRow, 8))
            aOrderI.ItemName = fgTmp.Item(vRow, 1)
            aOrderI.ItemCode = fgTmp.Item(vRow, Fgtmp_ItemCode)
            aOrderI.ItemType = fgTmp.Item(vRow, 7)
            aOrderI.Price = vPrice
            aOrderI.Qty = vNewQty
            aOrderI.Amt = vPrice * vNewQty
            aOrderI.PriceType = vDiscountDataType
            aOrderI.PriceCap = vDiscountDataCap
            aOrderI.KPort = _T("補單", "")
            aOrderI.RefKPType = fgTmp.Item(vRow, 9)
            aOrderI.Remark = fgTmp.Item(vRow, FGTMP_ItemNote)
            aOrderI.DelMark = ""
            ' Area numbers of 90 and above, and table names starting with either of the two
            ' literals, get the first literal as ServType. Other rows leave ServType unset.
            If Val(msAreaNo) >= 90 Then
                aOrderI.ServType = _T("外帶", "")
            Else
                Select Case bmBase.LeftFS(msTblName, 2)
                    Case _T("外帶", ""), _T("外送", "")
                        aOrderI.ServType = _T("外帶", "")
                End Select
            End If
            If Not aOrderI.AddNew(goFC) Then
                vMsg = _T("新增點單明細失敗", "")
                frmMsg.ShowMsg(vMsg, "", False)
                Exit Sub
            Else

                ' The original row is reduced only after the insert succeeds, and the amount
                ' removed uses the pre-discount price vOrgPrice.
                vSQL = "Update OrderI set Amt = Amt - " & vOrgPrice * vNewQty
                vSQL = vSQL & " , Qty = Qty - " & vNewQty
                vSQL = vSQL & " , UpdDate = " & goFC.GetDateString
                vSQL = vSQL & " Where RNo = " & piRNo
                goFC.Execute(vSQL, 0)

                fgTmp.Item(vRow, 4) = Val(fgTmp.Item(vRow, 4)) - CDbl(vOrgPrice * vNewQty)
                fgTmp.Item(vRow, 3) = vQty - vNewQty

                ' The new ORDERI row is copied into an OrderItem for the grid. StoreID goes to
                ' CtrlFlag and RefKPType to KPType, and RNo is read after AddNew.
                Dim rst As New OrderItem
                rst.ListNo = aOrderI.ListNo
                rst.ItemName = aOrderI.ItemName
                rst.TypeNo = aOrderI.TypeNo
                rst.Remark = aOrderI.Remark
                rst.ItemCode = aOrderI.ItemCode
                rst.CtrlFlag = aOrderI.StoreID
                rst.KPType = aOrderI.RefKPType
                rst.ItemType = aOrderI.ItemType
                rst.DelMark = aOrderI.DelMark
                rst.Price = aOrderI.Price
                rst.PriceCap = aOrderI.PriceCap
                rst.PriceType = aOrderI.PriceType
                rst.Qty = aOrderI.Qty
                rst.Amt = aOrderI.Amt
                rst.ServType = aOrderI.ServType
                rst.RNo = aOrderI.RNo
                AddFgTmp(rst, 0)

                ' Totals are recalculated in both branches after the grid changes.
                Call CalcTotal()

            End If


        End If

        Exit Sub
ErrorHandler:
        ErrorProc(gPOSID & "_SendItemDiscount")
        Resume Next

    End Sub

End Class
