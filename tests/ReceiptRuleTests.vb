' The rules PrintReceipt applies, each case on another branch.
Public Class ReceiptRuleTests

    <Theory>
    <InlineData("6", "Advance Refund Voucher")>
    <InlineData("4", "IP Refund Voucher")>
    <InlineData("3", "IP Receipt Voucher")>
    Public Sub VoucherHeadFollowsReceiptType(slno As String, head As String)
        Dim text = ApiPdfText(slno)
        Assert.Contains(head, text)
        ' Exactly one "Voucher" anywhere in the text means only the head that matches the receipt
        ' type is printed.
        Assert.Equal(1, Regex.Matches(text, "Voucher").Count)
    End Sub

    <Theory>
    <InlineData("2", "1 Cheque CHQ556677 26/11/2026 Canara Bank 12,000.00|2 Card XXXX4321 31/08/2029 VISA 2,345.50|3 Bank Transfer NEFT99887766 27/11/2026 State Bank 10,000.00")>
    <InlineData("4", "1 Cheque RCH112233 28-11-2026 HDFC Bank 3,45,678.50")>
    <InlineData("5", "1 Card XXXX9876 25/12/2028 MASTER 2,500.00")>
    <InlineData("6", "1 Cash 30/11/2026 5,000.00")>
    Public Sub PaymentRowsAreNumberedInOrder(slno As String, rows As String)
        Dim text = ApiPdfText(slno)
        ' A payment row is a line made of an optional single space, a digit, a space and a payment
        ' mode. Trailing whitespace is dropped, so "1 Cash 30/11/2026 5,000.00" compares exactly
        ' and the rows keep their printed order.
        Dim printed = Regex.Matches(text, "^ ?(\d (Cash|Cheque|Card|Bank Transfer) .*\S)\s*$", RegexOptions.Multiline).Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
        Assert.Equal(rows.Split("|"c), printed.ToArray())
    End Sub

    <Theory>
    <InlineData("", "B0002")>
    <InlineData("MANUAL9", "MANUAL9")>
    Public Sub BlankBillNumberPrintsReceiptsOwnBill(billno As String, printed As String)
        ' With billno empty, receipt 7's own bill, B0002, is printed. A supplied billno is printed
        ' as given. The bill date is 22/11/2026 in both cases.
        Assert.Contains("Bill No: " & printed & " Bill Date: 22/11/2026", ApiPdfText("7", billno))
    End Sub

    <Theory>
    <InlineData("1", "45.00", "RUPEES Forty Five Only")>
    <InlineData("3", "850.00", "RUPEES Eight Hundred Fifty Only")>
    <InlineData("5", "2,500.00", "RUPEES Two Thousand Five Hundred Only")>
    <InlineData("4", "3,45,678.50", "RUPEES Three Lakh Forty Five Thousand Six Hundred Seventy Eight Only")>
    <InlineData("7", "2,34,56,789.00", "RUPEES Two Crores Thirty Four Lakh Fifty Six Thousand Seven Hundred Eighty Nine Only")>
    Public Sub TotalInFiguresAndWords(slno As String, total As String, words As String)
        ' Totals use Indian grouping, e.g. 345678.50 as 3,45,678.50. The words leave out the
        ' paise, so that total reads "Three Lakh … Seventy Eight Only".
        Dim text = ApiPdfText(slno)
        Assert.Contains("Total " & total, text)
        Assert.Contains("Amount in words: " & words, text)
    End Sub
End Class
