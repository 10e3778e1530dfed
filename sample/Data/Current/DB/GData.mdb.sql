-- Main database GData.mdb (data source GData): the companies, their users (cashiers) with their
-- passwords and rights, and their cash desks, as the login reads them. One company without
-- licences (CompanyRight: none, every licence is off) and the dongle flag off, and its administrator ADMIN (password admin).
CREATE TABLE Company (Code varchar(5) COLLATE NOCASE NOT NULL PRIMARY KEY, Name varchar(50) COLLATE NOCASE, WithDongle bit NOT NULL DEFAULT 0);
CREATE TABLE CompanyRight (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, RightCode varchar(50) COLLATE NOCASE NOT NULL, PRIMARY KEY (CompanyCode, RightCode));
CREATE TABLE Cashier (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Name varchar(50) COLLATE NOCASE, Surname varchar(50) COLLATE NOCASE,
  Password varchar(10) COLLATE NOCASE, Administrator bit NOT NULL DEFAULT 0, StartCash float, AmountMonitoring bit NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE CashierRight (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashierCode varchar(5) COLLATE NOCASE NOT NULL, RightCode varchar(50) COLLATE NOCASE NOT NULL, PRIMARY KEY (CompanyCode, CashierCode, RightCode));
CREATE TABLE CashDesk (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Label varchar(50) COLLATE NOCASE, LockKey varchar(20) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Company (Code, Name, WithDongle) VALUES ('01', 'Company 1', 0);
INSERT INTO Cashier (CompanyCode, Code, Name, Surname, Password, Administrator) VALUES ('01', 'ADMIN', 'Administrator', '', 'admin', 1);
INSERT INTO CashierRight (CompanyCode, CashierCode, RightCode) VALUES ('01', 'ADMIN', 'SImport'), ('01', 'ADMIN', 'SExport'), ('01', 'ADMIN', 'SEUpdate');
