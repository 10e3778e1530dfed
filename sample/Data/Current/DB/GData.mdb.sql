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
-- a contract customer buying on account (the term books and the cash desk's session term reports)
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
-- the sale books (007): the day pass's unit D (a day) and its validity D/1 (one day), each counting one reference unit (RefUnit 0: a skier-day);
-- its product and customer types; the VAT (Tax, and its rate over time in TaxPeriod); the administrator's start cash, watched;
-- the extra informations (MoreInfo) asked at payment (COUNT, from the info list CNT of counters) and at sale (MCOWN, the card's issuer); the free reasons' list (FREE)
ALTER TABLE Ticket ADD COLUMN Unit_CompanyCode varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN Unit_Code varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN ProductType_CompanyCode varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN ProductType_Code varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN CustomerType_CompanyCode varchar(5) COLLATE NOCASE;
ALTER TABLE Ticket ADD COLUMN CustomerType_Code varchar(5) COLLATE NOCASE;
UPDATE Ticket SET Unit_CompanyCode = '01', Unit_Code = 'D', ProductType_CompanyCode = '01', ProductType_Code = 'SKI', CustomerType_CompanyCode = '01', CustomerType_Code = 'ADU'
  WHERE Code = 'DAY';
CREATE TABLE Unit (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, RefUnit int NOT NULL DEFAULT 0,
  NumberOfRefUnit float NOT NULL DEFAULT 1, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE Validity (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Usage int NOT NULL, Label varchar(50) COLLATE NOCASE,
  RefUnit int NOT NULL DEFAULT 0, NumberOfRefUnit float NOT NULL DEFAULT 1, PRIMARY KEY (CompanyCode, Code, Usage));
INSERT INTO Unit VALUES ('01', 'D', 'Day', 0, 1);
INSERT INTO Validity VALUES ('01', 'D', 1, 'One day', 0, 1);
CREATE TABLE ProductType (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE CustomerType (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
INSERT INTO ProductType VALUES ('01', 'SKI', 'Ski pass');
INSERT INTO CustomerType VALUES ('01', 'ADU', 'Adults');
CREATE TABLE Tax (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE TaxPeriod (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Tax_Code varchar(5) COLLATE NOCASE NOT NULL, StartDate datetime NOT NULL, Rate float NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, Tax_Code, StartDate));
INSERT INTO Tax VALUES ('01', 'VAT', 'Standard rate');
INSERT INTO TaxPeriod VALUES ('01', 'VAT', '2020-01-01 00:00:00', 25);
UPDATE Cashier SET StartCash = 100, AmountMonitoring = 1 WHERE Code = 'ADMIN';
CREATE TABLE MoreInfo (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE,
  InfoListCode varchar(5) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE InfoListItem (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InfoList_Code varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL,
  Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, InfoList_Code, Code));
INSERT INTO MoreInfo VALUES ('01', 'COUNT', 'Counter', 'CNT'), ('01', 'MCOWN', 'Card issuer', NULL);
INSERT INTO InfoListItem VALUES ('01', 'CNT', 'A', 'Counter A'), ('01', 'FREE', 'STAFF', 'Staff');
-- the tariff list (007's ticket detail list): a ticket's unit range (MinUnit..MaxUnit); the day pass's tariff in price group ADULT (PriceGroupTicket),
-- the extra information asked when it is sold, its printing format and its ticket supports (the default one on the tariff, another one listed)
ALTER TABLE Ticket ADD COLUMN MaxUnit smallint NOT NULL DEFAULT 1;
CREATE TABLE PriceGroupTicket (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_MinUnit smallint NOT NULL DEFAULT 1, Printable bit NOT NULL DEFAULT 1, Duplicate bit NOT NULL DEFAULT 0, PriceMode int NOT NULL DEFAULT 0,
  Tax_CompanyCode varchar(5) COLLATE NOCASE, TaxCode varchar(5) COLLATE NOCASE, DefaultPrice bit NOT NULL DEFAULT 0, ProrataPrice bit NOT NULL DEFAULT 0, Discount bit NOT NULL DEFAULT 0,
  Valid bit NOT NULL DEFAULT 1, Duration float NOT NULL DEFAULT 0, DurationUnit int NOT NULL DEFAULT 0, ValidityDateType int NOT NULL DEFAULT 0, ValidityDate datetime, EndSeason bit NOT NULL DEFAULT 0,
  Calendar_CompanyCode varchar(5) COLLATE NOCASE, Calendar_Code varchar(5) COLLATE NOCASE, PermissionType int, PermissionNumberOfUnits int, DepositAllowed bit NOT NULL DEFAULT 0,
  Support_CompanyCode varchar(5) COLLATE NOCASE, Support_Code varchar(5) COLLATE NOCASE, PRIMARY KEY (CompanyCode, PriceGroup_Code, Ticket_Code, Ticket_MinUnit));
INSERT INTO PriceGroupTicket (CompanyCode, PriceGroup_CompanyCode, PriceGroup_Code, Ticket_Code, Ticket_MinUnit, Tax_CompanyCode, TaxCode, Duration, DurationUnit, Support_CompanyCode, Support_Code)
  VALUES ('01', '01', 'ADULT', 'DAY', 1, '01', 'VAT', 1, 1, '01', 'CARD');
CREATE TABLE PriceGroupTicketMoreInfo (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_MinUnit smallint NOT NULL, MoreInfo_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, MoreInfo_Code varchar(5) COLLATE NOCASE NOT NULL);
CREATE TABLE PriceGroupLinkTicket (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_Code varchar(5) COLLATE NOCASE NOT NULL, MTicket_CompanyCode varchar(5) COLLATE NOCASE NOT NULL,
  MTicket_Code varchar(5) COLLATE NOCASE NOT NULL, MTicket_MinUnit smallint NOT NULL, LTicket_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, LTicket_Code varchar(5) COLLATE NOCASE NOT NULL,
  LTicket_MinUnit smallint NOT NULL, Quantity int NOT NULL DEFAULT 1);
CREATE TABLE PriceGroupTicketPrintFormat (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_MinUnit smallint NOT NULL, PrintingFormat_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PrintingFormat_Code varchar(5) COLLATE NOCASE NOT NULL);
CREATE TABLE PriceGroupTicketSupport (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PriceGroup_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_MinUnit smallint NOT NULL, Support_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Support_Code varchar(5) COLLATE NOCASE NOT NULL);
INSERT INTO PriceGroupTicketMoreInfo VALUES ('01', 'ADULT', 'DAY', 1, '01', 'MCOWN');
INSERT INTO PriceGroupTicketPrintFormat VALUES ('01', 'ADULT', 'DAY', 1, '01', 'F1');
INSERT INTO PriceGroupTicketSupport VALUES ('01', 'ADULT', 'DAY', 1, '01', 'CARD'), ('01', 'ADULT', 'DAY', 1, '01', 'PAPER');
-- the paper stock (Stock) and the paper each cash desk model is given (CashDeskModelPaper): the stock books
CREATE TABLE Stock (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Paper_Code varchar(5) COLLATE NOCASE NOT NULL, Quantity int NOT NULL DEFAULT 0);
CREATE TABLE CashDeskModelPaper (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashDeskModel_Code varchar(5) COLLATE NOCASE NOT NULL,
  Paper_Code varchar(5) COLLATE NOCASE NOT NULL, Quantity int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, CashDeskModel_Code, Paper_Code));
INSERT INTO Stock VALUES ('01', 'P1', 1000);
INSERT INTO CashDeskModelPaper VALUES ('01', 'M1', 'P1', 100);
-- the more infos a sale can carry (the term book's room number)
CREATE TABLE IF NOT EXISTS MoreInfo (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
INSERT INTO MoreInfo (CompanyCode, Code, Label) VALUES ('01', 'ROOM', 'Room');
-- what the online sales (001) read: the more infos linked to a ticket in a price group, in order, mandatory or filled from the client, and
-- their days (the client's name); how tickets are linked there; the more infos' kinds (MIType: a photo is 1); the info lists' items (CTYPE: the
-- client types); the term payment's company; a contract customer's order entry; the miles a loyalty card's management model gives per ticket
ALTER TABLE PriceGroupTicketMoreInfo ADD COLUMN SortOrder int NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupTicketMoreInfo ADD COLUMN Mandatory bit NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupTicketMoreInfo ADD COLUMN FromClient bit NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupTicketMoreInfo ADD COLUMN ValidFrom datetime;
ALTER TABLE PriceGroupTicketMoreInfo ADD COLUMN ValidTo datetime;
INSERT INTO PriceGroupTicketMoreInfo VALUES ('01', 'ADULT', 'DAY', 1, '01', 'NAME', 1, 0, 1, NULL, NULL);
ALTER TABLE PriceGroupLinkTicket ADD COLUMN LinkType int NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupLinkTicket ADD COLUMN SeparateSale bit NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupLinkTicket ADD COLUMN IsInList bit NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupLinkTicket ADD COLUMN LinkInCascade bit NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupLinkTicket ADD COLUMN DurationType smallint NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupLinkTicket ADD COLUMN IsActuallySeparate bit NOT NULL DEFAULT 0;
ALTER TABLE PriceGroupLinkTicket ADD COLUMN PriceIsForDepositPart bit NOT NULL DEFAULT 0;
ALTER TABLE MoreInfo ADD COLUMN MIType int NOT NULL DEFAULT 0;
INSERT INTO MoreInfo (CompanyCode, Code, Label, MIType) VALUES ('01', 'NAME', 'Name', 0), ('01', 'PHOTO', 'Photo', 1);
INSERT INTO InfoListItem VALUES ('01', 'CTYPE', 'PRIV', 'Private'), ('01', 'CTYPE', 'PRO', 'Professional');
ALTER TABLE Config ADD COLUMN TermPayment_CompanyCode varchar(5) COLLATE NOCASE;
UPDATE Config SET TermPayment_CompanyCode = '01';
ALTER TABLE ContractCustomer ADD COLUMN OrderEntry bit NOT NULL DEFAULT 0;
CREATE TABLE LoyaltyRule (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, ManagementModel varchar(10) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL,
  Ticket_MinUnit smallint NOT NULL DEFAULT 1, Miles int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, ManagementModel, Ticket_Code, Ticket_MinUnit));
INSERT INTO LoyaltyRule VALUES ('01', 'MILES', 'DAY', 1, 10);
