-- Device database GDevice.MDB (data source GDevice): the last ticket number of each cash desk (GDevice's
-- GGDevice.FindLastTicketNumber / SaveLastTicketNumber).
-- Number: the same value under the name 006's season test reads (tests/BrilaRix/SeasonTest.vb).
CREATE TABLE LastTicketNumber (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashDeskCode varchar(5) COLLATE NOCASE NOT NULL,
  TicketNumber integer, FirstDate datetime, LastDate datetime, Number integer GENERATED ALWAYS AS (TicketNumber),
  PRIMARY KEY (CompanyCode, CashDeskCode));
INSERT INTO LastTicketNumber (CompanyCode, CashDeskCode, TicketNumber, FirstDate, LastDate) VALUES
('01', 'C1', 120, '2025-12-20 09:00:00', '2026-01-05 18:30:00');
