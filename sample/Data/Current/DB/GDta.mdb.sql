-- Online-order database GDta.mdb (data source GDta): what the online sale channel (DTA) hands over and
-- what the integration (001) writes back. An order is pending while its AccountingDate is null; the
-- integration sets it. IntegrationOrder (the DTA order check, 007) is the integrated orders.
-- Codes (GDta.GDeclaration): OrderItem.OperationType 0 sale, 1 cancellation; IntegrationStatus 0 not
-- integrated, 1 integrated; OrderItemType 0 ticket item, 1 group item; Config.ACType 0 none, 1 370,
-- 2 HS2; attribute Type 0 text, 1 picture; Contact.ContactType B2C, B2B or other; Gender 0 male,
-- 1 female; TicketItem.IdentificationType 0 serial number, 1 coupled by number, 2 none (no data carrier).
CREATE TABLE Config (CompanyCode varchar(5) COLLATE NOCASE NOT NULL PRIMARY KEY, SaleTimeLimit datetime, B2CPaymentTypeCompanyCode varchar(5) COLLATE NOCASE,
  B2CPaymentTypeCode varchar(5) COLLATE NOCASE, B2CPaymentMoreInfoCode varchar(5) COLLATE NOCASE, ACType smallint NOT NULL DEFAULT 0,
  OrderPaymentTypeCompanyCode varchar(5) COLLATE NOCASE, OrderPaymentTypeCode varchar(5) COLLATE NOCASE);
CREATE TABLE Partner (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, CashDeskCode varchar(5) COLLATE NOCASE,
  UserCode varchar(5) COLLATE NOCASE, Anonymous_CompanyCode varchar(5) COLLATE NOCASE, Anonymous_ContactID varchar(20) COLLATE NOCASE, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE Contract (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Code varchar(10) COLLATE NOCASE NOT NULL, CashDeskModelCode varchar(5) COLLATE NOCASE,
  PRIMARY KEY (CompanyCode, Code));
CREATE TABLE PartnerContract (Partner_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Partner_Code varchar(10) COLLATE NOCASE NOT NULL,
  Contract_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Contract_Code varchar(10) COLLATE NOCASE NOT NULL,
  PRIMARY KEY (Partner_CompanyCode, Partner_Code, Contract_CompanyCode, Contract_Code));
CREATE TABLE PartnerB2B (Partner_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Partner_Code varchar(10) COLLATE NOCASE NOT NULL, B2BCode varchar(20) COLLATE NOCASE NOT NULL,
  ContractCustomer_CompanyCode varchar(5) COLLATE NOCASE, ContractCustomer_Code varchar(5) COLLATE NOCASE, PayOnCredit bit NOT NULL DEFAULT 0,
  PRIMARY KEY (Partner_CompanyCode, Partner_Code, B2BCode));
CREATE TABLE PublishedTicket (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef int NOT NULL, Contract_CompanyCode varchar(5) COLLATE NOCASE NOT NULL,
  Contract_Code varchar(10) COLLATE NOCASE NOT NULL, ProductID varchar(20) COLLATE NOCASE NOT NULL, ConsumerCategoryID varchar(20) COLLATE NOCASE NOT NULL,
  PriceCategoryID varchar(20) COLLATE NOCASE NOT NULL, PriceGroupCompanyCode varchar(5) COLLATE NOCASE, PriceGroupCode varchar(5) COLLATE NOCASE,
  TicketCompanyCode varchar(5) COLLATE NOCASE, TicketCode varchar(5) COLLATE NOCASE, TicketMinUnit smallint NOT NULL DEFAULT 1, TicketUsage smallint NOT NULL DEFAULT 1,
  IsControlled bit NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, InternalRef));
CREATE TABLE PublishedProperty (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PublishedTicket_InternalRef int NOT NULL, PKey varchar(20) COLLATE NOCASE NOT NULL,
  PValue varchar(50), PRIMARY KEY (CompanyCode, PublishedTicket_InternalRef, PKey));
CREATE TABLE [370WebCashDesk] (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, ID int NOT NULL, ClientID varchar(20), PRIMARY KEY (CompanyCode, ID));
CREATE TABLE Contact (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, ContactID varchar(20) COLLATE NOCASE NOT NULL, ContactType varchar(5) COLLATE NOCASE,
  UpdateNeeded bit NOT NULL DEFAULT 0, ClientCode varchar(10) COLLATE NOCASE, DTAContactID varchar(20), FirstName varchar(50), LastName varchar(50),
  Gender smallint NOT NULL DEFAULT 0, BirthDate datetime, MobilePhone varchar(30), Phone varchar(30), EMail varchar(80), AcceptsMailing bit NOT NULL DEFAULT 0,
  Photo blob, ContractCustomer_CompanyCode varchar(5) COLLATE NOCASE, ContractCustomer_Code varchar(5) COLLATE NOCASE, PayOnCredit bit NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, ContactID));
