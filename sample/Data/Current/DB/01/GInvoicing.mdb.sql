-- Invoicing database of company 01 (data source GInvoicing01): the model's tables (G7\ModelDB\GInvoicing.mdb.sql) and
-- the company's settings: 30 days to pay from the end of the month; one invoice.
CREATE TABLE Config (CompanyCode varchar(5) COLLATE NOCASE NOT NULL PRIMARY KEY, Name varchar(50) COLLATE NOCASE, Logo image);
CREATE TABLE AdjAccount (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, Account varchar(20) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE GroupConfig (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE PaymentDateCalculation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, Days int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE StartPaymentDateCalculation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE LetterConfig (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Text varchar(255) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE Invoice (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Client_Code varchar(10) COLLATE NOCASE, Amount float NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Config (CompanyCode, Name) VALUES ('01', 'Company 1');
INSERT INTO PaymentDateCalculation VALUES ('01', '30D', '30 days', 30);
INSERT INTO StartPaymentDateCalculation VALUES ('01', 'EOM', 'End of month');
INSERT INTO Invoice VALUES ('01', 'F1', 'C0000001', 40);
