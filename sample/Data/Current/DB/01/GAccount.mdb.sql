-- Accounting database of company 01 (data source GAccount01): the shifts loaded into accounting
-- (CashState; Status flags 1 locked, 2 stopped, 4 transmitted, 8 accounted) and their sale, order and
-- payment operations. One shift, stopped and accounted: that of the shift file DB\01\20250115\01-ADMIN-M1-D1-1.mdb
-- (two day passes sold, paid in cash; one cancelled, one given free: see the end).
CREATE TABLE CashState (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef varchar(34) COLLATE NOCASE NOT NULL, AccountingDate datetime,
  CashDeskModelCode varchar(5) COLLATE NOCASE, CashDeskCode varchar(5) COLLATE NOCASE, UserCode varchar(5) COLLATE NOCASE,
  PositionNumber smallint NOT NULL DEFAULT 0, Status smallint NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, InternalRef));
CREATE TABLE SaleOperation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL,
  MSaleOperation_InternalRef float, TransactionCode int NOT NULL DEFAULT 0, OperationType smallint NOT NULL DEFAULT 0, OperationDate datetime,
  TicketCompanyCode varchar(5) COLLATE NOCASE, TicketCode varchar(5) COLLATE NOCASE, TicketMinUnit int NOT NULL DEFAULT 0, TicketUsage int NOT NULL DEFAULT 0,
  PriceGroupCode varchar(5) COLLATE NOCASE, MainCurrencyCode varchar(5) COLLATE NOCASE, TicketPrice float NOT NULL DEFAULT 0, Amount float NOT NULL DEFAULT 0,
  TicketQuantity int NOT NULL DEFAULT 0, Difference float NOT NULL DEFAULT 0, CurrencyCode varchar(5) COLLATE NOCASE, CurrencyAmount float NOT NULL DEFAULT 0,
  ContractCustomerCompanyCode varchar(5) COLLATE NOCASE, ContractCustomerCode varchar(5) COLLATE NOCASE, Voucher varchar(20) COLLATE NOCASE,
  OrderCompanyCode varchar(5) COLLATE NOCASE, OrderCode varchar(10) COLLATE NOCASE, ClientCompanyCode varchar(5) COLLATE NOCASE, ClientCode varchar(10) COLLATE NOCASE,
  PRIMARY KEY (CompanyCode, CashState_InternalRef, InternalRef));
CREATE TABLE OrderOperation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL,
  MOrderOperation_InternalRef float, TransactionCode int NOT NULL DEFAULT 0, OperationType smallint NOT NULL DEFAULT 0, OperationDate datetime,
  TicketCompanyCode varchar(5) COLLATE NOCASE, TicketCode varchar(5) COLLATE NOCASE, TicketMinUnit int NOT NULL DEFAULT 0, TicketUsage int NOT NULL DEFAULT 0,
  PriceGroupCode varchar(5) COLLATE NOCASE, MainCurrencyCode varchar(5) COLLATE NOCASE, TicketPrice float NOT NULL DEFAULT 0, Amount float NOT NULL DEFAULT 0,
  TicketQuantity int NOT NULL DEFAULT 0, Difference float NOT NULL DEFAULT 0, CurrencyCode varchar(5) COLLATE NOCASE, CurrencyAmount float NOT NULL DEFAULT 0,
  ContractCustomerCompanyCode varchar(5) COLLATE NOCASE, ContractCustomerCode varchar(5) COLLATE NOCASE, Voucher varchar(20) COLLATE NOCASE,
  OrderCompanyCode varchar(5) COLLATE NOCASE, OrderCode varchar(10) COLLATE NOCASE, ClientCompanyCode varchar(5) COLLATE NOCASE, ClientCode varchar(10) COLLATE NOCASE,
  PRIMARY KEY (CompanyCode, CashState_InternalRef, InternalRef));
CREATE TABLE PaymentOperation (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL,
  TransactionCode int NOT NULL DEFAULT 0, OperationType smallint NOT NULL DEFAULT 0, OperationDate datetime, PaymentTypeCode varchar(5) COLLATE NOCASE,
  MainCurrencyCode varchar(5) COLLATE NOCASE, Amount float NOT NULL DEFAULT 0, Difference float NOT NULL DEFAULT 0, CurrencyCode varchar(5) COLLATE NOCASE,
  CurrencyAmount float NOT NULL DEFAULT 0, ContractCustomerCompanyCode varchar(5) COLLATE NOCASE, ContractCustomerCode varchar(5) COLLATE NOCASE,
  Voucher varchar(20) COLLATE NOCASE, ClientCompanyCode varchar(5) COLLATE NOCASE, ClientCode varchar(10) COLLATE NOCASE,
  PRIMARY KEY (CompanyCode, CashState_InternalRef, InternalRef));
