-- GuiSale.mdb of season S2025: the control record of the sample shift DB\01\20250115\01-ADMIN-M1-D1-1.mdb
-- (Status 6: stopped and transmitted).
CREATE TABLE SCashStateControl (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL,
  UserCode varchar(5) COLLATE NOCASE, CashDeskCode varchar(5) COLLATE NOCASE, CashDeskModelCode varchar(5) COLLATE NOCASE, CreationDate datetime,
  PositionNumber smallint NOT NULL DEFAULT 0, AccountingDate datetime, NumFirstTicket int NOT NULL DEFAULT 0, NumLastTicket int NOT NULL DEFAULT 0,
  Status smallint NOT NULL DEFAULT 0, TurnOver float NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, InternalRef));
INSERT INTO SCashStateControl VALUES ('01', '01D120250115080000', 'ADMIN', 'D1', 'M1', '2025-01-15 08:00:00', 1, '2025-01-15 00:00:00', 1, 2, 6, 40);
