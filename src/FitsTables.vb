Imports System.Reflection

''' <summary>
''' Base of the table-record classes: each public field is the column of the same name. AddNew(cn)
''' inserts the fields that were given a value (the others take the column default), one
''' OdbcParameter a value, converted to the column type; a class with an RNo field gets back the
''' serial RNo the insert produced. UpdateRow(cn) writes the given fields back to the row whose RNo
''' is the RNo field. Both return False (and write the reason to the log) on a failure.
''' </summary>
Public MustInherit Class FitsTable
    ''' <summary>
    ''' Table name, set once by the constructor. It is placed as-is into the INSERT and UPDATE text
    ''' and used as the prefix of every log message.
    ''' </summary>
    Private msTable As String

    ''' <summary>
    ''' Leaves every public field Nothing, so a later AddNew or UpdateRow writes only the fields the
    ''' caller assigns afterwards.
    ''' </summary>
    Protected Sub New(ByVal psTable As String)
        msTable = psTable
    End Sub

    ''' <summary>Takes the fields from the current row of a FitsRS (NULL gives Nothing).</summary>
    Protected Sub New(ByVal psTable As String, ByVal pRS As FitsRS)
        msTable = psTable
        ' Each recordset column is matched to a public instance field by name, ignoring case.
        ' Columns with no field of that name are skipped.
        Dim loF As FieldInfo
        For i As Integer = 0 To pRS.FieldCount - 1
            loF = Me.GetType().GetField(pRS.FieldName(i), BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            ' A DBNull column leaves its field Nothing, which keeps that column out of a later
            ' AddNew or UpdateRow. Other values are stored as they come, since every field of the
            ' shown subclasses is Object.
            If loF IsNot Nothing AndAlso Not IsDBNull(pRS(i)) Then loF.SetValue(Me, pRS(i))
        Next
    End Sub

    ''' <summary>
    ''' Returns the columns to write: each public instance field other than RNo (compared ignoring
    ''' case) whose value is not Nothing. An empty string is not Nothing, so it is written. RNo is
    ''' kept out because AddNew takes it from the database and UpdateRow puts it in the WHERE
    ''' clause.
    ''' </summary>
    Private Function GivenFields() As List(Of FieldInfo)
        Dim llFields As New List(Of FieldInfo)
        For Each loF As FieldInfo In Me.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance)
            If String.Compare(loF.Name, "RNo", True) <> 0 AndAlso loF.GetValue(Me) IsNot Nothing Then llFields.Add(loF)
        Next
        Return llFields
    End Function

    ''' <summary>
    ''' Looks up RNo exactly as spelled, with no IgnoreCase. It returns Nothing for classes without
    ''' that field, such as ORDERH, PO_H or VIPPointI.
    ''' </summary>
    Private Function RNoField() As FieldInfo
        Return Me.GetType().GetField("RNo", BindingFlags.Public Or BindingFlags.Instance)
    End Function

    ''' <summary>
    ''' For example, an ORDERI with only ItemCode = "A1" and Qty = 2 set builds "INSERT INTO ORDERI
    ''' (ItemCode, Qty) VALUES (?, ?) RETURNING RNo" with the values ["A1", 2], each converted to
    ''' its column type.
    ''' </summary>
    Public Function AddNew(ByVal pCn As FitsConnection) As Boolean
        Dim ldCols As Dictionary(Of String, Type), llValues As New List(Of Object)
        Dim lsCols As String = "", lsMarks As String = "", lsSQL As String, ltType As Type = Nothing
        Dim loRS As FitsRS
        On Error GoTo L1
        AddNew = False
        ' Maps each column name of the table to its type. A field with no matching column leaves
        ' ltType Nothing when the value is converted.
        ldCols = pCn.TableColumns(msTable)
        For Each loF As FieldInfo In GivenFields()
            ldCols.TryGetValue(loF.Name, ltType)
            ' Names, marks and values are appended in the same pass, so the nth ? always lines up
            ' with the nth value whatever order reflection gives the fields.
            lsCols &= If(lsCols = "", "", ", ") & loF.Name
            lsMarks &= If(lsMarks = "", "?", ", ?")
            llValues.Add(FitsConnection.ConvertTo(loF.GetValue(Me), ltType))
            ltType = Nothing
        Next
        ' With no given field, the row is inserted with every column at its default.
        If lsCols = "" Then
            lsSQL = "INSERT INTO " & msTable & " DEFAULT VALUES"
        Else
            lsSQL = "INSERT INTO " & msTable & " (" & lsCols & ") VALUES (" & lsMarks & ")"
        End If
        ' Only classes that declare RNo ask for the new serial back.
        If RNoField() IsNot Nothing Then lsSQL &= " RETURNING RNo"
        loRS = pCn.RunSQL(lsSQL, llValues)
        ' Overwrites any RNo the caller set with the first column of the returned row. This lets
        ' OCHECK and M_CHECK pass the same object to Update afterwards.
        If RNoField() IsNot Nothing Then RNoField().SetValue(Me, loRS(0))
        AddNew = True
L0:
        Exit Function
L1:
        WriteLog(msTable & ".AddNew: " & Err.Description)
        Resume L0
    End Function

    ''' <summary>
    ''' Example: an OCHECK with RNo = 57 and CheckAmt = 100 set runs "UPDATE OCHECK SET CheckAmt = ?
    ''' WHERE RNo = ?" with the values [100, 57].
    ''' </summary>
    Protected Function UpdateRow(ByVal pCn As FitsConnection) As Boolean
        Dim ldCols As Dictionary(Of String, Type), llValues As New List(Of Object)
        Dim lsSet As String = "", ltType As Type = Nothing, liRec As Integer
        On Error GoTo L1
        UpdateRow = False
        ldCols = pCn.TableColumns(msTable)
        ' Builds the SET list the same way AddNew builds its column list, so the values stay in
        ' the order of the ? marks.
        For Each loF As FieldInfo In GivenFields()
            ldCols.TryGetValue(loF.Name, ltType)
            lsSet &= If(lsSet = "", "", ", ") & loF.Name & " = ?"
            llValues.Add(FitsConnection.ConvertTo(loF.GetValue(Me), ltType))
            ltType = Nothing
        Next
        ' RNo goes last to match the ? in the WHERE clause. Its text passes through Val, so an
        ' unset RNo ("" from Nothing) becomes 0, and "12abc" becomes 12.
        llValues.Add(CLng(Val(RNoField().GetValue(Me) & "")))
        ' liRec is read as the number of rows the UPDATE changed.
        pCn.RunSQL("UPDATE " & msTable & " SET " & lsSet & " WHERE RNo = ?", llValues, liRec)
        ' True only when at least one row matched. A zero count also gets its own log line below,
        ' separate from the error log at L1.
        UpdateRow = (liRec > 0)
        If liRec = 0 Then WriteLog(msTable & ".Update: no row RNo=" & RNoField().GetValue(Me))
L0:
        Exit Function
L1:
        WriteLog(msTable & ".Update: " & Err.Description)
        Resume L0
    End Function
End Class

''' <summary>Row of OCHECK: check header (one row a bill).</summary>
Public Class OCHECK
    Inherits FitsTable
    ''' <summary>
    ''' Each field name is used verbatim as an OCHECK column name in the generated SQL.
    ''' </summary>
    Public BillTime As Object
    Public CashAmt As Object
    Public CheckAmt As Object
    Public CheckDate As Object
    Public CheckNo As Object
    Public CustCount01 As Object
    Public CustCount02 As Object
    Public CustCount03 As Object
    Public CustCount04 As Object
    Public CustNo As Object
    Public CustTotal As Object
    Public DeductAmt As Object
    Public DelMark As Object
    Public Discount As Object
    Public OPDate As Object
    Public OrderAmt As Object
    Public PayAmt1 As Object
    Public PayAmt2 As Object
    Public PayAmt3 As Object
    Public PayAmt4 As Object
    Public PayType As Object
    Public POSID As Object
    Public Remark As Object
    ''' <summary>
    ''' Never written as a column. It is filled from the database by AddNew and selects the row for
    ''' Update.
    ''' </summary>
    Public RNo As Object
    Public Service As Object
    Public ServID As Object
    Public ShiftID As Object
    Public ShiftName As Object
    Public StoreID As Object
    Public Tax As Object
    Public UserID As Object
    Public VIPNO As Object

    Public Sub New()
        MyBase.New("OCHECK")
    End Sub

    ''' <summary>
    ''' Public entry to UpdateRow. Among the shown classes, only OCHECK and M_CHECK expose it.
    ''' </summary>
    Public Function Update(ByVal pCn As FitsConnection) As Boolean
        Return UpdateRow(pCn)
    End Function
End Class

''' <summary>Row of ORDERH: order header (one row a table visit).</summary>
Public Class ORDERH
    Inherits FitsTable
    ''' <summary>
    ''' ORDERH declares no RNo, so its AddNew adds no RETURNING clause and gives back no serial.
    ''' </summary>
    Public AreaNo As Object
    Public BillTime As Object
    Public CheckNo As Object
    Public CustCount01 As Object
    Public CustCount02 As Object
    Public CustCount03 As Object
    Public CustCount04 As Object
    Public CustTotal As Object
    Public OrderAmt As Object
    Public OrderDate As Object
    Public OrderPID As Object
    Public POSID As Object
    Public Remark As Object
    Public ServID As Object
    Public StoreID As Object
    Public TblName As Object
    Public TblNo As Object
    Public TblSeq As Object
    Public UserID As Object

    Public Sub New()
        MyBase.New("ORDERH")
    End Sub
End Class

''' <summary>Row of ORDERI: order line; RNo is the serial the insert produced.</summary>
Public Class ORDERI
    Inherits FitsTable
    ''' <summary>
    ''' Each field name is used verbatim as an ORDERI column name.
    ''' </summary>
    Public Amt As Object
    Public CtrlFlag As Object
    Public DelMark As Object
    Public ItemCode As Object
    Public ItemName As Object
    Public ItemRemark As Object
    Public ItemType As Object
    Public KPMark As Object
    Public KPort As Object
    Public KSMark As Object
    Public ListNo As Object
    Public OrderDate As Object
    Public OrderPID As Object
    Public OrderTime As Object
    Public OrderUserID As Object
    Public POSID As Object
    Public Price As Object
    Public PriceCap As Object
    Public PriceType As Object
    Public Qty As Object
    Public RefCheckNo As Object
    Public RefKPType As Object
    Public Remark As Object
    ''' <summary>
    ''' Receives the serial from AddNew. ORDERI has no Update, so the value is only read by callers.
    ''' </summary>
    Public RNo As Object
    Public ServType As Object
    Public StoreID As Object
    Public TblName As Object
    Public TblSeq As Object
    Public TypeNo As Object
    Public UserID As Object

    Public Sub New()
        MyBase.New("ORDERI")
    End Sub
End Class

''' <summary>Row of INVOICE: invoice; RNo is the serial the insert produced.</summary>
Public Class INVOICE
    Inherits FitsTable
    ''' <summary>
    ''' The INVOICE columns written by AddNew; only fields given a value are sent.
    ''' </summary>
    Public BNo As Object
    Public CardType As Object
    Public CheckNo As Object
    Public InvAmt As Object
    Public InvDate As Object
    Public InvMonth As Object
    Public InvNo As Object
    Public InvType As Object
    Public POSID As Object
    Public Remark As Object
    ''' <summary>
    ''' Filled by AddNew from the RETURNING row.
    ''' </summary>
    Public RNo As Object
    Public SCharge As Object
    Public StoreID As Object
    Public UserID As Object

    Public Sub New()
        MyBase.New("INVOICE")
    End Sub
End Class

''' <summary>Row of M_CHECK: daily sales total (one row an OPDate).</summary>
Public Class M_CHECK
    Inherits FitsTable
    ''' <summary>
    ''' Same pattern as OCHECK: AddNew returns the serial into RNo, and Update writes back the given
    ''' fields of that row.
    ''' </summary>
    Public CardAmt As Object
    Public CashAmt As Object
    Public CheckAmt As Object
    Public CustTotal As Object
    Public Discount As Object
    Public OPDate As Object
    Public OrderAmt As Object
    Public OtherAmt As Object
    Public PPayAmt As Object
    Public Remark As Object
    Public RNo As Object
    Public Service As Object
    Public SignAmt As Object
    Public Tax As Object
    Public UserID As Object

    Public Sub New()
        MyBase.New("M_CHECK")
    End Sub

    ''' <summary>
    ''' Public entry to UpdateRow; it needs RNo set, either by AddNew or by the caller.
    ''' </summary>
    Public Function Update(ByVal pCn As FitsConnection) As Boolean
        Return UpdateRow(pCn)
    End Function
End Class

''' <summary>Row of PO_H: pre-order header.</summary>
Public Class PO_H
    Inherits FitsTable
    ''' <summary>
    ''' PO_H declares no RNo, so AddNew returns no serial.
    ''' </summary>
    Public Amt As Object
    Public AreaCode As Object
    Public CustName As Object
    Public INVCustName As Object
    Public OrderDate As Object
    Public OrderNo As Object
    Public OrderType As Object
    Public PayedAmt As Object
    Public PayType As Object
    Public Remark As Object
    Public ShipAddr As Object
    Public ShipCustName As Object
    Public ShipDate As Object
    Public ShipTEL1 As Object
    Public ShipTEL2 As Object
    Public ShipTerm As Object
    Public ShipTime As Object
    Public SourceID As Object
    Public StoreID As Object
    Public TEL1 As Object
    Public TEL2 As Object
    Public UserID As Object
    Public VIPNo As Object

    Public Sub New()
        MyBase.New("PO_H")
    End Sub

    ''' <summary>
    ''' Loads the fields from the current row of pRS; NULL columns stay Nothing.
    ''' </summary>
    Public Sub New(ByVal pRS As FitsRS)
        MyBase.New("PO_H", pRS)
    End Sub
End Class

''' <summary>Row of PO_I: pre-order line.</summary>
Public Class PO_I
    Inherits FitsTable
    ''' <summary>
    ''' Same field-to-column pattern as PO_H, also without RNo.
    ''' </summary>
    Public Amt As Object
    Public AreaCode As Object
    Public ItemCode As Object
    Public ItemName As Object
    Public ItemType As Object
    Public KPType As Object
    Public ListNo As Object
    Public OrderDate As Object
    Public OrderNo As Object
    Public OrderType As Object
    Public POSID As Object
    Public Price As Object
    Public PriceCap As Object
    Public PriceType As Object
    Public Qty As Object
    Public Remark As Object
    Public ShipDate As Object
    Public ShipTime As Object
    Public SourceID As Object
    Public StoreID As Object
    Public TypeNo As Object
    Public UserID As Object

    Public Sub New()
        MyBase.New("PO_I")
    End Sub

    ''' <summary>
    ''' Loads a pre-order line from the current row of pRS, matching names ignoring case.
    ''' </summary>
    Public Sub New(ByVal pRS As FitsRS)
        MyBase.New("PO_I", pRS)
    End Sub
End Class

''' <summary>Row of VCARDLOG: card/ticket/point transaction log; RNo is the serial the insert produced.</summary>
Public Class VCardLog
    Inherits FitsTable
    Public CardNo As Object
    Public POSID As Object
    Public RefCheckNo As Object
    Public Remark As Object
    ''' <summary>
    ''' Set by AddNew from the serial the insert produced.
    ''' </summary>
    Public RNo As Object
    Public TxnAmt As Object
    Public TxnDate As Object
    Public TxnDept As Object
    Public TxnPoint As Object
    Public TxnType As Object
    Public UserID As Object

    Public Sub New()
        MyBase.New("VCARDLOG")
    End Sub
End Class

''' <summary>Row of VIPPOINTI: member point change.</summary>
Public Class VIPPointI
    Inherits FitsTable
    ''' <summary>
    ''' No RNo here, so AddNew neither returns nor reads a serial.
    ''' </summary>
    Public ItemType As Object
    Public Point As Object
    Public Remark As Object
    Public TransDate As Object
    Public VIPName As Object
    Public VIPNo As Object

    Public Sub New()
        MyBase.New("VIPPOINTI")
    End Sub
End Class

''' <summary>Row of ORDERI: member purchase line: table ORDERI of the CRM database (FITSCRM).</summary>
Public Class VIP_ORDERI
    Inherits FitsTable
    ''' <summary>
    ''' Column names of this ORDERI differ from the ORDERI class; both use the same table name.
    ''' </summary>
    Public Amt As Object
    Public CheckNo As Object
    Public CustNo As Object
    Public DelMark As Object
    Public ItemCode As Object
    Public ItemName As Object
    Public ItemType As Object
    Public ListNo As Object
    Public OPDate As Object
    Public OrderUserID As Object
    Public POSID As Object
    Public Price As Object
    Public PriceCap As Object
    Public PriceType As Object
    Public Qty As Object
    Public Remark As Object
    Public ServType As Object
    Public StoreID As Object
    Public TypeNo As Object

    ''' <summary>
    ''' The table name is the same as ORDERI's. Which database receives the row depends only on the
    ''' FitsConnection passed to AddNew.
    ''' </summary>
    Public Sub New()
        MyBase.New("ORDERI")
    End Sub
End Class

''' <summary>Row of RCHECK: member bill (CRM).</summary>
Public Class RCheck
    Inherits FitsTable
    Public BillTime As Object
    Public CheckAmt As Object
    Public CheckNo As Object
    ''' <summary>
    ''' Spelled Custno; the column name in the SQL is taken exactly from this field name.
    ''' </summary>
    Public Custno As Object
    Public CustTotal As Object
    Public OPDate As Object
    Public StoreID As Object
    Public TblName As Object
    Public UserID As Object

    ''' <summary>
    ''' No RNo field, so AddNew inserts without asking for a serial.
    ''' </summary>
    Public Sub New()
        MyBase.New("RCHECK")
    End Sub
End Class

''' <summary>Row of DWNPAY: member stored value / down payment (CRM).</summary>
Public Class Dwnpay
    Inherits FitsTable
    ''' <summary>
    ''' Fields given a value become the INSERT column list in the same pass as their values.
    ''' </summary>
    Public Amt As Object
    Public CheckNo As Object
    Public Custno As Object
    Public OPDate As Object
    Public Paytype As Object
    Public Remark As Object
    Public UserID As Object

    Public Sub New()
        ' No RNo field and no Update, so rows of this class can only be inserted.
        MyBase.New("DWNPAY")
    End Sub
End Class

''' <summary>Row of PAYMENT: member payment (CRM).</summary>
Public Class PAYMENT
    Inherits FitsTable
    ''' <summary>
    ''' Same insert-only pattern as Dwnpay.
    ''' </summary>
    Public CheckNo As Object
    Public Custno As Object
    Public PayAmt As Object
    Public Paytype As Object
    Public Remark As Object
    Public UserID As Object

    Public Sub New()
        ' The table name passed here is used verbatim in the INSERT text.
        MyBase.New("PAYMENT")
    End Sub
End Class