CREATE TABLE ContactAttribute (Contact_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Contact_ContactID varchar(20) COLLATE NOCASE NOT NULL,
  AKey varchar(30) COLLATE NOCASE NOT NULL, StringValue varchar(255), PRIMARY KEY (Contact_CompanyCode, Contact_ContactID, AKey));
CREATE TABLE Address (Contact_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, Contact_ContactID varchar(20) COLLATE NOCASE NOT NULL, AddressID int NOT NULL,
  FirstAddress varchar(50), SecondAddress varchar(50), ThirdAddress varchar(50), FourthAddress varchar(50), Region varchar(50), PostalCode varchar(10),
  City varchar(50), Country varchar(5), PRIMARY KEY (Contact_CompanyCode, Contact_ContactID, AddressID));
CREATE TABLE [Order] (InternalRef varchar(36) COLLATE NOCASE NOT NULL PRIMARY KEY, OrderID varchar(20), ConfirmationNumber varchar(20) COLLATE NOCASE,
  VoucherNumber varchar(20), Contract_CompanyCode varchar(5) COLLATE NOCASE, Contract_Code varchar(10) COLLATE NOCASE, Partner_CompanyCode varchar(5) COLLATE NOCASE,
  Partner_Code varchar(10) COLLATE NOCASE, TicketSellerID varchar(20) COLLATE NOCASE, Contact_CompanyCode varchar(5) COLLATE NOCASE,
  Contact_ContactID varchar(20) COLLATE NOCASE, PaymentTransactionCode varchar(30), OrderDate datetime, InsertDate datetime, AccountingDate datetime,
  TotalAmount decimal(18,2) NOT NULL DEFAULT 0);
CREATE TABLE OrderAttribute (Order_InternalRef varchar(36) COLLATE NOCASE NOT NULL, AKey varchar(30) COLLATE NOCASE NOT NULL, Type smallint NOT NULL DEFAULT 0,
  StringValue varchar(255), ImageValue blob, PRIMARY KEY (Order_InternalRef, AKey));
CREATE TABLE OrderItem (Order_InternalRef varchar(36) COLLATE NOCASE NOT NULL, OrderItemID varchar(20) COLLATE NOCASE NOT NULL, MainOrderItemID varchar(20) NOT NULL DEFAULT '0',
  Contact_CompanyCode varchar(5) COLLATE NOCASE, Contact_ContactID varchar(20) COLLATE NOCASE, ProductID varchar(20) COLLATE NOCASE, ConsumerCategoryID varchar(20) COLLATE NOCASE,
  PriceCategoryID varchar(20) COLLATE NOCASE, ValidityStartDate datetime, TicketPrice float NOT NULL DEFAULT 0, Quantity int NOT NULL DEFAULT 1,
  CanceledQuantity int NOT NULL DEFAULT 0, CurrencyCode varchar(5) COLLATE NOCASE, IsDepotTicket bit NOT NULL DEFAULT 0, OperationType smallint NOT NULL DEFAULT 0,
  OrderType smallint NOT NULL DEFAULT 0, OrderItemType smallint NOT NULL DEFAULT 0, IntegrationStatus smallint NOT NULL DEFAULT 0, ReservationNumber varchar(30),
  SuccessfulFlag bit NOT NULL DEFAULT 1, ErrorCode int NOT NULL DEFAULT 0, ErrorMessage varchar(255), PRIMARY KEY (Order_InternalRef, OrderItemID));
CREATE TABLE OrderItemAttribute (Order_InternalRef varchar(36) COLLATE NOCASE NOT NULL, OrderItemID varchar(20) COLLATE NOCASE NOT NULL, AKey varchar(30) COLLATE NOCASE NOT NULL,
  Type smallint NOT NULL DEFAULT 0, StringValue varchar(255), ImageValue blob, PRIMARY KEY (Order_InternalRef, OrderItemID, AKey));
CREATE TABLE TicketItem (Order_InternalRef varchar(36) COLLATE NOCASE NOT NULL, OrderItemID varchar(20) COLLATE NOCASE NOT NULL, TicketItemID varchar(20) COLLATE NOCASE NOT NULL,
  Contact_CompanyCode varchar(5) COLLATE NOCASE, Contact_ContactID varchar(20) COLLATE NOCASE, IntegrationStatus smallint NOT NULL DEFAULT 0, IsCanceled bit NOT NULL DEFAULT 0,
  TicketNumber int NOT NULL DEFAULT 0, Identification varchar(30), IdentificationType smallint NOT NULL DEFAULT 0, ReservationNumber varchar(30),
  ACReservationNumber varchar(30), PermissionSerialNumber varchar(30), ACPermissionSerialNumber varchar(30), ErrorCode int NOT NULL DEFAULT 0, ErrorMessage varchar(255),
  PRIMARY KEY (Order_InternalRef, TicketItemID));
