Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

''' <summary>
''' General globals and helpers that the forms call without a module name (imported by
''' fmAP03.OrderDisplay.vb as AP03.bmModule): settings read from xxPARAM and the registry, string helpers
''' (fixed width, quoting), colours, files, programs, the table sitting number, daily back-ups.
''' </summary>
Public Module bmModule

#Region "Globals"
    ''' <summary>Menu buttons drawn as RectangleButton (fmAP03.InitForm sets it).</summary>
    Public gbButtonRectangle As Boolean = False
    ''' <summary>Captions from a caption file (there is none: _T returns the text).</summary>
    Public gbUseCaptionFile As Boolean = False
    ''' <summary>Folder of the BK35 programs (KP_ERR_*.TXT, BKPunch.exe); registry BK35\Path\EXEPath.</summary>
    Public gBK35EXEPATH As String = ""
    ''' <summary>Date format of the business date (xxPARAM Calendar).</summary>
    Public gCalendar As String = "yyyy/MM/dd"
    ''' <summary>Connection string handed to outside programs through the registry (ID_KIT\ADOCntStr\AP7).</summary>
    Public gCntStr As String = ""
    ''' <summary>Connection string of the local database (used for the ticket tables when TKHost is S/(LOCAL)).</summary>
    Public gDS As String = ""
    ''' <summary>Connection string of the login/menu database (fmAPLogin).</summary>
    Public gIDMENUCNTSTR As String = ""
    ''' <summary>Title of the menu system that started the program (AP, BHQ ...); xxPARAM IDMENUTitle.</summary>
    Public gIDMENUTitle As String = "AP"
    ''' <summary>SQL giving the RNo of the row just inserted, as column NewRNo.</summary>
    Public gGetNEWRNO As String = "SELECT lastval() AS NewRNo"
    ''' <summary>Member points per amount unit (xxPARAM VIPPointRate).</summary>
    Public gdVIPPointRate As Decimal = 0
    ''' <summary>Password hash of the logged-in user (IDCryptB form); set by the login.</summary>
    Public gUserPwd As String = ""
    ''' <summary>Language id: "" traditional, "GB" simplified (xxPARAM LLID).</summary>
    Public LLID As String = ""
    ''' <summary>Folder of InvPost.exe and its log files.</summary>
    Public gWorkDir As String = ""

    Public gsCasherNeedCard As String = ""
    Public gsKPDelay As String = ""
    Public gsLoginCheck As String = ""
    Public gsServerID As String = ""
    Public gsSingleSEQ As String = ""
    Public gsStartPOS As String = ""
    Public gvBakPath As String = ""
    Public gvCashDrawerPassword As String = ""
    Public gvCheckTblTime As String = ""
    Public gvHideCheckNo As String = ""
    Public gvInputCardNo As String = ""
    Public gvInputCardType As String = ""
    Public gvInvNoPrintS2 As String = ""
    Public gvPrintCheckSort As String = ""
    Public gvPrintPackALL As String = ""
    Public gvProdAPP As String = ""
    Public gvReturnPassword As String = ""
    Public gvUseInvE As String = ""

    ''' <summary>The day's log file of WriteLog.</summary>
    Public ReadOnly Property gLOGFile As String
        Get
            Return App.Path & "\..\LOG\" & App.EXEName & "_" & Format(Now, "yyyyMMdd") & ".log"
        End Get
    End Property

    ''' <summary>The day's error log file of ErrorSave/ErrorProc.</summary>
    Public ReadOnly Property gERRFile As String
        Get
            Return App.Path & "\..\LOG\" & App.EXEName & "_ERR_" & Format(Now, "yyyyMMdd") & ".log"
        End Get
    End Property

    ''' <summary>
    ''' Fills the globals above from xxPARAM (FitsDB.goFC) and the registry; Sub Main calls it after
    ''' the database is open. xxPARAM: Calendar, IDMENUTitle, VIPPointRate, LLID, CasherNeedCard,
    ''' KPDelay, LoginCheck, ServerID, SingleSEQ, BakPath, CashDrawerPassword, CheckTblTime,
    ''' HideCheckNo, InvNoPrintS2, PrintCheckSort, PrintPackALL, ProdAPP, ReturnPassword, UseInvE,
    ''' InputCardNo, InputCardType, SVC_DIR, SVC_CardAmtID, SVC_CouponID. Registry: AP7\AP03\StartPOS,
    ''' BK35\Path\EXEPath.
    ''' </summary>
    Public Sub InitModuleGlobals()
        On Error GoTo L1
        gCntStr = bmMain.gConnStr
        gDS = bmMain.gConnStr
        gIDMENUCNTSTR = bmMain.gConnStr
        gWorkDir = App.Path
        gBK35EXEPATH = GetSetting("BK35", "Path", "EXEPath", App.Path)
        gsStartPOS = UCase(GetSetting("AP7", "AP03", "StartPOS", ""))

        gCalendar = ParamStr("Calendar", gCalendar)
        gIDMENUTitle = ParamStr("IDMENUTitle", gIDMENUTitle)
        gdVIPPointRate = CDec(ValFS(ParamStr("VIPPointRate", "0")))
        LLID = UCase(ParamStr("LLID", ""))
        gsCasherNeedCard = UCase(ParamStr("CasherNeedCard", ""))
        gsKPDelay = UCase(ParamStr("KPDelay", ""))
        gsLoginCheck = UCase(ParamStr("LoginCheck", ""))
        gsServerID = ParamStr("ServerID", "")
        gsSingleSEQ = UCase(ParamStr("SingleSEQ", ""))
        gvBakPath = ParamStr("BakPath", "")
        gvCashDrawerPassword = ParamStr("CashDrawerPassword", "")
        gvCheckTblTime = UCase(ParamStr("CheckTblTime", ""))
        gvHideCheckNo = UCase(ParamStr("HideCheckNo", ""))
        gvInvNoPrintS2 = UCase(ParamStr("InvNoPrintS2", ""))
        gvPrintCheckSort = UCase(ParamStr("PrintCheckSort", ""))
        gvPrintPackALL = UCase(ParamStr("PrintPackALL", ""))
        gvProdAPP = UCase(ParamStr("ProdAPP", ""))
        gvReturnPassword = ParamStr("ReturnPassword", "")
        gvUseInvE = UCase(ParamStr("UseInvE", If(bmBK3.gvInvE = "Y", "Y", "")))
        gvInputCardNo = UCase(ParamStr("InputCardNo", ""))
        gvInputCardType = UCase(ParamStr("InputCardType", ""))
        bmVIP.SVC_DIR = UCase(ParamStr("SVC_DIR", ""))
        bmVIP.gvSVC_CardAmtID = ParamStr("SVC_CardAmtID", "")
        bmVIP.gvSVC_CouponID = ParamStr("SVC_CouponID", "")
L0:
        Exit Sub
L1:
        ErrorProc("InitModuleGlobals")
        Resume Next
    End Sub

    ''' <summary>The trimmed xxPARAM value, or psDefault when the parameter is missing or empty.</summary>
    Private Function ParamStr(ByVal psParamID As String, ByVal psDefault As String) As String
        Dim lvValue As Object = ""
        If FitsDB.goFC Is Nothing Then Return psDefault
        If Not FitsDB.goFC.GetParamValue(psParamID, lvValue) Then Return psDefault
        If Trim(NzStr(lvValue)) = "" Then Return psDefault
        Return Trim(NzStr(lvValue))
    End Function
#End Region

#Region "Strings"
    ''' <summary>Display width: characters beyond Latin-1 (Chinese) count as 2.</summary>
    Private Function DispWidth(ByVal psText As String) As Integer
        Dim liW As Integer = 0
        For Each lc As Char In psText
            liW += If(AscW(lc) > 255, 2, 1)
        Next
        Return liW
    End Function

    ''' <summary>The text cut to at most piWidth display columns.</summary>
    Private Function CutWidth(ByVal psText As String, ByVal piWidth As Integer) As String
        Dim liW As Integer = 0, lsOut As New StringBuilder
        For Each lc As Char In psText
            liW += If(AscW(lc) > 255, 2, 1)
            If liW > piWidth Then Exit For
            lsOut.Append(lc)
        Next
        Return lsOut.ToString
    End Function

    ''' <summary>Left-aligned in piWidth display columns (padded with spaces on the right, cut when longer).</summary>
    Public Function FixLenLeft(ByVal pvText As Object, ByVal piWidth As Integer) As String
        Dim lsText As String = CutWidth(NzStr(pvText), piWidth)
        Return lsText & Space(Math.Max(0, piWidth - DispWidth(lsText)))
    End Function

    ''' <summary>Right-aligned in piWidth display columns (padded with spaces on the left, cut when longer).</summary>
    Public Function FixLenRight(ByVal pvText As Object, ByVal piWidth As Integer) As String
        Dim lsText As String = CutWidth(NzStr(pvText), piWidth)
        Return Space(Math.Max(0, piWidth - DispWidth(lsText))) & lsText
    End Function

    ''' <summary>Right-aligned in piWidth characters, padded with zeros: (123, 8) gives 00000123.</summary>
    Public Function FixLenRightWith0(ByVal pvText As Object, ByVal piWidth As Integer) As String
        Dim lsText As String = Trim(NzStr(pvText))
        If lsText.Length >= piWidth Then Return lsText.Substring(lsText.Length - piWidth)
        Return New String("0"c, piWidth - lsText.Length) & lsText
    End Function

    ''' <summary>The text in double quotes, an embedded double quote doubled.</summary>
    Public Function QuotStrDQ(ByVal pvText As Object) As String
        Return """" & Replace(NzStr(pvText), """", """""") & """"
    End Function

    ''' <summary>Trims spaces, full-width spaces, tabs and line breaks at both ends.</summary>
    Public Function TrimFS(ByVal pvText As Object) As String
        Return NzStr(pvText).Trim(" "c, ChrW(&H3000), vbTab(0), vbCr(0), vbLf(0))
    End Function

    ''' <summary>Password hash compared with gUserPwd: upper-case hex SHA-256 of the UTF-8 text.</summary>
    Public Function IDCryptB(ByVal pvPwd As Object) As String
        Dim lbHash() As Byte
        Using loSha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            lbHash = loSha.ComputeHash(Encoding.UTF8.GetBytes(NzStr(pvPwd)))
        End Using
        Return BitConverter.ToString(lbHash).Replace("-", "")
    End Function

    ''' <summary>Taiwan business number (統一編號) check: 8 digits, weights 12121241, digit sums;
    ''' the total (or total + 1 when digit 7 is 7) divisible by 5.</summary>
    Public Function CheckBNo(ByVal pvBNo As Object) As Boolean
        Dim lsNo As String = Trim(NzStr(pvBNo))
        Dim liW() As Integer = {1, 2, 1, 2, 1, 2, 4, 1}
        Dim liSum As Integer = 0, liP As Integer
        If lsNo.Length <> 8 OrElse Not IsNumeric(lsNo) OrElse lsNo.Contains(".") Then Return False
        For i As Integer = 0 To 7
            liP = (AscW(lsNo(i)) - 48) * liW(i)
            liSum += (liP \ 10) + (liP Mod 10)
        Next
        If liSum Mod 5 = 0 Then Return True
        Return (lsNo(6) = "7"c AndAlso (liSum + 1) Mod 5 = 0)
    End Function

    ''' <summary>Card brand from the card number prefix: VISA, MASTER, JCB, AMEX, CUP ("" unknown).</summary>
    Public Function GetCreditCardType(ByVal pvCardNo As Object) As String
        Dim lsNo As String = Replace(Replace(Trim(NzStr(pvCardNo)), "-", ""), " ", "")
        Dim li2 As Integer = CInt(Val(Left(lsNo, 2))), li4 As Integer = CInt(Val(Left(lsNo, 4)))
        If lsNo = "" Then Return ""
        If lsNo.StartsWith("4") Then Return "VISA"
        If (li2 >= 51 And li2 <= 55) Or (li4 >= 2221 And li4 <= 2720) Then Return "MASTER"
        If li2 = 34 Or li2 = 37 Then Return "AMEX"
        If li2 = 35 Then Return "JCB"
        If li2 = 62 Then Return "CUP"
        Return ""
    End Function

    ''' <summary>Rounds a discount amount like fmAP03.RoundDiscount, with the mode in arg 2:
    ''' for "#,##0" amounts "1" floors, "2" rounds any fraction up, else half up; for "General
    ''' Number" "1" floors to 0.1, "R" rounds to whole, else half up to 0.1.</summary>
    Public Function RoundDiscAmt(ByVal pdAmt As Decimal, ByVal psRoundType As String) As Decimal
        Dim ldAmt As Decimal = pdAmt
        If gAmtFmt = "#,##0" Then
            Select Case psRoundType
                Case "1" : ldAmt = Int(ldAmt)
                Case "2" : If Int(ldAmt) < ldAmt Then ldAmt = Int(ldAmt) + 1
                Case Else : ldAmt = CDec(Int(CDbl(ldAmt) + 0.5))
            End Select
        ElseIf UCase(gAmtFmt) = "GENERAL NUMBER" Then
            Select Case psRoundType
                Case "1" : ldAmt = Int(ldAmt * 10) / 10
                Case "R" : ldAmt = Int(CDbl(ldAmt) + 0.5)
                Case Else : ldAmt = Int(CDbl(ldAmt + 0.05) * 10) / 10
            End Select
        Else
            ldAmt = CDec(ValFS(FormatFS(ldAmt, gAmtFmt)))
        End If
        Return ldAmt
    End Function
#End Region

#Region "Colours"
    ''' <summary>
    ''' Colour of a code: "&amp;HBBGGRR" (VB/OLE colour), "#RRGGBB", a colour name, or an xxCODE
    ''' TSColor code whose Dscp holds one of these. pcDefault when empty or unknown. Arg 3 (True):
    ''' the code is a literal colour, no xxCODE look-up.
    ''' </summary>
    Public Function TranlateColor(ByVal psCode As Object, ByVal pcDefault As Color, Optional ByVal pbLiteral As Boolean = False) As Color
        Dim lsCode As String = Trim(NzStr(psCode)), lsDscp As String = "", lsRemark As String = ""
        Dim lc As Color
        On Error GoTo L1
        If lsCode = "" Then Return pcDefault
        If ColorOf(lsCode, lc) Then Return lc
        If Not pbLiteral AndAlso FitsDB.goFC IsNot Nothing Then
            If bmADODB.GetCodeDscp("TSColor", lsCode, lsDscp, lsRemark) Then
                If ColorOf(Trim(lsDscp), lc) Then Return lc
            End If
        End If
L1:
        Return pcDefault
    End Function

    ''' <summary>The same mapping as TranlateColor (the code uses both spellings).</summary>
    Public Function TransLateColor(ByVal psCode As Object, ByVal pcDefault As Color) As Color
        Return TranlateColor(psCode, pcDefault, False)
    End Function

    Private Function ColorOf(ByVal psCode As String, ByRef pcColor As Color) As Boolean
        Try
            If psCode.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then
                pcColor = ColorTranslator.FromOle(Convert.ToInt32(psCode.Substring(2).TrimEnd("&"c), 16))
                Return True
            End If
            If psCode.StartsWith("#") Then pcColor = ColorTranslator.FromHtml(psCode) : Return True
            If IsNumeric(psCode) Then pcColor = ColorTranslator.FromOle(CInt(psCode)) : Return True
            pcColor = Color.FromName(psCode)
            Return pcColor.IsKnownColor
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Gives a (round) table button its plain rectangular shape.</summary>
    Public Sub ButtonRectangle(ByVal poBtn As Button)
        If poBtn Is Nothing Then Exit Sub
        poBtn.Region = Nothing
        If TypeOf poBtn Is RoundButton Then CType(poBtn, RoundButton).Rectangle = True
        poBtn.FlatStyle = FlatStyle.Flat
        poBtn.Invalidate()
    End Sub
#End Region

#Region "Files and programs"
    ''' <summary>Appends the text as one line (CR LF) to the file (path through FSPath; folder
    ''' created). Arg 3: the encoding (Nothing = UTF-8 without BOM).</summary>
    Public Sub WriteText(ByVal psText As Object, ByVal psFile As String, Optional ByVal poEncoding As Encoding = Nothing)
        Dim lsFile As String = FSPath(psFile), lsDir As String
        Try
            lsDir = Path.GetDirectoryName(lsFile)
            If lsDir <> "" AndAlso Not Directory.Exists(lsDir) Then Directory.CreateDirectory(lsDir)
            File.AppendAllText(lsFile, NzStr(psText) & vbCrLf, If(poEncoding, New UTF8Encoding(False)))
        Catch ex As Exception
            WriteLog("WriteText " & psFile & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>Writes a recordset to a file: a "[psTitle]" line (when given), the field names and
    ''' the rows, tab-separated; appends. Returns the row count, -1 on error.</summary>
    Friend Function WriteRSText(ByVal poRS As FitsRS, ByVal psFile As String, ByVal psTitle As String) As Integer
        Dim lsFile As String = FSPath(psFile), loText As New StringBuilder, llCols As New List(Of String)
        Dim liRows As Integer = 0
        Try
            If psTitle <> "" Then loText.Append("[" & psTitle & "]" & vbCrLf)
            For i As Integer = 0 To poRS.FieldCount - 1
                llCols.Add(poRS.FieldName(i))
            Next
            loText.Append(String.Join(vbTab, llCols) & vbCrLf)
            Do Until poRS.EOF
                llCols.Clear()
                For i As Integer = 0 To poRS.FieldCount - 1
                    llCols.Add(Replace(Replace(Replace(NzStr(poRS(i)), vbTab, " "), vbCr, " "), vbLf, " "))
                Next
                loText.Append(String.Join(vbTab, llCols) & vbCrLf)
                liRows += 1
                poRS.MoveNext()
            Loop
            If Path.GetDirectoryName(lsFile) <> "" Then Directory.CreateDirectory(Path.GetDirectoryName(lsFile))
            File.AppendAllText(lsFile, loText.ToString, New UTF8Encoding(False))
            Return liRows
        Catch ex As Exception
            WriteLog("WriteRSText " & psFile & ": " & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>Opens a document, folder or web address with the system's handler; a .exe is
    ''' started through StartProg. Arg 2 (window style) has no use here.</summary>
    Public Sub StartDoc(ByVal psDoc As String, Optional ByVal piStyle As Integer = 1)
        Dim lsDoc As String = Trim(psDoc)
        Try
            If lsDoc.ToLowerInvariant.EndsWith(".exe") Then
                StartProg(lsDoc, "", 0)
                Exit Sub
            End If
            If Not lsDoc.Contains("://") Then lsDoc = FSPath(lsDoc)
            WriteLog("StartDoc: " & lsDoc)
            If Path.DirectorySeparatorChar = "/"c Then
                Process.Start(New ProcessStartInfo("xdg-open", """" & lsDoc & """") With {.UseShellExecute = False})
            Else
                Process.Start(New ProcessStartInfo(lsDoc) With {.UseShellExecute = True})
            End If
        Catch ex As Exception
            WriteLog("StartDoc " & psDoc & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>True when a process of that program (name or path, with or without .exe) runs; a
    ''' .exe run by mono is found through its command line.</summary>
    Public Function IsProcessRunning(ByVal psExe As String) As Boolean
        Dim lsName As String = Path.GetFileNameWithoutExtension(FSPath(Trim(psExe)))
        Try
            If lsName = "" Then Return False
            If Process.GetProcessesByName(lsName).Length > 0 Then Return True
            If Directory.Exists("/proc") Then
                For Each lsDir As String In Directory.GetDirectories("/proc")
                    Try
                        If Not IsNumeric(Path.GetFileName(lsDir)) Then Continue For
                        For Each lsArg As String In File.ReadAllText(lsDir & "/cmdline").Split(ChrW(0))
                            If String.Compare(Path.GetFileName(lsArg), lsName & ".exe", True) = 0 Then Return True
                        Next
                    Catch
                    End Try
                Next
            End If
        Catch ex As Exception
            WriteLog("IsProcessRunning " & psExe & ": " & ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>A printer is installed when its setting (the name of the device file in
    ''' bmMain.gPrintDir) is not empty.</summary>
    Public Function IsPrinterInstalled(ByVal psPrinter As Object) As Boolean
        Return Trim(NzStr(psPrinter)) <> ""
    End Function

    ''' <summary>
    ''' Writes the order file PO&lt;OrderNo&gt;.txt into psDir (created when missing) for the programs
    ''' that pick up orders: "[PO_H]" with the PO_H row and "[PO_I]" with its lines (RNo order), each
    ''' block field names then tab-separated values. False when the order does not exist.
    ''' </summary>
    Public Function GenPOFile(ByVal psDir As String, ByVal psOrderNo As String) As Boolean
        Dim lsFile As String, loRS As FitsRS
        On Error GoTo L1
        GenPOFile = False
        lsFile = AddBackslash(psDir) & "PO" & Trim(psOrderNo) & ".txt"
        loRS = ParamQuery(Nothing, "SELECT * FROM PO_H WHERE OrderNo = ?", Trim(psOrderNo))
        If loRS.EOF Then
            WriteLog("GenPOFile: " & _T("無訂單") & " " & psOrderNo)
            Exit Function
        End If
        If File.Exists(FSPath(lsFile)) Then File.Delete(FSPath(lsFile))
        If WriteRSText(loRS, lsFile, "PO_H") < 0 Then Exit Function
        loRS = ParamQuery(Nothing, "SELECT * FROM PO_I WHERE OrderNo = ? ORDER BY RNo", Trim(psOrderNo))
        If WriteRSText(loRS, lsFile, "PO_I") < 0 Then Exit Function
        GenPOFile = True
L0:
        Exit Function
L1:
        ErrorProc("GenPOFile")
        Resume L0
    End Function
#End Region

#Region "Tables, menu, codes"
    ''' <summary>
    ''' Next free sitting number (TblSeq) of a table: one more than the highest TblSeq of its open
    ''' orders (ORDERH, same TblName, OPDate NULL), 1 when it has none. The result is in arg 5.
    ''' Arg 1 is the business date key (gvNoByDate), kept for the log.
    ''' </summary>
    Public Function GetTblSeq(ByVal psDateKey As Object, ByVal psAreaNo As Object, ByVal psTblNo As Object, ByVal psTblName As Object, ByRef piSeq As Integer) As Boolean
        Dim loRS As FitsRS
        On Error GoTo L1
        GetTblSeq = False
        loRS = ParamQuery(Nothing, "SELECT COALESCE(MAX(TblSeq), 0) + 1 FROM ORDERH WHERE TblName = ? AND OPDate IS NULL", NzStr(psTblName))
        piSeq = CInt(ValFS(loRS(0)))
        If piSeq < 1 Then piSeq = 1
        GetTblSeq = True
L0:
        Exit Function
L1:
        ErrorProc("GetTblSeq:" & NzStr(psDateKey) & "/" & NzStr(psAreaNo) & "/" & NzStr(psTblNo) & "/" & NzStr(psTblName))
        Resume L0
    End Function

    ''' <summary>CtrlFlag and Remark of a menu item (MENUITEM by TypeNo and ItemName) into args 3 and 4;
    ''' both "" when there is no such item.</summary>
    Public Sub getItemInfo(ByVal piTypeNo As Object, ByVal psItemName As Object, ByRef psCtrlFlag As Object, ByRef psRemark As Object)
        Dim loRS As FitsRS
        On Error GoTo L1
        psCtrlFlag = ""
        psRemark = ""
        loRS = ParamQuery(Nothing, "SELECT CtrlFlag, Remark FROM MENUITEM WHERE TypeNo = ? AND ItemName = ?", CInt(ValFS(piTypeNo)), NzStr(psItemName))
        If Not loRS.EOF Then
            psCtrlFlag = NzStr(loRS(0))
            psRemark = NzStr(loRS(1))
        End If
L0:
        Exit Sub
L1:
        ErrorProc("getItemInfo")
        Resume L0
    End Sub

    ''' <summary>Captions of the pay buttons 1 to 4 (xxCODE PayType 1..4 through bmBK3.getMainPayType);
    ''' "" for an unused pay type.</summary>
    Public Sub getMainPayType2(ByRef psPayType1 As String, ByRef psPayType2 As String, ByRef psPayType3 As String, ByRef psPayType4 As String)
        bmBK3.getMainPayType(psPayType1, psPayType2, psPayType3, psPayType4)
    End Sub

    ''' <summary>Adds an xxCODE row (CodeType, Code, Dscp); when the code is taken the next free
    ''' number is used.</summary>
    Public Sub xxCodeAddNew(ByVal psCodeType As String, ByVal pvCode As Object, ByVal psDscp As String)
        Dim lsCode As String = Trim(NzStr(pvCode))
        On Error GoTo L1
        Do While Not ParamQuery(Nothing, "SELECT Code FROM xxCODE WHERE CodeType = ? AND Code = ?", psCodeType, lsCode).EOF
            lsCode = CStr(CLng(ValFS(lsCode)) + 1)
        Loop
        ParamExecute(Nothing, "INSERT INTO xxCODE (CodeType, Code, Dscp, Remark) VALUES (?, ?, ?, '')", psCodeType, lsCode, psDscp)
L0:
        Exit Sub
L1:
        ErrorProc("xxCodeAddNew")
        Resume L0
    End Sub

    ''' <summary>
    ''' Sums the day's bills (OCHECK, OPDate = arg 1, not voided 'X'; arg 2 a POSID, "" = all): check
    ''' amount, cash, card (PayAmt1), sign (PayAmt2), staff (PayAmt3), order amount, guests, other
    ''' (PayAmt4), discount, service and tax into the ByRef args 3 to 13.
    ''' </summary>
    Public Sub CalcDailySales(ByVal pvOPDate As Object, ByVal psPOSID As String,
                              ByRef pdCheckAmt As Decimal, ByRef pdCashAmt As Decimal, ByRef pdCardAmt As Decimal,
                              ByRef pdSignAmt As Decimal, ByRef pdPPayAmt As Decimal, ByRef pdOrderAmt As Decimal,
                              ByRef piCustTotal As Integer, ByRef pdOtherAmt As Decimal, ByRef pdDiscount As Decimal,
                              Optional ByRef pdService As Decimal = 0, Optional ByRef pdTax As Decimal = 0)
        Dim loRS As FitsRS, lsSQL As String
        On Error GoTo L1
        lsSQL = "SELECT SUM(CheckAmt), SUM(CashAmt), SUM(PayAmt1), SUM(PayAmt2), SUM(PayAmt3), SUM(OrderAmt)," &
            " SUM(CustTotal), SUM(PayAmt4), SUM(Discount), SUM(Service), SUM(Tax)" &
            " FROM OCHECK WHERE OPDate = ? AND COALESCE(DelMark, '') <> 'X'"
        If Trim(psPOSID) <> "" Then
            loRS = ParamQuery(Nothing, lsSQL & " AND POSID = ?", CVDate(pvOPDate), Trim(psPOSID))
        Else
            loRS = ParamQuery(Nothing, lsSQL, CVDate(pvOPDate))
        End If
        pdCheckAmt = CDec(ValFS(loRS(0)))
        pdCashAmt = CDec(ValFS(loRS(1)))
        pdCardAmt = CDec(ValFS(loRS(2)))
        pdSignAmt = CDec(ValFS(loRS(3)))
        pdPPayAmt = CDec(ValFS(loRS(4)))
        pdOrderAmt = CDec(ValFS(loRS(5)))
        piCustTotal = CInt(ValFS(loRS(6)))
        pdOtherAmt = CDec(ValFS(loRS(7)))
        pdDiscount = CDec(ValFS(loRS(8)))
        pdService = CDec(ValFS(loRS(9)))
        pdTax = CDec(ValFS(loRS(10)))
L0:
        Exit Sub
L1:
        ErrorProc("CalcDailySales")
        Resume L0
    End Sub

    ''' <summary>
    ''' Employee-meal item check (LANRAREL): asks for the logged-in user's password and compares its
    ''' IDCryptB form with gUserPwd. False when cancelled or wrong.
    ''' </summary>
    Public Function CheckLANRAREL_ITEM_PD() As Boolean
        Dim lvInput As Object = ""
        CheckLANRAREL_ITEM_PD = False
        If Not frmANumKey.EnterPWD(lvInput, "") Then Exit Function
        If gUserPwd = "" OrElse gUserPwd <> IDCryptB(lvInput) Then
            frmMsg.ShowMsg(_T("密碼檢查錯誤", ""), "", False)
            Exit Function
        End If
        CheckLANRAREL_ITEM_PD = True
    End Function
#End Region

#Region "Daily back-ups"
    ''' <summary>Menu back-up file: MENUTYPE, MENUITEM and MENUNOTE blocks (see WriteRSText) with a
    ''' "StoreID=.." first line; the file is replaced.</summary>
    Public Function DailyMenuBackup(ByVal psStoreID As String, ByVal psFile As String) As Boolean
        On Error GoTo L1
        DailyMenuBackup = False
        If File.Exists(FSPath(psFile)) Then File.Delete(FSPath(psFile))
        WriteText("StoreID=" & psStoreID, psFile)
        For Each lsTable As String In New String() {"MENUTYPE", "MENUITEM", "MENUNOTE"}
            If WriteRSText(FitsDB.goFC.Execute("SELECT * FROM " & lsTable & " ORDER BY RNo"), psFile, lsTable) < 0 Then Exit Function
        Next
        DailyMenuBackup = True
L0:
        Exit Function
L1:
        ErrorProc("DailyMenuBackup")
        Resume L0
    End Function

    ''' <summary>The day's transaction file (DD file): OCHECK, ORDERH, ORDERI, INVOICE and VCARDLOG
    ''' rows of the business date arg 1, one block each; the file is replaced.</summary>
    Public Function DailyTXNbackup(ByVal pvOPDate As Object, ByVal psFile As Object) As Boolean
        Dim lsFile As String = NzStr(psFile), ldDate As Date = CVDate(pvOPDate)
        On Error GoTo L1
        DailyTXNbackup = False
        If File.Exists(FSPath(lsFile)) Then File.Delete(FSPath(lsFile))
        WriteText("OPDate=" & Format(ldDate, "yyyy/MM/dd") & vbTab & "StoreID=" & gStoreID & vbTab & "POSID=" & gPOSID, lsFile)
        For Each lsTable As String In New String() {"OCHECK", "ORDERH", "ORDERI", "INVOICE"}
            If WriteRSText(ParamQuery(Nothing, "SELECT * FROM " & lsTable & " WHERE OPDate = ? ORDER BY RNo", ldDate), lsFile, lsTable) < 0 Then Exit Function
        Next
        If WriteRSText(ParamQuery(Nothing, "SELECT * FROM VCARDLOG WHERE TxnDate = ? ORDER BY RNo", ldDate), lsFile, "VCARDLOG") < 0 Then Exit Function
        DailyTXNbackup = True
L0:
        Exit Function
L1:
        ErrorProc("DailyTXNbackup")
        Resume L0
    End Function

    ''' <summary>Back-up of the login/menu settings (xxPARAM, xxCODE, xxUSER of goFC_IDMENU, else
    ''' goFC) into psDir\IDMENU_yyyyMMdd.TXT (folder created).</summary>
    Public Sub DailyIDMenuBackup(ByVal psDir As String)
        Dim lsFile As String, loConn As FitsConnection
        On Error GoTo L1
        loConn = If(FitsDB.goFC_IDMENU, FitsDB.goFC)
        Directory.CreateDirectory(FSPath(psDir))
        lsFile = AddBackslash(psDir) & "IDMENU_" & Format(Now, "yyyyMMdd") & ".TXT"
        If File.Exists(FSPath(lsFile)) Then File.Delete(FSPath(lsFile))
        For Each lsTable As String In New String() {"xxPARAM", "xxCODE", "xxUSER"}
            If loConn.TableExists(lsTable) Then WriteRSText(loConn.Execute("SELECT * FROM " & lsTable), lsFile, lsTable)
        Next
L0:
        Exit Sub
L1:
        ErrorProc("DailyIDMenuBackup")
        Resume L0
    End Sub

    ''' <summary>Writes the program's registry settings (AP7, BK3, BK35, ID_KIT sections the code
    ''' uses) to a file: "[App\Section]" lines then Key=Value lines. False on error.</summary>
    Public Function GetCurrentKeyToFile(ByVal psFile As Object) As Boolean
        Dim loText As New StringBuilder, lsKeys(,) As String
        Dim lsSections() As String = {"AP7\WS", "AP7\KP", "AP7\IP", "AP7\Weight", "AP7\AP03", "BK3\IP", "BK3\ICCard",
            "BK3\UCARD", "BK3\BK0209", "BK35\UDongle", "BK35\Path", "ID_KIT\ADOCntStr"}
        Try
            For Each lsSec As String In lsSections
                loText.Append("[" & lsSec & "]" & vbCrLf)
                lsKeys = GetAllSettings(lsSec.Split("\"c)(0), lsSec.Split("\"c)(1))
                If lsKeys IsNot Nothing Then
                    For i As Integer = 0 To lsKeys.GetUpperBound(0)
                        loText.Append(lsKeys(i, 0) & "=" & lsKeys(i, 1) & vbCrLf)
                    Next
                End If
            Next
            Directory.CreateDirectory(Path.GetDirectoryName(FSPath(NzStr(psFile))))
            File.WriteAllText(FSPath(NzStr(psFile)), loText.ToString, New UTF8Encoding(False))
            Return True
        Catch ex As Exception
            WriteLog("GetCurrentKeyToFile: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

End Module
