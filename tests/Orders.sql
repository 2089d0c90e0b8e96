-- Orders that the print refuses, one for each of its checks.
INSERT INTO InternalPOHeader (StoreCode, TransactionDate, TransactionSeries, TransactionNumber, WarehouseCode, TotalAmount)
VALUES (1, '2026-12-01', 'IP', 901, 0, 105.00),
       (0, '2026-12-01', 'IP', 902, 2, 105.00),
       (1, '2026-12-01', 'IP', 903, 2, 0.00),
       (1, '2026-12-01', 'IP', 904, 99, 105.00);

INSERT INTO InternalPODetail (StoreCode, TransactionDate, TransactionSeries, TransactionNumber, Sno, ProductName,
    HSNCode, EffectiveTaxPer, IndentQuantity, UnitPrice)
VALUES (1, '2026-12-01', 'IP', 901, 1, 'Cotton T-Shirt', '6109', 5, 1, 100.00),
       (0, '2026-12-01', 'IP', 902, 1, 'Cotton T-Shirt', '6109', 5, 1, 100.00),
       (1, '2026-12-01', 'IP', 904, 1, 'Cotton T-Shirt', '6109', 5, 1, 100.00);
