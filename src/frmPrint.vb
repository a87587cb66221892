Option Explicit On
''' <summary>
''' The framework's report form (New frmPrint): the caller lays a report out on vsp
''' (StartDoc ... EndDoc, which writes the document into the print folder) and then calls
''' ShowDialog, which shows the document as a preview with Print / Close. AddFGLine collects the
''' summary lines ("cell#cell") in the list beside it.
''' </summary>
Public Class frmPrint
    Inherits System.Windows.Forms.Form
    Public WithEvents vsp As AxVSPrinter8Lib.AxVSPrinter
    Friend WithEvents lblHeader As Label
    Friend WithEvents txtDoc As TextBox
    Friend WithEvents lstFG As ListBox
    Friend WithEvents cmdPrint As Button
    Friend WithEvents cmdClose As Button
    Private msHeader As String = ""
    Private msProgID As String = ""
    Private mdStart As Date = Now

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        vsp = New AxVSPrinter8Lib.AxVSPrinter
        lblHeader = New Label
        txtDoc = New TextBox
        lstFG = New ListBox
        cmdPrint = New Button
        cmdClose = New Button
        Me.SuspendLayout()
        vsp.Visible = False
        vsp.TableSep = "#;"     'the reports lay their tables out with # between cells
        lblHeader.Location = New Point(10, 6)
        lblHeader.Size = New Size(760, 30)
        lblHeader.Font = New Font("Arial", 14, FontStyle.Bold)
        txtDoc.Location = New Point(10, 40)
        txtDoc.Size = New Size(520, 500)
        txtDoc.Multiline = True
        txtDoc.ReadOnly = True
        txtDoc.ScrollBars = ScrollBars.Both
        txtDoc.WordWrap = False
        txtDoc.Font = New Font(FontFamily.GenericMonospace, 10)
        lstFG.Location = New Point(540, 40)
        lstFG.Size = New Size(230, 500)
        lstFG.UseTabStops = True
        cmdPrint.Text = bmBase._T("列印", "")
        cmdPrint.Size = New Size(140, 44)
        cmdPrint.Location = New Point(480, 550)
        cmdClose.Text = bmBase._T("關閉", "")
        cmdClose.Size = New Size(140, 44)
        cmdClose.Location = New Point(630, 550)
        Me.Controls.Add(vsp)
        Me.Controls.Add(lblHeader)
        Me.Controls.Add(txtDoc)
        Me.Controls.Add(lstFG)
        Me.Controls.Add(cmdPrint)
        Me.Controls.Add(cmdClose)
        Me.CancelButton = cmdClose
        Me.ClientSize = New Size(780, 604)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The report title, shown above the preview.</summary>
    Public Property fvHeader() As String
        Get
            Return msHeader
        End Get
        Set(ByVal value As String)
            msHeader = value & ""
            lblHeader.Text = msHeader
            Me.Text = msHeader
        End Set
    End Property

    ''' <summary>The program that made the report, shown in the caption.</summary>
    Public Property fvProgID() As String
        Get
            Return msProgID
        End Get
        Set(ByVal value As String)
            msProgID = value & ""
            Me.Text = msHeader & IIf(msProgID = "", "", " - " & msProgID)
        End Set
    End Property

    ''' <summary>Starts a new page set-up: font size piFontSize, plain left text, the list emptied.</summary>
    Public Sub ResetPage(ByVal piFontSize As Integer)
        On Error GoTo L1
        mdStart = Now
        lstFG.Items.Clear()
        txtDoc.Text = ""
        With vsp
            .FontSize = piFontSize
            .FontBold = False
            .TextAlign = 0
        End With
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmPrint.ResetPage") : Resume L0
    End Sub

    ''' <summary>Adds one summary line; "#" separates its cells.</summary>
    Public Sub AddFGLine(ByVal psLine As String)
        lstFG.Items.Add(Replace(psLine & "", "#", vbTab) & "")    'Replace gives Nothing for ""
    End Sub

    ' The preview: the document vsp's EndDoc wrote into the print folder since this report began.
    Private Sub frmPrint_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        On Error GoTo L1
        If Not Me.Visible Then Exit Sub
        Dim lsFile As String = AxVSPrinter8Lib.AxVSPrinter.LastFile & ""
        If lsFile = "" OrElse Not IO.File.Exists(lsFile) Then Exit Sub
        If IO.File.GetLastWriteTime(lsFile) < mdStart.AddSeconds(-1) Then Exit Sub
        txtDoc.Text = IO.File.ReadAllText(lsFile, System.Text.Encoding.UTF8)
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmPrint.Preview") : Resume L0
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrint.Click
        On Error GoTo L1
        vsp.PrintDoc()
        Me.Close()
L0:     Exit Sub
L1:     Call bmBase.ErrorProc("frmPrint.cmdPrint_Click") : Resume L0
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
