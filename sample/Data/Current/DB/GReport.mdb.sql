-- Work database GReport.mdb (data source GReport): the tables the reports fill before the report
-- engine prints them, the filter lines and the calendar periods of a run.
CREATE TABLE TMP_ReportFilter (FName varchar(50), FValue varchar(200));
CREATE TABLE TMP_Periods (StartDate datetime, EndDate datetime, Label varchar(50));
CREATE TABLE AnomaliesBook (CompanyCode varchar(5), CashDeskModelCode varchar(5), CashDeskCode varchar(5), UserCode varchar(5), PositionNumber int, TransactionCode int,
  SOperation_InternalRef float, TicketQuantity smallint, TicketNumber int, NumFirstTicket int, RealNumberOfPrinted smallint, ErrorInternalRef int, ErrorDate datetime,
  ErrorCode int, ErrorLabel varchar(255), Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255),
  PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE CancelBook (CompanyCode varchar(5), Ticket varchar(20), Label varchar(255), Quantity int, Price float, EuroPrice float, Amount float, EuroAmount float,
  Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255), NumTicket int, PriceGroup varchar(50),
  PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE CardBook (CompanyCode varchar(5), CompanyName varchar(50), Ticket varchar(20), PriceGroupCode varchar(5), Label varchar(255), Quantity int, Price float,
  EuroPrice float, Amount float, EuroAmount float, DiscountPrice float, DiscountAmount float, CardNumber varchar(50),
  Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255));
CREATE TABLE RCashState (PaymentTypeCode varchar(5), Label varchar(50), NbOperation int, Amount float, Difference float, CurrencyAmount float, Format varchar(50),
  CodeAlpha varchar(5), OrderPaymentType int);
CREATE TABLE CheckTicketNumber (Usercode varchar(5), CashDeskModelCode varchar(5), cashdeskcode varchar(5), PositionNumber int, AccountingDate datetime,
  NumFirstTicket int, NumLastTicket int, StartDate datetime, CheckNumber varchar(50), Col1 varchar(255), col2 varchar(255));
CREATE TABLE CrowdsBook (CrowdsCodeCompany varchar(5), CrowdsTime varchar(20), CrowdsCol1 varchar(255), CrowdsCol2 varchar(255), CrowdsCol3 varchar(255),
  CrowdsCol4 varchar(255), CrowdsCol5 varchar(255), CrowdsCol6 varchar(255), CrowdsNbTrans int, PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE ModelStockStateBook (Code varchar(5), PaperCode varchar(5), PaperLabel varchar(50), QuantityTotal int, QuantityUsed int, QuantitySend int,
  QuantityUnused int, CurrencyCode varchar(5), StockValue float);
CREATE TABLE ModelStockStateBook2 (Code varchar(5), PaperCode varchar(5), PaperLabel varchar(50), QuantityTotal int, QuantityUsed int, QuantitySend int,
  QuantityUnused int, CurrencyCode varchar(5), StockValue float);
CREATE TABLE StockOnDeskBook (Code varchar(5), PaperCode varchar(5), PaperLabel varchar(50), Quantity int, QuantityUnprinted int, StartNum int, EndNum int,
  InputDate datetime, Remark varchar(255));
CREATE TABLE StockStateBook (PaperCode varchar(5), PaperLabel varchar(50), QuantityTotal int, QuantityUsed int, QuantitySend int, QuantityUnused int,
  CurrencyCode varchar(5), StockValue float);
CREATE TABLE StockControlBook (PaperCode varchar(5), PaperLabel varchar(50), QuantityUsed int, QuantityPrinted int, NPrQty int, StartNum int, EndNum int,
  Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255));
CREATE TABLE RecycledKeycard (CompanyCode varchar(5), SCashState_InternalRef varchar(34), InternalRef varchar(34), SerialNumber varchar(50), RecycledDate datetime,
  Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255), NbOfTimes int, FirstTimeDate datetime,
  LastTimeDate datetime);
CREATE TABLE TempoBook (CompanyCode varchar(5), CompanyName varchar(50), CardNumber varchar(20), QuantityS float, Send float, QuantityR float, Receive float,
  Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255));
CREATE TABLE TempoDoublon (TempoDate varchar(20), Usercode varchar(5), cashdeskcode varchar(5), CashDeskModelCode varchar(5), CardNumber int, BarCode varchar(50),
  Credit float);
