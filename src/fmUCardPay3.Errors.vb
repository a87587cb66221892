' Turns a failed card payment's error type and code into a readable message on the form's output
' record, and keeps copies of the request and response files for later inspection. ProcessErr
' first finds or creates a LOG folder next to the response file, then copies both exchange files
' there under timestamped names. It then picks a message by looking up the error code within a
' table chosen by the error type, and sets retry flags for some codes. Finally it appends the code
' to the message and writes it both to a timestamped .err file in that folder and to the general
' log. Because puOut is passed ByRef, the caller reads the message and flags from its own record
' once the call returns.
Partial Public Class fmUCardPay3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' pvErrType picks which code table is used and puOut.ErrCode is looked up in it. Only ErrMsg,
    ''' RetryFlag and RetryFlag2 are written. The flags are only ever set to True here, so any
    ''' earlier True value in the caller's record stays as it was.
    ''' </summary>
    Private Sub ProcessErr(ByVal pvErrType As String, ByRef puOut As udt_UCard_OutData)
        ' Every failure after this point goes to ErrorHandler, which logs it and resumes at the
        ' next statement. A failed file copy or log write therefore does not stop the message from
        ' being filled in.
        On Error GoTo ErrorHandler

        Dim mPath As Object
        ' The log folder is a LOG subfolder inside the directory that holds the response file.
        mPath = bmBase.GetPath(mvFileName_RES) & "\LOG"

        If bmBase.DirExists(mPath) = False Then
            ' Errors are switched to inline checking here so that a failed MkDir can be caught
            ' through Err.Number. Otherwise it would jump to the handler and skip the fallback
            ' below.
            On Error Resume Next
            MkDir(mPath)
            If Err.Number <> 0 Then
                ' If the folder cannot be created, logs and copies go straight into the response
                ' file's own directory instead.
                mPath = bmBase.GetPath(mvFileName_RES)
            End If
            ' Restores handler-based error handling for the rest of the method.
            On Error GoTo ErrorHandler
        End If

        ' Sets the generic default before the lookup. Any code that no table below matches keeps
        ' this value, and the check near the end looks for exactly this value.
        puOut.ErrMsg = "錯誤"

        ' Copies the response file into the log folder, named with the current time to the second
        ' and keeping the original extension.
        FileCopy(mvFileName_RES, bmBase.AddBackslash(mPath, "\") & bmBase.FormatFS(Now, "YYYYMMDDHHmmss") & "." & bmBase.GetFileExt(mvFileName_RES))
        FileCopy(mvFileName_REQ, bmBase.AddBackslash(mPath, "\") & bmBase.FormatFS(Now, "YYYYMMDDHHmmss") & "." & bmBase.GetFileExt(mvFileName_REQ))

        ' Each error type has its own table, so the same code can mean different things. For
        ' example, "04" gives different text under "3900" and "3902".
        Select Case pvErrType
            Case "3900"
                Select Case puOut.ErrCode
                    Case "03" : puOut.ErrMsg = "不合法的店櫃業者"
                    Case "04" : puOut.ErrMsg = "卡片沒收,Terminal進行鎖卡"
                    Case "05" : puOut.ErrMsg = "卡片驗證碼錯誤"
                    Case "12" : puOut.ErrMsg = "交易不合法"
                    Case "13" : puOut.ErrMsg = "交易金額不合法"
                    Case "14" : puOut.ErrMsg = "卡號不合法"
                    Case "15" : puOut.ErrMsg = "無此發卡業者"
                    Case "19" : puOut.ErrMsg = "交易重複"
                    Case "25" : puOut.ErrMsg = "無法取得資料"
                    Case "30" : puOut.ErrMsg = "訊息格式檢查錯誤"
                    Case "41" : puOut.ErrMsg = "遺失卡"
                    Case "51" : puOut.ErrMsg = "額度不足"
                    Case "54" : puOut.ErrMsg = "卡片過期"
                    Case "57" : puOut.ErrMsg = "持卡人交易不被允許,持卡人不提供個人資料"
                    Case "58" : puOut.ErrMsg = "端末設備交易不被允許"
                    Case "59" : puOut.ErrMsg = "端末設備不合法"
                    Case "61" : puOut.ErrMsg = "超過金額上限"
                    Case "63" : puOut.ErrMsg = "安全檢查錯誤"
                    Case "76" : puOut.ErrMsg = "無法找到原始交易"
                    Case "77" : puOut.ErrMsg = "找到原始交易,但交易內容比對不一致"
                    Case "96" : puOut.ErrMsg = "系統發生異常或資料內容有誤"
                    Case "98" : puOut.ErrMsg = "悠遊卡扣款失敗,但auto-load成功"
                    Case "97" : puOut.ErrMsg = "Call DES error"
                End Select
            ' The codes in this table are negative numbers held as strings. A match needs the
            ' exact text, such as "-125", not the number.
            Case "3901"
                Select Case puOut.ErrCode
                    Case "-103" : puOut.ErrMsg = "讀取參數檔錯誤"
                    Case "-104" : puOut.ErrMsg = "讀取ICERAPI.REQ失敗(xml格式錯誤)"
                    Case "-105" : puOut.ErrMsg = "T5597=Y或T5599=N時,T0404及T5535不等於0"
                    Case "-106" : puOut.ErrMsg = "Process Code不正確"
                    Case "-109" : puOut.ErrMsg = "REQ內容檢查錯誤"
                    Case "-110" : puOut.ErrMsg = "傳送ICER失敗"
                    Case "-111" : puOut.ErrMsg = "接收ICER失敗"
                    Case "-117" : puOut.ErrMsg = "卡機前日交易尚未結帳,需先結帳"
                    Case "-118" : puOut.ErrMsg = "Call DLL失敗"
                    Case "-119" : puOut.ErrMsg = "Call 相關DLL回應錯誤"
                    Case "-120" : puOut.ErrMsg = "傳送悠遊卡總公司失敗"
                    Case "-121" : puOut.ErrMsg = "接收悠遊卡總公司的資料失敗"
                    Case "-122" : puOut.ErrMsg = "悠遊卡總公司驗證失敗"
                    Case "-123" : puOut.ErrMsg = "餘額不足"
                    Case "-124" : puOut.ErrMsg = "DongleAPI.dll執行失敗"
                    ' This is the only code in this table that sets RetryFlag. It signals to the
                    ' caller that repeating the transaction may succeed.
                    Case "-125" : puOut.ErrMsg = "檢查讀卡機是否正常,卡片擺放是否正常後,再執行一次交易" : puOut.RetryFlag = True
                    Case "-126" : puOut.ErrMsg = "POS要求要重傳交易,但卡機回應非重傳交易"
                    Case "-130" : puOut.ErrMsg = "票卡已退"
                    Case "-131" : puOut.ErrMsg = "卡別錯誤"
                    Case "-132" : puOut.ErrMsg = "黑名單卡,API鎖卡"
                    Case "-133" : puOut.ErrMsg = "票卡已鎖"
                    Case "-134" : puOut.ErrMsg = "未開卡之票卡"
                    Case "-1" : puOut.ErrMsg = "連接埠無法開啟"
                    Case "-2" : puOut.ErrMsg = "連接埠拒絕使用"
                    Case "-3" : puOut.ErrMsg = "設定輸出/輸入緩衝區失敗"
                    Case "-4" : puOut.ErrMsg = "關閉連接埠時,連接埠已關閉"
                    Case "-5" : puOut.ErrMsg = "初始化連接埠失敗"
                    Case "-6" : puOut.ErrMsg = "取得連接埠時間參數失敗"
                    Case "-7" : puOut.ErrMsg = "設定連接埠時間參數失敗"
                    Case "-8" : puOut.ErrMsg = "取得連接埠參數失敗"
                    Case "-9" : puOut.ErrMsg = "設定連接埠參數失敗"
                    Case "-11" : puOut.ErrMsg = "關閉連接埠失敗"
                    Case "-18" : puOut.ErrMsg = "實際接收資料長度與預期不符,交易失敗"
                    Case "-19" : puOut.ErrMsg = "接收資料逾時"
                    Case "-21" : puOut.ErrMsg = "連接埠傳送資料失敗"
                    Case "-22" : puOut.ErrMsg = "連接埠接收資料失敗"
                    Case "-23" : puOut.ErrMsg = "APILog檔案開啟失敗,不影響交易"
                    Case "-32" : puOut.ErrMsg = "其它錯誤"
                End Select
            Case "3902"
                Select Case puOut.ErrCode
                    Case "04" : puOut.ErrMsg = "Terminal進行鎖卡"
                    Case "05" : puOut.ErrMsg = "卡片驗證碼錯誤"
                    Case "12" : puOut.ErrMsg = "不合法之交易"
                    Case "13" : puOut.ErrMsg = "不合法之交易金額"
                    Case "14" : puOut.ErrMsg = "不合法之到期日"
                    Case "15" : puOut.ErrMsg = "無此issuer"
                    Case "19" : puOut.ErrMsg = "交易重複"
                    Case "30" : puOut.ErrMsg = "悠遊卡格式檢查錯誤"
                    Case "51" : puOut.ErrMsg = "額度不足"
                    Case "54" : puOut.ErrMsg = "卡片過期"
                    Case "55" : puOut.ErrMsg = "無需展期"
                    Case "57" : puOut.ErrMsg = "持卡人交易不被允許"
                    Case "58" : puOut.ErrMsg = "端末機交易不被允許"
                    Case "59" : puOut.ErrMsg = "設備未定義或未啟用"
                    Case "61" : puOut.ErrMsg = "超過金額上限"
                    Case "65" : puOut.ErrMsg = "超過次數上限"
                    Case "76" : puOut.ErrMsg = "無法找到原始交易"
                    Case "77" : puOut.ErrMsg = "找到原始交易,但交易內容比對不一致"
                    Case "90", "94" : puOut.ErrMsg = "聯絡發卡銀行"
                    Case "96" : puOut.ErrMsg = "系統發生異常"
                End Select
                '3904 ECR 卡機 ECHO追加悠遊卡交易回覆馬
            Case "3904"
                ' The codes in this table are four-character strings that can contain hex letters,
                ' such as "610B". They are matched as exact text.
                Select Case puOut.ErrCode
                    Case "6001", "6002", "6003", "6004", "6005"
                        puOut.ErrMsg = "APDU格式錯誤->交易中止,請重新操作、開機或報修"
                    Case "6088"
                        puOut.ErrMsg = "線路不良／逾時"
                    Case "6102", "6103", "610B", "610C", "610E", "610F", "6111"
                        puOut.ErrMsg = "票卡錯誤->不正常卡,拒絕交易"
                    Case "6101"
                        puOut.ErrMsg = "票卡不適用"
                    Case "6104"
                        puOut.ErrMsg = "未開卡之票卡／票卡狀態不符"
                    Case "6105"
                        puOut.ErrMsg = "主要票值格式錯誤"
                    Case "6106"
                        puOut.ErrMsg = "備份票值格式錯誤"
                    Case "6107"
                        puOut.ErrMsg = "電子票值格式錯誤"
                    Case "6108"
                        puOut.ErrMsg = "票卡過期"
                    Case "6109"
                        puOut.ErrMsg = "票卡已鎖卡"
                    Case "610A"
                        puOut.ErrMsg = "票卡檢核碼錯誤"
                    Case "610D"
                        puOut.ErrMsg = "票卡為預售卡(票卡起始日期未到)"
                    Case "6205", "6206", "6207", "6208"
                        puOut.ErrMsg = "RC531錯誤->交易中止,請重新操作"
                        ' RetryFlag2 is set only for the 6201 to 6208 group. Each of these
                        ' messages asks the user to repeat the operation.
                        puOut.RetryFlag2 = True
                    Case "6201"
                        puOut.ErrMsg = "找不到卡片,請重新操作"
                        puOut.RetryFlag2 = True
                    Case "6202"
                        puOut.ErrMsg = "讀卡失敗,請重新操作"
                        puOut.RetryFlag2 = True
                    Case "6203"
                        puOut.ErrMsg = "寫卡失敗,請重新操作"
                        puOut.RetryFlag2 = True
                    Case "6204"
                        puOut.ErrMsg = "多張卡,請重新操作"
                        puOut.RetryFlag2 = True
                    Case "6301", "6302", "6303", "6304", "6305", "6306", "6307", "6308", "6309", "630A", "630B", "630C"
                        puOut.ErrMsg = "SAM卡錯誤->交易中止,卡機請重新開機"
                    Case "6401"
                        puOut.ErrMsg = "取消交易與上一筆交易不符"
                    Case "6402"
                        puOut.ErrMsg = "交易金額超過額度"
                    Case "6403"
                        puOut.ErrMsg = "餘額不足"
                    Case "6404"
                        puOut.ErrMsg = "卡號錯誤"
                    Case "6405"
                        puOut.ErrMsg = "主機內容認證錯誤"
                    Case "6406"
                        puOut.ErrMsg = "禁用名單"
                    Case "6407"
                        puOut.ErrMsg = "非社福卡不需展期"
                    Case "6408"
                        puOut.ErrMsg = "主機判斷不需展期"
                    Case "6409"
                        puOut.ErrMsg = "自動加值功能未啟用"
                    Case "640A"
                        puOut.ErrMsg = "票卡自動加值金額為零"
                    Case "640B"
                        puOut.ErrMsg = "所查詢的該筆扣款資料不存在"
                    Case "640C"
                        puOut.ErrMsg = "累計小額扣款(購貨)金額超出日限額"
                    Case "640D"
                        puOut.ErrMsg = "單次小額扣款(購貨)金額超出次限額"
                    Case "640E"
                        puOut.ErrMsg = "小額扣款(購貨)交易前餘額超出最後一次加值後餘額"
                    Case "640F"
                        puOut.ErrMsg = "Reader 累計加值金額超出額度管控限制"
                    Case "6410"
                        puOut.ErrMsg = "票卡不適用（非普通卡）"
                    Case "6411"
                        puOut.ErrMsg = "票卡押金不符（押金非100）"
                    Case "6412"
                        puOut.ErrMsg = "超過通路退卡交易額度(餘額>1000)"
                    Case "6413"
                        puOut.ErrMsg = "製卡日未滿三個月"
                    Case "6414"
                        puOut.ErrMsg = "卡片使用次數未滿五次"
                    Case "6415"
                        puOut.ErrMsg = "需執行交易合法驗證"
                    Case "6416"
                        puOut.ErrMsg = "自動加值旗標已開啟"
                    Case "6417"
                        puOut.ErrMsg = "票卡已開卡"
                    Case "6418"
                        puOut.ErrMsg = "票卡於此通路限制使用"
                    Case "6419"
                        puOut.ErrMsg = "CPU 卡票卡狀態不適用此交易"
                    Case "641A"
                        puOut.ErrMsg = "PPR_SignOn 檢核碼(EDC)錯誤"
                    Case "641B"
                        puOut.ErrMsg = "交易欄位資料不適用此交易(CPU 卡)"
                    Case "641C"
                        puOut.ErrMsg = "交易欄位資料不適用此交易(SAM 卡)"
                    Case Else
                        ' Any code not listed above is classed by its first two characters. For
                        ' example, "6A82" has the prefix "6A" and gets the security-error message.
                        ' "6C00" matches no prefix and keeps the generic default.
                        Select Case bmBase.LeftFS(puOut.ErrCode, 2)
                            Case "65", "66", "67", "6A", "6B", "6D", "6E", "6F"
                                puOut.ErrMsg = "安全錯誤->請向悠遊卡公司報修"
                        End Select
                End Select
            Case Else
                ' An unknown error type gets a general failure message instead of the default. So
                ' the rewrite near the end never applies to it.
                puOut.ErrMsg = "悠遊卡交易失敗"
        End Select

        ' Appends the code in parentheses. For example, type "3900" with code "51" ends up as the
        ' insufficient-limit text followed by "(51)".
        puOut.ErrMsg = puOut.ErrMsg & "(" & puOut.ErrCode & ")"

        ' Writes a line of the form type:code-message to a .err file in the log folder, named by
        ' the current timestamp.
        bmBase.WriteLog(pvErrType & ":" & puOut.ErrCode & "-" & puOut.ErrMsg, bmBase.AddBackslash(mPath, "\") & bmBase.FormatFS(Now, "YYYYMMDDHHmmss") & ".err")
        ' Writes the same entry, prefixed with the POS identifier, to the general log.
        bmBase.WriteLog(bmBK3.gPOSID & ":" & pvErrType & ":" & puOut.ErrCode & "-" & puOut.ErrMsg)

        ' This runs after both log writes, so the logs keep the "錯誤(code)" form while the caller
        ' gets a different one. For example, type "3902" with unlisted code "99" logs "錯誤(99)" but
        ' returns "3902錯誤99".
        If puOut.ErrMsg = "錯誤(" & puOut.ErrCode & ")" Then
            puOut.ErrMsg = pvErrType & "錯誤" & puOut.ErrCode
        End If

        On Error Resume Next
        Exit Sub

ErrorHandler:
        bmBase.ErrorProc("fmUCardPay3_ProcessErr")
        ' Resume Next continues with the statement after the one that failed. A step that fails is
        ' skipped rather than retried.
        Resume Next
    End Sub
End Class
