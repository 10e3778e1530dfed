-- Model of the device database GDevice.MDB: no ticket printed yet.
CREATE TABLE LastTicketNumber (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PrinterCode varchar(10) COLLATE NOCASE NOT NULL, Number integer, PRIMARY KEY (CompanyCode, PrinterCode));
