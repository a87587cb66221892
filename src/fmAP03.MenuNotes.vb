' Turns the working order grid into a saved pre-order, pages menu buttons, and toggles
' flavour-note options on the selected grid row. CallToPO reads the grid fgTmp and the fmToPO
' dialog, takes a number, and writes a PO_H header and PO_I lines in one transaction. After that
' it prints and exports the order and clears the work data. The page buttons share state through
' their tags: cmdPrevPage.Tag holds the menu category and cmdNextPage.Tag the current page.
' cmdMenuNote_Click edits a row's note, unit price and amount, treating the note as dot-separated
' entries with an optional leading "-".
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Public Class fmAP03
	Inherits System.Windows.Forms.Form

	Private Sub CallToPO()
		On Error GoTo ErrorHandler
		
		Dim sMsg As String
		' Row 0 is the header, so one row or fewer means nothing has been ordered yet.
		If fgTmp.Rows <= 1 Then
			sMsg = _T("請先點單...", "")
			frmMsg.ShowMsg(sMsg, "", False)
			Exit Sub
		End If
		
		If Not frmDate.PickDate("", "") Then Exit Sub
		
		Dim sOrderDate As String
		sOrderDate = frmDate.DatePicked
		
		'//接電話單時要有電話訊息
		If Not fmToPO.ShowSave(sOrderDate, msTblName, lblVipNo.Text, False) Then
			Exit Sub
		End If
		
		'分店須在訂單號碼前加入店代號
		Dim sPOHead As String
		If Not goFC.GetParamValue("POHead", sPOHead) Then sPOHead = ""
		
		'取得訂單號碼
		Dim lSending As Integer
		Dim sSending As String
		Dim sDateNo As String
		Dim iRec As Integer
		Dim oPH As PO_H
		Dim oPI As PO_I
		Dim sOrderNo As String
		Dim lDTNo As Long
		Dim bTrans As Boolean
		
		sDateNo = gvNoByDate
		' A number is requested only after both the date and save dialogs have been confirmed.
		If Not goFC.GetNextXXNo("BO", sDateNo, lSending, sSending) Then
			sMsg = _T("取號錯誤", "")
			frmMsg.ShowMsg(sMsg, "", False)
			Exit Sub
		End If
		' Characters 3 to 8 of sDateNo, then the sequence padded to three digits; "ABCDEFGH" with
		' lSending 7 gives "CDEFGH-007".
		sOrderNo = Mid(sDateNo, 3, 6) & "-" & FormatFS(lSending, "000")
		
		' With POHead "S1", the example becomes "S1-CDEFGH-007".
		If sPOHead <> "" Then sOrderNo = sPOHead & "-" & sOrderNo '分店須在訂單號碼前加入店代號
		
		'//讀出資料
		oPH = New PO_H
		With fmToPO
			oPH.OrderNo = sOrderNo
			oPH.OrderType = "P"
			' The header date is gOPDate; the picked sOrderDate only goes to fmToPO.ShowSave.
			oPH.OrderDate = gOPDate '抓營業日
			oPH.ShipDate = .txtShipDate.Text
			oPH.ShipTime = .txtShipTime.Text
			oPH.ShipTerm = .txtShipTerm.Text
			oPH.VIPNo = .txtVIPNo.Text
			oPH.CustName = .txtCustName.Text
			oPH.TEL1 = .txtTEL1.Text
			oPH.TEL2 = .txtTEL2.Text
			oPH.PayedAmt = ValFS(.txtPayedAmt.Text)
			oPH.Amt = ValFS(lblOrderAmt.Tag)
			'實際下單分店，接單店
			oPH.SourceID = gStoreID '來源店
			oPH.ShipAddr = .txtShipAddr.Text
			oPH.UserID = gUserID
			oPH.Remark = .txtRemark.Text
			oPH.StoreID = gStoreID '在哪家店下單
		End With
		
		' bTrans tells the shared exit at ErrHandler whether a rollback is still needed.
		goFC.BeginTrans()
		bTrans = True
		If Not oPH.AddNew(goFC) Then GoTo ErrHandler
		
		' One PO_I object is reused; every field is reassigned before each AddNew.
		oPI = New PO_I
		For iRec = 1 To fgTmp.Rows - 1
			lDTNo = ValFS(fgTmp(iRec, FGTMP_RNo))
			' Only rows whose FGTMP_RNo cell is zero are written as lines.
			If lDTNo = 0 Then
				oPI.ListNo = ValFS(fgTmp(iRec, 0))
				oPI.SourceID = gPOSID
				oPI.OrderType = oPH.OrderType
				oPI.OrderNo = oPH.OrderNo
				oPI.OrderDate = oPH.OrderDate
				oPI.AreaCode = "" '無桌號
				oPI.ShipDate = oPH.ShipDate
				oPI.ShipTime = oPH.ShipTime
				
				oPI.ListNo = fgTmp(iRec, 0)
				oPI.TypeNo = fgTmp(iRec, 8)
				oPI.ItemName = fgTmp(iRec, 1)
				oPI.Price = ValFS(fgTmp(iRec, 5))
				oPI.PriceType = fgTmp(iRec, 6)
				oPI.PriceCap = fgTmp(iRec, 2)
				oPI.Qty = ValFS(fgTmp(iRec, 3))
				oPI.Amt = ValFS(fgTmp(iRec, 4))
				oPI.KPType = fgTmp(iRec, 9)
				oPI.ItemType = fgTmp(iRec, 7)
				oPI.ItemCode = fgTmp(iRec, Fgtmp_ItemCode)
				oPI.Remark = fgTmp(iRec, FGTMP_ItemNote)
				oPI.POSID = gPOSID
				oPI.UserID = gUserID
				oPI.StoreID = gStoreID
				If Not oPI.AddNew(goFC) Then GoTo ErrHandler
			End If
		Next 
		
		
		goFC.CommitTrans()
		bTrans = False
		
		' The last paid order is kept in the application settings only when a payment was entered.
		If oPH.PayedAmt > 0 Then
			'//記錄下PO單號
			SaveSetting("AP601", "LASTPO", "ORDERNO", oPH.OrderNo)
			SaveSetting("AP601", "LASTPO", "ORDERDATE", gvNoByDate)
			SaveSetting("AP601", "LASTPO", "PAID", oPH.PayedAmt)
		End If
		
		' A failed print is ignored; the order is already committed.
		If frmTM88.Print_PO(oPH.OrderNo, _T("預訂單", ""), "") = False Then
		End If
		
		Dim sPditDir As String
		'//產生文字檔給PDIT
		sPditDir = GetSetting("AP7", "AP601", "txtSendDir", "")
		If sPditDir = "" Then
			sPditDir = App.Path & "\..\DAT"
		End If
		If Not DirExists(sPditDir) Then
			sPditDir = gvBakPath
		End If
		If DirExists(sPditDir) Then GenPOFile(sPditDir, sOrderNo)
		
		ClearWorkData()
		
		If gsTableService = "Y" Then
			Me.Hide()
		Else
			fgTmp.Focus()
		End If
		
