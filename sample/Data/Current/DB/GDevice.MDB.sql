-- Device database GDevice.MDB (data source GDevice): the last ticket number of each cash desk (GDevice's
-- GGDevice.FindLastTicketNumber / SaveLastTicketNumber).
CREATE TABLE LastTicketNumber (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashDeskCode varchar(5) COLLATE NOCASE NOT NULL,
  TicketNumber integer, FirstDate datetime, LastDate datetime,
  PRIMARY KEY (CompanyCode, CashDeskCode));
INSERT INTO LastTicketNumber (CompanyCode, CashDeskCode, TicketNumber, FirstDate, LastDate) VALUES
('01', 'C1', 120, '2025-12-20 09:00:00', '2026-01-05 18:30:00');
