Option Explicit On
''' <summary>
''' The framework's date picker: frmDate.PickDate(title, start date) shows a calendar; True on OK,
''' the date then in DatePicked as "yyyy/MM/dd".
''' </summary>
Public Class frmDate
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblTitle As Label
    Friend WithEvents calDate As MonthCalendar
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Private mbOK As Boolean
    ''' <summary>
    ''' Keeps the date of the last OK; a cancel leaves the earlier value, so read DatePicked only
    ''' after PickDate returns True.
    ''' </summary>
    Private msDatePicked As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        lblTitle = New Label
        calDate = New MonthCalendar
        cmdOK = New Button
        cmdCancel = New Button
        Me.SuspendLayout()
        lblTitle.Location = New Point(10, 6)
        lblTitle.Size = New Size(300, 28)
        lblTitle.Font = New Font("Arial", 12)
        calDate.Location = New Point(10, 38)
        calDate.MaxSelectionCount = 1
        calDate.Font = New Font("Arial", 12)
        cmdOK.Text = "OK"
        cmdOK.Font = New Font("Arial", 14)
        cmdOK.Size = New Size(140, 50)
        cmdOK.Location = New Point(10, 260)
        cmdCancel.Text = "取消"
        cmdCancel.Font = New Font("Arial", 14)
        cmdCancel.Size = New Size(140, 50)
        cmdCancel.Location = New Point(160, 260)
        Me.Controls.Add(lblTitle)
        Me.Controls.Add(calDate)
        Me.Controls.Add(cmdOK)
        Me.Controls.Add(cmdCancel)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.ClientSize = New Size(320, 320)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The date picked in the last PickDate, "yyyy/MM/dd".</summary>
    Public ReadOnly Property DatePicked() As String
        Get
            Return msDatePicked
        End Get
    End Property

    ''' <summary>Shows the calendar on pvDate (today when empty); True on OK.</summary>
    Public Function PickDate(Optional ByVal psTitle As String = "", Optional ByVal pvDate As Object = "") As Boolean
        On Error GoTo L1
        PickDate = False
        mbOK = False
        ' A Nothing or empty title falls back to the translated prompt.
        lblTitle.Text = IIf(psTitle & "" = "", bmBase._T("請選擇日期", ""), psTitle)
        Me.Text = lblTitle.Text
        ' The default "" is not a date, so the calendar opens on today; a date string is read with
        ' CDate under the current culture.
        If IsDate(pvDate) Then
            calDate.SetDate(CDate(pvDate))
        Else
            calDate.SetDate(Today)
        End If
        If Me.Visible Then Me.Hide()
        Me.ShowDialog()
        If mbOK Then
            ' The invariant culture keeps "/" as the separator whatever the system's date setting;
            ' MaxSelectionCount = 1 makes SelectionStart the single picked date.
            msDatePicked = calDate.SelectionStart.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
            PickDate = True
        End If
L0:     On Error Resume Next
        Exit Function
L1:     Call bmBase.ErrorProc("frmDate.PickDate") : Resume L0
    End Function

    ''' <summary>
    ''' DateSelected fires when a day is clicked, so clicking a day picks it and closes the box
    ''' without OK.
    ''' </summary>
    Private Sub calDate_DateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs) Handles calDate.DateSelected
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        mbOK = True
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mbOK = False
        Me.Hide()
    End Sub
End Class
