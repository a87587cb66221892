Option Explicit On
''' <summary>
''' The label printer form (New frmL90): the caller sets vsp.Device and calls vsp.StartDoc, then one
''' WINP35 / WINP35DT / WINP40 / XBTP40 call per order line (the label printer models), then
''' vsp.EndDoc, which writes the labels into the print folder. One label per piece:
''' order number, table and "n/total", item, note, price.
''' </summary>
Public Class frmL90
    Inherits System.Windows.Forms.Form
    Public WithEvents vsp As AxVSPrinter8Lib.AxVSPrinter

    Public Sub New()
        vsp = New AxVSPrinter8Lib.AxVSPrinter
        vsp.Visible = False
        Me.Controls.Add(vsp)
        Me.ShowInTaskbar = False
    End Sub

    ''' <summary>
    ''' pdQty labels of item psItemName (size psPriceCap), note psNote, price pdPrice; piTotal is
    ''' the order's label count and piRow the labels printed before this line.
    ''' </summary>
    Public Sub WINP35(ByVal pdQty As Decimal, ByVal psItemName As String, ByVal pdPrice As Decimal, ByVal psPriceCap As String, ByVal psNote As String, ByVal psOrderNo As String, ByVal piTotal As Integer, ByVal piRow As Integer, ByVal psTblNo As String)
        Call PrintLabels(10, False, pdQty, psItemName, pdPrice, psPriceCap, psNote, psOrderNo, piTotal, piRow, psTblNo)
    End Sub

    ''' <summary>As WINP35, with the date and time on each label.</summary>
    Public Sub WINP35DT(ByVal pdQty As Decimal, ByVal psItemName As String, ByVal pdPrice As Decimal, ByVal psPriceCap As String, ByVal psNote As String, ByVal psOrderNo As String, ByVal piTotal As Integer, ByVal piRow As Integer, ByVal psTblNo As String)
        Call PrintLabels(10, True, pdQty, psItemName, pdPrice, psPriceCap, psNote, psOrderNo, piTotal, piRow, psTblNo)
    End Sub

    ''' <summary>As WINP35 on the 40 mm label.</summary>
    Public Sub WINP40(ByVal pdQty As Decimal, ByVal psItemName As String, ByVal pdPrice As Decimal, ByVal psPriceCap As String, ByVal psNote As String, ByVal psOrderNo As String, ByVal piTotal As Integer, ByVal piRow As Integer, ByVal psTblNo As String)
        Call PrintLabels(12, False, pdQty, psItemName, pdPrice, psPriceCap, psNote, psOrderNo, piTotal, piRow, psTblNo)
    End Sub

    ''' <summary>As WINP40 for the XBTP 40 mm printer, with the date and time.</summary>
    Public Sub XBTP40(ByVal pdQty As Decimal, ByVal psItemName As String, ByVal pdPrice As Decimal, ByVal psPriceCap As String, ByVal psNote As String, ByVal psOrderNo As String, ByVal piTotal As Integer, ByVal piRow As Integer, ByVal psTblNo As String)
        Call PrintLabels(12, True, pdQty, psItemName, pdPrice, psPriceCap, psNote, psOrderNo, piTotal, piRow, psTblNo)
    End Sub

    Private Sub PrintLabels(ByVal piFontSize As Integer, ByVal pbDate As Boolean, ByVal pdQty As Decimal, ByVal psItemName As String, ByVal pdPrice As Decimal, ByVal psPriceCap As String, ByVal psNote As String, ByVal psOrderNo As String, ByVal piTotal As Integer, ByVal piRow As Integer, ByVal psTblNo As String)
        On Error GoTo L1
        Dim li As Integer
        With vsp
            For li = 1 To CInt(Int(pdQty))
                .FontSize = piFontSize
                .FontBold = True
                .Paragraph = psOrderNo & " " & psTblNo & "  " & (piRow + li) & "/" & piTotal
                .FontBold = False
                .Paragraph = psItemName & IIf(psPriceCap & "" = "", "", " " & psPriceCap)
                If psNote & "" <> "" Then .Paragraph = psNote
                .Paragraph = "$" & bmBase.FormatFS(pdPrice, bmBase.gAmtFmt)
                If pbDate Then .Paragraph = Format(Now, "yyyy/MM/dd HH:mm")
                .Paragraph = ""
            Next
        End With
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmL90.PrintLabels") : Resume L0
    End Sub
End Class
