Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Text

''' <summary>One table of the floor map (a TBLINFO row).</summary>
Public Class TBLINFO
    Public AreaNo As String = ""
    Public TblNo As String = ""
    Public TblName As String = ""
    Public TblType As String = ""
    Public SeqCount As Integer = 0
    Public Remark As String = ""
    Public DispLeft As Integer = 0
    Public DispTop As Integer = 0
    Public DispWidth As Integer = 0
    Public DispHeight As Integer = 0

    ''' <summary>Takes the table from the current row of a TBLINFO recordset (missing or NULL
    ''' columns keep their defaults).</summary>
    Public Sub New(ByVal poRS As FitsRS)
        For i As Integer = 0 To poRS.FieldCount - 1
            If IsDBNull(poRS(i)) OrElse poRS(i) Is Nothing Then Continue For
            Select Case UCase(poRS.FieldName(i))
                Case "AREANO" : AreaNo = Trim(CStr(poRS(i)))
                Case "TBLNO" : TblNo = Trim(CStr(poRS(i)))
                Case "TBLNAME" : TblName = Trim(CStr(poRS(i)))
                Case "TBLTYPE" : TblType = Trim(CStr(poRS(i)))
                Case "SEQCOUNT" : SeqCount = CInt(Val(poRS(i)))
                Case "REMARK" : Remark = CStr(poRS(i))
                Case "DISPLEFT" : DispLeft = CInt(Val(poRS(i)))
                Case "DISPTOP" : DispTop = CInt(Val(poRS(i)))
                Case "DISPWIDTH" : DispWidth = CInt(Val(poRS(i)))
                Case "DISPHEIGHT" : DispHeight = CInt(Val(poRS(i)))
            End Select
        Next
    End Sub
End Class

''' <summary>List-view item of ISetItem.LVITem (no members are used).</summary>
Public Class S1LV
End Class

''' <summary>A menu type (only declared by fmAP03.vb; no members are used).</summary>
Public Class MENUTYPE
End Class

''' <summary>Request to the stored-value card machine (ProcSVC).</summary>
Public Structure UDT_SVC_InData
    ''' <summary>Transaction code, see bmVIP.ProcSVC.</summary>
    Public TransType As String
    ''' <summary>"10" = charged to a credit card; "" = the stored-value card itself.</summary>
    Public CardType As String
    Public TransAmt As Decimal
    Public CouponID As String
    Public CheckNo As String
    ''' <summary>Retrieval number of the transaction to reverse.</summary>
    Public ROC As String
End Structure

''' <summary>Answer of the stored-value card machine (ProcSVC).</summary>
Public Structure UDT_SVC_OutData
    ''' <summary>Set by the caller: the RefCheckNo of the VCardLog row.</summary>
    Public CheckNo As String
    Public ResponseCode As String
    Public CardNo As String
    Public BalPoint As Decimal
    Public VCardLog_RNo As Integer
End Structure

''' <summary>A promotion coupon line not yet matched to an item (filled by fmPromo.NotUseItemList).</summary>
Public Class DiscountItem
    Public TypeNo As String = ""
    Public ItemName As String = ""
    Public ItemNote As String = ""
    Public Qty As Decimal = 0
    Public Amt As Decimal = 0
End Class

''' <summary>A button with a round (elliptic) shape; Rectangle = True gives the plain shape back.</summary>
Public Class RoundButton
    Inherits Button

    Private mbRectangle As Boolean = False

    Public Property Rectangle As Boolean
        Get
            Return mbRectangle
        End Get
        Set(ByVal value As Boolean)
            mbRectangle = value
            SetShape()
        End Set
    End Property

    Public Sub New()
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0
    End Sub

    Private Sub SetShape()
        If mbRectangle OrElse Width <= 0 OrElse Height <= 0 Then
            Region = Nothing
        Else
            Using loPath As New GraphicsPath
                loPath.AddEllipse(0, 0, Width, Height)
                Region = New Region(loPath)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
        SetShape()
    End Sub
End Class

''' <summary>A flat rectangular menu button with a thin border.</summary>
Public Class RectangleButton
    Inherits Button

    Public Sub New()
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 1
        FlatAppearance.BorderColor = Color.DimGray
    End Sub
End Class

''' <summary>
''' Stand-in for the FTP upload of the daily files (there is no FTP host here): "uploading" copies
''' the file into a folder. Server root: bmMain.gDriveRoot/FTP (created by Open). SendDir: xxPARAM
''' FTPSendDir ("" = the root), a sub folder that ChDir enters.
''' </summary>
Public Class FitsFTP
    Private msRoot As String = ""
    Private msDir As String = ""
    Private msError As String = ""

    Public ReadOnly Property ErrorMesssage As String
        Get
            Return msError
        End Get
    End Property

    Public ReadOnly Property SendDir As String
        Get
            If FitsDB.goFC Is Nothing Then Return ""
            Return FitsDB.goFC.Param("FTPSendDir", "")
        End Get
    End Property

    ''' <summary>Opens the server folder (created when missing). False on error.</summary>
    Public Function Open() As Boolean
        Try
            msRoot = Path.Combine(FSPath(bmMain.gDriveRoot), "FTP")
            Directory.CreateDirectory(msRoot)
            msDir = msRoot
            Return True
        Catch ex As Exception
            msError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Enters a folder under the server root ("" or "/" = the root). False when it does not exist.</summary>
    Public Function ChDir(ByVal psDir As String) As Boolean
        Dim lsDir As String = Trim(NzStr(psDir)).Replace("\"c, "/"c).Trim("/"c)
        If msRoot = "" Then msError = "not open" : Return False
        If lsDir = "" Then msDir = msRoot : Return True
        If Not Directory.Exists(Path.Combine(msRoot, lsDir)) Then
            msError = "550 " & psDir & ": No such directory"
            Return False
        End If
        msDir = Path.Combine(msRoot, lsDir)
        Return True
    End Function

    ''' <summary>Copies the local file (arg 1) as arg 2 into the current folder; arg 3 gets the error
    ''' text. False on error.</summary>
    Public Function PutFile(ByVal psLocal As String, ByVal psRemote As String, ByRef psMsg As String) As Boolean
        psMsg = ""
        Try
            If msDir = "" Then Throw New InvalidOperationException("not open")
            File.Copy(FSPath(psLocal), Path.Combine(msDir, Path.GetFileName(FSPath(psRemote))), True)
            WriteLog("FitsFTP.PutFile " & psLocal & " -> " & Path.Combine(msDir, psRemote))
            Return True
        Catch ex As Exception
            msError = ex.Message
            psMsg = psLocal & ": " & ex.Message
            Return False
        End Try
    End Function
End Class

''' <summary>
''' The AP7 invoice printer (T70E2 e-invoice printer). The properties are set by ProcInvoice /
''' getInvData; saveInvE fills RandomCode, PayType, NTAmt and InvPreTaxAmt. The printer is a
''' device: each print job is written as a text file INV_&lt;port&gt;_&lt;InvNo&gt;_&lt;kind&gt;_&lt;time&gt;.txt
''' into bmMain.gPrintDir.
''' </summary>
Public Class InvPrinter
    ''' <summary>Printer type (BK3\IP\InvPrintType) and port (BK3\IP\InvPrintPort), set by setInvPrinter.</summary>
    Public InvPrintType As String = ""
    Public PortName As String = ""
    ''' <summary>"2" two-part (B2C), "3" three-part (with buyer tax ID); BK3\IP\InvType.</summary>
    Public InvType As String = "2"
    Public PageCount As Integer = 1

    Public InvNO As String = ""
    Public InvDate As Object = ""
    Public CheckNo As String = ""
    Public BNo As String = ""
    Public StoreID As String = ""
    Public UserID As String = ""
    Public POSID As String = ""
    Public TblName As String = ""
    Public InvAmt As Decimal = 0
    Public OrderAmt As Decimal = 0
    Public SCharge As Decimal = 0
    Public Discount As Decimal = 0
    Public TaxAdd As Decimal = 0
    Public Cash As Decimal = 0
    Public Change As Decimal = 0
    Public BottomLine1 As String = ""
    Public BottomLine2 As String = ""
    Public Remark As String = ""
    Public VIPInfo As String = ""
    Public HGONo As String = ""
    Public CarrierCode As String = ""
    Public CarrierType As String = ""
    Public LoveCode As String = ""
    Public InvE_UCardLine_1 As String = ""
    Public InvE_UCardLine_2 As String = ""
    Public InvE_UCardLine_3 As String = ""
    Public InvE_UCardLine_4 As String = ""
    Public InvE_UCardLine_5 As String = ""
    ''' <summary>Filled by saveInvE / getInvData.</summary>
    Public RandomCode As String = ""
    Public PayType As String = ""
    ''' <summary>The time the invoice was issued (HH:mm:ss), kept by saveInvE so that a reprint shows it.</summary>
    Public InvTime As String = ""
    Public NTAmt As Decimal = 0
    Public InvPreTaxAmt As Decimal = 0

    ''' <summary>The e-invoice proof (電子發票證明聯); items listed for a buyer with a tax ID.</summary>
    Public Sub PrintInv_T70E2(ByVal poItems As List(Of String), ByVal pbReprint As Boolean, ByVal psRemark As String)
        Dim ll As New List(Of String)
        ll.Add(gCorpName)
        ll.Add(If(pbReprint, "電子發票證明聯(補印)", "電子發票證明聯"))
        ll.Add(PeriodText())
        ll.Add(InvNoText())
        ll.Add(Format(CVDate(InvDate), "yyyy-MM-dd") & " " & If(InvTime <> "", InvTime, Format(Now, "HH:mm:ss")) & If(InvType = "3" Or BNo <> "", "  格式 25", ""))
        ll.Add("隨機碼 " & RandomCode & "    總計 " & Format(InvAmt, "0"))
        ll.Add("賣方 " & gStoreID & If(BNo <> "", "    買方 " & BNo, ""))
        If BNo <> "" Then ll.AddRange(ItemLines(poItems))
        AddFooter(ll, psRemark)
        WriteJob("T70E2", ll)
    End Sub

    ''' <summary>Carrier / donation invoice: no proof, only the carrier line and the item list.</summary>
    Public Sub PrintInvCarrier(ByVal poItems As List(Of String), ByVal psRemark As String)
        Dim ll As New List(Of String)
        ll.Add(gCorpName)
        ll.Add("交易明細")
        ll.Add(InvNoText() & "  " & Format(CVDate(InvDate), "yyyy-MM-dd"))
        If CarrierCode <> "" Then ll.Add("載具 " & CarrierType & " " & CarrierCode)
        If LoveCode <> "" Then ll.Add("捐贈碼 " & LoveCode)
        ll.AddRange(ItemLines(poItems))
        ll.Add("總計 " & Format(InvAmt, "0"))
        AddFooter(ll, psRemark)
        WriteJob("CARRIER", ll)
    End Sub

    ''' <summary>The item list (交易明細) printed after the proof.</summary>
    Public Sub PrintInvEList2(ByVal poItems As List(Of String), ByVal psTitle As String, ByVal psRemark As String)
        Dim ll As New List(Of String)
        ll.Add(If(psTitle <> "", psTitle, "交易明細"))
        ll.Add(InvNoText() & "  " & Format(CVDate(InvDate), "yyyy-MM-dd"))
        ll.AddRange(ItemLines(poItems))
        ll.Add("總計 " & Format(InvAmt, "0") & If(NTAmt > 0, "  免稅 " & Format(NTAmt, "0"), ""))
        AddFooter(ll, psRemark)
        WriteJob("LIST", ll)
    End Sub

    ''' <summary>Invoice period: ROC year and the two months, e.g. 113年01-02月.</summary>
    Private Function PeriodText() As String
        Dim ld As Date = CVDate(InvDate)
        Dim liM As Integer = If(ld.Month Mod 2 = 0, ld.Month - 1, ld.Month)
        Return (ld.Year - 1911) & "年" & Format(liM, "00") & "-" & Format(liM + 1, "00") & "月"
    End Function

    Private Function InvNoText() As String
        If Len(InvNO) > 2 Then Return Left(InvNO, 2) & "-" & Mid(InvNO, 3)
        Return InvNO
    End Function

    ''' <summary>Item lines "name,qty,price,amt,taxtype" as "name  qty x price  amt".</summary>
    Private Function ItemLines(ByVal poItems As List(Of String)) As List(Of String)
        Dim ll As New List(Of String), la() As String
        If poItems Is Nothing Then Return ll
        For Each ls As String In poItems
            la = Split(ls, ",")
            If UBound(la) >= 3 Then
                ll.Add(FixLenLeft(la(0), 20) & FixLenRight(la(1) & "x" & la(2), 10) & FixLenRight(la(3), 8) & If(UBound(la) >= 4 AndAlso la(4) = "3", " TX", ""))
            Else
                ll.Add(ls)
            End If
        Next
        Return ll
    End Function

    Private Sub AddFooter(ByVal ll As List(Of String), ByVal psRemark As String)
        For Each ls As String In New String() {BottomLine1, BottomLine2, Remark, psRemark, VIPInfo, HGONo,
                InvE_UCardLine_1, InvE_UCardLine_2, InvE_UCardLine_3, InvE_UCardLine_4, InvE_UCardLine_5}
            If Trim(ls & "") <> "" Then ll.Add(ls)
        Next
        ll.Add(_T("帳單", "") & ":" & CheckNo & " " & TblName & " " & POSID & " " & UserID)
    End Sub

    Private Sub WriteJob(ByVal psKind As String, ByVal ll As List(Of String))
        Dim lsPort As String = System.Text.RegularExpressions.Regex.Replace(If(PortName <> "", PortName, "INV"), "[^A-Za-z0-9_.-]", "_")
        Dim lsFile As String = Path.Combine(FSPath(bmMain.gPrintDir), "INV_" & lsPort & "_" & InvNO & "_" & psKind & "_" & Format(Now, "yyyyMMddHHmmssfff") & ".txt")
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(lsFile))
            File.WriteAllText(lsFile, String.Join(vbCrLf, ll) & vbCrLf, New UTF8Encoding(False))
        Catch ex As Exception
            WriteLog("InvPrinter " & psKind & ": " & ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' The BKInvoice module (the invoice path when the AP7 printer module is off): issues and prints
''' the invoice of a check in-process. Number from BK3\IP\NextInvNo; INVOICE row (amount =
''' INVE_SetInvAmt when set, else OCHECK.CheckAmt); the number is advanced as ProcInvoice does
''' (e-invoice: LastInvNo, POS InvOut at MaxInvNo, INVE lines, InvE_Dir\ADD file, invLast.txt);
''' printed through an InvPrinter (BK3\IP\InvPrintType/InvPrintPort) as a file in gPrintDir.
''' </summary>
Public Class BKInvoice
    Public CheckNo As String = ""
    Public BNo As String = ""
    Public CardNo As String = ""
    Public VIPNo As String = ""
    Public ProcMsg As String = ""
    Public INVE_CarrierCode As String = ""
    Public INVE_CarrierType As String = ""
    Public INVE_LoveCode As String = ""
    Public INVE_SetInvAmt As String = ""
    Private msErrorMsg As String = ""

    Public ReadOnly Property ErrorMsg As String
        Get
            Return msErrorMsg
        End Get
    End Property

    ''' <summary>Issues and prints the invoice of CheckNo. False with ErrorMsg.</summary>
    Public Function PrintInv() As Boolean
        Dim lsInvNo As String = GetSetting("BK3", "IP", "NextInvNo", ""), lsNext As String
        Dim loRS As FitsRS, loInv As New INVOICE, loPrn As New InvPrinter, llItems As New List(Of String)
        Dim loCheck As New OCHECK, lsDir As String = GetSetting("BK3", "IP", "InvE_Dir", "")
        Dim ldSetAmt As Decimal = 0, ldTax As Decimal
        msErrorMsg = ""
        Try
            If lsInvNo = "" Then msErrorMsg = _T("沒有設定下一張發票號碼!!", "") : Return False
            If CheckNextNoDup(lsInvNo, Nothing) Then msErrorMsg = _T("下一張發票號碼重覆!!", "") & lsInvNo : Return False
            loRS = ParamQuery(Nothing, "SELECT CheckAmt, Service, PayType FROM OCHECK WHERE CheckNo = ?", CheckNo)
            If loRS.EOF Then msErrorMsg = _T("帳單號碼錯誤", "") & ":" & CheckNo : Return False
            If Trim(INVE_SetInvAmt) <> "" Then ldSetAmt = CDec(ValFS(INVE_SetInvAmt))
            If ldSetAmt = 0 And CDec(ValFS(loRS(0))) = 0 Then
                ' 補開發票 (GenInvoiceNoTxn) saves the check at 0 and the typed amount as the item remark "TblName:amount".
                Dim loRem As FitsRS = ParamQuery(Nothing, "SELECT Remark FROM ORDERI WHERE RefCheckNo = ? AND Remark LIKE '%:%'", CheckNo)
                If Not loRem.EOF Then ldSetAmt = CDec(ValFS(Mid(NzStr(loRem(0)), InStrRev(NzStr(loRem(0)), ":") + 1)))
            End If
            loCheck.CheckNo = CheckNo
            loCheck.PayType = NzStr(loRS(2))
            loInv.InvNo = lsInvNo
            loInv.CheckNo = CheckNo
            loInv.InvDate = gOPDate
            loInv.InvMonth = Format(CVDate(gOPDate), "yyyyMM")
            loInv.InvType = GetSetting("BK3", "IP", "InvType", "2")
            loInv.BNo = BNo
            loInv.CardType = If(CardNo <> "", GetCreditCardType(CardNo), "")
            loInv.InvAmt = If(ldSetAmt > 0, ldSetAmt, CDec(ValFS(loRS(0))))
            loInv.SCharge = CDec(ValFS(loRS(1)))
            loInv.POSID = gPOSID
            loInv.StoreID = gStoreID
            loInv.UserID = "N:" & gUserID
            loInv.Remark = If(CardNo <> "", "C/N:" & CardNo, "")
            If Not loInv.AddNew(FitsDB.goFC) Then msErrorMsg = _T("發票檔無法存入, 發票號碼: ", "") & lsInvNo : Return False

            setInvPrinter(GetSetting("BK3", "IP", "InvPrintType", ""), GetSetting("BK3", "IP", "InvPrintPort", ""), loPrn)
            loPrn.InvNO = lsInvNo : loPrn.InvDate = gOPDate : loPrn.CheckNo = CheckNo : loPrn.BNo = BNo
            loPrn.InvAmt = CDec(loInv.InvAmt) : loPrn.SCharge = CDec(loInv.SCharge) : loPrn.POSID = gPOSID
            loPrn.StoreID = gStoreID : loPrn.UserID = gUserID : loPrn.BottomLine2 = ProcMsg
            loPrn.VIPInfo = If(VIPNo <> "", "VIP:" & VIPNo, "")
            loPrn.Remark = If(CardNo <> "", "C/N:XXXX-XXXX-XXXX-" & RightFS(CardNo, 4), "")
            loPrn.CarrierCode = INVE_CarrierCode
            loPrn.CarrierType = If(INVE_CarrierCode = "", "", INVE_CarrierType)
            loPrn.LoveCode = INVE_LoveCode

            lsNext = Left(lsInvNo, 2) & FixLenRightWith0(CLng(ValFS(Mid(lsInvNo, 3))) + 1, 8)
            If bmBK3.gvInvE = "Y" Then
                loRS = ParamQuery(Nothing, "SELECT * FROM ORDERI WHERE RefCheckNo = ? ORDER BY RNo", CheckNo)
                If Not saveInvE(loPrn, loCheck, loRS, llItems, ldSetAmt) Then
                    ParamExecute(Nothing, "DELETE FROM INVOICE WHERE InvNo = ?", lsInvNo)
                    msErrorMsg = _T("電子發票寫入資料庫有問題", "")
                    Return False
                End If
                ldTax = loPrn.InvAmt - loPrn.InvPreTaxAmt - If(loPrn.NTAmt = loPrn.InvAmt, 0D, loPrn.NTAmt)
                If lsDir <> "" Then
                    WriteInvE(Format(CVDate(gOPDate), "yyyy/MM/dd") & "," & Format(Now, "HH:mm:ss") & "," & CheckNo & "," & BNo & "," &
                        loPrn.CarrierCode & "," & loPrn.LoveCode & "," & loPrn.RandomCode & "," & loPrn.InvPreTaxAmt & "," & ldTax & "," &
                        loPrn.InvAmt & "," & loPrn.PayType & "," & loPrn.CarrierType & ",," & loPrn.NTAmt,
                        llItems, AddBackslash(lsDir, "\") & "ADD\" & lsInvNo & ".txt")
                End If
                SaveSetting("BK3", "IP", "LastInvNo", lsInvNo)
                If lsInvNo = GetSetting("BK3", "IP", "MaxInvNo", "") Then
                    lsNext = ""
                    SaveSetting("BK3", "IP", "POS", "InvOut")
                End If
            End If
            SaveSetting("BK3", "IP", "NextInvNo", lsNext)
            If bmBK3.gvInvE = "Y" And lsDir <> "" Then WriteInvLast(lsNext, lsInvNo, AddBackslash(lsDir, "\") & "invLast.txt", "BKInvoice")

            If loPrn.CarrierCode <> "" Or loPrn.LoveCode <> "" Then
                loPrn.PrintInvCarrier(llItems, "")
            Else
                loPrn.PrintInv_T70E2(llItems, False, "")
            End If
            WriteLog(gPOSID & "_BKInvoice:" & lsInvNo & " " & CheckNo)
            Return True
        Catch ex As Exception
            msErrorMsg = ex.Message
            WriteLog("BKInvoice.PrintInv: " & ex.Message)
            Return False
        End Try
    End Function
End Class
