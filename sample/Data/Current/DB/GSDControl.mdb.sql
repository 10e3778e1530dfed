-- Access control's database GSDControl.mdb (data source GSDControl): the permissions it gave the online reservations
-- (a web cash desk's client id, the ticket item, the reservation number; the gates' cash desk, serial number and emitting company)
CREATE TABLE Permission (ClientId varchar(20) COLLATE NOCASE NOT NULL, TicketItemId varchar(30) COLLATE NOCASE NOT NULL, ReservationNumber varchar(30) COLLATE NOCASE NOT NULL,
  CashDeskCode varchar(20) COLLATE NOCASE, SerialNumber int NOT NULL, CompanyCode varchar(5) COLLATE NOCASE, PRIMARY KEY (ClientId, TicketItemId, ReservationNumber));
