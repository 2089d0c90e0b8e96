''' <summary>
''' The HSN tax summary's design: the sender and recipient in the header, an HSN row in the detail
''' band, and the totals, tax in words and signature in the footer.
''' </summary>
Public Class RElvezaXtraIPSub
    Inherits XtraReport

    Friend lblFrom As New XRLabel
    Friend lblfromAddr As New XRLabel
    Friend lblOriginal As New XRLabel
    Friend lblInvNo As New XRLabel
    Friend lblInvDate As New XRLabel
    Friend lblParty As New XRLabel
    Friend lblPartyAddr As New XRLabel
    Friend lblCustomerName As New XRLabel
    Friend lblEmail As New XRLabel
    Friend lblContact As New XRLabel

    Friend cellHSNSAC As New XRTableCell
    Friend cellTaxable As New XRTableCell
    Friend cellRate As New XRTableCell
    Friend cellRAmount As New XRTableCell
    Friend cellAmount As New XRTableCell

    Friend cellTotTaxable As New XRTableCell
    Friend cellTAmount As New XRTableCell
    Friend cellTotRAmount As New XRTableCell
    Friend lblAmtInWords As New XRLabel
    Friend BrandORsetupName As New XRLabel
    Friend lblSign As New XRLabel

    Public Sub New()
        Dim ReportHeader As New ReportHeaderBand
        ReportHeader.Controls.AddRange({lblFrom, lblfromAddr, lblOriginal, lblInvNo, lblInvDate, lblParty, lblPartyAddr, lblCustomerName, lblEmail, lblContact})

        Dim Detail As New DetailBand
        Detail.Controls.Add(RElvezaXtraIP.NewTable(cellHSNSAC, cellTaxable, cellRate, cellRAmount, cellAmount))

        Dim ReportFooter As New ReportFooterBand
        ReportFooter.Controls.AddRange({RElvezaXtraIP.NewTable(cellTotTaxable, cellTAmount, cellTotRAmount), lblAmtInWords, BrandORsetupName, lblSign})

        Bands.AddRange({ReportHeader, Detail, ReportFooter})
    End Sub
End Class
