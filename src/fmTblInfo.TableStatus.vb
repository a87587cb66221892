' Drives the table-info form's status handling: it applies a configured background colour scheme,
' enables buttons from group rights stored in XXCODE, claims and releases a table in TblInfo, and
' builds a table's caption and colour from its open order in ORDERH. CheckTblStatus and
' ClearTblStatus work as a pair: the first writes a status and the owning workstation (gPOSID)
' into Remark, and the second blanks only the status. Every method builds its SQL in the shared
' bmADODB.vSQL before it calls goFC.Execute. Errors are passed to bmBase.ErrorProc and then
' resumed at Err_Exit, so callers get the default return value instead of an exception.
Imports ADODB
Imports C1.Win.C1FlexGrid
Imports VB = Microsoft.VisualBasic

Partial Public Class fmTblInfo
    Inherits System.Windows.Forms.Form

    Private Sub SetBackStyle()
        On Error GoTo Err_Hand
        Dim vStyle As String = ""
        ' An empty or missing BackStyle parameter leaves the designer colours untouched.
        goFC.GetParamValue("BackStyle", vStyle)
        If vStyle = "" Then
            Exit Sub
        End If
        ' Values other than SGREY and FITS fall through without changes; SGREY colours only tab
        ' pages 01 to 05, while FITS colours tabPage01 to tabPage10 and page11 to page15.
        Select Case vStyle
            Case "SGREY"
                cmdCashDrawer.BackColor = System.Drawing.Color.Gold
                lblProgID.BackColor = System.Drawing.Color.Gold
                pnlTop.BackColor = Color.FromArgb(239, 246, 253)
                lblTitle.BackColor = Color.FromArgb(172, 209, 209)
                tabPage01.BackColor = Color.FromArgb(239, 246, 253)
                tabPage02.BackColor = Color.FromArgb(239, 246, 253)
                tabPage03.BackColor = Color.FromArgb(239, 246, 253)
                tabPage04.BackColor = Color.FromArgb(239, 246, 253)
                tabPage05.BackColor = Color.FromArgb(239, 246, 253)
            Case "FITS"
                tabPage01.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage02.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage03.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage04.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage05.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage06.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage07.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage08.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage09.BackColor = Color.FromArgb(LeftStop, 148, 166)
                tabPage10.BackColor = Color.FromArgb(LeftStop, 148, 166)
                page11.BackColor = Color.FromArgb(LeftStop, 148, 166)
                page12.BackColor = Color.FromArgb(LeftStop, 148, 166)
                page13.BackColor = Color.FromArgb(LeftStop, 148, 166)
                page14.BackColor = Color.FromArgb(LeftStop, 148, 166)
                page15.BackColor = Color.FromArgb(LeftStop, 148, 166)

        End Select

' Both the normal path and the error path leave through this label; the error path resumes here
' after reporting the method name.
Err_Exit:
        On Error Resume Next
        Exit Sub
Err_Hand:
        bmBase.ErrorProc("SetBackStyle")
        Resume Err_Exit
    End Sub

    Private Sub ChkGrpRightCode()
        On Error GoTo Err_Hand
        Dim vCode As Object
        Dim vFlag As Object
        Dim vRS As FitsRS
        Dim mvCodeTF As Boolean
        '*****************************************************
        cmdQuery.Enabled = True

        ' Rows for the user's group and for the shared ALL type are both read with no ordering, so
        ' when both define the same code, whichever row comes last decides.
        bmADODB.vSQL = "Select * From XXCODE Where CodeType = " & QuotStr(bmBase.gGrpID, False)
        bmADODB.vSQL = bmADODB.vSQL & " Or CodeType = 'ALL' "
        vRS = goFC.Execute(bmADODB.vSQL, 0)
        If vRS.EOF = True Then
            Exit Sub
        End If
        '==
        Do While Not vRS.EOF
            vCode = vRS("Code") & ""
            vFlag = vRS("Dscp") & ""
            ' Dscp holds a V or X flag in either case; any other value skips the row without
            ' touching a control.
            Select Case vFlag
                Case "v", "V"
                    mvCodeTF = True
                Case "x", "X"
                    mvCodeTF = False
                Case Else
                    GoTo NEXTLOOP
            End Select
            ' Only these three codes map to controls; any other code is read and ignored.
            Select Case vCode
                Case _T("查詢", "")
                    cmdQuery.Enabled = mvCodeTF
                Case _T("主選單", "")
                    lblProgID.Enabled = mvCodeTF
                Case _T("出單查詢", "")
                    cmdKPQuery.Enabled = mvCodeTF
            End Select
