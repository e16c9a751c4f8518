' Stands in for ComponentOne's report component (C1.C1Report.C1Report), a report renderer: this plain
' stand-in keeps the report's name and definition and renders them to a stream as a PDF (through PDFsharp),
' the name as the title and the definition text below it, page after page.
Imports System.ComponentModel
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Namespace C1.C1Report

    Public Enum FileFormatEnum
        PDF = 0
    End Enum

    Public Class C1Report
        Inherits Component
        Implements ISupportInitialize

        Public Property ReportName As String
        Public Property ReportDefinition As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>Writes the report to stream as a PDF; the stream is left open.</summary>
        Public Sub RenderToStream(ByVal stream As Stream, ByVal format As FileFormatEnum)
            ' The fonts PDFsharp finds by itself differ by machine; its bundled ones serve when none is found.
            If GlobalFontSettings.FallbackFontResolver Is Nothing Then
                GlobalFontSettings.FallbackFontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
            End If
            Const Margin As Double = 50
            Dim titleFont As New XFont("Arial", 16, XFontStyleEx.Bold)
            Dim textFont As New XFont("Courier New", 9)
            Using document As New PdfDocument()
                document.Info.Title = If(ReportName, "")
                Dim page As PdfPage = Nothing
                Dim gfx As XGraphics = Nothing
                Dim y As Double = 0
                Dim lineHeight As Double = textFont.GetHeight()
                Dim newPage = Sub()
                                  If gfx IsNot Nothing Then gfx.Dispose()
                                  page = document.AddPage()
                                  gfx = XGraphics.FromPdfPage(page)
                                  y = Margin
                              End Sub
                newPage()
                gfx.DrawString(If(ReportName, ""), titleFont, XBrushes.Black, Margin, y + titleFont.GetHeight())
                y += titleFont.GetHeight() * 2
                For Each line As String In WrapLines(gfx, If(ReportDefinition, ""), textFont, page.Width.Point - 2 * Margin)
                    If y + lineHeight > page.Height.Point - Margin Then newPage()
                    y += lineHeight
                    gfx.DrawString(line, textFont, XBrushes.Black, Margin, y)
                Next
                gfx.Dispose()
                document.Save(stream, False)
            End Using
        End Sub

        ''' <summary>The text's lines, each cut into pieces no wider than width.</summary>
        Private Shared Function WrapLines(ByVal gfx As XGraphics, ByVal text As String, ByVal font As XFont, ByVal width As Double) As List(Of String)
            Dim result As New List(Of String)
            For Each rawLine As String In text.Replace(vbCr, "").Replace(vbTab, "    ").Split(ControlChars.Lf)
                Dim line As String = rawLine
                Dim lineWidth As Double = gfx.MeasureString(line, font).Width
                While line.Length > 1 AndAlso lineWidth > width
                    Dim take As Integer = Math.Max(1, CInt(Math.Floor(line.Length * width / lineWidth)))
                    While take > 1 AndAlso gfx.MeasureString(line.Substring(0, take), font).Width > width
                        take -= 1
                    End While
                    result.Add(line.Substring(0, take))
                    line = line.Substring(take)
                    lineWidth = gfx.MeasureString(line, font).Width
                End While
                result.Add(line)
            Next
            Return result
        End Function
    End Class

End Namespace
