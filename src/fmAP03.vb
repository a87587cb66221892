' Defines the disposal logic, the on-screen controls and the form-level state for a Windows Forms
' form that works with ADODB. The controls are declared WithEvents so that event handlers can
' attach to them through Handles clauses. The fields hold parameter strings, money amounts as
' Decimal, and the current area, table and customer-count values. A block of constants gives names
' to grid column indexes. The Dispose override releases the component container before the base
' form tears itself down.
Imports ADODB

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fmAP03
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Dispose still runs, and the window handle is still
        ' released, even if disposing the component container throws.
        Try
            ' Managed components are released only on an explicit Dispose, where disposing is
            ' True. On the finalizer path, where it is False, they are left alone. The check also
            ' covers the case where components was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base form is disposed last, after this form's own components, so the child
            ' objects are gone before the form releases its handle.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, assigning a new control instance to one of these fields moves any
    ''' Handles-bound event handlers from the old instance to the new one automatically.
    ''' </summary>
    Friend WithEvents cmdLogOut As System.Windows.Forms.Button
    Friend WithEvents lblNextInvNo As System.Windows.Forms.Label
    Friend WithEvents lblInvBNo As System.Windows.Forms.Label
    Friend WithEvents cmdInvBNo As System.Windows.Forms.Button
    Friend WithEvents cmdInvSet As System.Windows.Forms.Button
    Friend WithEvents lblOrderAmt As System.Windows.Forms.Label
    Friend WithEvents cmdOrderAmt As System.Windows.Forms.Button
    Friend WithEvents cmdService As System.Windows.Forms.Button
    Friend WithEvents lblService As System.Windows.Forms.Label
    Friend WithEvents cmdTax As System.Windows.Forms.Button
    Friend WithEvents lblTax As System.Windows.Forms.Label
    Friend WithEvents cmdCustTotal As System.Windows.Forms.Button
    Friend WithEvents chkNoPrintKB As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintOrder As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrintLabel As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdItemReturn As System.Windows.Forms.Button
    Friend WithEvents cmdSplitOrder As System.Windows.Forms.Button
    Friend WithEvents cmdExtPay As System.Windows.Forms.Button
    Friend WithEvents cmdPrintCheck As System.Windows.Forms.Button
    ''' <summary>
    ''' The numbered labels lblPayAmt5 to lblPayAmt8 pair up with the buttons cmdPayAmt5 to
    ''' cmdPayAmt8 declared just below them.
    ''' </summary>
    Friend WithEvents lblPayAmt8 As System.Windows.Forms.Label
    Friend WithEvents lblPayAmt7 As System.Windows.Forms.Label
    Friend WithEvents lblPayAmt6 As System.Windows.Forms.Label
    Friend WithEvents lblPayAmt5 As System.Windows.Forms.Label
    Friend WithEvents cmdPayAmt8 As System.Windows.Forms.Button
    Friend WithEvents cmdPayAmt7 As System.Windows.Forms.Button
    Friend WithEvents cmdPayAmt6 As System.Windows.Forms.Button
    Friend WithEvents cmdPayAmt5 As System.Windows.Forms.Button
    Friend WithEvents cmdICDeduct As System.Windows.Forms.Button
    Friend WithEvents cmdTakeOut As System.Windows.Forms.Button
    Friend WithEvents lblInvAlert As System.Windows.Forms.Label
    Friend WithEvents cmdItemDO As System.Windows.Forms.Button
    Friend WithEvents cmdMultiDiscount As System.Windows.Forms.Button
    Friend WithEvents chkChangeItem As System.Windows.Forms.CheckBox
    Friend WithEvents cmdLine As System.Windows.Forms.Button
    Friend WithEvents cmdItemDown As System.Windows.Forms.Button
    Friend WithEvents cmdItemUp As System.Windows.Forms.Button
    Friend WithEvents cmdJoinCheck As System.Windows.Forms.Button
    Friend WithEvents cmdSplitCheck As System.Windows.Forms.Button
    ''' <summary>
    ''' pnlPayItem is a container panel, and its child controls are laid out inside its own bounds.
    ''' </summary>
    Friend WithEvents pnlPayItem As System.Windows.Forms.Panel
    Friend WithEvents cmdPayItem As System.Windows.Forms.Button
    Friend WithEvents lblPayExt As System.Windows.Forms.Label
    Friend WithEvents cmdPayExt As System.Windows.Forms.Button
    Friend WithEvents cmdFuncB As System.Windows.Forms.Button
    Friend WithEvents cmdFuncA As System.Windows.Forms.Button
    Friend WithEvents cmdPrintLabel As System.Windows.Forms.Button
    Friend WithEvents cmdPOQuery As System.Windows.Forms.Button
    Friend WithEvents cmdKPDelay As System.Windows.Forms.Button
    Friend WithEvents cmdTotalDO As System.Windows.Forms.Button
    Friend WithEvents cmdPOFinish As System.Windows.Forms.Button
    Friend WithEvents ChkNoPromo As System.Windows.Forms.CheckBox

#Region " 自訂之欄位常數 "
    '付款方式 2008/01/19
    'IniFile參數變數 2008/01/19
    '參數檔資料:外帶結帳時自動儲存訂單
    Dim msTKAutoSaveOrder As String
    Dim msPickTblHoldLabelOff As String
    '檢查用虛擬付款方式金額 2008/05/05
    Dim mvCheckAmtCheck

    Dim msInvE_NoList2 As String '電子發票 對照檔 設定值

    Dim msChangeMsgLF As String '轉台自動加入帳單顯示訊息
    '無訂單不發送出單時間:
    Dim msNoInputSendTime As String
    ''' <summary>
    ''' These alert thresholds are Decimal, so comparisons against money amounts avoid binary
    ''' floating-point rounding. For example, 0.1 + 0.2 compares exactly equal to 0.3.
    ''' </summary>
    Dim mvCheckAlertAmt As Decimal
    Dim mvCheckAlertAmtA As Decimal
    Dim mvCashAlertAmt As Decimal
    Dim msCheckMode As String
    ''' <summary>
    ''' Declared with no As clause, this field is typed Object. Values stored in it are boxed, and
    ''' calls on it are late-bound when Option Strict is off.
    ''' </summary>
    Dim mvOCARDTYPE
    '是否列出未付帳的單號資料
    '結帳時 是否列印明細表 (通常是先結好帳, 以免長時間佔用內容, 所以, 才再列印帳單)
    Dim msNCCECardType As String
    Dim msPromoTK As String

    Dim msPOS02Mode As String
    '暫存檔資料缺少
    Dim mvTblHoldPrint As String
    '是否要顯示JPG
    Dim msShowItemJPG As String
    Dim msUsePayExt As String
    '無法負數出單檢查
    Dim msPrintOrderNoNeg
    Dim msPrintOrderOpenCode As String
    '####柱狀按鈕空間 2007/08/08
    Dim miMenuButtonSpace As Integer    'MenuType 與 Item 按鈕的間格(高)
    ''' <summary>
    ''' moInvPrn holds a single InvPrinter instance at form level, so every handler in the class
    ''' uses the same printer object.
    ''' </summary>
    Dim moInvPrn As InvPrinter      'Invoice Object
    Dim mbInvE_AP7 As Boolean
    Dim mvMPOCarrierCode As String '取第一個點餐帳單之帶上的載具編號
    Dim mvPrintOrderByArea As String    '是否依樓層區分出單機
    Dim msPrintCheckSCLink As String    '結帳是否自動列印服務條(參數PosSys)
    Dim msCalcPromo As String           '結帳是否計算促銷
    Dim msLabelPrinter As String
    Dim msBillPrinter As String
    Dim msOrderPrinter As String
    Dim msPrintLabelDept As String

    Dim mvTKAPID As String '統一編號
    Dim msPayTypeNo As String '付款方式
    Dim mvNoInvPayType As String
    Dim mbInvVoidMode As Boolean
    Dim mbInvVoidAmt As Decimal

    '跑馬燈 (動態面板)
    Dim msRunMsg As String
    Dim msAP03TmpFmt As String
    Dim mvDiscountNDItem As String

    Dim mvPrintInvoice As String
    Dim mvInvE_Dir As String
    Dim mvInvE_BakDir As String
    '電子發票 是否判斷登錄條碼
    Dim mvInvLoginCheck As String

    '電子發票 查詢條件增加出貨日

    Dim uTblInfo As TBLINFO

    ''' <summary>
    ''' These two Decimal fields start at 0 until code assigns them, so any amount calculation that
    ''' uses them before assignment adds and subtracts nothing.
    ''' </summary>
    Dim mvIC_ADDAMT As Decimal          '結帳增加金額
    Dim mvIC_DEDUCT As Decimal          '結帳扣除金額

    Dim msServiceNoAdjust As String     '設定是否可調整服務費
    Dim msCalcService As String         '是否計算服務費

    '外帶餐點
    Dim msTakeOutPriceType As String    '外帶銷售標準
    Dim msTakeOutNS As String           '外帶名稱(Param)
    '加點最少金額
    Dim miMinAmtCust As Integer         '未滿未來人數, 不用限制消費金額
    Dim miMinAmtCust2 As Integer        '未滿未來人數, 不用限制消費金額2
    Dim msMinAmtTimeB As String         '併入下一用餐時間判斷, 未來人數會選下一餐吃, (之前以後)
    Dim msMinAmtCalcService As String   '是否計算最低服務費

    ''' <summary>
    ''' As a form-level Boolean, this flag starts False and keeps its value across events until it
    ''' is reassigned.
    ''' </summary>
    Dim mbCalcMinAmt As Boolean '有限制金額時, 檢查是否要計算最低消費---
    '電子支付參數---
    Dim mdLINEPayAmt As Decimal
    ''' <summary>
    ''' The electronic-payment amounts are Decimal fields, each starting at 0, and are kept
    ''' separately for each payment channel.
    ''' </summary>
    Dim mdCCardPayAmt As Decimal
    Dim mdCUP_PayAmt As Decimal
    '2017/09/05 不同出單印表機  出單/結帳 0 全部  1 出單  2 結帳
    Dim mvPrintCheckOFF As String
    Dim mvPrintOrderOFF As String
    Dim mvPrintLabelOFF As String   '2019/03/26
    '2018/04/30 標籤類型
    Dim mvLabelPrintType As String

    '帳單語系檔
    Dim mvMsgFile As String
    Dim mvDispMENUByArea As String
    'DispItemByNo
    Dim mvDispItemByNo As String
    '記錄目前狀態--------
    Dim mvPOS02LeftFormat
    Dim mvCashDrawerPort As String
    Dim mvCashDrawerType As String
    Dim mvCashDrawerOpen As String
    '2018/02/05 外帶打包要另印資料
    Dim mvPrintLabelTakeOut As String
    '內用非內用要分開出單
    Dim mvPrintOrderIN As String
    '磅秤資料
    Dim msWeightType As String      '來源
    Dim msWeightPort As String      '序列埠
    Dim msPrintLabel_K As String
#End Region

    ''' <summary>
    ''' This block holds the form's current position state: default and selected area and table, the
    ''' table sequence, and four customer counts.
    ''' </summary>
    Dim mvDefAreaNo As String
    Dim mvDefTblNo As String
    Dim msAreaNo As String
    Dim msTblNo As String
    Dim msTblName As String
    Dim miTblSeq As Integer
    ''' <summary>
    ''' The four counts are separate Integer fields rather than an array, so code that sums them
    ''' must name each field explicitly.
    ''' </summary>
    Dim mvCustCount01 As Integer
    Dim mvCustCount02 As Integer
    Dim mvCustCount03 As Integer
    Dim mvCustCount04 As Integer
    Dim mvPO_PICK As String
    Dim fvPO_UBNo As String
    Dim mvMPO_No As String
    Dim mvConfirmClearTbl As String
    Dim mvTblEnterTime As String

    ''' <summary>
    ''' mFG is a FitsGrid reference and stays Nothing until it is assigned.
    ''' </summary>
    Dim mFG As FitsGrid

    '訂單金額為零時, 不計算服務費
    '中日各廚房, 連動出單
    '參數檔資料:設定折扣密碼
    '參數檔資料:營業收入判斷計算算數量或金額
    '彈性點餐時, 若訂單品項剛好全數出單完, 自動再送出

    '參數檔資料:VIP優惠否
    Dim miVIPDiscount As Integer

    '部份折扣零數處理方式 0.不處理 1.四捨五入 2.無條件進位 3.捨去
    Dim mvDiscountRound As String
    '折扣不計算服務費
    Dim msDiscountNoService As String
    Dim mvServiceRate As String

    '是否需計算稅額
    Dim mvCalcTax
    Dim msICCardNo As String    'IC卡卡號
    Dim mvLogRno As Long
    ''' <summary>
    ''' Like mvOCARDTYPE, these two fields have no As clause and are therefore typed Object.
    ''' </summary>
    Dim mvCheckNoBase
    Dim msCHECKID


    Dim mSelectedType As MENUTYPE '使用FitPOS3.0 Menu Type 的Object

#Region "常數定義"
    ''' <summary>
    ''' These constants have no As clause, so each one takes the Integer type of its literal. The
    ''' indexes are zero-based and contiguous from 0 to 9. For example, FGTMP_Qty = 3 refers to the
    ''' fourth column and FGTMP_Amt = 4 to the fifth.
    ''' </summary>
    Const FGTMP_ListNo = 0
    Const FGTMP_ItemName = 1
    Const FGTMP_PriceCap = 2
    Const FGTMP_Qty = 3
    Const FGTMP_Amt = 4
    Const FGTMP_Price = 5
    Const FGTMP_PriceType = 6
    Const FGTMP_ItemType = 7
    Const FGTMP_TypeNo = 8
    Const FGTMP_KPType = 9
    ''' <summary>
    ''' FGTMP_Price1 jumps to index 16, so the columns at indexes 10 to 15 have no names in this
    ''' block. Code that reaches those columns must use raw numbers or constants defined elsewhere.
    ''' </summary>
    Const FGTMP_Price1 = 16
#End Region

End Class
