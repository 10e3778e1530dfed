-- Main database GData.mdb (data source GData): the companies, their users (cashiers) with their
-- passwords and rights, and their cash desks, as the login reads them. One company without
-- licences (CompanyRight: none, every licence is off) and the dongle flag off, and its administrator ADMIN (password admin).
CREATE TABLE Company (Code varchar(5) COLLATE NOCASE NOT NULL PRIMARY KEY, Name varchar(50) COLLATE NOCASE, WithDongle bit NOT NULL DEFAULT 0);
CREATE TABLE CompanyRight (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, RightCode varchar(50) COLLATE NOCASE NOT NULL, PRIMARY KEY (CompanyCode, RightCode));
CREATE TABLE Cashier (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Name varchar(50) COLLATE NOCASE, Surname varchar(50) COLLATE NOCASE,
  Password varchar(10) COLLATE NOCASE, Administrator bit NOT NULL DEFAULT 0, StartCash float, AmountMonitoring bit NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE CashierRight (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashierCode varchar(5) COLLATE NOCASE NOT NULL, RightCode varchar(50) COLLATE NOCASE NOT NULL, PRIMARY KEY (CompanyCode, CashierCode, RightCode));
CREATE TABLE CashDesk (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, LockKey varchar(20) COLLATE NOCASE,
  TypeCode integer NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
-- the cash desks whose site profile fixes their databases' settings (none)
CREATE TABLE SiteProfile (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashDeskCode varchar(5) COLLATE NOCASE NOT NULL, PRIMARY KEY (CompanyCode, CashDeskCode));
CREATE TABLE Config (StartDate datetime, EndDate datetime, TermPayment_Code varchar(5) COLLATE NOCASE, MainCurrencyCode varchar(5) COLLATE NOCASE, SecondCurrencyCode varchar(5) COLLATE NOCASE);
CREATE TABLE Currency (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, CodeAlpha varchar(3) COLLATE NOCASE, Label varchar(50) COLLATE NOCASE,
  Rate float NOT NULL DEFAULT 1, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE Ticket (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Usage int NOT NULL DEFAULT 1, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code, Usage));
CREATE TABLE PriceGroup (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE PaymentType (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE ContractCustomer (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Name varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE Period (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, StartDate datetime, EndDate datetime, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Company (Code, Name, WithDongle) VALUES ('01', 'Company 1', 0);
INSERT INTO Cashier (CompanyCode, Code, Name, Surname, Password, Administrator) VALUES ('01', 'ADMIN', 'Administrator', '', 'admin', 1);
INSERT INTO CashierRight (CompanyCode, CashierCode, RightCode) VALUES ('01', 'ADMIN', 'SImport'), ('01', 'ADMIN', 'SExport'), ('01', 'ADMIN', 'SEUpdate');
INSERT INTO CashDesk (CompanyCode, Code, Label, LockKey, TypeCode) VALUES ('01', 'C1', 'Central desk', NULL, 1);
INSERT INTO Config (StartDate, EndDate, TermPayment_Code, MainCurrencyCode, SecondCurrencyCode) VALUES ('2025-10-01 00:00:00', '2026-05-31 23:59:59', 'TP', 'EUR', NULL);
INSERT INTO Currency (CompanyCode, Code, CodeAlpha, Label) VALUES ('01', 'EUR', 'EUR', 'Euro');
INSERT INTO Ticket (CompanyCode, Code, Usage, Label) VALUES ('01', 'DAY', 1, 'Day pass');
INSERT INTO PriceGroup (CompanyCode, Code, Label) VALUES ('01', 'ADULT', 'Adult');
INSERT INTO PaymentType (CompanyCode, Code, Label) VALUES ('01', 'CASH', 'Cash'), ('01', 'TP', 'Term payment');
INSERT INTO Period (CompanyCode, Code, Label, StartDate, EndDate) VALUES ('01', 'HS', 'High season', '2025-12-20 00:00:00', '2026-01-05 23:59:59'), ('01', 'LS', 'Low season', '2026-01-06 00:00:00', '2026-04-30 23:59:59');
-- what the reports (007) read besides: a ticket's smallest unit
ALTER TABLE Ticket ADD COLUMN MinUnit smallint NOT NULL DEFAULT 1;
-- and a payment type's place in the lists and its kind
ALTER TABLE PaymentType ADD COLUMN DisplayOrder int NOT NULL DEFAULT 0;
ALTER TABLE PaymentType ADD COLUMN PrincipalCurrency bit NOT NULL DEFAULT 1;
ALTER TABLE PaymentType ADD COLUMN Sale bit NOT NULL DEFAULT 1;
ALTER TABLE PaymentType ADD COLUMN SelectCurrency bit NOT NULL DEFAULT 0;
UPDATE PaymentType SET DisplayOrder = 1 WHERE Code = 'CASH';
UPDATE PaymentType SET DisplayOrder = 2 WHERE Code = 'TP';
-- the ticket paper kept in stock at the cash desks
CREATE TABLE Paper (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, Price float NOT NULL DEFAULT 0,
  CurrencyCode varchar(5) COLLATE NOCASE, CashDeskStock bit NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Paper VALUES ('01', 'P1', 'Ticket card', 0.5, 'EUR', 1);
-- ticket groups (TGroup, GroupType_Code ACC, SKI, STAT or TYPE) and the tickets in them: the day pass is in two ski-card groups
CREATE TABLE TGroup (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE,
  GroupType_Code varchar(5) COLLATE NOCASE NOT NULL, PRIMARY KEY (CompanyCode, GroupType_Code, Code));
CREATE TABLE GroupTicket (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_MinUnit smallint NOT NULL DEFAULT 1,
  Group_Type varchar(5) COLLATE NOCASE NOT NULL, Group_Code varchar(5) COLLATE NOCASE NOT NULL, PRIMARY KEY (CompanyCode, Ticket_Code, Ticket_MinUnit, Group_Type, Group_Code));
INSERT INTO TGroup VALUES ('01', 'SKI1', 'Ski area 1', 'SKI'), ('01', 'SKI2', 'Ski area 2', 'SKI');
INSERT INTO GroupTicket VALUES ('01', 'DAY', 1, 'SKI', 'SKI1'), ('01', 'DAY', 1, 'SKI', 'SKI2');
-- a contract customer's type and contract
ALTER TABLE ContractCustomer ADD COLUMN CustomerType varchar(5) COLLATE NOCASE;
ALTER TABLE ContractCustomer ADD COLUMN ContractType int NOT NULL DEFAULT 0;
ALTER TABLE ContractCustomer ADD COLUMN Contract_Code varchar(5) COLLATE NOCASE;
-- the calendars the reports can run over: a period's calendar (Calendar_Type 0: a user calendar) and its period type (PeriodType);
-- calendar C1 holds January 2025 as period type M01
ALTER TABLE Period ADD COLUMN Calendar_Type int NOT NULL DEFAULT 0;
ALTER TABLE Period ADD COLUMN Calendar_Code varchar(5) COLLATE NOCASE;
ALTER TABLE Period ADD COLUMN PeriodType_Code varchar(5) COLLATE NOCASE;
CREATE TABLE PeriodType (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Calendar_Type int NOT NULL DEFAULT 0, Calendar_Code varchar(5) COLLATE NOCASE NOT NULL,
  Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Calendar_Type, Calendar_Code, Code));
INSERT INTO Period (CompanyCode, Code, Label, StartDate, EndDate, Calendar_Type, Calendar_Code, PeriodType_Code) VALUES ('01', 'JAN25', 'January 2025', '2025-01-01 00:00:00', '2025-01-31 23:59:59', 0, 'C1', 'M01');
INSERT INTO PeriodType VALUES ('01', 0, 'C1', 'M01', 'January');
-- what the online sales (001) read: a ticket's tax, unit, validity and printing; the units; the taxes' rates by date;
-- the tickets a price group sells, the more infos and tickets linked to them there; the more infos; the cash desk models
-- (pick-up points); the info lists' items (CTYPE: the client types); the term payment's company; a contract customer's order entry;
-- the miles a loyalty card's management model gives per ticket
ALTER TABLE Ticket ADD COLUMN Tax_CompanyCode varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN TaxCode varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN Unit_CompanyCode varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN Unit_Code varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN ValidityDateType int NOT NULL DEFAULT 0;
ALTER TABLE Ticket ADD COLUMN Duration float NOT NULL DEFAULT 0;
ALTER TABLE Ticket ADD COLUMN DurationUnit int NOT NULL DEFAULT 0;
ALTER TABLE Ticket ADD COLUMN EndSeason bit NOT NULL DEFAULT 0;
ALTER TABLE Ticket ADD COLUMN ValidityDate datetime;
ALTER TABLE Ticket ADD COLUMN Printable bit NOT NULL DEFAULT 1;
UPDATE Ticket SET Tax_CompanyCode = '01', TaxCode = 'VAT', Unit_CompanyCode = '01', Unit_Code = 'D' WHERE Code = 'DAY';
CREATE TABLE Unit (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE,
  NumberOfRefUnit float NOT NULL DEFAULT 1, RefUnit int NOT NULL DEFAULT 1, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Unit VALUES ('01', 'D', 'Day', 1, 1);
CREATE TABLE Tax (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, StartDate datetime NOT NULL, Rate float NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Code, StartDate));
INSERT INTO Tax VALUES ('01', 'VAT', '2024-01-01 00:00:00', 7.7), ('01', 'VAT', '2025-01-01 00:00:00', 8.1);
CREATE TABLE PGTicket (PriceGroup_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_MinUnit smallint NOT NULL DEFAULT 1,
  PRIMARY KEY (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit));
INSERT INTO PGTicket VALUES ('01', 'ADULT', '01', 'DAY', 1);
CREATE TABLE MoreInfo (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE,
  MIType int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
INSERT INTO MoreInfo VALUES ('01', 'NAME', 'Name', 0), ('01', 'PHOTO', 'Photo', 1);
CREATE TABLE PGTicketMoreInfo (PriceGroup_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_MinUnit smallint NOT NULL DEFAULT 1,
  MoreInfo_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, MoreInfo_Code varchar(5) COLLATE NOCASE NOT NULL, SortOrder int NOT NULL DEFAULT 0,
  Mandatory bit NOT NULL DEFAULT 0, FromClient bit NOT NULL DEFAULT 0, ValidFrom datetime, ValidTo datetime,
  PRIMARY KEY (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit, MoreInfo_CompanyCode, MoreInfo_Code));
INSERT INTO PGTicketMoreInfo VALUES ('01', 'ADULT', '01', 'DAY', 1, '01', 'NAME', 1, 0, 1, NULL, NULL);
CREATE TABLE PGLinkTicket (PriceGroup_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_MinUnit smallint NOT NULL DEFAULT 1,
  Linked_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Linked_Code varchar(5) COLLATE NOCASE NOT NULL, Linked_MinUnit smallint NOT NULL DEFAULT 1,
  LinkType int NOT NULL DEFAULT 0, SeparateSale bit NOT NULL DEFAULT 0, IsInList bit NOT NULL DEFAULT 0, LinkInCascade bit NOT NULL DEFAULT 0,
  DurationType smallint NOT NULL DEFAULT 0, IsActuallySeparate bit NOT NULL DEFAULT 0, PriceIsForDepositPart bit NOT NULL DEFAULT 0,
  PRIMARY KEY (PriceGroup_CompanyCode, PriceGroup_Code, Ticket_CompanyCode, Ticket_Code, Ticket_MinUnit, Linked_CompanyCode, Linked_Code, Linked_MinUnit));
CREATE TABLE CashDeskModel (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE,
  PRIMARY KEY (CompanyCode, Code));
INSERT INTO CashDeskModel VALUES ('01', 'M1', 'Ticket office');
CREATE TABLE InfoListItem (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InfoList_Code varchar(10) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL,
  Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, InfoList_Code, Code));
INSERT INTO InfoListItem VALUES ('01', 'CTYPE', 'PRIV', 'Private'), ('01', 'CTYPE', 'PRO', 'Professional');
ALTER TABLE Config ADD COLUMN TermPayment_CompanyCode varchar(5) COLLATE NOCASE;
UPDATE Config SET TermPayment_CompanyCode = '01';
ALTER TABLE ContractCustomer ADD COLUMN OrderEntry bit NOT NULL DEFAULT 0;
CREATE TABLE LoyaltyRule (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, ManagementModel varchar(10) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_MinUnit smallint NOT NULL DEFAULT 1, Miles int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, ManagementModel, Ticket_Code, Ticket_MinUnit));
INSERT INTO LoyaltyRule VALUES ('01', 'MILES', 'DAY', 1, 10);
