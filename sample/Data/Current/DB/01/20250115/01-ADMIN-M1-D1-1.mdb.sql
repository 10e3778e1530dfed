-- A stopped shift (Status 3: stopped, still locked) of user ADMIN at cash desk D1 (model M1), company 01,
-- 15 January 2025, position 1: one transaction (its opening row, two tickets sold, paid in cash).
-- OperationType: 8 opening of a transaction, 0 sale, 2 payment (GSale.GDeclaration.EOperation).
CREATE TABLE SCashState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL, UserCode varchar(5) COLLATE NOCASE,
  CashDeskCode varchar(5) COLLATE NOCASE, CashDeskModelCode varchar(5) COLLATE NOCASE, PositionNumber smallint NOT NULL DEFAULT 0, AccountingDate datetime,
  CreationDate datetime, Status smallint NOT NULL DEFAULT 0, NumFirstTicket int NOT NULL DEFAULT 0, NumLastTicket int NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, InternalRef));
CREATE TABLE SOperation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL,
  TransactionCode int NOT NULL DEFAULT 0, CashDeskCode varchar(5) COLLATE NOCASE, CashDeskModelCode varchar(5) COLLATE NOCASE, UserCode varchar(5) COLLATE NOCASE,
  OperationType smallint NOT NULL DEFAULT 0, OperationDate datetime, TicketCompanyCode varchar(5) COLLATE NOCASE, TicketCode varchar(5) COLLATE NOCASE,
  TicketLabel varchar(50) COLLATE NOCASE, TicketMinUnit int NOT NULL DEFAULT 0, Usage int NOT NULL DEFAULT 0, Quantity int NOT NULL DEFAULT 0,
  LinkQuantity int NOT NULL DEFAULT 0, MainInternalRef float, ContractCustomerCode varchar(5) COLLATE NOCASE, Voucher varchar(20) COLLATE NOCASE,
  PriceGroupCode varchar(5) COLLATE NOCASE, NumberOfPrinted int NOT NULL DEFAULT 0, NumFirstTicket int NOT NULL DEFAULT 0, NumControlTicket int NOT NULL DEFAULT 0,
  Label varchar(50) COLLATE NOCASE, StartValidityDate datetime, EndValidityDate datetime, PaymentInternalRef float, PaymentTypeCode varchar(5) COLLATE NOCASE,
  CurrencyCode varchar(5) COLLATE NOCASE, MainCurrencyCode varchar(5) COLLATE NOCASE, CurrencyTicketPrice float NOT NULL DEFAULT 0, TicketPrice float NOT NULL DEFAULT 0,
  Amount float NOT NULL DEFAULT 0, CurrencyAmount float NOT NULL DEFAULT 0, Difference float NOT NULL DEFAULT 0, NumberOfDuplicate int NOT NULL DEFAULT 0,
  TaxRate float NOT NULL DEFAULT 0, DiscountRate float NOT NULL DEFAULT 0, AmountLabel varchar(50) COLLATE NOCASE, Deposit bit NOT NULL DEFAULT 0,
  RealNumberOfPrinted int NOT NULL DEFAULT 0, RealNumberOfDuplicate int NOT NULL DEFAULT 0, ClientCompanyCode varchar(5) COLLATE NOCASE, ClientCode varchar(10) COLLATE NOCASE,
  OrderCompanyCode varchar(5) COLLATE NOCASE, OrderCode varchar(10) COLLATE NOCASE, PRIMARY KEY (CompanyCode, SCashState_InternalRef, InternalRef));
INSERT INTO SCashState VALUES ('01', '01D120250115080000', 'ADMIN', 'D1', 'M1', 1, '2025-01-15 00:00:00', '2025-01-15 08:00:00', 3, 1, 2);
INSERT INTO SOperation (CompanyCode, SCashState_InternalRef, InternalRef, TransactionCode, CashDeskCode, CashDeskModelCode, UserCode, OperationType, OperationDate,
  TicketCompanyCode, TicketCode, TicketLabel, TicketMinUnit, Usage, Quantity, PriceGroupCode, NumFirstTicket, PaymentTypeCode, CurrencyCode, MainCurrencyCode,
  CurrencyTicketPrice, TicketPrice, Amount, CurrencyAmount) VALUES
  ('01', '01D120250115080000', 1, 1, 'D1', 'M1', 'ADMIN', 8, '2025-01-15 09:10:00', NULL, NULL, NULL, 0, 0, 0, NULL, 0, NULL, 'EUR', 'EUR', 0, 0, 0, 0),
  ('01', '01D120250115080000', 2, 1, 'D1', 'M1', 'ADMIN', 0, '2025-01-15 09:10:00', '01', 'DAY', 'Day pass', 1, 1, 2, 'ADULT', 1, NULL, 'EUR', 'EUR', 20, 20, 40, 40),
  ('01', '01D120250115080000', 3, 1, 'D1', 'M1', 'ADMIN', 2, '2025-01-15 09:11:00', NULL, NULL, 'Cash', 0, 0, 0, NULL, 0, 'CASH', 'EUR', 'EUR', 0, 0, 40, 40);
