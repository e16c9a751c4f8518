Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports PatientWebService

Namespace ChiroIntakeHelpers

    ''' <summary>Writes an intake candidate's data as a PDF.</summary>
    Public Class GeneratePDFReport

        ''' <summary>Returns the PDF in a stream; result is "Success", or the error's message.</summary>
        Public Function CreatePDF(ByVal dto As SubmitDataDTO, ByRef result As String) As System.IO.MemoryStream
            Dim ms As New System.IO.MemoryStream()
            Dim lines As New List(Of String)
            ' A missing Demographics block is replaced by an empty one. VB's & treats Nothing
            ' strings as "", so the lines then hold only their labels.
            Dim d As DemographicsDTO = If(dto.Demographics, New DemographicsDTO())
            Try
                lines.Add("Name: " & d.FirstName & " " & d.LastName)
                lines.Add("Date of birth: " & If(d.DateOfBirth.HasValue, d.DateOfBirth.Value.ToShortDateString, ""))
                lines.Add("Sex: " & d.Sex)
                lines.Add("Address: " & d.Address1 & ", " & d.City & " " & d.State & " " & d.Zip)
                lines.Add("Phone: " & d.Phone)
                lines.Add("E-mail: " & d.Email)
                If dto.Insurance IsNot Nothing Then
                    ' The insurance line is left out entirely when the candidate gave no
                    ' insurance.
                    lines.Add("Insurance: " & dto.Insurance.Company & "  Policy: " & dto.Insurance.PolicyNumber)
                End If
                ' PDFsharp finds no fonts of its own under Mono; its bundled ones serve.
                If GlobalFontSettings.FallbackFontResolver Is Nothing Then GlobalFontSettings.FallbackFontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
                Using document As New PdfDocument()
                    Dim page As PdfPage = document.AddPage()
                    Using gfx As XGraphics = XGraphics.FromPdfPage(page)
                        Dim font As New XFont("Arial", 11)
                        gfx.DrawString("Intake", New XFont("Arial", 16, XFontStyleEx.Bold), XBrushes.Black, 40, 50)
                        For i As Integer = 0 To lines.Count - 1
                            ' The lines start 35 points below the heading and step 18 points each:
                            ' the first sits at y 85 and the seventh at 85 + 6 × 18 = 193.
                            gfx.DrawString(lines(i), font, XBrushes.Black, 40, 85 + i * 18)
                        Next
                    End Using
                    ' Passing False leaves the memory stream open after saving, so the caller can
                    ' still read it once the document is disposed.
                    document.Save(ms, False)
                End Using
                result = "Success"
            Catch ex As Exception
                result = ex.Message
            End Try
            ' The stream is returned even after an error and may then be empty or partly written.
            ' Callers must check result for "Success" before using it.
            Return ms
        End Function

    End Class

End Namespace
