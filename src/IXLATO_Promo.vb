''' <summary>
''' Computes sales promotions for the rows of an order grid and writes each resulting discount back
''' to the grid as a negative line. Each instance wraps one PROMOL2 record. It gathers the order
''' items it applies to through AddItem, picks a tier from its Remark-encoded table in
''' GetDiscountRate, and spreads the discount over those items in CalcDiscount. The shared members
''' hold the rules that InitPromo loads for a date range, so InitPromo must run before CalcPromo.
''' CalcPromo rebuilds items from the grid, runs the customer-group rule and the digit-bucketed
''' rules in a fixed order, then appends rows through writeDO and logs the items. PromoItem objects
''' are shared by every rule that accepts them, so reductions to Amt made by one rule are seen by
''' rules calculated later.
''' </summary>
Public Class IXLATO_Promo
	Inherits FitsData

	''' <summary>
	''' Compared with PromoType: the amount type measures tiers by amount in thousands, anything
	''' else by total quantity.
	''' </summary>
	Const PromoType_Amt = "金額"
	Const PromoType_Qty = "數量"

	''' <summary>
	''' Compared with DiscountType in CalcDiscount; the F variants use the tier value once, ignoring
	''' how many times the threshold is met.
	''' </summary>
	Const DiscountType_Rate = "折扣"
	Const DiscountType_Qty = "數量"
	Const DiscountType_Amt = "金額"
	Const DiscountType_QtyF = "數量F"
	Const DiscountType_AmtF = "金額F"


	''' <summary>
	''' Every constructor binds to PROMOL2; InitPromo uses the record-set overload to build one rule
	''' per loaded row.
	''' </summary>
	Sub New()
		MyBase.New("PROMOL2")
	End Sub
	Sub New(ByVal pCnt As FitsConnection)
		MyBase.New("PROMOL2", pCnt)
	End Sub
	Sub New(ByVal pRS As FitsRS)
		MyBase.New("PROMOL2", pRS)
	End Sub

	''在BulkRuleList 清單中用
	Public Property IsBulkRule As Boolean = False

	Public Property PromoName As String
		Set(value As String)
			Item("PromoName") = value
		End Set
		Get
			Return Item("PromoName")
		End Get
	End Property
	Public Property PDateB As String
		Set(value As String)
			Item("PDateB") = value
		End Set
		Get
			Return Item("PDateB")
		End Get
	End Property
	Public Property PDateE As String
		Set(value As String)
			Item("PDateE") = value
		End Set
		Get
			Return Item("PDateE")
		End Get
	End Property
	''' <summary>
	''' Several properties map to differently named columns: PromoID to CheckItem, ItemGroup to
	''' CheckGroup, Parent to MatchItem, DiscountType to PriceCode, CustGroup to MatchGroup.
	''' </summary>
	Public Property PromoID As String
		Set(value As String)
			Item("CheckItem") = value
		End Set
		Get
			Return Item("CheckItem")
		End Get
	End Property
	''' <summary>
	''' Empty makes the record a bulk rule in InitPromo; "AL" accepts every group in AddItem; any
	''' other value is matched by substring against each item's GroupID.
	''' </summary>
	Public Property ItemGroup As String
		Set(value As String)
			Item("CheckGroup") = value
		End Set
		Get
			Return Item("CheckGroup")
		End Get
	End Property

	Public Property Parent As String
		Set(value As String)
			Item("MatchItem") = value
		End Set
		Get
			Return Item("MatchItem")
		End Get
	End Property
	Public Property PromoType As String
		Set(value As String)
			Item("PromoType") = value
		End Set
		Get
			Return Item("PromoType")
		End Get
	End Property
	Public Property DiscountType As String
		Set(value As String)
			Item("PriceCode") = value
		End Set
		Get
			Return Item("PriceCode")
		End Get
	End Property
	Public Property StoreID As String
		Set(value As String)
			Item("StoreID") = value
		End Set
		Get
			Return Item("StoreID")
		End Get
	End Property
	Public Property CustGroup As String
		Set(value As String)
			Item("MatchGroup") = value
		End Set
		Get
			Return Item("MatchGroup")
		End Get
	End Property
	''' <summary>
	''' Stored as "Y" or empty in MatchQty, and any other stored value reads as False; for a bulk
	''' rule, False makes CalcPromo try it alone before any item rule.
	''' </summary>
	Public Property Merge As Boolean
		Set(value As Boolean)
			If value Then
				Item("MatchQty") = "Y"
			Else
				Item("MatchQty") = ""
			End If
		End Set
		Get
			If Item("MatchQty") = "Y" Then Return True
			Return False
		End Get
	End Property

	''' <summary>
	''' The tier table lives in Remark as "threshold#value" pairs joined by "@". For example
	''' "0#95@2#90" yields {0:95, 2:90}, which the SortedList keeps in ascending key order.
	''' </summary>
	Public Property Content As SortedList(Of Decimal, Decimal)
		Get
			Dim strS() As String
			Dim l As New SortedList(Of Decimal, Decimal)
			If Remark = "" Then Return l
			If Not Remark.Contains("#") Then Return l

			strS = Split(Remark, "@")
			For Each s As String In strS
				Dim st() As String = Split(s, "#")
				Dim d1, d2 As Decimal
				If st.Length < 2 Then Continue For
				d1 = ValFS(st(0))
				d2 = ValFS(st(1))
				' Negative thresholds and non-positive values are dropped, and when a threshold
				' repeats only its first pair is kept.
				If d1 < 0 Or d2 <= 0 Then Continue For
				If Not l.ContainsKey(d1) Then l.Add(d1, d2)
			Next
			Return l
		End Get
		Set(value As SortedList(Of Decimal, Decimal))
			' Rebuilds Remark from the keys in ascending order, so reading Content back returns
			' the same pairs.
			Dim r As String = ""
			For Each key As Decimal In value.Keys
				Dim tmp As Decimal
				tmp = key
				If r <> "" Then r &= "@"
				r &= tmp & "#" & value(tmp)
			Next
			Remark = r
		End Set
	End Property
	''' <summary>
	''' 折扣品項總額
	''' 0 未計
	''' </summary>
	Public Property ItemList As New List(Of PromoItem)
	''' <summary>
	''' For a bulk rule, items already marked by an item rule are left out, so the bulk discount
	''' only covers items no other rule discounted.
	''' </summary>
	Public ReadOnly Property TotalAmt() As Decimal
		Get
			TotalAmt = 0
			For Each o As PromoItem In ItemList
				If IsBulkRule Then
					If Not o.Mark Then
						TotalAmt += o.Amt
					End If
				Else
					TotalAmt += o.Amt
				End If
			Next
		End Get
	End Property
	''' <summary>
	''' Sums the pre-discount amounts of all collected items, marked or not; GetDiscountRate uses it
	''' to rank a bulk rule.
	''' </summary>
	Public ReadOnly Property OriginAmt() As Decimal
		Get
			OriginAmt = 0
			For Each o As PromoItem In ItemList
				OriginAmt += o.OriginAmt
			Next
		End Get
	End Property

	''' <summary>
	'''  優惠金額
	''' </summary>
	Public Property DiscountAmt() As Decimal = 0
	''' <summary>
	''' Sums quantities across all collected items; quantity-type tiers and repeat counts are
	''' measured against this.
	''' </summary>
	Public ReadOnly Property TotalQty() As Decimal
		Get
			Dim t As Integer
			t = 0
			For Each o As PromoItem In ItemList
				t += o.Qty
			Next
			TotalQty = t
		End Get
	End Property
	Public Sub AddItem(ByVal Item As PromoItem)
		''ItemGroup 存入的是 未包檢查項目的group
		If Item.FileDate >= PDateB Then
			' FileDate values are compared as text, which orders correctly because InitPromo and
			' CalcPromo both format dates as yyyyMMdd.
			If Item.FileDate > PDateE Then Exit Sub
			'比對品項，判斷是否在商品功能清單內?
			''原成份包括品項  內
			If ItemGroup <> "" And ItemGroup <> "AL" And Not ItemGroup.Contains(Item.GroupID) Then Exit Sub
			''group 為空的原消息料，只能比對 全品項的折扣
			If Item.GroupID = "" And ItemGroup <> "AL" And Not IsBulkRule Then Exit Sub
			' Sorting after each add keeps ItemList in ascending Price order, which the quantity
			' discount walk depends on.
			ItemList.Add(Item)
			ItemList.Sort()
		End If
	End Sub
	''' <summary>
	''' Restores every collected item to its original amount and clears marks, so a rule can be
	''' recalculated from scratch; it also re-enables UseFlag through its backing field.
	''' </summary>
	Public Sub InitData()
		For Each o As PromoItem In ItemList
			o.Amt = o.OriginAmt
			o.Discount = 0
			o.Mark = False
		Next
		_discountRate = 0
		_DiscountCond = 0
		_DiscountAmt = 0
		_UseFlag = True
	End Sub
	''' <summary>
	''' Empties the item list as well as resetting state; CalcPromo calls this before refilling
	''' items from the grid.
	''' </summary>
	Public Sub ClearData()
		ItemList.Clear()
		_discountRate = 0
		_DiscountCond = 0
		_DiscountAmt = 0
		_UseFlag = True
	End Sub

	Private _discountRate As Decimal = 0
	Public ReadOnly Property DiscountRate As Decimal
		Get
			Return _discountRate
		End Get
	End Property

	Private _DiscountCond As Decimal = 0
	Public Property DiscountCond As Decimal
		Get
			Return _DiscountCond
		End Get
		Set(value As Decimal)
			_DiscountCond = value
		End Set
	End Property

	''' <summary>
	''' Picks the highest threshold not above the measure, because keys arrive in ascending order
	''' and each match overwrites the last. For example, with {0:95, 2:90, 4:85} and an amount of
	''' 3500, the measure is 3.5, so DiscountCond is 2 and the rate is 90.
	''' </summary>
	Public Sub GetDiscountRate()
		Dim Tmp As Decimal = 0
		If PromoType = PromoType_Amt Then
			If IsBulkRule Then
				Tmp = OriginAmt
			Else
				Tmp = TotalAmt
			End If
			' Thresholds for amount promotions are expressed in thousands.
			Tmp = Tmp / 1000
		Else
			Tmp = TotalQty
		End If
		''檢查符合那一個折次?
		''如消費,消費金額0,1,2000,4000,6000
		''如計數,消費數量 1,2,5,10
		Dim l As SortedList(Of Decimal, Decimal)
		l = Content
		' -1 marks "no tier reached"; CalcDiscount returns 0 in that case.
		DiscountCond = -1
		For Each d As Decimal In l.Keys
			If d <= Tmp Then
				DiscountCond = d
			End If
		Next

		_discountRate = 0
		If DiscountCond >= 0 Then _discountRate = l(DiscountCond)

	End Sub

	''' <summary>
	''' Returns the discount and also lowers Amt and raises Discount on the affected items, so the
	''' order in which rules run changes the results of later rules.
	''' </summary>
	Public Function CalcDiscount() As Decimal
		''除箱子發票明細外 與其他明細
		DiscountAmt = 0
		''使用旗標啟動才計算
		If _UseFlag = False Then
			Return 0
		End If
		If ItemList.Count = 0 Then
			Return 0
		End If

		' A rate already obtained through GetDiscountRate is reused; InitData and ClearData reset
		' it to 0 so the tier is looked up again.
		If _discountRate = 0 Then GetDiscountRate()
		If DiscountCond = -1 Then Return 0
		Dim tmp1 As Decimal
		Dim DiscountList As List(Of PromoItem)

		'DiscountCond 的折扣次數
		Dim DiscountCount As Integer = 0
		' Counts how many times the threshold fits into the current total. For example, a TotalAmt
		' of 4500 with DiscountCond 2 gives Int(4500/2000) = 2.
		If DiscountCond = 0 Then
			'DiscountCond 為0 折扣次數為1
			DiscountCount = 1
		Else
			If PromoType = PromoType_Amt Then
				DiscountCount = CInt(Int(TotalAmt / (DiscountCond * 1000)))
			End If
			If PromoType = PromoType_Qty Then
				DiscountCount = CInt(Int(TotalQty / DiscountCond))
			End If
		End If
		DiscountAmt = 0
		Select Case DiscountType
			Case DiscountType_AmtF
				''折扣金額指定
				DiscountAmt = _discountRate
			Case DiscountType_Amt
				'' 固定金額 * 折扣時數
				DiscountAmt = _discountRate * DiscountCount
			Case DiscountType_Rate
				' The rate is the percentage still payable. For example, TotalAmt 3500 at rate 90
				' gives 3500 - Int(3150.5) = 350 off.
				DiscountAmt = TotalAmt - Int(TotalAmt * _discountRate / 100 + 0.5)
			Case DiscountType_QtyF, DiscountType_Qty
				' The rate is a number of units to give free. It walks items from the cheapest and
				' takes whole lines by their current Amt while units remain beyond a line's
				' quantity. For example, 3 units over (qty 2, Amt 100) then (price 80) gives 100 +
				' 80 = 180.
				Dim TmpRate As Integer = _discountRate
				If DiscountType = DiscountType_Qty Then
					TmpRate = TmpRate * DiscountCount
				End If

				For Each Item As PromoItem In ItemList
					If TmpRate = Item.Qty Then
						DiscountAmt = DiscountAmt + Item.Amt
						TmpRate = 0
						Exit For
					End If
					If TmpRate > Item.Qty Then

						DiscountAmt = DiscountAmt + Item.Amt
						TmpRate = CInt(TmpRate - Item.Qty)
					Else
						DiscountAmt = DiscountAmt + Item.Price * TmpRate
						TmpRate = 0
						Exit For
					End If
				Next
		End Select
		If DiscountAmt = 0 Then Return 0

		' Marking is what later makes a bulk rule's TotalAmt and distribution skip these items.
		For Each Item As PromoItem In ItemList
			If DiscountAmt > 0 Then
				If Not IsBulkRule Then
					Item.Mark = True
				End If
			End If
		Next

		Dim PromoItemTotalAmt As Decimal
		Dim tmpAmt As Decimal
		tmpAmt = DiscountAmt
		PromoItemTotalAmt = TotalAmt
		' With nothing left to spread over, the amount is returned without touching any item.
		If PromoItemTotalAmt = 0 Then
			Return DiscountAmt
		End If
		DiscountList = New List(Of PromoItem)

		' A bulk rule distributes only over items no item rule has marked, which is the same set
		' its TotalAmt summed.
		For i As Integer = 0 To ItemList.Count - 1
			''!!! 如是 全品項折扣，且已有符合 折扣不列入
			If IsBulkRule And ItemList(i).Mark Then
				Continue For
			End If
			DiscountList.Add(ItemList(i))
		Next
		' Each item but the last gets its rounded share by Amt, and the last takes the remainder
		' so shares add up exactly. For example, 100 over three items of 100 each gives 33, 33 and
		' 34.
		For i As Integer = 0 To DiscountList.Count - 1
			Dim Item As PromoItem = DiscountList(i)
			tmp1 = 0
			''除最後一筆
			If i <> DiscountList.Count - 1 Then
				''算定底下的份量
				''品項下調分攤
				tmp1 = Int(DiscountAmt * (Item.Amt / PromoItemTotalAmt) + 0.5)
				tmpAmt = tmpAmt - tmp1
			Else
				tmp1 = tmpAmt
			End If
			Item.Discount += tmp1
			Item.Amt -= tmp1
		Next
		Return DiscountAmt
	End Function

	Public Property UseFlag As Boolean = True


	''' <summary>
	''' CallByPO selects the PO_I table and its grid column layout instead of OrderI; TableService
	''' "Y" starts OrderI numbering at 1 instead of 90.
	''' </summary>
	Public Shared Property CallByPO As Boolean = False
	Public Shared Property TableService As String = ""
	Public Class PromoList
		Inherits List(Of IXLATO_Promo)

		Sub New()
			MyBase.New
		End Sub
	End Class
	''' <summary>
	''' Bulk rules are keyed by customer group with one rule per group; every other rule is in
	''' mItemRuleList and also in bucket "0"-"9" when its PromoID starts with that digit.
	''' </summary>
	Private Shared mBulkRuleList As New Dictionary(Of String, IXLATO_Promo)
	Private Shared mItemRuleList As New PromoList
	Private Shared mItemRuleCollection As New Dictionary(Of String, PromoList)
	Private Shared mItemList As New List(Of PromoItem)
	Private Shared mPromoFlag As Boolean = False
	Private Shared mListNo As Integer
	Private Shared mGrid As FitsGrid
	Private Shared mTypeNo As String = "101"
	Private Shared mStoreID As String = ""

	''' <summary>
	''' Order line as seen by the rules; one instance is added to every rule that accepts it and is
	''' also kept in mItemList for the log.
	''' </summary>
	Public Class PromoItem
		Implements IComparable(Of PromoItem), IEquatable(Of PromoItem)

		Public Property ItemName As String
		Public Property Price As Decimal
		Public Property Qty As Decimal
		Public Property Amt As Decimal
		Public Property Mark As Boolean
		Public Property FileDate As String
		Public Property GroupID As String
		Public Property Discount As Decimal
		Public Property OriginAmt As Decimal

		''' <summary>
		''' OriginAmt keeps the starting amount so InitData can undo discounts.
		''' </summary>
		Public Sub New(ByVal ItemName As String, ByVal Qty As Decimal, ByVal Price As Decimal, ByVal Amt As Decimal)
			_ItemName = ItemName
			_Price = Price
			_Amt = Amt
			_Qty = Qty
			_Mark = False
			_OriginAmt = Amt
		End Sub
		''小到大
		Public Function CompareTo(other As PromoItem) As Integer Implements IComparable(Of PromoItem).CompareTo
			' Orders by Price only, so List.Sort puts cheaper items first; Equals likewise treats
			' items with equal prices as equal.
			Return Price.CompareTo(other.Price)
		End Function
		Public Overloads Function Equals(other As PromoItem) As Boolean Implements IEquatable(Of PromoItem).Equals
			Return Price.Equals(other.Price)
		End Function
	End Class

	''' <summary>
	''' Rebuilds all shared rule lists; PDateB alone selects promotions active on that day, while
	''' both dates select those overlapping the range.
	''' </summary>
	Public Shared Sub InitPromo(ByVal PDateB As String, Optional ByVal PDateE As String = "")

		mStoreID = goFC.Param("PromoStore", "")
		mBulkRuleList.Clear()
		mItemRuleCollection.Clear()
		mItemRuleList.Clear()

		' All ten buckets exist even when no rule is loaded, since CalcPromo indexes each of them.
		For i As Integer = 0 To 9
			mItemRuleCollection.Add(CStr(i), New PromoList)
		Next
		Dim t As IXLATO_Promo
		Dim d As Dictionary(Of String, IXLATO_Promo)
		Dim rs As FitsRS

		If IsDate(PDateB) Then
			PDateB = Format(CVDate(PDateB), "yyyyMMdd")
		End If
		goFC.SQL = "select * from promoL2 "
		goFC.SQL &= "where PDateB <= " & QuotStr(PDateB, False)
		If PDateE = "" Then
			goFC.SQL = "select * from promoL2 "
			goFC.SQL &= "where PDateB <= " & QuotStr(PDateB, False)
			goFC.SQL &= " and PDateE >= " & QuotStr(PDateB, False)
		Else
			If IsDate(PDateE) Then
				PDateE = Format(CVDate(PDateE), "yyyyMMdd")
			End If
			goFC.SQL = "select * from promoL2 "
			goFC.SQL &= "where PDateB <= " & QuotStr(PDateE, False)
			goFC.SQL &= " and PDateE >= " & QuotStr(PDateB, False)
		End If
		rs = goFC.Execute("", 0)
		If rs.EOF Then Exit Sub
		d = New Dictionary(Of String, IXLATO_Promo)
		Do While Not rs.EOF
			t = New IXLATO_Promo(rs)
			' Store-restricted records pass only if the configured PromoStore is non-empty and
			' appears within their StoreID; the second test is needed because Contains("") is
			' always true.
			If t.StoreID <> "" AndAlso t.StoreID.Contains(mStoreID) = False Then GoTo NextRecord
			If t.StoreID <> "" AndAlso mStoreID = "" Then GoTo NextRecord
			' Records without a customer group fall under "BK", the key CalcPromo uses when no
			' customer is given.
			If t.CustGroup = "" Then
				t.CustGroup = "BK"
			End If
			''包括 全品項的優惠
			If t.ItemGroup = "" Then
				' Only the first loaded bulk record per customer group is kept.
				If mBulkRuleList.ContainsKey(t.CustGroup) = False Then
					t.IsBulkRule = True
					mBulkRuleList.Add(t.CustGroup, t)
				End If
			Else
				''過濾原件
				If d.ContainsKey(t.PromoID) Then
					' A later record with the same non-empty PromoID replaces the earlier one; for
					' an empty PromoID the first record stays.
					If t.PromoID <> "" Then d(t.PromoID) = t
				Else
					d.Add(t.PromoID, t)
				End If
			End If
