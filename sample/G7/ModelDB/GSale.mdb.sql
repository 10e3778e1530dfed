-- Model of the shared sale database GSale.mdb (data source GSale): the shifts of every cash desk,
-- emptied by the admin's resets (all of it, or the rows of one cash desk).
CREATE TABLE SCashState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL, UserCode varchar(5) COLLATE NOCASE,
  CashDeskCode varchar(5) COLLATE NOCASE, CashDeskModelCode varchar(5) COLLATE NOCASE, PositionNumber smallint, AccountingDate datetime, Status smallint,
  PRIMARY KEY (CompanyCode, InternalRef));
CREATE TABLE SOperation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL,
  CashDeskCode varchar(5) COLLATE NOCASE, OperationType smallint, Amount float, PRIMARY KEY (CompanyCode, SCashState_InternalRef, InternalRef));