' The success path also falls through here; bTrans is False by then, so nothing is rolled back.
ErrHandler: 
		On Error Resume Next
		If bTrans Then goFC.RollbackTrans()
		Exit Sub
		
ErrorHandler: 
		ErrorProc(gPOSID & "_CallToPO")
		GoTo ErrHandler
		Resume Next
	End Sub
	
	
	Private Sub cmdNextPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNextPage.Click
		On Error GoTo ErrorHandler
		Dim sCdItem As String
		Dim iPage As Integer
		
		sCdItem = cmdPrevPage.Tag
		' Val of an empty tag is 0, so the first click shows page 1.
		iPage = Val(cmdNextPage.Tag)
		iPage = iPage + 1
		DispMenuItem(sCdItem, "", iPage)
		cmdNextPage.Tag = iPage
		cmdPrevPage.Visible = True
		
ErrHandler: 
		On Error Resume Next
		Exit Sub
		
ErrorHandler: 
		ErrorProc(gPOSID & "_cmdNextPage_Click")
		GoTo ErrHandler
		Resume Next
	End Sub
	
	Private Sub cmdPrevPage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrevPage.Click
		On Error GoTo ErrorHandler
		Dim sCdItem As String
		Dim iPage As Integer
		
		sCdItem = cmdPrevPage.Tag
		iPage = Val(cmdNextPage.Tag)
		iPage = iPage - 1
		DispMenuItem(sCdItem, "", iPage)
		cmdNextPage.Tag = iPage
		cmdNextPage.Visible = True
		' After going back a later page exists, so Next is shown; Prev hides on page 1.
		If iPage = 1 Then
			cmdPrevPage.Visible = False
		Else
			cmdPrevPage.Visible = True
		End If
		
ErrHandler: 
		On Error Resume Next
		Exit Sub
		
