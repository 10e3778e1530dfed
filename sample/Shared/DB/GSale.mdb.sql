-- The shared sale database GSale.mdb of every season (data source GSale; [SharedDB] of Admin\BrilaRix.ini), empty.
CREATE TABLE SCashState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL, UserCode varchar(5) COLLATE NOCASE,
  CashDeskCode varchar(5) COLLATE NOCASE, CashDeskModelCode varchar(5) COLLATE NOCASE, PositionNumber smallint, AccountingDate datetime, Status smallint,
  PRIMARY KEY (CompanyCode, InternalRef));
CREATE TABLE SOperation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL,
  CashDeskCode varchar(5) COLLATE NOCASE, OperationType smallint, Amount float, PRIMARY KEY (CompanyCode, SCashState_InternalRef, InternalRef));