CREATE TABLE TermBook (CompanyCode varchar(5), ContractCustomerCode varchar(5), ContractCustomerName varchar(50), StartValidityDate datetime, Voucher varchar(20),
  OperationType int, Ticket varchar(20), Label varchar(255), SaleDate datetime, Price float, EuroPrice float, Quantity int, OrderQuantity int, TermAmount float,
  EuroTermAmount float, CashAmount float, EuroCashAmount float, Amount float, EuroAmount float, OrderAmount float, EuroOrderAmount float, Col1 varchar(255),
  Col2 varchar(255), pricegroupcode varchar(5), Info varchar(255), UserCode varchar(5), CashDeskCode varchar(5), CashDeskModelCode varchar(5),
  PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE TermPayment (CompanyCode varchar(5), ContractCustomerCode varchar(5), ContractCustomerLabel varchar(50), OrderPaymentType int, NbOperation int,
  Amount float, EuroAmount float, Voucher varchar(20), PDate datetime, CashierCode varchar(5), CashierName varchar(50), PeriodStartDate datetime,
  PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE FreeBook (CompanyCode varchar(5), Ticket varchar(20), PriceGroupCode varchar(5), NumTicket int, Label varchar(255), InfoQte int, Info varchar(255),
  InfoLabel varchar(255), Info1 varchar(255), Info2 varchar(255), Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255),
  Col6 varchar(255), PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50), PictureInfo1 blob, PictureInfo2 blob);
CREATE TABLE ListPayment (PaymentTypeCode varchar(5), Label varchar(50), OrderPaymentType int, NbOperation int, Amount float, EuroAmount float, Difference float,
  OperationDate datetime, CurrencyAmount float, CurrencyFormat varchar(50), CurrencyCodeAlpha varchar(5), Col1 varchar(255), Col2 varchar(255), Col3 varchar(255),
  Col4 varchar(255), Col5 varchar(255), Col6 varchar(255), PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE DTAOrder (AccountingDate datetime, ConfirmationNumber varchar(50), DTAAmount decimal(18,2), AccountAmount decimal(18,2), CRMAmount decimal(18,2));
-- the sale books (SaleBook, VATBook, SaleCancel, MoreInfoBook, RefUnitBook, SkiBook), the payment books (MIPaymentBook, StartBook)
-- and the reference lists (TicketDetailList, UnitList)
CREATE TABLE SaleBook (CompanyCode varchar(5), Ticket varchar(20), PriceGroupCode varchar(5), Label varchar(255), Quantity int, Price float, EuroPrice float,
  Amount float, EuroAmount float, PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50),
  Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255));
CREATE TABLE VATBook (CompanyCode varchar(5), Ticket varchar(20), Label varchar(255), Amount float, TaxAmount float, HTAmount float,
  PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50),
  Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255));
