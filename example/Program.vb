''' <summary>
''' The host's part, and no more: it sets an internal purchase order's keys on the print plug-in,
''' calls CreatePrint and writes the text of every page of the report that it returns.
''' Arguments: store code, date (yyyy-MM-dd), series, number, and mode and terminal where needed.
''' </summary>
Module Program

    Function Main(ByVal args() As String) As Integer
        Try
            Dim oPrint As Fennoren.Shopaid.Interfaces.IPOPrint = New Fennoren.PO.Transaction.SolmeVik
            oPrint.StoreCode = CInt(args(0))
            oPrint.TransactionDate = Date.ParseExact(args(1), "yyyy-MM-dd", Nothing)
            oPrint.TransactionSeries = args(2)
            oPrint.TransactionNumber = CInt(args(3))
            If args.Length > 4 Then oPrint.Mode = args(4)
            If args.Length > 5 Then oPrint.TerminalNumber = CInt(args(5))
            Dim oReport As DevExpress.XtraReports.UI.XtraReport = oPrint.CreatePrint()
            For Each oPage As DevExpress.XtraPrinting.Page In oReport.Pages
                Console.WriteLine(oPage.Text)
            Next
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

End Module
