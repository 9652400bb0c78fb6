' Stand-in for the maker's HTML-to-PDF library, which no registry serves: it has only the members
' the receipt page calls and hands the conversion to wkhtmltopdf.
Imports System.IO
Imports System.Web

Namespace Datamate.Mediware.PdfGenerator
    Public Class PDFGenerator
        Public Property SourceHtmlString As String = ""
        Public Property ErrorString As String = ""
        Public Property DebugMode As Boolean

        ' The page passes True: the PDF alone becomes the current response's body. On failure
        ' ErrorString is set and nothing is written.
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
                File.Delete(strHtmlFile)
                File.Delete(strPdfFile)
            End Try
        End Function
    End Class
End Namespace
