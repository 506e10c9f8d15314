-- PostgreSQL in place of the SQL Server database: the stores, the transfer-in headers and
-- their lines, one function for each stored procedure that the code calls, and the sample
-- transfer that the page prints. Running it again starts the data afresh.
DROP TABLE IF EXISTS TransferInLine, TransferIn, Store;

CREATE TABLE Store (
    StoreCode int PRIMARY KEY,
    StoreName text NOT NULL,
    StoreBrandName text NOT NULL DEFAULT '',
    Address1 text NOT NULL DEFAULT '',
    Address2 text NOT NULL DEFAULT '',
    Address3 text NOT NULL DEFAULT '',
    CityName text NOT NULL DEFAULT '',
    Pincode text NOT NULL DEFAULT '',
    Email text NOT NULL DEFAULT '',
    LandLine text NOT NULL DEFAULT '',
    TINNumber text NOT NULL DEFAULT '',
    Precision int NOT NULL DEFAULT 2,
    QtyPrecision int NOT NULL DEFAULT 3
);

CREATE TABLE TransferIn (
    StoreCode int REFERENCES Store,
    FromStoreCode int REFERENCES Store,
    TransferDate date,
    TransferNumber int,
    TransferInNumber text NOT NULL,
    Remarks text NOT NULL DEFAULT '',
    PRIMARY KEY (StoreCode, FromStoreCode, TransferDate, TransferNumber)
);

CREATE TABLE TransferInLine (
    StoreCode int,
    FromStoreCode int,
    TransferDate date,
    TransferNumber int,
    SNo int,
    CompanyName text NOT NULL,
    ProductName text NOT NULL,
    BatchDescription text NOT NULL,
    Quantity numeric NOT NULL,
    ItemCost numeric NOT NULL,
    MRP numeric NOT NULL,
    PRIMARY KEY (StoreCode, FromStoreCode, TransferDate, TransferNumber, SNo),
    FOREIGN KEY (StoreCode, FromStoreCode, TransferDate, TransferNumber) REFERENCES TransferIn
);

CREATE OR REPLACE FUNCTION ssp_GetStoreDetails4PrintOut(SCode int) RETURNS text LANGUAGE sql AS $$
    SELECT coalesce((SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
               StoreName AS "StoreName", StoreBrandName AS "StoreBrandName", Address1 AS "Address1",
               Address2 AS "Address2", Address3 AS "Address3", CityName AS "CityName", Pincode AS "Pincode",
               Email AS "Email", LandLine AS "LandLine", TINNumber AS "TINNumber")))::text
           FROM Store WHERE StoreCode = SCode), 'Store ' || SCode || ' not found')
$$;

CREATE OR REPLACE FUNCTION ssp_TransferInCopyHeaderXML(gDate timestamp, gNumber int, FSCode int, SCode int) RETURNS text LANGUAGE sql AS $$
    SELECT coalesce((SELECT xmlelement(name "TransferInCopy", xmlelement(name "TransferIn", xmlattributes(
               to_char(t.TransferDate, 'DD/MM/YYYY') AS "TransferInDate", t.TransferInNumber AS "TransferInNumber",
               (SELECT sum(l.Quantity) FROM TransferInLine l WHERE (l.StoreCode, l.FromStoreCode, l.TransferDate, l.TransferNumber)
                   = (t.StoreCode, t.FromStoreCode, t.TransferDate, t.TransferNumber)) AS "NetQuantity",
               t.Remarks AS "Remarks")))::text
           FROM TransferIn t
           WHERE t.StoreCode = SCode AND t.FromStoreCode = FSCode AND t.TransferDate = gDate AND t.TransferNumber = gNumber), '')
$$;

CREATE OR REPLACE FUNCTION ssp_TransferInCopyDetailXML(gDate timestamp, gNumber int, FSCode int, SCode int) RETURNS text LANGUAGE sql AS $$
    SELECT xmlelement(name "TransferInCopyDetail", xmlagg(xmlelement(name "ProductDetail", xmlattributes(
               SNo AS "SNo", CompanyName AS "CompanyName", ProductName AS "ProductName",
               BatchDescription AS "BatchDescription", Quantity AS "Quantity", ItemCost AS "ItemCost", MRP AS "MRP"))
           ORDER BY SNo))::text
    FROM TransferInLine
    WHERE StoreCode = SCode AND FromStoreCode = FSCode AND TransferDate = gDate AND TransferNumber = gNumber
$$;

INSERT INTO Store VALUES
    (1, 'Central Warehouse', 'Fennoren Central', '12 Harbour Road', '', 'Dock Area', 'Chennai', '600001',
     'central@fennoren.example', '044-2345 6789', '33012345678', 2, 3),
    (2, 'Anna Nagar Store', 'Fennoren Anna Nagar', '4 Second Avenue', 'Block B', '', 'Chennai', '600040',
     'annanagar@fennoren.example', '044-2626 1234', '33087654321', 2, 3);

INSERT INTO TransferIn VALUES (2, 1, '2017-02-15', 3, 'TI/2/3', 'Weekly restock');

INSERT INTO TransferInLine VALUES
    (2, 1, '2017-02-15', 3, 1, 'Acme Foods', 'Basmati Rice 5kg', 'BR5-0417', 3, 10.25, 15.00),
    (2, 1, '2017-02-15', 3, 2, 'Acme Foods', 'Sunflower Oil 1L', 'SO1-0217', 4, 2.50, 4.00),
    (2, 1, '2017-02-15', 3, 3, 'Kaveri Mills', 'Wheat Flour 10kg', 'WF10-0117', 2, 99.99, 120.00);
