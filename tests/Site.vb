Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Text

' Requests the receipt page through the site that ./site.sh test starts.
Module Site
    ''' <summary>
    ''' Both values come from the environment. When unset they are Nothing, and LogLines then finds
    ''' no file.
    ''' </summary>
    ReadOnly PageUrl As String = Environment.GetEnvironmentVariable("SITE_URL")
    Public ReadOnly LogFile As String = Environment.GetEnvironmentVariable("SITE_LOG")

    ' An API caller's URL: Session is the hex HMAC-SHA256 of billno, slno and HoCode under the API key.
    Function ApiUrl(slno As String, billno As String, Optional hoCode As String = "HO01", Optional signature As String = Nothing) As String
        ' The message is billno, slno and HoCode joined without separators, e.g. "" & "1" & "HO01"
        ' gives "1HO01". Its lower-case hex matches GenFunction.GetHMACSHA256 with blnHex True.
        If signature Is Nothing Then
            Using hmac As New HMACSHA256(Encoding.UTF8.GetBytes("ElAPISession"))
                signature = BitConverter.ToString(hmac.ComputeHash(Encoding.UTF8.GetBytes(billno & slno & hoCode))).Replace("-", "").ToLowerInvariant()
            End Using
        End If
        ' Values go into the query string without URL encoding.
        Return PageUrl & "?ReqType=IPReceiptAPI&slno=" & slno & "&billno=" & billno & "&HoCode=" & hoCode & "&Session=" & signature
    End Function

    Function PrintUrl(slno As String, billno As String) As String
        Return PageUrl & "?slno=" & slno & "&billno=" & billno
    End Function

    Function NewClient() As HttpClient
        ' Each client has its own cookie container, so a session lasts only as long as that
        ' client.
        Return New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    End Function

    Function GetResponse(client As HttpClient, url As String) As HttpResponseMessage
        Dim response = client.GetAsync(url).Result
        ' Buffering the body lets callers read it after the response is returned, as well as its
        ' headers.
        response.Content.LoadIntoBufferAsync().Wait()
        Return response
    End Function

    Function GetText(client As HttpClient, url As String) As String
        Return GetResponse(client, url).Content.ReadAsStringAsync().Result
    End Function

    ' The PDF's text as pdftotext -layout reads it, runs of spaces made one.
    Function GetPdfText(client As HttpClient, url As String) As String
        Dim response = GetResponse(client, url)
        Assert.Equal("application/pdf", response.Content.Headers.ContentType.MediaType)
        Dim pdf = response.Content.ReadAsByteArrayAsync().Result
        ' TrimEnd lets a line break after the closing %%EOF marker still pass.
        Assert.EndsWith("%%EOF", Encoding.ASCII.GetString(pdf).TrimEnd())
        Dim pdfFile = Path.GetTempFileName()
        File.WriteAllBytes(pdfFile, pdf)
        ' With "-" as its output, pdftotext writes to standard output. That output is read to the
        ' end before waiting, so a full pipe cannot stall the process.
        Dim start As New ProcessStartInfo("pdftotext", "-layout """ & pdfFile & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using process = System.Diagnostics.Process.Start(start)
            Dim text = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            File.Delete(pdfFile)
            Assert.Equal(0, process.ExitCode)
            ' Collapsing runs of spaces makes a layout line such as "Total      45.00" compare as
            ' "Total 45.00".
            Return Regex.Replace(text, " {2,}", " ")
        End Using
    End Function

    Function ApiPdfText(slno As String, Optional billno As String = "") As String
        Using client = NewClient()
            Return GetPdfText(client, ApiUrl(slno, billno))
        End Using
    End Function

    Function LogLines() As String()
        ' A missing log reads as no lines, so counts start at zero.
        Return If(File.Exists(LogFile), File.ReadAllLines(LogFile), New String() {})
    End Function
End Module
