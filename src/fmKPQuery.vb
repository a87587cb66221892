Option Explicit On
''' <summary>
''' Kitchen-print query (出單查詢, shown when UseKPortSrv = Y). Lists the order lines of the open
''' day whose KPort still carries the "P" print mark (waiting for the kitchen-print service), and
''' today's kitchen-print error file KP_ERR_&lt;gvNoByDate&gt;.TXT in gBK35EXEPATH, which turns the
''' floor-map title red while it exists. After checking, the cashier may clear the error file.
''' </summary>
Public Class fmKPQuery
    Inherits System.Windows.Forms.Form

    Friend WithEvents lvKP As ListView
    Friend WithEvents txtErr As TextBox
    Friend WithEvents cmdRefresh As Button
    Friend WithEvents cmdClearErr As Button
    Friend WithEvents cmdExit As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim lsCol As String
        lvKP = New ListView : txtErr = New TextBox
        cmdRefresh = New Button : cmdClearErr = New Button : cmdExit = New Button
        Me.Font = New Font("新細明體", 12)
        lvKP.View = View.Details : lvKP.FullRowSelect = True : lvKP.GridLines = True
        lvKP.SetBounds(12, 12, 760, 330)
        For Each lsCol In Split("RNo|桌號|點單時間|品名|數量|出單記號", "|")
            lvKP.Columns.Add(lsCol, IIf(lsCol = "品名", 250, 100))
        Next
        txtErr.Multiline = True : txtErr.ReadOnly = True : txtErr.ScrollBars = ScrollBars.Both
        txtErr.SetBounds(12, 350, 760, 150)
        cmdRefresh.Text = "重新查詢" : cmdRefresh.SetBounds(12, 510, 120, 40)
        cmdClearErr.Text = "清除錯誤檔" : cmdClearErr.SetBounds(140, 510, 120, 40)
        cmdExit.Text = "離開" : cmdExit.SetBounds(652, 510, 120, 40)
        Me.Controls.AddRange(New Control() {lvKP, txtErr, cmdRefresh, cmdClearErr, cmdExit})
        Me.ClientSize = New Size(785, 562)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "出單查詢"
    End Sub

    ''' <summary>
    ''' The data is loaded before the dialog opens, so the list and error text are filled on every
    ''' showing.
    ''' </summary>
    Public Sub ShowQry()
        On Error GoTo L1
        LoadData()
        Me.ShowDialog()
L0:
        Exit Sub
L1:     ErrorProc("fmKPQuery_ShowQry")
        Resume L0
    End Sub

    ''' <summary>
    ''' The file name is rebuilt on each call from gBK35EXEPATH and gvNoByDate. The delete and the
    ''' reload therefore use the same file.
    ''' </summary>
    Private Function ErrFile() As String
        Return bmBase.FSPath(gBK35EXEPATH & "\KP_ERR_" & bmBK3.gvNoByDate & ".TXT")
    End Function

    Private Sub LoadData()
        On Error GoTo L1
        Dim loRs As FitsRS, loItem As ListViewItem, liCol As Integer
        Dim lsFile As String

        lvKP.Items.Clear()
        ' "OPDate Is Null" limits the list to lines of the open day. The left join keeps lines
        ' that have no ORDERH row, and those show a blank table name.
        vSQL = "Select i.RNo, h.TblName, i.OrderTime, i.ItemName, i.Qty, i.KPort"
        vSQL = vSQL & " From ORDERI i Left Join ORDERH h On h.OrderPID = i.OrderPID"
        vSQL = vSQL & " Where i.OPDate Is Null And i.KPort Like 'P%'"
        vSQL = vSQL & " Order By i.RNo"
        loRs = FitsDB.goFC.Execute(vSQL)
        Do While Not loRs.EOF
            ' Field 0 becomes the item text and fields 1 to 5 become sub-items, in the same order
            ' as the six column headers.
            loItem = lvKP.Items.Add(loRs(0) & "")
            For liCol = 1 To 5
                loItem.SubItems.Add(loRs(liCol) & "")
            Next
            loRs.MoveNext()
        Loop

        lsFile = ErrFile()
        ' The clear button is enabled only while the error file exists.
        If IO.File.Exists(lsFile) Then
            txtErr.Text = IO.File.ReadAllText(lsFile)
            cmdClearErr.Enabled = True
        Else
            txtErr.Text = _T("今日無廚房出單錯誤")
            cmdClearErr.Enabled = False
        End If
L0:
        Exit Sub
L1:     ErrorProc("fmKPQuery_LoadData")
        Resume L0
    End Sub

    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        LoadData()
    End Sub

    Private Sub cmdClearErr_Click(sender As Object, e As EventArgs) Handles cmdClearErr.Click
        On Error GoTo L1
        ' Declining the confirmation leaves the file in place.
        If Not frmSure.ShowMsg(_T("確定已處理出單錯誤,清除錯誤檔?"), "", True) Then GoTo L0
        IO.File.Delete(ErrFile())
        bmBase.WriteLog(bmBK3.gPOSID & "_清除廚房出單錯誤檔 KP_ERR_" & bmBK3.gvNoByDate)
        ' Reloading shows the removal and disables the clear button.
        LoadData()
L0:
        Exit Sub
L1:     ErrorProc("fmKPQuery_cmdClearErr_Click")
        Resume L0
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        ' The form is hidden, not closed, so the same instance can be shown again. ShowQry reloads
        ' it each time.
        Me.Hide()
    End Sub

End Class
