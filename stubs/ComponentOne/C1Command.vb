' Stand-in for the ComponentOne C1Command docking tabs (C1DockingTab, C1DockingTabPage), which no
' package registry serves. Written from the calls that AP03 makes. C1DockingTab is a TabControl whose
' TabPages, TabCount and SelectedIndex count every page in designer order, shown or not; a page with
' TabVisible = False is taken out of the TabControl and put back at its place when shown again.
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Namespace C1.Win.C1Command

    Public Enum TabStyleEnum
        Sloping = 0
        Office2007 = 1
    End Enum

    Public Enum VisualStyle
        Custom = 0
        Office2010Blue = 5
    End Enum

    Public Class SelectedIndexChangingEventArgs
        Inherits EventArgs

        Private miNewIndex As Integer

        Public Sub New(ByVal piNewIndex As Integer)
            miNewIndex = piNewIndex
        End Sub

        Public ReadOnly Property NewIndex() As Integer
            Get
                Return miNewIndex
            End Get
        End Property

        Public Property Cancel As Boolean
    End Class

    Public Class C1DockingTab
        Inherits TabControl
        Implements ISupportInitialize

        ' Every page in designer order, hidden ones included.
        Private ReadOnly mlPages As New List(Of C1DockingTabPage)
        Private mbHiding As Boolean
        Private mbMoved As Boolean
        Private mvToSelect As C1DockingTabPage     'a hidden page SelectedIndex named

        Public Event SelectedIndexChanging(ByVal sender As Object, ByVal e As SelectedIndexChangingEventArgs)
        Public Event SelectedTabChanged(ByVal sender As Object, ByVal e As EventArgs)

        Public Property SelectedTabBold As Boolean
        Public Property TabAreaSpacing As Integer
        Public Property TabsSpacing As Integer
        Public Property TabStyle As TabStyleEnum
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Public Shadows ReadOnly Property TabPages() As ReadOnlyCollection(Of C1DockingTabPage)
            Get
                Return mlPages.AsReadOnly()
            End Get
        End Property

        Public Shadows ReadOnly Property TabCount() As Integer
            Get
                Return mlPages.Count
            End Get
        End Property

        Public Shadows Property SelectedIndex() As Integer
            Get
                Return mlPages.IndexOf(TryCast(MyBase.SelectedTab, C1DockingTabPage))
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= mlPages.Count Then
                    MyBase.SelectedIndex = -1
                ElseIf mlPages(value).TabVisible Then
                    MyBase.SelectedTab = mlPages(value)
                    If mbMoved Then OnSelectedIndexChanged(EventArgs.Empty)
                Else
                    mvToSelect = mlPages(value)     'selected once it is shown
                End If
            End Set
        End Property

        Public Shadows Property SelectedTab() As C1DockingTabPage
            Get
                Return TryCast(MyBase.SelectedTab, C1DockingTabPage)
            End Get
            Set(ByVal value As C1DockingTabPage)
                MyBase.SelectedTab = value
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            Dim loPage As C1DockingTabPage = TryCast(e.Control, C1DockingTabPage)
            If loPage IsNot Nothing AndAlso Not mlPages.Contains(loPage) Then
                mlPages.Add(loPage)
                loPage.Owner = Me
            End If
            MyBase.OnControlAdded(e)
        End Sub

        Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
            ' A page taken out by other code than ShowPage leaves the list too.
            If Not mbHiding Then mlPages.Remove(TryCast(e.Control, C1DockingTabPage))
            MyBase.OnControlRemoved(e)
        End Sub

        ' Hides or shows one page of the list in the tab strip, keeping designer order.
        Friend Sub ShowPage(ByVal pPage As C1DockingTabPage, ByVal pbVisible As Boolean)
            Dim liPos As Integer
            Dim liIx As Integer
            mbHiding = True
            Try
                If pbVisible Then
                    If MyBase.TabPages.Contains(pPage) Then Exit Sub
                    liPos = 0
                    For liIx = 0 To mlPages.IndexOf(pPage) - 1
                        If MyBase.TabPages.Contains(mlPages(liIx)) Then liPos += 1
                    Next
                    Dim loSelected As TabPage = If(mvToSelect Is pPage, pPage, MyBase.SelectedTab)
                    mvToSelect = Nothing
                    MyBase.TabPages.Insert(liPos, pPage)
                    ' The page that was selected stays selected.
                    If loSelected IsNot Nothing AndAlso MyBase.SelectedTab IsNot loSelected Then MyBase.SelectedTab = loSelected
                    ' A page shown selected has its controls shown (Mono may have it selected already, by position).
                    If MyBase.SelectedTab Is pPage Then CType(pPage, Control).Visible = True
                Else
                    If MyBase.TabPages.Contains(pPage) Then MyBase.TabPages.Remove(pPage)
                End If
            Finally
                mbHiding = False
            End Try
        End Sub

        Protected Overrides Sub OnSelecting(ByVal e As TabControlCancelEventArgs)
            ' Only a change of page asks the handlers; hiding or showing a page does not.
            If Not mbHiding Then
                Dim loArgs As New SelectedIndexChangingEventArgs(mlPages.IndexOf(TryCast(e.TabPage, C1DockingTabPage)))
                RaiseEvent SelectedIndexChanging(Me, loArgs)
                If loArgs.Cancel Then e.Cancel = True
            End If
            MyBase.OnSelecting(e)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            ' Hiding or showing pages moves the selection without telling the handlers; the next
            ' SelectedIndex does.
            If mbHiding Then mbMoved = True : Exit Sub
            mbMoved = False
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectedTabChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1DockingTabPage
        Inherits TabPage

        Private mbTabVisible As Boolean = True

        Friend Property Owner As C1DockingTab

        Public Property CaptionText As String

        Public Property TabVisible() As Boolean
            Get
                Return mbTabVisible
            End Get
            Set(ByVal value As Boolean)
                mbTabVisible = value
                If Owner IsNot Nothing Then Owner.ShowPage(Me, value)
            End Set
        End Property
    End Class

End Namespace
