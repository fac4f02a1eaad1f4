-- The transfer-in credit note's tables and procedures, on the PostgreSQL that stands in for the
-- SQL Server the code was written for. The procedures are functions of the same names.
DROP TABLE IF EXISTS Store, Client, Options, TransferIn, TransferInLine;

CREATE TABLE Store (
    StoreCode int PRIMARY KEY,
    StoreName text NOT NULL DEFAULT '',
    StoreBrandName text NOT NULL DEFAULT '',
    Address1 text NOT NULL DEFAULT '',
    Address2 text NOT NULL DEFAULT '',
    Address3 text NOT NULL DEFAULT '',
    LandLine text NOT NULL DEFAULT '',
    CityName text NOT NULL DEFAULT '',
    Pincode text NOT NULL DEFAULT '',
    TINNumber text NOT NULL DEFAULT '',
    CSTNumber text NOT NULL DEFAULT '',
    Precision int NOT NULL DEFAULT 2,
    TimeDiff text NOT NULL DEFAULT ''
);

CREATE TABLE Client (ClientName text NOT NULL);

CREATE TABLE Options (
    ParamKey text,
    StoreCode int,
    OptionValue text NOT NULL,
    PRIMARY KEY (ParamKey, StoreCode)
);

CREATE TABLE TransferIn (
    FromStoreCode int,
    ToStoreCode int,
    TransferInDate date,
    Series text,
    Number int,
    FYear text NOT NULL DEFAULT '',
    Remarks text NOT NULL DEFAULT '',
    PRIMARY KEY (FromStoreCode, ToStoreCode, TransferInDate, Series, Number)
);

CREATE TABLE TransferInLine (
    FromStoreCode int,
    ToStoreCode int,
    TransferInDate date,
    Series text,
    Number int,
    SNo int,
    Commodity text NOT NULL DEFAULT '',
    CompanyName text NOT NULL DEFAULT '',
    ProductName text NOT NULL DEFAULT '',
    BatchDescription text NOT NULL DEFAULT '',
    Quantity numeric NOT NULL,
    ItemCost numeric(12, 2) NOT NULL,
    MRP numeric(12, 2) NOT NULL,
    PRIMARY KEY (FromStoreCode, ToStoreCode, TransferInDate, Series, Number, SNo)
);

-- <StoreDetails><Store .../></StoreDetails>, every attribute present; no Store element for a
-- store that isn't there.
CREATE OR REPLACE FUNCTION ssp_GetStoreDetails4PrintOut(StoreCode int) RETURNS text LANGUAGE sql AS $$
    SELECT '<StoreDetails>' || coalesce(xmlagg(xmlelement(name "Store", xmlattributes(
        StoreName AS "StoreName", StoreBrandName AS "StoreBrandName", Address1 AS "Address1",
        Address2 AS "Address2", Address3 AS "Address3", LandLine AS "LandLine", CityName AS "CityName",
        Pincode AS "Pincode", TINNumber AS "TINNumber", CSTNumber AS "CSTNumber")))::text, '') || '</StoreDetails>'
    FROM Store WHERE Store.StoreCode = $1
$$;

-- The transfer's lines, in order, with the amount of each.
CREATE OR REPLACE FUNCTION ssp_TransferCopyDetail4CNPrint(ToDate timestamp, ToNumber int, ToStore int, FromStore int, ToSeries text, Mode int)
RETURNS TABLE ("Commodity" text, "Quantity" numeric, "Amount" numeric) LANGUAGE sql AS $$
    SELECT Commodity, Quantity, (Quantity * ItemCost)::numeric(12, 2) FROM TransferInLine
    WHERE TransferInDate = ToDate AND Number = ToNumber AND ToStoreCode = ToStore
        AND FromStoreCode = FromStore AND Series = ToSeries
    ORDER BY SNo
$$;