ErrorHandler: 
		ErrorProc(gPOSID & "_cmdPrevPage_Click")
		GoTo ErrHandler
		Resume Next
	End Sub
	
	Private Sub cmdMenuNote_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMenuNote.Click
		On Error GoTo ErrorHandler
		Dim oCmd As System.Windows.Forms.Button = TryCast(eventSender, System.Windows.Forms.Button)
		Dim Nitem As Integer
		Dim Msg As String
		Dim WAddPrice As Object
		Dim Total As Object
		Dim Sitem As Object
		Dim WName As Object
		Dim WNote As Object
		Dim WTpNo As Object
		Dim lPrice As Object
		Dim WOrgPrice As Object
		Dim Qty As Object
		Dim WNewPrice As Object
		
		' This caption pages the note options instead of applying one; its Tag gives the page.
		If oCmd.Text = _T("下一頁", "") Then
			DispMenuNote(cmdPrevPage.Tag, oCmd.Tag)
		Else
			Nitem = fgTmp.Row
			'//為加料項目
			'//為 "口味備註"
			If Nitem >= 1 Then
				If Not CheckSendItem(Nitem) Then GoTo ErrHandler
				
				WTpNo = fgTmp(fgTmp.Row, 7) '//SET種類
				WNewPrice = Val(fgTmp(fgTmp.Row, 8))
				WNote = fgTmp(fgTmp.Row, FGTMP_ItemNote)
				WOrgPrice = Val(fgTmp(fgTmp.Row, 5))
				WName = fgTmp(fgTmp.Row, 1)
				Qty = Val(fgTmp(fgTmp.Row, 3)) '數量
				Total = Val(fgTmp(fgTmp.Row, 4)) '加價*數量
				lPrice = Val(fgTmp(fgTmp.Row, 5))
				
				Sitem = oCmd.Text
				WAddPrice = ValFS(oCmd.Tag)
				' "Q=3" sets quantity 3, and with unit price 25 the amount becomes 75. A value
				' that is not positive falls through as note text.
				If LeftFS(Sitem, 2) = "Q=" Then
					Sitem = Mid(Sitem, 3)
					If Val(Sitem) > 0 Then
						fgTmp(fgTmp.Row, 3) = Val(Sitem)
						fgTmp(fgTmp.Row, 4) = Val(Sitem) * lPrice
						
						CalcTotal()
						GoTo ErrHandler
					End If
				End If
				' An option already in the note is removed; otherwise it is added.
				If NoteHasItem(WNote, Sitem) Then
					' The item is removed as a whole entry together with its separator.
					WNote = RemoveNoteItem(WNote, Sitem)
					' Removing with quantity 2 and add-on 10 cuts an amount of 70 to 50 and the
					' unit price by 10.
					If WAddPrice <> 0 Then
						Total = Total - Qty * WAddPrice
						fgTmp(fgTmp.Row, 5) = lPrice - WAddPrice
						fgTmp(fgTmp.Row, 4) = Total
						Msg = _T("口味備註", "") & ":" & WNote
						
						CalcTotal()
						
					End If
				Else
					' New length is note plus option plus one dot, with no dot when the note is
					' empty or the option is "-". A 25-character note plus "ABCDE" makes 31 and is
					' rejected before any price change.
					If Len(CStr(WNote)) + Len(CStr(Sitem)) + IIf(CStr(WNote) = "" Or CStr(Sitem) = "-", 0, 1) > 30 Then GoTo ErrHandler
					If WAddPrice <> 0 Then
						Total = Total + Qty * WAddPrice
						fgTmp(fgTmp.Row, 5) = lPrice + WAddPrice
						fgTmp(fgTmp.Row, 4) = Total
						Msg = _T("口味備註", "") & ":" & WNote & " " & _T("加價", "") & ":" & CStr(Qty * WAddPrice)
						
						CalcTotal()
						
					End If
					' "-" is always put at the front, where NoteHasItem and RemoveNoteItem look
					' for it.
					If Sitem = "-" Then
						WNote = Sitem & WNote
					Else
						If WNote = "" Then
							WNote = Sitem
						Else
							WNote = WNote & "." & Sitem
						End If
					End If
					' The note is cut to 30 characters; an option that would not fit is not
					' applied above.
					WNote = Mid(WNote, 1, 30)
				End If
				fgTmp(fgTmp.Row, FGTMP_ItemNote) = WNote
				
				If gvCDType = "SCREEN" Then
				End If
				
				
				If WNote <> "" Then
					Msg = _T("口味備註", "") & ":" & WNote
					DisplblMsg(lblMsg, Msg, 0)
				End If
			End If
		End If
		
ErrHandler: 
		On Error Resume Next
		fgTmp.Focus()
		Exit Sub
		
ErrorHandler: 
		ErrorProc(gPOSID & "_cmdMenuNote_Click")
		GoTo ErrHandler
		Resume Next
	End Sub
	
	Private Function NoteHasItem(ByVal sNote As String, ByVal sItem As String) As Boolean
		' "-" counts only as a leading mark. Other options are matched as whole entries by
		' wrapping in dots, so "B" is not found in "A.BB".
		If sItem = "-" Then Return LeftFS(sNote, 1) = "-"
		If LeftFS(sNote, 1) = "-" Then sNote = Mid(sNote, 2)
		Return InStr(1, "." & sNote & ".", "." & sItem & ".") > 0
	End Function
	
	Private Function RemoveNoteItem(ByVal sNote As String, ByVal sItem As String) As String
		Dim sHead As String = ""
		If sItem = "-" Then Return Mid(sNote, 2)
		If LeftFS(sNote, 1) = "-" Then
			sHead = "-"
			sNote = Mid(sNote, 2)
		End If
		' Only the first match is replaced. "A.B.C" without "B" becomes ".A.C." and then "A.C".
		' Removing the sole entry leaves ".", so only the "-" head is returned.
		sNote = Replace("." & sNote & ".", "." & sItem & ".", ".", 1, 1)
		If Len(sNote) <= 2 Then Return sHead
		Return sHead & Mid(sNote, 2, Len(sNote) - 2)
	End Function
End Class
