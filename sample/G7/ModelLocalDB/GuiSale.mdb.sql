-- Model of the sale GUI's local database GuiSale.mdb (copied to Local\LocalDB\<season>): the control
-- record of each shift the cash desk stopped.
CREATE TABLE SCashStateControl (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL,
  UserCode varchar(5) COLLATE NOCASE, CashDeskCode varchar(5) COLLATE NOCASE, CashDeskModelCode varchar(5) COLLATE NOCASE, CreationDate datetime,
  PositionNumber smallint NOT NULL DEFAULT 0, AccountingDate datetime, NumFirstTicket int NOT NULL DEFAULT 0, NumLastTicket int NOT NULL DEFAULT 0,
  Status smallint NOT NULL DEFAULT 0, TurnOver float NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, InternalRef));
