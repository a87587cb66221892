' Voids the online card payment linked to a check on a given business date. Void_TGV2Payment reads
' the PO2Order_JSKDS parameter and, when it is "Y", hands the whole job to Void_TGV2Payment_JSKDS.
' Otherwise it finds an unreversed online-payment row in vcardlog, cancels it through the gateway
' that matches its transaction type, and then marks the row reversed. Both functions return True
' when nothing matches, and False when a cancel fails or an error is raised.
Imports C1.Win.C1FlexGrid
Imports System.Drawing.Printing
Imports ADODB

Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

#Region "Function"

    Private Function Void_TGV2Payment(ByVal psOPDate As String, ByVal psCheckNo As String) As Boolean

        On Error GoTo Exit_Proc
        '
        Dim rs As FitsRS
        Dim lsSQL As String, lsRemdk As String
        Dim lsTxnType As String, llRno As Integer
        Void_TGV2Payment = False

        '------------------------------------------------------------------------------
        '20150818 如果是JSKDS模式  就圈選po_h 
        Dim lsJS_KDS As String
        lsJS_KDS = goFC.Param("PO2Order_JSKDS", "")
        If lsJS_KDS = "Y" Then
            Void_TGV2Payment = Void_TGV2Payment_JSKDS(psOPDate, psCheckNo)
            Exit Function
        End If
        '------------------------------------------------------------------------------
        '
        lsSQL = "select * from  vcardlog"
        lsSQL = lsSQL & " where txndate = " & goFC.QuotDate(psOPDate)
        lsSQL = lsSQL & " and refcheckno = " & QuotStr(psCheckNo, False)
        ' The '已沖正' filter makes a repeated void find no row and return True.
        lsSQL = lsSQL & " and txntype like '%線上付款%'"
        lsSQL = lsSQL & " and userid <> '已沖正'"
        rs = goFC.Execute(lsSQL, 0)
        If rs.EOF Then
            Void_TGV2Payment = True
            Exit Function
        End If

        '
        lsRemdk = "" & rs("Remark")
        lsTxnType = "" & rs("TxnType")
        ' Only the first matching row is read and voided.
        llRno = ValFS("" & rs("Rno"))
        '
        If lsTxnType = "TGV2線上付款" Then
            ' A transaction type matching neither branch skips the gateway but still marks the row
            ' reversed.
            If Not Proc_GoStatus("cancel", lsRemdk) Then Exit Function
        ElseIf lsTxnType = "ND線上付款" Then
            If Not Proc_NidiStatus("CANCELOR", lsRemdk, "") Then Exit Function
        End If
        '
        goFC.SQL = "Update vcardlog set userid = '已沖正' where rno =  " & llRno
        goFC.Execute("", 0)
        '
        Void_TGV2Payment = True
        Exit Function

' Logs the error and exits with the False set at entry; Resume Next is never reached.
Exit_Proc:
        ErrorSave("fmOPQuery_Void_TGV2Payment", "")
        Exit Function
        Resume Next
    End Function

    ''' <summary>
    ''' The order's OrderPid is matched as po_h.storeid, and that row's INVCustName is sent as the
    ''' cancel reference.
    ''' </summary>
    Private Function Void_TGV2Payment_JSKDS(ByVal psOPDate As String, ByVal psCheckNo As String) As Boolean
        On Error GoTo Exit_Proc

        Dim rs As FitsRS
        Dim lsSQL As String, lsTGV2Id As String, lsINVCustName As String, lsOrderNo As String
        Void_TGV2Payment_JSKDS = False

        '
        lsSQL = "select * from orderh"
        lsSQL = lsSQL & " where orderdate = " & goFC.QuotDate(psOPDate)
        lsSQL = lsSQL & " and checkno = " & QuotStr(psCheckNo, False)
        rs = goFC.Execute(lsSQL, 0)
        If rs.EOF Then
            Void_TGV2Payment_JSKDS = True
            Exit Function
        End If
        '

        lsTGV2Id = "" & rs("OrderPid")
        lsSQL = "select * from po_h"
        lsSQL = lsSQL & " where shipdate = " & goFC.QuotDate(psOPDate)
        lsSQL = lsSQL & " and storeid = " & QuotStr(lsTGV2Id, False)
        lsSQL = lsSQL & " and ordertype = 'TGV2' "
        rs = goFC.Execute(lsSQL, 0)

        If rs.EOF Then
            Void_TGV2Payment_JSKDS = True
            Exit Function
        End If

        lsINVCustName = "" & rs("INVCustName")
        lsOrderNo = "" & rs("OrderNo")

        ' An empty INVCustName gives nothing to cancel, so it counts as success.
        If lsINVCustName = "" Then
            Void_TGV2Payment_JSKDS = True
            Exit Function
        End If

        '
        If Not Proc_GoStatus("cancel", lsINVCustName) Then Exit Function

        '

        '寫LOG
        WriteLog(gPOSID & "[" & "TGV2取消付款]" & "訂單編號:" & lsOrderNo & "/桌次:" & lsTGV2Id & "/帳單號:" & psCheckNo)

        Void_TGV2Payment_JSKDS = True
        Exit Function

' Errors are logged and the function returns False.
Exit_Proc:
        ErrorSave("fmOPQuery_Void_TGV2Payment_JSKDS", "")
        Exit Function

        Resume Next
    End Function

#End Region
End Class
