' Reads a weight from a serial-port scale, multiplies it by the unit price passed in, rounds the
' amount, and hands the amount, weight text and unit back through ByRef arguments. The scale model
' in msWeightType picks one Select Case branch, and each branch has its own framing rules, retry
' loop and stable-reading test on the port named by msWeightPort. Each branch opens the port,
' polls it, closes it, parses the text, and then either falls through to the True result or jumps
' to ExitHand. ExitHand closes the port once more, and ErrHand logs through ErrorSave before
' returning there.
Imports System.Security.Permissions
Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1Command.C1Command
Imports C1.Win.C1FlexGrid

Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' In this file it is used only as the read length (17) passed to PortRead in the AWH3 branch.
    ''' </summary>
    Const FGTMP_Price2 As Integer = 17 '第2單位單價

    ''' <summary>
    ''' pdPrice comes in as the unit price and leaves as the rounded amount. psItemNote receives the
    ''' weight text with its unit. pdWeight is set only by the DI-166 and AE3-30 branches.
    ''' psPriceCap is read and never written back. Returns True only when a branch finishes without
    ''' jumping to ExitHand.
    ''' </summary>
    Function getWeightScale(ByRef pdPrice As Decimal, ByRef psItemNote As String, ByRef pdWeight As Decimal, ByRef psPriceCap As String) As Boolean
        On Error GoTo ErrHand
        Dim PortID As IntPtr, sBuf As String
        Dim F As Integer, sMsg As String
        Dim vPrice As Decimal, sData As String, i As Integer
        Dim sData2 As String
        Dim LRC As Integer, EOT As Integer, dPrice As Decimal, iTmp As Integer
        Dim sErrMark As String, arr() As String, P1 As Integer
        Dim dWeight As Decimal, sWeight As String, sTmpWeight As String
        Dim sPriceCap As String, iCount As Integer

        sMsg = ""
        sTmpWeight = ""
        sErrMark = ""
        sWeight = ""
        sData2 = ""
        sData = ""
        getWeightScale = False
        ' With no port configured, the function returns False and leaves every ByRef argument
        ' unchanged.
        If msWeightPort = "" Then GoTo ExitHand
        ' Working copy of the unit. The DI-166 parser can replace it, and the AE3-30 branch uses
        ' it to pick a unit conversion.
        sPriceCap = psPriceCap

        Select Case msWeightType
            Case ""
                GoTo ExitHand
            Case "DI-166"
                Dim bErrRead As Boolean = False
                If PortOpen(msWeightPort, PortID, 19200, 0, 300, 8) = False Then
                    sMsg = _T("連接秤重機失敗", "") & msWeightPort
                    WriteLog(sMsg)
                    GoTo ExitHand
                End If
                F = FGTMP_Price2Cap
                ' The first pass allows 25 reads. After the operator is prompted, the retry pass
                ' allows only 3.
                iCount = 25
                ' Runs at most two passes. A second zero reading leaves through Exit Do, and a
                ' non-zero weight leaves through Go_Next.
                Do
                    For i = 1 To iCount
                        If PortRead(PortID, sBuf, F, iTmp) = False Then
                            WriteLog("getWeightScale Error:" & HexDump(sBuf, FGTMP_ItemNote))
                        End If
                        ' On success the parser has filled dWeight and may have set sPriceCap. On
                        ' failure sMsg carries its reason, which is logged before the next read.
                        If parse_DI166Buf(sBuf, dWeight, sPriceCap, sMsg) = True Then Exit For
                        If sMsg = "ERRORDATA" Then F = FGTMP_Price2Cap
                        sMsg = "parse_DI-166 Error:" & sMsg
                        WriteLog(sMsg)
                        Pause(0.2)
                    Next
                    ' A zero weight after all reads counts as no reading, so the operator is shown
                    ' the price and unit before one shorter retry pass.
                    If dWeight = 0 Then
                        If bErrRead = True Then Exit Do
                        sMsg = "單價:" & pdPrice & ", 單位:" & sPriceCap
                        sMsg = sMsg & vbCrLf & _T("重量重讀,請按離開", "")
                        frmMsg.ShowMsg(sMsg, "", False)
                        bErrRead = True
                        iCount = 3
                    Else
                        GoTo Go_Next
                    End If
                Loop
                ' Reached only through Exit Do, which means both passes ended with a zero weight.
                sMsg = _T("沒有讀取到資料", "")
                frmMsg.ShowMsg(sMsg, "", False)
                GoTo ExitHand

Go_Next:
                PortClose(PortID)
                pdWeight = dWeight
                WriteLog("getWeightScale dWeight:" & dWeight)
                vPrice = dWeight * pdPrice
                ' Rounds half up to a whole amount. For example, 1.25 times 30 is 37.5, and
                ' Int(38.0) gives 38.
                pdPrice = Int(vPrice + 0.5)
                psItemNote = Trim(CStr(dWeight)) & sPriceCap

                My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)

            Case "XMU"
                If PortOpen(msWeightPort, PortID, 9600, 0, 1000, 8) = False Then
                    sMsg = _T("連接秤重機失敗", "") & msWeightPort
                    WriteLog(sMsg)
                    GoTo ExitHand
                End If
                ' FGTMP_ItemNote serves here both as the number of attempts and as the hex dump
                ' length.
                For i = 1 To FGTMP_ItemNote
                    Pause(0.1)
                    If PortRead(PortID, sBuf, FGTMP_AvailQty, 0) = False Then
                        WriteLog("getWeightScale Error:" & HexDump(sBuf, FGTMP_ItemNote))
                    Else
                        WriteLog("getWeightScale data:" & HexDump(sBuf, FGTMP_ItemNote))
                    End If
                    sBuf = Replace(sBuf, vbCrLf, "")
                    ' Accepts only frames with spaces at positions 1 and 9. A frame is taken once
                    ' two consecutive reads match exactly, which treats an identical repeat as a
                    ' settled reading.
                    If Mid(sBuf, 1, 1) = " " And Mid(sBuf, 9, 1) = " " Then
                        If sBuf = sData2 Then
                            sData = sBuf
                            Exit For
                        Else
                            sData2 = sBuf
                        End If
                    End If
                Next
                PortClose(PortID)
                If sData = "" Then
                    WriteLog("getWeightScale Time-Out")
                    GoTo ExitHand
                End If

                ' The weight field is the seven characters after the leading space.
                sWeight = Mid(sData, 2, 7)
                sWeight = Trim(sWeight)
                WriteLog("getWeightScale sWeight:" & sWeight)
                WriteLog("============================")
                WriteLog("getWeightScale pdPrice:" & pdPrice)
                ' The unit is the two characters starting at position FGTMP_ItemNote of the
                ' accepted frame.
                sPriceCap = Mid(sData, FGTMP_ItemNote, 2)
                dWeight = ValFS(sWeight)
                vPrice = dWeight * pdPrice
                WriteLog("getWeightScale vWeight:" & dWeight)
                WriteLog("getWeightScale vPrice:" & vPrice)
                pdPrice = Int(vPrice + 0.5)
                WriteLog("getWeightScale pdPrice:" & pdPrice)
                psItemNote = Trim(sWeight) & sPriceCap
            Case "AM3"
                If PortOpen(msWeightPort, PortID, 9600, 0, 1000, 8) = False Then
                    sMsg = _T("連接秤重機失敗", "") & msWeightPort
                    WriteLog(sMsg)
                    GoTo ExitHand
                End If
                sMsg = msWeightType & ", Port=" & msWeightPort
                WriteLog(sMsg)
                sWeight = ""
                For i = 1 To 5
                    If PortRead(PortID, sBuf, 30, 0) = False Then
                        WriteLog("getWeightScale Error:" & HexDump(sBuf, FGTMP_ItemNote))
                    End If
                    WriteLog("get:" & sBuf)
                    F = InStr(1, sBuf, "+")
                    ' The "+" sign must appear before position FGTMP_ServType. The item note takes
                    ' eight characters after the sign, and the weight takes seven.
                    If F > 0 And F < FGTMP_ServType Then
                        psItemNote = Trim(Mid(sBuf, F + 1, 8))
                        sWeight = Trim(Mid(sBuf, F + 1, 7))
                        Exit For
                    End If
                Next
                PortClose(PortID)
                If sWeight = "" Then
                    sMsg = _T("沒有取到資料, 請重試", "")
                    frmMsg.ShowMsg(sMsg, "", False)
                    GoTo ExitHand
                End If
                dWeight = ValFS(sWeight)
                ' A zero weight returns False, but psItemNote has already been overwritten by this
                ' point.
                If dWeight = 0 Then GoTo ExitHand
                vPrice = dWeight * pdPrice
                pdPrice = Int(vPrice + 0.5)
            Case "ACS-V1"
                If PortOpen(msWeightPort, PortID, 9600, 0, 1000, 8) = False Then
                    sMsg = _T("連接秤重機失敗", "") & msWeightPort
                    WriteLog(sMsg)
                    frmMsg.ShowMsg(sMsg, "", False)
                    GoTo ExitHand
                End If
                For i = 1 To FGTMP_Price2Cap
                    ' Each attempt sends Chr(18) before waiting for up to 37 characters of reply.
                    sBuf = Chr(18) : '按秤重開始
                    If PortPut(PortID, sBuf) = False Then
                        WriteLog("getWeightScale PortPut Error:" & HexDump(sBuf, FGTMP_ItemNote))
                    End If
                    Pause(0.1)
                    If PortRead(PortID, sBuf, 37, 0) = False Then
                        WriteLog("getWeightScale Error:" & HexDump(sBuf, FGTMP_ItemNote))
                    Else
                        WriteLog("getWeightScale data:" & sBuf)
                    End If
                    WriteLog("sBuf Length:" & sBuf.Length)
                    ' The weight field is the nine characters after the first "S". When no "S" is
                    ' found, sData keeps its previous value.
                    P1 = InStr(sBuf, "S")
                    If P1 < 1 Then
                        sErrMark = ""
                    Else
                        sData = Mid(sBuf, P1 + 1, 9)
                        WriteLog("sData:" & sData)
                        ' Characters 3 to 7 reading "0.000" mean an empty pan, so the command is
                        ' sent again.
                        If Mid(sData, 3, 5) = "0.000" Then Continue For
                        Exit For
                    End If
                Next
                PortClose(PortID)
                ' The weight number comes from the front of the field, and the whole
                ' nine-character field becomes the item note.
                sWeight = LeftFS(sData, 7)
                psItemNote = sData
                If sWeight = "" Then
                    WriteLog("getWeightScale Time-Out")
                    GoTo ExitHand
                End If
                dWeight = ValFS(sWeight)
                vPrice = dWeight * pdPrice
                pdPrice = Int(vPrice + 0.5)
            Case "AWH3"
                If PortOpen(msWeightPort, PortID, 9600, 0, 1000, 8) = False Then
                    sMsg = _T("連接秤重機失敗", "") & msWeightPort
                    WriteLog(sMsg)
                    frmMsg.ShowMsg(sMsg, "", False)
                    GoTo ExitHand
                End If
                For i = 1 To FGTMP_Price2Cap
                    Pause(0.1)
                    If PortRead(PortID, sBuf, FGTMP_Price2, 0) = False Then
                        WriteLog("getWeightScale Error:" & HexDump(sBuf, FGTMP_ItemNote))
                    Else
                        WriteLog("getWeightScale data:" & sBuf)
                    End If
                    sBuf = Replace(sBuf, vbCrLf, "")
                    ' Here LRC and EOT hold the positions of "+" and "g" in the frame.
                    LRC = InStr(sBuf, "+")
                    EOT = InStr(sBuf, "g")
                    ' A "+" with no "g", or a "g" before the "+", ends polling. At that point
                    ' sData is empty, so the branch reports a time-out.
                    If LRC > EOT Then Exit For
                    If LRC > 0 And EOT > 0 Then
                        sData = sBuf
                        ' A frame counts only when it matches the previous one. Otherwise it is
                        ' remembered in sData2 and sData is cleared, so sData is non-empty only
                        ' after a match.
                        If sData = sData2 Then Exit For
                        sData2 = sData
                        sData = ""
                    End If
                Next
                PortClose(PortID)
                If sData = "" Then
                    WriteLog("getWeightScale Time-Out")
                    GoTo ExitHand
                End If

                ' Takes the text between the sign and the unit. For "+  123.4g", LRC is 1 and EOT
                ' is 9, so Mid(sData, 2, 7) gives "  123.4", which trims to 123.4.
                sWeight = Mid(sData, LRC + 1, EOT - LRC - 1)
                sWeight = Trim(sWeight)
                WriteLog("getWeightScale sWeight:" & sWeight)
                WriteLog("============================")
                WriteLog("getWeightScale pdPrice:" & pdPrice)
                dWeight = ValFS(sWeight)
                vPrice = dWeight * pdPrice
                WriteLog("getWeightScale vWeight:" & dWeight)
                WriteLog("getWeightScale vPrice:" & vPrice)
                pdPrice = Int(vPrice + 0.5)
                WriteLog("getWeightScale pdPrice:" & pdPrice)
                psItemNote = Trim(sWeight) & "g"
            Case "AE3-30A"
                If PortOpen(msWeightPort, PortID, 9600, 0, 1000, 8) = False Then
                    sMsg = _T("連接秤重機失敗", "") & msWeightPort
                    WriteLog(sMsg)
                    GoTo ExitHand
                End If
                For i = 1 To FGTMP_Price2Cap
                    Pause(0.1)
                    If PortRead(PortID, sBuf, 9, 0) = False Then
                        WriteLog("getWeightScale Error:" & HexDump(sBuf, FGTMP_ItemNote))
                    Else
                        WriteLog("getWeightScale data:" & HexDump(sBuf, FGTMP_ItemNote))
                    End If
                    ' Strips CR and LF in any combination, because the whole remaining read is the
                    ' weight.
                    sBuf = Replace(sBuf, vbCrLf, "")
                    sBuf = Replace(sBuf, vbLf, "")
                    sBuf = Replace(sBuf, vbCr, "")
                    sData = sBuf
                    ' Two identical non-empty reads in a row are needed. An empty read resets the
                    ' comparison.
                    If sData <> "" And sData = sData2 Then Exit For
                    sData2 = sData
                Next
                PortClose(PortID)
                If sData = "" Then
                    WriteLog("getWeightScale Time-Out")
                    GoTo ExitHand
                End If

                sWeight = sData
                sWeight = Trim(sWeight)
                WriteLog("getWeightScale sWeight:" & sWeight)
                WriteLog("============================")
                WriteLog("getWeightScale pdPrice:" & pdPrice)
                dWeight = ValFS(sWeight)
                vPrice = dWeight * pdPrice
                WriteLog("getWeightScale vWeight:" & dWeight)
                WriteLog("getWeightScale vPrice:" & vPrice)
                pdPrice = Int(vPrice + 0.5)
                WriteLog("getWeightScale pdPrice:" & pdPrice)
                psItemNote = Trim(sWeight) & "kg"
            Case "AE3-30"
                If PortOpen(msWeightPort, PortID, 9600, 0, 1000, 8) = False Then
                    sMsg = _T("連接秤重機失敗", "") & msWeightPort
                    WriteLog(sMsg)
                    frmMsg.ShowMsg(sMsg, "", False)
                    GoTo ExitHand
                End If
                For i = 1 To 5
                    If PortRead(PortID, sBuf, 30, 0) = False Then
                        WriteLog("getWeightScale Error:" & HexDump(sBuf, FGTMP_ItemNote))
                    Else
                        WriteLog("getWeightScale data:" & sBuf)
                    End If
                    ' A read that starts with "+" is a whole frame. Otherwise a frame split across
                    ' reads is rebuilt: the tail from "+" is kept in sErrMark, and the next read's
                    ' text before its own "+" is appended to it.
                    If Mid(sBuf, 1, 1) = "+" Then
                        sData = sBuf
                        If sData = sData2 Then Exit For
                        sData2 = sData
                    Else
                        LRC = InStr(sBuf, "+")
                        ' A read with no "+" discards any partial frame.
                        If LRC < 1 Then
                            sErrMark = ""
                        ElseIf sErrMark = "" Then
                            sErrMark = Mid(sBuf, LRC)
                        Else
                            sData = sErrMark & Mid(sBuf, 1, LRC - 1)
                            sErrMark = ""
                            If sData = sData2 Then Exit For
                            sData2 = sData
                        End If
                    End If
                Next
                PortClose(PortID)
                If sData = "" Then
                    WriteLog("getWeightScale Time-Out")
                    GoTo ExitHand
                End If

                WriteLog("讀取秤重:" & sData)
                ' Only the first line of the accepted data is parsed. Mid(arr(0), 2) skips the
                ' sign.
                arr = Split(sData, vbCrLf)

                If sPriceCap = "兩" Then
                    ' The raw value is divided by 0.6 and multiplied by 16, then rounded to two
                    ' decimals. For example, 0.45 gives 12.
                    dWeight = Int(Val(Mid(arr(0), 2)) / 0.6 * 16 * 100 + 0.5) / 100
                ElseIf sPriceCap = "斤" Then
                    ' The same scaling without the factor of 16. For example, 0.6 gives 1.
                    dWeight = Int(Val(Mid(arr(0), 2)) / 0.6 * 100 + 0.5) / 100
                Else
                    dWeight = Val(Mid(arr(0), 2))
                End If

                If gvCustApp = "IXSALOR" Then
                    ' Cuts the weight to two decimals without rounding. For example, 1.2345
                    ' becomes "1.23".
                    P1 = InStr(dWeight, ".")
                    If P1 > 0 Then
                        sTmpWeight = Mid(dWeight, 1, P1 + 2)
                        dWeight = ValFS(sTmpWeight)
                    End If
                End If
                ' The unit price is kept in dPrice so the log line can show it after pdPrice
                ' becomes the amount.
                dPrice = Val(pdPrice)
                pdPrice = dWeight * dPrice
                ' Adding 0.9 before Int moves fractions of 0.1 or more up. For example, 37.2
                ' becomes 38.
                If gvCustApp = "IXSALOR" Then '無條件進位
                    pdPrice = Int(pdPrice + 0.9)
                Else
                    pdPrice = Int(pdPrice + 0.5)
                End If
                If sPriceCap = "" Then
                    psItemNote = dWeight & "kg"
                Else
                    psItemNote = dWeight & sPriceCap
                End If
                WriteLog("換算後重量:" & dWeight & sPriceCap & "/單價:" & dPrice & "/金額:" & pdPrice)
                pdWeight = dWeight
            Case Else
                GoTo ExitHand
        End Select
        ' Reached only when a branch ran to its end without jumping to ExitHand.
        getWeightScale = True

ExitHand:
        ' Every branch has already closed the port, so errors from closing it a second time, or
        ' from a port that was never opened, are ignored.
        On Error Resume Next
        PortClose(PortID)
        Exit Function
ErrHand:
        ' sMsg holds whatever the failing branch last set, which gives the log entry some context.
        ErrorSave(gPOSID & "_fmAP03_getWeightScale:" & sMsg, "")
        GoTo ExitHand
        Resume Next
    End Function

End Class
