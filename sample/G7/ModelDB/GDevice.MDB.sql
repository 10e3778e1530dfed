-- Model of the device database GDevice.MDB: no ticket printed yet.
CREATE TABLE LastTicketNumber (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashDeskCode varchar(5) COLLATE NOCASE NOT NULL,
  TicketNumber integer, FirstDate datetime, LastDate datetime, PRIMARY KEY (CompanyCode, CashDeskCode));
