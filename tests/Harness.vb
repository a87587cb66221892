Imports System.Windows.Forms

' Test helpers: opens the program's settings and database once, and answers the program's modal
' dialogs from a timer that ticks inside their message loop.
Friend Module Harness

    Private mbReady As Boolean = False
    Private ReadOnly mvAnswers As New Queue(Of Func(Of Form, Boolean))
    Private WithEvents mvTimer As Timer
    Private ReadOnly mvSeen As New Dictionary(Of Form, Date)

    ''' <summary>The texts of the modal dialogs that no queued answer took: closed after 3 s.</summary>
    Public ReadOnly Unexpected As New List(Of String)

    Public Sub Init()
        mvAnswers.Clear()
        Unexpected.Clear()
        If mbReady Then Return
        bmMain.LoadSettings()
        gUserID = "ADMIN"
        gGrpID = "ADMIN"
        StartTimer()
        mbReady = True
    End Sub

    ''' <summary>The program's default form instances (fmAP03, fmTblInfo, frmMsg ...).</summary>
    Public ReadOnly Property Forms As AP03.My.MyProject.MyForms
        Get
            Return AP03.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>Queues an answer: the next open form for which pvAnswer returns True is done with.</summary>
    Public Sub Answer(ByVal pvAnswer As Func(Of Form, Boolean))
        mvAnswers.Enqueue(pvAnswer)
        StartTimer()
    End Sub

    Private Sub StartTimer()
        If mvTimer Is Nothing Then
            mvTimer = New Timer With {.Interval = 50}
            mvTimer.Start()
        End If
    End Sub

    ''' <summary>Queues a click on the button with this text on the next form of type T.</summary>
    Public Sub Click(Of T As Form)(ByVal psButtonText As String)
        Answer(Function(f)
                   If TypeOf f IsNot T OrElse Not f.Visible Then Return False
                   Dim lvButton = FindButton(f, psButtonText)
                   If lvButton Is Nothing Then Return False
                   lvButton.PerformClick()
                   Return True
               End Function)
    End Sub

    Public Function FindButton(ByVal pvParent As Control, ByVal psText As String) As Button
        For Each lvControl As Control In pvParent.Controls
            If TypeOf lvControl Is Button AndAlso lvControl.Text.Replace("&", "") = psText Then Return lvControl
            Dim lvFound = FindButton(lvControl, psText)
            If lvFound IsNot Nothing Then Return lvFound
        Next
        Return Nothing
    End Function

    ''' <summary>Clicks the button with this text on the form (or panel).</summary>
    Public Sub ClickButton(ByVal pvParent As Control, ByVal psText As String)
        Dim lvButton = FindButton(pvParent, psText)
        If lvButton Is Nothing Then Throw New Exception("no button " & psText)
        lvButton.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The texts of a form's labels and text boxes.</summary>
    Public Function AllText(ByVal pvParent As Control) As String
        Dim lsText As String = ""
        For Each lvControl As Control In pvParent.Controls
            If TypeOf lvControl Is Label OrElse TypeOf lvControl Is TextBox Then lsText &= lvControl.Text & " "
            lsText &= AllText(lvControl)
        Next
        Return lsText
    End Function

    Private Sub mvTimer_Tick(sender As Object, e As EventArgs) Handles mvTimer.Tick
        For Each lvForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If mvAnswers.Count > 0 AndAlso mvAnswers.Peek()(lvForm) Then
                mvAnswers.Dequeue()
                mvSeen.Clear()
                Exit For
            End If
            If lvForm.Visible AndAlso lvForm.Modal Then
                If Not mvSeen.ContainsKey(lvForm) Then mvSeen(lvForm) = Now
                If Now.Subtract(mvSeen(lvForm)).TotalSeconds > 3 Then
                    mvSeen.Remove(lvForm)
                    Unexpected.Add(lvForm.Name & ": " & AllText(lvForm))
                    lvForm.Hide()
                End If
            End If
        Next
    End Sub

    ''' <summary>One value from the main database.</summary>
    Public Function Scalar(ByVal psSQL As String) As Object
        Dim lvRS = goFC.Execute(psSQL)
        If lvRS.EOF Then Return Nothing
        Return lvRS(0)
    End Function

End Module
