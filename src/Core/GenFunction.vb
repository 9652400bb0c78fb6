Imports System.IO
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports Datamate.Mediware.CAS.Domain

Namespace Datamate.Mediware.CAS.Core
    Public Class GenFunction

        ' The HMAC-SHA256 of the message under the key: lower-case hex when blnHex, else Base64.
        Public Function GetHMACSHA256(ByVal strMessage As String, ByVal strKey As String, ByVal blnHex As Boolean) As String
            Using objHmac As New HMACSHA256(Encoding.UTF8.GetBytes(strKey))
                Dim bytHash As Byte() = objHmac.ComputeHash(Encoding.UTF8.GetBytes(strMessage))
                If blnHex Then Return BitConverter.ToString(bytHash).Replace("-", "").ToLowerInvariant()
                Return Convert.ToBase64String(bytHash)
            End Using
        End Function

        ' Appends a dated line to App_Data/ErrorLog.txt under the site's root.
        Public Sub AddToLogFile(ByVal strMessage As String, ByVal ex As Exception, ByVal strFormName As String, ByVal strUserName As String)
            Dim strLine As String = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & strMessage
            If Not ex Is Nothing Then strLine &= vbCrLf & ex.ToString()
            Dim strFolder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
            Directory.CreateDirectory(strFolder)
            File.AppendAllText(Path.Combine(strFolder, "ErrorLog.txt"), strLine & vbCrLf)
        End Sub

        ' Ends the request when the session holds no signed-in user.
        Public Sub CheckSession()
            Dim objContext As HttpContext = HttpContext.Current
            If Convert.ToString(objContext.Session("UserName")) = "" Then
                objContext.Response.Write("Your session has expired. Please sign in again.")
                ' Under Mono an abort caught in the page's Page_Load is at times not raised again,
                ' and the page's markup would follow the answer.
                objContext.Response.Flush()
                objContext.Response.SuppressContent = True
                objContext.Response.End()
            End If
        End Sub

        ' Fills the template's hospital placeholders from the hospital the site serves.
        Public Sub HospitalInformation(ByRef strHtml As String, ByVal strBranchCode As String)
            Dim objHospitalBLL As New HospitalBLL
            Dim objHospitalDto As HospitalDto = objHospitalBLL.Retrieve(New Criteria)(0)
            strHtml = strHtml.Replace("[HospitalName]", objHospitalDto.HospitalName)
            strHtml = strHtml.Replace("[HospitalAddress]", objHospitalDto.HospitalAddress)
            strHtml = strHtml.Replace("[HospitalPhone]", objHospitalDto.HospitalPhone)
        End Sub

        ' A database date value into dtDate; DBNull leaves it as it is.
        Public Sub ConvertToDate(ByVal objValue As Object, ByRef dtDate As DateTime, ByVal strFormat As String)
            If Not IsDBNull(objValue) Then dtDate = Convert.ToDateTime(objValue)
        End Sub

        Public Function GetDateString(ByVal objValue As Object, ByVal strFormat As String) As String
            If IsDBNull(objValue) Then Return ""
            Return Convert.ToDateTime(objValue).ToString(strFormat, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
