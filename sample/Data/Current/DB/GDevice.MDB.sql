-- Device database GDevice.MDB: the last ticket number printed on each printer.
CREATE TABLE LastTicketNumber (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PrinterCode varchar(10) COLLATE NOCASE NOT NULL, Number integer, PRIMARY KEY (CompanyCode, PrinterCode));
INSERT INTO LastTicketNumber (CompanyCode, PrinterCode, Number) VALUES ('01', 'P1', 120);