NextRecord:
			rs.MoveNext()
		Loop

		For Each v As IXLATO_Promo In d.Values
			Dim FirstID As String
			' The first character of PromoID sets the calculation phase: bucket 0 competes with
			' the bulk rule, and buckets 1-9 run afterwards in order.
			FirstID = LeftFS(v.PromoID, 1)
			''0~9 開頭的優惠依開頭數字 存入 mItemRuleCollection(Firstid)
			If IsNumeric(FirstID) And ValFS(FirstID) >= 0 And ValFS(FirstID) <= 9 Then
				Dim t1 As PromoList
				t1 = mItemRuleCollection(FirstID)
				t1.Add(v)
			End If
			mItemRuleList.Add(v)
		Next

	End Sub
	''' <summary>
	''' Returns True when discount rows were added or old ones removed; pbPromoAdded reports only
	''' additions.
	''' </summary>
	Public Shared Function CalcPromo(ByRef pGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByRef pbPromoAdded As Boolean, ByVal psOrderNo As String, Optional ByVal psCustNo As String = "") As Boolean
		On Error GoTo ErrorHandler

		Dim tmpTypeNo As String
		''使用pGrid (HardCode  結構)
		Dim BkSr As Integer = 0
		Dim SaSr As Integer = 0
		Dim FqSr As Integer = 0
		Dim TypeNoSr As Integer = 0
		Dim CtrlFlagSr As Integer = 0
		Dim SNoSr As Integer = 0
		Dim UnitPriceSr As Integer = 0
		Dim ItemNoSr As Integer = 0
		Dim SmrySr As Integer = 0
		Dim SeqSr As Integer = 0
		Dim FileDateSr As Integer = 0
		Dim Fg As FitsGrid
		Dim tmp1 As Integer
		Dim FromTable As String = ""
		Dim rs As FitsRS

		CalcPromo = False
		Fg = New FitsGrid(pGrid)
		mGrid = Fg
		mItemList.Clear()

		' Column indexes differ per layout and must match the positions writeDO fills, since rows
		' it wrote are found again by "PD" in column SeqSr.
		If CallByPO Then
			FromTable = "PO_I"
			BkSr = 0
			UnitPriceSr = 9
			FqSr = 10
			TypeNoSr = 12
			CtrlFlagSr = 13
			SNoSr = 14
			SaSr = 15
			SmrySr = 16
			FileDateSr = 17
			ItemNoSr = 19
			SeqSr = 22
		Else
			FromTable = "OrderI"
			UnitPriceSr = 0
			TypeNoSr = 1
			SaSr = 2
			SmrySr = 3
			FileDateSr = 4
			CtrlFlagSr = 5
			SNoSr = 6
			ItemNoSr = 7
			FqSr = 8
			BkSr = 23
			SeqSr = 10
		End If

		' Row 0 is the header, so a grid with one row has no items.
		If mBulkRuleList.Count = 0 And mItemRuleList.Count = 0 Then Exit Function
		If Fg.Rows = 1 Then Exit Function
		mPromoFlag = False
		Dim PromoDelFlag As Boolean = False
		' A row carrying either of the two listed type texts suppresses promotion calculation for
		' the whole order.
		For i As Integer = 1 To Fg.Rows - 1
			If Fg.Item(i, TypeNoSr) = "訂單訂金" Or Fg.Item(i, TypeNoSr) = "訂單提貨" Then
				GoTo WriteResult
			End If
		Next

		''檢查優惠是否取消
		Dim Sno As Integer
		Dim Cmd As String
		' Runs bottom-up so removing a row does not shift the rows still to be visited; this
		' deletes the discount rows from the previous run before new ones are added.
		For i As Integer = Fg.Rows - 1 To 1 Step -1
			Sno = Val(Fg.Item(i, BkSr))
			Cmd = Fg.Item(i, SeqSr) ''"PD" --刪除
			If Cmd = "PD" Then

				''原檢查項目&折扣 要刪除
				vSQL = "Delete From " & FromTable & " Where RNo = " & Sno
				goFC.Execute(vSQL, 0)
				Fg.RemoveRow(i)
				PromoDelFlag = True
			End If
		Next
		' writeDO increments before writing, so OrderI rows start at 2 or 91; for PO the new
		' numbers continue after the largest one already in column UnitPriceSr.
		mListNo = 90
		If Not CallByPO Then
			If TableService = "Y" Then
				mListNo = 1
			Else
				mListNo = 90
			End If
		Else
			''清算 順號，以 客戶單 最後已有順號+1
			mListNo = 0
			For i As Integer = 1 To Fg.Rows - 1
				Dim j As Integer
				j = ValFS(Fg.Item(i, UnitPriceSr))
				If j > 0 Then
					If j > mListNo Then
						mListNo = j
					End If
				End If
			Next
		End If
		For Each o As IXLATO_Promo In mItemRuleList
			o.ClearData()
		Next
		For Each o As IXLATO_Promo In mBulkRuleList.Values
			o.ClearData()
		Next

		Dim BulkRule As IXLATO_Promo
		BulkRule = Nothing
		' An order without a customer uses the "BK" bulk rule and also excludes items classed "CD"
		' below.
		If psCustNo = "" Then psCustNo = "BK"
		''主檔的客戶別  全品項折扣,資料筆數最多
		Dim ItemGroupFlag As String
		ItemGroupFlag = psCustNo
		If mBulkRuleList.ContainsKey(ItemGroupFlag) Then
			BulkRule = mBulkRuleList(ItemGroupFlag)
		Else
			BulkRule = Nothing
		End If
		Dim FILEDATE As String

		For r As Integer = 1 To Fg.Rows - 1
			Dim ItemName As String
			Dim ItemAmt As Decimal
			Dim Qty As Integer
			Dim UnitPrice1 As Decimal
			Dim Code1 As String
			Dim Code2 As String
			Dim Classno As String
			Dim NewItem As PromoItem
			Dim CTRLFLAG As String = ""
			ItemName = Fg.Item(r, TypeNoSr)
			ItemAmt = ValFS(Fg.Item(r, FileDateSr))
			Qty = ValFS(Fg.Item(r, SmrySr))
			UnitPrice1 = ValFS(Fg.Item(r, CtrlFlagSr))
			Code1 = Fg.Item(r, SNoSr)
			Code2 = Fg.Item(r, SaSr)
			Classno = Fg.Item(r, ItemNoSr)
			tmpTypeNo = Fg.Item(r, FqSr)
			' Today's date is used unless a PO row points to a stored line, whose own date then
			' decides which promotions accept the item.
			FILEDATE = Format(Now, "yyyyMMdd")
			tmp1 = Val(Fg.Item(r, BkSr))
			If CallByPO Then
				goFC.SQL = "select CtrlFlag from menuitem " & _
				 " where typeno = " & Val(tmpTypeNo) & "   and itemname = " & QuotStr(ItemName, False)
				rs = goFC.Execute("", 0)
				If Not rs.EOF Then
					CTRLFLAG = rs("ctrlflag")
				End If
				If tmp1 <> 0 Then
					goFC.SQL = "Select filedate from po_i where rno = " & tmp1
					rs = goFC.Execute("", 0)
					If Not rs.EOF Then
						FILEDATE = Format(CVDate(rs("Filedate")), "yyyyMMdd")
					End If
				End If
			Else
				CTRLFLAG = Fg.Item(r, 15)
			End If
			' Rows with a price but no amount, rows flagged "D" or "ND", and names ending "*ND"
			' never become items, so no rule discounts them.
			If ItemAmt = 0 And UnitPrice1 <> 0 Then
				Continue For
			End If
			If Code1 = "D" Then
				Continue For
			End If
			If LeftFS(Code2, 2) = "ND" Then
				Continue For
			End If
			If RightFS(ItemName, 3) = "*ND" Or Classno = "ND" Then
				Continue For
			End If
			If psCustNo = "BK" Then
				If Classno = "CD" Then
					''全品項不折扣
					Continue For
				End If
			End If

			' The same object goes to every item rule and the bulk rule; each rule's AddItem
			' decides whether to keep it.
			NewItem = New PromoItem(ItemName, Qty, UnitPrice1, ItemAmt)
			NewItem.FileDate = FILEDATE
			NewItem.GroupID = CTRLFLAG
			NewItem.Mark = False
			NewItem.Discount = 0
			For Each Rule As IXLATO_Promo In mItemRuleList
				Rule.AddItem(NewItem)
			Next
			If Not BulkRule Is Nothing Then
				BulkRule.AddItem(NewItem)
			End If
			mItemList.Add(NewItem)
		Next
		Dim bulkDiscountAmt, prcePromoDiscountAmt As Decimal
		''全品項 price至0的方案與明細項
		bulkDiscountAmt = 0
		prcePromoDiscountAmt = 0
		' A bulk rule that is not merged is calculated alone, and if it yields anything the item
		' rules are skipped entirely.
		If Not BulkRule Is Nothing Then
			If Not BulkRule.Merge Then
				BulkRule.CalcDiscount()
				If BulkRule.DiscountAmt > 0 Then
					writeDO(BulkRule.PromoName, BulkRule.DiscountAmt, 1)
					mPromoFlag = True
					GoTo WriteResult
				End If
			End If
		End If
		Dim PriceRule As PromoList
		PriceRule = mItemRuleCollection("0")
		''先初始化
		Dim PrcRuleIndex As Integer
		Dim PrcRules As PromoList
		For PrcRuleIndex = 0 To 9
			PrcRules = mItemRuleCollection(PrcRuleIndex)
			If PrcRules.Count >= 1 Then
				For Each prul As IXLATO_Promo In PrcRules
					prul.InitData()
				Next
			End If
		Next
		''配合品項比對價格的優惠變化
		''第一順位: bulkrule
		''第二順位: price集合
		''第三順位: item rule
		If Not BulkRule Is Nothing Then
			' The bulk rate is captured and then reset, so price rules are first judged against it
			' without the bulk discount applied.
			bulkDiscountAmt = BulkRule.CalcDiscount
			Dim bulkRate As Decimal = BulkRule.DiscountRate
			BulkRule.InitData()
			For Each PRule As IXLATO_Promo In PriceRule
				PRule.GetDiscountRate()   ''取得折數
				' A price rule whose rate value exceeds the bulk rule's nonzero rate is disabled,
				' so its CalcDiscount returns 0.
				If PRule.DiscountRate > bulkRate _
				  And bulkRate > 0 Then
					''全品項比例 小於優惠 價格比例
					''關閉優惠
					PRule.UseFlag = False
				End If
			Next
			''清除
			BulkRule.InitData()
		End If
		' Price rules run first and mark their items; the bulk rule then covers only the unmarked
		' items.
		For Each PRule As IXLATO_Promo In PriceRule
			prcePromoDiscountAmt += PRule.CalcDiscount
		Next
		If Not BulkRule Is Nothing Then
			prcePromoDiscountAmt += BulkRule.CalcDiscount
		End If
		' If the bulk rule alone beats price rules plus bulk together, the price discounts are
		' undone and the bulk rule is recalculated over all items.
		If bulkDiscountAmt > prcePromoDiscountAmt Then
			'清除原先預設:
			For Each PRule As IXLATO_Promo In PriceRule
				PRule.InitData()
			Next
			BulkRule.InitData()
			BulkRule.CalcDiscount()
		End If
		Dim noPriceItemRuleIndex As Integer
		Dim noPriceItemRules As PromoList
		' Buckets 1-9 run after the bulk decision, on amounts already lowered by earlier rules.
		For noPriceItemRuleIndex = 1 To 9
			noPriceItemRules = mItemRuleCollection(noPriceItemRuleIndex)
			If noPriceItemRules.Count >= 1 Then
				For Each prul As IXLATO_Promo In noPriceItemRules
					prul.CalcDiscount()
				Next
			End If
		Next
		''4 寫入底檔
		If Not BulkRule Is Nothing AndAlso _
		   BulkRule.DiscountAmt > 0 Then
			' Each discount is written as one grid row; ClearData afterwards leaves the rules
			' empty for the next call.
			writeDO(BulkRule.PromoName, BulkRule.DiscountAmt, 1)
			mPromoFlag = True
		End If
		For Each prule As IXLATO_Promo In mItemRuleList
			If prule.DiscountAmt > 0 Then
				writeDO(prule.PromoName, prule.DiscountAmt, 1)
				mPromoFlag = True
			End If
			prule.ClearData()
		Next
		If Not BulkRule Is Nothing Then BulkRule.ClearData()