CREATE TABLE RSaleCancel (CompanyCode varchar(5), SCType int, Ticket varchar(20), Label varchar(255), NumTicket int, OperationDate datetime,
  CancelCashState varchar(34), CashState varchar(34), ContractCustomerCode varchar(5), PriceGroupCode varchar(5), UnitPrice float,
  PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE MoreInfoBook (CompanyCode varchar(5), Quantity int, Amount float, EuroAmount float, RefUnitCount float,
  Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255), Col7 varchar(255),
  PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE RefUnitBook (CompanyCode varchar(5), Ticket varchar(20), PriceGroupCode varchar(5), Label varchar(255), Quantity int, Price float, Amount float,
  EuroAmount float, Col1 varchar(255), Col2 varchar(255), Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), Col6 varchar(255), Count float,
  PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE SkiBook (Count float, CountSeason float, CountAM float, CountPM float, col1 varchar(255), col1label varchar(255), col2 varchar(255), col2label varchar(255));
CREATE TABLE MIPaymentBook (CompanyCode varchar(5), Amount float, EuroAmount float, Col1 varchar(255), Col1Bis varchar(255), Col2 varchar(255),
  Col3 varchar(255), Col4 varchar(255), Col5 varchar(255), PeriodStartDate datetime, PeriodEndDate datetime, PeriodLabel varchar(50));
CREATE TABLE StartBook (CompanyCode varchar(5), CompanyName varchar(50), UserCode varchar(5), UserLabel varchar(255), StartCashInitial float,
  AccountingDate datetime, PositionNumber int, StartCashEuro float, StartCash float, Remark varchar(255));
CREATE TABLE TicketDetailList (CompanyCode varchar(5), Ticket_CompanyCode varchar(5), Ticket_Code varchar(5), Ticket_MinUnit int, Ticket_MaxUnit int,
  Ticket_Label varchar(50), PriceGroup_CompanyCode varchar(5), PriceGroup_Code varchar(5), PriceGroup_Label varchar(50), Printable bit, PriceMode int,
  Tax_CompanyCode varchar(5), TaxCode varchar(5), DefaultPrice bit, ProrataPrice bit, Discount bit, Valid bit, Duration float, DurationUnit int,
  ValidityDateType int, ValidityDate datetime, EndSeason bit, Calendar_CompanyCode varchar(5), Calendar_Code varchar(5), PSupports varchar(255),
  PFormats varchar(255), MoreInfos varchar(255), LTickets varchar(255), PermissionType varchar(50), PermissionUnitsNumber int, DepositAllowed bit);
CREATE TABLE UnitList (CompanyCode varchar(5), Code varchar(5), UnitCode varchar(5), Label varchar(50), RefUnit int, NumberOfRefUnit float, Usage int);
-- the cash-desk session reports (over the open shift file) and the supervision sheet
CREATE TABLE RSSaleBook (CompanyCode varchar(5), CompanyName varchar(50), PriceGroupCode varchar(5), PriceGroupLabel varchar(50), Ticket varchar(20), Label varchar(255),
  Quantity int, UnitPrice float, EuroUnitPrice float, Amount float, EuroAmount float);
CREATE TABLE RSCancelBook (CompanyCode varchar(5), CompanyName varchar(50), Ticket varchar(20), PriceGroupCode varchar(5), Label varchar(255), Quantity int,
  UnitPrice float, EuroUnitPrice float, Amount float, EuroAmount float, NumTicket int);
CREATE TABLE RSFreeBook (CompanyCode varchar(5), CompanyName varchar(50), PriceGroupCode varchar(5), PriceGroupLabel varchar(50), NumTicket int, Ticket varchar(20),
  Label varchar(255), InfoQte int, Info varchar(255), InfoLabel varchar(255), Info1Label varchar(255), Info1Value varchar(255), Info2Label varchar(255), Info2Value varchar(255));
CREATE TABLE RSListPayment (PaymentTypeCode varchar(5), Label varchar(50), OrderPaymentType int, NbOperation int, Amount float, Difference float, EuroAmount float,
  CurrencyAmount varchar(50), OperationDate datetime);
CREATE TABLE RSListTerm (CompanyCode varchar(5), CompanyName varchar(50), ContractCustomerCode varchar(5), ContractCustomerName varchar(50), Voucher varchar(20),
  Amount float, EuroAmount float, NbOperation int, OperationDate datetime);
CREATE TABLE RSTermBook (CompanyCode varchar(5), CompanyName varchar(50), ContractCustomerCode varchar(5), ContractCustomerName varchar(50), Voucher varchar(20),
  OperationType int, Ticket varchar(20), TicketLabel varchar(50), PriceGroupCode varchar(5), PriceGroupLabel varchar(50), SaleDate datetime, StartValidityDate datetime,
  UnitPrice float, EuroUnitPrice float, Quantity int, OrderQuantity int, TermAmount float, EuroTermAmount float, CashAmount float, EuroCashAmount float, Amount float,
  EuroAmount float, OrderAmount float, EuroOrderAmount float, Deposit bit);
CREATE TABLE SRecycledKeycard (CompanyCode varchar(5), SCashState_InternalRef varchar(34), InternalRef varchar(34), SerialNumber varchar(50), RecycledDate datetime);
CREATE TABLE SupervCashDesks (CashDeskCode varchar(5), CashDeskLabel varchar(50), TreeLevel float, HasFiles bit);
CREATE TABLE SupervFiles (CashDeskCode varchar(5), FileName varchar(255), FCashDeskModel varchar(5), FCashDesk varchar(5), FUser varchar(5), FPositionNb smallint,
  FCreationDate datetime, FAccountingDate datetime, FStatus varchar(50), FTurnover float);
