' A modal picker shows a list of strings as a grid of yellow buttons and returns the text of the
' one the user clicks. The constructor builds an 8 by 8 grid of buttons once into mNoteButtonList.
' ShowPick stores the list, resets paging, fills the buttons through DispButton and then blocks in
' ShowDialog. A grid click records the button text and sets mbOK before hiding the form, and
' ShowPick copies that text back to psNote. cmdNextPage.Tag carries the last shown data index
' between DispButton calls, so paging depends on that shared state.
Option Explicit On
Public Class fmPickBtn
    Inherits System.Windows.Forms.Form
    Private mNoteButtonList As New List(Of Button)
    Private msPickNote As String
    Private mbOK As Boolean
    Private mlistData As List(Of String)          '全部資料的選項
    ''' <summary>
    ''' Returns True only when a grid button was clicked; closing through cmdExit leaves mbOK False
    ''' and psNote unchanged.
    ''' </summary>
    Public Function ShowPick(ByRef psNote As String, psTitle As String, plNote As List(Of String)) As Boolean
        On Error GoTo L1
        ShowPick = False
        mbOK = False
        '
        lblTitle.Text = psTitle
        mlistData = plNote       '前置資料更新
        ' DispButton starts at Tag + 1, so -1 makes the first page begin at data index 0.
        cmdNextPage.Tag = -1     '-1 表目前無下一頁 n, 顯示的最後一筆index , 0 表顯示第一筆  
        cmdNextPage.Visible = False
        '  
        Call DispButton()        '將所有資料顯示在button上
        Me.ShowDialog()
        If mbOK = True Then
            psNote = msPickNote
            ShowPick = True
        End If
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("ShowPick") : GoTo L0 : Resume Next
    End Function
    '依下要顯示的頁次顯示資料
    Private Sub DispButton()
        On Error GoTo L1
        '從第幾筆開始顯示
        Dim liXd As Integer
        Dim licount As Integer = mNoteButtonList.Count   '總button數
        Dim lididx As Integer                   '對應要讀取的資料index 的index
        Dim liIdxStart As Integer                '對應開始要顯示的要讀取的資料index 的index
        Dim liidxEnd As Integer                '對應要結束顯示的要讀取的資料index 的index
        Dim liDataCount As Integer = mlistData.Count   '資料的總筆數 
        Dim liDataIdx As Integer        '目前資料的index
        Dim lsNote As String
        '
        lididx = -1
        liDataIdx = -1
        '從第幾筆開始顯示
        liIdxStart = cmdNextPage.Tag + 1

        ' Items before liIdxStart are skipped; each later item fills the next button in order.
        For Each lsNote In mlistData
            liDataIdx += 1
            If liDataIdx >= liIdxStart Then
                lididx += 1
                ' lididx can never pass the last button, because the loop exits once that button
                ' is filled.
                Dim ldB As Button = mNoteButtonList(lididx)
                ldB.Visible = True
                ldB.Text = lsNote
                ldB.BackColor = Color.Yellow
                ' For this customer setting, any note containing "取消" is shown in red instead of
                ' yellow.
                If bmBK3.gvCustApp = "IXLATO" Then
                    If InStr(lsNote, "取消") > 0 Then
                        ldB.BackColor = Color.Red
                    End If
                End If
                '檢查是否超過button
                If lididx = mNoteButtonList.Count - 1 Then
                    '檢查是否還有下一頁
                    If liDataCount - 1 > liDataIdx Then
                        ' Example with 70 items and 64 buttons: the last button shows index 63,
                        ' and 69 > 63, so Tag becomes 63. The next call starts at 64, fills 6
                        ' buttons and hides the rest.
                        cmdNextPage.Tag = liDataIdx    '記下最後顯示的index
                        cmdNextPage.Visible = True
                        Exit For
                    Else
                        ' When the data exactly fills the buttons, no next page remains.
                        cmdNextPage.Tag = -1
                        Exit For                       '所有資料顯示完畢
                    End If
                End If
            End If
        Next
        '檢查是否有下一頁
        If lididx < licount - 1 Then cmdNextPage.Tag = -1
        '把未使用到的隱藏
        For liXd = (lididx + 1) To (mNoteButtonList.Count - 1)
            Dim ldB As Button = mNoteButtonList(liXd)
            ldB.Visible = False
        Next
