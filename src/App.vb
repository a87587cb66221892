Option Strict Off
Option Explicit On

''' <summary>
''' The VB6 App object: App.Path, App.EXEName, App.UpdateDate. A class with Shared members rather
''' than a Module, so that its member Path does not hide System.IO.Path for unqualified use.
''' </summary>
Public NotInheritable Class App

    Private Sub New()
    End Sub

    ''' <summary>Folder of the program's exe (no trailing separator).</summary>
    Public Shared ReadOnly Property Path As String
        Get
            Return System.IO.Path.GetDirectoryName(GetType(App).Assembly.Location)
        End Get
    End Property

    ''' <summary>Name of the program's exe without extension ("AP03").</summary>
    Public Shared ReadOnly Property EXEName As String
        Get
            Return GetType(App).Assembly.GetName().Name
        End Get
    End Property

    ''' <summary>Last write time of the exe, shown as the program's version (yyyy/MM/dd HH:mm).</summary>
    Public Shared ReadOnly Property UpdateDate As String
        Get
            Return System.IO.File.GetLastWriteTime(GetType(App).Assembly.Location).ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

End Class
