Option Strict Off
Option Explicit On

''' <summary>
''' Stored-value card (SVC) globals. gvSVCTYPE is the SVC type of xxPARAM SVCTYPE ("" = no SVC).
''' </summary>
Public Module bmSVC

    Public gvSVCTYPE As String = ""

End Module
