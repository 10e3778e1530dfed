-- Online-order database GDta.mdb (data source GDta): the orders integrated into the accounts, as the
-- DTA order check reads them. DTA1 (60) is accounted for 40 only; DTA2 (40) is in the clients' orders.
CREATE TABLE IntegrationOrder (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, ConfirmationNumber varchar(20) COLLATE NOCASE NOT NULL, AccountingDate datetime,
  TotalAmount decimal(18,2) NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, ConfirmationNumber));
INSERT INTO IntegrationOrder VALUES ('01', 'DTA1', '2025-01-15 00:00:00', 60), ('01', 'DTA2', '2025-01-15 00:00:00', 40);