INSERT INTO CashState VALUES ('01', '01D120250115080000', '2025-01-15 00:00:00', 'M1', 'D1', 'ADMIN', 1, 10);
INSERT INTO SaleOperation (CompanyCode, CashState_InternalRef, InternalRef, MSaleOperation_InternalRef, TransactionCode, OperationType, OperationDate, TicketCompanyCode,
  TicketCode, TicketMinUnit, TicketUsage, PriceGroupCode, MainCurrencyCode, TicketPrice, Amount, TicketQuantity, CurrencyCode, CurrencyAmount) VALUES
  ('01', '01D120250115080000', 2, 0, 1, 0, '2025-01-15 09:10:00', '01', 'DAY', 1, 1, 'ADULT', 'EUR', 20, 40, 2, 'EUR', 40);
INSERT INTO PaymentOperation (CompanyCode, CashState_InternalRef, InternalRef, TransactionCode, OperationType, OperationDate, PaymentTypeCode, MainCurrencyCode,
  Amount, CurrencyCode, CurrencyAmount) VALUES ('01', '01D120250115080000', 3, 1, 2, '2025-01-15 09:11:00', 'CASH', 'EUR', 40, 'EUR', 40);
-- What the reports (007) read besides: the ticket numbers of each sale, and the sale anomalies
-- (SErrors: one ticket printed once for two sold).
ALTER TABLE SaleOperation ADD COLUMN NumFirstTicket int;
ALTER TABLE SaleOperation ADD COLUMN NumControlTicket int;
ALTER TABLE SaleOperation ADD COLUMN RealNumberOfPrinted smallint NOT NULL DEFAULT 0;
UPDATE SaleOperation SET NumFirstTicket = 101, NumControlTicket = 101, RealNumberOfPrinted = 1;
CREATE TABLE SErrors (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, TransactionCode int NOT NULL,
  InternalRef float NOT NULL, ErrorInternalRef int NOT NULL, ErrorCode int NOT NULL, Label varchar(255) COLLATE NOCASE, TicketNumber int, ErrorDate datetime,
  PRIMARY KEY (CompanyCode, SCashState_InternalRef, ErrorInternalRef));
INSERT INTO SErrors VALUES ('01', '01D120250115080000', 1, 2, 1, 3, 'Ticket not printed', 102, '2025-01-15 09:10:30');
-- a shift's ticket numbers and the time it was opened (the ticket-number check)
ALTER TABLE CashState ADD COLUMN NumFirstTicket int NOT NULL DEFAULT 0;
ALTER TABLE CashState ADD COLUMN NumLastTicket int NOT NULL DEFAULT 0;
ALTER TABLE CashState ADD COLUMN CreationDate datetime;
UPDATE CashState SET NumFirstTicket = 101, NumLastTicket = 102, CreationDate = '2025-01-15 08:00:00';
-- the online order a sale came from (the DTA order check)
ALTER TABLE SaleOperation ADD COLUMN ExternalRef varchar(20) COLLATE NOCASE;
UPDATE SaleOperation SET ExternalRef = 'DTA1';
-- the paper a shift used (Stock) and the paper given to its desk (PaperManagement): the desk stock book
CREATE TABLE Stock (CashState_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL,
  PaperCompanyCode varchar(5) COLLATE NOCASE NOT NULL, PaperCode varchar(5) COLLATE NOCASE NOT NULL, Quantity int NOT NULL DEFAULT 0);
CREATE TABLE PaperManagement (CashState_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL,
  PaperCompanyCode varchar(5) COLLATE NOCASE NOT NULL, PaperCode varchar(5) COLLATE NOCASE NOT NULL, Quantity int NOT NULL DEFAULT 0);
