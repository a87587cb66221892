Imports System.Windows.Forms

' Test helpers: opens the program's settings and database once, and answers the program's modal
' dialogs from a timer that ticks inside their message loop.
Public Module Harness

    Private mbReady As Boolean = False
    Private ReadOnly mvAnswers As New Queue(Of Func(Of Form, Boolean))
    Private WithEvents mvTimer As Timer

    Public Sub Init()
        If mbReady Then Return
        bmMain.LoadSettings()
        gUserID = "ADMIN"
        gGrpID = "ADMIN"
        mbReady = True
    End Sub

    ''' <summary>Queues an answer: the next open form for which pvAnswer returns True is done with.</summary>
    Public Sub Answer(ByVal pvAnswer As Func(Of Form, Boolean))
        mvAnswers.Enqueue(pvAnswer)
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

    Public ReadOnly Property Pending As Integer
        Get
            Return mvAnswers.Count
        End Get
    End Property

    Public Sub Clear()
        mvAnswers.Clear()
    End Sub

    Private Sub mvTimer_Tick(sender As Object, e As EventArgs) Handles mvTimer.Tick
        If mvAnswers.Count = 0 Then Return
        For Each lvForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If mvAnswers.Count > 0 AndAlso mvAnswers.Peek()(lvForm) Then
                mvAnswers.Dequeue()
                Exit For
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
