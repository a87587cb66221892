Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' The POS globals and POS helpers of the framework: main pay types, price captions, table group,
''' amount rounding and the temp file of a voided check that is reopened (作廢重開).
''' </summary>
Public Module bmBK3

    Public gOPDate As String = ""
    Public gPOSID As String = ""
    Public gStoreID As String = ""
    Public gsBatchKey As String = ""
    Public gsInputCustCount As String = ""
    Public gsTableService As String = ""
    Public gvCalcCashDrawerAmt As String = ""
    Public gvCDPort As String = ""
    Public gvCDType As String = ""
    Public gvCustApp As String = ""
    Public gvCustCheckType As String = ""
    Public gvICType As String = ""
    Public gvInputCustCheck As String = ""
    Public gvInvE As String = ""
    Public gvNoByDate As String = ""

    ''' <summary>Column count of fgTmp, the order grid of fmAP03 (ListNo .. PromoFlag).</summary>
    Private Const FGTMP_COLS As Integer = 25

    ''' <summary>
    ''' Fills the globals of bmBase/bmBK3/bmSVC that nothing in the code sets. Called by Sub Main
    ''' after goFC is open and gPOSID/gStoreID are read from the settings. A global already set
    ''' (e.g. gvCDType/gvCDPort by Sub Main) is kept. xxPARAM names: OPDate, TableService, CustApp,
    ''' CustCheckType, ICType, BatchKey, InputCustCount, InputCustCheck, InvE, CalcCashDrawerAmt,
    ''' SVCTYPE, CustName, CorpName, AmtFmt; registry AP7\WS: CDType, CDPort. For InvE, InputCustCount,
    ''' ICType, BatchKey and SVCTYPE (on when not empty) the value N counts as empty.
    ''' </summary>
    Public Sub InitGlobals()
        gOPDate = ParamOr("OPDate", gOPDate, Format(Now, "yyyy/MM/dd"))
        gvNoByDate = FormatFS(gOPDate, "yyyyMMdd")
        gsTableService = UCase(ParamOr("TableService", gsTableService, "N"))
        gvCustApp = UCase(ParamOr("CustApp", gvCustApp, ""))
        gvCustCheckType = UCase(ParamOr("CustCheckType", gvCustCheckType, ""))
        gvICType = NoFlag(ParamOr("ICType", gvICType, ""))
        gsBatchKey = NoFlag(ParamOr("BatchKey", gsBatchKey, ""))
        gsInputCustCount = NoFlag(UCase(ParamOr("InputCustCount", gsInputCustCount, "")))
        gvInputCustCheck = UCase(ParamOr("InputCustCheck", gvInputCustCheck, ""))
        gvInvE = NoFlag(UCase(ParamOr("InvE", gvInvE, "")))
        gvCalcCashDrawerAmt = ParamOr("CalcCashDrawerAmt", gvCalcCashDrawerAmt, "")
        bmSVC.gvSVCTYPE = NoFlag(UCase(ParamOr("SVCTYPE", bmSVC.gvSVCTYPE, "")))
        gCustName = ParamOr("CustName", gCustName, "")
        gCorpName = ParamOr("CorpName", gCorpName, "")
        gAmtFmt = ParamOr("AmtFmt", "", gAmtFmt)
        If gvCDType = "" Then gvCDType = UCase(GetSetting("AP7", "WS", "CDType", ""))
        If gvCDPort = "" Then gvCDPort = GetSetting("AP7", "WS", "CDPort", "")
    End Sub

    ''' <summary>"N" as "": these globals mean "on" whenever they are not empty.</summary>
    Private Function NoFlag(ByVal psValue As String) As String
        If UCase(psValue) = "N" Then Return ""
        Return psValue
    End Function

    ''' <summary>psCurrent when set, else the xxPARAM value when it exists, else psDefault.</summary>
    Private Function ParamOr(ByVal psParamID As String, ByVal psCurrent As String, ByVal psDefault As String) As String
        Dim lsValue As String = ""
        If psCurrent <> "" Then Return psCurrent
        If FitsDB.goFC IsNot Nothing AndAlso FitsDB.goFC.GetParamValue(psParamID, lsValue) Then
            If Trim(lsValue) <> "" Then Return Trim(lsValue)
        End If
        Return psDefault
    End Function

    ''' <summary>Descriptions of the main pay types 1 to 4 (xxCODE PayType codes "1".."4",
    ''' remark not "X"), the captions of OCHECK.PayAmt1..PayAmt4; "" for a code not set. False
    ''' when none is set.</summary>
    Public Function getMainPayType(ByRef psPayType1 As String, ByRef psPayType2 As String, ByRef psPayType3 As String, ByRef psPayType4 As String) As Boolean
        Dim lsDscp(4) As String
        Dim loRS As FitsRS
        On Error GoTo L1
        loRS = ParamQuery(Nothing, "SELECT Code, Dscp FROM xxCODE WHERE CodeType = 'PayType'" &
            " AND Code IN ('1', '2', '3', '4') AND COALESCE(Remark, '') <> 'X'")
        Do Until loRS.EOF
            lsDscp(CInt(Trim(NzStr(loRS(0))))) = NzStr(loRS(1))
            loRS.MoveNext()
        Loop
        psPayType1 = lsDscp(1) & ""
        psPayType2 = lsDscp(2) & ""
        psPayType3 = lsDscp(3) & ""
        psPayType4 = lsDscp(4) & ""
        getMainPayType = (psPayType1 & psPayType2 & psPayType3 & psPayType4) <> ""
L0:
        Exit Function
L1:
        ErrorProc("getMainPayType")
        Resume L0
    End Function

    ''' <summary>Caption of price 1/2/3 (arg 2) of a menu type: MENUTYPE.Price1Cap..Price3Cap.</summary>
    Public Function getPriceCap(ByVal piTypeNo As Object, ByVal psPriceType As String) As String
        Dim loRS As FitsRS
        On Error GoTo L1
        getPriceCap = ""
        Select Case Trim(psPriceType)
            Case "1", "2", "3"
            Case Else
                Exit Function
        End Select
        loRS = ParamQuery(Nothing, "SELECT Price" & Trim(psPriceType) & "Cap FROM MENUTYPE WHERE TypeNo = ?", CInt(ValFS(piTypeNo)))
        If Not loRS.EOF Then getPriceCap = NzStr(loRS(0))
L0:
        Exit Function
L1:
        ErrorProc("getPriceCap")
        Resume L0
    End Function

    ''' <summary>Group (組別) of a table: 外帶, 外送 (also 來電 phone orders), 平台 or 內用, from the
    ''' start of the table name, else from the start of its area name (TBLAREA.AreaName), else 內用.</summary>
    Public Function SetTblGroup(ByVal psTblName As String, ByVal psAreaNo As String) As String
        Dim lsGroup As String
        On Error GoTo L1
        SetTblGroup = _T("內用")
        lsGroup = TblGroupOf(psTblName)
        If lsGroup = "" AndAlso ValFS(psAreaNo) > 0 Then
            Dim loRS As FitsRS = ParamQuery(Nothing, "SELECT AreaName FROM TBLAREA WHERE AreaNo = ?", CInt(ValFS(psAreaNo)))
            If Not loRS.EOF Then lsGroup = TblGroupOf(NzStr(loRS(0)))
        End If
        If lsGroup <> "" Then SetTblGroup = lsGroup
L0:
        Exit Function
L1:
        ErrorSave("SetTblGroup")
        Resume L0
    End Function

    Private Function TblGroupOf(ByVal psName As String) As String
        Select Case LeftFS(psName, 2)
            Case _T("外帶") : Return _T("外帶")
            Case _T("外送"), _T("來電") : Return _T("外送")
            Case _T("平台") : Return _T("平台")
            Case _T("內用") : Return _T("內用")
        End Select
        Return ""
    End Function

    ''' <summary>An amount rounded to 2 decimals (half away from zero), removing the float error
    ''' of summed prices.</summary>
    Public Function TrimAmtFS(ByVal pvAmt As Object) As Decimal
        Return Math.Round(CDec(ValFS(pvAmt)), 2, MidpointRounding.AwayFromZero)
    End Function

#Region "TxnTmp file (作廢重開)"
    ''' <summary>App.Path\TxnTmp_&lt;POSID&gt;.txt, the file fmAP03 checks after the save.</summary>
    Private Function TxnTmpFile() As String
        Return FSPath(App.Path & "\TxnTmp_" & gPOSID & ".txt")
    End Function

    ''' <summary>
    ''' Saves the order lines of a check that is being voided to reopen it (作廢重開): the ORDERI
    ''' lines of RefCheckNo = arg 2 (quantity >= 0, not ItemType S3, in RNo order, the quantity less
    ''' any deleted quantity), with their menu data, one line each in the column order of fgTmp.
    ''' File: App.Path\TxnTmp_POSID.txt, UTF-8; line 1 "OPDate=..", line 2 "CheckNo=..", then the
    ''' tab-separated item lines. False when the check has no lines or the file cannot be written.
    ''' </summary>
    Public Function TxnTmpFileSave(ByVal psOPDate As Object, ByVal psCheckNo As Object) As Boolean
        Dim loRS As FitsRS
        Dim loText As New StringBuilder
        Dim lvCol(FGTMP_COLS - 1) As String
        Dim ldQty As Decimal, ldAmt As Decimal, ldPrice As Decimal, ldDel As Decimal
        Dim liLine As Integer = 0
        On Error GoTo L1
        TxnTmpFileSave = False

        loRS = ParamQuery(Nothing, "SELECT o.ItemName, o.PriceCap, o.Qty, o.Amt, o.Price, o.PriceType, o.ItemType," &
            " o.TypeNo, o.RefKPtype, o.Remark, o.DelMark, o.ItemCode, o.ServType, o.StoreID," &
            " m.Remark, m.CtrlFlag, m.Price1, m.Price2, m.Price3, t.Price1Cap, t.Price2Cap, t.Price3Cap" &
            " FROM ORDERI o LEFT JOIN MENUITEM m ON m.TypeNo = o.TypeNo AND m.ItemName = o.ItemName" &
            " LEFT JOIN MENUTYPE t ON t.TypeNo = o.TypeNo" &
            " WHERE o.RefCheckNo = ? AND o.Qty >= 0 AND COALESCE(o.ItemType, '') <> 'S3'" &
            " ORDER BY o.RNo", NzStr(psCheckNo))
        If loRS.EOF Then
            WriteLog("TxnTmpFileSave: " & _T("沒有點單資料") & " " & NzStr(psCheckNo))
            Exit Function
        End If

        loText.Append("OPDate=" & NzStr(psOPDate) & vbCrLf)
        loText.Append("CheckNo=" & NzStr(psCheckNo) & vbCrLf)
        Do Until loRS.EOF
            ldQty = CDec(ValFS(loRS(2)))
            ldAmt = CDec(ValFS(loRS(3)))
            ldPrice = CDec(ValFS(loRS(4)))
            ldDel = CDec(ValFS(loRS(10)))
            ' A deleted quantity (DelMark) is taken off, as the order grid shows it.
            If ldDel > 0 Then
                ldQty = ldQty - ldDel
                If ldQty < 0 Then ldQty = 0
                If Not (ldPrice <> 0 And ldAmt = 0) Then ldAmt = ldQty * ldPrice
            End If
            If ldQty = 0 And ldAmt = 0 And ldPrice <> 0 Then loRS.MoveNext() : Continue Do
            liLine = liLine + 1
            lvCol(0) = liLine                   'ListNo
            lvCol(1) = NzStr(loRS(0))          'ItemName
            lvCol(2) = NzStr(loRS(1))          'PriceCap
            lvCol(3) = ldQty                    'Qty
            lvCol(4) = ldAmt                    'Amt
            lvCol(5) = ldPrice                  'Price
            lvCol(6) = NzStr(loRS(5))          'PriceType
            lvCol(7) = NzStr(loRS(6))          'ItemType
            lvCol(8) = NzStr(loRS(7))          'TypeNo
            lvCol(9) = NzStr(loRS(8))          'KPType
            lvCol(10) = NzStr(loRS(9))         'ItemNote
            lvCol(11) = "0"                     'DelMark
            lvCol(12) = NzStr(loRS(14))        'menu Remark
            lvCol(13) = ""                      'AvailQty
            lvCol(14) = NzStr(loRS(11))        'ItemCode
            ' set and add-on lines keep their control flag in StoreID (as DispOrderI reads them)
            Select Case lvCol(7)
                Case "S2", "S3", "SX" : lvCol(15) = NzStr(loRS(13))
                Case Else : lvCol(15) = NzStr(loRS(15))
            End Select
            lvCol(16) = NzStr(loRS(16))        'Price1
            lvCol(17) = NzStr(loRS(17))        'Price2
            lvCol(18) = NzStr(loRS(18))        'Price3
            lvCol(19) = NzStr(loRS(19))        'Price1Cap
            lvCol(20) = NzStr(loRS(20))        'Price2Cap
            lvCol(21) = NzStr(loRS(21))        'Price3Cap
            lvCol(22) = NzStr(loRS(12))        'ServType
            lvCol(23) = "0"                     'RNo: a new, unsent line
            lvCol(24) = ""                      'PromoFlag
            For i As Integer = 0 To FGTMP_COLS - 1
                lvCol(i) = Replace(Replace(Replace(lvCol(i), vbTab, " "), vbCr, " "), vbLf, " ")
            Next
            loText.Append(String.Join(vbTab, lvCol) & vbCrLf)
            loRS.MoveNext()
        Loop

        File.WriteAllText(TxnTmpFile(), loText.ToString, New UTF8Encoding(False))
        WriteLog("TxnTmpFileSave " & NzStr(psCheckNo) & ": " & liLine & " lines")
        TxnTmpFileSave = True
L0:
        Exit Function
L1:
        ErrorProc("TxnTmpFileSave")
        Resume L0
    End Function

    ''' <summary>Loads the lines saved by TxnTmpFileSave into the order grid (after its header
    ''' row), as new unsent lines.</summary>
    Public Sub TxnTmpFileLoad(ByVal poGrid As C1FlexGridClassic)
        Dim lsFile As String = TxnTmpFile()
        Dim lsCols() As String
        On Error GoTo L1
        If Not File.Exists(lsFile) Then
            WriteLog("TxnTmpFileLoad: " & _T("找不到暫存檔:") & lsFile)
            Exit Sub
        End If
        poGrid.Rows = 1
        For Each lsLine As String In File.ReadAllLines(lsFile, Encoding.UTF8)
            If lsLine.StartsWith("OPDate=") Or lsLine.StartsWith("CheckNo=") Or lsLine.Trim = "" Then Continue For
            lsCols = lsLine.Split(CChar(vbTab))
            If poGrid.Cols < lsCols.Length Then poGrid.Cols = lsCols.Length
            poGrid.Rows = poGrid.Rows + 1
            For i As Integer = 0 To lsCols.Length - 1
                poGrid(poGrid.Rows - 1, i) = lsCols(i)
            Next
        Next
        poGrid.Tag = 0
        WriteLog("TxnTmpFileLoad: " & poGrid.Rows - 1 & " lines")
L0:
        Exit Sub
L1:
        ErrorProc("TxnTmpFileLoad")
        Resume L0
    End Sub
#End Region

End Module
