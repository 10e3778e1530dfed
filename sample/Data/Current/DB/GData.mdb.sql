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
-- the cash desk models, and the companies whose tickets a model sells (the cash desk's session report headers)
CREATE TABLE CashDeskModel (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE CashDeskModelCompany (CashDeskModel_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashDeskModel_Code varchar(5) COLLATE NOCASE NOT NULL,
  Company_Code varchar(5) COLLATE NOCASE NOT NULL, PRIMARY KEY (CashDeskModel_CompanyCode, CashDeskModel_Code, Company_Code));
INSERT INTO CashDeskModel VALUES ('01', 'M1', 'Model 1');
INSERT INTO CashDeskModelCompany VALUES ('01', 'M1', '01');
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
-- a payment type the sample's shift does not use (the session reports list it with nothing)
INSERT INTO PaymentType (CompanyCode, Code, Label, DisplayOrder) VALUES ('01', 'CARD', 'Bank card', 3);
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
-- a contract customer buying on account (the cash desk's session term reports)
INSERT INTO ContractCustomer (CompanyCode, Code, Name) VALUES ('01', 'HOTEL', 'Hotel Alpina');
-- the calendars the reports can run over: a period's calendar (Calendar_Type 0: a user calendar) and its period type (PeriodType);
-- calendar C1 holds January 2025 as period type M01
ALTER TABLE Period ADD COLUMN Calendar_Type int NOT NULL DEFAULT 0;
ALTER TABLE Period ADD COLUMN Calendar_Code varchar(5) COLLATE NOCASE;
ALTER TABLE Period ADD COLUMN PeriodType_Code varchar(5) COLLATE NOCASE;
CREATE TABLE PeriodType (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Calendar_Type int NOT NULL DEFAULT 0, Calendar_Code varchar(5) COLLATE NOCASE NOT NULL,
  Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Calendar_Type, Calendar_Code, Code));
INSERT INTO Period (CompanyCode, Code, Label, StartDate, EndDate, Calendar_Type, Calendar_Code, PeriodType_Code) VALUES ('01', 'JAN25', 'January 2025', '2025-01-01 00:00:00', '2025-01-31 23:59:59', 0, 'C1', 'M01');
INSERT INTO PeriodType VALUES ('01', 0, 'C1', 'M01', 'January');
