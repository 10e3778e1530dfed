-- Model of a company's invoicing database GInvoicing.mdb: its settings tables and its invoices, empty (a season's
-- copy keeps the settings, CleanInvoicing and CopyConfInvoicing carry them over).
CREATE TABLE Config (CompanyCode varchar(5) COLLATE NOCASE NOT NULL PRIMARY KEY, Name varchar(50) COLLATE NOCASE, Logo image);
CREATE TABLE AdjAccount (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, Account varchar(20) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE GroupConfig (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE PaymentDateCalculation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, Days int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE StartPaymentDateCalculation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE LetterConfig (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Text varchar(255) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE Invoice (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, Client_Code varchar(10) COLLATE NOCASE, Amount float NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
