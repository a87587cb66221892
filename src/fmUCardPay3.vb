' Declares one part of a partial Windows Forms class, marked as designer-generated, holding the
' form's control fields plus a few string and integer fields. The only behaviour here is the
' Dispose override, which releases the components container when disposing is True and then hands
' off to the base Form's Dispose. The control fields are declared WithEvents but are not created
' or assigned here, so each stays Nothing until something sets it.
Imports System
Imports System.ComponentModel
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Text.Encoding
Imports System.Threading
Imports System.Timers
Imports System.Windows.Forms
Imports ADODB
Imports ADODB.CursorLocationEnum
Imports C1.Win.C1FlexGrid.Classic
Imports System.Char
Imports System.ComponentModel.ByteConverter
Imports System.Globalization.CharUnicodeInfo
Imports System.String
Imports System.Runtime.InteropServices
Imports AxVSPrinter8Lib
Imports VSPrinter8Lib
Imports System.Drawing.Printing
Imports AxVSPrinter8Lib.AxVSPrinter8
Imports C1.Win.C1Command
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fmUCardPay3
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the container throws; skipping it
        ' would leave the base form's handle and resources unreleased.
        Try
            ' disposing is False when called from the finalizer, where other managed objects may
            ' already be finalized; AndAlso short-circuits, so components is only examined on the
            ' explicit-dispose path, and the Nothing check covers a form whose container was never
            ' created.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposing the container disposes each component that was added to it, so those
                ' components need no separate cleanup here.
                components.Dispose()
            End If
        Finally
            ' Runs on both the normal and the exception path, and also when disposing is False.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach with Handles clauses; assigning a new control to one of these
    ''' fields moves those handlers to the new instance, and assigning Nothing detaches them.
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
    ''' <summary>
    ''' System.Timers and System.Threading are also imported, and both define a Timer, so the full
    ''' name is needed to pick the Forms timer, whose Tick is raised on the UI thread and can touch
    ''' these controls directly.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TabPage As C1.Win.C1Command.C1DockingTab
    Friend WithEvents pag1 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents pag2 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents fgLog As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents cmdSaveCMASxml As System.Windows.Forms.Button
    Friend WithEvents txtTCPPort As System.Windows.Forms.TextBox
    Friend WithEvents txtTMLocationID As System.Windows.Forms.TextBox
    Friend WithEvents cmdTCPPort As System.Windows.Forms.Button
    Friend WithEvents cmdTMLocationID As System.Windows.Forms.Button
    Friend WithEvents cmdPortNo As System.Windows.Forms.Button
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents txtHostIP As System.Windows.Forms.TextBox
    Friend WithEvents cmdHostIP As System.Windows.Forms.Button
    Friend WithEvents pag3 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents cmdQueryCard As System.Windows.Forms.Button
    Friend WithEvents cmdPrintCheck As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdReturnTxn As System.Windows.Forms.Button
    Friend WithEvents pag4 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents chkLocked As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoAmt As System.Windows.Forms.CheckBox
    Friend WithEvents txtBalance_A As System.Windows.Forms.TextBox
    Friend WithEvents lblBalance_A As System.Windows.Forms.Label
    Friend WithEvents txtTxnAmt_A As System.Windows.Forms.TextBox
    Friend WithEvents lblTxnAmt_A As System.Windows.Forms.Label
    Friend WithEvents txtBalance_EV_A As System.Windows.Forms.TextBox
    Friend WithEvents lblBalance_EV_A As System.Windows.Forms.Label
    Friend WithEvents txtTxnTime_A As System.Windows.Forms.TextBox
    Friend WithEvents lblTxnTime_A As System.Windows.Forms.Label
    Friend WithEvents txtBalance_D As System.Windows.Forms.TextBox
    Friend WithEvents lblBalance_D As System.Windows.Forms.Label
    Friend WithEvents txtTxnAmt_D As System.Windows.Forms.TextBox
    Friend WithEvents lblTxnAmt_D As System.Windows.Forms.Label
    Friend WithEvents txtBalance_EV_D As System.Windows.Forms.TextBox
    Friend WithEvents lblBalance_EV_D As System.Windows.Forms.Label
    Friend WithEvents txtTxnTime_D As System.Windows.Forms.TextBox
    Friend WithEvents lblTxnTime_D As System.Windows.Forms.Label
    Friend WithEvents txtExpiryDate As System.Windows.Forms.TextBox
    Friend WithEvents lblExpiryDate As System.Windows.Forms.Label
    Friend WithEvents txtBalance As System.Windows.Forms.TextBox
    Friend WithEvents lblBalance As System.Windows.Forms.Label
    Friend WithEvents txtCardNo As System.Windows.Forms.TextBox
    Friend WithEvents lblCardNo As System.Windows.Forms.Label
    Friend WithEvents pag5 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents fgDongle_Log As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents txtEndLog As System.Windows.Forms.TextBox
    Friend WithEvents txtStartLog As System.Windows.Forms.TextBox
    Friend WithEvents cmdReadCardLog As System.Windows.Forms.Button
    Friend WithEvents cmdEndLog As System.Windows.Forms.Button
    Friend WithEvents cmdStartLog As System.Windows.Forms.Button
    Friend WithEvents txtMessageHeader As System.Windows.Forms.TextBox
    Friend WithEvents cmdMessageHeader As System.Windows.Forms.Button
    Friend WithEvents cmdTMAgentNo As System.Windows.Forms.Button
    Friend WithEvents txtTMAgentNo As System.Windows.Forms.TextBox
    Friend WithEvents cmdTMID As System.Windows.Forms.Button
    Friend WithEvents txtTMID As System.Windows.Forms.TextBox
    Friend WithEvents cmdSignOn As System.Windows.Forms.Button

    ''' <summary>
    ''' Public field, so code outside the form can read or set it directly; as an Integer it starts
    ''' at 0.
    ''' </summary>
    Public NewRNo As Integer

    ''' <summary>
    ''' In VB one As clause types every name in the list, so all three are String; at class level
    ''' Dim makes them Private, and each starts as Nothing.
    ''' </summary>
    Dim mvCheckAmt, mvDeductAmt, mvBalance As String

    ''' <summary>
    ''' Public String fields that code outside the form can read and write; each starts as Nothing
    ''' until assigned.
    ''' </summary>
    Public INV_UCARDMSG_1, INV_UCARDMSG_2, INV_UCARDMSG_3 As String
    ''' <summary>
    ''' The single As String applies to all six names here, INVE_CARRIER_ID included, and all are
    ''' Public.
    ''' </summary>
    Public INVE_UCARDMSG_1, INVE_UCARDMSG_2, INVE_UCARDMSG_3, INVE_UCARDMSG_4, INVE_UCARDMSG_5, INVE_CARRIER_ID As String

    ''' <summary>
    ''' These six Private String fields each start as Nothing, so code reading them must allow for
    ''' that until they are assigned.
    ''' </summary>
    Dim mvAPI_ExecFile As String
    Dim mvAPI_ExecFileName As String
    Dim mvFileName_RESCHK As String
    Dim mvFileName_RES As String
    Dim mvFileName_REQCHK As String
    Dim mvFileName_REQ As String

End Class
