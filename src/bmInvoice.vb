Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

''' <summary>
''' Invoice helpers. Invoice numbers live in the registry BK3\IP as the code keeps them:
''' NextInvNo (the next number, 2 letters + 8 digits), MaxInvNo (last number of the range),
''' LastInvNo, POS (InvOut when the range is used up), plus, for the e-invoice (gvInvE = Y):
''' InvTerm = first month (yyyyMM) of the two-month period of the current range and NextBENo =
''' "Begin,End,Term" of the next range. InvPost.exe (outside program, started by the forms) fetches
''' ranges and writes NextBENo, and uploads the files in InvE_Dir: ADD\&lt;InvNo&gt;.txt (WriteInvE),
''' Void\&lt;InvNo&gt;.txt (InvoiceVoid); files it cannot send it moves to ERR\. InvE_Dir\invLast.txt
''' (one line "Next,Last,Max,yyyy/MM/dd HH:mm:ss,Remark") is the back-up copy of the numbers.
''' </summary>
Public Module bmInvoice

    Private Function InvEDir() As String
        Return GetSetting("BK3", "IP", "InvE_Dir", "")
    End Function

    Private Function InvLastFile() As String
        Return AddBackslash(InvEDir(), "\") & "invLast.txt"
    End Function

#Region "Numbers"
    ''' <summary>Switches to the next range (BK3\IP\NextBENo "Begin,End,Term") when InvPost.exe has
    ''' stored one: NextInvNo, MaxInvNo, InvTerm set, NextBENo and POS cleared, invLast.txt written.
    ''' True also when InvPost.exe has set NextInvNo itself; False when there is no range.</summary>
    Public Function ChangeNextInvNo() As Boolean
        Dim la() As String = Split(GetSetting("BK3", "IP", "NextBENo", ""), ",")
        ChangeNextInvNo = False
        If UBound(la) < 1 OrElse Len(Trim(la(0))) <> 10 OrElse Len(Trim(la(1))) <> 10 Then
            ' InvPost.exe may have put the new range into NextInvNo/MaxInvNo itself.
            If GetSetting("BK3", "IP", "NextInvNo", "") <> "" Then
                ChangeNextInvNo = True
                Exit Function
            End If
            WriteLog("ChangeNextInvNo: " & _T("沒有下一批發票號碼", ""))
            Exit Function
        End If
        SaveSetting("BK3", "IP", "NextInvNo", Trim(la(0)))
        SaveSetting("BK3", "IP", "MaxInvNo", Trim(la(1)))
        If UBound(la) >= 2 Then SaveSetting("BK3", "IP", "InvTerm", Trim(la(2)))
        SaveSetting("BK3", "IP", "NextBENo", "")
        SaveSetting("BK3", "IP", "POS", "")
        If InvEDir() <> "" Then WriteInvLast(Trim(la(0)), GetSetting("BK3", "IP", "LastInvNo", ""), InvLastFile(), "ChangeNextInvNo")
        WriteLog("ChangeNextInvNo: " & Trim(la(0)) & "-" & Trim(la(1)))
        ChangeNextInvNo = True
    End Function

    ''' <summary>True when no next range is stored yet (BK3\IP\NextBENo empty), i.e. InvPost.exe
    ''' must be started to fetch one.</summary>
    Public Function CheckInvNOBENext() As Boolean
        Return Trim(GetSetting("BK3", "IP", "NextBENo", "")) = ""
    End Function

    ''' <summary>Start-up: takes the next range when the current one is used up, and starts
    ''' InvPost.exe when no next range is stored.</summary>
    Public Sub CheckInvE_Next()
        If GetSetting("BK3", "IP", "NextInvNo", "") = "" Then ChangeNextInvNo()
        If CheckInvNOBENext() Then StartProg("InvPost.exe", "", 0)
    End Sub

    ''' <summary>The two-month period (yyyyMM of its first month) of a date.</summary>
    Private Function TermOf(ByVal pvDate As Object) As String
        Dim ld As Date = CVDate(pvDate)
        Return Format(ld.Year, "0000") & Format(If(ld.Month Mod 2 = 0, ld.Month - 1, ld.Month), "00")
    End Function

    ''' <summary>The current range belongs to the period of the business date (BK3\IP\InvTerm; an
    ''' empty InvTerm passes). Otherwise a stored next range of this period is taken; if there is
    ''' none, InvPost.exe is started and False returned. Arg 1 (InvE_Dir) is logged.</summary>
    Public Function CheckINVTerm(ByVal psInvEDir As String) As Boolean
        Dim lsTerm As String = Trim(GetSetting("BK3", "IP", "InvTerm", ""))
        Dim lsNow As String = TermOf(gOPDate)
        Dim la() As String
        CheckINVTerm = True
        If lsTerm = "" Or lsTerm = lsNow Then Exit Function
        la = Split(GetSetting("BK3", "IP", "NextBENo", ""), ",")
        If UBound(la) >= 2 AndAlso Trim(la(2)) = lsNow Then
            If ChangeNextInvNo() Then Exit Function
        End If
        WriteLog("CheckINVTerm " & psInvEDir & ": " & _T("發票期別不符", "") & " " & lsTerm & "/" & lsNow)
        frmMsg.ShowMsg(_T("發票字軌期別不符, 系統取號中", "") & ":" & lsTerm & "/" & lsNow, "", False)
        StartProg("InvPost.exe", "", 0)
        CheckINVTerm = False
    End Function

    ''' <summary>Checks invLast.txt in InvE_Dir against the registry: missing file → written from the
    ''' registry; empty NextInvNo → restored from the file; both set and different → False.</summary>
    Public Function CheckInvBackupData(ByVal psInvEDir As String) As Boolean
        Dim lsFile As String = AddBackslash(psInvEDir, "\") & "invLast.txt"
        Dim lsNext As String = GetSetting("BK3", "IP", "NextInvNo", "")
        Dim lsFileNext As String, la() As String
        On Error GoTo L1
        CheckInvBackupData = False
        If Not FileExists(lsFile) Then
            WriteInvLast(lsNext, GetSetting("BK3", "IP", "LastInvNo", ""), lsFile, "CheckInvBackupData")
            CheckInvBackupData = True
            Exit Function
        End If
        lsFileNext = GetInvLast(lsFile)
        If lsNext = "" And lsFileNext <> "" Then
            la = Split(File.ReadAllText(FSPath(lsFile)).Trim, ",")
            SaveSetting("BK3", "IP", "NextInvNo", lsFileNext)
            If UBound(la) >= 2 AndAlso Trim(la(2)) <> "" Then SaveSetting("BK3", "IP", "MaxInvNo", Trim(la(2)))
            WriteLog("CheckInvBackupData: NextInvNo " & _T("由備份檔還原", "") & " " & lsFileNext)
            CheckInvBackupData = True
        ElseIf lsNext = lsFileNext Then
            CheckInvBackupData = True
        Else
            frmMsg.ShowMsg(_T("發票號碼與備份檔不符", "") & vbCrLf & "reg:" & lsNext & vbCrLf & "invLast:" & lsFileNext, "", False)
            WriteLog("CheckInvBackupData: reg " & lsNext & " <> invLast " & lsFileNext)
        End If
L0:
        Exit Function
L1:
        ErrorProc("CheckInvBackupData")
        Resume L0
    End Function

    ''' <summary>Writes invLast.txt: "Next,Last,Max,yyyy/MM/dd HH:mm:ss,Remark" (replaced).</summary>
    Public Sub WriteInvLast(ByVal psNextInvNo As String, ByVal psLastInvNo As String, ByVal psFile As String, ByVal psRemark As String)
        Try
            Dim lsFile As String = FSPath(psFile)
            Directory.CreateDirectory(Path.GetDirectoryName(lsFile))
            File.WriteAllText(lsFile, psNextInvNo & "," & psLastInvNo & "," & GetSetting("BK3", "IP", "MaxInvNo", "") & "," &
                Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & Replace(psRemark & "", ",", " ") & vbCrLf, New UTF8Encoding(False))
        Catch ex As Exception
            WriteLog("WriteInvLast " & psFile & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>The next invoice number stored in invLast.txt ("" when the file is missing). An empty
    ''' next number (range used up) whose last number is the registry's LastInvNo takes over the
    ''' range InvPost.exe has set since into the file.</summary>
    Public Function GetInvLast(ByVal psFile As String) As String
        Dim la() As String
        Try
            If Not FileExists(psFile) Then Return ""
            la = Split(File.ReadAllText(FSPath(psFile)).Trim, ",")
            If Trim(la(0)) = "" AndAlso UBound(la) >= 1 AndAlso Trim(la(1)) = GetSetting("BK3", "IP", "LastInvNo", "") _
                AndAlso GetSetting("BK3", "IP", "NextInvNo", "") <> "" Then
                WriteInvLast(GetSetting("BK3", "IP", "NextInvNo", ""), Trim(la(1)), psFile, "NewRange")
                Return GetSetting("BK3", "IP", "NextInvNo", "")
            End If
            Return Trim(la(0))
        Catch ex As Exception
            WriteLog("GetInvLast " & psFile & ": " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>True when the invoice number is already in INVOICE; arg 2 gets its invoice date.</summary>
    Public Function CheckNextNoDup(ByVal psInvNo As Object, ByRef pvDate As Object) As Boolean
        Dim loRS As FitsRS
        On Error GoTo L1
        CheckNextNoDup = False
        pvDate = ""
        If Trim(NzStr(psInvNo)) = "" Then Exit Function
        loRS = ParamQuery(Nothing, "SELECT InvDate, OPDate FROM INVOICE WHERE InvNo = ?", Trim(NzStr(psInvNo)))
        If Not loRS.EOF Then
            pvDate = If(IsDBNull(loRS(0)), NzStr(loRS(1)), Format(CVDate(loRS(0)), "yyyy/MM/dd"))
            CheckNextNoDup = True
        End If
L0:
        Exit Function
L1:
        ErrorProc("CheckNextNoDup")
        Resume L0
    End Function

    ''' <summary>Sheets left on the paper roll (250 numbers per roll, up to MaxInvNo) into arg 1;
    ''' True while 10 or more are left.</summary>
    Public Function CheckINVRollEnd(ByRef piRollPoint As Object) As Boolean
        Dim lsNext As String = GetSetting("BK3", "IP", "NextInvNo", "")
        Dim lsMax As String = GetSetting("BK3", "IP", "MaxInvNo", "")
        Dim llNext As Long, liLeft As Long
        If Len(lsNext) < 3 Then piRollPoint = 0 : Return False
        llNext = CLng(Val(Mid(lsNext, 3)))
        liLeft = 250 - (llNext Mod 250)
        If Len(lsMax) > 2 AndAlso Left(lsMax, 2) = Left(lsNext, 2) Then liLeft = Math.Min(liLeft, CLng(Val(Mid(lsMax, 3))) - llNext + 1)
        If liLeft < 0 Then liLeft = 0
        piRollPoint = CInt(liLeft)
        Return liLeft >= 10
    End Function
#End Region

#Region "Printer and files"
    ''' <summary>Sets the printer type and port (and the invoice type BK3\IP\InvType) of the AP7 invoice printer.</summary>
    Public Sub setInvPrinter(ByVal psType As String, ByVal psPort As String, ByRef poPrn As InvPrinter)
        If poPrn Is Nothing Then poPrn = New InvPrinter
        poPrn.InvPrintType = psType
        poPrn.PortName = psPort
        poPrn.InvType = GetSetting("BK3", "IP", "InvType", "2")
    End Sub

    ''' <summary>The invoice printer answers: a serial port (COMn) must open; a printer file needs
    ''' the print folder.</summary>
    Public Function CheckINVPrint(ByVal psType As String, ByVal psPort As String) As Boolean
        Dim lh As IntPtr
        If UCase(Left(Trim(psPort), 3)) = "COM" Or Trim(psPort).StartsWith("/dev/") Then
            If Not PortOpen(psPort, lh, 9600, 0, 1000, 8) Then Return False
            PortClose(lh)
            Return True
        End If
        Return IsPrinterInstalled(psPort) AndAlso bmMain.gPrintDir <> ""
    End Function

    ''' <summary>Empties a log file once it is larger than piMaxBytes.</summary>
    Public Sub ClearFile(ByVal psFile As String, ByVal piMaxBytes As Long)
        Try
            Dim lsFile As String = FSPath(psFile)
            If File.Exists(lsFile) AndAlso New FileInfo(lsFile).Length > piMaxBytes Then File.WriteAllText(lsFile, "")
        Catch ex As Exception
            WriteLog("ClearFile " & psFile & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>Creates the INVE table when the database lacks it, and the ADD, ERR and Void folders
    ''' under InvE_Dir when that folder exists.</summary>
    Public Sub Create_InvE()
        Dim lsDir As String = InvEDir()
        On Error GoTo L1
        If Not FitsDB.goFC.TableExists("INVE") Then
            FitsDB.goFC.Execute("CREATE TABLE INVE (RNo serial PRIMARY KEY, InvNo varchar(20) DEFAULT '', ListNo integer DEFAULT 0," &
                " LineType varchar(10) DEFAULT '', LineText varchar(400) DEFAULT '', OPDate date)")
        End If
        If lsDir <> "" AndAlso DirExists(lsDir) Then
            For Each lsSub As String In New String() {"ADD", "ERR", "Void"}
                Directory.CreateDirectory(FSPath(AddBackslash(lsDir, "\") & lsSub))
            Next
        End If
L0:
        Exit Sub
L1:
        ErrorProc("Create_InvE")
        Resume L0
    End Sub

    ''' <summary>Invoice files not yet sent (in InvE_Dir\ADD): logged, and InvPost.exe started to send them.</summary>
    Public Sub CheckUnSendInv(ByVal psDir As String)
        Dim liCount As Integer
        Try
            If Not DirExists(psDir) Then Exit Sub
            liCount = Directory.GetFiles(FSPath(psDir), "*.txt").Length
            If liCount = 0 Then Exit Sub
            WriteLog("CheckUnSendInv: " & liCount & " " & _T("張發票未上傳", ""))
            StartProg("InvPost.exe", "", 0)
        Catch ex As Exception
            WriteLog("CheckUnSendInv: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Invoice files that failed to upload (in InvE_Dir\ERR): shown to the user.</summary>
    Public Sub CheckSendInvERR(ByVal psDir As String)
        Dim lsFiles() As String, lsMsg As String
        Try
            If Not DirExists(psDir) Then Exit Sub
            lsFiles = Directory.GetFiles(FSPath(psDir), "*.txt")
            If lsFiles.Length = 0 Then Exit Sub
            lsMsg = _T("發票上傳錯誤", "") & ":" & lsFiles.Length & vbCrLf
            For i As Integer = 0 To Math.Min(lsFiles.Length, 10) - 1
                lsMsg &= Path.GetFileNameWithoutExtension(lsFiles(i)) & vbCrLf
            Next
            WriteLog("CheckSendInvERR: " & Replace(lsMsg, vbCrLf, " "))
            frmMsg.ShowMsg(lsMsg, "", False)
        Catch ex As Exception
            WriteLog("CheckSendInvERR: " & ex.Message)
        End Try
    End Sub

    ''' <summary>The upload file of an e-invoice: the header line then the item lines (replaced; folder created).</summary>
    Public Function WriteInvE(ByVal psHeader As String, ByVal poItems As List(Of String), ByVal psFile As String) As Boolean
        Try
            Dim lsFile As String = FSPath(psFile)
            Directory.CreateDirectory(Path.GetDirectoryName(lsFile))
            File.WriteAllText(lsFile, psHeader & vbCrLf & If(poItems Is Nothing OrElse poItems.Count = 0, "", String.Join(vbCrLf, poItems) & vbCrLf), New UTF8Encoding(False))
            Return True
        Catch ex As Exception
            WriteLog("WriteInvE " & psFile & ": " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Day back-up of the e-invoices: invLast.txt and the INVE lines of the business date
    ''' into psDir\InvE_yyyyMMdd.TXT.</summary>
    Public Function DailyInvEBakup(ByVal pvOPDate As Object, ByVal psDir As String) As Boolean
        Dim lsFile As String = AddBackslash(psDir) & "InvE_" & Format(CVDate(pvOPDate), "yyyyMMdd") & ".TXT"
        On Error GoTo L1
        DailyInvEBakup = False
        If File.Exists(FSPath(lsFile)) Then File.Delete(FSPath(lsFile))
        If FileExists(InvLastFile()) Then WriteText("invLast=" & File.ReadAllText(FSPath(InvLastFile())).Trim, lsFile)
        If WriteRSText(ParamQuery(Nothing, "SELECT * FROM INVE WHERE OPDate = ? ORDER BY InvNo, ListNo", CVDate(pvOPDate)), lsFile, "INVE") < 0 Then Exit Function
        DailyInvEBakup = True
L0:
        Exit Function
L1:
        ErrorProc("DailyInvEBakup")
        Resume L0
    End Function
#End Region

#Region "E-invoice data"
    ''' <summary>
    ''' Saves the e-invoice of a check: the item lines "Name,Qty,Price,Amt,TaxType" (TaxType 1 taxed,
    ''' 3 tax-free = MENU CtrlFlag starting NT) from the ORDERI rows in poRS into poItems, a service
    ''' charge line, and a 折讓 line for the difference to the invoice amount (one 餐費 line when
    ''' arg 5, a typed amount, is set); fills RandomCode, PayType, NTAmt, InvPreTaxAmt of the printer;
    ''' writes INVE: ListNo 0 LineType H "InvDate|CheckNo|BNo|CarrierType|CarrierCode|LoveCode|
    ''' RandomCode|InvAmt|PreTax|NTAmt|PayType|InvTime|TblName|BottomLine1|Remark" (the printed
    ''' time, table, tender line and remark, for a reprint), then one I row per item.
    ''' </summary>
    Public Function saveInvE(ByVal poPrn As InvPrinter, ByVal puOCheck As OCHECK, ByVal poRS As FitsRS, ByRef poItems As List(Of String), ByVal pdSetAmt As Decimal) As Boolean
        Dim ldSum As Decimal = 0, ldNT As Decimal = 0, ldQty As Decimal, ldAmt As Decimal
        Dim lsName As String, lsCtrl As String, lsHead As String
        Dim liList As Integer
        On Error GoTo L1
        saveInvE = False
        If poItems Is Nothing Then poItems = New List(Of String)
        poItems.Clear()
        If pdSetAmt > 0 Then
            poItems.Add("餐費,1," & pdSetAmt & "," & pdSetAmt & ",1")
            ldSum = pdSetAmt
        Else
            Do Until poRS.EOF
                ldQty = CDec(ValFS(poRS("Qty")))
                ldAmt = CDec(ValFS(poRS("Amt")))
                If Not (ldQty = 0 And ldAmt = 0) Then
                    lsName = Replace(NzStr(poRS("ItemName")), ",", "，")
                    lsCtrl = ""
                    getItemInfo(poRS("TypeNo"), poRS("ItemName"), lsCtrl, Nothing)
                    If UCase(Left(lsCtrl, 2)) = "NT" Then ldNT += ldAmt
                    poItems.Add(lsName & "," & ldQty & "," & CDec(ValFS(poRS("Price"))) & "," & ldAmt & "," & If(UCase(Left(lsCtrl, 2)) = "NT", "3", "1"))
                    ldSum += ldAmt
                End If
                poRS.MoveNext()
            Loop
            If poPrn.SCharge <> 0 Then
                poItems.Add("服務費,1," & poPrn.SCharge & "," & poPrn.SCharge & ",1")
                ldSum += poPrn.SCharge
            End If
            If ldSum <> poPrn.InvAmt Then poItems.Add("折讓,1," & (poPrn.InvAmt - ldSum) & "," & (poPrn.InvAmt - ldSum) & ",1")
        End If

        poPrn.NTAmt = Math.Min(ldNT, poPrn.InvAmt)
        If poPrn.NTAmt >= poPrn.InvAmt Then
            poPrn.InvPreTaxAmt = poPrn.InvAmt
        Else
            poPrn.InvPreTaxAmt = Math.Round((poPrn.InvAmt - poPrn.NTAmt) / 1.05D, 0, MidpointRounding.AwayFromZero)
        End If
        poPrn.RandomCode = Format(New Random().Next(0, 10000), "0000")
        poPrn.PayType = NzStr(puOCheck.PayType)
        poPrn.InvTime = Format(Now, "HH:mm:ss")

        ParamExecute(Nothing, "DELETE FROM INVE WHERE InvNo = ?", poPrn.InvNO)
        lsHead = Format(CVDate(poPrn.InvDate), "yyyy/MM/dd") & "|" & poPrn.CheckNo & "|" & poPrn.BNo & "|" & poPrn.CarrierType & "|" &
            poPrn.CarrierCode & "|" & poPrn.LoveCode & "|" & poPrn.RandomCode & "|" & poPrn.InvAmt & "|" & poPrn.InvPreTaxAmt & "|" &
            poPrn.NTAmt & "|" & poPrn.PayType & "|" & poPrn.InvTime & "|" & poPrn.TblName & "|" & poPrn.BottomLine1 & "|" & poPrn.Remark
        ParamExecute(Nothing, "INSERT INTO INVE (InvNo, ListNo, LineType, LineText, OPDate) VALUES (?, 0, 'H', ?, ?)", poPrn.InvNO, lsHead, CVDate(gOPDate))
        liList = 0
        For Each lsItem As String In poItems
            liList += 1
            ParamExecute(Nothing, "INSERT INTO INVE (InvNo, ListNo, LineType, LineText, OPDate) VALUES (?, ?, 'I', ?, ?)", poPrn.InvNO, liList, lsItem, CVDate(gOPDate))
        Next
        saveInvE = True
L0:
        Exit Function
L1:
        ErrorProc("saveInvE")
        Resume L0
    End Function

    ''' <summary>
    ''' Reads a saved invoice (arg 1: the invoice number, or a check number) back into an InvPrinter
    ''' (INVOICE row, INVE header, printer type/port from BK3\IP) and its item lines (INVE I rows).
    ''' </summary>
    Public Sub getInvData(ByVal psNo As Object, ByRef poPrn As InvPrinter, ByRef poItems As List(Of String))
        Dim loRS As FitsRS, la() As String
        On Error GoTo L1
        If poPrn Is Nothing Then poPrn = New InvPrinter
        If poItems Is Nothing Then poItems = New List(Of String)
        poItems.Clear()
        setInvPrinter(GetSetting("BK3", "IP", "InvPrintType", ""), GetSetting("BK3", "IP", "InvPrintPort", ""), poPrn)
        loRS = ParamQuery(Nothing, "SELECT InvNo, InvDate, CheckNo, BNo, InvAmt, SCharge, POSID, StoreID, UserID, Remark FROM INVOICE" &
            " WHERE InvNo = ? OR CheckNo = ? ORDER BY RNo DESC", Trim(NzStr(psNo)), Trim(NzStr(psNo)))
        If loRS.EOF Then
            WriteLog("getInvData: " & _T("無發票資料", "") & " " & NzStr(psNo))
            Exit Sub
        End If
        With poPrn
            .InvNO = NzStr(loRS(0))
            .InvDate = If(IsDBNull(loRS(1)), gOPDate, loRS(1))
            .CheckNo = NzStr(loRS(2))
            .BNo = NzStr(loRS(3))
            .InvAmt = CDec(ValFS(loRS(4)))
            .SCharge = CDec(ValFS(loRS(5)))
            .POSID = NzStr(loRS(6))
            .StoreID = NzStr(loRS(7))
            .UserID = NzStr(loRS(8))
            .Remark = NzStr(loRS(9))
        End With
        loRS = ParamQuery(Nothing, "SELECT LineType, LineText FROM INVE WHERE InvNo = ? ORDER BY ListNo", poPrn.InvNO)
        Do Until loRS.EOF
            If NzStr(loRS(0)) = "H" Then
                la = Split(NzStr(loRS(1)), "|")
                If UBound(la) >= 10 Then
                    poPrn.CarrierType = la(3) : poPrn.CarrierCode = la(4) : poPrn.LoveCode = la(5)
                    poPrn.RandomCode = la(6) : poPrn.InvPreTaxAmt = CDec(ValFS(la(8))) : poPrn.NTAmt = CDec(ValFS(la(9))) : poPrn.PayType = la(10)
                    ' What the first print showed: its time, table, tender line and remark.
                    If UBound(la) >= 14 Then poPrn.InvTime = la(11) : poPrn.TblName = la(12) : poPrn.BottomLine1 = la(13) : poPrn.Remark = la(14)
                End If
            Else
                poItems.Add(NzStr(loRS(1)))
            End If
            loRS.MoveNext()
        Loop
L0:
        Exit Sub
L1:
        ErrorProc("getInvData")
        Resume L0
    End Sub
#End Region

#Region "Void"
    ''' <summary>
    ''' Voids an invoice: INVOICE.DelMark = 'X'. With e-invoices (gvInvE = Y) and arg 2 True the void
    ''' is handed to InvPost.exe as InvE_Dir\Void\&lt;InvNo&gt;.txt ("OPDate,yyyy/MM/dd,HH:mm:ss,InvAmt").
    ''' False when the invoice is not found.
    ''' </summary>
    Public Function InvoiceVoid(ByVal psInvNo As Object, Optional ByVal pbPost As Boolean = True) As Boolean
        Dim loRS As FitsRS, lsInvNo As String = Trim(NzStr(psInvNo)), lsFile As String
        On Error GoTo L1
        InvoiceVoid = False
        loRS = ParamQuery(Nothing, "SELECT InvAmt FROM INVOICE WHERE InvNo = ?", lsInvNo)
        If loRS.EOF Then
            WriteLog("InvoiceVoid: " & _T("無發票資料", "") & " " & lsInvNo)
            Exit Function
        End If
        ParamExecute(Nothing, "UPDATE INVOICE SET DelMark = 'X', UpdDate = LOCALTIMESTAMP(0) WHERE InvNo = ?", lsInvNo)
        If bmBK3.gvInvE = "Y" And pbPost And InvEDir() <> "" And Len(lsInvNo) = 10 Then
            lsFile = AddBackslash(InvEDir(), "\") & "Void\" & lsInvNo & ".txt"
            If File.Exists(FSPath(lsFile)) Then File.Delete(FSPath(lsFile))
            WriteText(gOPDate & "," & Format(Today, "yyyy/MM/dd") & "," & Format(Now, "HH:mm:ss") & "," & ValFS(loRS(0)), lsFile)
        End If
        WriteLog(gPOSID & "_InvoiceVoid:" & lsInvNo)
        InvoiceVoid = True
L0:
        Exit Function
L1:
        ErrorProc("InvoiceVoid")
        Resume L0
    End Function

    ''' <summary>Undoes a void: INVOICE.DelMark = ''; with arg 2 True a pending Void file is removed.</summary>
    Public Function InvoiceUnVoid(ByVal psInvNo As Object, Optional ByVal pbPost As Boolean = True) As Boolean
        Dim lsInvNo As String = Trim(NzStr(psInvNo)), lsFile As String
        On Error GoTo L1
        InvoiceUnVoid = ParamExecute(Nothing, "UPDATE INVOICE SET DelMark = '', UpdDate = LOCALTIMESTAMP(0) WHERE InvNo = ?", lsInvNo) > 0
        If InvoiceUnVoid And pbPost And InvEDir() <> "" Then
            lsFile = FSPath(AddBackslash(InvEDir(), "\") & "Void\" & lsInvNo & ".txt")
            If File.Exists(lsFile) Then File.Delete(lsFile)
        End If
        WriteLog(gPOSID & "_InvoiceUnVoid:" & lsInvNo & "=" & InvoiceUnVoid)
L0:
        Exit Function
L1:
        ErrorProc("InvoiceUnVoid")
        Resume L0
    End Function

    ''' <summary>Voids a bill: OCHECK.DelMark = 'X' (remark 作廢, user, time). False with a message when
    ''' the bill does not exist or is already voided.</summary>
    Public Function CheckVoid(ByVal psCheckNo As Object) As Boolean
        Dim loRS As FitsRS, lsCheckNo As String = Trim(NzStr(psCheckNo))
        On Error GoTo L1
        CheckVoid = False
        loRS = ParamQuery(Nothing, "SELECT DelMark, Remark FROM OCHECK WHERE CheckNo = ?", lsCheckNo)
        If loRS.EOF Then
            frmMsg.ShowMsg(_T("帳單號碼錯誤", "") & ":" & lsCheckNo, "", False)
            Exit Function
        End If
        If NzStr(loRS(0)) = "X" Then
            frmMsg.ShowMsg(_T("本帳單已取消/作廢", "") & ":" & lsCheckNo, "", False)
            Exit Function
        End If
        ParamExecute(Nothing, "UPDATE OCHECK SET DelMark = 'X', Remark = ?, UserID = ?, UpdDate = LOCALTIMESTAMP(0) WHERE CheckNo = ?",
            Left(_T("作廢", "") & ":" & NzStr(loRS(1)), 200), gUserID, lsCheckNo)
        WriteAPLog(App.EXEName, _T("帳單作廢", ""), _T("帳單號碼", "") & ":" & lsCheckNo)
        CheckVoid = True
L0:
        Exit Function
L1:
        ErrorProc("CheckVoid")
        Resume L0
    End Function
#End Region

End Module
