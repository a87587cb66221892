' Stand-in for the enums of the VSPrinter 8 ActiveX control (VSPrinter8Lib), which no package registry
' serves. Written from the calls that AP03 makes; only the values it uses.
Namespace VSPrinter8Lib

    Public Enum OrientationSettings
        orLandscape = 1
    End Enum

    Public Enum PageBorderSettings
        pbColTopBottom = 6
    End Enum

    Public Enum TableBorderSettings
        tbNone = 0
    End Enum

    ' 0-2 left, 3-5 centre, 6-8 right, 9-11 justified (the code also writes 0 and 7 as numbers).
    Public Enum TextAlignSettings
        taCenterBottom = 5
        taJustBottom = 11
    End Enum

End Namespace
