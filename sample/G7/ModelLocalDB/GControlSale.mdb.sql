-- Model of the admin's control register GControlSale.mdb (Admin\BrilaRix.ini [Database] GControlSale; copied to
-- Local\LocalDB\<season>): each shift of the cash desks with its progress (Status flags, ControlState).
CREATE TABLE CCashState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL,
  UserCode varchar(5) COLLATE NOCASE, CashDeskCode varchar(5) COLLATE NOCASE, CashDeskModelCode varchar(5) COLLATE NOCASE, CreationDate datetime,
  PositionNumber smallint NOT NULL DEFAULT 0, AccountingDate datetime, NumFirstTicket int NOT NULL DEFAULT 0, NumLastTicket int NOT NULL DEFAULT 0,
  Status smallint NOT NULL DEFAULT 0, TurnOver float NOT NULL DEFAULT 0, IsAjusted bit NOT NULL DEFAULT 0, ControlState smallint NOT NULL DEFAULT 0,
  Comment varchar(255) COLLATE NOCASE, PRIMARY KEY (CompanyCode, InternalRef));
