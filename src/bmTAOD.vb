Option Strict Off
Option Explicit On

''' <summary>
''' TAOD member service (through CTK.exe, see bmCTK): consumption upload of a check.
''' </summary>
Public Module bmTAOD

    ''' <summary>Reports a finished check of a TAOD member (arg 1, the phone number) for points:
    ''' TKAPID TAOD, TxnType ADDTRANS, TKNo "VIPNo,Amount,CheckNo". The reply RMSG starts with the
    ''' points added. Logged in xxAPLOG; a failure is shown.</summary>
    Public Sub AddNewTransaction(ByVal psVIPNo As String, ByVal pvAmt As Object, ByVal psCheckNo As String)
        Dim luCTK As New bmCTK.UDT_CTK
        Dim lsMsg As String
        On Error GoTo L1
        luCTK.TKAPID = "TAOD"
        luCTK.TxnType = "ADDTRANS"
        luCTK.CheckNo = psCheckNo
        luCTK.TxnAmt = CDec(ValFS(pvAmt))
        luCTK.TKNo = psVIPNo & "," & luCTK.TxnAmt & "," & psCheckNo
        If bmCTK.ProcCTK(luCTK, False) Then
            lsMsg = psVIPNo & "\" & psCheckNo & ":" & luCTK.TxnAmt & ":" & luCTK.RMSG
            WriteAPLog(App.EXEName, _T("TAOD消費上傳"), lsMsg)
        Else
            lsMsg = psVIPNo & "\" & psCheckNo & ":" & luCTK.ErrorMsg
            WriteAPLog(App.EXEName, _T("TAOD消費上傳失敗"), lsMsg)
            frmMsg.ShowMsg(_T("TAOD消費上傳失敗") & vbCrLf & luCTK.ErrorMsg, "", False)
        End If
L0:
        Exit Sub
L1:
        ErrorProc("AddNewTransaction")
        Resume L0
    End Sub

End Module
