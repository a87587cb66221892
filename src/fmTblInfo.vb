' Designer-side part of a Windows Forms window: it declares the form's controls and frees its
' component container on disposal. The C1 sizer, top and bottom panels, labels, buttons and
' docking tab control become fields here. The remaining private fields hold settings and state,
' such as the cash drawer, refresh time, area, the selected table, status and time-slot colours,
' minute thresholds and font sizes. Beyond their declarations, nothing here reads or writes them.
Imports ADODB
Imports System.Drawing.Drawing2D
Imports System.Threading


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fmTblInfo
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' disposing is False when the finalizer is the caller, so managed components are
            ' released only on an explicit Dispose; components stays Nothing if the designer never
            ' created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base Form is still disposed even when releasing the
            ' component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets other parts of this partial class bind handlers to these controls through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    ''' <summary>
    ''' tabPage is the docking tab container itself; the fifteen page fields (tabPage01 to
    ''' tabPage10, then page11 to page15) are its candidate pages despite the uneven naming.
    ''' </summary>
    Friend WithEvents tabPage As C1.Win.C1Command.C1DockingTab
    Friend WithEvents tabPage01 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPage02 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPage03 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPage04 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPage05 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPage06 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPage07 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPage08 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents tabPage09 As C1.Win.C1Command.C1DockingTabPage
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handlers can touch these controls
    ''' directly.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblProgID As System.Windows.Forms.Label
    Friend WithEvents cmdCashDrawer As System.Windows.Forms.Button
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents cmdQuery As System.Windows.Forms.Button
    Friend WithEvents chkTblRemark As System.Windows.Forms.CheckBox
    Friend WithEvents cmdTBL As System.Windows.Forms.Button
    Friend WithEvents cmdChgTable As System.Windows.Forms.Button
    Friend WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents cmdLogOut As System.Windows.Forms.Button
    Friend WithEvents cmdKPQuery As System.Windows.Forms.Button
    Friend WithEvents tabPage10 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents page11 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents page12 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents page13 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents page14 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents page15 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents cmdPOQuery As System.Windows.Forms.Button
    Friend WithEvents cmdVIPNo As System.Windows.Forms.Button
    Friend WithEvents cmdPOFinish As System.Windows.Forms.Button
    Friend WithEvents cmdBKPunch As System.Windows.Forms.Button

    '顯示 菜單明細區
    '目前顯示的訊息檔案名
    '和桌號順序按鈕間距
    '按鈕起始位置
    Private Const MarginTop = 23    '第一個按鈕上面除外空間
    '按鈕順序間距
    Private Const TopStep = 89      '上面空間
    '按鈕大小
    '每行按鈕數
    Private Const RowCount = 9
    '員工代號
    Private mvTKAPID As String
    '證件種類    
    Private mvOCARDTYPE As Object
    '行動支付顯示商品推播
    Private mvShowMPOStatus As Object
    'CASH DRAWER PORT
    Private mvCashDrawerPort As String
    'CASH DRAWER TYPE
    Private mvCashDrawerType As String
    ''' <summary>
    ''' Held as String like the port and type above it.
    ''' </summary>
    Private mvCashDrawerOpen As String
    '顯示不檢查出貨日期 KEY值
    Private msNoCheckShipDate As String
    '自動更新動作時間
    Private mvAutoRefreshTime As Integer
    'AUTO REFRESH COUNT
    '桌上型訂位與顯示桌上訂位內容
    Private msTblShowBKPunch As String
    ''' <summary>
    ''' Stored as strings alongside msTblShowBKPunch.
    ''' </summary>
    Private msShowTableTime As String
    Private msShowTableAmt As String
    ''跟現場有關的參數
    Private miAreaNo As Integer
    '目前選擇的桌號
    Private mSelectedTbl As TBLINFO
    '存桌號按鈕
    Private mTblButtonList As List(Of System.Windows.Forms.Button)
    'PRINTER EPSON OR POS PRINTER
    '服務模式
    '1 飯廳
    '2 外賣
    Private msMODE As String
    '自動加入二維碼動作值

    Private mvColorS0 As String
    ''' <summary>
    ''' Five status colour values, S0 to S4, kept as strings.
    ''' </summary>
    Private mvColorS1 As String
    Private mvColorS2 As String
    Private mvColorS3 As String
    Private mvColorS4 As String
    '客人時段顏色
    '開關超時時間單位為分鐘
    Private mvTSColor1 As String
    ''' <summary>
    ''' Five time-slot colours paired with four minute thresholds below; four cut points can bound
    ''' at most five ranges.
    ''' </summary>
    Private mvTSColor2 As String
    Private mvTSColor3 As String
    Private mvTSColor4 As String
    Private mvTSColor5 As String

    ''' <summary>
    ''' Per the comment above, measured in minutes.
    ''' </summary>
    Private miTSTime1 As Integer
    Private miTSTime2 As Integer
    Private miTSTime3 As Integer
    Private miTSTime4 As Integer

    'CHECK TABLE TIME
    '大於此時間 TABLE為RED
    'NO TABLE LOCK

    '各個人數顯示的label
    '桌上型桌上資訊顯示字體大小
    Private miTblInfoFontSize0 As Integer
    ''' <summary>
    ''' Two separate sizes, indexed 0 and 1, for table information text.
    ''' </summary>
    Private miTblInfoFontSize1 As Integer

    ''' <summary>
    ''' Field-level so a button and a mouse event can be kept after the handler that received them
    ''' returns.
    ''' </summary>
    Private _button As System.Windows.Forms.Button
    Private pos As System.Windows.Forms.MouseEventArgs
End Class