INSERT INTO Stock VALUES ('01', '01D120250115080000', '01', 'P1', 2);
INSERT INTO PaperManagement VALUES ('01', '01D120250115080000', '01', 'P1', 100);
-- the extra informations of a sale (SaleMoreInfo): the two day passes were sold on a card: card type 4 (MCTYP), number (MCNUM), issuer (MCOWN); and a sale's discount rate
ALTER TABLE SaleOperation ADD COLUMN discountrate float NOT NULL DEFAULT 0;
CREATE TABLE SaleMoreInfo (SaleOperation_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SaleOperation_CashStateRef varchar(34) COLLATE NOCASE NOT NULL,
  SaleOperation_InternalRef float NOT NULL, NumOrder int NOT NULL DEFAULT 1, MoreInfoCompanyCode varchar(5) COLLATE NOCASE, MoreInfoCode varchar(5) COLLATE NOCASE NOT NULL,
  Info varchar(255) COLLATE NOCASE, Quantity int NOT NULL DEFAULT 0, PRIMARY KEY (SaleOperation_CompanyCode, SaleOperation_CashStateRef, SaleOperation_InternalRef, MoreInfoCode, NumOrder));
INSERT INTO SaleMoreInfo VALUES ('01', '01D120250115080000', 2, 1, '01', 'MCTYP', '4', 2), ('01', '01D120250115080000', 2, 1, '01', 'MCNUM', '1234567', 2),
  ('01', '01D120250115080000', 2, 1, '01', 'MCOWN', 'BANK', 2);
-- free tickets (the free book): a sale's flag that it carries the company's free-sale info (BMoreInfo), and the free infos of sales (query QSaleMoreInfoFree)
ALTER TABLE SaleOperation ADD COLUMN BMoreInfo bit NOT NULL DEFAULT 0;
CREATE VIEW QSaleMoreInfoFree AS SELECT SaleOperation_CompanyCode AS CC, SaleOperation_CashStateRef AS CI, SaleOperation_InternalRef AS I, MoreInfoCode AS MIC, Quantity AS Q
  FROM SaleMoreInfo;
-- a cancellation and a free ticket (the cancel and free books): one of the two day passes cancelled and refunded in cash (transaction 2),
-- and a day pass given free to the staff (transaction 3; free reason in the company's free-sale info FREE)
INSERT INTO SaleOperation (CompanyCode, CashState_InternalRef, InternalRef, MSaleOperation_InternalRef, TransactionCode, OperationType, OperationDate, TicketCompanyCode,
  TicketCode, TicketMinUnit, TicketUsage, PriceGroupCode, MainCurrencyCode, TicketPrice, Amount, TicketQuantity, CurrencyCode, CurrencyAmount, NumFirstTicket) VALUES
  ('01', '01D120250115080000', 4, 2, 2, 4, '2025-01-15 09:30:00', '01', 'DAY', 1, 1, 'ADULT', 'EUR', 20, -20, -1, 'EUR', -20, 101),
  ('01', '01D120250115080000', 6, NULL, 3, 0, '2025-01-15 10:00:00', '01', 'DAY', 1, 1, 'ADULT', 'EUR', 0, 0, 1, 'EUR', 0, 103);
INSERT INTO PaymentOperation (CompanyCode, CashState_InternalRef, InternalRef, TransactionCode, OperationType, OperationDate, PaymentTypeCode, MainCurrencyCode,
  Amount, CurrencyCode, CurrencyAmount) VALUES ('01', '01D120250115080000', 5, 2, 2, '2025-01-15 09:31:00', 'CASH', 'EUR', -20, 'EUR', -20);
INSERT INTO SaleMoreInfo VALUES ('01', '01D120250115080000', 6, 1, '01', 'FREE', 'STAFF', 1);
-- the sale and payment books (007): a sale's VAT (rate 25 %, tax included in the amount), its validity and the desk and user that sold it;
-- the cancellation of the day pass (SaleCancel: the cancelling sale 4 and the sale 2 it cancels); the shift's start cash;
-- and a payment's extra information (PaymentMoreInfo: the cash of the sale came in at the desk's counter A)
ALTER TABLE SaleOperation ADD COLUMN TaxAmount float;
ALTER TABLE SaleOperation ADD COLUMN RateTax float;
ALTER TABLE SaleOperation ADD COLUMN StartValidityDate datetime;
ALTER TABLE SaleOperation ADD COLUMN EndValidityDate datetime;
ALTER TABLE SaleOperation ADD COLUMN UserCode varchar(5) COLLATE NOCASE;
ALTER TABLE SaleOperation ADD COLUMN CashDeskCode varchar(5) COLLATE NOCASE;
ALTER TABLE SaleOperation ADD COLUMN CashDeskModelCode varchar(5) COLLATE NOCASE;
UPDATE SaleOperation SET RateTax = 25, TaxAmount = Amount / 5, StartValidityDate = '2025-01-15 00:00:00', EndValidityDate = '2025-01-15 23:59:59',
  UserCode = 'ADMIN', CashDeskCode = 'D1', CashDeskModelCode = 'M1';
