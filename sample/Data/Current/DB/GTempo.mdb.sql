-- Prepaid card database GTempo.mdb (data source GTempo): the ticket sold as the prepaid card (ManagementModel); the tempo book
-- counts its sales (the card's number and issuer in the sale's more infos MCNUM, MCOWN) against the card's credits.
CREATE TABLE ManagementModel (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Ticket_Code varchar(5) COLLATE NOCASE NOT NULL, Ticket_Usage int NOT NULL DEFAULT 1,
  PRIMARY KEY (CompanyCode, Ticket_Code));
INSERT INTO ManagementModel VALUES ('01', 'DAY', 1);
