-- The print's database: stores, setup, options, internal purchase orders, and the stored functions
-- that the print calls, each answering in XML. Running it again drops and recreates every table.

SET client_min_messages = warning;

DROP TABLE IF EXISTS InternalPODetail, InternalPOHeader, Options, Setup, Stores CASCADE;

CREATE TABLE Stores (
    StoreCode integer PRIMARY KEY,
    StoreName varchar(100) NOT NULL,
    StoreBrandName varchar(100) DEFAULT '',
    Address1 varchar(100) NOT NULL DEFAULT '',
    Address2 varchar(100) NOT NULL DEFAULT '',
    Address3 varchar(100) NOT NULL DEFAULT '',
    CityName varchar(50) NOT NULL DEFAULT '',
    Pincode varchar(10) NOT NULL DEFAULT '',
    LandLine varchar(20) NOT NULL DEFAULT '',
    GSTNumber varchar(15) NOT NULL DEFAULT '',
    CIN varchar(21) NOT NULL DEFAULT '',
    Email varchar(100) NOT NULL DEFAULT '',
    StateName varchar(50) NOT NULL DEFAULT '',
    GSTStateCode varchar(2) NOT NULL DEFAULT '',
    State varchar(2) NOT NULL DEFAULT '',
    PANNumber varchar(10) NOT NULL DEFAULT '',
    ContactPerson varchar(100) NOT NULL DEFAULT '',
    CPEmailID varchar(100) NOT NULL DEFAULT '',
    CPMobile varchar(20) NOT NULL DEFAULT '',
    Precision integer NOT NULL DEFAULT 2
);

CREATE TABLE Setup (
    ClientName varchar(100) NOT NULL
);

CREATE TABLE Options (
    ParamKey varchar(50),
    StoreCode integer,
    OptionValue integer NOT NULL,
    PRIMARY KEY (ParamKey, StoreCode)
);

CREATE TABLE InternalPOHeader (
    StoreCode integer,
    TransactionDate date,
    TransactionSeries varchar(10),
    TransactionNumber integer,
    IsPending boolean NOT NULL DEFAULT false,
    WarehouseCode integer NOT NULL,
    TransactionValidity integer NOT NULL DEFAULT 0,
    Remarks varchar(200) NOT NULL DEFAULT '',
    TotalAmount numeric(14, 2) NOT NULL,
    TaxType integer NOT NULL DEFAULT 0,
    PRIMARY KEY (StoreCode, TransactionDate, TransactionSeries, TransactionNumber)
);

CREATE TABLE InternalPODetail (
    StoreCode integer,
    TransactionDate date,
    TransactionSeries varchar(10),
    TransactionNumber integer,
    Sno integer,
    ProductName varchar(100) NOT NULL,
    HSNCode varchar(8) NOT NULL,
    EffectiveTaxPer numeric(5, 2) NOT NULL,
    BatchDescription varchar(50) NOT NULL DEFAULT '',
    MfgDate date,
    ExpiryDate date,
    Unit varchar(10) NOT NULL DEFAULT '',
    IndentQuantity integer NOT NULL,
    UnitPrice numeric(14, 2) NOT NULL,
    ConfigColName varchar(50) NOT NULL DEFAULT '',
    PRIMARY KEY (StoreCode, TransactionDate, TransactionSeries, TransactionNumber, Sno),
    FOREIGN KEY (StoreCode, TransactionDate, TransactionSeries, TransactionNumber) REFERENCES InternalPOHeader
);

-- An item line with its price and tax: TotalPrice is the taxable value, VatAmt its tax.
CREATE VIEW InternalPOLines AS
    SELECT d.*, d.IndentQuantity * d.UnitPrice AS TotalPrice,
           round(d.IndentQuantity * d.UnitPrice * d.EffectiveTaxPer / 100, 2) AS VatAmt
    FROM InternalPODetail d;

-- The order's header as <InternalPOCopy><Header …/></InternalPOCopy>; no row when there is no such
-- order. RCode and TransID are taken as the print passes them.
CREATE OR REPLACE FUNCTION ssp_IndentCopyHeaderXML(gDate text, gSeries text, gNumber integer, SCode integer,
    RCode integer, IsPending boolean, TransID integer DEFAULT NULL) RETURNS xml LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "InternalPOCopy", xmlagg(xmlelement(name "Header", xmlattributes(
        h.WarehouseCode AS "WarehouseCode", h.TransactionValidity AS "TransactionValidity",
        to_char(h.TransactionDate, 'DD/MM/YYYY') AS "IPODateNew", h.Remarks AS "Remarks",
        h.TotalAmount AS "TotalAmount", h.TaxType AS "TaxType"))))
    FROM InternalPOHeader h
    WHERE h.StoreCode = SCode AND h.TransactionDate = gDate::date AND h.TransactionSeries = gSeries
      AND h.TransactionNumber = gNumber AND h.IsPending = ssp_IndentCopyHeaderXML.IsPending