CREATE TABLE SaleCancel (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, CancelInternalRef float NOT NULL,
  SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, SaleInternalRef float NOT NULL, NumTicket int, IsVoucher bit NOT NULL DEFAULT 0, IsNegative bit NOT NULL DEFAULT 0);
INSERT INTO SaleCancel VALUES ('01', '01D120250115080000', 4, '01D120250115080000', 2, 101, 0, 0);
ALTER TABLE CashState ADD COLUMN StartCash float NOT NULL DEFAULT 0;
ALTER TABLE CashState ADD COLUMN StartCashRemark varchar(255) COLLATE NOCASE;
UPDATE CashState SET StartCash = 100, StartCashRemark = 'Float';
CREATE TABLE PaymentMoreInfo (PaymentOperation_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, PaymentOperation_CashStateRef varchar(34) COLLATE NOCASE NOT NULL,
  PaymentOperation_InternalRef float NOT NULL, NumOrder int NOT NULL DEFAULT 1, MoreInfoCompanyCode varchar(5) COLLATE NOCASE, MoreInfoCode varchar(5) COLLATE NOCASE NOT NULL,
  Info varchar(255) COLLATE NOCASE);
INSERT INTO PaymentMoreInfo VALUES ('01', '01D120250115080000', 3, 1, '01', 'COUNT', 'A');
-- the stock books: the ticket numbers of the paper a shift used (one card spoiled, not printed) and of the paper given to its desk; the paper each sale
-- printed on (SaleSupport); the key cards the shift took back for recycling (RecycledKeycard)
ALTER TABLE Stock ADD COLUMN StartNum int NOT NULL DEFAULT 0;
ALTER TABLE Stock ADD COLUMN EndNum int NOT NULL DEFAULT 0;
ALTER TABLE Stock ADD COLUMN NoPrintedQuantity int NOT NULL DEFAULT 0;
ALTER TABLE Stock ADD COLUMN NPPQRemark varchar(255) COLLATE NOCASE;
UPDATE Stock SET StartNum = 101, EndNum = 102, NoPrintedQuantity = 1, NPPQRemark = 'Jammed';
ALTER TABLE PaperManagement ADD COLUMN StartNum int NOT NULL DEFAULT 0;
ALTER TABLE PaperManagement ADD COLUMN EndNum int NOT NULL DEFAULT 0;
UPDATE PaperManagement SET StartNum = 101, EndNum = 200;
CREATE TABLE SaleSupport (SaleOperation_CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SaleOperation_CashStateRef varchar(34) COLLATE NOCASE NOT NULL,
  SaleOperation_InternalRef float NOT NULL, PaperCompanyCode varchar(5) COLLATE NOCASE NOT NULL, PaperCode varchar(5) COLLATE NOCASE NOT NULL, Quantity int NOT NULL DEFAULT 0);
INSERT INTO SaleSupport VALUES ('01', '01D120250115080000', 2, '01', 'P1', 1);
CREATE TABLE RecycledKeycard (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL,
  InternalRef varchar(34) COLLATE NOCASE NOT NULL, SerialNumber varchar(50) COLLATE NOCASE, RecycledDate datetime, PRIMARY KEY (CompanyCode, SCashState_InternalRef, InternalRef));
INSERT INTO RecycledKeycard VALUES ('01', '01D120250115080000', '1', 'KC0001', '2025-01-15 11:00:00'), ('01', '01D120250115080000', '2', 'KC0002', '2025-01-15 11:05:00');
-- the prepaid card's credits (CreditTemposki: the tempo books): card 1234567 credited twice with the same bar code (a double), then once more
CREATE TABLE CreditTemposki (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, CashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL,
  OperationDate datetime, CardNumber varchar(7) COLLATE NOCASE, BarCode varchar(50) COLLATE NOCASE, Credit float NOT NULL DEFAULT 0,
  PRIMARY KEY (CompanyCode, CashState_InternalRef, InternalRef));
INSERT INTO CreditTemposki VALUES ('01', '01D120250115080000', 1, '2025-01-15 09:20:00', '1234567', 'BC0001', 20), ('01', '01D120250115080000', 2, '2025-01-15 09:25:00', '1234567', 'BC0001', 20),
  ('01', '01D120250115080000', 3, '2025-01-15 09:40:00', '1234567', 'BC0002', 10);
