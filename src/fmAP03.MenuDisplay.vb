' Fills the form's pools of type, item and note buttons from the MENUTYPE, MENUITEM and MENUNOTE
' tables, and reprices the selected row of the fgTmp grid. SetPriceType reads the row's quantity,
' unit price, price type and caption columns, works out a new unit price, writes price and line
' amount back, and then calls CalcTotal. DispMENUDefTbl fills the type buttons through
' DispMENUTYPE, takes the first button's Tag as miTypeNo, and passes that type's Remark colour to
' DispMenuItem, which hands off to DispItemByNo when mvDispItemByNo is "Y". Each display routine
' reuses a fixed button list, hides the buttons it does not fill, and marks paging with a caption
' button or cmdNextPage. The routines share vSQL and goFC, and each sends errors to ErrorProc
' under gPOSID plus its own name.
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grid columns whose text SetPriceType copies into caption column 2 when a row switches to
    ''' price type 1; FGTMP_Price3Cap does the same for type 3.
    ''' </summary>
    Const FGTMP_Price1Cap As Integer = 19
    Const FGTMP_Price3Cap As Integer = 21


#Region "SetPriceType"

    ''' <summary>
    ''' Uses fgTmp columns 3 (quantity), 5 (unit price), 6 (price type), 2 (caption) and 16 (type 1
    ''' base price), plus RowData for exchange rows. Rows below 1 are skipped, so the first data row
    ''' is 1.
    ''' </summary>
    Private Sub SetPriceType(ByVal psPriceType As String)
        Dim lsPrice As String
        Dim lcQty, lcPrice, lcPriceO, lcItemPDiff As Decimal

        On Error GoTo ErrorHandler

        Dim liRow As Integer
        liRow = fgTmp.Row
        If liRow < 1 Then Return

        lcQty = fgTmp.Item(liRow, 3)
        lcPrice = ValFS(fgTmp.Item(liRow, 5))


        Dim lsCap, lsPType As String
        lsPType = fgTmp.Item(liRow, 6)
        lsCap = fgTmp.Item(liRow, 2)

        ' For Input Price 
        lcItemPDiff = 0
        ' An open-price row takes a keyed price, and cancelling the keypad leaves the row
        ' unchanged. The sign of the old price is kept: an old price of -50 with 30 keyed gives
        ' -30.
        If lsPType = "N" Or lsCap = _T("時價", "") Then
            If Not frmNumKey.ShowInput(lsPrice, _T("請輸入價格", "") & "..", "") Then Exit Sub
            If lcPrice < 0 Then
                lcPrice = ValFS(lsPrice) * -1
            Else
                lcPrice = ValFS(lsPrice)
            End If
        Else
            Dim lcFirstPrice, lcItemPrice As Decimal

            ' lcItemPDiff is how far the current price sits above the base price of the row's
            ' current type. For example, a type 2 row priced 120 whose FGTMP_Price2 column holds
            ' 100 gives 20. This difference is then carried onto the new type's base price. Any
            ' other type code leaves it 0.
            Select Case lsPType
                Case "1"
                    lcFirstPrice = ValFS(fgTmp.Item(liRow, 16))
                    lcItemPDiff = lcPrice - lcFirstPrice
                Case "2"
                    lcFirstPrice = ValFS(fgTmp.Item(liRow, FGTMP_Price2))
                    lcItemPDiff = lcPrice - lcFirstPrice
                Case "3"
                    lcFirstPrice = ValFS(fgTmp.Item(liRow, FGTMP_Price3))
                    lcItemPDiff = lcPrice - lcFirstPrice
            End Select
            ' Exchange rows are priced from the gap between the price button Tags plus the item's
            ' RowData. For example, cmdPrice2.Tag 30, cmdPrice1.Tag 10 and RowData 5 give 25, and
            ' a negative result is clamped to 0.
            If lsCap = _T("[換]", "") Then
                lcItemPrice = ValFS(fgTmp.RowData(liRow))
                Select Case psPriceType
                    Case "2"

                        lcPrice = ValFS(cmdPrice2.Tag) - ValFS(cmdPrice1.Tag) + lcItemPrice
                        If lcPrice < 0 Then lcPrice = 0

                    Case "3"

                        lcPrice = ValFS(cmdPrice3.Tag) - ValFS(cmdPrice1.Tag) + lcItemPrice
                        If lcPrice < 0 Then lcPrice = 0
                    Case Else
                        ' For any price type other than 2 or 3, an exchange row's price comes from
                        ' the keypad.
                        If Not frmNumKey.ShowInput(lsPrice, "", "") Then
                            lcPrice = 0
                        End If
                        lcPrice = ValFS(lsPrice)
                End Select

            Else
                ' Normal rows take the requested type's base column plus the carried difference,
                ' and the caption and type columns follow. For example, a difference of 20 with
                ' FGTMP_Price3 at 150 gives 170. A psPriceType outside 1 to 3 leaves the price as
                ' read.
                Select Case psPriceType
                    Case "1"
                        lcPrice = fgTmp.Item(liRow, 16) + lcItemPDiff
                        fgTmp.Item(liRow, 2) = fgTmp.Item(liRow, FGTMP_Price1Cap)
                        fgTmp.Item(liRow, 6) = psPriceType
                    Case "2"
                        lcPrice = fgTmp.Item(liRow, FGTMP_Price2) + lcItemPDiff
                        fgTmp.Item(liRow, 2) = fgTmp.Item(liRow, FGTMP_Price2Cap)
                        fgTmp.Item(liRow, 6) = psPriceType
                    Case "3"
                        lcPrice = fgTmp.Item(liRow, FGTMP_Price3) + lcItemPDiff
                        fgTmp.Item(liRow, 2) = fgTmp.Item(liRow, FGTMP_Price3Cap)
                        fgTmp.Item(liRow, 6) = psPriceType
                End Select

            End If

        End If


        ' The line amount is quantity times unit price (2 × 170 = 340), and it must be written
        ' before CalcTotal runs.
        fgTmp.Item(liRow, 5) = lcPrice
        fgTmp.Item(liRow, 4) = lcQty * lcPrice
        CalcTotal()

ExitSub:
        ' Focus returns to the grid on both the normal path and the error path.
        On Error Resume Next
        fgTmp.Focus()
        Exit Sub

ErrorHandler:
        ' Errors are reported under gPOSID plus the routine name, then leave through ExitSub.
        ErrorProc(gPOSID & "_SetPriceType")
        GoTo ExitSub
        Resume Next

    End Sub
#End Region

#Region "DispMENUTYPE"

    ''' <summary>
    ''' Fills mTypeButtonList with menu types ordered by TypeNo. An empty psTypeNo starts from the
    ''' first type, and any other value starts at that TypeNo.
    ''' </summary>
    Private Sub DispMENUTYPE(ByVal psTypeNo As String)
        Dim liButtonCount, liRecCount As Integer
        Dim lrsTMP As FitsRS
        Dim lsRemark, lsMenuID, lsKPType, lsArea As String
        Dim lsAreaNo As String
        Dim liPos, liRecPos As Integer
        On Error GoTo GetError

        liButtonCount = mTypeButtonList.Count()

        lsMenuID = ""
        ' A missing MenuID parameter means no menu filter; otherwise the ID is trimmed and
        ' upper-cased before it is used in a LIKE match.
        If goFC.GetParamValue("MenuID", lsMenuID) = False Then
            lsMenuID = ""
        Else
            lsMenuID = UCase(Trim(lsMenuID))
        End If

        lsArea = ""

        ' The area filter applies only when mvDispMENUByArea is "Y" and msAreaNo is set. If no
        ' tblarea row matches, lsArea stays empty and no area filter is added.
        If mvDispMENUByArea = "Y" And msAreaNo <> "" Then
            vSQL = "Select AreaName From tblarea "
            vSQL = vSQL & " Where AreaNo = " & Val(msAreaNo)
            lrsTMP = goFC.Execute(vSQL)
            If Not lrsTMP.EOF Then
                lsArea = lrsTMP("AreaName") & ""
            End If
        End If

        ' The count uses the same filters as the list but has no TypeNo start condition, so
        ' liRecCount counts every matching type on all pages. Under SQL rules a NULL Remark passes
        ' the 'X' test but fails "remark = '' or remark like", so once a MenuID or area filter is
        ' added, types with a NULL Remark drop out.
        vSQL = "SELECT Count(TypeName) as CountType FROM MENUTYPE"
        vSQL = vSQL & " WHERE TypeNo < 900 "
        vSQL = vSQL & " and TypeName <> " & QuotStr(_T("支付", ""))
        vSQL = vSQL & " and TypeName <> " & QuotStr(_T("支付類", ""))
        vSQL = vSQL & " and TypeName <> " & QuotStr(_T("付款", ""))
        vSQL = vSQL & " and TypeName <> " & QuotStr(_T("付款類", ""))
        vSQL = vSQL & " and ( remark <> 'X' or remark is null ) "
        If lsMenuID <> "" Then
            vSQL = vSQL & " and ( remark = '' or remark like " & QuotStr("%" & lsMenuID & "%") & " ) "
        End If
        If lsArea <> "" Then
            vSQL = vSQL & " and ( remark = '' or remark like " & QuotStr("%" & lsArea & "%") & " ) "
        End If


        lrsTMP = goFC.Execute(vSQL)
        ' With no count row the buttons keep whatever they showed before.
        If lrsTMP.EOF Then Exit Sub
        liRecCount = lrsTMP("CountType")

        vSQL = "SELECT TypeNo, TypeName, Remark FROM MENUTYPE"
        vSQL = vSQL & " WHERE TypeNo < 900 "
        vSQL = vSQL & " and TypeName <> " & QuotStr(_T("支付", ""))
        vSQL = vSQL & " and TypeName <> " & QuotStr(_T("支付類", ""))
        vSQL = vSQL & " and TypeName <> " & QuotStr(_T("付款", ""))
        vSQL = vSQL & " and TypeName <> " & QuotStr(_T("付款類", ""))
        vSQL = vSQL & " and ( remark <> 'X' or remark is null ) "
        If lsMenuID <> "" Then
            vSQL = vSQL & " and ( remark = '' or remark like " & QuotStr("%" & lsMenuID & "%") & " ) "
        End If

        If lsArea <> "" Then
            vSQL = vSQL & " and ( remark = '' or remark like " & QuotStr("%" & lsArea & "%") & " ) "
        End If

        If psTypeNo <> "" Then
            vSQL = vSQL & " and TypeNo >= " & Val(psTypeNo)
        End If
        vSQL = vSQL & " ORDER By TypeNo"

        lrsTMP = goFC.Execute(vSQL)

        liRecPos = -1


        Do While lrsTMP.EOF = False

            liRecPos = liRecPos + 1
            ' Stops once liRecCount records have been placed.
            If liRecPos >= liRecCount Then Exit Do

            Dim ButtonTemp As Button = mTypeButtonList(liRecPos)
            ButtonTemp.Visible = True

            ' When more types match than there are buttons, the last button becomes the paging
            ' button and takes the TypeNo of the record it would have shown. For example, 10
            ' buttons and 14 types show types 1 to 9, and button 9 gets the 10th TypeNo, so
            ' passing that Tag back as psTypeNo starts the list there.
            If liRecPos = liButtonCount - 1 Then
                If liRecCount > liButtonCount Then
                    ButtonTemp.Tag = lrsTMP("TypeNo")
                    ButtonTemp.Text = _T("下一頁", "")
                    Exit Do
                End If
            End If

            ButtonTemp.Tag = lrsTMP("TypeNo")
            ButtonTemp.Text = lrsTMP("TypeName")
            lsRemark = lrsTMP("Remark") & ""

            ' A Remark beginning "&H" carries a colour, and only the text before "=>" is used. For
            ' example, "&H00FF00=>abc" gives "&H00FF00".
            If LeftFS(lsRemark, 2) = "&H" Then
                Dim lsRemarkColor As String

                If InStr(lsRemark, "=>") > 0 Then
                    lsRemarkColor = Mid(lsRemark, 1, InStr(lsRemark, "=>") - 1)
                Else
                    lsRemarkColor = lsRemark
                End If

                ButtonTemp.BackColor = TranlateColor(lsRemarkColor, Color.Yellow, True)
            Else
                Dim lsBackStyle As String
                lsBackStyle = ""

                ' The BackStyle parameter is read again for each button, and "FITS" selects the
                ' fixed colour literal.
                goFC.GetParamValue("BackStyle", lsBackStyle)
                If lsBackStyle = "FITS" Then
                    Dim lsFITSColor As String
                    lsFITSColor = "&H9DD9F4"
                    ButtonTemp.BackColor = TranlateColor(lsFITSColor, Color.Yellow, True)
                Else
                    ButtonTemp.BackColor = Color.Yellow
                End If
            End If
            lrsTMP.MoveNext()
        Loop


        'fill rest buttons
        For liButtonPos As Integer = liRecPos + 1 To mTypeButtonList.Count - 1
            ' Buttons after the last filled one are hidden. On a page started from a TypeNo, the
            ' last button instead keeps the paging caption with an empty Tag. After the paging
            ' exit above, liRecPos already points at the last button, so this loop does nothing.
            Dim ButtonToFill As Button = mTypeButtonList(liButtonPos)

            If psTypeNo <> String.Empty Then
                If liButtonPos = mTypeButtonList.Count - 1 Then
                    ButtonToFill.Tag = String.Empty
                    ButtonToFill.Text = "下一頁"
                Else
                    ButtonToFill.Text = String.Empty
                    ButtonToFill.Visible = False
                End If
            Else
                ButtonToFill.Text = String.Empty
                ButtonToFill.Visible = False
            End If
        Next liButtonPos

ExitSub:
        On Error Resume Next

        Exit Sub

GetError:
        ErrorProc(gPOSID & "_DispMENUTYPE")
        GoTo ExitSub
        Resume Next

    End Sub
#End Region

#Region "DispMENUDefTbl"


    ''' <summary>
    ''' Shows the first page of types, selects the first type button, and displays page 1 of that
    ''' type's items and its notes.
    ''' </summary>
    Private Sub DispMENUDefTbl()
        Dim lrsTMP As FitsRS
        Dim lsColor, lsRemark As String
        On Error GoTo GetError

        DispMENUTYPE("")
        ' The selected type comes from button 0's Tag, so DispMENUTYPE must run first.
        miTypeNo = ValFS(mTypeButtonList.Item(0).Tag)
        lsColor = ""
        vSQL = "SELECT * FROM MENUTYPE"
        vSQL = vSQL & " WHERE TypeNo = " & miTypeNo

        lrsTMP = goFC.Execute(vSQL)

        ' With no matching type row, lsColor stays empty and DispMenuItem falls back to its
        ' default colours.
        If lrsTMP.EOF Then
        Else
            lsRemark = lrsTMP("Remark") & ""
            If Mid(lsRemark, 1, 2) = "&H" Then
                lsColor = lsRemark
                If InStr(lsRemark, "=>") > 0 Then
                    lsColor = Mid(lsRemark, 1, InStr(lsRemark, "=>") - 1)
                Else
                    lsColor = lsRemark
                End If
            End If
        End If

        DispMenuItem(miTypeNo, lsColor, 1)
        DispMenuNote(miTypeNo, "")
ExitSub:
        On Error Resume Next
        Exit Sub

GetError:
        ErrorProc(gPOSID & "_DispMENUDefTbl")
        GoTo ExitSub
        Resume Next

    End Sub

#End Region

#Region "DispItemByNo"


    ''' <summary>
    ''' Places each item in a fixed slot set by its ItemNo rather than by row order. Page p with n
    ''' buttons covers ItemNo (p-1)*n+1 to p*n, so 20 buttons on page 2 cover 21 to 40, and item 25
    ''' goes to button 4.
    ''' </summary>
    Private Sub DispItemByNo(ByVal psTypeNo As String, ByVal psColor As String, ByVal piPage As Integer)
        Dim liRecCount As Integer
        Dim liItemPos As Integer
        Dim liStartNo As Integer
        Dim liEndNo As Integer
        Dim lrsTMP As FitsRS
        Dim lsItemImage As String
        Dim liItemNo As Integer
        Dim Button As Button
        Dim lsKPType As String

        Dim lbIsExistItemImagefile As Boolean

        On Error GoTo Errorhandler

        liRecCount = mItemButtonList.Count

        liStartNo = (piPage - 1) * liRecCount + 1
        liEndNo = piPage * liRecCount

        vSQL = "SELECT RNo, ItemNo, ItemName, Remark,ItemCode, ImgFile, KPType FROM MENUITEM"

        vSQL = vSQL & " WHERE TypeNo = " & Val(psTypeNo)
        vSQL = vSQL & "   AND ItemNo < 900  "

        vSQL = vSQL & "   AND ItemNo >= " & liStartNo
        ' The query reads one extra page past liEndNo (up to 60 in the example), so that any item
        ' beyond this page leaves the recordset short of EOF and turns on cmdNextPage.
        vSQL = vSQL & "   AND ItemNo <= " & liEndNo + liRecCount
        vSQL = vSQL & " ORDER BY ItemNo"
        lrsTMP = goFC.Execute(vSQL)

        ' Hidden Move Next, Move Previous button
        cmdNextPage.Visible = False
        cmdPrevPage.Visible = False

        ' Every slot is reset first, so gaps in ItemNo stay as hidden buttons with Tag -1.
        For liItemPos = 0 To liRecCount - 1
            mItemButtonList(liItemPos).Tag = -1
            mItemButtonList(liItemPos).Visible = False
        Next

        liItemPos = 0
        Do While lrsTMP.EOF = False
            liItemNo = Val(lrsTMP("ItemNo"))
            lsKPType = lrsTMP("KPType") & ""
            lsItemImage = lrsTMP("ImgFile") & ""


            ' Rows are ordered by ItemNo, so the first one past this page ends the loop.
            If liItemNo > liEndNo Then Exit Do
            liItemPos = liItemNo - liStartNo

            Button = mItemButtonList(liItemPos)
            lbIsExistItemImagefile = False
            ' Images are looked up by ItemCode. The old BackgroundImage is disposed only after the
            ' new one is assigned, and a missing file clears the image.
            If msShowItemJPG = "Y" Then
                lsItemImage = "C:\APItemImg\itemJPG\" & lrsTMP("ItemCode") & ".jpg"
                If FileExists(lsItemImage) Then

                    mItemButtonList(liItemPos).TextAlign = ContentAlignment.BottomCenter 'change text alignment
                    mItemButtonList(liItemPos).BackgroundImageLayout = ImageLayout.Stretch  ' set image size
                    Dim loOldImage As Image = mItemButtonList(liItemPos).BackgroundImage
                    mItemButtonList(liItemPos).BackgroundImage = Image.FromFile(lsItemImage)
                    If loOldImage IsNot Nothing Then loOldImage.Dispose()
                    lbIsExistItemImagefile = True
                Else
                    If mItemButtonList(liItemPos).BackgroundImage IsNot Nothing Then mItemButtonList(liItemPos).BackgroundImage.Dispose()
                    mItemButtonList(liItemPos).BackgroundImage = Nothing
                End If
            End If

            If Not lbIsExistItemImagefile Then
                ' Colour priority is a KPType starting "-" (red), then an ImgFile colour, then the
                ' type colour psColor, then Ivory. When msShowItemJPG is "Y", lsItemImage already
                ' holds the file path, so the ImgFile colour branch does not apply.
                If Mid(lsKPType, 1, 1) = "-" Then
                    Button.BackColor = Color.Red
                ElseIf Mid(lsItemImage, 1, 2) = "&H" Then
                    Button.BackColor = TranlateColor(lsItemImage, Color.AliceBlue, True)

                ElseIf psColor <> "" And Mid(psColor, 1, 2) = "&H" Then
                    Button.BackColor = TranlateColor(psColor, Color.Ivory, True)
                Else
                    Button.BackColor = Color.Ivory
                End If
            End If
            Button.Text = lrsTMP("ItemName")
            mItemButtonList(liItemPos).Visible = True

            lrsTMP.MoveNext()

        Loop



        ' Shows cmdNextPage only when a row past liEndNo was read. cmdPrevPage was hidden above
        ' and stays hidden.
        If lrsTMP.EOF() Then
            cmdNextPage.Visible = False
        Else
            cmdNextPage.Visible = True
        End If


ExitSub:
        On Error Resume Next
        Exit Sub

Errorhandler:
        ErrorProc(gPOSID & "_DispItemByNo")
        GoTo ExitSub
        Resume Next

    End Sub

#End Region

#Region "DispMenuItem"


    ''' <summary>
    ''' Pages items by row order rather than by ItemNo, unless mvDispItemByNo selects the slot-based
    ''' layout.
    ''' </summary>
    Private Sub DispMenuItem(ByVal psTypeNo As String, ByVal psColor As String, ByVal piPage As Integer)
        Dim liRecCount As Integer
        Dim liItemPos As Integer
        Dim lrsTMP As FitsRS
        Dim lsItemImage As String
        Dim lsKPType As String
        Dim lbIsExistItemImagefile As Boolean

        On Error GoTo GetError

        Select Case mvDispItemByNo
            Case "Y"
                DispItemByNo(psTypeNo, psColor, piPage)
                Exit Sub
            Case Else
                'Do Nothing

        End Select

        liRecCount = mItemButtonList.Count

        vSQL = "SELECT RNo, ItemNo, ItemName, ImgFile, KPType, Remark, ItemCode FROM MENUITEM"

        vSQL = vSQL & " WHERE TypeNo = " & Val(psTypeNo)
        vSQL = vSQL & "   AND ItemNo < 900  "
        vSQL = vSQL & " ORDER BY ItemNo"
        lrsTMP = goFC.Execute(vSQL)


        liItemPos = -1
        ' Skips the rows of earlier pages. With 20 buttons and page 3, MoveNext runs 40 times, so
        ' filling starts at the 41st item.
        If piPage > 1 Then
            Do While lrsTMP.EOF = False
                liItemPos = liItemPos + 1
                If liItemPos >= (piPage - 1) * liRecCount Then
                    Exit Do
                End If
                lrsTMP.MoveNext()
            Loop
        End If

        liItemPos = 0

        Do While lrsTMP.EOF = False
            mItemButtonList(liItemPos).Text = lrsTMP("ItemName")
            lsItemImage = lrsTMP("ImgFile")
            lsKPType = lrsTMP("KPType")
            mItemButtonList(liItemPos).Visible = True

            lbIsExistItemImagefile = False
            If msShowItemJPG = "Y" Then
                lsItemImage = "C:\APItemImg\itemJPG\" & lrsTMP("ItemCode") & ".jpg"
                If FileExists(lsItemImage) Then

                    mItemButtonList(liItemPos).TextAlign = ContentAlignment.BottomCenter 'change text alignment
                    mItemButtonList(liItemPos).BackgroundImageLayout = ImageLayout.Stretch  ' set image size
                    Dim loOldImage As Image = mItemButtonList(liItemPos).BackgroundImage
                    mItemButtonList(liItemPos).BackgroundImage = Image.FromFile(lsItemImage)
                    If loOldImage IsNot Nothing Then loOldImage.Dispose()
                    lbIsExistItemImagefile = True
                Else
                    If mItemButtonList(liItemPos).BackgroundImage IsNot Nothing Then mItemButtonList(liItemPos).BackgroundImage.Dispose()
                    mItemButtonList(liItemPos).BackgroundImage = Nothing
                End If
            End If

            If Not lbIsExistItemImagefile Then
                If Mid(lsKPType, 1, 1) = "-" Then
                    mItemButtonList(liItemPos).BackColor = Color.Red
                ElseIf Mid(lsItemImage, 1, 2) = "&H" Then
                    mItemButtonList(liItemPos).BackColor = TranlateColor(lsItemImage, Color.AliceBlue, True)
                ElseIf psColor <> "" And Mid(psColor, 1, 2) = "&H" Then
                    mItemButtonList(liItemPos).BackColor = TranlateColor(psColor, Color.Ivory, True)
                Else
                    mItemButtonList(liItemPos).BackColor = Color.Ivory
                End If
            End If


            ' Stops as soon as every button is used, leaving the recordset on the last row shown;
            ' that position then decides cmdNextPage below.
            liItemPos = liItemPos + 1
            If liItemPos >= liRecCount Then
                Exit Do
            End If
            lrsTMP.MoveNext()
        Loop

        ' Hides the buttons that no item filled on a short last page.
        Do While liItemPos < liRecCount
            mItemButtonList(liItemPos).Visible = False
            liItemPos = liItemPos + 1
        Loop

        If lrsTMP.EOF() Then
            cmdNextPage.Visible = False
        Else
            cmdNextPage.Visible = True
        End If


ExitSub:
        On Error Resume Next
        Exit Sub

GetError:
        ErrorProc(gPOSID & "_DispMenuItem")
        GoTo ExitSub
        Resume Next

    End Sub

#End Region

#Region "DispANNote"

    ''' <summary>
    ''' Lists the MENUNOTE rows of TypeNo 1001 whose Remark equals the item name, ordered by ListNo.
    ''' A non-empty psListNo starts the list at that ListNo.
    ''' </summary>
    Private Sub DispANNote(ByVal psItemName As String, ByVal psListNo As String)
        Dim liBtnCount As Integer
        Dim liTempNo As Integer
        Dim liRCount As Integer
        Dim liPos As Integer
        Dim lrsTMP As FitsRS

        On Error GoTo ErrorHandler

        liBtnCount = mNoteButtonList.Count

        If liBtnCount <= 0 Then Exit Sub

        ' The count has no ListNo condition, so it covers every note of the item and decides
        ' whether paging is needed on every page.
        vSQL = "SELECT Count(*) as RecCount FROM MENUNote"
        vSQL = vSQL & " Where TypeNo = 1001 "
        vSQL = vSQL & "   And Remark = " & QuotStr(psItemName)

        lrsTMP = goFC.Execute(vSQL)
        liTempNo = lrsTMP("RecCount")


        vSQL = "SELECT ItemNote, '' as Remark, ListNo "
        vSQL = vSQL & " From MENUNOTE"
        vSQL = vSQL & " Where TypeNo = 1001 "
        vSQL = vSQL & "   And Remark = " & QuotStr(psItemName)
        If psListNo = "" Then
        Else
            vSQL = vSQL & " And ListNo >= " & Val(psListNo)
        End If
        vSQL = vSQL & " ORDER BY ListNo"

        lrsTMP = goFC.Execute(vSQL)

        liRCount = 0

        ' When notes outnumber buttons, all but the last button hold notes, and the last gets the
        ' paging caption. Its Tag takes the ListNo of the record last written to a button. With 8
        ' buttons, notes fill buttons 0 to 6 and button 7 pages.
        If liTempNo > liBtnCount Then
            Do While lrsTMP.EOF = False
                mNoteButtonList(liRCount).Text = lrsTMP("ItemNote")
                ' Note buttons get the query's constant empty Remark column as their Tag.
                mNoteButtonList(liRCount).Tag = lrsTMP("Remark")
                mNoteButtonList(liRCount).Visible = True
                liRCount = liRCount + 1
                If liRCount >= liBtnCount - 1 Then
                    mNoteButtonList(liRCount).Text = "下頁"
                    mNoteButtonList(liRCount).Tag = lrsTMP("ListNo")
                    mNoteButtonList(liRCount).Visible = True
                    Exit Do
                End If
                lrsTMP.MoveNext()
            Loop

            ' On a page with fewer notes left, the unused buttons before the last are hidden, and
            ' the last button keeps the paging caption with an empty Tag.
            Do While liRCount < liBtnCount - 1
                mNoteButtonList(liRCount).Visible = False
                liRCount = liRCount + 1
                If liRCount < liBtnCount - 1 Then
                    mNoteButtonList(liBtnCount - 1).Text = "下頁"
                    mNoteButtonList(liBtnCount - 1).Tag = ""
                End If

            Loop
        Else
            ' When all notes fit, buttons are filled in order and the rest are hidden.
            Do While lrsTMP.EOF = False
                mNoteButtonList(liRCount).Text = lrsTMP("ItemNote")
                mNoteButtonList(liRCount).Tag = lrsTMP("Remark")
                mNoteButtonList(liRCount).Visible = True
                liRCount = liRCount + 1
                If liRCount >= liBtnCount Then
                    Exit Do
                End If
                lrsTMP.MoveNext()
            Loop

            Do While liRCount < liBtnCount
                mNoteButtonList(liRCount).Visible = False
                liRCount = liRCount + 1
            Loop
        End If

        ' Marks the note panel as currently showing the notes listed by this routine.
        pnlMenuNote.Tag = "AN"

ExitSub:
        On Error Resume Next
        Exit Sub

ErrorHandler:
        ErrorProc(gPOSID & "_DispANNote")
        GoTo ExitSub
        Resume Next

    End Sub

#End Region


End Class
