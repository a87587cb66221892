' Runs the automatic end-of-day close for the operating date held in gOPDate. It backs up the
' menu, moves the stored OPDate parameter to the next day, and stamps still-open order, check and
' invoice rows with the closing date. It then resets table state and writes the daily sales,
' customer, attendance and log text files into the DAT folder beside App.Path, copying most of
' them to a backup folder. Most steps are switched by GetParamValue flags, which are uppercased
' when found and treated as N when missing. When BKsendBHQ is Y, the produced files are uploaded
' over one FTP session and each is deleted locally after a successful upload.
Imports ADODB
Imports C1.Win.C1FlexGrid
Partial Public Class fmAP03
    Inherits Form

    ''' <summary>
    ''' Takes no arguments and reads everything from globals (gOPDate, gStoreID, gUserID, gPOSID)
    ''' and parameters. The order matters: ld2 is derived from ld before the OPDate parameter moves,
    ''' and every stamping UPDATE uses ld, so the closed rows keep the day being closed while the
    ''' system already points at the next day.
    ''' </summary>
    Public Sub AutoDailyClose()
        On Error GoTo ErrHandler
        Dim lsMsg As String = ""
        Dim lsSQL As String
        Dim lsSendHQ As String, lsSendHQEXE As String
        Dim ls0 As String, ls1 As String
        Dim ld As Object
        Dim TMENu As String = ""
        Dim lsNoClear As String
        lsNoClear = ""
        ' A False return from GetParamValue means the parameter is absent, so N is used; a found
        ' value is uppercased so y and Y both count. Every switch below follows this pattern.
        If Not goFC.GetParamValue("DailyNoClear", lsNoClear) Then
            lsNoClear = "N"
        Else
            lsNoClear = UCase(lsNoClear)
        End If
        ld = gOPDate
        ' With no operating date there is no day to close, so the user is told and nothing in the
        ' database or on disk is touched.
        If ld = "" Then
            lsMsg = _T("營業日期未設定")
            frmMsg.ShowMsg(lsMsg)
            Exit Sub
        End If
        Dim lsDDCust As String
        Dim lsPromoAutoShift As String

        lsSendHQ = ""
        If Not goFC.GetParamValue("BKsendBHQ", lsSendHQ) Then
            lsSendHQ = "N"
        Else
            lsSendHQ = UCase(lsSendHQ)
        End If

        Dim lsBackupPath As String
        ' The default backup folder is replaced by BakPath when that parameter exists.
        lsBackupPath = "C:\BK35_SD"
        If Not goFC.GetParamValue("BakPath", lsBackupPath) Then lsBackupPath = "C:\BK35_SD"
        lsMsg = "" & ld & _T("自動日結作業")

        WriteAPLog(App.EXEName, _T("自動日結作業開始"), lsMsg)
        lsMsg = gPOSID & ":" & ld & _T("自動日結作業")
        WriteLog(lsMsg)

        TMENu = ""
        ' Folder creation errors are ignored here; the second DirExists check catches a BakPath
        ' that could not be created and falls back to the default folder.
        On Error Resume Next
        If Not DirExists(lsBackupPath) Then MkDir(lsBackupPath)
        If Not DirExists(lsBackupPath) Then
            lsBackupPath = "C:\BK35_SD"
            MkDir(lsBackupPath)
        End If

        On Error GoTo ErrHandler
        ' With HQ sending on, the menu export goes to DAT so the FTP step at the end can upload it
        ' as DDMenu_<store>.TXT. Otherwise it is written straight into the backup folder. Any
        ' earlier copy is deleted first so DailyMenuBackup starts with no existing file.
        If lsSendHQ = "Y" Then
            TMENu = App.Path & "\..\DAT\DDMenu_" & gStoreID & ".TXT"
            If FileExists(TMENu) Then
                On Error Resume Next
                System.IO.File.Delete(TMENu)
                On Error GoTo ErrHandler
            End If
            If DailyMenuBackup(gStoreID, TMENu) = False Then
                lsMsg = "產生Menu回傳檔錯誤:" & TMENu
                WriteLog(lsMsg)
            Else
                lsMsg = "產生Menu回傳檔OK:" & TMENu
                WriteLog(lsMsg)
            End If
            lsMsg = "Menu回傳檔:" & TMENu
            WriteAPLog(App.EXEName, _T("日結作業"), lsMsg)
            Call DisplblMsg(lblMsg, lsMsg)
        Else
            If DirExists(lsBackupPath) Then
                TMENu = lsBackupPath & "\DDMenu_" & gStoreID & ".TXT"
                If FileExists(TMENu) Then
                    On Error Resume Next
                    Kill(TMENu)
                    On Error GoTo ErrHandler
                End If
                DailyMenuBackup(gStoreID, TMENu)
                lsMsg = _T("Menu自動備份:") & TMENu
                WriteAPLog(App.EXEName, _T("日結作業"), lsMsg)
            End If
        End If

        ' Lets the form process pending window messages, such as repainting lblMsg, before the
        ' long database work starts.
        DoEvents()

        Dim lbDone0 As Object = False
        ' ld2 is the next operating day, one calendar day after ld, so day 31 of a month becomes
        ' day 1 of the next. It is then formatted for gCalendar before being stored.
        Dim ld2 As Object = DateAdd(DateInterval.Day, 1, CVDate(ld))
        lsMsg = ""
        ld2 = FormatFS(ld2, gCalendar)

        ' Moves the stored OPDate parameter to ld2 and records gUserID in Remark. Postgres
        ' compares upper(ParamID) so the match does not depend on the column's case; other
        ' databases compare the literal.
        lsSQL = "UPDATE xxPARAM "
        lsSQL = lsSQL & " SET ParamValue = " & QuotStr(ld2)
        lsSQL = lsSQL & " , Remark = " & QuotStr(gUserID)
        lsSQL = lsSQL & " , UpdDate = " & gGetDate
        If goFC.Dscp = DBType.Postgres Then
            lsSQL = lsSQL & " WHERE upper(ParamID) = 'OPDATE' "
        Else
            lsSQL = lsSQL & " WHERE ParamID = 'OPDate' "
        End If
        goFC.Execute(lsSQL, vRecAffected)

        lsMsg = gPOSID & ":" & _T("自動日結") & ".10"
        WriteLog(lsMsg)

        '-- 產生銷售資料檔
        '-- 檔名: DD營業日_門市店號.TXT
        Dim lsDDFile As Object, lcPP As String, lsFN As Object
        Dim lcDate As Object
        lcDate = CVDate(ld)
        ' The sales file name is DD, then the closing date as yyyyMMdd, then _store, in DAT. A
        ' file left by an earlier close of the same day is deleted so DailyTXNbackup writes a
        ' fresh one.
        lsFN = "DD" & FormatFS(lcDate, "yyyyMMdd")
        lsDDFile = lsFN & "_" & gStoreID & ".TXT"
        lsDDFile = App.Path & "\..\DAT\" & lsDDFile
        If FileExists(lsDDFile) Then
            Kill(lsDDFile)
            DoEvents()
        End If

        ' 更新臨櫃 ORDERH
        lsSQL = "UPDATE ORDERH SET OrderAmt = 0, CustTotal = 0"
        ' Open orders (OPDate NULL, empty CheckNo) on tables whose names start with any of the
        ' three prefixes are zeroed, not deleted, and tagged in Remark. They therefore close with
        ' no sales value. The same prefix filter is repeated for ORDERI and TBLINFO below.
        lsSQL = lsSQL & " , CustCount01 = 0, CustCount02 = 0, CustCount03 = 0, CustCount04 = 0 "
        lsSQL = lsSQL & " , Remark = " & QuotStr(_T("作廢(S)"))
        lsSQL = lsSQL & " , UserID = " & QuotStr(gUserID)
        lsSQL = lsSQL & " , BillTime = " & QuotStr(Format(Now, "HH:mm"))
        lsSQL = lsSQL & " , UpdDate = " & gGetDate
        lsSQL = lsSQL & " Where OPDate is NULL "
        lsSQL = lsSQL & "   and ( TblName like " & QuotStr(_T("測試") & "%")
        lsSQL = lsSQL & "   or TblName like " & QuotStr(_T("試單") & "%")
        lsSQL = lsSQL & "   or TblName like " & QuotStr(_T("離場") & "%") & " ) "
        lsSQL = lsSQL & "    AND CheckNo = '' "
        goFC.Execute(lsSQL, 0)


        ' 更新臨櫃 ORDERI
        lsSQL = "UPDATE ORDERI SET Remark = Qty , Amt = 0 ,  Qty = 0 "
        ' Remark is assigned before Qty in the SET list, so it receives each item's quantity
        ' before Qty and Amt are set to zero.
        lsSQL = lsSQL & " , UpdDate = " & gGetDate
        lsSQL = lsSQL & " Where OPDate is NULL "
        lsSQL = lsSQL & "   and ( TblName like " & QuotStr(_T("測試") & "%")
        lsSQL = lsSQL & "   or TblName like " & QuotStr(_T("試單") & "%")
        lsSQL = lsSQL & "   or TblName like " & QuotStr(_T("離場") & "%") & " ) "
        lsSQL = lsSQL & "    AND RefCheckNo = '' "
        goFC.Execute(lsSQL, 0)

        ' Clears the sequence counter only on the prefixed tables, matching the orders voided
        ' above.
        lsSQL = " Update TBLINFO Set SeqCount = 0 "
        lsSQL = lsSQL & " Where SeqCount <> 0 "
        lsSQL = lsSQL & "   and ( TblName like " & QuotStr(_T("測試") & "%")
        lsSQL = lsSQL & "   or TblName like " & QuotStr(_T("試單") & "%")
        lsSQL = lsSQL & "   or TblName like " & QuotStr(_T("離場") & "%") & " ) "
        goFC.Execute(lsSQL, vRecAffected)

        ' UPDATE ORDERH
        lsSQL = "UPDATE ORDERH "
        ' Every row still without OPDate in ORDERH, ORDERI, OCHECK and INVOICE is stamped with the
        ' closing date ld, not ld2. This assigns the day's transactions to the closed day. It runs
        ' after the voiding, so the zeroed prefixed orders are stamped too.
        lsSQL = lsSQL & " SET OPDate = " & QuotStr(ld)
        lsSQL = lsSQL & " WHERE OPDate is NULL "
        goFC.Execute(lsSQL, vRecAffected)

        ' UPDATE ORDERi
        lsSQL = "UPDATE ORDERI "
        lsSQL = lsSQL & " SET OPDate = " & QuotStr(ld)
        lsSQL = lsSQL & " WHERE OPDate is NULL "
        goFC.Execute(lsSQL, vRecAffected)

        ' UPDATE OCHECK
        lsSQL = "UPDATE OCHECK "
        lsSQL = lsSQL & " SET OPDate = " & QuotStr(ld)
        lsSQL = lsSQL & " WHERE OPDate is NULL "
        goFC.Execute(lsSQL, vRecAffected)

        ' UPDATE INVOICE
        lsSQL = "UPDATE INVOICE "
        lsSQL = lsSQL & " SET OPDate = " & QuotStr(ld)
        lsSQL = lsSQL & " WHERE OPDate is NULL "
        goFC.Execute(lsSQL, vRecAffected)

        'Update TBLINFO
        lsSQL = "UPDATE TBLINFO "
        ' Resets each table's sequence counter and clears every Remark except the X marker, so
        ' tables start the new day without leftover state.
        lsSQL = lsSQL & " SET SeqCount = 0 "
        lsSQL = lsSQL & " Where SeqCount > 0 "
        goFC.Execute(lsSQL, vRecAffected)

        lsSQL = "UPDATE TBLINFO "
        lsSQL = lsSQL & " SET Remark = '' "
        lsSQL = lsSQL & " WHERE Remark <> 'X' "
        goFC.Execute(lsSQL, vRecAffected)

        ' Status is cleared on every table, and any error from this statement is ignored.
        On Error Resume Next
        lsSQL = "UPDATE TBLINFO "
        lsSQL = lsSQL & " SET Status = '' "
        goFC.Execute(lsSQL, vRecAffected)
        On Error GoTo ErrHandler

        lsDDCust = ""
        ' A failed WriteM_Check for ld is shown to the user and logged, and the close continues.
        If Not WriteM_Check(ld, lsDDCust) Then
            lsMsg = _T("寫入日結檔失敗.")
            frmMsg.ShowMsg(lsMsg)
            WriteAPLog(App.EXEName, _T("日結作業"), lsMsg)
        End If

        lsPromoAutoShift = ""
        If Not goFC.GetParamValue("DailyAutoShift", lsPromoAutoShift) Then
            lsPromoAutoShift = "N"
        Else
            lsPromoAutoShift = UCase(lsPromoAutoShift)
        End If

        Dim lsResetKPType As String = ""
        If Not goFC.GetParamValue("DailyResetKPType", lsResetKPType) Then
            lsResetKPType = "N"
        Else
            lsResetKPType = UCase(lsResetKPType)
        End If
        ' When DailyResetKPType is Y, items whose KPType starts with a dash lose that first
        ' character. SQLite's SubStr(x, 2) keeps the rest of the string; other databases keep up
        ' to 4 characters from position 2, so -ABC becomes ABC in both.
        If lsResetKPType = "Y" Then
            If goFC.Dscp = DBType.SQLite Then
                lsSQL = "Update MenuItem Set KPType = SubStr(KPType, 2) Where KPType like '-%' "
            Else
                lsSQL = "Update MenuItem Set KPType = SubString(KPType, 2, 4) Where KPType like '-%' "
            End If
            goFC.Execute(lsSQL)
        End If

        Dim lsDoNotGenDDFile As String = ""
        ' DoNotGenDDFile only skips the copy to the backup folder: DailyTXNbackup still writes the
        ' DD file in DAT, and the HQ upload still sends it.
        If Not GetParamValue("DoNotGenDDFile", lsDoNotGenDDFile) Then
            lsDoNotGenDDFile = "N"
        Else
            lsDoNotGenDDFile = UCase(lsDoNotGenDDFile)
        End If

        '-----產生銷售資料檔
        If Not DailyTXNbackup(ld, lsDDFile) Then
            lsMsg = _T("產生日交易資料文字檔失敗")
            WriteLog(lsMsg)
        Else
            If lsDoNotGenDDFile = "Y" Then
                '-------- 不用產生DD檔時 OKKKKKKKKK
            Else
                ' If the backup folder has vanished, it is recreated; when that fails, the default
                ' folder is created and used for this copy and for every later backup step.
                If DirExists(lsBackupPath) Then
                    FileCopy(lsDDFile, lsBackupPath & "\DD" & FormatFS(lcDate, "yyyyMMdd") & "_" & gStoreID & ".TXT")
                Else
                    On Error Resume Next
                    MkDir(lsBackupPath)
                    If Err.Number Then
                        lsBackupPath = "C:\BK35_SD"
                        MkDir(lsBackupPath)
                    End If
                    On Error GoTo ErrHandler
                    FileCopy(lsDDFile, lsBackupPath & "\DD" & FormatFS(lcDate, "yyyyMMdd") & "_" & gStoreID & ".TXT")
                End If
            End If
        End If

        ' The production order export runs only on databases that have a PO_H table.
        If CBool(goFC.TableExists("PO_H")) Then
            genProdOrder(ld, lsBackupPath)
        End If

        ' The electronic invoice backup runs only when gvUseInvE is Y; its failure is logged and
        ' does not stop the close.
        If gvUseInvE = "Y" Then
            If Not DailyInvEBakup(ld, lsBackupPath) Then
                WriteLog("DailyInvEBackup發生錯誤")
            Else
                WriteLog("DailyInvEBackup.")
            End If
        End If

        lsMsg = _T("營業日:") & ld
        WriteAPLog(App.EXEName, _T("自動日結作業完成"), lsMsg)
        WriteLog(_T("自動日結作業完成") & ":" & lsMsg)

        lsMsg = _T("營業日從") & ld & _T("改設為") & ld2
        WriteAPLog(App.EXEName, _T("自動設定營業日"), lsMsg)

        Dim lii0 As Integer, lii1 As Integer
        lii0 = 0 : lii1 = 0
        ' The promotion file for the new day is PP plus ld2 as yyyyMMdd, in DAT. If present,
        ' promol2 is emptied and reloaded from it. After a successful load it is renamed to the
        ' _OK name, replacing an older _OK file, so a later close does not load it again. On a
        ' load failure the file keeps its name.
        lcPP = App.Path & "\..\DAT\PP"
        lsFN = lcPP & FormatFS(ld2, "yyyyMMdd") & ".TXT"
        If FileExists(lsFN) Then
            lsSQL = "delete from promol2 "
            goFC.Execute(lsSQL, 0)
            If Not goFC.LoadText(lsFN, "PromoL2", lii0, lii1) Then
                lsMsg = _T("促銷檔處理錯誤:") & vbCrLf
                lsMsg = lsMsg & _T("檔名:") & " " & lsFN
                frmMsg.ShowMsg(lsMsg)
            Else
                lsMsg = _T("已載入促銷檔:")
                lsMsg = lsMsg & _T("檔名:") & lsFN
                frmMsg.ShowMsg(lsMsg)
                Dim lsPP As String
                lsPP = "" & App.Path & "\..\DAT\" & "PP"
                ls0 = "" & lsPP & FormatFS(ld2, "yyyyMMdd") & "_OK.TXT"
                If FileExists(ls0) Then Kill(ls0)
                Rename(lsFN, ls0)
            End If
        End If

        ' 產生客戶資料檔
        Dim lsDDCustFile As Object, lsAppendDate
        ls1 = App.Path & "\..\DAT\" & "DDCD"

        ' The customer file is DDCD plus ld as yyMMdd plus _store, in DAT.
        lsFN = FormatFS(ld, "yyMMdd")
        lsDDCustFile = ls1 & lsFN & "_" & gStoreID & ".TXT"

        ' The registry value holds the date of the last successful customer export. When it is
        ' empty or not a valid date, the cutoff becomes the closing date if CUST has rows. If CUST is
        ' empty, the cutoff is empty and the export is skipped.
        lsAppendDate = GetSetting("AP7", "AP209", "DDCustLastDate")
        If lsAppendDate = "" Or Not IsDate(lsAppendDate) Then
            vSQL = "Select Count(*) as cc From Cust"
            Dim rsCnt As FitsRS
            rsCnt = goFC.Execute(vSQL, 0)
            Dim liCnt As Integer
            liCnt = ValFS(rsCnt("cc") & "")
            If liCnt > 0 Then
                lsAppendDate = ld
            Else
                lsAppendDate = ""
            End If
        End If

        ' Exports customers created or updated on or after the cutoff, ordered by CustNo. The
        ' cutoff moves to ld only when the CSV write succeeds, so a failed export is repeated from
        ' the same date at the next close. When no row matches, no file is written and the
        ' registry value is left as it was.
        If lsAppendDate <> "" Then

            lsSQL = " SELECT CustNO, CustName , CustSName, CustSex, IDNo, BirthDate, "
            lsSQL = lsSQL & "   Tel1, Tel2, Mobile, Fax, IsuDate,"
            lsSQL = lsSQL & "   FirstDate, GoodThru,  Contact,"
            lsSQL = lsSQL & "   TPoint, PointValidDate, "
            lsSQL = lsSQL & "   WWW, "
            lsSQL = lsSQL & "   PreAmt, TBonusAmt, Remark, CustMark,"
            lsSQL = lsSQL & "   Zip, BillAddr1, BillAddr2,"
            lsSQL = lsSQL & "   EMail, Dept, Title , BNo, "
            lsSQL = lsSQL & "   DiscRate, Remark1, OldCustNO , FmComID "
            lsSQL = lsSQL & "  From CUST "
            lsSQL = lsSQL & "  WHERE FileDate >= " & goFC.QuotDate(lsAppendDate)
            lsSQL = lsSQL & "    OR UpdDate >= " & goFC.QuotDate(lsAppendDate)
            lsSQL = lsSQL & "  Order By CustNo "
            Dim rs As FitsRS
            rs = goFC.Execute(lsSQL, 0)
            If Not rs.EOF Then

                If Not rs.WriteToCSV(lsDDCustFile) Then
                    lsMsg = _T("客戶資料轉出失敗")
                    WriteAPLog(App.EXEName, "DDCust", lsMsg)
                    Call DisplblMsg(lblMsg, lsMsg)
                Else
                    SaveSetting("AP7", "AP209", "DDCustLastDate", ld)
                End If

                ' A failed copy to the backup folder is ignored.
                On Error Resume Next
                FileCopy(lsDDCustFile, lsBackupPath & "\" & "DDCD" & FormatFS(ld, "yyMMDD") & "_" & gStoreID & ".TXT")
                On Error GoTo ErrHandler
            Else
                ' NO Data
            End If
        End If


        '==================================
        ' Backup Member to text file
        '==================================
        If gdVIPPointRate <> 0 Or gsBatchKey = "XX" Then
            ' When VIP points are in use (a non-zero rate) or the batch key is XX, the whole CUST
            ' table is written to CustBak.TXT in the backup folder at every close, regardless of
            ' the cutoff. The user is then told to copy it to removable media.
            Dim lsFile20 As String
            lsFile20 = lsBackupPath & "\CustBak.TXT"
            vSQL = "SELECT CustNO, CustName, CustSName, "
            vSQL = vSQL & " CustSex, IDNo, BirthDate, Tel1,"
            vSQL = vSQL & "   Tel2, Mobile, IsuDate, FirstDate, GoodThru, LastDate,"
            vSQL = vSQL & "   TPoint, PointValidDate, TBonusAmt, BonusAmtValidDate,"
            vSQL = vSQL & "   Zip, BillAddr1, BillAddr2,"
            vSQL = vSQL & "   BNo, DiscRate,  EMail, FmComID, CustMark,"
            vSQL = vSQL & "   Remark1, Remark2, Remark, UserID,"
            vSQL = vSQL & "   UpdUserID , FileDate, UpdDate"
            vSQL = vSQL & " From CUST"
            vSQL = vSQL & "   ORDER BY CustNo"
            Dim rs As FitsRS
            rs = goFC.Execute(vSQL, 0)
            If Not rs.EOF Then
                If Not rs.WriteToCSV(lsFile20) Then
                    lsMsg = _T("客戶資料轉出失敗")
                    WriteAPLog(App.EXEName, "CustPoint", lsMsg)
                    frmMsg.ShowMsg(lsMsg)
                Else
                    lsMsg = _T("客戶資料檔已備份到:") & lsFile20 & ", " & _T("請務必備份到隨身碟!!")
                    frmMsg.ShowMsg(lsMsg)
                End If
            Else
                ' NO Data
            End If
        End If

        '上傳雲端平台
        If DirExists("C:\GoBK") Then
            ' The cloud upload runs only when C:\GoBK exists. ddpost.exe receives the closing date
            ' with slashes turned into dashes, so a yyyy/MM/dd value becomes yyyy-MM-dd.
            lsMsg = "上傳雲端平台,營業日:" & Replace(ld, "/", "-")
            Call StartProg("C:\GoBK\ddpost.exe", Replace(ld, "/", "-"))
            WriteLog(lsMsg)
        End If

        Me.Cursor = Cursors.Default
        ' Stores the closed date ld, not ld2, in the registry under BK3/BK0209.
        SaveSetting("BK3", "BK0209", "OPDate", ld)

        '----- BK USB 備份
        Dim lcBKFN As Object
        ' Exports the current registry key to a file in the backup folder named after the
        ' computer, replacing any earlier export.
        lcBKFN = lsBackupPath & "\Reg_" & My.Computer.Name & ".TXT"
        If FileExists(lcBKFN) Then
            Kill(lcBKFN)
        End If
        If Not GetCurrentKeyToFile(lcBKFN) Then
            lsMsg = _T("Reg存檔失敗:") & lcBKFN
            WriteAPLog(App.EXEName, _T("日結作業"), lsMsg)
        End If

        ' menu自動備份
        DailyIDMenuBackup(lsBackupPath & "\IDMENU")

        On Error Resume Next
        Dim lcFile As String
        ' Copies the punch log for the month of the current clock, not of ld, to the backup
        ' folder; a missing log is ignored.
        lcFile = App.Path & "\..\DAT\BKPunch" & FormatFS(Now, "yyyyMM") & ".Log"
        FileCopy(lcFile, lsBackupPath & "\BKPunch" & FormatFS(Now, "yyyyMM") & ".Log")
        On Error GoTo ErrHandler

        Dim lsBKSendPL As String
        lsBKSendPL = ""
        If Not GetParamValue("BKSendPL", lsBKSendPL) Then lsBKSendPL = "N" Else lsBKSendPL = UCase(lsBKSendPL)

        ' When BKSendPL is Y, the attendance export takes the PunchCard rows whose OPDate is one
        ' day before ld, while the file name uses ld itself. A QRYDATE_ line giving the date range
        ' is written first, and WriteToCSV then writes the rows to the same file.
        If lsBKSendPL = "Y" Then
            lsMsg = "BKSendPL=Y"
            WriteLog(lsMsg)
            Dim lcDBFile As Object
            Dim lYNs As String
            Dim lDat1 As Date = DateAdd(DateInterval.Day, -1, CVDate(ld))
            lDat1 = FormatFS(lDat1, "yyyy-MM-dd")
            lcDBFile = App.Path & "\..\DAT\" & "PL" & FormatFS(ld, "yyyyMMdd") & "_" & gStoreID & ".txt"

            vSQL = "SELECT " & QuotStr(gStoreID) & " as StoreID, "
            vSQL = vSQL & " OPDate  , ListNo , GrpID , "
            vSQL = vSQL & " UserID , UserName , "
            vSQL = vSQL & " CardTime1 , CardTime2 , CardTime3 , "
            vSQL = vSQL & " CardTime4 , CardTime5 , CardTime6 , "
            vSQL = vSQL & " WorkHour , CheckFlag , Remark , "
            vSQL = vSQL & " FileDate , UpdDate  From PunchCard"
            vSQL = vSQL & " Where OPDate = " & goFC.QuotDate(lDat1)
            vSQL = vSQL & " ORDER BY RNo"

            Dim rs As FitsRS
            rs = goFC.Execute(vSQL, 0)
            If Not rs.EOF Then
                '-------------寫入說明檔
                lYNs = "QRYDATE_" & CStr(lDat1) & "," & CStr(lDat1)
                Call WriteText(lYNs, lcDBFile)
                If Not rs.WriteToCSV(lcDBFile, , True) Then
                    lsMsg = _T("分店出勤資料檔產生失敗:") & lcDBFile
                    WriteAPLog(App.EXEName, _T("日結作業"), lsMsg)
                Else
                End If
            Else
            End If
        End If


        Dim lsBKSendLL As String
        lsBKSendLL = ""
        If Not GetParamValue("BKSendLL", lsBKSendLL) Then lsBKSendLL = "N" Else lsBKSendLL = UCase(lsBKSendLL)
        ' When BKSendLL is Y, the log export takes the xxAPLOG rows whose ActionID equals ld in
        ' yyyy-MM-dd form and writes them to LL plus that date as yyyyMMdd.
        If lsBKSendLL = "Y" Then
            lsMsg = "BKSendLL=Y"
            WriteLog(lsMsg)
            Dim lcDBFile As Object
            Dim lDat0
            lDat0 = FormatFS(ld, "yyyy-MM-dd")

            lcDBFile = App.Path & "\..\DAT\" & "LL" & FormatFS(lDat0, "yyyyMMdd") & "_" & gStoreID & ".txt"
            vSQL = "SELECT UserID, LoginWS, ProgID, "
            vSQL = vSQL & " ActionID, LogMsg, Remark, FileDate "
            vSQL = vSQL & " From xxAPLOG"
            vSQL = vSQL & " Where ActionID = " & QuotStr(lDat0)
            vSQL = vSQL & " ORDER BY RNo"
            Dim rs As FitsRS
            rs = goFC.Execute(vSQL, 0)
            If Not rs.EOF Then

                If Not rs.WriteToCSV(lcDBFile, True) Then
                    lsMsg = _T("分店作業記錄檔產生失敗:") & lcDBFile
                    WriteAPLog(App.EXEName, _T("日結作業"), lsMsg)
                Else
                End If

            End If
        End If

        ' With gvInvE set to Y, InvE rows dated more than 90 days before ld are deleted. Closing
        ' on day 100 of a year keeps rows from day 10 onward.
        If gvInvE = "Y" Then
            Dim ldLastDate As Date
            ldLastDate = DateAdd("d", -90, CVDate(ld))
            Dim lsLastDate As String
            lsLastDate = FormatFS(ldLastDate, "YYYY/MM/DD")
            vSQL = "Delete FROM InvE "
            vSQL = vSQL & " WHERE OPDate < " & goFC.QuotDate(lsLastDate)
            goFC.Execute(vSQL, vRecAffected)
        End If

        lsMsg = _T("營業日從") & ld & _T("改設為") & ld2
        WriteAPLog(App.EXEName, _T("自動設定營業日"), lsMsg)

        lsMsg = _T("自動日結作業完成")
        WriteLog(lsMsg)

        '==============================================================
        ' Sending data to HQ
        '==============================================================
        lsSendHQEXE = App.Path & "\APSendHQ.exe"
        ' If APSendHQ.exe is not beside the application, sending is turned off for the rest of
        ' this close, so none of the FTP uploads below run.
        If lsSendHQ = "Y" Then
            If Not FileExists(lsSendHQEXE) Then
                lsSendHQ = ""
                lsMsg = _T("檔案找不到") & lsSendHQEXE
                WriteLog(lsMsg)
                WriteAPLog(App.EXEName, "SendHQ", lsMsg)
                frmMsg.ShowMsg(lsMsg)
            End If
        End If

        If lsSendHQ = "Y" Then
            Dim lsTxt As String
            '------------------銷售資料檔
            lsFN = "DD" & FormatFS(lcDate, "yyyyMMdd")
            lsDDFile = lsFN & "_" & gStoreID & ".TXT"
            lsMsg = "日結時自動傳送.." & lsDDFile
            WriteLog(lsMsg)

            ' One FTP session uploads each file from DAT into the server's SendDir. A failure to
            ' open or to change directory jumps to FTPExit and skips every upload. Apart from the
            ' sales file, each file is sent only when it exists. A file is deleted from DAT only
            ' after its own upload succeeds, so a failed upload leaves it in place.
            Dim loFtp As New FitsFTP
            lsTxt = ""
            If Not loFtp.Open() Then
                lsMsg = _T("無法開啟FTP 伺服器")
                WriteLog(lsMsg)
                WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                GoTo FTPExit
            End If

            If Not loFtp.ChDir(loFtp.SendDir) Then
                lsMsg = "ftp Error:" & loFtp.ErrorMesssage
                WriteLog(lsMsg)
                WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                GoTo FTPExit
            End If

            ' PUT SALES DATA FILE
            If Not loFtp.PutFile(App.Path & "\..\DAT\" & lsDDFile, lsDDFile, lsTxt) Then
                lsMsg = lsTxt & "=>無法上傳"
                WriteLog(lsMsg)
                WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
            Else
                lsMsg = _T("FTP傳送完成:") & lsDDFile
                WriteLog(lsMsg)
                WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                Kill(App.Path & "\..\DAT\" & lsDDFile)
            End If
            '------------------客戶資料檔
            lsFN = "DDCD" & FormatFS(lcDate, "yyMMDD")
            ' The customer file name is rebuilt from lcDate, which holds the same closing date as
            ' ld.
            lsDDFile = lsFN & "_" & gStoreID & ".TXT"
            If FileExists(App.Path & "\..\DAT\" & lsDDFile) Then
                If Not loFtp.PutFile(App.Path & "\..\DAT\" & lsDDFile, lsDDFile, lsTxt) Then
                    lsMsg = lsTxt
                    WriteLog(lsMsg)
                    WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                Else
                    lsMsg = _T("FTP傳送完成:") & lsDDFile
                    WriteLog(lsMsg)
                    WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                    Kill(App.Path & "\..\DAT\" & lsDDFile)
                End If
            End If
            '------------------時段資料檔
            lsFN = "PL" & FormatFS(lcDate, "yyyyMMdd")
            ' This is the attendance file that the BKSendPL step wrote for ld.
            lsDDFile = lsFN & "_" & gStoreID & ".TXT"
            If FileExists(App.Path & "\..\DAT\" & lsDDFile) Then
                If Not loFtp.PutFile(App.Path & "\..\DAT\" & lsDDFile, lsDDFile, lsTxt) Then
                    lsMsg = lsTxt
                    WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                Else
                    lsMsg = _T("FTP傳送完成:") & lsDDFile
                    WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                    Kill(App.Path & "\..\DAT\" & lsDDFile)
                End If
            End If
            '------------------分店作業記錄檔
            lsFN = "LL" & FormatFS(lcDate, "yyyyMMdd")
            ' This is the log file that the BKSendLL step wrote for ld.
            lsDDFile = lsFN & "_" & gStoreID & ".TXT"
            If FileExists(App.Path & "\..\DAT\" & lsDDFile) Then
                If Not loFtp.PutFile(App.Path & "\..\DAT\" & lsDDFile, lsDDFile, lsTxt) Then
                    lsMsg = lsTxt
                    WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                Else
                    lsMsg = _T("FTP傳送完成:") & lsDDFile
                    WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                    Kill(App.Path & "\..\DAT\" & lsDDFile)
                End If
            End If

            '------------------Menu Backup
            lsDDFile = "DDMenu_" & gStoreID & ".TXT"
            If FileExists(App.Path & "\..\DAT\" & lsDDFile) Then
                If Not loFtp.PutFile(App.Path & "\..\DAT\" & lsDDFile, lsDDFile, lsTxt) Then
                    lsMsg = lsTxt
                    WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                Else
                    lsMsg = _T("FTP傳送完成:") & lsDDFile
                    WriteAPLog(App.EXEName, _T("FTP傳送"), lsMsg)
                    Kill(App.Path & "\..\DAT\" & lsDDFile)
                End If
            End If

FTPExit:
        End If

ExitProc:
        On Error Resume Next
        Exit Sub
' Errors anywhere above are recorded by ErrorSave, and Resume Next continues with the statement
' after the failing one, so a failed step does not stop the later steps of the close.
ErrHandler:
        ErrorSave("fmAP03_AutoDailyClose")
        Resume Next
    End Sub

End Class
