' Stand-in for the VSPrinter 8 ActiveX control (AxVSPrinter8Lib.AxVSPrinter), which no package
' registry serves. Written from the calls that AP03 makes. A printer is a device, so the document is
' laid out as plain text lines (one column = 100 twips; a line is FontSize points x LineSpacing % high)
' and, once finished, written as a UTF-8 text file into PrintFolder. The control shows the last
' finished document.
Imports System.IO
Imports System.Text
Imports VSPrinter8Lib

Namespace AxVSPrinter8Lib

    Public Class AxVSPrinter
        Inherits Control

        Private Const TWIPS_PER_CHAR As Integer = 100

        Private Class DocLine
            Public Text As String
            Public Align As Integer      ' 0 left, 1 centre, 2 right
            Public Indent As Integer
        End Class

        Private Shared msPrintFolder As String
        Private Shared msLastFile As String = ""

        Private ReadOnly mlLines As New List(Of DocLine)
        Private mbInDoc As Boolean
        Private mbWritten As Boolean
        Private msDocText As String = ""
        Private mfCurY As Single
        Private mfLastY As Single
        Private mfDocMarginLeft As Single

        Public Property Device As String = ""
        Public Property Preview As Boolean = True
        Public Property Zoom As Integer = 100
        Public Property FontBold As Boolean
        Public Property FontName As String = "Arial"
        Public Property FontSize As Single = 10
        Public Property HdrFontSize As Single = 10
        Public Property LineSpacing As Integer = 100
        Public Property SpaceBefore As Single
        Public Property MarginLeft As Single = 1440
        Public Property MarginRight As Single = 1440
        Public Property MarginTop As Single = 1440
        Public Property MarginBottom As Single = 1440
        Public Property Orientation As OrientationSettings
        Public Property PageBorder As PageBorderSettings
        Public Property TableBorder As TableBorderSettings
        ' First character separates table columns, second ends a row.
        Public Property TableSep As String = "|;"
        Public Property TextAlign As TextAlignSettings
        Public Property CurrentX As Single

        ' Folder that receives the printed documents; default a "print" folder beside the exe.
        Public Shared Property PrintFolder() As String
            Get
                If String.IsNullOrEmpty(msPrintFolder) Then Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "print")
                Return msPrintFolder
            End Get
            Set(ByVal value As String)
                msPrintFolder = value
            End Set
        End Property

        ' Full path of the last document written by any VSPrinter.
        Public Shared ReadOnly Property LastFile() As String
            Get
                Return msLastFile
            End Get
        End Property

        Public Property CurrentY() As Single
            Get
                Return mfCurY
            End Get
            Set(ByVal value As Single)
                mfCurY = value
            End Set
        End Property

        ' Writing a string adds it as a paragraph (each line break starts a new line).
        Public WriteOnly Property Paragraph() As String
            Set(ByVal value As String)
                AddText(value, True)
            End Set
        End Property

        ' Writing a string adds it as text; a closing line break ends the line.
        Public WriteOnly Property CtlText() As String
            Set(ByVal value As String)
                AddText(value, False)
            End Set
        End Property

        Public Sub StartDoc()
            mlLines.Clear()
            mbInDoc = True
            mbWritten = False
            mfCurY = MarginTop
            mfLastY = mfCurY
            mfDocMarginLeft = MarginLeft
        End Sub

        ' Finishes the document, shows it and sends it to the device (the print folder).
        Public Sub EndDoc()
            If Not mbInDoc Then StartDoc()
            mbInDoc = False
            msDocText = Render()
            Invalidate()
            WriteDoc()
            mbWritten = True
        End Sub

        ' Prints the finished document; right after EndDoc, which printed it already, it adds no copy.
        Public Sub PrintDoc()
            If mbInDoc Then EndDoc()
            If mbWritten Then
                mbWritten = False
            Else
                WriteDoc()
            End If
        End Sub

        ' psFormat: one spec per column, separated as in TableSep: "<" left, "^" centre, ">" right, then
        ' the width in twips (or with in/mm/cm/pt); no width means as wide as the column's text.
        ' pvAppend True adds the rows to the table before without printing the header again.
        Public Sub AddTable(ByVal psFormat As String, ByVal psHeader As String, ByVal psBody As String,
                            Optional ByVal pvHeaderShade As Object = Nothing, Optional ByVal pvBodyShade As Object = Nothing,
                            Optional ByVal pvAppend As Object = Nothing)
            Dim lcColSep As String = If(Len(TableSep) >= 1, Mid(TableSep, 1, 1), "|")
            Dim lcRowSep As String = If(Len(TableSep) >= 2, Mid(TableSep, 2, 1), ";")
            If Not mbInDoc Then StartDoc()

            Dim laSpec() As String = Split(TrimSep(psFormat & "", lcRowSep), lcColSep)
            Dim liCols As Integer = laSpec.Length
            Dim laAlign(liCols - 1) As Integer
            Dim laChars(liCols - 1) As Integer
            For liC As Integer = 0 To liCols - 1
                ParseSpec(laSpec(liC), laAlign(liC), laChars(liC))
            Next

            Dim llRows As New List(Of String())
            If psHeader & "" <> "" AndAlso Not (pvAppend IsNot Nothing AndAlso CBool(pvAppend)) Then
                For Each lsRow As String In Split(TrimSep(psHeader, lcRowSep), lcRowSep)
                    llRows.Add(Split(lsRow, lcColSep))
                Next
            End If
            If psBody & "" <> "" Then
                For Each lsRow As String In Split(TrimSep(psBody, lcRowSep), lcRowSep)
                    llRows.Add(Split(lsRow, lcColSep))
                Next
            End If

            ' Columns without a width take their widest text plus one.
            For liC As Integer = 0 To liCols - 1
                If laChars(liC) <= 0 Then
                    For Each laCell As String() In llRows
                        If liC < laCell.Length Then laChars(liC) = Math.Max(laChars(liC), TextWidth(laCell(liC)) + 1)
                    Next
                    laChars(liC) = Math.Max(1, laChars(liC))
                End If
            Next

            For Each laCell As String() In llRows
                Dim llPieces As New List(Of List(Of String))
                Dim liLines As Integer = 1
                For liC As Integer = 0 To liCols - 1
                    Dim lsCell As String = If(liC < laCell.Length, laCell(liC), "")
                    llPieces.Add(Wrap(lsCell, Math.Max(1, laChars(liC) - 1)))
                    liLines = Math.Max(liLines, llPieces(liC).Count)
                Next
                For liK As Integer = 0 To liLines - 1
                    Dim lsb As New StringBuilder()
                    For liC As Integer = 0 To liCols - 1
                        Dim liW As Integer = Math.Max(1, laChars(liC) - 1)
                        Dim lsPiece As String = If(liK < llPieces(liC).Count, llPieces(liC)(liK), "")
                        lsb.Append(Pad(lsPiece, liW, laAlign(liC)))
                        lsb.Append(Space(laChars(liC) - liW))
                    Next
                    EmitLine(lsb.ToString().TrimEnd(), 0)
                Next
            Next
        End Sub

        ' Only horizontal lines have a text form: a rule of "-" as long as the line.
        Public Sub DrawLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
            If Y1 <> Y2 Then Exit Sub
            If Not mbInDoc Then StartDoc()
            Dim loLine As New DocLine()
            loLine.Indent = Math.Max(0, CInt(Math.Floor((Math.Min(X1, X2) - mfDocMarginLeft) / TWIPS_PER_CHAR)))
            loLine.Text = New String("-"c, Math.Max(1, CInt(Math.Floor(Math.Abs(X2 - X1) / TWIPS_PER_CHAR))))
            mlLines.Add(loLine)
        End Sub

        Private Sub AddText(ByVal psText As String, ByVal pbParagraph As Boolean)
            If Not mbInDoc Then StartDoc()
            If pbParagraph Then mfCurY += SpaceBefore
            Dim laLine() As String = Split(Replace(Replace(psText & "", vbCrLf, vbLf), vbCr, vbLf), vbLf)
            Dim liLast As Integer = laLine.Length - 1
            If Not pbParagraph AndAlso liLast > 0 AndAlso laLine(liLast) = "" Then liLast -= 1
            Dim liAlign As Integer = CInt(TextAlign)
            liAlign = If(liAlign >= 3 AndAlso liAlign <= 5, 1, If(liAlign >= 6 AndAlso liAlign <= 8, 2, 0))
            For liI As Integer = 0 To liLast
                EmitLine(laLine(liI), liAlign)
            Next
        End Sub

        ' Adds one line at CurrentY: a jump of CurrentY by whole line heights gives blank lines first.
        Private Sub EmitLine(ByVal psText As String, ByVal piAlign As Integer)
            Dim lfHeight As Single = Math.Max(1.0F, FontSize * 20.0F * LineSpacing / 100.0F)
            If mfCurY - mfLastY >= lfHeight Then
                For liI As Integer = 1 To CInt(Math.Floor((mfCurY - mfLastY) / lfHeight))
                    mlLines.Add(New DocLine() With {.Text = ""})
                Next
            End If
            Dim loLine As New DocLine()
            loLine.Text = psText
            loLine.Align = piAlign
            loLine.Indent = Math.Max(0, CInt(Math.Floor((MarginLeft - mfDocMarginLeft) / TWIPS_PER_CHAR)))
            mlLines.Add(loLine)
            mfCurY += lfHeight
            mfLastY = mfCurY
        End Sub

        ' Centred and right-aligned lines are placed within the widest line of the document.
        Private Function Render() As String
            Dim liWidth As Integer = 0
            For Each loLine As DocLine In mlLines
                liWidth = Math.Max(liWidth, loLine.Indent + TextWidth(loLine.Text))
            Next
            Dim lsb As New StringBuilder()
            For Each loLine As DocLine In mlLines
                Dim liFree As Integer = liWidth - loLine.Indent - TextWidth(loLine.Text)
                Dim liLead As Integer = loLine.Indent + If(loLine.Align = 1, liFree \ 2, If(loLine.Align = 2, liFree, 0))
                lsb.Append((Space(liLead) & loLine.Text).TrimEnd())
                lsb.Append(Environment.NewLine)
            Next
            Return lsb.ToString()
        End Function

        Private Sub WriteDoc()
            Dim lsFolder As String = PrintFolder
            Directory.CreateDirectory(lsFolder)
            ' Named after the printer (Device), as the slip printers' files are; VSP when none is set.
            Dim lsName As String = If(Device = "", "VSP", Device)
            For Each lc As Char In Path.GetInvalidFileNameChars()
                lsName = lsName.Replace(lc, "_"c)
            Next
            lsName = lsName.Replace("\"c, "_"c).Replace(":"c, "_"c) & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss_fff")
            Dim lsFile As String = Path.Combine(lsFolder, lsName & ".txt")
            Dim liN As Integer = 1
            While File.Exists(lsFile)
                lsFile = Path.Combine(lsFolder, lsName & "_" & liN & ".txt")
                liN += 1
            End While
            File.WriteAllText(lsFile, msDocText, New UTF8Encoding(False))
            msLastFile = lsFile
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.Clear(BackColor)
            Using loFont As New Font(FontFamily.GenericMonospace, 10)
                TextRenderer.DrawText(e.Graphics, msDocText, loFont, ClientRectangle, ForeColor, TextFormatFlags.NoPrefix)
            End Using
        End Sub

        Private Shared Function TrimSep(ByVal psText As String, ByVal pcSep As String) As String
            If psText.EndsWith(pcSep) Then Return psText.Substring(0, psText.Length - pcSep.Length)
            Return psText
        End Function

        ' One column spec such as "<2250", "^700", ">1in", "2400" or "" (auto width).
        Private Shared Sub ParseSpec(ByVal psSpec As String, ByRef piAlign As Integer, ByRef piChars As Integer)
            Dim lsNum As String = ""
            Dim lsUnit As String = ""
            piAlign = 0
            For Each lc As Char In Trim(psSpec)
                Select Case lc
                    Case "<"c : piAlign = 0
                    Case "^"c : piAlign = 1
                    Case ">"c : piAlign = 2
                    Case "0"c To "9"c, "."c : lsNum &= lc
                    Case Else
                        If Char.IsLetter(lc) Then lsUnit &= Char.ToLower(lc)
                End Select
            Next
            Dim lfTwips As Double = Val(lsNum)
            Select Case lsUnit
                Case "in" : lfTwips *= 1440
                Case "cm" : lfTwips *= 567
                Case "mm" : lfTwips *= 56.7
                Case "pt" : lfTwips *= 20
            End Select
            piChars = CInt(Math.Floor(lfTwips / TWIPS_PER_CHAR))
            If lsNum <> "" AndAlso piChars < 1 Then piChars = 1
        End Sub

        ' Width in text columns: CJK and full-width characters take two.
        Private Shared Function TextWidth(ByVal psText As String) As Integer
            Dim liW As Integer = 0
            For Each lc As Char In psText
                liW += CharWidth(lc)
            Next
            Return liW
        End Function

        Private Shared Function CharWidth(ByVal pc As Char) As Integer
            Dim liCode As Integer = AscW(pc)
            If (liCode >= &H1100 AndAlso liCode <= &H115F) OrElse (liCode >= &H2E80 AndAlso liCode <= &HA4CF) _
                OrElse (liCode >= &HAC00 AndAlso liCode <= &HD7A3) OrElse (liCode >= &HF900 AndAlso liCode <= &HFAFF) _
                OrElse (liCode >= &HFE30 AndAlso liCode <= &HFE4F) OrElse (liCode >= &HFF00 AndAlso liCode <= &HFF60) _
                OrElse (liCode >= &HFFE0 AndAlso liCode <= &HFFE6) Then Return 2
            Return 1
        End Function

        Private Shared Function Wrap(ByVal psText As String, ByVal piWidth As Integer) As List(Of String)
            Dim llPieces As New List(Of String)
            Dim lsb As New StringBuilder()
            Dim liW As Integer = 0
            For Each lc As Char In psText
                If liW + CharWidth(lc) > piWidth AndAlso lsb.Length > 0 Then
                    llPieces.Add(lsb.ToString())
                    lsb.Length = 0
                    liW = 0
                End If
                lsb.Append(lc)
                liW += CharWidth(lc)
            Next
            llPieces.Add(lsb.ToString())
            Return llPieces
        End Function

        Private Shared Function Pad(ByVal psText As String, ByVal piWidth As Integer, ByVal piAlign As Integer) As String
            Dim liFree As Integer = Math.Max(0, piWidth - TextWidth(psText))
            Select Case piAlign
                Case 1 : Return Space(liFree \ 2) & psText & Space(liFree - liFree \ 2)
                Case 2 : Return Space(liFree) & psText
                Case Else : Return psText & Space(liFree)
            End Select
        End Function

    End Class

End Namespace