-- What the cash desk's session reports (007: GReportS*) read besides. Transaction 2: ticket 2 taken back (OperationType 4,
-- a cancellation in the session reports) and refunded in cash (3); transaction 3: a day pass sold on account to contract
-- customer HOTEL (voucher V001), paid by the term payment TP; transaction 4: a day pass given free (amount 0) to the staff,
-- its free reason in SSaleMoreInfo (code FREE, the company's free-sale info); a key card recycled at the desk (RecycledKeycard).
CREATE TABLE SSaleMoreInfo (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SOperation_InternalRef float NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL,
  NumOrder int NOT NULL DEFAULT 1, Quantity int NOT NULL DEFAULT 0, Info varchar(50) COLLATE NOCASE, PRIMARY KEY (CompanyCode, SOperation_InternalRef, Code, NumOrder));
CREATE TABLE RecycledKeycard (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL,
  InternalRef varchar(34) COLLATE NOCASE NOT NULL, SerialNumber varchar(50) COLLATE NOCASE, RecycledDate datetime, PRIMARY KEY (CompanyCode, SCashState_InternalRef, InternalRef));
INSERT INTO SOperation (CompanyCode, SCashState_InternalRef, InternalRef, TransactionCode, CashDeskCode, CashDeskModelCode, UserCode, OperationType, OperationDate,
  TicketCompanyCode, TicketCode, TicketLabel, TicketMinUnit, Usage, Quantity, PriceGroupCode, NumFirstTicket, ContractCustomerCode, Voucher, StartValidityDate,
  PaymentTypeCode, CurrencyCode, MainCurrencyCode, CurrencyTicketPrice, TicketPrice, Amount, CurrencyAmount) VALUES
  ('01', '01D120250115080000', 4, 2, 'D1', 'M1', 'ADMIN', 8, '2025-01-15 10:20:00', NULL, NULL, NULL, 0, 0, 0, NULL, 0, NULL, NULL, NULL, NULL, 'EUR', 'EUR', 0, 0, 0, 0),
  ('01', '01D120250115080000', 5, 2, 'D1', 'M1', 'ADMIN', 4, '2025-01-15 10:20:00', '01', 'DAY', 'Day pass', 1, 1, -1, 'ADULT', 2, NULL, NULL, NULL, NULL, 'EUR', 'EUR', 20, 20, -20, -20),
  ('01', '01D120250115080000', 6, 2, 'D1', 'M1', 'ADMIN', 3, '2025-01-15 10:21:00', NULL, NULL, 'Cash', 0, 0, 0, NULL, 0, NULL, NULL, NULL, 'CASH', 'EUR', 'EUR', 0, 0, -20, -20),
  ('01', '01D120250115080000', 7, 3, 'D1', 'M1', 'ADMIN', 8, '2025-01-15 10:30:00', NULL, NULL, NULL, 0, 0, 0, NULL, 0, 'HOTEL', 'V001', NULL, NULL, 'EUR', 'EUR', 0, 0, 0, 0),
  ('01', '01D120250115080000', 8, 3, 'D1', 'M1', 'ADMIN', 0, '2025-01-15 10:30:00', '01', 'DAY', 'Day pass', 1, 1, 1, 'ADULT', 3, 'HOTEL', 'V001', '2025-01-16 00:00:00', NULL, 'EUR', 'EUR', 20, 20, 20, 20),
  ('01', '01D120250115080000', 9, 3, 'D1', 'M1', 'ADMIN', 2, '2025-01-15 10:31:00', '01', NULL, 'Term payment', 0, 0, 0, NULL, 0, 'HOTEL', 'V001', NULL, 'TP', 'EUR', 'EUR', 0, 0, 20, 20),
  ('01', '01D120250115080000', 10, 4, 'D1', 'M1', 'ADMIN', 8, '2025-01-15 11:00:00', NULL, NULL, NULL, 0, 0, 0, NULL, 0, NULL, NULL, NULL, NULL, 'EUR', 'EUR', 0, 0, 0, 0),
  ('01', '01D120250115080000', 11, 4, 'D1', 'M1', 'ADMIN', 0, '2025-01-15 11:00:00', '01', 'DAY', 'Day pass', 1, 1, 1, 'ADULT', 4, NULL, NULL, NULL, NULL, 'EUR', 'EUR', 0, 0, 0, 0);
INSERT INTO SSaleMoreInfo VALUES ('01', 11, 'FREE', 1, 1, 'STAFF');
INSERT INTO RecycledKeycard VALUES ('01', '01D120250115080000', '01D120250115080000-1', '04A1B2C3', '2025-01-15 11:30:00');
