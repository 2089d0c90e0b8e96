' Builds a two-part internal purchase order print from database XML and returns it as one
' DevExpress report. CreatePrint opens a connection and fetches the header and detail XML through
' IPOPrintHelper. It then loads the store details of the header's warehouse, used as the
' recipient, and of the issuing store. RElvezaXtraIP is filled with both addresses, the product
' lines and the tax rows, and RElvezaXtraIPSub with an HSN tax summary; the summary's pages are
' appended after the main report's pages. The interface properties must be set before CreatePrint,
' because it reads only their backing fields, and the connection is closed in its Finally block.
Imports System.Drawing

Public Class SolmeVik
    Implements Fennoren.Shopaid.Interfaces.IPOPrint

    ''' <summary>
    ''' Connection opened at the start of CreatePrint and closed in its Finally block; every query
    ''' in the method runs on it, so it is open only while a print is being built.
    ''' </summary>
    Private Con As System.Data.Common.DbConnection
    Private Cmd As System.Data.Common.DbCommand
    Private Print_FilePath As String
    Private Print_ImagePath As String
    Private Print_Mode As String
    Private Print_StoreCode As Integer
    Private Print_TerminalNumber As Integer
    Private Print_TransactionDate As Date
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_FromStoreCode As Integer


    Private m_FilePath As String

    ''' <summary>
    ''' Runs in a fixed order: query the data, fill the labels, bind the data, render both reports,
    ''' then merge them. A failing step stops the whole print, because every exception is caught
    ''' once at the end and rethrown with the same prefix. The returned object is the main report,
    ''' which after the merge also holds the tax summary pages.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Fennoren.Shopaid.Interfaces.IPOPrint.CreatePrint
        Dim sCompName As String = ""
        Try
            ' The connection is opened only when it is not already open, so a connection handed
            ' back already open is reused as it is.
            Con = Fennoren.Web.Help.Helper.GetConnection()
            If Con.State <> ConnectionState.Open Then Con.Open()
            ' The transaction date is turned into a yyyy-MM-dd string once and passed under
            ' "gDate" and "TransDate" to every helper call below, so all the queries get the same
            ' text form of the date.
            m_date = Format(m_IPODate, "yyyy-MM-dd")

            ' The issuing store's precision decides FormatFnc, and every money value on both
            ' reports is formatted with that one string.
            Dim FromStore As New Shopaid.Data4Sql.Store("StoreCode=" & m_StoreCode, Con)
            Dim FormatFnc As String = Fennoren.Web.Help.Helper.GetPrecision4FormatFnc(FromStore.Precision)
            Dim configcolumn As Integer = Fennoren.Web.Help.Helper.GetOptionValue4ParamKey("GSTPrintConfigColumn", m_StoreCode, Con, Nothing)
            ' Quantity totals use the format "0", so they print with no decimals: a running total
            ' of 3.4 prints as 3.
            Dim FormatQtyFnc As String = "0"

            Dim RElvezaXtraIP As New RElvezaXtraIP
            Dim RElvezaXtraIPSub As New RElvezaXtraIPSub

            ' Parameters for the header query. RCode is CInt(m_Mode), so Mode must hold text that
            ' converts to an integer; otherwise the conversion throws and the catch block below
            ' reports it as a print failure.
            Dim oList4Print As New Hashtable
            oList4Print.Add("gDate", m_date)
            oList4Print.Add("gSeries", m_IPOSeries)
            oList4Print.Add("gNumber", m_IPONumber)
            oList4Print.Add("SCode", m_StoreCode)
            oList4Print.Add("RCode", CInt(m_Mode))
            oList4Print.Add("TransID", 61)

            ' The invoice number is the series followed by the number with no separator, so series
            ' "IP" and number 42 give "IP42".
            Dim invNo As String = m_IPOSeries & m_IPONumber
            Dim imHeader As String = Fennoren.Web.Util4IPOPrint.IPOPrintHelper.GetInternalPOCopyHeader4Print(Con, oList4Print, m_isPending)
            ' A new table is built for the detail query. It carries the same keys as the header
            ' query except TransID, and the detail helper also gets 0 as its last argument.
            oList4Print = New Hashtable
            oList4Print.Add("gDate", m_date)
            oList4Print.Add("gSeries", m_IPOSeries)
            oList4Print.Add("gNumber", m_IPONumber)
            oList4Print.Add("SCode", m_StoreCode)
            oList4Print.Add("RCode", CInt(m_Mode))
            Dim imDetail As String = Fennoren.Web.Util4IPOPrint.IPOPrintHelper.GetInternalPOCopyDetail4Print(Con, oList4Print, m_isPending, 0)

            Dim dsHeader As DataSet

            ' The helper returns either XML or some other text. Only text containing
            ' "InternalPOCopy>", which matches the opening or the closing tag, is read as XML.
            ' Anything else is thrown as the message, tagged with the procedure name.
            If imHeader.Contains("InternalPOCopy>") Then
                Dim sr As System.IO.StringReader = New System.IO.StringReader(imHeader)
                dsHeader = New DataSet
                dsHeader.ReadXml(sr)
            Else
                ' After the catch block adds its prefix, the caller sees "Internal Purchase
                ' Print-" followed by the helper's text and " - ssp_IndentCopyHeaderXML".
                Throw New ApplicationException(imHeader + " - ssp_IndentCopyHeaderXML")
            End If
            Dim dsdetail As DataSet
            If imDetail.Contains("<InternalPODetails>") Then
                Dim sr2 As System.IO.StringReader = New System.IO.StringReader(imDetail)
                dsdetail = New DataSet
                dsdetail.ReadXml(sr2)
                ' The first detail table is renamed so that the DataMember and the
                ' "ProductDetail.*" binding paths below can find it. The bindings fail to resolve
                ' unless this rename runs first.
                dsdetail.Tables(0).TableName = "ProductDetail"
            Else
                Throw New ApplicationException(imDetail + " - ssp_IndentCopyDetailXML")
            End If

            Dim IStrBrAdd As New System.Text.StringBuilder
            Dim IStrfrAdd As New System.Text.StringBuilder

            Dim xmlStrDoc1 As System.Xml.XmlDocument
            Dim sResult As String

            ' Row 0 of the header must exist and hold a non-zero WarehouseCode. A zero code stops
            ' the print with the header XML in the message. A non-zero code is used to fetch the
            ' recipient store's details.
            If dsHeader.Tables(0).Rows(0)("WarehouseCode") <> 0 Then
                sResult = Fennoren.Web.Util4POPrint.POPrintHelper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", dsHeader.Tables(0).Rows(0)("WarehouseCode"))
                If sResult.Contains("<StoreDetails>") Then
                    xmlStrDoc1 = New System.Xml.XmlDocument
                    xmlStrDoc1.LoadXml(sResult)
                Else
                    Throw New ApplicationException(sResult + " - ssp_GetStoreDetails4PrintOut")
                End If
            Else
                Throw New ApplicationException(imHeader + " - WarehouseCode is empty")
            End If

            ' xmlNode is the warehouse store record. The recipient name prefers StoreBrandName and
            ' falls back to StoreName. If both are missing or empty, the two labels keep the text
            ' they already had.
            Dim xmlNode As System.Xml.XmlNode = xmlStrDoc1.SelectSingleNode("//StoreDetails/Store")
            If xmlNode.Attributes("StoreBrandName") IsNot Nothing AndAlso xmlNode.Attributes("StoreBrandName").Value <> "" Then
                RElvezaXtraIP.lblToName.Text = xmlNode.Attributes("StoreBrandName").Value
                RElvezaXtraIPSub.lblParty.Text = xmlNode.Attributes("StoreBrandName").Value
            ElseIf xmlNode.Attributes("StoreName") IsNot Nothing AndAlso xmlNode.Attributes("StoreName").Value <> "" Then
                RElvezaXtraIP.lblToName.Text = xmlNode.Attributes("StoreName").Value
                RElvezaXtraIPSub.lblParty.Text = xmlNode.Attributes("StoreName").Value
            End If
            ' The address block is built line by line. Each attribute is added only when it is
            ' present and non-empty, and each of these address lines ends with a comma and a line
            ' break.
            If xmlNode.Attributes("StoreName") IsNot Nothing AndAlso xmlNode.Attributes("StoreName").Value <> "" Then
                IStrBrAdd.Append(xmlNode.Attributes("StoreName").Value + "," + vbNewLine)
            End If
            If xmlNode.Attributes("Address1") IsNot Nothing AndAlso xmlNode.Attributes("Address1").Value <> "" Then
                IStrBrAdd.Append(xmlNode.Attributes("Address1").Value + "," + vbNewLine)
            End If
            If xmlNode.Attributes("Address2") IsNot Nothing AndAlso xmlNode.Attributes("Address2").Value <> "" Then
                IStrBrAdd.Append(xmlNode.Attributes("Address2").Value + "," + vbNewLine)
            End If
            If xmlNode.Attributes("Address3") IsNot Nothing AndAlso xmlNode.Attributes("Address3").Value <> "" Then
                IStrBrAdd.Append(xmlNode.Attributes("Address3").Value + "," + vbNewLine)
            End If
            ' The city line is added only when CityName is set. A Pincode is joined with a hyphen
            ' when present, and the line ends with a full stop, e.g. "CityName-Pincode.".
            If xmlNode.Attributes("CityName") IsNot Nothing AndAlso xmlNode.Attributes("CityName").Value <> "" Then
                If xmlNode.Attributes("Pincode") IsNot Nothing AndAlso xmlNode.Attributes("Pincode").Value <> "" Then
                    IStrBrAdd.Append(xmlNode.Attributes("CityName").Value + "-" + xmlNode.Attributes("Pincode").Value + "." + vbNewLine)
                Else
                    IStrBrAdd.Append(xmlNode.Attributes("CityName").Value + "." + vbNewLine)
                End If
            End If
            If xmlNode.Attributes("LandLine") IsNot Nothing AndAlso xmlNode.Attributes("LandLine").Value <> "" Then
                IStrBrAdd.Append("Phone : " + xmlNode.Attributes("LandLine").Value + vbNewLine)
            End If
            If xmlNode.Attributes("GSTNumber") IsNot Nothing AndAlso xmlNode.Attributes("GSTNumber").Value <> "" Then
                IStrBrAdd.Append("GSTIN  : " + xmlNode.Attributes("GSTNumber").Value + vbNewLine)
            End If
            If xmlNode.Attributes("CIN") IsNot Nothing AndAlso xmlNode.Attributes("CIN").Value <> "" Then
                IStrBrAdd.Append("CIN    : " + xmlNode.Attributes("CIN").Value + vbNewLine)
            End If
            If xmlNode.Attributes("Email") IsNot Nothing AndAlso xmlNode.Attributes("Email").Value <> "" Then
                IStrBrAdd.Append("Email  : " + xmlNode.Attributes("Email").Value + vbNewLine)
            End If

            ' The state lines need StateName. The GST state code is appended as ",Code : ..." only
            ' when GSTStateCode is also set, and a Place of Supply line repeating the state name
            ' is added in both cases.
            If xmlNode.Attributes("StateName") IsNot Nothing AndAlso xmlNode.Attributes("StateName").Value <> "" Then
                If xmlNode.Attributes("GSTStateCode") IsNot Nothing AndAlso xmlNode.Attributes("GSTStateCode").Value <> "" Then
                    IStrBrAdd.Append("State Name       : " + xmlNode.Attributes("StateName").Value + ",Code : " + xmlNode.Attributes("GSTStateCode").Value + vbNewLine)
                    IStrBrAdd.Append("Place of Supply  : " + xmlNode.Attributes("StateName").Value + vbNewLine)
                Else
                    IStrBrAdd.Append("State Name       : " + xmlNode.Attributes("StateName").Value + vbNewLine)
                    IStrBrAdd.Append("Place of Supply  : " + xmlNode.Attributes("StateName").Value + vbNewLine)
                End If
            End If

            ' The same recipient address text goes to both reports, so the invoice and the tax
            ' summary show identical blocks.
            RElvezaXtraIP.lblToStoreAddr.Text = IStrBrAdd.ToString()
            RElvezaXtraIPSub.lblPartyAddr.Text = IStrBrAdd.ToString()

            'StoreCode
            If m_StoreCode <> 0 Then
                ' The second lookup assigns a new document to xmlStrDoc1. xmlNode still refers to
                ' a node in the first document, so later reads of xmlNode keep returning warehouse
                ' values, not issuing-store values.
                sResult = Fennoren.Web.Util4POPrint.POPrintHelper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", m_StoreCode)
                If sResult.Contains("<StoreDetails>") Then
                    xmlStrDoc1 = New System.Xml.XmlDocument
                    xmlStrDoc1.LoadXml(sResult)
                Else
                    Throw New ApplicationException(sResult + " - ssp_GetStoreDetails4PrintOut")
                End If
            Else
                ' A zero StoreCode property stops the print here, after the recipient data has
                ' already been queried.
                Throw New ApplicationException(imHeader + " - StoreCode is empty")
            End If

            ' frxmlNode is the issuing store's record, built with the same
            ' brand-name-then-store-name rule as the recipient.
            Dim frxmlNode As System.Xml.XmlNode = xmlStrDoc1.SelectSingleNode("//StoreDetails/Store")
            If frxmlNode.Attributes("StoreBrandName") IsNot Nothing AndAlso frxmlNode.Attributes("StoreBrandName").Value <> "" Then
                RElvezaXtraIP.cellStrBrName.Text = frxmlNode.Attributes("StoreBrandName").Value
                RElvezaXtraIPSub.lblFrom.Text = frxmlNode.Attributes("StoreBrandName").Value
            ElseIf frxmlNode.Attributes("StoreName") IsNot Nothing AndAlso frxmlNode.Attributes("StoreName").Value <> "" Then
                RElvezaXtraIP.cellStrBrName.Text = frxmlNode.Attributes("StoreName").Value
                RElvezaXtraIPSub.lblFrom.Text = frxmlNode.Attributes("StoreName").Value
            End If

            If frxmlNode.Attributes("StoreName") IsNot Nothing AndAlso frxmlNode.Attributes("StoreName").Value <> "" Then
                IStrfrAdd.Append(frxmlNode.Attributes("StoreName").Value + "," + vbNewLine)
            End If
            If frxmlNode.Attributes("Address1") IsNot Nothing AndAlso frxmlNode.Attributes("Address1").Value <> "" Then
                IStrfrAdd.Append(frxmlNode.Attributes("Address1").Value + "," + vbNewLine)
            End If
            If frxmlNode.Attributes("Address2") IsNot Nothing AndAlso frxmlNode.Attributes("Address2").Value <> "" Then
                IStrfrAdd.Append(frxmlNode.Attributes("Address2").Value + "," + vbNewLine)
            End If
            If frxmlNode.Attributes("Address3") IsNot Nothing AndAlso frxmlNode.Attributes("Address3").Value <> "" Then
                IStrfrAdd.Append(frxmlNode.Attributes("Address3").Value + "," + vbNewLine)
            End If
            If frxmlNode.Attributes("CityName") IsNot Nothing AndAlso frxmlNode.Attributes("CityName").Value <> "" Then
                If frxmlNode.Attributes("Pincode") IsNot Nothing AndAlso frxmlNode.Attributes("Pincode").Value <> "" Then
                    IStrfrAdd.Append(frxmlNode.Attributes("CityName").Value + "-" + frxmlNode.Attributes("Pincode").Value + "." + vbNewLine)
                Else
                    IStrfrAdd.Append(frxmlNode.Attributes("CityName").Value + "." + vbNewLine)
                End If
            End If
            ' In the issuer block, the GSTIN, CIN and Email lines each end with a comma before the
            ' line break, unlike the matching lines in the recipient block.
            If frxmlNode.Attributes("GSTNumber") IsNot Nothing AndAlso frxmlNode.Attributes("GSTNumber").Value <> "" Then
                IStrfrAdd.Append("GSTIN/UIN        : " + frxmlNode.Attributes("GSTNumber").Value + "," + vbNewLine)
            End If
            If frxmlNode.Attributes("CIN") IsNot Nothing AndAlso frxmlNode.Attributes("CIN").Value <> "" Then
                IStrfrAdd.Append("CIN              : " + frxmlNode.Attributes("CIN").Value + "," + vbNewLine)
            End If
            If frxmlNode.Attributes("Email") IsNot Nothing AndAlso frxmlNode.Attributes("Email").Value <> "" Then
                IStrfrAdd.Append("Email            : " + frxmlNode.Attributes("Email").Value + "," + vbNewLine)
            End If

            ' The issuer's state line is added only when both StateName and the State attribute
            ' are set. It uses State as the code, and no Place of Supply line is added.
            If frxmlNode.Attributes("StateName") IsNot Nothing AndAlso frxmlNode.Attributes("StateName").Value <> "" AndAlso (frxmlNode.Attributes("State") IsNot Nothing AndAlso frxmlNode.Attributes("State").Value <> "") Then
                IStrfrAdd.Append("State Name       : " + frxmlNode.Attributes("StateName").Value + ",Code : " + frxmlNode.Attributes("State").Value + vbNewLine)
            End If

            ' The PAN is read from xmlNode, so it comes from the warehouse record fetched first,
            ' not from the issuing store.
            If xmlNode.Attributes("PANNumber") IsNot Nothing AndAlso xmlNode.Attributes("PANNumber").Value <> "" Then
                RElvezaXtraIP.lblCompanyPAN.Text = ": " + xmlNode.Attributes("PANNumber").Value
            End If

            RElvezaXtraIP.lblStoreAdd.Text = IStrfrAdd.ToString()
            RElvezaXtraIPSub.lblfromAddr.Text = IStrfrAdd.ToString()

            ' Both reports print the same copy caption.
            RElvezaXtraIP.lblOriginal.Text = "(ORIGINAL FOR RECIPIENT)"
            RElvezaXtraIPSub.lblOriginal.Text = "(ORIGINAL FOR RECIPIENT)"

            Dim ValidityTime As Integer = dsHeader.Tables(0).Rows(0)("TransactionValidity")
            Dim iRefCode As Integer = 61
            sCompName = ""
            ' The signature line uses the warehouse brand name, or the client name from setup when
            ' the brand name is absent or empty.
            If xmlNode.Attributes("StoreBrandName") IsNot Nothing AndAlso xmlNode.Attributes("StoreBrandName").Value <> "" Then
                sCompName = xmlNode.Attributes("StoreBrandName").Value
            Else
                sCompName = Shopaid.Data4Sql.Setup.GetClientName(Con)
            End If

            ' The invoice number and date go to both reports. Only the main report gets the buyer
            ' order fields.
            RElvezaXtraIP.lblInvoiceNo.Text = invNo
            RElvezaXtraIPSub.lblInvNo.Text = invNo

            ' IPODateNew from the header is printed as given, and the same value is reused below
            ' as the buyer order date.
            RElvezaXtraIP.lblInvDate.Text = dsHeader.Tables(0).Rows(0)("IPODateNew")
            RElvezaXtraIPSub.lblInvDate.Text = dsHeader.Tables(0).Rows(0)("IPODateNew")

            ' The header's Remarks column is shown as the buyer order number.
            RElvezaXtraIP.lblBuyOrdNo.Text = dsHeader.Tables(0).Rows(0)("Remarks")
            RElvezaXtraIP.lblBuyOrdDate.Text = dsHeader.Tables(0).Rows(0)("IPODateNew")

            ' The contact person, email and mobile come from the warehouse record. Each pair of
            ' labels is set only when the attribute is non-empty, otherwise they keep their
            ' existing text.
            If xmlNode.Attributes("ContactPerson") IsNot Nothing AndAlso xmlNode.Attributes("ContactPerson").Value <> "" Then
                RElvezaXtraIP.lblCustomerName.Text = xmlNode.Attributes("ContactPerson").Value
                RElvezaXtraIPSub.lblCustomerName.Text = xmlNode.Attributes("ContactPerson").Value
            End If
            If xmlNode.Attributes("CPEmailID") IsNot Nothing AndAlso xmlNode.Attributes("CPEmailID").Value <> "" Then
                RElvezaXtraIP.lblEmail.Text = xmlNode.Attributes("CPEmailID").Value
                RElvezaXtraIPSub.lblEmail.Text = xmlNode.Attributes("CPEmailID").Value
            End If
            If xmlNode.Attributes("CPMobile") IsNot Nothing AndAlso xmlNode.Attributes("CPMobile").Value <> "" Then
                RElvezaXtraIP.lblContact.Text = xmlNode.Attributes("CPMobile").Value
                RElvezaXtraIPSub.lblContact.Text = xmlNode.Attributes("CPMobile").Value
            End If

            ' Parameters for the first tax breakup. Mode 4 is the one key that the second breakup
            ' call further down leaves out, and TransID uses iRefCode.
            Dim oParam4HSN4Sync As Hashtable
            oParam4HSN4Sync = New Hashtable
            oParam4HSN4Sync.Add("TransDate", m_date)
            oParam4HSN4Sync.Add("TransSeries", m_IPOSeries)
            oParam4HSN4Sync.Add("TransNumber", m_IPONumber)
            oParam4HSN4Sync.Add("StoreCode", m_StoreCode)
            oParam4HSN4Sync.Add("TerminalNumber", m_TerminalNumber)
            oParam4HSN4Sync.Add("Mode", 4)
            oParam4HSN4Sync.Add("TransID", iRefCode)


            Dim dsHSN As New DataSet
            ' Fills dsHSN, whose first table drives the HSN summary in RElvezaXtraIPSub.
            Fennoren.Web.Help.Helper.GetTaxBreakUpResult(Con, oParam4HSN4Sync, "SSP_GetTaxBreakUp4Transaction", True, Nothing, dsHSN, Nothing, Nothing)
            Dim TaxAmount As Double = 0
            Dim GrossAmount As Double = 0
            ' Each row is rewritten in place so the bound cells show formatted text: the rate gets
            ' a "%" suffix and the amounts are formatted with FormatFnc. The totals add the
            ' already formatted values, so they are sums of rounded figures. With FormatFnc
            ' "0.00", 10.126 and 5.004 become 10.13 and 5.00, and the total is 15.13.
            For Each dRow As DataRow In dsHSN.Tables(0).Rows
                dRow("EffectiveTaxPer") = CStr(dRow("EffectiveTaxPer")) & "%"
                dRow("TaxAmount") = Format(Val(dRow("TaxAmount")), FormatFnc)
                dRow("GrossAmount") = Format(Val(dRow("GrossAmount")), FormatFnc)
                GrossAmount += CDbl(dRow("GrossAmount"))
                ' The total tax is printed on the summary, in figures and in words.
                TaxAmount += CDbl(dRow("TaxAmount"))
            Next
            ' AcceptChanges marks the edited rows as unchanged before the table is bound.
            dsHSN.Tables(0).AcceptChanges()

            ' DataMember and every binding path below name "HSNDetail". That must be the name of
            ' the table filled into dsHSN, or the rows will not bind.
            RElvezaXtraIPSub.DataSource = dsHSN
            RElvezaXtraIPSub.DataMember = "HSNDetail"

            RElvezaXtraIPSub.cellHSNSAC.DataBindings.Add("Text", dsHSN, "HSNDetail.HSNCode")
            RElvezaXtraIPSub.cellTaxable.DataBindings.Add("Text", dsHSN, "HSNDetail.GrossAmount")
            RElvezaXtraIPSub.cellRate.DataBindings.Add("Text", dsHSN, "HSNDetail.EffectiveTaxPer")
            RElvezaXtraIPSub.cellRAmount.DataBindings.Add("Text", dsHSN, "HSNDetail.TaxAmount")
            ' cellRAmount and cellAmount are both bound to TaxAmount, so the two columns show the
            ' same figure on each summary row.
            RElvezaXtraIPSub.cellAmount.DataBindings.Add("Text", dsHSN, "HSNDetail.TaxAmount")

            RElvezaXtraIPSub.cellTotTaxable.Text = Format(GrossAmount, FormatFnc)
            RElvezaXtraIPSub.cellTAmount.Text = Format(TaxAmount, FormatFnc)
            RElvezaXtraIPSub.cellTotRAmount.Text = Format(TaxAmount, FormatFnc)

            ' The summary's amount in words covers only the summed tax. The main report's amount
            ' in words, two lines below, uses the header's TotalAmount.
            RElvezaXtraIPSub.lblAmtInWords.Text = Fennoren.Web.Help.Helper.AmountInWords(TaxAmount)

            Dim TaxType As Integer
            TaxType = dsHeader.Tables(0).Rows(0)("TaxType")

            RElvezaXtraIP.lblAmtInWords.Text = Fennoren.Web.Help.Helper.AmountInWords(dsHeader.Tables(0).Rows(0)("TotalAmount"))

            RElvezaXtraIP.DataSource = dsdetail
            RElvezaXtraIP.DataMember = "ProductDetail"

            Dim cName As String = ""
            Dim sTotalVat As Double = 0
            Dim sTotQty As Double = 0
            Dim sTotPrice As Double = 0
            ' Each product row is rewritten for printing. Quantities become positive through
            ' Math.Abs, and Unit is fixed to "Nos". The rate gets "%", and the prices are
            ' formatted with FormatFnc.
            For Each dRow As DataRow In dsdetail.Tables(0).Rows
                cName = dRow("ConfigColName")
                dRow("IndentQuantity") = Math.Abs(CDbl(dRow("IndentQuantity")))
                dRow("Unit") = "Nos"
                ' Right keeps the last 8 characters of the batch text. Shorter text is kept whole.
                dRow("BatchDescription") = Right(dRow("BatchDescription"), 8)
                dRow("EffectiveTaxPer") = dRow("EffectiveTaxPer") & "%"
                ' As in the HSN loop, each value is formatted before it is added, so the totals
                ' are sums of rounded figures. The product rows then keep the formatted price
                ' strings.
                sTotalVat += Format(CDbl(dRow("VatAmt")), FormatFnc)
                sTotQty += Format(CDbl(dRow("IndentQuantity")), FormatFnc)
                sTotPrice += Format(CDbl(dRow("TotalPrice")), FormatFnc)
                dRow("UnitPrice") = Format(CDbl(dRow("UnitPrice")), FormatFnc)
                dRow("TotalPrice") = Format(CDbl(dRow("TotalPrice")), FormatFnc)
            Next

            ' The product table is padded with blank rows so that product rows plus HSN rows reach
            ' 10. With 4 products and 3 HSN rows, the loop runs for 8 to 10 and adds 3 blank rows,
            ' giving 7 + 3 = 10. When the sum is already 10 or more, or there are no products,
            ' nothing is added.
            Dim iHSNCount As Integer = 0
            If dsHSN.Tables(0).Rows.Count > 0 Then
                iHSNCount = dsHSN.Tables(0).Rows.Count
            End If

            If dsdetail.Tables(0).Rows.Count > 0 AndAlso dsdetail.Tables(0).Rows.Count + iHSNCount <= 10 Then
                For i As Integer = dsdetail.Tables(0).Rows.Count + iHSNCount + 1 To 10
                    dsdetail.Tables(0).Rows.Add()
                Next i
            End If

            ' Accepting the changes also commits the padding rows, so the bound product table
            ' holds only unchanged rows.
            dsdetail.Tables(0).AcceptChanges()

            RElvezaXtraIP.cellSno.DataBindings.Add("Text", dsdetail, "ProductDetail.Sno")
            RElvezaXtraIP.cellproductname.DataBindings.Add("Text", dsdetail, "ProductDetail.ProductName")
            RElvezaXtraIP.cellHSN.DataBindings.Add("Text", dsdetail, "ProductDetail.HSNCode")
            RElvezaXtraIP.cellGSTRate.DataBindings.Add("Text", dsdetail, "ProductDetail.EffectiveTaxPer")
            RElvezaXtraIP.cellBatch.DataBindings.Add("Text", dsdetail, "ProductDetail.BatchDescription")
            RElvezaXtraIP.cellMfgDate.DataBindings.Add("Text", dsdetail, "ProductDetail.MfgDate")
            RElvezaXtraIP.cellExpDate.DataBindings.Add("Text", dsdetail, "ProductDetail.ExpiryDateNew")
            RElvezaXtraIP.cellRate.DataBindings.Add("Text", dsdetail, "ProductDetail.Rate4Tattvaa")
            RElvezaXtraIP.cellPer.DataBindings.Add("Text", dsdetail, "ProductDetail.Unit")

            ' The quantity total uses the "0" format, and the gross total uses the store
            ' precision.
            RElvezaXtraIP.cellTQty.Text = Format(sTotQty, FormatQtyFnc)
            RElvezaXtraIP.cellTotGross.Text = Format(sTotPrice, FormatFnc)
            ' The grand total is printed from the header's TotalAmount with a rupee sign in front,
            ' not from the summed product prices.
            RElvezaXtraIP.cellTAmt.Text = "₹ " + Format(CDbl(dsHeader.Tables(0).Rows(0)("TotalAmount")), FormatFnc)

            RElvezaXtraIP.cellQty.DataBindings.Add("Text", dsdetail, "ProductDetail.IndentQuantity")
            RElvezaXtraIP.cellAmt.DataBindings.Add("Text", dsdetail, "ProductDetail.TotalPrice")

            ' This second tax breakup call uses the same procedure and keys as the first one
            ' except for Mode. Its rows feed the tax lines of the main report.
            Dim oParam4HSN4Sync2 As Hashtable
            oParam4HSN4Sync2 = New Hashtable
            oParam4HSN4Sync2.Add("TransDate", m_date)
            oParam4HSN4Sync2.Add("TransSeries", m_IPOSeries)
            oParam4HSN4Sync2.Add("TransNumber", m_IPONumber)
            oParam4HSN4Sync2.Add("StoreCode", m_StoreCode)
            oParam4HSN4Sync2.Add("TerminalNumber", m_TerminalNumber)
            oParam4HSN4Sync2.Add("TransID", iRefCode)

            Dim ds4HSN2 As New DataSet
            Fennoren.Web.Help.Helper.GetTaxBreakUpResult(Con, oParam4HSN4Sync2, "SSP_GetTaxBreakUp4Transaction", True, Nothing, ds4HSN2, Nothing, Nothing)

            Dim Font As String = "Tahoma"
            Dim FontSize As Integer = 8

            Dim fntStyle As New System.Drawing.Font(Font, FontSize, FontStyle.Regular)
            Dim iftext As String = ""
            Dim NewDesc As String = ""
            ' Row 0 fills the fixed tax labels. Each later row is added to XrTable7 as a new table
            ' row. An empty table leaves the labels as they were and adds no rows.
            Dim dt As DataTable = ds4HSN2.Tables(0)
            For i As Integer = 0 To dt.Rows.Count - 1 Step 1
                Dim dr As DataRow = dt.Rows(i)
                ' For the first row, an empty description gives an empty label and a zero rate
                ' gives 0. The "%" is printed in its own label next to the rate.
                If i = 0 Then
                    If dr("Description") <> "" Then
                        RElvezaXtraIP.lblDTax.Text = dr("Description")
                    Else
                        RElvezaXtraIP.lblDTax.Text = ""
                    End If

                    If Val(dr("EffectiveTaxPer")) <> 0 Then
                        RElvezaXtraIP.lblEffect.Text = Val(dr("EffectiveTaxPer"))
                    Else
                        RElvezaXtraIP.lblEffect.Text = 0
                    End If
                    RElvezaXtraIP.lblPer.Text = "%"

                    If Val(dr("TotalTax")) <> 0 Then
                        RElvezaXtraIP.lblDAmount.Text = Format(Val(dr("TotalTax")), FormatFnc)
                    Else
                        RElvezaXtraIP.lblDAmount.Text = FormatFnc
                    End If
                Else
                    ' Each extra tax line is an 11-cell row, and its widths
                    ' 32+212+67+54+92+59+60+42+67+32+93 add up to the row width of 810. Only the
                    ' description, rate, "%" and total tax cells hold text. The empty cells keep
                    ' the column borders of the table above.
                    Dim rowproduct As New DevExpress.XtraReports.UI.XRTableRow
                    rowproduct.Font = fntStyle
                    rowproduct.Height = 18
                    rowproduct.Width = 810

                    Dim cellproduct As DevExpress.XtraReports.UI.XRTableCell
                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 32
                    cellproduct.Text = ""
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
                    ' Only the first two cells draw a left border, and the remaining cells draw
                    ' bottom and right borders, so adjacent cells share one vertical line.
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Left + DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Font = fntStyle
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 212
                    cellproduct.Text = Format(dr("Description"), "")
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Left + DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Font = fntStyle
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 67
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Text = ""
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 54
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Text = ""
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 92
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Text = ""
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 59
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Text = ""
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 60
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Text = ""
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 42
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Text = ""
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 67
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    ' Val reads the leading number of the rate, so the cell shows a plain number,
                    ' and the next cell holds the "%".
                    cellproduct.Text = Val(dr("EffectiveTaxPer"))
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 32
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Text = "%"
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    rowproduct.Cells.Add(cellproduct)

                    cellproduct = New DevExpress.XtraReports.UI.XRTableCell()
                    cellproduct.Width = 93
                    cellproduct.Font = fntStyle
                    cellproduct.BorderColor = Color.Black
                    cellproduct.Text = Format(Val(dr("TotalTax")), FormatFnc)
                    cellproduct.Borders = DevExpress.XtraPrinting.BorderSide.Bottom + DevExpress.XtraPrinting.BorderSide.Right
                    cellproduct.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                    rowproduct.Cells.Add(cellproduct)

                    ' The rows are added before CreateDocument runs, so they are part of the
                    ' rendered pages.
                    RElvezaXtraIP.XrTable7.Rows.Add(rowproduct)
                End If
            Next

            ' sCompName, set earlier from the brand name or the client name, goes after "for " on
            ' both signature lines.
            RElvezaXtraIP.BrandORsetupName.Text = "for " & sCompName
            RElvezaXtraIPSub.BrandORsetupName.Text = "for " & sCompName

            RElvezaXtraIP.lblSign.Text = "Authorised Signatory"
            RElvezaXtraIPSub.lblSign.Text = "Authorised Signatory"

            ' Each report is rendered only after all of its labels, bindings and added rows are
            ' set, because later changes would not appear in pages that are already built.
            RElvezaXtraIP.CreateDocument()
            RElvezaXtraIPSub.CreateDocument()
            ' Both CreateDocument calls must run before this line, because only rendered pages can
            ' be appended. The tax summary pages come after the invoice pages, and the caller gets
            ' back only RElvezaXtraIP.
            RElvezaXtraIP.Pages.AddRange(RElvezaXtraIPSub.Pages)
            Return RElvezaXtraIP
        Catch ex As Exception
            ' The original exception is not kept as an inner exception. Only its message goes into
            ' the new one, after the fixed prefix.
            Throw New ApplicationException("Internal Purchase Print-" + ex.Message)
        Finally
            ' Closing in Finally means the connection is released on success and on failure alike.
            ' The report objects that are returned do not need it once CreateDocument has run.
            If Con.State <> ConnectionState.Closed Then Con.Close()
        End Try
    End Function

    Public Property FilePath() As String Implements Fennoren.Shopaid.Interfaces.IPOPrint.FilePath
        Get
            Return m_FilePath
        End Get
        Set(ByVal value As String)
            m_FilePath = value
        End Set
    End Property


    Private m_ImagePath As String

    Public Property ImagePath() As String Implements Fennoren.Shopaid.Interfaces.IPOPrint.ImagePath
        Get
            Return m_ImagePath
        End Get
        Set(ByVal Value As String)
            m_ImagePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged to both IPOPrintHelper queries, so the header and the detail are read from
    ''' the same pending or non-pending state.
    ''' </summary>
    Private m_isPending As Boolean

    Public Property IsPending() As Boolean Implements Fennoren.Shopaid.Interfaces.IPOPrint.IsPending
        Get
            Return m_isPending
        End Get
        Set(ByVal Value As Boolean)
            m_isPending = Value
        End Set
    End Property

    ''' <summary>
    ''' Sent as RCode to both XML queries after conversion with CInt, so it must contain integer
    ''' text.
    ''' </summary>
    Private m_Mode As String

    Public Property Mode() As String Implements Fennoren.Shopaid.Interfaces.IPOPrint.Mode
        Get
            Return m_Mode
        End Get
        Set(ByVal Value As String)
            m_Mode = Value
        End Set
    End Property

    ''' <summary>
    ''' The issuing store: it sets the amount precision, fills the header and detail queries and the
    ''' issuer address, and a value of 0 stops the print.
    ''' </summary>
    Private m_StoreCode As Integer

    Public Property StoreCode() As Integer Implements Fennoren.Shopaid.Interfaces.IPOPrint.StoreCode
        Get
            Return m_StoreCode
        End Get
        Set(ByVal Value As Integer)
            m_StoreCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only for the two tax breakup queries.
    ''' </summary>
    Private m_TerminalNumber As Integer

    Public Property TerminalNumber() As Integer Implements Fennoren.Shopaid.Interfaces.IPOPrint.TerminalNumber
        Get
            Return m_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            m_TerminalNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Read through m_date, the yyyy-MM-dd string built at the start of CreatePrint.
    ''' </summary>
    Private m_IPODate As Date

    Public Property TransactionDate() As Date Implements Fennoren.Shopaid.Interfaces.IPOPrint.TransactionDate
        Get
            Return m_IPODate
        End Get
        Set(ByVal Value As Date)
            m_IPODate = Value
        End Set
    End Property

    ''' <summary>
    ''' Used in every query and appended to the series to form the printed invoice number.
    ''' </summary>
    Private m_IPONumber As Integer

    Public Property TransactionNumber() As Integer Implements Fennoren.Shopaid.Interfaces.IPOPrint.TransactionNumber
        Get
            Return m_IPONumber
        End Get
        Set(ByVal Value As Integer)
            m_IPONumber = Value
        End Set
    End Property

    Private m_IPOSeries As String

    Public Property TransactionSeries() As String Implements Fennoren.Shopaid.Interfaces.IPOPrint.TransactionSeries
        Get
            Return m_IPOSeries
        End Get
        Set(ByVal Value As String)
            m_IPOSeries = Value
        End Set
    End Property

    Private m_Type As String

    Public Property [Type]() As String Implements Fennoren.Shopaid.Interfaces.IPOPrint.Type
        Get
            Return m_Type
        End Get
        Set(ByVal Value As String)
            m_Type = Value
        End Set
    End Property

    Private ParentFolderName As String
    Private ParamTable As Hashtable
    Private Adp As System.Data.Common.DbDataAdapter
    Private Result As Object

    Private m_date As String
    Private m_IPONo As String
End Class