' The label sits before MoveNext so that skipped rows still advance the recordset and the loop can
' end.
NEXTLOOP:
            vRS.MoveNext()
        Loop

Err_Exit:
        On Error Resume Next
        Exit Sub
Err_Hand:
        bmBase.ErrorProc(gPOSID & "_" & "fmTblInfo_ChkGrpRightCode")
        Resume Err_Exit
    End Sub

    ''' <summary>
    ''' Returns True when the caller may go on with the table; False means the user declined or an
    ''' error occurred. When mvNoTblLock is Y, the table lookup is skipped entirely.
    ''' </summary>
    Public Function CheckTblStatus(ByVal pvTblName As String, ByVal pvStatus As String) As Boolean
        On Error GoTo Err_Hand
        Dim vStatus As String
        Dim vLang As String
        Dim vMsg As Object
        Dim vRemark As String
        Dim vRS As FitsRS

        CheckTblStatus = False
        If mvNoTblLock = "Y" Then
            CheckTblStatus = True
            Exit Function
        End If
        '-------------
        bmADODB.vSQL = "Select Status , Remark From TblInfo "
        bmADODB.vSQL = bmADODB.vSQL & " Where TblName = " & QuotStr(pvTblName, False)
        vRS = goFC.Execute(bmADODB.vSQL, 0)
        ' A table with no TblInfo row counts as free; the later UPDATE then matches nothing, yet
        ' the function still returns True.
        If vRS.EOF Then
            vStatus = ""
            vRemark = ""
        Else
            vStatus = vRS("Status") & ""
            vLang = vRS("Remark") & ""
            vRemark = vLang
        End If
        '中文
        Select Case vStatus
            Case "O"
                vLang = _T("使用", "")
            Case "C"
                vLang = _T("結帳", "")
            Case Else
                vLang = _T("其它", "")
        End Select
        '------
        If vStatus <> "" Then
            ' Held by another workstation: the conflict is logged and the user is asked to force
            ' it; declining returns False.
            If vRemark <> gPOSID Then
                vMsg = _T("本桌號有其它工作站使用中", "") & ":" & vRemark & "/" & vLang
                Call WriteLog(vMsg)
                goFC.WriteAPLog(App.EXEName, "CK_STATUS", vMsg)
                vMsg = vMsg & _T("是否要強制作業呢?", "")
                If My.Forms.frmSure.ShowMsg(vMsg, "", True) = False Then Exit Function
                vMsg = gPOSID & "=>" & vRemark & "[" & pvTblName & "]"
                goFC.WriteAPLog(App.EXEName, "CK_STATUS", vMsg)
            End If
        End If
        ' Example: Remark P02, gPOSID P01, status O with a confirmed force: no UPDATE runs, so
        ' TblInfo still shows P02, and the function returns True. With Remark P01, the status is
        ' overwritten with pvStatus.
        If vRemark = gPOSID Or vStatus = "" Then
            bmADODB.vSQL = "Update TblInfo set status = " & QuotStr(pvStatus, False)
            bmADODB.vSQL = bmADODB.vSQL & " , Remark = " & QuotStr(gPOSID, False)
            bmADODB.vSQL = bmADODB.vSQL & " Where TblName = " & QuotStr(pvTblName, False)
            goFC.Execute(bmADODB.vSQL, 0)
        End If
        CheckTblStatus = True

Err_Exit:
        On Error Resume Next
        Exit Function
Err_Hand:
        bmBase.ErrorProc(gPOSID & "_" & "fmTblInfo_CheckTblStatus")
        Resume Err_Exit
    End Function

    ''' <summary>
    ''' Blanks only the status and keeps Remark, so a later CheckTblStatus sees an empty status and
    ''' claims the table without a prompt.
    ''' </summary>
    Public Function ClearTblStatus(ByVal pvTblName As String) As Boolean
        On Error GoTo Err_Hand
        Dim vCount As Short
        ClearTblStatus = False
        '--------
        bmADODB.vSQL = "Update tblinfo set status = '' "
        bmADODB.vSQL = bmADODB.vSQL & " Where TblName = " & QuotStr(pvTblName, False)
        goFC.Execute(bmADODB.vSQL, 0)
        ClearTblStatus = True

Err_Exit:
        On Error Resume Next
        Exit Function
