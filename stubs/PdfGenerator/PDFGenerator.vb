' Stand-in for the maker's HTML-to-PDF library, which no registry serves: it has only the members
' the receipt page calls and hands the conversion to wkhtmltopdf.
Imports System.IO
Imports System.Web

Namespace Datamate.Mediware.PdfGenerator
    Public Class PDFGenerator
        Public Property SourceHtmlString As String = ""
        Public Property ErrorString As String = ""
        ' Keeps the HTML and PDF files in the temp folder.
        Public Property DebugMode As Boolean

        ' With blnWriteToResponse the PDF alone becomes the current response's body and "" is
        ' returned; otherwise the PDF file's path. On failure ErrorString is set and "" returned.
        Public Function GeneratePdfDocument(ByVal blnWriteToResponse As Boolean) As String
            Dim strHtmlFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".htm")
            Dim strPdfFile As String = Path.ChangeExtension(strHtmlFile, ".pdf")
            Try
                File.WriteAllText(strHtmlFile, SourceHtmlString)
                Dim objStartInfo As New ProcessStartInfo("wkhtmltopdf", "--quiet """ & strHtmlFile & """ """ & strPdfFile & """")
                objStartInfo.UseShellExecute = False
                objStartInfo.RedirectStandardError = True
                Using objProcess As Process = Process.Start(objStartInfo)
                    Dim strErrors As String = objProcess.StandardError.ReadToEnd()
                    objProcess.WaitForExit()
                    If objProcess.ExitCode <> 0 OrElse Not File.Exists(strPdfFile) Then
                        ErrorString = "wkhtmltopdf exited with code " & objProcess.ExitCode & ": " & strErrors
                        Return ""
                    End If
                End Using
                If Not blnWriteToResponse Then Return strPdfFile
                Dim objResponse As HttpResponse = HttpContext.Current.Response
                objResponse.Clear()
                objResponse.BinaryWrite(File.ReadAllBytes(strPdfFile))
                objResponse.Flush()
                objResponse.SuppressContent = True
                Return ""
            Catch ex As Exception
                ErrorString = ex.Message
                Return ""
            Finally
                If Not DebugMode Then
                    File.Delete(strHtmlFile)
                    If blnWriteToResponse Then File.Delete(strPdfFile)
                End If
            End Try
        End Function
    End Class
End Namespace