-- a term customer's day in the season (the term books): shift of 20 December 2025, three day passes sold to the contract customer HOTEL on voucher V100, paid 40 on
-- term (TP) and 20 in cash, and one day pass ordered by HOTEL on voucher V101; a sale's or an order's first day of validity (StartValidityDate)
ALTER TABLE OrderOperation ADD COLUMN StartValidityDate datetime;
INSERT INTO CashState (CompanyCode, InternalRef, AccountingDate, CashDeskModelCode, CashDeskCode, UserCode, PositionNumber, Status, NumFirstTicket, NumLastTicket, CreationDate)
  VALUES ('01', '01D120251220080000', '2025-12-20 00:00:00', 'M1', 'D1', 'ADMIN', 1, 10, 201, 203, '2025-12-20 08:00:00');
INSERT INTO SaleOperation (CompanyCode, CashState_InternalRef, InternalRef, TransactionCode, OperationType, OperationDate, TicketCompanyCode, TicketCode, TicketMinUnit,
  TicketUsage, PriceGroupCode, MainCurrencyCode, TicketPrice, Amount, TicketQuantity, CurrencyCode, CurrencyAmount, ContractCustomerCompanyCode, ContractCustomerCode, Voucher,
  NumFirstTicket, StartValidityDate) VALUES
  ('01', '01D120251220080000', 1, 1, 0, '2025-12-20 09:00:00', '01', 'DAY', 1, 1, 'ADULT', 'EUR', 20, 60, 3, 'EUR', 60, '01', 'HOTEL', 'V100', 201, '2025-12-20 00:00:00');
INSERT INTO PaymentOperation (CompanyCode, CashState_InternalRef, InternalRef, TransactionCode, OperationType, OperationDate, PaymentTypeCode, MainCurrencyCode,
  Amount, CurrencyCode, CurrencyAmount, ContractCustomerCompanyCode, ContractCustomerCode, Voucher) VALUES
  ('01', '01D120251220080000', 2, 1, 2, '2025-12-20 09:01:00', 'TP', 'EUR', 40, 'EUR', 40, '01', 'HOTEL', 'V100'),
  ('01', '01D120251220080000', 3, 1, 2, '2025-12-20 09:01:00', 'CASH', 'EUR', 20, 'EUR', 20, '01', 'HOTEL', 'V100');
INSERT INTO OrderOperation (CompanyCode, CashState_InternalRef, InternalRef, TransactionCode, OperationType, OperationDate, TicketCompanyCode, TicketCode, TicketMinUnit,
  TicketUsage, PriceGroupCode, MainCurrencyCode, TicketPrice, Amount, TicketQuantity, CurrencyCode, CurrencyAmount, ContractCustomerCompanyCode, ContractCustomerCode, Voucher,
  StartValidityDate) VALUES
  ('01', '01D120251220080000', 4, 2, 0, '2025-12-20 09:30:00', '01', 'DAY', 1, 1, 'ADULT', 'EUR', 20, 20, 1, 'EUR', 20, '01', 'HOTEL', 'V101', '2025-12-27 00:00:00');
-- the paper this shift used (tickets 201 to 203) and was given (201 to 250): the season's stock books
INSERT INTO Stock (CashState_CompanyCode, CashState_InternalRef, PaperCompanyCode, PaperCode, Quantity, StartNum, EndNum) VALUES ('01', '01D120251220080000', '01', 'P1', 3, 201, 203);
INSERT INTO PaperManagement (CashState_CompanyCode, CashState_InternalRef, PaperCompanyCode, PaperCode, Quantity, StartNum, EndNum) VALUES ('01', '01D120251220080000', '01', 'P1', 50, 201, 250);
-- the term book's info (the company's term-book more info): two of HOTEL's three day passes carry the room number 12 (ROOM); the sales' quantities
-- per more info (query QSaleMoreInfo)
INSERT INTO SaleMoreInfo VALUES ('01', '01D120251220080000', 1, 1, '01', 'ROOM', '12', 2);
CREATE VIEW QSaleMoreInfo AS SELECT SaleOperation_CompanyCode AS CC, SaleOperation_CashStateRef AS CI, SaleOperation_InternalRef AS I, MoreInfoCompanyCode AS MICC,
  MoreInfoCode AS MIC, Sum(Quantity) AS Q FROM SaleMoreInfo GROUP BY SaleOperation_CompanyCode, SaleOperation_CashStateRef, SaleOperation_InternalRef, MoreInfoCompanyCode, MoreInfoCode;