CREATE TABLE TicketItemAttribute (Order_InternalRef varchar(36) COLLATE NOCASE NOT NULL, TicketItemID varchar(20) COLLATE NOCASE NOT NULL, AKey varchar(30) COLLATE NOCASE NOT NULL,
  Type smallint NOT NULL DEFAULT 0, StringValue varchar(255), ImageValue blob, PRIMARY KEY (Order_InternalRef, TicketItemID, AKey));
CREATE VIEW IntegrationOrder AS SELECT Contract_CompanyCode AS CompanyCode, ConfirmationNumber, AccountingDate, TotalAmount FROM [Order] WHERE AccountingDate IS NOT NULL;
-- Company 01 sells online through partner WEB (cash desk C1, user ADMIN) its contract SKI (cash desk model M1): a day pass,
-- adult, paid by card (CASH), controlled at the gates (370); orders are integrated up to the day before at 18:00.
INSERT INTO Config VALUES ('01', '1899-12-30 18:00:00', '01', 'CASH', NULL, 1, '01', 'CASH');
INSERT INTO Partner VALUES ('01', 'WEB', 'C1', 'ADMIN', '01', 'ANON');
INSERT INTO Contract VALUES ('01', 'SKI', 'M1');
INSERT INTO PartnerContract VALUES ('01', 'WEB', '01', 'SKI');
INSERT INTO PublishedTicket VALUES ('01', 1, '01', 'SKI', 'DAYPASS', 'ADULT', 'STD', '01', 'ADULT', '01', 'DAY', 1, 1,1);
INSERT INTO Contact (CompanyCode, ContactID, ContactType, UpdateNeeded, DTAContactID, FirstName, LastName, Gender, BirthDate, EMail, AcceptsMailing) VALUES
  ('01', 'ANON', 'ANON', 0, NULL, NULL, 'Anonymous', 0, NULL, NULL, 0),
  ('01', 'WB000001', 'B2C', 0, 'D-1', 'Anna', 'Berg', 1, '1990-04-02 00:00:00', 'anna.berg@example.org', 1);
-- Anne Martin, already the client C0000001
INSERT INTO Contact (CompanyCode, ContactID, ContactType, UpdateNeeded, ClientCode, DTAContactID, FirstName, LastName, Gender) VALUES
  ('01', 'WM000001', 'B2C', 0, 'C0000001', 'D-2', 'Anne', 'Martin', 1);
INSERT INTO Address VALUES ('01', 'WB000001', 1, 'Hauptstrasse 1', NULL, NULL, NULL, NULL, '6020', 'Innsbruck', 'AT');
-- DTA1 (60) and DTA2 (40) were integrated on 15 January 2025 (the DTA order check: DTA1 is accounted for 40 only, DTA2 is in
-- the clients' orders). Pending: DTA3, two day passes for Anna Berg, a new contact (2 x 35), loaded onto her key cards (their
-- gate permissions given: domain 15, gate desk 203, control numbers 4581 and 4582): a sale; DTA4, a day pass for Anne Martin
-- booked without a data carrier, to pick up at a desk of model M1 (DELIVERYPOINT): a customer order; DTA5, a product the
-- contract does not publish (NOPASS): it fails and is rolled back.
INSERT INTO [Order] VALUES ('O-DTA1', '1', 'DTA1', NULL, '01', 'SKI', '01', 'WEB', NULL, '01', 'ANON', NULL, '2025-01-14 10:00:00', '2025-01-14 10:00:00', '2025-01-15 00:00:00', 60),
  ('O-DTA2', '2', 'DTA2', NULL, '01', 'SKI', '01', 'WEB', NULL, '01', 'ANON', NULL, '2025-01-14 11:00:00', '2025-01-14 11:00:00', '2025-01-15 00:00:00', 40),
  ('O-DTA3', '3', 'DTA3', NULL, '01', 'SKI', '01', 'WEB', NULL, '01', 'WB000001', 'PAY-3', '2025-01-16 09:00:00', '2025-01-16 09:00:00', NULL, 70),
  ('O-DTA4', '4', 'DTA4', NULL, '01', 'SKI', '01', 'WEB', NULL, '01', 'WM000001', 'PAY-4', '2025-01-16 10:00:00', '2025-01-16 10:00:00', NULL, 35),
  ('O-DTA5', '5', 'DTA5', NULL, '01', 'SKI', '01', 'WEB', NULL, '01', 'ANON', 'PAY-5', '2025-01-16 11:00:00', '2025-01-16 11:00:00', NULL, 20);