$$;

-- The order's item lines as <InternalPODetails><Item …/>…</InternalPODetails>, in Sno order.
CREATE OR REPLACE FUNCTION ssp_IndentCopyDetailXML(gDate text, gSeries text, gNumber integer, SCode integer,
    RCode integer, IsPending boolean) RETURNS xml LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "InternalPODetails", xmlagg(xmlelement(name "Item", xmlattributes(
        l.Sno AS "Sno", l.ProductName AS "ProductName", l.HSNCode AS "HSNCode",
        trim_scale(l.EffectiveTaxPer) AS "EffectiveTaxPer", l.BatchDescription AS "BatchDescription",
        to_char(l.MfgDate, 'DD/MM/YYYY') AS "MfgDate", to_char(l.ExpiryDate, 'DD/MM/YYYY') AS "ExpiryDateNew",
        l.UnitPrice AS "Rate4Tattvaa", l.Unit AS "Unit", l.IndentQuantity AS "IndentQuantity",
        l.UnitPrice AS "UnitPrice", l.TotalPrice AS "TotalPrice", l.VatAmt AS "VatAmt",
        l.ConfigColName AS "ConfigColName")) ORDER BY l.Sno))
    FROM InternalPOLines l
    JOIN InternalPOHeader h USING (StoreCode, TransactionDate, TransactionSeries, TransactionNumber)
    WHERE l.StoreCode = SCode AND l.TransactionDate = gDate::date AND l.TransactionSeries = gSeries
      AND l.TransactionNumber = gNumber AND h.IsPending = ssp_IndentCopyDetailXML.IsPending
$$;

-- A store as <StoreDetails><Store …/></StoreDetails>; a NULL brand name leaves its attribute out.
CREATE OR REPLACE FUNCTION ssp_GetStoreDetails4PrintOut(StoreCode integer) RETURNS xml LANGUAGE sql STABLE AS $$
    SELECT xmlelement(name "StoreDetails", xmlagg(xmlelement(name "Store", xmlattributes(
        s.StoreName AS "StoreName", s.StoreBrandName AS "StoreBrandName", s.Address1 AS "Address1",
        s.Address2 AS "Address2", s.Address3 AS "Address3", s.CityName AS "CityName", s.Pincode AS "Pincode",
        s.LandLine AS "LandLine", s.GSTNumber AS "GSTNumber", s.CIN AS "CIN", s.Email AS "Email",
        s.StateName AS "StateName", s.GSTStateCode AS "GSTStateCode", s.State AS "State",
        s.PANNumber AS "PANNumber", s.ContactPerson AS "ContactPerson", s.CPEmailID AS "CPEmailID",
        s.CPMobile AS "CPMobile"))))
    FROM Stores s
    WHERE s.StoreCode = ssp_GetStoreDetails4PrintOut.StoreCode
$$;

-- The order's tax breakup: with Mode 4, <HSNDetail …/> rows, one per HSN code and rate; without it,
-- <TaxDetail …/> rows, one per rate. TerminalNumber and TransID are taken as the print passes them.
CREATE OR REPLACE FUNCTION SSP_GetTaxBreakUp4Transaction(TransDate text, TransSeries text, TransNumber integer,
    StoreCode integer, TerminalNumber integer, TransID integer, Mode integer DEFAULT NULL) RETURNS xml LANGUAGE sql STABLE AS $$
    WITH t AS (
        SELECT l.HSNCode, l.EffectiveTaxPer, sum(l.TotalPrice) AS GrossAmount, sum(l.VatAmt) AS TaxAmount
        FROM InternalPOLines l
        WHERE l.StoreCode = SSP_GetTaxBreakUp4Transaction.StoreCode AND l.TransactionDate = TransDate::date
          AND l.TransactionSeries = TransSeries AND l.TransactionNumber = TransNumber
        GROUP BY l.HSNCode, l.EffectiveTaxPer)
    SELECT CASE WHEN Mode = 4 THEN
        (SELECT xmlelement(name "TaxBreakUp", xmlagg(xmlelement(name "HSNDetail", xmlattributes(
            HSNCode AS "HSNCode", GrossAmount AS "GrossAmount", trim_scale(EffectiveTaxPer) AS "EffectiveTaxPer",
            TaxAmount AS "TaxAmount")) ORDER BY HSNCode, EffectiveTaxPer))
         FROM t)
    ELSE
        (SELECT xmlelement(name "TaxBreakUp", xmlagg(xmlelement(name "TaxDetail", xmlattributes(
            'GST' AS "Description", trim_scale(EffectiveTaxPer) AS "EffectiveTaxPer", TotalTax AS "TotalTax"))
            ORDER BY EffectiveTaxPer))
         FROM (SELECT EffectiveTaxPer, sum(TaxAmount) AS TotalTax FROM t GROUP BY EffectiveTaxPer) r)
    END
$$;
