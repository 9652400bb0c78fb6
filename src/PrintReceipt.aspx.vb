Imports System.IO
Imports System.Globalization
Imports System.Web.UI.WebControls
Imports Datamate.Mediware.CAS.Core
Imports Datamate.Mediware.CAS.Domain
Imports Datamate.Mediware.PdfGenerator

Public Class IP_PrintReceipt
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents spTitle As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PrintAreaDiv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Number of decimal places used for every amount printed on the receipt. It is read from the
    ''' first hospital record on each Page_Load, before PrintReceipt runs, so each FormatNumber call
    ''' below depends on that order.
    ''' </summary>
    Dim decimalCount As Integer

    ''' <summary>
    ''' Runs on every request. It first loads the hospital decimal setting. On the first request it
    ''' then checks the caller in one of two ways and builds the receipt for the "slno" and "billno"
    ''' query values. Any exception is logged, and the response stays as far as it had got.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Dim objHospitalDto As New HospitalDto
            Dim objHospitalBLL As New HospitalBLL
            Dim objCriteria As New Criteria
            ' Takes the first hospital row returned for an empty Criteria. If none comes back, the
            ' index throws, and the Catch below logs it, so no receipt is produced.
            objHospitalDto = objHospitalBLL.Retrieve(objCriteria)(0)
            decimalCount = objHospitalDto.HospitalDecimal
            ' Postbacks skip printing and only reach the session check after this block.
            If Not IsPostBack Then
                ' "IPReceiptAPI" requests carry their own signature and get their session values
                ' from the portal settings. Every other request must already have a logged-in
                ' session.
                If Request("ReqType") = "IPReceiptAPI" Then
                    Dim objGen As GenFunction = New GenFunction
                    ' The signature is an HMAC-SHA256 of billno, slno and HoCode joined in that
                    ' exact order with no separator, using the fixed key string, and it must equal
                    ' the "Session" query value. Changing the order or the parameters breaks every
                    ' caller. If any of these query values is absent, Request returns Nothing and
                    ' ToString throws, which ends in the outer Catch.
                    If objGen.GetHMACSHA256(Request("billno").ToString + Request("slno").ToString + Request("HoCode").ToString, "ElAPISession", True) = Request("Session").ToString Then
                        Dim dt As DataTable
                        Dim objPortalUserBLL As New PortalUserBLL
                        ' The portal settings for the hospital code in the request supply the user
                        ' that this request acts as.
                        dt = objPortalUserBLL.GetPortalSettings(Request("HoCode"))
                        If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
                            ' These session values must be set before PrintReceipt, which prints
                            ' Session("UserName") into the "[prepby]" placeholder.
                            Session("HoCode") = Request("HoCode")
                            Session("UserName") = dt.Rows(0)("USC_NAME") & ""
                            Session("UserCode") = dt.Rows(0)("PSC_DEFPORTALUSCODE") & ""
                        Else
                            ' With no portal user configured, the request is only logged and ends
                            ' with an empty response; nothing tells the caller why.
                            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ", IPReceiptAPI: Portal User is not configured in portal settings", Nothing, "", "")
                            Exit Sub
                        End If
                    Else
                        ' The caller sees this plain text, and the mismatch is logged.
                        ' PrintReceipt is never reached.
                        Response.Write("Authentication failed")
                        objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ", IPReceiptAPI: Authentication failed. Invalid Session ", Nothing, "", "")
                        Exit Sub
                    End If
                    ' Reached only after a good signature and a configured portal user, because
                    ' both failure branches exit first.
                    PrintReceipt(Request("slno"), Request("billno"))
                Else
                    Dim objGen As GenFunction = New GenFunction
                    ' CheckSession runs here before printing, so this path relies on whatever
                    ' session handling that method applies.
                    objGen.CheckSession()
                    PrintReceipt(Request("slno"), Request("billno"))
                End If

            End If
            Dim objFunc As New GenFunction
            ' This runs on postbacks and after the receipt has been written on first requests.
            ' Requests that left early through Exit Sub skip it.
            objFunc.CheckSession()

        Catch ex As Exception
            Dim objFunc As New GenFunction
            ' The log entry records the method name, the message and the raw URL, so a failing
            ' receipt can be traced back to its query string.
            objFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & _
                                System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills an HTML template with one receipt row, shows it in PrintAreaDiv and streams it as an
    ''' inline PDF. It reads from the template, from ReceiptEntryBLL.SearchResult(slno), from the
    ''' session user name and from decimalCount. Every placeholder that any branch can leave in
    ''' place is replaced, even if only with an empty string. If any step throws, the error is
    ''' logged and a short failure text is written.
    ''' </summary>
    Private Sub PrintReceipt(ByVal slno As String, ByVal billno As String)
        Dim htmlcontent As String = ""

        Dim objGen As GenFunction
        Dim objRegistrationBLL As RegistrationBLL
        objGen = New GenFunction
        Dim strAgeGender As String = ""
        Dim pancard As String = ""

        objRegistrationBLL = New RegistrationBLL
        Try
            ' The title span is cleared first, so no earlier text appears above the receipt.
            spTitle.InnerText = ""
            ' The template is the file Html\PrintReceiptEntry.htm under the application root.
            ' Placeholders in square brackets are found in it by exact, case-sensitive text match.
            Dim strHtmlSourceFilesPath As String = Server.MapPath("~") & "\Html" & "\"
            Dim objFileInfo As FileInfo = New FileInfo(strHtmlSourceFilesPath & "PrintReceiptEntry.htm")
            Dim strReader As StreamReader = objFileInfo.OpenText()
            ' The whole template is HTML-decoded once. Placeholders that were stored as entities
            ' therefore become plain text that the Replace calls below can match.
            htmlcontent = Server.HtmlDecode(strReader.ReadToEnd())
            strReader.Close()
            ' The template is passed to HospitalInformation before any receipt field is
            ' substituted.
            objGen.HospitalInformation(htmlcontent, "")
            Dim objreceipt As New ReceiptEntryBLL
            Dim dtreceipt As DataTable
            ' Every later read uses Rows(0). An empty result throws an index error, and the Catch
            ' turns it into the "Receipt could not be printed" message.
            dtreceipt = objreceipt.SearchResult(slno)
            Dim blnIsUppercase As Boolean = False
            ' This marker in the template switches the address, the patient name, the age and
            ' gender, and the doctor to upper case. Without it, names use proper case and the
            ' address keeps its stored case.
            If htmlcontent.Contains("<!--[Uppercase=Y]-->") Then
                blnIsUppercase = True
            End If

            ' The four local address lines are joined in order with no separator. For example, "12
            ' Main St" and "Northtown" give "12 Main StNorthtown", so any spacing has to be stored
            ' in the data itself.
            Dim Address As String = ""
            If Not dtreceipt.Rows(0)("PTC_LOADD1").ToString() = "" Then
                Address = dtreceipt.Rows(0)("PTC_LOADD1").ToString()
            End If

            If Not dtreceipt.Rows(0)("PTC_LOADD2").ToString() = "" Then
                Address += dtreceipt.Rows(0)("PTC_LOADD2").ToString()
            End If

            If Not dtreceipt.Rows(0)("PTC_LOADD3").ToString() = "" Then
                Address += dtreceipt.Rows(0)("PTC_LOADD3").ToString()
            End If

            If Not dtreceipt.Rows(0)("PTC_LOADD4").ToString() = "" Then
                Address += dtreceipt.Rows(0)("PTC_LOADD4").ToString()
            End If
            If blnIsUppercase Then
                Address = StrConv(Address, VbStrConv.Uppercase)
            End If

            Dim ReceiptDateTime As DateTime
            ' Receipt and bill dates are parsed by ConvertToDate into DateTime values. They are
            ' formatted again below for the date-only and date-and-time placeholders.
            objGen.ConvertToDate(dtreceipt.Rows(0)("IRD_DATE"), ReceiptDateTime, "dd/MM/yyyy hh:mm:ss tt")
            Dim BillDateTime As DateTime
            objGen.ConvertToDate(dtreceipt.Rows(0)("DMD_DATE"), BillDateTime, "dd/MM/yyyy hh:mm:ss tt")
            ' The heading is chosen in priority order. Type "A" rows become advance refunds. Other
            ' rows with a nonzero balance, refund cheque or refund card amount become IP refunds.
            ' All remaining rows are receipts. The first two cases also rewrite any literal "IP
            ' Receipt Voucher" text in the template.
            If dtreceipt.Rows(0)("Dmc_Type").ToString() = "A" Then
                htmlcontent = htmlcontent.Replace("IP Receipt Voucher", "Advance Refund Voucher")
                htmlcontent = htmlcontent.Replace("[VOUCHERHEAD]", "Advance Refund Voucher")
            ElseIf dtreceipt.Rows(0)("IRN_BALANCE") <> 0 Or dtreceipt.Rows(0)("IRN_REFCHEQ") <> 0 Or dtreceipt.Rows(0)("IRN_REFCARD") <> 0 Then
                htmlcontent = htmlcontent.Replace("IP Receipt Voucher", "IP Refund Voucher")
                htmlcontent = htmlcontent.Replace("[VOUCHERHEAD]", "IP Refund Voucher")
            Else
                htmlcontent = htmlcontent.Replace("[VOUCHERHEAD]", "IP Receipt Voucher")

            End If
            If blnIsUppercase Then
                ' When the template has its own "[AgeGender]" slot, age and sex go there.
                ' Otherwise they are appended to the name.
                If htmlcontent.Contains("[AgeGender]") Then
                    ' All dots are removed from the salutation and one dot is added before the
                    ' name. For example, "Mr." and "john smith" become "MR.JOHN SMITH" in upper
                    ' case mode.
                    htmlcontent = htmlcontent.Replace("[PatientName]", _
                                                      StrConv(dtreceipt.Rows(0)("SAC_ALIAS").ToString.Replace(".", "") & "." + dtreceipt.Rows(0)("PTC_PTNAME").ToString(), VbStrConv.Uppercase))
                    strAgeGender = dtreceipt.Rows(0)("PTC_AGE").ToString() & "/" & dtreceipt.Rows(0)("PTC_SEX").ToString()
                    htmlcontent = htmlcontent.Replace("[AgeGender]", StrConv(strAgeGender, VbStrConv.Uppercase))
                Else
                    ' Without an age-gender slot this produces a single string such as "MR.JOHN
                    ' SMITH/45/M". The age is inserted without case conversion.
                    htmlcontent = htmlcontent.Replace("[PatientName]", _
                                                      StrConv(dtreceipt.Rows(0)("SAC_ALIAS").ToString.Replace(".", "") & "." + dtreceipt.Rows(0)("PTC_PTNAME").ToString(), VbStrConv.Uppercase) & "/" & dtreceipt.Rows(0)("PTC_AGE").ToString() & "/" & StrConv(dtreceipt.Rows(0)("PTC_SEX").ToString(), VbStrConv.Uppercase))
                End If
            Else
                If htmlcontent.Contains("[AgeGender]") Then
                    ' In proper case mode the salutation keeps its stored case and only the name
                    ' is converted. For example, "Mr." and "JOHN SMITH" give "Mr.John Smith".
                    htmlcontent = htmlcontent.Replace("[PatientName]", dtreceipt.Rows(0)("SAC_ALIAS").ToString.Replace(".", "") & "." & StrConv(dtreceipt.Rows(0)("PTC_PTNAME").ToString(), VbStrConv.ProperCase))
                    strAgeGender = dtreceipt.Rows(0)("PTC_AGE").ToString() & "/" & dtreceipt.Rows(0)("PTC_SEX").ToString()
                    htmlcontent = htmlcontent.Replace("[AgeGender]", strAgeGender)
                Else
                    ' Produces a combined value such as "Mr.John Smith/45/M", with age and sex
                    ' exactly as stored.
                    htmlcontent = htmlcontent.Replace("[PatientName]", dtreceipt.Rows(0)("SAC_ALIAS").ToString.Replace(".", "") & "." & StrConv(dtreceipt.Rows(0)("PTC_PTNAME").ToString(), VbStrConv.ProperCase) & "/" & dtreceipt.Rows(0)("PTC_AGE").ToString() & "/" & dtreceipt.Rows(0)("PTC_SEX").ToString())
                End If
            End If

            htmlcontent = htmlcontent.Replace("[PatientNumber]", dtreceipt.Rows(0)("PT_NO").ToString())

            ' Dates are formatted with the invariant culture, so the slashes and the AM/PM marker
            ' stay the same whatever the server culture. "[Date]" cannot match inside "[DateTime]"
            ' because of its closing bracket, so the order of these two calls does not matter.
            htmlcontent = htmlcontent.Replace("[Date]", ReceiptDateTime.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
            htmlcontent = htmlcontent.Replace("[DateTime]", ReceiptDateTime.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))

            htmlcontent = htmlcontent.Replace("[Receiptno]", dtreceipt.Rows(0)("IR_NO").ToString())
            htmlcontent = htmlcontent.Replace("[BillDate]", BillDateTime.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
            htmlcontent = htmlcontent.Replace("[BillDateTime]", BillDateTime.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
            ' A blank or all-space bill number falls back to the bill number on the receipt row. A
            ' billno of Nothing would throw on Trim and end in the Catch.
            If billno.Trim = "" Then
                htmlcontent = htmlcontent.Replace("[Billno]", dtreceipt.Rows(0)("dm_no").ToString())
            Else
                htmlcontent = htmlcontent.Replace("[Billno]", billno)
            End If
            htmlcontent = htmlcontent.Replace("[CounterName]", dtreceipt.Rows(0)("cnname").ToString())
            htmlcontent = htmlcontent.Replace("[Address]", Address)
            ' On the signed path this is the portal user placed in the session by Page_Load. On
            ' the other path it is the user already logged in.
            htmlcontent = htmlcontent.Replace("[prepby]", Session("UserName").ToString())
            htmlcontent = htmlcontent.Replace("[ipno]", dtreceipt.Rows(0)("IP_NO").ToString())
            htmlcontent = htmlcontent.Replace("[contactno]", dtreceipt.Rows(0)("PTC_MOBILE").ToString())
            ' The PAN lookup is a separate query and runs only when the template asks for it.
            If htmlcontent.Contains("[PANCARD]") Then
                pancard = objRegistrationBLL.GetPANCardDetails(dtreceipt.Rows(0)("PT_NO").ToString())
                htmlcontent = htmlcontent.Replace("[PANCARD]", pancard)
            End If
            ' Upper case mode converts the whole string, so the prefix prints as "DR.". Proper
            ' case mode keeps the prefix as "Dr." and converts only the name.
            If blnIsUppercase Then
                htmlcontent = htmlcontent.Replace("[doctor]", StrConv("Dr." & dtreceipt.Rows(0)("DOC_NAME").ToString(), VbStrConv.Uppercase))
            Else
                htmlcontent = htmlcontent.Replace("[doctor]", "Dr." + StrConv(dtreceipt.Rows(0)("DOC_NAME").ToString(), VbStrConv.ProperCase))
            End If
            htmlcontent = htmlcontent.Replace("[Remarks]", dtreceipt.Rows(0)("IRC_DESC").ToString())
            htmlcontent = htmlcontent.Replace("[user]", dtreceipt.Rows(0)("usc_name").ToString())
            ' Running serial number for the four payment slots. It rises only when a slot is
            ' filled, so the printed serials stay consecutive. For example, with only a cheque and
            ' a card, the cheque row shows 1 and the card row shows 2.
            Dim incr As Integer = 1
            ' Slot 1 is the cash line. For types other than "A" it shows either a cash payment or
            ' a cash balance refund. For type "A" only the balance counts.
            If dtreceipt.Rows(0)("DMC_TYPE").ToString <> "A" Then
                If Convert.ToDouble(dtreceipt.Rows(0)("IRN_AMOUNT").ToString()) <> 0 Or Convert.ToDouble(dtreceipt.Rows(0)("IRN_BALANCE").ToString()) <> 0 Then
                    ' The integer serial is converted to text implicitly by the string Replace
                    ' overload.
                    htmlcontent = htmlcontent.Replace("[s1]", incr)
                    htmlcontent = htmlcontent.Replace("[PaymentMode1]", "Cash")
                    htmlcontent = htmlcontent.Replace("[No1]", "")
                    htmlcontent = htmlcontent.Replace("[Date1]", "")
                    htmlcontent = htmlcontent.Replace("[CardNM1]", "")
                    ' A nonzero payment amount takes precedence. For example, an amount of 0 and a
                    ' balance of 250 prints 250 formatted to decimalCount places.
                    If Convert.ToDouble(dtreceipt.Rows(0)("IRN_AMOUNT").ToString()) <> 0 Then
                        htmlcontent = htmlcontent.Replace("[Amount1]", FormatNumber(dtreceipt.Rows(0)("IRN_AMOUNT").ToString(), decimalCount))
                    Else
                        htmlcontent = htmlcontent.Replace("[Amount1]", FormatNumber(dtreceipt.Rows(0)("IRN_BALANCE").ToString(), decimalCount))
                    End If
                    incr = incr + 1
                Else
                    ' Every placeholder of an unused slot is replaced with an empty string, so no
                    ' bracketed tags are left in the output.
                    htmlcontent = htmlcontent.Replace("[s1]", "")
                    htmlcontent = htmlcontent.Replace("[PaymentMode1]", "")
                    htmlcontent = htmlcontent.Replace("[No1]", "")
                    htmlcontent = htmlcontent.Replace("[Date1]", "")
                    htmlcontent = htmlcontent.Replace("[CardNM1]", "")
                    htmlcontent = htmlcontent.Replace("[Amount1]", "")
                End If
            Else
                ' For type "A" rows, the cash line appears only for a nonzero balance, and it also
                ' shows the receipt date, which the other cash branch leaves blank.
                If Convert.ToDouble(dtreceipt.Rows(0)("IRN_BALANCE").ToString()) <> 0 Then
                    htmlcontent = htmlcontent.Replace("[s1]", incr)
                    htmlcontent = htmlcontent.Replace("[PaymentMode1]", "Cash")
                    htmlcontent = htmlcontent.Replace("[No1]", "")
                    htmlcontent = htmlcontent.Replace("[Date1]", ReceiptDateTime.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
                    htmlcontent = htmlcontent.Replace("[CardNM1]", "")
                    htmlcontent = htmlcontent.Replace("[Amount1]", FormatNumber(dtreceipt.Rows(0)("IRN_BALANCE").ToString(), decimalCount))
                    incr = incr + 1
                Else
                    htmlcontent = htmlcontent.Replace("[s1]", "")
                    htmlcontent = htmlcontent.Replace("[PaymentMode1]", "")
                    htmlcontent = htmlcontent.Replace("[No1]", "")
                    htmlcontent = htmlcontent.Replace("[Date1]", "")
                    htmlcontent = htmlcontent.Replace("[CardNM1]", "")
                    htmlcontent = htmlcontent.Replace("[Amount1]", "")
                End If

            End If

            ' Slot 2 is the cheque line and appears when either a cheque payment or a cheque
            ' refund is nonzero.
            If Convert.ToDouble(dtreceipt.Rows(0)("IRN_CHEQUE").ToString()) <> 0 Or Convert.ToDouble(dtreceipt.Rows(0)("IRN_REFCHEQ").ToString()) <> 0 Then
                htmlcontent = htmlcontent.Replace("[s2]", incr)
                htmlcontent = htmlcontent.Replace("[PaymentMode2]", "Cheque")
                ' A refund cheque takes precedence over a payment cheque, so a row with both
                ' nonzero shows only the refund details and amount. The total below still adds
                ' both.
                If Convert.ToDouble(dtreceipt.Rows(0)("IRN_REFCHEQ").ToString()) <> 0 Then
                    ' The refund cheque date is printed as the stored value's plain string form,
                    ' not reformatted to dd/MM/yyyy as the payment cheque date is. A DBNull value
                    ' here makes CStr throw.
                    Dim chequeDate1 As String = CStr(dtreceipt.Rows(0)("IRD_REFCHQDT"))
                    htmlcontent = htmlcontent.Replace("[No2]", dtreceipt.Rows(0)("IRC_REFCHQNO").ToString())
                    htmlcontent = htmlcontent.Replace("[Date2]", chequeDate1)
                    htmlcontent = htmlcontent.Replace("[Amount2]", FormatNumber(dtreceipt.Rows(0)("IRN_REFCHEQ").ToString(), decimalCount))
                    htmlcontent = htmlcontent.Replace("[CardNM2]", dtreceipt.Rows(0)("IRC_REFBANK").ToString())
                Else
                    ' GetDateString formats the payment cheque date with the given pattern.
                    Dim chequeDate As String = objGen.GetDateString(dtreceipt.Rows(0)("IRD_CHQDATE"), "dd/MM/yyyy")
                    htmlcontent = htmlcontent.Replace("[No2]", dtreceipt.Rows(0)("IRC_CHQNO").ToString())
                    htmlcontent = htmlcontent.Replace("[Date2]", chequeDate)
                    htmlcontent = htmlcontent.Replace("[Amount2]", FormatNumber(dtreceipt.Rows(0)("IRN_CHEQUE").ToString(), decimalCount))
                    htmlcontent = htmlcontent.Replace("[CardNM2]", dtreceipt.Rows(0)("IRC_BANK").ToString())
                End If
                incr = incr + 1
            Else
                htmlcontent = htmlcontent.Replace("[s2]", "")
                htmlcontent = htmlcontent.Replace("[PaymentMode2]", "")
                htmlcontent = htmlcontent.Replace("[No2]", "")
                htmlcontent = htmlcontent.Replace("[Date2]", "")
                htmlcontent = htmlcontent.Replace("[CardNM2]", "")
                htmlcontent = htmlcontent.Replace("[Amount2]", "")
            End If
            ' Slot 3 is the card line. As with cheques, the refund details take precedence when
            ' the refund amount is nonzero.
            If Convert.ToDouble(dtreceipt.Rows(0)("IRN_CARD").ToString()) <> 0 Or Convert.ToDouble(dtreceipt.Rows(0)("IRN_REFCARD").ToString()) <> 0 Then
                htmlcontent = htmlcontent.Replace("[s3]", incr)
                htmlcontent = htmlcontent.Replace("[PaymentMode3]", "Card")
                If Convert.ToDouble(dtreceipt.Rows(0)("IRN_REFCARD").ToString()) <> 0 Then
                    ' The refund expiry date goes through Convert.ToDateTime with no DBNull check.
                    ' The payment branch below checks IsDBNull first and prints a blank date
                    ' instead.
                    Dim CardDate As Date = Convert.ToDateTime(dtreceipt.Rows(0)("IRD_REFCARDEXPDT"))
                    htmlcontent = htmlcontent.Replace("[Date3]", CardDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
                    htmlcontent = htmlcontent.Replace("[Amount3]", FormatNumber(dtreceipt.Rows(0)("IRN_REFCARD").ToString(), decimalCount))
                    htmlcontent = htmlcontent.Replace("[No3]", dtreceipt.Rows(0)("IRC_REFCARDNO").ToString())
                    htmlcontent = htmlcontent.Replace("[CardNM3]", dtreceipt.Rows(0)("IRC_REFCARDNAME").ToString())

                Else
                    If Not IsDBNull(dtreceipt.Rows(0)("IRD_CARDEXPDT")) Then
                        Dim CardDate As String = objGen.GetDateString(dtreceipt.Rows(0)("IRD_CARDEXPDT"), "dd/MM/yyyy")
                        htmlcontent = htmlcontent.Replace("[Date3]", CardDate)
                    Else
                        htmlcontent = htmlcontent.Replace("[Date3]", "")
                    End If
                    htmlcontent = htmlcontent.Replace("[Amount3]", FormatNumber(dtreceipt.Rows(0)("IRN_CARD").ToString(), decimalCount))
                    htmlcontent = htmlcontent.Replace("[No3]", dtreceipt.Rows(0)("IRC_CARDNO").ToString())
                    htmlcontent = htmlcontent.Replace("[CardNM3]", dtreceipt.Rows(0)("IRC_CARDNAME").ToString())
                End If
                incr = incr + 1
            Else
                htmlcontent = htmlcontent.Replace("[s3]", "")
                htmlcontent = htmlcontent.Replace("[PaymentMode3]", "")
                htmlcontent = htmlcontent.Replace("[No3]", "")
                htmlcontent = htmlcontent.Replace("[Date3]", "")
                htmlcontent = htmlcontent.Replace("[CardNM3]", "")
                htmlcontent = htmlcontent.Replace("[Amount3]", "")
            End If
            ' Slot 4 is the bank transfer line. It has no refund variant.
            If Convert.ToDouble(dtreceipt.Rows(0)("IRN_NEFT").ToString()) <> 0 Then
                Dim NeftDate As String = objGen.GetDateString(dtreceipt.Rows(0)("IRD_NEFTDATE"), "dd/MM/yyyy")
                htmlcontent = htmlcontent.Replace("[s4]", incr)
                htmlcontent = htmlcontent.Replace("[PaymentMode4]", "Bank Transfer")
                htmlcontent = htmlcontent.Replace("[No4]", dtreceipt.Rows(0)("IRC_NEFTREFNO").ToString())
                htmlcontent = htmlcontent.Replace("[Date4]", NeftDate)
                htmlcontent = htmlcontent.Replace("[CardNM4]", dtreceipt.Rows(0)("IRC_NEFTBANK").ToString())
                htmlcontent = htmlcontent.Replace("[Amount4]", FormatNumber(dtreceipt.Rows(0)("IRN_NEFT").ToString(), decimalCount))
                incr = incr + 1
            Else
                htmlcontent = htmlcontent.Replace("[s4]", "")
                htmlcontent = htmlcontent.Replace("[PaymentMode4]", "")
                htmlcontent = htmlcontent.Replace("[No4]", "")
                htmlcontent = htmlcontent.Replace("[Date4]", "")
                htmlcontent = htmlcontent.Replace("[CardNM4]", "")
                htmlcontent = htmlcontent.Replace("[Amount4]", "")
            End If
            ' The total adds all seven payment and refund columns. For example, cash 1000 plus
            ' card 500 gives 1500. A payment and a refund of the same kind on one row are both
            ' counted. Any column that cannot be converted to a number throws here.
            Dim totalamount As Double = Convert.ToDouble(dtreceipt.Rows(0)("IRN_AMOUNT").ToString()) + Convert.ToDouble(dtreceipt.Rows(0)("IRN_CHEQUE").ToString()) + Convert.ToDouble(dtreceipt.Rows(0)("IRN_CARD").ToString()) + Convert.ToDouble(dtreceipt.Rows(0)("IRN_NEFT").ToString()) + Convert.ToDouble(dtreceipt.Rows(0)("IRN_BALANCE").ToString()) + Convert.ToDouble(dtreceipt.Rows(0)("IRN_REFCHEQ").ToString()) + Convert.ToDouble(dtreceipt.Rows(0)("IRN_REFCARD").ToString())
            ' With decimalCount = 2 under a culture that groups with commas, 1500 prints as
            ' "1,500.00".
            htmlcontent = htmlcontent.Replace("[TotalAmount]", FormatNumber(Convert.ToDecimal(totalamount), decimalCount))
            ' GetInWords takes a Long, so the Decimal total is implicitly rounded to a whole
            ' number before it is spelled out. For example, 1500.75 is spelled as 1501.
            htmlcontent = htmlcontent.Replace("[Cash In Words]", GetInWords(Convert.ToDecimal(totalamount)))
            ' The discount is printed on its own and is not part of the total above.
            htmlcontent = htmlcontent.Replace("[Discount]", FormatNumber(dtreceipt.Rows(0)("IRN_DISCOUNT").ToString(), decimalCount))
            htmlcontent = htmlcontent.Replace("[PrintDate]", System.DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))
            ' The filled HTML is also placed in the page's print area. The same string is then
            ' passed to the PDF generator.
            PrintAreaDiv.InnerHtml = htmlcontent
            Dim objPdfGenerator As New PDFGenerator
            objPdfGenerator.SourceHtmlString = htmlcontent
            ' The file name carries a timestamp down to the second (day, month, two-digit year,
            ' 24-hour time), so two downloads in different seconds get different names.
            Dim fileName As String = "IPRECIEPT_" & System.DateTime.Now.ToString("dd_MM_yy_HH_mm_ss") & ".pdf"
            Response.ContentType = "application/pdf"
            ' "inline" asks the browser to display the PDF rather than save it.
            Response.AddHeader("content-disposition", "inline;filename=" & fileName)
            Response.Write(objPdfGenerator.GeneratePdfDocument(True))
            ' ErrorString is checked only after the output has been written. A generator error
            ' therefore does not stop the response; it logs both the error text and the full HTML
            ' so the failing template can be reproduced.
            If Not objPdfGenerator.ErrorString = "" Then
                objGen.AddToLogFile("PrintReciept ; Method Name : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ", Exception Name: " & objPdfGenerator.ErrorString, Nothing, "", "")
                objGen.AddToLogFile("PrintReciept ; Method Name : " & System.Reflection.MethodBase.GetCurrentMethod().Name & ", Html Content: " & htmlcontent, Nothing, "", "")
            End If
            objPdfGenerator.DebugMode = False
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & _
                                System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' This text is written to whatever response has been built so far. The content type
            ' may already be PDF if the failure happened after it was set.
            Response.Write("Receipt could not be printed")
        End Try
    End Sub

    ''' <summary>
    ''' Spells a whole rupee amount in Indian grouping and returns, for example, "RUPEES Twelve
    ''' Thousand Three Hundred Forty Five Only " for 12345. It works on the decimal digit string and
    ''' chooses one fixed layout by digit count. Each layout reads two-digit groups for the crore,
    ''' lakh and thousand places, one digit for hundreds and two digits for the rest. Numbers longer
    ''' than 11 digits hand their leading digits to GetSubInWords.
    ''' </summary>
    Function GetInWords(ByVal num As Long) As String
        ' Any runtime error inside the function is skipped and execution continues with the next
        ' statement, so a bad digit group adds no words instead of raising an error.
        On Error Resume Next
        ' The TextBox is used only to hold the digit string. It is never added to the page.
        Dim nodecimal As New TextBox
        Dim TempNo As Long
        Dim TempWord As String

        ' Every result normally starts with this prefix, and each digit-count branch appends its
        ' words after it.
        TempWord = "RUPEES "
        nodecimal.Text = num.ToString
        ' Above 11 digits, everything except the last nine digits is spelled by GetSubInWords, and
        ' only the last nine digits are kept. TempWord is assigned rather than appended here, so
        ' the prefix is replaced by those leading words. The remaining nine digits then fall into
        ' the 9-digit branch below, where leading zeros give group values of 0 and add nothing.
        If Len(nodecimal.Text) > 11 Then
            TempWord = GetSubInWords(CLng(Mid(nodecimal.Text, 1, Len(nodecimal.Text) - 9)))
            nodecimal.Text = Mid(nodecimal.Text, Len(nodecimal.Text) - 9 + 1, 9)
        End If
        ' The 11-digit layout is positions 1-2 Billion, 3-4 Crores, 5-6 Lakhs, 7-8 Thousand, 9
        ' Hundred and 10-11 units. Only one length branch can match, because the digit string is
        ' not changed after the split above.
        If Len(nodecimal.Text) = 11 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 2))
            ' Two-digit groups of 20 or more are spelled as a tens word from GetTwenty plus a
            ' units word from GetTens. For example, 45 gives "Forty Five". When the units digit is
            ' 0, GetTens returns "", leaving a double space, as in "Twenty  Billion ". Values from
            ' 1 to 19 come straight from GetTens, and 0 adds nothing.
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Billion "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Billion "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 3, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Crores "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Crores "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 5, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakhs "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakhs "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 7, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            ' The hundreds place is a single digit, so it never reaches 20, and only the GetTens
            ' branch can apply.
            TempNo = CLng(Mid(nodecimal.Text, 9, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 10, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            ' Each layout closes with " Only ", giving results such as "RUPEES Five Hundred Only
            ' ".
            TempWord = TempWord + " Only "
        End If
        ' The 10-digit layout is position 1 Billion, 2-3 Crores, 4-5 Lakhs, 6-7 Thousand, 8
        ' Hundred and 9-10 units.
        If Len(nodecimal.Text) = 10 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Billion "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Billion "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 2, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Crores "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Crores "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 4, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakhs "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakhs "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 6, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 8, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 9, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If
        ' The 9-digit layout is positions 1-2 Crores, 3-4 Lakhs, 5-6 Thousand, 7 Hundred and 8-9
        ' units. For example, 456789012 gives "Forty Five Crores Sixty Seven Lakhs Eighty Nine
        ' Thousand Twelve Only ".
        If Len(nodecimal.Text) = 9 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Crores "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Crores "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 3, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakhs "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakhs "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 5, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 7, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 8, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If
        ' The 8-digit layout is position 1 Crores, 2-3 Lakh, 4-5 Thousand, 6 Hundred and 7-8
        ' units. This layout and the shorter ones label the lakh place "Lakh".
        If Len(nodecimal.Text) = 8 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Crores "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Crores "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 2, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakh "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakh "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 4, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 6, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 7, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If
        ' The 7-digit layout is positions 1-2 Lakh, 3-4 Thousand, 5 Hundred and 6-7 units. For
        ' example, 1234567 gives "RUPEES Twelve Lakh Thirty Four Thousand Five Hundred Sixty Seven
        ' Only ".
        If Len(nodecimal.Text) = 7 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakh "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakh "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 3, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 5, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 6, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If
        ' The 6-digit layout is position 1 Lakh, 2-3 Thousand, 4 Hundred and 5-6 units.
        If Len(nodecimal.Text) = 6 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakh "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakh "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 2, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 4, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 5, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If
        ' The 5-digit layout is positions 1-2 Thousand, 3 Hundred and 4-5 units. For example,
        ' 12345 gives "Twelve Thousand", then "Three Hundred", then "Forty Five".
        If Len(nodecimal.Text) = 5 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 3, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 4, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If
        ' The 4-digit layout is position 1 Thousand, 2 Hundred and 3-4 units. For example, 2005
        ' gives "RUPEES Two Thousand Five Only ", because the zero hundreds digit is skipped.
        If Len(nodecimal.Text) = 4 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 2, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 3, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If
        ' The 3-digit layout is position 1 Hundred and 2-3 units.
        If Len(nodecimal.Text) = 3 Then
            TempNo = CLng(Mid(nodecimal.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(nodecimal.Text, 2, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If

        ' One or two digits are read as one group. Mid returns only what exists, so "7" gives 7.
        ' Zero gives "RUPEES  Only ", because a group value of 0 adds no words.
        If Len(nodecimal.Text) = 2 Or Len(nodecimal.Text) = 1 Then

            TempNo = CLng(Mid(nodecimal.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Only "
        End If

        ' The string form of a Long always has at least one digit, so this branch does not change
        ' the result for any value passed in.
        If Len(nodecimal.Text) = 0 Then
            TempWord = ""

        End If


        ' The result keeps the trailing space added by " Only ".
        GetInWords = TempWord
    End Function

    ''' <summary>
    ''' Maps 0 to 19 to their English words. Zero and any value outside that range give an empty
    ''' string, which the callers rely on to drop zero units after a tens word.
    ''' </summary>
    Function GetTens(ByVal num As Integer) As String
        On Error Resume Next

        Select Case num
            Case 0
                GetTens = ""
            Case 1
                GetTens = "One"
            Case 2
                GetTens = "Two"
            Case 3
                GetTens = "Three"
            Case 4
                GetTens = "Four"
            Case 5
                GetTens = "Five"
            Case 6
                GetTens = "Six"
            Case 7
                GetTens = "Seven"
            Case 8
                GetTens = "Eight"
            Case 9
                GetTens = "Nine"
            Case 10
                GetTens = "Ten"
            Case 11
                GetTens = "Eleven"
            Case 12
                GetTens = "Twelve"
            Case 13
                GetTens = "Thirteen"
            Case 14
                GetTens = "Fourteen"
            Case 15
                GetTens = "Fifteen"
            Case 16
                GetTens = "Sixteen"
            Case 17
                GetTens = "Seventeen"
            Case 18
                GetTens = "Eighteen"
            Case 19
                GetTens = "Nineteen"
            Case Else
                GetTens = ""
        End Select
    End Function

    ''' <summary>
    ''' Maps a tens digit to its tens word. For example, 4 gives "Forty". The callers pass TempNo \
    ''' 10 only when TempNo is at least 20, so the argument is between 2 and 9 there.
    ''' </summary>
    Function GetTwenty(ByVal num As Integer) As String
        On Error Resume Next
        Select Case num
            Case 0
                GetTwenty = ""
            Case 1
                GetTwenty = "One"
            Case 2
                GetTwenty = "Twenty"
            Case 3
                GetTwenty = "Thirty"
            Case 4
                GetTwenty = "Forty"
            Case 5
                GetTwenty = "Fifty"
            Case 6
                GetTwenty = "Sixty"
            Case 7
                GetTwenty = "Seventy"
            Case 8
                GetTwenty = "Eighty"
            Case 9
                GetTwenty = "Ninety"
            Case Else
                GetTwenty = ""
        End Select
    End Function

    ''' <summary>
    ''' Spells the digits above the last nine for GetInWords. It uses the same length-based layouts,
    ''' but starts with no prefix, and every layout ends in " Billions And ". For example, 123 gives
    ''' "One Hundred Twenty Three Billions And ", and GetInWords then follows it with the words for
    ''' the last nine digits.
    ''' </summary>
    Function GetSubInWords(ByVal num As Long) As String
        On Error Resume Next
        ' The TextBox is used only to hold the digit string here as well.
        Dim Small = New TextBox
        Dim TempNo As Long
        Dim TempWord As String
        TempWord = ""
        Small.Text = num.ToString
        If Len(Small.Text) = 11 Then
            TempNo = CLng(Mid(Small.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Billion "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Billion "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 3, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Crores "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Crores "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 5, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakhs "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakhs "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 7, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 9, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 10, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            ' This joining text is added whatever the layout, so the words for the last nine
            ' digits always follow on after it.
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 10 Then
            TempNo = CLng(Mid(Small.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Billion "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Billion "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 2, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Crores "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Crores "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 4, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakhs "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakhs "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 6, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 8, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 9, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 9 Then
            TempNo = CLng(Mid(Small.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Crores "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Crores "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 3, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakhs "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakhs "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 5, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 7, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 8, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 8 Then
            TempNo = CLng(Mid(Small.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Crores "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Crores "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 2, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakh "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakh "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 4, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 6, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 7, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 7 Then
            TempNo = CLng(Mid(Small.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakh "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakh "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 3, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 5, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 6, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 6 Then
            TempNo = CLng(Mid(Small.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Lakh "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Lakh "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 2, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 4, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 5, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 5 Then
            TempNo = CLng(Mid(Small.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 3, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 4, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 4 Then  'Thousand
            TempNo = CLng(Mid(Small.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Thousand "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Thousand "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 2, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 3, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 3 Then  'Hundred
            TempNo = CLng(Mid(Small.Text, 1, 1))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10) + " Hundred "
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo) + " Hundred "
                End If
            End If
            TempNo = CLng(Mid(Small.Text, 2, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        ' One or two leading digits are spelled directly. For example, 5 gives "Five Billions And
        ' ".
        If Len(Small.Text) = 2 Or Len(Small.Text) = 1 Then
            TempNo = CLng(Mid(Small.Text, 1, 2))
            If TempNo >= 20 Then
                TempWord = TempWord + GetTwenty(TempNo \ 10) + " " + GetTens(TempNo Mod 10)
            Else
                If TempNo > 0 Then
                    TempWord = TempWord + GetTens(TempNo)
                End If
            End If
            TempWord = TempWord + " Billions And "
        End If
        If Len(Small.Text) = 0 Then
            TempWord = ""
        End If
        ' The result ends with a trailing space from " Billions And ", so GetInWords can append
        ' the next words without adding a separator.
        GetSubInWords = TempWord
    End Function
End Class
