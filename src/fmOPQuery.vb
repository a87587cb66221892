' Declares the design-time members of a query form: panels, labels, a timer, a docking tab whose
' pages hold FlexGrid grids, and a set of action buttons. Each control is a WithEvents field, so
' any Handles clause in the class can bind to its events. Dispose frees the component container
' before the base form cleans up. Named constants give tab positions and zero-based grid column
' indexes, so cells can be addressed by name rather than by raw number.
Imports System
Imports System.Drawing.Printing
Imports C1.Win.C1FlexGrid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fmOPQuery
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the component container throws.
        Try
            ' The container is released only on an explicit Dispose (disposing True), not from
            ' finalization, and only if the designer created one.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Form disposes its child controls and window handle, so this call must not
            ' be skipped.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers attach to these controls by name; swapping a control's
    ''' instance re-points its handlers to the new object.
    ''' </summary>
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblProgID As System.Windows.Forms.Label
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' The docking tab holds the pag fields as its pages; the PAGE_ constants below give positions
    ''' within it.
    ''' </summary>
    Friend WithEvents tabPage As C1.Win.C1Command.C1DockingTab
    Friend WithEvents pag0 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents pag1 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents pag3 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents pag5 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents txtMsg As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The Classic FlexGrid grids are addressed by row and column index, which the FG-prefixed
    ''' constants supply.
    ''' </summary>
    Friend WithEvents fg1 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents fgItemSum As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdPrintItem As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdReDoTxn As System.Windows.Forms.Button
    Friend WithEvents pag2 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents fg2 As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdRePrintBList As System.Windows.Forms.Button
    Friend WithEvents cmdRePrintKList As System.Windows.Forms.Button
    Friend WithEvents cmdRePrintOrder As System.Windows.Forms.Button
    Friend WithEvents cmdQryOrder As System.Windows.Forms.Button
    Friend WithEvents cmdCancelCheck As System.Windows.Forms.Button
    Friend WithEvents cmdPrintItem8cm As System.Windows.Forms.Button
    Friend WithEvents cmdRePrintCheck As System.Windows.Forms.Button
    Friend WithEvents cmdRePrintPack As System.Windows.Forms.Button
    Friend WithEvents pag6 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents fgVCardLog As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdPrintInvEList As System.Windows.Forms.Button
    Friend WithEvents cmdRePrintInv As System.Windows.Forms.Button
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmdInvDelMark As System.Windows.Forms.Button
    Friend WithEvents cmdCDPay As System.Windows.Forms.Button
    Friend WithEvents cmdUpdPayType As System.Windows.Forms.Button
    Friend WithEvents cmdVoidLinePay As System.Windows.Forms.Button
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents fgInv As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents chkPOSview As System.Windows.Forms.CheckBox
    Friend WithEvents cmdVoidJKOS As System.Windows.Forms.Button
    Friend WithEvents cmdVoidUPay As System.Windows.Forms.Button
    Friend WithEvents cmdVoidTAOD As System.Windows.Forms.Button
    Friend WithEvents cmdVoid12CM As System.Windows.Forms.Button
    Friend WithEvents cmdQryItem As System.Windows.Forms.Button
    Friend WithEvents cmdVoidTK As System.Windows.Forms.Button
    Friend WithEvents cmdVoidIPASS As System.Windows.Forms.Button

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Class-level Dim fields are Private to the form and keep their values between event handlers.
    ''' </summary>
    Dim mbInvE_AP7 As Boolean
    Dim mvInvVoidLinePay As String
    Dim mvPrintOrderByArea As String

    ''' <summary>
    ''' These constants have no As clause, so they take their type from the integer literal. They
    ''' are zero-based tab positions, so PAGE_INVOICE = 4 names the fifth tab.
    ''' </summary>
    Const PAGE_STOREVIEW = 0
    Const PAGE_OCHECK = 1
    Const PAGE_ORDERH = 2
    Const PAGE_ITEMSUM = 3
    Const PAGE_INVOICE = 4
    Const PAGE_VCardLog = 5

    '/*** Check Page ***/
    Const FG1_OPDate = 0
    Const FG1_CheckDate = 1
    Const FG1_ShiftID = 2
    Const FG1_CheckNo = 3
    Const FG1_BillTime = 4
    Const FG1_CustTotal = 5
    Const FG1_OrderAmt = 6
    Const FG1_Service = 7
    Const FG1_Tax = 8
    Const FG1_Discount = 9
    Const fg1_DelMark = 10
    Const fg1_CheckAmt = 11
    Const fg1_CashAmt = 12
    Const fg1_PayType = 13
    Const fg1_VipNo = 14
    Const FG1_PayAmt1 = 15
    Const FG1_PayAmt2 = 16
    Const FG1_PayAmt3 = 17
    Const FG1_PayAmt4 = 18
    Const FG1_CustNo = 21
    Const FG1_UserID = 22
    Const fg1_FileDate = 23
    Const fg1_UpdDate = 24

    ' /*** Order Page ***/
    Const FG2_RNo = 0
    Const FG2_AreaNo = 1
    Const FG2_TblNo = 2
    Const FG2_TblName = 3
    Const FG2_OrderPID = 4
    Const FG2_CustTotal = 5
    Const FG2_OrderAmt = 6
    Const FG2_CheckNo = 7
    Const FG2_BillTime = 8
    Const FG2_ServID = 9
    Const FG2_Remark = 10
    Const FG2_FileDate = 11
    Const FG2_UpdDate = 12

    ' /*** Invoice Print ***/
    Const FGInv_RNo = 0
    Const FGInv_DelMark = 1
    Const FGInv_InvNo = 2
    Const FGInv_BNo = 3
    Const FGInv_CheckNo = 4
    Const FGInv_InvMonth = 5
    Const FGInv_InvDate = 6
    Const FGInv_InvType = 7
    Const FGInv_OPDate = 8
    Const FGInv_SCharge = 9
    Const FGInv_InvAmt = 10
    Const FGInv_UserID = 11
    Const FGInv_Remark = 12
    Const FGInv_CardType = 13
    Const FGInv_POSID = 14
    Const FGInv_FileDate = 15
    Const FGInv_UpdDate = 16

    ''' <summary>
    ''' Column indexes 0 to 11 for the card log grid, in display order.
    ''' </summary>
    Const fgVCardLog_RNo = 0
    Const fgVCardLog_CheckNo = 1
    Const fgVCardLog_TxnType = 2
    Const fgVCardLog_CardNo = 3
    Const fgVCardLog_TxnAmt = 4
    Const fgVCardLog_TxnPoint = 5
    Const fgVCardLog_POSID = 6
    Const fgVCardLog_UserID = 7
    Const fgVCardLog_Remark = 8
    Const fgVCardLog_FileDate = 9
    Const fgVCardLog_TxnDept = 10
    Const fgVCardLog_TxnDate = 11

    ''' <summary>
    ''' Item summary indexes skip 2, so FGItemSum_ItemName refers to the fourth column.
    ''' </summary>
    Const FGItemSum_TypeNo = 0
    Const FGItemSum_TypeName = 1
    Const FGItemSum_ItemName = 3
    ''' <summary>
    ''' Another form-level string field, kept for as long as the form instance exists.
    ''' </summary>
    Dim mvTKAPID As String

#End Region

End Class
