-- Rental database GGRental.mdb (data source GGRental): the rentals, their history and the guarantees left for them.
-- One rental of a client, with its guarantee.
CREATE TABLE Rental (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, ClientCode varchar(10) COLLATE NOCASE, StartDate datetime, EndDate datetime, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE RentalHisto (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Rental_Code varchar(10) COLLATE NOCASE NOT NULL, OperationDate datetime NOT NULL, Status smallint NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Rental_Code, OperationDate));
CREATE TABLE Guarantee (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Rental_Code varchar(10) COLLATE NOCASE NOT NULL, Amount float NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Rental_Code));
INSERT INTO Rental VALUES ('01', 'R1', 'C0000001', '2025-01-15 09:00:00', '2025-01-15 17:00:00');
INSERT INTO RentalHisto VALUES ('01', 'R1', '2025-01-15 09:00:00', 1);
INSERT INTO Guarantee VALUES ('01', 'R1', 50);
