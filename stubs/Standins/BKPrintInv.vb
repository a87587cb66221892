Option Strict Off
Option Explicit On

' Stand-in for BKPrintInv.exe, the invoice reprint program that fmOPQuery.InvoiceAndPayType (cmdRePrintInv)
' starts from the program folder with the invoice number (or a check number) as its argument, for print types other
' than T70E2. It reads the check's invoices from the INVOICE table (ODBC, the ConnectionString of
' AP03.exe.config beside it) and "prints" them: one text file per run in the print folder
' (PrintDir of AP03.exe.config), BKPrintInv_<CheckNo>_<yyyyMMddHHmmss>.txt. A check without an
' invoice prints nothing and is logged in BKPrintInv.log.
Public Module bmBKPrintInv

    Public Function Run(ByVal psArgs() As String) As Integer
        Dim lsCheckNo As String = If(psArgs.Length > 0, psArgs(0), "")
        Dim lsDir As String = AppSetting("PrintDir")
        Dim loText As New StringBuilder
        Dim liCount As Integer = 0
        Dim lsFile As String
        lsDir = Path.Combine(ExeDir(), If(lsDir = "", "print", lsDir))
        Using loConn As New Data.Odbc.OdbcConnection(AppSetting("ConnectionString"))
            loConn.Open()
            Using loCmd As New Data.Odbc.OdbcCommand("SELECT InvNo, InvDate, InvAmt, BNo, DelMark, POSID FROM INVOICE WHERE InvNo = ? OR CheckNo = ? ORDER BY InvNo", loConn)
                loCmd.Parameters.AddWithValue("InvNo", lsCheckNo)
                loCmd.Parameters.AddWithValue("CheckNo", lsCheckNo)
                Using loRS As Data.Odbc.OdbcDataReader = loCmd.ExecuteReader
                    Do While loRS.Read
                        liCount += 1
                        loText.AppendLine("電子發票證明聯 補印")
                        loText.AppendLine("發票號碼: " & loRS("InvNo").ToString)
                        loText.AppendLine("日期: " & If(IsDBNull(loRS("InvDate")), "", CDate(loRS("InvDate")).ToString("yyyy/MM/dd")))
                        If loRS("BNo").ToString <> "" Then loText.AppendLine("買方統編: " & loRS("BNo").ToString)
                        loText.AppendLine("總計: " & CDec(If(IsDBNull(loRS("InvAmt")), 0, loRS("InvAmt"))).ToString("#,##0"))
                        If loRS("DelMark").ToString <> "" Then loText.AppendLine("作廢")
                        loText.AppendLine("帳單: " & lsCheckNo & "  POS: " & loRS("POSID").ToString)
                        loText.AppendLine(New String("-"c, 32))
                    Loop
                End Using
            End Using
        End Using
        If liCount = 0 Then
            WriteLog("BKPrintInv.log", "no invoice for check '" & lsCheckNo & "'")
            Return 1
        End If
        Directory.CreateDirectory(lsDir)
        lsFile = Path.Combine(lsDir, "BKPrintInv_" & lsCheckNo & "_" & Now.ToString("yyyyMMddHHmmss") & ".txt")
        File.WriteAllText(lsFile, loText.ToString, New UTF8Encoding(False))
        WriteLog("BKPrintInv.log", "reprinted " & liCount & " invoice(s) of " & lsCheckNo & " to " & lsFile)
        Return 0
    End Function

End Module
