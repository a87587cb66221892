Option Explicit On
''' <summary>
''' Promotions (促銷) from PROMOL2, applied to the order grid when xxPARAM CalcPromo = Y.
''' A rule is in effect from PDateB to PDateE (gOPDate) at stores StoreID (empty = all). It covers
''' the lines whose name is MatchItem or whose menu CtrlFlag (grid col 15) is MatchGroup, or every
''' line when both are empty (whole-bill rule, applied after the item rules to the lines they left).
''' PromoType 數量 measures the quantity, else the amount in thousands; Remark "cond#value@..." gives
''' the tiers (highest cond not above the measure). PriceCode: 折扣 = value percent charged, 金額 =
''' value off per cond reached, 金額F = value off once, 數量 / 數量F = that many cheapest units free
''' per cond / once. Each discount is added to the grid as a line marked PD (ItemNote and Remark),
''' and the PD lines of an earlier run are removed first (with their ORDERI rows when saved).
''' </summary>
Public Class fmPromo
    Inherits System.Windows.Forms.Form

    ''' <summary>Coupon lines (type 97 / 989) of the last CalcPromo that carry no amount yet.</summary>
    Public ReadOnly NotUseItemList As New List(Of DiscountItem)

    Friend WithEvents lvList As ListView
    Friend WithEvents cmdReload As Button
    Friend WithEvents cmdExit As Button
    Private mlRules As New List(Of Dictionary(Of String, Object))
    Private msLoadedDate As String = Nothing

    Private Const cPD As String = "PD"
    Private Const cPromoTypeNo As String = "101"

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim lsCol As String
        lvList = New ListView : cmdReload = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 13)
        lvList.View = View.Details : lvList.FullRowSelect = True : lvList.GridLines = True
        lvList.SetBounds(12, 12, 860, 460)
        For Each lsCol In Split("促銷名稱|起日|迄日|品項|群組|方式|折扣|內容", "|")
            lvList.Columns.Add(lsCol, IIf(lsCol = "促銷名稱" Or lsCol = "品項", 170, 90))
        Next
        cmdReload.Text = "重新載入" : cmdReload.SetBounds(628, 482, 120, 44)
        cmdExit.Text = "離開" : cmdExit.SetBounds(752, 482, 120, 44)
        Me.Controls.AddRange(New Control() {lvList, cmdReload, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(885, 538)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "促銷設定"
    End Sub

    ''' <summary>Loads the PROMOL2 rules in effect on gOPDate at this store.</summary>
    Public Sub GetPromo()
        On Error GoTo L1
        Dim loRS As FitsRS, ldRule As Dictionary(Of String, Object)
        Dim ldOP As Date, ldB As Date, ldE As Date, lsStore As String, liI As Integer
        mlRules.Clear()
        msLoadedDate = bmBK3.gOPDate
        If Not bmBase.ToDateFS(bmBK3.gOPDate, ldOP) Then ldOP = Today
        loRS = bmADODB.ParamQuery(Nothing, "SELECT * FROM PROMOL2")
        Do While Not loRS.EOF
            If PromoDate(loRS("PDateB"), ldB) And PromoDate(loRS("PDateE"), ldE) Then
                lsStore = loRS("StoreID") & ""
                If ldB <= ldOP And ldOP <= ldE And (lsStore = "" Or InStr(lsStore, bmBK3.gStoreID) > 0) Then
                    ldRule = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For liI = 0 To loRS.FieldCount - 1
                        ldRule(loRS.FieldName(liI)) = IIf(IsDBNull(loRS(liI)), "", loRS(liI))
                    Next
                    mlRules.Add(ldRule)
                End If
            End If
            loRS.MoveNext()
        Loop
        bmBase.WriteLog("fmPromo.GetPromo: " & mlRules.Count & " rules on " & bmBK3.gOPDate)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("fmPromo.GetPromo") : Resume L0
    End Sub

    ''' <summary>A PROMOL2 date: a date value, yyyyMMdd or any date text.</summary>
    Private Function PromoDate(ByVal pv As Object, ByRef pdDate As Date) As Boolean
        Dim ls As String = Trim(pv & "")
        If TypeOf pv Is Date Then pdDate = pv : Return True
        If ls.Length = 8 AndAlso IsNumeric(ls) Then
            Return Date.TryParseExact(ls, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, pdDate)
        End If
        Return bmBase.ToDateFS(ls, pdDate)
    End Function

    ''' <summary>Lists the rules in effect.</summary>
    Public Sub ShowForm()
        On Error GoTo L1
        If msLoadedDate <> bmBK3.gOPDate Then GetPromo()
        FillList()
        Me.ShowDialog()
L0:     On Error Resume Next
        Exit Sub
L1:     Call bmBase.ErrorProc("fmPromo.ShowForm") : Resume L0
    End Sub

    Private Sub FillList()
        Dim loItem As ListViewItem, lsF As String
        lvList.Items.Clear()
        For Each ldRule As Dictionary(Of String, Object) In mlRules
            loItem = lvList.Items.Add(RuleText(ldRule, "PromoName"))
            For Each lsF In Split("PDateB|PDateE|MatchItem|MatchGroup|PromoType|PriceCode|Remark", "|")
                loItem.SubItems.Add(RuleText(ldRule, lsF))
            Next
        Next
    End Sub

    Private Function RuleText(ByVal pdRule As Dictionary(Of String, Object), ByVal psField As String) As String
        If Not pdRule.ContainsKey(psField) Then Return ""
        If TypeOf pdRule(psField) Is Date Then Return Format(pdRule(psField), "yyyy/MM/dd")
        Return Trim(pdRule(psField) & "")
    End Function

    Private Sub cmdReload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReload.Click
        GetPromo()
        FillList()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Applies the promotions to the order grid poGrid (the order screen's fgTmp layout). psVIPNo
    ''' (member number) and psKey (check number / OrderPID / POS ID) go to the log. True when the
    ''' grid changed (old PD lines removed or new ones added); pbPromoAdded = new lines were added.
    ''' </summary>
    Public Function CalcPromo(ByVal poGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByRef pbPromoAdded As Boolean, ByVal psVIPNo As String, Optional ByVal psKey As String = "") As Boolean
        On Error GoTo L1
        Dim liRow As Integer, lbRemoved As Boolean = False, ldRNo As Double
        Dim llUsed As New List(Of Integer), llLines As List(Of Integer)
        Dim ldDisc As Decimal, lsLog As String = ""
        CalcPromo = False
        pbPromoAdded = False
        If msLoadedDate <> bmBK3.gOPDate Then GetPromo()

        '--- the promotion lines of an earlier run go first
        For liRow = poGrid.Rows - 1 To 1 Step -1
            If poGrid(liRow, 10) & "" = cPD And poGrid(liRow, 12) & "" = cPD Then
                ldRNo = bmBase.ValFS(poGrid(liRow, 23))
                If ldRNo > 0 Then
                    bmADODB.ParamExecute(Nothing, "DELETE FROM ORDERI WHERE RNo = ? AND OPDate IS NULL", CInt(ldRNo))
                    If liRow <= bmBase.ValFS(poGrid.Tag) Then poGrid.Tag = bmBase.ValFS(poGrid.Tag) - 1
                End If
                poGrid.RemoveItem(liRow)
                lbRemoved = True
            End If
        Next

        '--- coupon lines not yet carrying an amount
        NotUseItemList.Clear()
        For liRow = 1 To poGrid.Rows - 1
            Select Case bmBase.ValFS(poGrid(liRow, 8)) & ""
                Case "97", "989"
                    If bmBase.ValFS(poGrid(liRow, 3)) <> 0 And bmBase.ValFS(poGrid(liRow, 4)) = 0 Then
                        Dim loDI As New DiscountItem
                        loDI.TypeNo = bmBase.ValFS(poGrid(liRow, 8)) & ""
                        loDI.ItemName = poGrid(liRow, 1) & ""
                        loDI.ItemNote = poGrid(liRow, 10) & ""
                        loDI.Qty = bmBase.ValFS(poGrid(liRow, 3))
                        loDI.Amt = bmBase.ValFS(poGrid(liRow, 4))
                        NotUseItemList.Add(loDI)
                    End If
            End Select
        Next

        '--- item rules first, then whole-bill rules on the lines left
        For liPass As Integer = 1 To 2
            For Each ldRule As Dictionary(Of String, Object) In mlRules
                Dim lbBulk As Boolean = (RuleText(ldRule, "MatchItem") = "" And RuleText(ldRule, "MatchGroup") = "")
                If lbBulk <> (liPass = 2) Then Continue For
                llLines = New List(Of Integer)
                For liRow = 1 To poGrid.Rows - 1
                    If llUsed.Contains(liRow) OrElse Not Promotable(poGrid, liRow) Then Continue For
                    If lbBulk OrElse (RuleText(ldRule, "MatchItem") <> "" And poGrid(liRow, 1) & "" = RuleText(ldRule, "MatchItem")) _
                       OrElse (RuleText(ldRule, "MatchGroup") <> "" And poGrid(liRow, 15) & "" = RuleText(ldRule, "MatchGroup")) Then
                        llLines.Add(liRow)
                    End If
                Next
                If llLines.Count = 0 Then Continue For
                ldDisc = RuleDiscount(ldRule, poGrid, llLines)
                If ldDisc > 0 Then
                    llUsed.AddRange(llLines)
                    AddPromoLine(poGrid, RuleText(ldRule, "PromoName"), ldDisc)
                    lsLog = lsLog & RuleText(ldRule, "PromoName") & "=" & ldDisc & ";"
                    pbPromoAdded = True
                End If
            Next
        Next
        If pbPromoAdded Or lbRemoved Then CalcPromo = True
        If pbPromoAdded Then bmBase.WriteLog("CalcPromo " & psKey & "/" & psVIPNo & ": " & lsLog)
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmPromo.CalcPromo") : Resume L0
    End Function

    ''' <summary>Lines that take part: a quantity, an amount (or no price), no discount or ND mark.</summary>
    Private Function Promotable(ByVal poGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal piRow As Integer) As Boolean
        Promotable = False
        If bmBase.ValFS(poGrid(piRow, 3)) <= 0 Then Exit Function
        If bmBase.ValFS(poGrid(piRow, 4)) = 0 And bmBase.ValFS(poGrid(piRow, 5)) <> 0 Then Exit Function
        If bmBase.ValFS(poGrid(piRow, 4)) < 0 Then Exit Function
        If Mid(poGrid(piRow, 6) & "", 1, 1) = "D" Then Exit Function
        If UCase(poGrid(piRow, 7) & "") = "ND" Or bmBase.RightFS(poGrid(piRow, 1), 3) = "*ND" Then Exit Function
        If poGrid(piRow, 10) & "" = cPD Then Exit Function
        Promotable = True
    End Function

    ''' <summary>The discount of one rule over the given grid lines (0 when no tier is reached).</summary>
    Private Function RuleDiscount(ByVal pdRule As Dictionary(Of String, Object), ByVal poGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal plLines As List(Of Integer)) As Decimal
        Dim ldAmt As Decimal = 0, ldQty As Decimal = 0, ldMeasure As Decimal
        Dim ldCond As Decimal = -1, ldValue As Decimal = 0, liCount As Integer, ldFree As Decimal
        Dim lsPart As String, lsKV() As String
        Dim llUnits As New List(Of Decimal)
        For Each liRow As Integer In plLines
            ldAmt = ldAmt + bmBase.ValFS(poGrid(liRow, 4))
            ldQty = ldQty + bmBase.ValFS(poGrid(liRow, 3))
        Next
        ldMeasure = IIf(RuleText(pdRule, "PromoType") = "數量", ldQty, ldAmt / 1000)
        For Each lsPart In Split(RuleText(pdRule, "Remark"), "@")
            lsKV = Split(lsPart, "#")
            If lsKV.Length < 2 Then Continue For
            If bmBase.ValFS(lsKV(0)) >= 0 And bmBase.ValFS(lsKV(1)) > 0 And bmBase.ValFS(lsKV(0)) <= ldMeasure And bmBase.ValFS(lsKV(0)) > ldCond Then
                ldCond = bmBase.ValFS(lsKV(0))
                ldValue = bmBase.ValFS(lsKV(1))
            End If
        Next
        If ldCond < 0 Then Return 0
        liCount = IIf(ldCond = 0, 1, Int(ldMeasure / IIf(ldCond = 0, 1, ldCond)))
        Select Case RuleText(pdRule, "PriceCode")
            Case "折扣"
                RuleDiscount = ldAmt - Int(ldAmt * ldValue / 100 + 0.5D)
            Case "金額"
                RuleDiscount = ldValue * liCount
            Case "金額F"
                RuleDiscount = ldValue
            Case "數量", "數量F"
                ' The cheapest units are free.
                For Each liRow As Integer In plLines
                    For liU As Integer = 1 To CInt(Int(bmBase.ValFS(poGrid(liRow, 3))))
                        llUnits.Add(bmBase.ValFS(poGrid(liRow, 4)) / bmBase.ValFS(poGrid(liRow, 3)))
                    Next
                Next
                llUnits.Sort()
                ldFree = IIf(RuleText(pdRule, "PriceCode") = "數量", ldValue * liCount, ldValue)
                RuleDiscount = 0
                For liU As Integer = 0 To Math.Min(CInt(ldFree), llUnits.Count) - 1
                    RuleDiscount = RuleDiscount + llUnits(liU)
                Next
            Case Else
                RuleDiscount = 0
        End Select
        If RuleDiscount > ldAmt Then RuleDiscount = ldAmt
    End Function

    ''' <summary>Adds a promotion line (negative amount, marked PD) in the order grid layout.</summary>
    Private Sub AddPromoLine(ByVal poGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal psName As String, ByVal pdDisc As Decimal)
        Dim lsLine As String, ldAmt As Decimal = -pdDisc
        ' No, name, price caption, qty, amount, price, price type, item type, type no, KPType, note,
        ' DelMark, remark, AvailQty, item code, CtrlFlag, Price1-3, Price1-3 captions, ServType, RNo.
        lsLine = CStr(poGrid.Rows - bmBase.ValFS(poGrid.Tag)) & vbTab & psName & vbTab & "S" & vbTab & "1"
        lsLine = lsLine & vbTab & ldAmt & vbTab & ldAmt & vbTab & "1" & vbTab & "NS" & vbTab & cPromoTypeNo & vbTab & "DO"
        lsLine = lsLine & vbTab & cPD & vbTab & "" & vbTab & cPD & vbTab & "0" & vbTab & "" & vbTab & ""
        lsLine = lsLine & vbTab & ldAmt & vbTab & "0.01" & vbTab & "0.01" & vbTab & "" & vbTab & "" & vbTab & ""
        lsLine = lsLine & vbTab & "" & vbTab & "0"
        poGrid.AddItem(lsLine)
    End Sub
End Class