INSERT INTO OrderAttribute (Order_InternalRef, AKey, StringValue) VALUES ('O-DTA4', 'DELIVERYPOINT', 'M1');
INSERT INTO OrderItem (Order_InternalRef, OrderItemID, MainOrderItemID, Contact_CompanyCode, Contact_ContactID, ProductID, ConsumerCategoryID, PriceCategoryID,
  ValidityStartDate, TicketPrice, Quantity, CurrencyCode) VALUES ('O-DTA3', '31', '0', '01', 'WB000001', 'DAYPASS', 'ADULT', 'STD', '2025-01-20 00:00:00', 35, 2, 'EUR'),
  ('O-DTA4', '41', '0', '01', 'WM000001', 'DAYPASS', 'ADULT', 'STD', '2025-01-21 00:00:00', 35, 1, 'EUR'),
  ('O-DTA5', '51', '0', '01', 'ANON', 'NOPASS', 'ADULT', 'STD', '2025-01-21 00:00:00', 20, 1, 'EUR');
INSERT INTO TicketItem (Order_InternalRef, OrderItemID, TicketItemID, Contact_CompanyCode, Contact_ContactID, Identification, IdentificationType, PermissionSerialNumber) VALUES
  ('O-DTA3', '31', '311', '01', 'WB000001', '01-12345678', 0, '15-203-4581'), ('O-DTA3', '31', '312', '01', 'WB000001', '01-12345679', 0, '15-203-4582'),
  ('O-DTA4', '41', '411', '01', 'WM000001', NULL, 2, NULL), ('O-DTA5', '51', '511', '01', 'ANON', NULL, 2, NULL);
-- Partner WORLDTOUR, a travel agency, sells the contract SKI to businesses (same web desk C1, user ADMIN); its business client
-- ALPINA is the contract customer HOTEL (Hotel Alpina), who pays on term. The day pass is numbered at the gates of domain 15
-- through the web cash desk the access control knows as client 204. Pending: DTA6, two day passes Hotel Alpina (contact
-- TA000001, B2B code ALPINA) booked on the key cards of its guests (HS2 barcodes), reserved at the gates as R-611 and R-612.
INSERT INTO Partner VALUES ('01', 'WORLDTOUR', 'C1', 'ADMIN', '01', 'ANON');
INSERT INTO PartnerContract VALUES ('01', 'WORLDTOUR', '01', 'SKI');
INSERT INTO PartnerB2B VALUES ('01', 'WORLDTOUR', 'ALPINA', '01', 'HOTEL', 1);
INSERT INTO PublishedProperty VALUES ('01', 1, '370-Domain', '15');
INSERT INTO [370WebCashDesk] VALUES ('01', 15, '204');
INSERT INTO Contact (CompanyCode, ContactID, ContactType, UpdateNeeded, DTAContactID, LastName) VALUES ('01', 'TA000001', 'B2B', 1, 'D-3', 'Hotel Alpina');
INSERT INTO ContactAttribute VALUES ('01', 'TA000001', 'G7B2BCODE', 'ALPINA');
INSERT INTO [Order] VALUES ('O-DTA6', '6', 'DTA6', 'V-6', '01', 'SKI', '01', 'WORLDTOUR', NULL, '01', 'TA000001', NULL, '2025-01-16 12:00:00', '2025-01-16 12:00:00', NULL, 70);
INSERT INTO OrderItem (Order_InternalRef, OrderItemID, MainOrderItemID, Contact_CompanyCode, Contact_ContactID, ProductID, ConsumerCategoryID, PriceCategoryID,
  ValidityStartDate, TicketPrice, Quantity, CurrencyCode) VALUES ('O-DTA6', '61', '0', '01', 'TA000001', 'DAYPASS', 'ADULT', 'STD', '2025-01-22 00:00:00', 35, 2, 'EUR');
INSERT INTO TicketItem (Order_InternalRef, OrderItemID, TicketItemID, Contact_CompanyCode, Contact_ContactID, Identification, IdentificationType, ACReservationNumber) VALUES
  ('O-DTA6', '61', '611', '01', 'TA000001', '0050001234', 1, 'R-611'), ('O-DTA6', '61', '612', '01', 'TA000001', '0050001235', 1, 'R-612');
-- Karl Keller, a new contact with his photo (handed over as changed), who has not ordered yet
INSERT INTO Contact (CompanyCode, ContactID, ContactType, UpdateNeeded, DTAContactID, FirstName, LastName, Gender, Photo) VALUES
  ('01', 'WK000001', 'B2C', 1, 'D-4', 'Karl', 'Keller', 0, X'89504E470D0A1A0A0000000D4948445200000002000000020802000000FDD49A730000001049444154789C6338E0E000440C100A00250E0501AEA4BAE20000000049454E44AE426082');
INSERT INTO Address VALUES ('01', 'WK000001', 1, 'Dorfplatz 2', NULL, NULL, NULL, 'Tirol', '6100', 'Seefeld', 'AT');
