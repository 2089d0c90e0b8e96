''' <summary>
''' The tax invoice's design: the sender and recipient in the header, an item row in the detail band,
''' and the totals, tax lines (XrTable7), amount in words and signature in the footer.
''' </summary>
Public Class RElvezaXtraIP
    Inherits XtraReport

    ''' <summary>
    ''' These header controls are Friend fields, so other code in the assembly can reach them. Each
    ''' one is created with the instance and placed in the report header by the constructor.
    ''' </summary>
    Friend cellStrBrName As New XRTableCell
    Friend lblStoreAdd As New XRLabel
    Friend lblCompanyPAN As New XRLabel
    Friend lblOriginal As New XRLabel
    Friend lblInvoiceNo As New XRLabel
    Friend lblInvDate As New XRLabel
    Friend lblBuyOrdNo As New XRLabel
    Friend lblBuyOrdDate As New XRLabel
    Friend lblToName As New XRLabel
    Friend lblToStoreAddr As New XRLabel
    Friend lblCustomerName As New XRLabel
    Friend lblEmail As New XRLabel
    Friend lblContact As New XRLabel

    ''' <summary>
    ''' These eleven cells make up the one row of the detail table. When the stub renders a cell
    ''' with a Text binding, it prints that column of the current row of the bound table on each
    ''' pass; any other cell prints its fixed Text on every row.
    ''' </summary>
    Friend cellSno As New XRTableCell
    Friend cellproductname As New XRTableCell
    Friend cellHSN As New XRTableCell
    Friend cellGSTRate As New XRTableCell
    Friend cellBatch As New XRTableCell
    Friend cellMfgDate As New XRTableCell
    Friend cellExpDate As New XRTableCell
    Friend cellQty As New XRTableCell
    Friend cellRate As New XRTableCell
    Friend cellPer As New XRTableCell
    Friend cellAmt As New XRTableCell

    Friend cellTQty As New XRTableCell
    Friend cellTotGross As New XRTableCell
    ''' <summary>
    ''' XrTable7 is kept as a field, unlike the tables that NewTable returns, so its Rows list can
    ''' still be reached after construction.
    ''' </summary>
    Friend XrTable7 As New XRTable
    Friend lblDTax As New XRTableCell
    Friend lblEffect As New XRTableCell
    Friend lblPer As New XRTableCell
    Friend lblDAmount As New XRTableCell
    Friend cellTAmt As New XRTableCell
    Friend lblAmtInWords As New XRLabel
    Friend BrandORsetupName As New XRLabel
    Friend lblSign As New XRLabel

    ''' <summary>
    ''' Within each band, the order of the controls is the order they print in, because the stub
    ''' renderer writes one line per control as it was added.
    ''' </summary>
    Public Sub New()
        Dim ReportHeader As New ReportHeaderBand
        ReportHeader.Controls.AddRange({NewTable(cellStrBrName), lblStoreAdd, lblCompanyPAN, lblOriginal, lblInvoiceNo, lblInvDate, lblBuyOrdNo, lblBuyOrdDate, lblToName, lblToStoreAddr, lblCustomerName, lblEmail, lblContact})

        Dim Detail As New DetailBand
        Detail.Controls.Add(NewTable(cellSno, cellproductname, cellHSN, cellGSTRate, cellBatch, cellMfgDate, cellExpDate, cellQty, cellRate, cellPer, cellAmt))

        ' XrTable7 is built by hand here, with its first row holding the four tax cells.
        Dim XrTableRow7 As New XRTableRow
        XrTableRow7.Cells.AddRange({lblDTax, lblEffect, lblPer, lblDAmount})
        XrTable7.Rows.Add(XrTableRow7)
        Dim ReportFooter As New ReportFooterBand
        ReportFooter.Controls.AddRange({NewTable(cellTQty, cellTotGross), XrTable7, NewTable(cellTAmt), lblAmtInWords, BrandORsetupName, lblSign})

        ' The bands render as header, then detail once per row of the data table, then footer.
        Bands.AddRange({ReportHeader, Detail, ReportFooter})
    End Sub

    ''' <summary>
    ''' A table of one row holding the given cells.
    ''' </summary>
    Friend Shared Function NewTable(ByVal ParamArray Cells() As XRTableCell) As XRTable
        ' NewTable is Shared so that RElvezaXtraIPSub can use it too. The cells are the field
        ' objects themselves, so setting a field's Text later changes what this table prints.
        Dim XrTableRow As New XRTableRow
        XrTableRow.Cells.AddRange(Cells)
        Dim XrTable As New XRTable
        XrTable.Rows.Add(XrTableRow)
        Return XrTable
    End Function
End Class
