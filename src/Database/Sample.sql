-- Sample data: a sender store, its warehouse (with no brand name), the client's setup row, and one
-- internal purchase order (store 1, 2026-12-01, IP 125) of five items over two HSN codes and two tax rates.

INSERT INTO Stores (StoreCode, StoreName, StoreBrandName, Address1, Address2, CityName, Pincode, LandLine,
    GSTNumber, CIN, Email, StateName, GSTStateCode, State, PANNumber, ContactPerson, CPEmailID, CPMobile, Precision)
VALUES
    (1, 'Indiranagar Store', 'Vik Fashions', '12, 100 Feet Road', 'Indiranagar', 'Bengaluru', '560038', '080-25201234',
     '29ABCDE1234F1Z5', 'U52100KA2015PTC081234', 'indiranagar@example.com', 'Karnataka', '29', '29', 'ABCDE1234F',
     'Asha Rao', 'asha@example.com', '9800000001', 2),
    (2, 'Central Warehouse', NULL, 'Plot 7, KIADB Industrial Area', 'Hoskote', 'Bengaluru Rural', '562114', '',
     '29ABCDE1234F2Z4', '', 'warehouse@example.com', 'Karnataka', '29', '29', 'ABCDE1234F',
     'Ravi Kumar', 'ravi@example.com', '9800000002', 2);

INSERT INTO Setup (ClientName) VALUES ('Vik Fashions Private Limited');

INSERT INTO Options (ParamKey, StoreCode, OptionValue) VALUES ('GSTPrintConfigColumn', 1, 1);

-- TotalAmount is the items' 20083.50 plus their tax of 1780.65.
INSERT INTO InternalPOHeader (StoreCode, TransactionDate, TransactionSeries, TransactionNumber, WarehouseCode,
    TransactionValidity, Remarks, TotalAmount, TaxType)
VALUES (1, '2026-12-01', 'IP', 125, 2, 15, 'PO-4471', 21864.15, 1);

INSERT INTO InternalPODetail (StoreCode, TransactionDate, TransactionSeries, TransactionNumber, Sno, ProductName,
    HSNCode, EffectiveTaxPer, BatchDescription, MfgDate, ExpiryDate, Unit, IndentQuantity, UnitPrice, ConfigColName)
VALUES
    (1, '2026-12-01', 'IP', 125, 1, 'Cotton T-Shirt', '6109', 5, 'BATCH-2026-0001', '2026-10-05', NULL, 'PCS', 10, 250.00, 'Size'),
    (1, '2026-12-01', 'IP', 125, 2, 'Polo T-Shirt', '6109', 5, 'B0002', '2026-10-12', NULL, 'PCS', 4, 499.00, 'Size'),
    (1, '2026-12-01', 'IP', 125, 3, 'Denim Jeans', '6203', 12, 'JN-2026-0117', '2026-09-20', '2031-09-19', 'PCS', 6, 1299.00, 'Size'),
    (1, '2026-12-01', 'IP', 125, 4, 'Chino Trousers', '6203', 12, 'CH-2026-0042', '2026-09-28', '2031-09-27', 'PCS', 3, 1099.50, 'Size'),
    (1, '2026-12-01', 'IP', 125, 5, 'Cargo Shorts', '6203', 5, 'CS-0009', '2026-11-02', NULL, 'PCS', 5, 899.00, 'Size');
