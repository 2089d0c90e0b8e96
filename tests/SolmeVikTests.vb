''' <summary>
''' Prints the sample order (src/Database/Sample.sql) and the refused orders of Orders.sql through
''' SolmeVik, as its host does.
''' </summary>
Public Class SolmeVikTests

    ''' <summary>
    ''' The date and the series are fixed, so only the store and the number choose the order. Mode
    ''' and terminal keep their defaults.
    ''' </summary>
    Private Shared Function Print(ByVal StoreCode As Integer, ByVal Number As Integer) As XtraReport
        Dim oPrint As Fennoren.Shopaid.Interfaces.IPOPrint = New Fennoren.PO.Transaction.SolmeVik
        oPrint.StoreCode = StoreCode
        oPrint.TransactionDate = New Date(2026, 12, 1)
        oPrint.TransactionSeries = "IP"
        oPrint.TransactionNumber = Number
        Return oPrint.CreatePrint()
    End Function

    ''' <summary>
    ''' The split is on both CRLF and LF, since AppendLine ends each line with the platform's
    ''' newline. StringSplitOptions.None keeps empty lines in the result.
    ''' </summary>
    Private Shared Function Lines(ByVal oReport As XtraReport, ByVal iPage As Integer) As String()
        Return oReport.Pages(iPage).Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
    End Function

    <Fact>
    Public Sub PrintsTheInvoiceThenItsTaxSummary()
        Dim oReport As XtraReport = Print(1, 125)
        Assert.Equal(2, oReport.Pages.Count)

        Dim sInvoice() As String = Lines(oReport, 0)
        ' The first line is the brand cell, because the header band renders first and its first
        ' control is the cellStrBrName table.
        Assert.Equal("Vik Fashions", sInvoice(0))
        For Each sLine As String In {"GSTIN/UIN        : 29ABCDE1234F1Z5,", ": ABCDE1234F", "(ORIGINAL FOR RECIPIENT)",
                                     "IP125", "01/12/2026", "PO-4471", "Central Warehouse", "Bengaluru Rural-562114.",
                                     "GSTIN  : 29ABCDE1234F2Z4", "Place of Supply  : Karnataka", "Ravi Kumar",
                                     "1 | Cotton T-Shirt | 6109 | 5% | 026-0001 | 05/10/2026 |  | 10 | 250.00 | Nos | 2500.00",
                                     "4 | Chino Trousers | 6203 | 12% | 026-0042 | 28/09/2026 | 27/09/2031 | 3 | 1099.50 | Nos | 3298.50",
                                     "28 | 20083.50", "GST | 5 | % | 449.55", " | GST |  |  |  |  |  |  | 12 | % | 1331.10",
                                     "₹ 21864.15", "Rupees Twenty One Thousand Eight Hundred Sixty Four and Fifteen Paise Only",
                                     "for Vik Fashions Private Limited", "Authorised Signatory"}
            ' Contains on an array compares whole elements, so each expected string must equal a
            ' full rendered line, including its " | " separators and any empty cells.
            Assert.Contains(sLine, sInvoice)
        Next
        ' Five items and three HSN rows leave two blank rows to make up ten.
        Assert.Equal(2, sInvoice.Count(Function(s) s = " |  |  |  |  |  |  |  |  |  | "))

        Dim sSummary() As String = Lines(oReport, 1)
        Assert.Equal("Vik Fashions", sSummary(0))
        For Each sLine As String In {"6109 | 4496.00 | 5% | 224.80 | 224.80", "6203 | 4495.00 | 5% | 224.75 | 224.75",
                                     "6203 | 11092.50 | 12% | 1331.10 | 1331.10", "20083.50 | 1780.65 | 1780.65",
                                     "Rupees One Thousand Seven Hundred Eighty and Sixty Five Paise Only"}
            Assert.Contains(sLine, sSummary)
            ' No summary line may also appear on the invoice page, which shows that the two pages
            ' differ.
            Assert.DoesNotContain(sLine, sInvoice)
        Next
    End Sub

    <Theory>
    <InlineData(1, 999, "<InternalPOCopy/> - ssp_IndentCopyHeaderXML")>
    <InlineData(1, 903, "<InternalPODetails/> - ssp_IndentCopyDetailXML")>
    <InlineData(1, 904, "<StoreDetails/> - ssp_GetStoreDetails4PrintOut")>
    <InlineData(1, 901, "</InternalPOCopy> - WarehouseCode is empty")>
    <InlineData(0, 902, "</InternalPOCopy> - StoreCode is empty")>
    Public Sub RefusesAnOrderItCannotPrintWithTheFailedReply(ByVal StoreCode As Integer, ByVal Number As Integer, ByVal sEnd As String)
        ' Only the start and the end of the message are checked.
        Dim ex As ApplicationException = Assert.Throws(Of ApplicationException)(Function() Print(StoreCode, Number))
        Assert.StartsWith("Internal Purchase Print-", ex.Message)
        Assert.EndsWith(sEnd, ex.Message)
    End Sub

    <Fact>
    Public Sub WritesAmountsPastALakhAndACroreInWords()
        ' Here 12345678.9 rounds to 1234567890 paise. The rupee part, 12345678, splits into 1
        ' crore, then 2345678 gives 23 lakh, then 45678 gives 45 thousand, leaving 678. The
        ' remaining 90 is the paise.
        Assert.Equal("Rupees One Crore Twenty Three Lakh Forty Five Thousand Six Hundred Seventy Eight and Ninety Paise Only",
                     Fennoren.Web.Help.Helper.AmountInWords(12345678.9))
        ' For 1000000, the remainder after ten lakh is 0, so JoinWords returns the head alone, and
        ' zero paise adds no "and".
        Assert.Equal("Rupees Ten Lakh Only", Fennoren.Web.Help.Helper.AmountInWords(1000000))
    End Sub

    <Fact>
    Public Sub FormatsAmountsOfAStoreWithoutDecimals()
        ' A precision of 0 takes the Precision <= 0 branch, which returns "0" with no decimal
        ' point.
        Assert.Equal("0", Fennoren.Web.Help.Helper.GetPrecision4FormatFnc(0))
    End Sub

End Class