Err_Hand:
        bmBase.ErrorProc(gPOSID & "_" & "bmTblInfo_ClearStatus")
        Resume Err_Exit
    End Function

    Public Function getTableDisp3(ByVal psTblName As String, ByRef psText As String, ByRef pCOLOR As Color) As Boolean
        '顯示時間
        On Error GoTo Err_Hand
        Dim psRNo As Long
        Dim psRemark As String
        Dim psCheckNo As String
        Dim psOrderAmt As String
        Dim psCustTotal As String
        Dim psFileDate As String

        Dim pvTimeStr As String
        Dim vRS As FitsRS

        ' Defaults mean a table with no open order shows just its name in mcColorST(1) and returns
        ' False.
        getTableDisp3 = False
        psText = psTblName
        pCOLOR = mcColorST(1)
        bmADODB.vSQL = "Select RNo, CheckNo, CustTotal, Remark, OrderAmt, FileDate, UpdDate From ORDERH"
        ' An open order has a NULL OPDate and a blank or NULL BillTime; only the newest by
        ' FileDate is read.
        bmADODB.vSQL = bmADODB.vSQL & " WHERE OPDate is NULL"
        bmADODB.vSQL = bmADODB.vSQL & "   AND TblName = " & QuotStr(psTblName, False)
        bmADODB.vSQL = bmADODB.vSQL & "   AND (BillTime = '' or BillTime is NULL) "
        bmADODB.vSQL = bmADODB.vSQL & " Order By filedate desc "
        vRS = goFC.Execute(bmADODB.vSQL, 0)
        If vRS.EOF Then
            '未開檯
            Exit Function
        End If
        '已開檯
        psFileDate = vRS("FileDate") & ""
        pvTimeStr = FormatFS(psFileDate, "HH:mm")
        psCheckNo = vRS("CheckNo") & ""
        psRemark = vRS("Remark") & ""
        ' The guest count is shown only when it is positive.
        If ValFS(vRS("CustTotal") & "") > 0 Then
            psCustTotal = vRS("CustTotal") & _T("位", "")
        Else
            psCustTotal = ""
        End If
        ' Example: table A1 opened at 18:05 with 4 guests gives A1, then [18:05], then 4 followed
        ' by its suffix, each on its own line.
        psText = psText & vbCrLf & "[" & pvTimeStr & "]"
        If psCustTotal <> "" Then psText = psText & vbCrLf & psCustTotal

        ' A CheckNo longer than six characters takes mcColorST(4) and skips the elapsed-time
        ' colouring.
        If psCheckNo.Length > 6 Then
            pCOLOR = mcColorST(4)
            getTableDisp3 = True
            Exit Function
        End If
        ' If FileDate cannot be converted, the error path returns False with psText already
        ' extended.
        Dim lMin As Long = DateDiff(DateInterval.Minute, CDate(psFileDate), Date.Now)
        ' miCheckTblTime sets how many thresholds apply, and they are tested from the highest
        ' down. Example: level 2, miTSTime1 30, miTSTime2 60, lMin 45 gives mcTSColor(1). Levels
        ' outside 0 to 4 keep mcColorST(1).
        Select Case miCheckTblTime
            Case 0
                pCOLOR = mcColorST(1)
            Case 1
                Select Case lMin
                    Case Is >= miTSTime1
                        pCOLOR = mcTSColor(1)
                    Case Else
                        pCOLOR = mcTSColor(0)
                End Select
            Case 2
                Select Case lMin
                    Case Is >= miTSTime2
                        pCOLOR = mcTSColor(2)
                    Case Is >= miTSTime1
                        pCOLOR = mcTSColor(1)
                    Case Else
                        pCOLOR = mcTSColor(0)

                End Select
            Case 3
                Select Case lMin
                    Case Is >= miTSTime3
                        pCOLOR = mcTSColor(3)
                    Case Is >= miTSTime2
                        pCOLOR = mcTSColor(2)
                    Case Is >= miTSTime1
                        pCOLOR = mcTSColor(1)
                    Case Else
                        pCOLOR = mcTSColor(0)
                End Select
            Case 4
                Select Case lMin
                    Case Is >= miTSTime4
                        pCOLOR = mcTSColor(4)
                    Case Is >= miTSTime3
                        pCOLOR = mcTSColor(3)
                    Case Is >= miTSTime2
                        pCOLOR = mcTSColor(2)
                    Case Is >= miTSTime1
                        pCOLOR = mcTSColor(1)
                    Case Else
                        pCOLOR = mcTSColor(0)
                End Select
        End Select

        ' True means an open order was found and both psText and pCOLOR reflect it.
        getTableDisp3 = True

Err_Exit:
        On Error Resume Next
        Exit Function
Err_Hand:
        bmBase.ErrorProc(gPOSID & "_" & "getTableDisp3")
        Resume Err_Exit
    End Function

End Class