' Also reached directly when the order is excluded or a standalone bulk discount was written.
WriteResult:
		pbPromoAdded = mPromoFlag
		If mPromoFlag Or PromoDelFlag Then CalcPromo = True
		WriteToLog()
ExitFunction:
		On Error Resume Next
		Exit Function
' Errors are reported through ErrorProc and the function returns its current result.
ErrorHandler:
		ErrorProc("IXLATO_Pormo_CalcPromo")
		Resume ExitFunction
	End Function
	''' <summary>
	''' Appends one discount line to the grid set by CalcPromo, laid out for PO or order columns as
	''' CallByPO selects.
	''' </summary>
	Private Shared Function writeDO(ByVal pvItemName As String, ByVal pvPrice As Decimal, ByVal pvQty As Integer) As Boolean
		On Error GoTo ErrorHandler
		Dim tmp As String
		writeDO = False
		mGrid.Row = mGrid.Rows - 1
		' The amount is negated so the added row reduces the order total.
		pvPrice = pvPrice * -1
		mListNo += 1
		If CallByPO Then
			tmp = ""
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab & mListNo
			tmp &= vbTab & mTypeNo
			tmp &= vbTab
			tmp &= vbTab & pvItemName
			tmp &= vbTab & pvPrice
			tmp &= vbTab & "1"
			tmp &= vbTab & "S"
			tmp &= vbTab & pvQty
			tmp &= vbTab & pvQty * pvPrice
			tmp &= vbTab & "DO"
			tmp &= vbTab & "NS"
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab & "PD"
			tmp &= vbTab & gPOSID
			tmp &= vbTab & gUserID
			tmp &= vbTab & gUserID
			tmp &= vbTab & gStoreID
			tmp &= vbTab
			tmp &= vbTab
		Else
			' Column positions must line up with the indexes CalcPromo reads, in particular "PD"
			' at SeqSr so the row is removed on the next run.
			tmp = mListNo
			tmp &= vbTab & pvItemName
			tmp &= vbTab & "S"
			tmp &= vbTab & pvQty
			tmp &= vbTab & pvQty * pvPrice
			tmp &= vbTab & pvPrice
			tmp &= vbTab & "1"
			tmp &= vbTab & "NS"
			tmp &= vbTab & mTypeNo
			tmp &= vbTab & "DO"
			tmp &= vbTab & "PD"
			tmp &= vbTab
			tmp &= vbTab & "PD"
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab
			tmp &= vbTab & pvPrice
			tmp &= vbTab & "0.01"
			tmp &= vbTab & "0.01"
			tmp &= vbTab & "S"
			tmp &= vbTab
			tmp &= vbTab
		End If
		mGrid.AddRow(tmp)
		mGrid.Row = mGrid.Rows - 1
		mPromoFlag = True
		writeDO = True

