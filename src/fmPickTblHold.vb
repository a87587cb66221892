Option Explicit On
''' <summary>
''' Held orders of the counter mode (保留): the order screen saves its grid as
''' App.Path\HT&lt;last 6 of gvNoByDate&gt;_&lt;name&gt;.txt. ShowSave asks the name to hold under,
''' PickItem lists the held names of the day for recall.
''' </summary>
Public Class fmPickTblHold
    Inherits System.Windows.Forms.Form

    Friend WithEvents lstHold As ListBox
    Friend WithEvents txtName As TextBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdExit As Button
    Private lblName As Label
    Private mbOK As Boolean
    ''' <summary>
    ''' True under ShowSave and False under PickItem; only in save mode does cmdOK_Click check the
    ''' name for file-name characters and ask before overwriting.
    ''' </summary>
    Private mbSave As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lstHold = New ListBox : txtName = New TextBox : cmdOK = New Button : cmdExit = New Button : lblName = New Label
        Me.Font = New Font("新細明體", 16)
        lblName.Text = "保留名稱" : lblName.SetBounds(12, 14, 110, 30)
        txtName.SetBounds(125, 10, 247, 34)
        lstHold.SetBounds(12, 52, 360, 330)
        cmdOK.Text = "確定" : cmdOK.SetBounds(130, 392, 118, 46)
        cmdExit.Text = "離開" : cmdExit.SetBounds(254, 392, 118, 46)
        Me.Controls.AddRange(New Control() {lblName, txtName, lstHold, cmdOK, cmdExit})
        Me.CancelButton = cmdExit
        Me.ClientSize = New Size(385, 450)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>The file prefix of the day's held orders: HT + the last 6 of gvNoByDate + "_".</summary>
    Private Function FilePrefix() As String
        Return "HT" & bmBase.RightFS(bmBK3.gvNoByDate, 6) & "_"
    End Function

    ''' <summary>Fills the list with the names held today (oldest first).</summary>
    Private Function LoadHeld() As Integer
        Dim lsFile As String, llFiles As New List(Of String)
        lstHold.Items.Clear()
        If bmBase.DirExists(App.Path) Then
            llFiles.AddRange(IO.Directory.GetFiles(bmBase.FSPath(App.Path), FilePrefix() & "*.txt"))
            ' Sorted by last write time, oldest first, so a hold that was saved over moves to the
            ' end of the list.
            llFiles.Sort(Function(a, b) IO.File.GetLastWriteTime(a).CompareTo(IO.File.GetLastWriteTime(b)))
            For Each lsFile In llFiles
                ' Mid drops the prefix and the extension is already gone, so with HT, six
                ' characters and an underscore the name starts at character 10: a file
                ' HTxxxxxx_T5.txt lists as T5.
                lstHold.Items.Add(Mid(IO.Path.GetFileNameWithoutExtension(lsFile), Len(FilePrefix()) + 1))
            Next
        End If
        ' The count lets PickItem stop with a message when nothing is held; ShowSave ignores it.
        LoadHeld = lstHold.Items.Count
    End Function

    ''' <summary>The name to hold the current order under (psHoldTbl). True on OK.</summary>
    Public Function ShowSave(ByRef psHoldTbl As String) As Boolean
        On Error GoTo L1
        ShowSave = False
        mbOK = False : mbSave = True
        Me.Text = bmBase._T("保留點單", "")
        ' The held names are loaded even when saving so that cmdOK_Click can spot a name already
        ' in use.
        LoadHeld()
        txtName.Enabled = True
        txtName.Text = ""
        Me.ActiveControl = txtName
        Me.ShowDialog()
        If mbOK Then
            psHoldTbl = Trim(txtName.Text)
            ShowSave = True
        End If
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmPickTblHold.ShowSave") : Resume L0
    End Function

    ''' <summary>A held name picked for recall (psHoldTbl). True on OK.</summary>
    Public Function PickItem(ByRef psHoldTbl As String) As Boolean
        On Error GoTo L1
        PickItem = False
        mbOK = False : mbSave = False
        Me.Text = bmBase._T("叫回保留點單", "")
        If LoadHeld() = 0 Then
            frmMsg.ShowMsg(bmBase._T("沒有保留的點單", ""), "", False)
            GoTo L0
        End If
        ' The name box is disabled on recall, so the name comes only from a list selection.
        txtName.Enabled = False
        txtName.Text = ""
        Me.ShowDialog()
        If mbOK Then
            ' Not trimmed here; it is the list text copied in by lstHold_SelectedIndexChanged.
            psHoldTbl = txtName.Text
            PickItem = True
        End If
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("fmPickTblHold.PickItem") : Resume L0
    End Function

    Private Sub lstHold_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstHold.SelectedIndexChanged
        ' Both OK paths read txtName, so in save mode picking an existing name here leads to the
        ' overwrite question.
        If lstHold.SelectedIndex >= 0 Then txtName.Text = lstHold.SelectedItem & ""
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click, lstHold.DoubleClick
        Dim lsName As String = Trim(txtName.Text)
        ' An empty name leaves the dialog open.
        If lsName = "" Then Exit Sub
        If mbSave Then
            ' The name becomes part of a file name, so any character invalid there, or a
            ' backslash, is refused and the dialog stays open.
            If lsName.IndexOfAny(IO.Path.GetInvalidFileNameChars()) >= 0 Or InStr(lsName, "\") > 0 Then
                frmMsg.ShowMsg(bmBase._T("名稱不可使用特殊字元", ""), "", False) : Exit Sub
            End If
            If lstHold.Items.Contains(lsName) Then
                ' Declining the overwrite keeps the dialog open for another name.
                If Not frmSure.ShowMsg(lsName & " " & bmBase._T("已保留, 是否覆蓋?", ""), "", True) Then Exit Sub
            End If
        End If
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        mbOK = False
        Me.Hide()
    End Sub
End Class
