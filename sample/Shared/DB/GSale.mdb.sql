-- The shared sale database GSale.mdb of every season (data source GSale; [SharedDB] of Admin\BrilaRix.ini): an open
-- shift of company 01 at the central desk C1 and one at cash desk D1, one sale each.
CREATE TABLE SCashState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL, UserCode varchar(5) COLLATE NOCASE,
  CashDeskCode varchar(5) COLLATE NOCASE, CashDeskModelCode varchar(5) COLLATE NOCASE, PositionNumber smallint, AccountingDate datetime, Status smallint,
  PRIMARY KEY (CompanyCode, InternalRef));
CREATE TABLE SOperation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL,
  CashDeskCode varchar(5) COLLATE NOCASE, OperationType smallint, Amount float, PRIMARY KEY (CompanyCode, SCashState_InternalRef, InternalRef));
INSERT INTO SCashState VALUES ('01', '01C120250116080000', 'ADMIN', 'C1', 'M1', 1, '2025-01-16 00:00:00', 0),
  ('01', '01D120250116080000', 'ADMIN', 'D1', 'M1', 2, '2025-01-16 00:00:00', 0);
INSERT INTO SOperation VALUES ('01', '01C120250116080000', 1, 'C1', 0, 20), ('01', '01D120250116080000', 1, 'D1', 0, 20);