ExitFunction:
		On Error Resume Next
		Exit Function
ErrorHandler:
		ErrorProc("fmPromo_writeDO")
		Resume Next
	End Function
	''' <summary>
	''' Overwrites PromoItem.log with one line per item (quantity, original amount, discounted
	''' amount, discount) followed by a totals line.
	''' </summary>
	Private Shared Sub WriteToLog()
		If mItemList.Count = 0 Then Exit Sub
		Dim pvFN As String
		pvFN = App.Path & "/PromoItem.log"
		If FileExists(pvFN) Then
			IO.File.Delete(pvFN)
		End If
		Dim tmp As String
		tmp = FixLenLeft("品名", 30)
		tmp &= FixLenRight("數量", 10)
		tmp &= FixLenRight("原金額", 10)
		tmp &= FixLenRight("金額", 10)
		tmp &= FixLenRight("折扣額", 10)
		WriteText(tmp, pvFN, Nothing)
		Dim TtlQty As Integer
		Dim origintl, amttl, discounttl As Decimal
		TtlQty = 0
		origintl = 0
		amttl = 0
		discounttl = 0
		For Each pd As PromoItem In mItemList
			tmp = FixLenLeft(pd.ItemName, 30)
			tmp &= FixLenRight(pd.Qty, 10)
			tmp &= FixLenRight(pd.OriginAmt, 10)
			tmp &= FixLenRight(pd.Amt, 10)
			tmp &= FixLenRight(pd.Discount, 10)
			WriteText(tmp, pvFN, Nothing)
			amttl += pd.Amt
			discounttl += pd.Discount
			origintl += pd.OriginAmt
			TtlQty += pd.Qty
		Next
		tmp = FixLenLeft("合計", 30)
		tmp &= FixLenRight(TtlQty, 10)
		tmp &= FixLenRight(origintl, 10)
		tmp &= FixLenRight(amttl, 10)
		tmp &= FixLenRight(discounttl, 10)
		WriteText(tmp, pvFN, Nothing)

	End Sub

End Class
