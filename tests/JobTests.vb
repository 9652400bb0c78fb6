Imports System.Xml.Linq

' One test a job.
Public Class JobTests

    <Fact>
    Public Sub SignedInUserPrintsReceipt()
        ' One cookie container serves both requests, so the print request for receipt 3 carries
        ' the session that the API call for receipt 1 left behind.
        Using client = NewClient()
            GetPdfText(client, ApiUrl("1", "B0001"))
            Dim text = GetPdfText(client, PrintUrl("3", "B0001"))
            Assert.Contains("Receipt No: IPR0003", text)
            Assert.Contains("Prepared By: Portal User", text)
        End Using
    End Sub

    <Fact>
    Public Sub ApiPrintsReceiptWithEveryPlaceholderFilled()
        ' The final check that no "[" is left catches any template placeholder that was not
        ' replaced.
        Dim text = ApiPdfText("1", "B0001")
        Assert.Contains("City Care Hospital", text)
        Assert.Contains("Patient: Mr.Ramesh Kumar Age/Sex: 45Y/M Patient No: P0001", text)
        Assert.Contains("Receipt No: IPR0001 Receipt Date: 25/11/2026 Time: 25/11/2026 02:30:00 PM", text)
        Assert.Contains("IP No: IP0001 Contact: 9845012345 PAN: ABCDE1234F", text)
        Assert.Contains("Address: 12, MG Road, Indiranagar, Bengaluru 560038 Doctor: Dr.Suresh Rao", text)
        Assert.Contains("Counter: IP Counter 1 Prepared By: Portal User User: anita", text)
        Assert.Contains("Remarks: Pharmacy balance", text)
        Assert.DoesNotContain("[", text)
    End Sub

    <Fact>
    Public Sub ApiRefusesWrongSignatureAndHoCodeWithoutPortalSettings()
        ' The log file keeps growing across tests, so counts are taken first and the asserts at
        ' the end compare the differences.
        Dim authFailures = LogLines().Count(Function(l) l.Contains("IPReceiptAPI: Authentication failed"))
        Dim unconfigured = LogLines().Count(Function(l) l.Contains("IPReceiptAPI: Portal User is not configured"))
        Using client = NewClient()
            Assert.StartsWith("Authentication failed", GetText(client, ApiUrl("1", "", signature:="0123abcd")))
            ' The signature was computed over HO01, so putting HO02 into the URL leaves it
            ' unmatched.
            Assert.StartsWith("Authentication failed", GetText(client, ApiUrl("1", "").Replace("HoCode=HO01", "HoCode=HO02")))
            ' This request is correctly signed for HO02 and passes authentication. HO02 has no
            ' portal settings, so the answer is an HTML 200 instead of a PDF, and one "not
            ' configured" line is logged.
            Dim response = GetResponse(client, ApiUrl("1", "", "HO02"))
            Assert.Equal("text/html", response.Content.Headers.ContentType.MediaType)
            Assert.Equal(200, CInt(response.StatusCode))
        End Using
        Assert.Equal(authFailures + 2, LogLines().Count(Function(l) l.Contains("IPReceiptAPI: Authentication failed")))
        Assert.Equal(unconfigured + 1, LogLines().Count(Function(l) l.Contains("IPReceiptAPI: Portal User is not configured")))
    End Sub

    <Fact>
    Public Sub NoReceiptWithoutSignedInUser()
        ' A request with no session must be stopped before PrintReceipt logs anything, so this
        ' count must stay unchanged.
        Dim printAttempts = LogLines().Count(Function(l) l.Contains("Method : PrintReceipt"))
        Using client = NewClient()
            Dim response = GetResponse(client, PrintUrl("1", ""))
            Assert.Equal("text/html", response.Content.Headers.ContentType.MediaType)
            Assert.Equal("Your session has expired. Please sign in again.", response.Content.ReadAsStringAsync().Result)
        End Using
        Assert.Equal(printAttempts, LogLines().Count(Function(l) l.Contains("Method : PrintReceipt")))
    End Sub

    <Fact>
    Public Sub PageMarkupHoldsCloseButtonsScriptAndJQuery()
        Using client = NewClient()
            Dim html = GetText(client, ApiUrl("1", "", signature:="x") & "&Page=PendingAppr")
            ' Text may come before the markup, so parsing starts at the first "<html".
            Dim page = XDocument.Parse(html.Substring(html.IndexOf("<html")))
            Dim ids = page.Descendants().Select(Function(e) CStr(e.Attribute("id"))).ToList()
            ' Every id in the page must be one of these six. The page may lack some of them but
            ' may not add others.
            Assert.Superset(New HashSet(Of String) From {"Head1", "spTitle", "imgbtnclose", "btnDialogClose", "PrintAreaDiv", "form1"}, New HashSet(Of String)(ids.Where(Function(i) i IsNot Nothing)))
            Assert.Contains("if ('PendingAppr' == ""PendingAppr"") {", html)
            Assert.Contains("window.parent.$('#MedApprovalDiv').slideUp();", html)
            Assert.Contains("$('body').on('click', '#imgbtnclose,#btnDialogClose'", html)
            ' The jQuery file is resolved against the page URL, one folder up.
            Dim jquery = GetText(client, New Uri(New Uri(ApiUrl("1", "")), "../jqueryui/js/jquery-1.9.0.js").ToString())
            Assert.Contains("jQuery JavaScript Library v1.9", jquery)
        End Using
    End Sub
End Class
