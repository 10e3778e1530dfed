-- Clients' database GGCLient.mdb (data source GGCLient): the clients and their badges, and what sales wrote for
-- them (orders and their lines, payment orders, miles). One client with one order of two day passes.
CREATE TABLE Client (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Name varchar(50) COLLATE NOCASE, SurName varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE BadgeHisto (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, NumBadge varchar(34) COLLATE NOCASE NOT NULL, Client_Code varchar(10) COLLATE NOCASE, PRIMARY KEY (CompanyCode, NumBadge));
CREATE TABLE CurrentOrder (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Client_Code varchar(10) COLLATE NOCASE, TotalAmount float NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE SOOrder (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Order_Code varchar(10) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL, TicketCode varchar(5) COLLATE NOCASE, Quantity int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Order_Code, InternalRef));
CREATE TABLE SMIOrder (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Order_Code varchar(10) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL, Info varchar(255) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Order_Code, InternalRef));
CREATE TABLE PaymentOrder (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Order_Code varchar(10) COLLATE NOCASE, Amount float NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE MileHisto (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Client_Code varchar(10) COLLATE NOCASE NOT NULL, OperationDate datetime NOT NULL, Miles int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Client_Code, OperationDate));
INSERT INTO Client VALUES ('01', 'C0000001', 'Martin', 'Anne');
INSERT INTO CurrentOrder VALUES ('01', 'O1', 'C0000001', 40);
INSERT INTO SOOrder VALUES ('01', 'O1', 1, 'DAY', 2);
-- the online order a client's order came from (the DTA order check)
ALTER TABLE CurrentOrder ADD COLUMN ExternalRef varchar(20) COLLATE NOCASE;
UPDATE CurrentOrder SET ExternalRef = 'DTA2';
