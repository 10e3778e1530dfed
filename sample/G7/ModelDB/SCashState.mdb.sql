-- Model of a shift file (GSale: the open shift of a cash desk, GPath\DB\<company>\<Company>-<User>-<Model>-<Desk>.mdb):
-- its cash state, its operations and what the sales add to them (more infos of sales and payments, errors).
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
  OrderCompanyCode varchar(5) COLLATE NOCASE, OrderCode varchar(10) COLLATE NOCASE, ExternalRef varchar(20) COLLATE NOCASE, PRIMARY KEY (CompanyCode, SCashState_InternalRef, InternalRef));
CREATE TABLE SSaleMoreInfo (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, SOperation_InternalRef float NOT NULL,
  Code varchar(5) COLLATE NOCASE NOT NULL, Info varchar(255), NumOrder smallint NOT NULL DEFAULT 1, Quantity int NOT NULL DEFAULT 1, Store bit NOT NULL DEFAULT 0);
CREATE TABLE SPaymentMoreInfo (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, InternalRef float NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL,
  SOperation_InternalRef float NOT NULL, Code varchar(5) COLLATE NOCASE NOT NULL, Info varchar(255), PRIMARY KEY (CompanyCode, InternalRef));
CREATE TABLE SError (CompanyCode varchar(5) COLLATE NOCASE NOT NULL, SCashState_InternalRef varchar(34) COLLATE NOCASE NOT NULL, SOperation_InternalRef float NOT NULL,
  ErrorInternalRef float NOT NULL, ErrorCode int NOT NULL DEFAULT 0, ErrorDate datetime, Source smallint NOT NULL DEFAULT 0, PrinterCode int NOT NULL DEFAULT 0, Label varchar(255));