L0:     On Error Resume Next : Exit Sub
L1:     Call bmBase.ErrorProc("DispButton") : GoTo L0 : Resume Next

    End Sub
    '將運到panel , 注意為command button 的應用，不能用在text box 
    Private Sub AddButtonToPanel(ByRef pPanel As Panel, piRows As Integer, piCols As Integer, ByRef pList As List(Of Button))
        On Error GoTo L1
        Dim liSpase As Integer
        Dim liH As Integer
        Dim liW As Integer
        Dim liX, liY As Integer
        Dim lButton As Button

        ' A non-positive row count returns before the panel is cleared or any button is made.
        If piRows <= 0 Then Exit Sub
        ' Only the panel's controls are cleared; pList keeps whatever it already held.
        pPanel.Controls.Clear()

        liSpase = 3 '間隔
        '計算長寬 , 並找出最大
        Dim liMax As Integer = 0

        ' Example: 8 rows leave 9 gaps of 3, which is 27 pixels, so a 300-pixel panel gives
        ' Int((300 - 27) / 8) = 34 per row.
        liH = (piRows + 1) * liSpase
        liH = Int((pPanel.Height - liH) / piRows)
        liW = (piCols + 1) * liSpase
        liW = Int((pPanel.Width - liW) / piCols)
        '
        Dim fontName As String = "Arial"
        For liX = 0 To piRows - 1
            For liY = 0 To piCols - 1
                lButton = New Button
                With lButton
                    .Width = liW
                    .Height = liH

                    .BackColor = Color.Yellow
                    ' The column index sets Left and the row index sets Top, with one gap before
                    ' each button.
                    .Left = liSpase + (liY * (liSpase + liW))
                    .Top = liSpase + (liX * (liSpase + liH))
                    .Font = New System.Drawing.Font("新細明體", 14)
                    .FlatStyle = FlatStyle.Standard
                    pPanel.Controls.Add(lButton)
                    ' All grid buttons share one click handler, which reads the clicked button's
                    ' text.
                    AddHandler lButton.Click, AddressOf cmdItemNote_Click
                    pList.Add(lButton)
                End With
            Next
        Next
L0:     On Error Resume Next : Exit Sub
L1:     Call bmBase.ErrorProc("AddButtonToPanel") : GoTo L0 : Resume Next

    End Sub
    Private Sub initForm()
        On Error GoTo L1
        Dim ctl As Control
        Dim liRow, liCol As Integer
        '
        Timer1.Interval = 1000
        Timer1.Enabled = False
        ctl = Me
        initCaption(ctl, False)
        liRow = 8
        liCol = 8
        '
        CheckIDE()
        Call AddButtonToPanel(pnlMain, liRow, liCol, mNoteButtonList)

        Me.Text = ""
        lblMode.Text = ""
        CenterToScreen()
        Me.Cursor = Cursors.Default
L0:     On Error Resume Next : Exit Sub
L1:     Call bmBase.ErrorProc("InitForm:") : GoTo L0 : Resume Next

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        '更新time
        Dim psNowTime As String
        psNowTime = Format(Now, "HH:mm:ss")
        lblMode.Text = psNowTime

    End Sub

    ''' <summary>
    ''' Hiding here leaves mbOK False, so ShowPick reports that nothing was picked.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        On Error Resume Next : Hide()
    End Sub

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Call initForm()

    End Sub

    Private Sub cmdItemNote_Click(sender As Object, e As EventArgs) Handles cmdItemNote.Click
        On Error GoTo L1
        Dim lbnItem As Button
        lbnItem = TryCast(sender, Button)
        msPickNote = lbnItem.Text
        mbOK = True
        Hide()
L0:     On Error Resume Next : Exit Sub
L1:     Call bmBase.ErrorProc("cmdItemNote_Click") : GoTo L0 : Resume Next

    End Sub
    '顯示下一頁資料
    Private Sub cmdNextPage_Click(sender As Object, e As EventArgs) Handles cmdNextPage.Click
        On Error GoTo L1
        Call DispButton()
L0:     On Error Resume Next : Exit Sub
L1:     Call bmBase.ErrorProc("cmdNextPage_Click") : GoTo L0 : Resume Next

    End Sub

End Class
