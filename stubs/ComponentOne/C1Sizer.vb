' Stand-in for the ComponentOne C1SizerLight component, which no package registry serves. Written
' from the calls that AP03 makes: the forms only switch it on/off; it keeps the values it is given.
Imports System.ComponentModel

Namespace C1.Win.C1Sizer

    Public Class C1SizerLight
        Inherits Component
        Implements ISupportInitialize

        Private mbEnabled As Boolean = True
        Private mbResizeFonts As Boolean = True
        Private mbAutoResize As Boolean

        Public Sub New(ByVal pContainer As IContainer)
            If pContainer IsNot Nothing Then pContainer.Add(Me)
        End Sub

        Public Property Enabled() As Boolean
            Get
                Return mbEnabled
            End Get
            Set(ByVal value As Boolean)
                mbEnabled = value
            End Set
        End Property

        Public Property ResizeFonts() As Boolean
            Get
                Return mbResizeFonts
            End Get
            Set(ByVal value As Boolean)
                mbResizeFonts = value
            End Set
        End Property

        Public Sub SetAutoResize(ByVal pForm As Form, ByVal pbValue As Boolean)
            mbAutoResize = pbValue
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
