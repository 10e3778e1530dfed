' Builds a sales-book report. Make queries sale operations joined to their cash states and sums
' quantity and amount per ticket and per chosen grouping key. It filters the rows further in
' memory and stores each kept row as a GRSaleBook record through AddNew. FillData turns one result
' row into the code and label pair for one grouping level, using label collections that Make loads
' into the class fields before its loop. Header and then Edit configure the shared GGlobal.GRI.CR
' report object: Header resets it and writes heading and filter lines, and Edit writes title,
' captions, currency and grouping flags, picks the report file and starts output. Test and
' BasicTest run Make over rotating triples of grouping criteria with empty filters and log each
' outcome.
Option Strict Off
Option Explicit On 

Imports GData.GDataProxy
Imports GData.GDeclaration
Imports GData.GDonnee
Imports GReport.GGlobal
Imports GUI
Imports GBasic
Imports GDeclaration

''' <summary>
''' Instance fields carry label collections and the contract customer list from Make into FillData,
''' so FillData only gives meaningful results while Make is running on the same instance.
''' </summary>
Public Class GReportSaleBook
	'===============================================================
	
	Private Enum ELabel
		''' <summary>
		''' Members take implicit consecutive values from 0, and each value is passed as the message
		''' index to FindMessage, so inserting or reordering a member changes which text every later
		''' lookup returns.
		''' </summary>
		ELTitle = 0
		ELTicket
		ELLabel
		ELQuantity
		ELAmount
		ELTotal
		ELGeneral
		ELAmountEuro
		ELPrice
		ELPriceEuro
		ELCompany
		ELTitleProd
		ELTitleCust
		ELTitleProdCust
		ELTitleTicket
		ELBeginDate
		ELEndDate
		ELHTicket
		ELHCompany
		ELHAccGrp
		ELHUser
		ELHCashDesk
		ELHCashDeskModel
		ELHtype
		ELTitleTicketType
		ELTitleTicketAcc
		ELTitleDate
		ELTitlePriceGroup
		ELPriceGroup
		ELTitleUser
		ELTitleCashDeskModel
		''' <summary>
		''' Members ending in 2 are the fragments Edit appends for the second and third grouping
		''' levels, while the unsuffixed ones start the title for the first level.
		''' </summary>
		ELTitle2
		ELTitleProd2
		ELTitleCust2
		ELTitleProdCust2
		ELTitleTicket2
		ELTitleTicketType2
		ELTitleTicketAcc2
		ELTitleDate2
		ELTitlePriceGroup2
		ELTitleUser2
		ELTitleCashDeskModel2
		ELTitleDetail
		ELTitleCashDesk2
		ELTitleContractcustomer2
		ELTitleCashDesk
		ELTitleContractcustomer
		ELHPG
		ELHCC
		ELOpeType
		ECalendar
		ETitleSimple
		EsTime
		EsCustomer
		EsProductCustomer
		EsTicket
		EsTicketType
		EsTicketAcc
		EsDate
		EsPriceGroup
		EsUser
		EsCashDeskModel
		EsCashDesk
		EsContractCustomer
		EYLabelGraph
		ELTitleValidity
		ELTitleValidity2
		ELStartValidity
		ELTitleContractCustomerType
		ELTitleContract
		ELTitleContractType
		ELTitleContractCustomerType2
		ELTitleContract2
		ELTitleContractType2
		ELHAmount
		ELHCCType
		ELHCContract
		ELHCContractType
		ELHTCC
		ELHTC
		ELHC
		ELHStats
		ELTitleStatGroup
		ELTitleStatGroup2
		ELTitleVoucher
		ELTitleVoucher2
		ELHVoucher
		ELTitleTicketPrice
		ELTitleTicketPrice2
		ELHDeposit
		ELHUnit
		ELHProductType
		ELHCustomerType
		ELHValidity
		ELTitleShift
		ELTitleShift2
		ELHShift
		ELHSupervisor
		ELHExternalRef
		ELTitleExternalRef
		ELTitleExternalRef2
	End Enum
	
	Private Const TABU As Short = 25
	''' <summary>
	''' TABUC is the width given to Tabul for every heading label in Header except the end-date one,
	''' which uses TABUP.
	''' </summary>
	Private Const TABUP As Short = 8
	Private Const TABUC As Short = 15
	
	Private sTime As String
	Private sCustomer As String
	Private sProductCustomer As String
	Private sTicketType As String
	Private sTicketAcc As String
	Private SDate As String
	Private sPriceGroup As String
	Private SUser As String
	Private SCashDeskModel As String
	Private SCashDesk As String
	Private sContractCustomer As String
	Private sShift As String
	
	''' <summary>
	''' Label lists for grouping levels 1, 2 and 3, loaded by MakeColLabel in Make and searched by
	''' FindLabel in FillData with the key built in s; each one feeds the MyValue label column of
	''' the same name (Col2, Col4, Col6).
	''' </summary>
	Private Col2 As New GBasic.GCollectionGBString
	Private Col4 As New GBasic.GCollectionGBString
	Private Col6 As New GBasic.GCollectionGBString
	
	''' <summary>
	''' Contract customers keyed by code. Make replaces this collection on every call and loads it
	''' through MakeContractCustomer, then Make's row check and FillData's contract cases both look
	''' customers up in it.
	''' </summary>
	Private Clients As New GCollectionGCustomer
	
	''' <summary>
	''' Group labels keyed by company, ticket code and min unit, loaded by MakeGroupLabel only when
	''' some level groups by that criterion; FillData reads them for the stat-group, ticket-type and
	''' accounting-group levels.
	''' </summary>
	Private TicketStats As New GBasic.GCollectionGBString
	Private TicketTypes As New GBasic.GCollectionGBString
	Private TicketAccs As New GBasic.GCollectionGBString
	
	' Génération de l'état
	Public Function Make(ByVal Company As GBasic.GBString, ByVal Stats As GCollectionGCriteria, ByVal Vouchs As GCollectionGCriteria, ByVal shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal CDMs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CCs As GCollectionGCriteria, ByVal TCCs As GCollectionGCriteria, ByVal TCs As GCollectionGCriteria, ByVal Cs As GCollectionGCriteria, ByVal VDs As GCollectionGCriteria, ByVal Amounts As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria, ByVal Deposits As GCollectionGCriteria, ByVal Supervisors As GCollectionGCriteria, ByVal ExternalRefs As GCollectionGCriteria, ByVal DateDeb As GBasic.GBDate, ByVal DateEnd As GBasic.GBDate, ByVal CalendarCode As GBasic.GBString, ByVal grp1 As ESaleBookGrpCriteria, ByVal grp2 As ESaleBookGrpCriteria, ByVal grp3 As ESaleBookGrpCriteria, ByVal Detail As Boolean, ByVal DetailGroup As Boolean, ByVal StatusBar As GUI.GStatusBar) As Boolean
		' Make's return value is the last status it assigned. It exits early with False when
		' period building, the query or MakeTS fails. Otherwise it ends with the result of the
		' last AddNew, or with the last setup call's result when no row was stored.
		Dim MyResult As GBasic.GMDBResultSet = Nothing
		' One GRSaleBook object is reused for every row, and each AddNew(True) writes its current
		' field values. Every field a row needs must therefore be set before AddNew, or it keeps
		' the previous stored row's value.
		Dim MyValue As New GRSaleBook
		Dim MyClient As GCustomer
		Dim Amount1, EuroTicketPrice As Double
		Dim StrQuery As String
		Dim Key As New GBasic.GBString
		Dim CodeLibelles As New GBasic.GCollectionGBString
		Dim WorkDate As New GBasic.GBDate
		Dim WorkPeriod As New GData.GPeriod
		Dim ValueSaleBook As String = ""
		Dim ValueInThis As Boolean = True
		Dim WithContractCustomer, WithContractCustomerType, WithContract, WithContractType As Boolean
		Dim CKey As New GBasic.GBString
		
		CKey.Value = ""
		Dim Cpt As Integer
		
		' Only grp1 is used unconditionally; grp2 and grp3 are read only when NbGrp reaches 2 or
		' 3, in the SELECT, GROUP BY, label loading and the row loop alike.
		Dim NbGrp As Integer = GGlobal.GiveNbGrp(grp1, grp2, grp3)
		' A fresh collection, so customers found by an earlier Make call on this instance cannot
		' satisfy the customer check in this run.
		Clients = New GCollectionGCustomer
		
		GGlobal.DisplayStatus(StatusBar, GGlobal.MMessage.FindMessage(0, 0) & "...")
		
		' Clears all stored GRSaleBook rows before any new row is added, so the report only shows
		' rows from this run.
		Make = GGlobal.MRSaleBook.DeleteAllGRSaleBook(True)
		
		If Not CalendarCode Is Nothing Then
			' With a calendar, MakeTMPPeriods builds the sale periods and returns in ValueSaleBook
			' the SQL condition that replaces the plain date range in the WHERE clause. The loop
			' later places each row in a period through FindSalePeriod.
			Make = GGlobal.MakeTMPPeriods(Company, CalendarCode, ValueSaleBook)
			If Not Make Then Exit Function
		End If
		
		' These four flags record whether any level groups by a contract-related criterion.
		' Together with non-Nothing contract filter collections, they decide whether the customer
		' list is loaded and whether contract rows need a known customer.
		WithContractCustomer = (grp1 = ESaleBookGrpCriteria.ESBGCContractCustomer) Or (grp2 = ESaleBookGrpCriteria.ESBGCContractCustomer) Or (grp3 = ESaleBookGrpCriteria.ESBGCContractCustomer)
		WithContractCustomerType = (grp1 = ESaleBookGrpCriteria.ESBGCContractCustomerType) Or (grp2 = ESaleBookGrpCriteria.ESBGCContractCustomerType) Or (grp3 = ESaleBookGrpCriteria.ESBGCContractCustomerType)
		WithContract = (grp1 = ESaleBookGrpCriteria.ESBGCContract) Or (grp2 = ESaleBookGrpCriteria.ESBGCContract) Or (grp3 = ESaleBookGrpCriteria.ESBGCContract)
		WithContractType = (grp1 = ESaleBookGrpCriteria.ESBGCContractType) Or (grp2 = ESaleBookGrpCriteria.ESBGCContractType) Or (grp3 = ESaleBookGrpCriteria.ESBGCContractType)
		
		' The SELECT groups by ticket key (company, code, min unit, usage), unit price, price
		' group and contract customer. It sums TicketQuantity into Quantity and Amount plus
		' Difference into SAmount, the two values the loop tests for zero.
		StrQuery = "SELECT S.TicketCompanyCode, S.TicketCode, S.TicketMinUnit, S.TicketUsage"
		StrQuery = StrQuery & ", S.TicketPrice, S.PriceGroupCode"
		StrQuery = StrQuery & ", Sum(S.TicketQuantity) AS Quantity"
		StrQuery = StrQuery & ", Sum(S.Amount+S.Difference) AS SAmount"
		StrQuery = StrQuery & ", S.ContractCustomerCode"
		' AccountingDate is selected when a calendar is used, because FindSalePeriod needs each
		' row's date, and when a level groups by date or start validity. The same condition guards
		' the GROUP BY. Any plain column added to the SELECT must also go into GROUP BY, or the
		' aggregate query is rejected.
		If Not CalendarCode Is Nothing Or (grp1 = ESaleBookGrpCriteria.ESBGCDate) Or (grp2 = ESaleBookGrpCriteria.ESBGCDate) Or (grp3 = ESaleBookGrpCriteria.ESBGCDate) Or (grp1 = ESaleBookGrpCriteria.ESBGCStartValidity) Or (grp2 = ESaleBookGrpCriteria.ESBGCStartValidity) Or (grp3 = ESaleBookGrpCriteria.ESBGCStartValidity) Then
			StrQuery = StrQuery & ", CS.AccountingDate as AccountingDate"
		End If
		' A criterion adds a column only when it needs database data not already selected.
		' Groupings taken from the ticket itself, such as product, customer type or time, are
		' resolved in FillData from GTicket, and payment type and VAT rate add nothing.
		Select Case grp1
			Case ESaleBookGrpCriteria.ESBGCShift
				' The shift key is built in SQL as trimmed text: accounting date, a space, then
				' cash desk, cash desk model, user and position number joined by hyphens. For date
				' text D, desk C1, model M, user U and position 2 it reads 'D C1-M-U-2'.
				' SQLConverter supplies the trim and string syntax for the current BaseType, and
				' the alias Shift is the column FillData reads.
				StrQuery = StrQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
			Case ESaleBookGrpCriteria.ESBGCUser
				StrQuery = StrQuery & ", CS.UserCode"
			Case ESaleBookGrpCriteria.ESBGCCashDeskModel
				StrQuery = StrQuery & ", CS.CashDeskModelCode"
			Case ESaleBookGrpCriteria.ESBGCCashdesk
				StrQuery = StrQuery & ", CS.CashDeskCode"
			Case ESaleBookGrpCriteria.ESBGCStartValidity
				StrQuery = StrQuery & ", S.StartValidityDate"
			Case ESaleBookGrpCriteria.ESBGCVoucher
				StrQuery = StrQuery & ", S.Voucher"
			Case ESaleBookGrpCriteria.ESBGCExternalRef
				StrQuery = StrQuery & ", S.ExternalRef"
			Case ESaleBookGrpCriteria.ESBGCPaymentType
			Case ESaleBookGrpCriteria.ESBGCVATRate
			Case Else
		End Select
		
		' The grp2 and grp3 blocks repeat the grp1 column list. Keep all three, and the three
		' matching GROUP BY blocks, in step when a criterion is added.
		If NbGrp >= 2 Then
			Select Case grp2
				Case ESaleBookGrpCriteria.ESBGCShift
					StrQuery = StrQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
				Case ESaleBookGrpCriteria.ESBGCUser
					StrQuery = StrQuery & ", CS.UserCode"
				Case ESaleBookGrpCriteria.ESBGCCashDeskModel
					StrQuery = StrQuery & ", CS.CashDeskModelCode"
				Case ESaleBookGrpCriteria.ESBGCCashdesk
					StrQuery = StrQuery & ", CS.CashDeskCode"
				Case ESaleBookGrpCriteria.ESBGCStartValidity
					StrQuery = StrQuery & ", S.StartValidityDate"
				Case ESaleBookGrpCriteria.ESBGCVoucher
					StrQuery = StrQuery & ", S.Voucher"
				Case ESaleBookGrpCriteria.ESBGCExternalRef
					StrQuery = StrQuery & ", S.ExternalRef"
				Case ESaleBookGrpCriteria.ESBGCPaymentType
				Case ESaleBookGrpCriteria.ESBGCVATRate
				Case Else
			End Select
		End If
		
		If NbGrp >= 3 Then
			Select Case grp3
				Case ESaleBookGrpCriteria.ESBGCShift
					StrQuery = StrQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")) & " AS [Shift]"
				Case ESaleBookGrpCriteria.ESBGCUser
					StrQuery = StrQuery & ", CS.UserCode"
				Case ESaleBookGrpCriteria.ESBGCCashDeskModel
					StrQuery = StrQuery & ", CS.CashDeskModelCode"
				Case ESaleBookGrpCriteria.ESBGCCashdesk
					StrQuery = StrQuery & ", CS.CashDeskCode"
				Case ESaleBookGrpCriteria.ESBGCStartValidity
					StrQuery = StrQuery & ", S.StartValidityDate"
				Case ESaleBookGrpCriteria.ESBGCVoucher
					StrQuery = StrQuery & ", S.Voucher"
				Case ESaleBookGrpCriteria.ESBGCExternalRef
					StrQuery = StrQuery & ", S.ExternalRef"
				Case ESaleBookGrpCriteria.ESBGCPaymentType
				Case ESaleBookGrpCriteria.ESBGCVATRate
				Case Else
			End Select
		End If
		
		' Old-style join: each sale operation is matched to its cash state through the WHERE
		' conditions on company and on InternalRef = CashState_InternalRef.
		StrQuery = StrQuery & " FROM SaleOperation AS S, CashState as CS"
		StrQuery = StrQuery & " WHERE CS.CompanyCode=S.CompanyCode"
		StrQuery = StrQuery & " AND CS.InternalRef=S.CashState_InternalRef "
		' Without a calendar, the accounting date must lie between DateDeb and DateEnd inclusive.
		' With one, the MakeTMPPeriods fragment is appended instead, and DateDeb and DateEnd play
		' no part in the query.
		If CalendarCode Is Nothing Then 
			StrQuery = StrQuery & " AND CS.AccountingDate >= " & DateDeb.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
			StrQuery = StrQuery & " AND CS.AccountingDate <= " & DateEnd.DateTimeVBtoSQL(GAccountGAGlobal_definst.GA.BaseType)
		Else 
			StrQuery = StrQuery & ValueSaleBook
		End If
		' VBtoSQLEgal supplies the comparison for the company code, and it is applied to
		' TicketCompanyCode, the ticket's company, not to CS.CompanyCode.
		StrQuery = StrQuery & " AND S.TicketCompanyCode " & Company.VBtoSQLEgal
		
		' Each helper returns a restriction for one criteria collection on the given column or
		' expression, which is appended to the WHERE clause. The shift filter reuses the exact
		' Shift expression, so a selected shift is compared with the same text FillData shows as
		' the code.
		StrQuery = StrQuery & GGlobal.MakeLimit(shifts, GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber")))
		StrQuery = StrQuery & GGlobal.MakeLimit(Users, "CS.UserCode")
		StrQuery = StrQuery & GGlobal.MakeLimit(CDs, "CS.CashDeskCode")
		StrQuery = StrQuery & GGlobal.MakeLimit(CDMs, "CS.CashDeskModelCode")
		StrQuery = StrQuery & GGlobal.MakeLimit(PGs, "S.PriceGroupCode")
		StrQuery = StrQuery & GGlobal.MakeLimit(Vouchs, "S.Voucher")
		' Tickets, contract customers, operation types, start-validity dates, amounts and deposits
		' use dedicated helpers. Amounts are matched against the unit TicketPrice, not the summed
		' amount.
		StrQuery = StrQuery & GGlobal.MakeTicketLimit(Tickets)
		StrQuery = StrQuery & GGlobal.MakeCCLimit(CCs, "S.ContractCustomerCode")
		StrQuery = StrQuery & GGlobal.MakeOperationTypeLimit(OperationTypes, "S.TransactionCode")
		StrQuery = StrQuery & GGlobal.MakeTimeLimit(VDs, "S.StartValidityDate")
		StrQuery = StrQuery & GGlobal.MakeNumLimit(Amounts, "S.TicketPrice")
		StrQuery = StrQuery & GGlobal.MakeBooleanLimit(Deposits, "S.Deposit")
		' Supervisors are matched against S.UserCode on the sale operation, while Users above are
		' matched against CS.UserCode on the cash state.
		StrQuery = StrQuery & GGlobal.MakeLimit(Supervisors, "S.UserCode")
		StrQuery = StrQuery & GGlobal.MakeLimit(ExternalRefs, "S.ExternalRef")
		
		' GROUP BY repeats the non-aggregated SELECT columns under the same conditions; the Shift
		' expression is repeated here without its alias.
		StrQuery = StrQuery & " GROUP BY S.TicketCompanyCode, S.TicketCode"
		StrQuery = StrQuery & ", S.TicketMinUnit, S.TicketUsage"
		StrQuery = StrQuery & ", S.TicketPrice, S.PriceGroupCode"
		StrQuery = StrQuery & ", S.ContractCustomerCode"
		If Not CalendarCode Is Nothing Or (grp1 = ESaleBookGrpCriteria.ESBGCDate) Or (grp2 = ESaleBookGrpCriteria.ESBGCDate) Or (grp3 = ESaleBookGrpCriteria.ESBGCDate) Or (grp1 = ESaleBookGrpCriteria.ESBGCStartValidity) Or (grp2 = ESaleBookGrpCriteria.ESBGCStartValidity) Or (grp3 = ESaleBookGrpCriteria.ESBGCStartValidity) Then
			StrQuery = StrQuery & ",CS.AccountingDate"
		End If
		Select Case grp1
			Case ESaleBookGrpCriteria.ESBGCShift
				StrQuery = StrQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
			Case ESaleBookGrpCriteria.ESBGCUser
				StrQuery = StrQuery & ", CS.UserCode"
			Case ESaleBookGrpCriteria.ESBGCCashDeskModel
				StrQuery = StrQuery & ", CS.CashDeskModelCode"
			Case ESaleBookGrpCriteria.ESBGCCashdesk
				StrQuery = StrQuery & ", CS.CashDeskCode"
			Case ESaleBookGrpCriteria.ESBGCStartValidity
				StrQuery = StrQuery & ", S.StartValidityDate"
			Case ESaleBookGrpCriteria.ESBGCVoucher
				StrQuery = StrQuery & ", S.Voucher"
			Case ESaleBookGrpCriteria.ESBGCExternalRef
				StrQuery = StrQuery & ", S.ExternalRef"
			Case ESaleBookGrpCriteria.ESBGCPaymentType
			Case ESaleBookGrpCriteria.ESBGCVATRate
			Case Else
		End Select
		If NbGrp >= 2 Then
			Select Case grp2
				Case ESaleBookGrpCriteria.ESBGCShift
					StrQuery = StrQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
				Case ESaleBookGrpCriteria.ESBGCUser
					StrQuery = StrQuery & ", CS.UserCode"
				Case ESaleBookGrpCriteria.ESBGCCashDeskModel
					StrQuery = StrQuery & ", CS.CashDeskModelCode"
				Case ESaleBookGrpCriteria.ESBGCCashdesk
					StrQuery = StrQuery & ", CS.CashDeskCode"
				Case ESaleBookGrpCriteria.ESBGCStartValidity
					StrQuery = StrQuery & ", S.StartValidityDate"
				Case ESaleBookGrpCriteria.ESBGCVoucher
					StrQuery = StrQuery & ", S.Voucher"
				Case ESaleBookGrpCriteria.ESBGCExternalRef
					StrQuery = StrQuery & ", S.ExternalRef"
				Case ESaleBookGrpCriteria.ESBGCPaymentType
				Case ESaleBookGrpCriteria.ESBGCVATRate
				Case Else
			End Select
		End If
		If NbGrp >= 3 Then
			Select Case grp3
				Case ESaleBookGrpCriteria.ESBGCShift
					StrQuery = StrQuery & "," & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.AccountingDate")) & "+' '+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.CashDeskModelCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, "CS.UserCode") & "+'-'+" & GBasicGBGlobal_definst.GB.SQLConverter.GTrim(GAccountGAGlobal_definst.GA.BaseType, GBasicGBGlobal_definst.GB.SQLConverter.GCStr(GAccountGAGlobal_definst.GA.BaseType, "CS.PositionNumber"))
				Case ESaleBookGrpCriteria.ESBGCUser
					StrQuery = StrQuery & ", CS.UserCode"
				Case ESaleBookGrpCriteria.ESBGCCashDeskModel
					StrQuery = StrQuery & ", CS.CashDeskModelCode"
				Case ESaleBookGrpCriteria.ESBGCCashdesk
					StrQuery = StrQuery & ", CS.CashDeskCode"
				Case ESaleBookGrpCriteria.ESBGCStartValidity
					StrQuery = StrQuery & ", S.StartValidityDate"
				Case ESaleBookGrpCriteria.ESBGCVoucher
					StrQuery = StrQuery & ", S.Voucher"
				Case ESaleBookGrpCriteria.ESBGCExternalRef
					StrQuery = StrQuery & ", S.ExternalRef"
				Case ESaleBookGrpCriteria.ESBGCPaymentType
				Case ESaleBookGrpCriteria.ESBGCVATRate
				Case Else
			End Select
		End If
		' Rows come sorted by ticket code, then usage, both descending, and are added to
		' GRSaleBook in that order.
		StrQuery = StrQuery & " ORDER BY S.TicketCode DESC,S.TicketUsage DESC"
		
		' Runs the query into MyResult; on failure Make returns False before any label or row
		' work.
		Make = GAccountGAGlobal_definst.GA.ExecuteQueryWithResultNoNbr(StrQuery, MyResult)
		If Not Make Then Exit Function
		
		' MakeTS loads CodeLibelles from the statistic, accounting, type and ticket criteria; that
		' lookup decides whether a row's ticket is reported at all.
		Make = GGlobal.MakeTS(Company, Stats, Accs, Types, Tickets, CodeLibelles)
		If Not Make Then Exit Function
		' Labels for levels 1 to 3 are loaded into Col2, Col4 and Col6 for FillData's final
		' FindLabel.
		Make = (GGlobal.MakeColLabel(Col2, Company, grp1))
		If NbGrp >= 2 Then Make = (GGlobal.MakeColLabel(Col4, Company, grp2))
		If NbGrp >= 3 Then Make = (GGlobal.MakeColLabel(Col6, Company, grp3))
		
		' Ticket-type, accounting-group and stat-group labels are loaded only when some level
		' groups by them, because FillData only reads these collections for those criteria.
		If (grp1 = ESaleBookGrpCriteria.ESBGCTicketType) Or (grp2 = ESaleBookGrpCriteria.ESBGCTicketType) Or (grp3 = ESaleBookGrpCriteria.ESBGCTicketType) Then Make = GGlobal.MakeGroupLabel(Company, Types, TicketTypes, GDataGDGlobal_definst.GD.GetGroupTypeCode(EGroupTypeCode.EGTCTickettype))
		If (grp1 = ESaleBookGrpCriteria.ESBGCTicketacc) Or (grp2 = ESaleBookGrpCriteria.ESBGCTicketacc) Or (grp3 = ESaleBookGrpCriteria.ESBGCTicketacc) Then Make = GGlobal.MakeGroupLabel(Company, Accs, TicketAccs, GDataGDGlobal_definst.GD.GetGroupTypeCode(EGroupTypeCode.EGTCTickettacc))
		If (grp1 = ESaleBookGrpCriteria.ESBGCStatGroup) Or (grp2 = ESaleBookGrpCriteria.ESBGCStatGroup) Or (grp3 = ESaleBookGrpCriteria.ESBGCStatGroup) Then Make = GGlobal.MakeGroupLabel(Company, Stats, TicketStats, GDataGDGlobal_definst.GD.GetGroupTypeCode(EGroupTypeCode.EGTCStatGroup))
		' The customer list is loaded when any level groups by a contract criterion or when any
		' contract filter collection is not Nothing. An empty but non-Nothing collection, as
		' BasicTest passes, still triggers the load.
		If WithContractCustomer Or WithContractCustomerType Or WithContract Or WithContractType Or Not CCs Is Nothing Or Not TCCs Is Nothing Or Not TCs Is Nothing Or Not Cs Is Nothing Then
			Make = GGlobal.MakeContractCustomer(Company, Clients, TCCs, TCs, Cs, CCs)
		End If
		
		' Product type, customer type, unit and validity filters are not applied in SQL.
		' GetCodesInCriterion turns each criteria collection into two lists, and
		' ValidateValueInFilter checks them per row once the ticket is loaded.
		Dim colPTValues, colPTStrings As New List(Of String)
		Call GGlobal.GetCodesInCriterion(ProductTypes, colPTValues, colPTStrings)
		
		Dim cpValues, cpStrings As New List(Of String)
		Call GGlobal.GetCodesInCriterion(CustomerTypes, cpValues, cpStrings)
		
		' Gestion des unités et des validités cumulatives
		Dim cuValues, cuStrings As New List(Of String)
		Call GGlobal.GetCodesInCriterion(Units, cuValues, cuStrings)
		Dim cvValues, cvStrings As New List(Of String)
		Call GGlobal.GetCodesInCriterion(Validities, cvValues, cvStrings)
		
		' Make holds only the result of the last call above. An earlier False from MakeColLabel
		' or MakeGroupLabel does not by itself stop the loop; a failed MakeTS ends Make above.
		If Make Then
			' The loop ends at end of data or as soon as Make is False. Inside it, the currency
			' conversions and then AddNew overwrite Make, so only a failed AddNew stops the loop.
			While Not (MyResult.EOF Or Not Make)
				' The label key is company, ticket code and min unit, each trimmed and joined
				' without separators. For example, company 'C', ticket 'T1' and min unit 3 give
				' 'CT13'. FillData uses the same key shape with the group label collections.
				MyValue.Label = CodeLibelles.FindItem( _
					GGlobal.TrimObj(MyResult.rdoColumns("TicketCompanyCode").Value) & _
					GGlobal.TrimObj(MyResult.rdoColumns("TicketCode").Value) & _
					GGlobal.TrimObj(MyResult.rdoColumns("TicketMinUnit").Value))
				
				' A row is kept only if its ticket has a non-empty label and its summed quantity
				' or amount is non-zero. Quantity 2 with amount 0 is kept; quantity 0 with amount
				' 0 is dropped. AndAlso skips the numeric tests when the label is missing.
				ValueInThis = ((Not MyValue.Label Is Nothing) _
					AndAlso Not MyValue.Label.Value = "") _
					AndAlso ((CDbl(MyResult.rdoColumns("Quantity").Value) <> 0) _
					Or (CDbl(MyResult.rdoColumns("SAmount").Value) <> 0))
				
				If ValueInThis Then
					' Rows without a contract customer skip this check. With contract grouping or
					' filtering active, a row whose customer is not in Clients is dropped, which
					' also means FillData's contract cases always find a customer.
					If Not IsDBNull(MyResult.rdoColumns("ContractCustomerCode").Value) Then
						If WithContractCustomer Or WithContractCustomerType Or WithContract Or WithContractType Or Not CCs Is Nothing Or Not TCCs Is Nothing Or Not TCs Is Nothing Or Not Cs Is Nothing Then
							MyClient = Clients.FindItem(GGlobal.TrimObj(MyResult.rdoColumns("ContractCustomerCode").Value))
							ValueInThis = Not (MyClient Is Nothing)
						End If
					End If
				End If
				
				If ValueInThis Then
					' With a calendar, the row's accounting date must fall in one of the built
					' periods. FindSalePeriod also fills WorkPeriod, whose dates and type code are
					' stored on the row. Without a calendar, WorkPeriod is not filled here.
					If Not CalendarCode Is Nothing Then
						WorkDate.Value = CDate(MyResult.rdoColumns("AccountingDate").Value)
						ValueInThis = GGlobal.FindSalePeriod(WorkDate, WorkPeriod)
					End If
				End If
				
				If ValueInThis Then
					' The ticket is loaded by company, code and min unit, and a row whose ticket
					' cannot be found is dropped before any ticket field is read.
					Dim Ticket As GData.GTicket = GData.GDataProxy.GetTicket(New GBString(TrimObj(MyResult.rdoColumns("TicketCompanyCode").Value)), New GBString(TrimObj(MyResult.rdoColumns("TicketCode").Value)), CShort(GGlobal.TrimObj(MyResult.rdoColumns("TicketMinUnit").Value)))
					' TicketUsage is parsed from the trimmed column text and combined with codes
					' in several keys below.
					Dim TicketUsage As Integer = CInt(Trim(CStr(MyResult.rdoColumns("TicketUsage").Value)))
					If Ticket Is Nothing Then ValueInThis = False
					
					' The in-memory filters run in order and stop at the first failure, and codes
					' are upper-cased before matching. The validity key is unit code plus usage
					' without padding, so unit 'J' with usage 5 is checked as 'J5', while the
					' displayed codes use two digits.
					If ValueInThis Then ValueInThis = GGlobal.ValidateValueInFilter(Ticket.ProductType_Code.Value.ToUpper, colPTValues, colPTStrings)
					If ValueInThis Then ValueInThis = GGlobal.ValidateValueInFilter(Ticket.CustomerType_Code.Value.ToUpper, cpValues, cpStrings)
					If ValueInThis Then ValueInThis = GGlobal.ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper, cuValues, cuStrings)
					If ValueInThis Then ValueInThis = GGlobal.ValidateValueInFilter(Ticket.Unit_Code.Value.ToUpper & TicketUsage.ToString, cvValues, cvStrings)
					
					
					If ValueInThis Then
						' Period dates and label come from WorkPeriod, so they only describe the
						' row when a calendar filled it above.
						MyValue.PeriodStartDate.Value = WorkPeriod.StartDate.Value
						MyValue.PeriodEndDate.Value = WorkPeriod.EndDate.Value
						MyValue.PeriodLabel.Value = WorkPeriod.PeriodType_Code.Value
						
						MyValue.CompanyCode.SQLToVB((MyResult.rdoColumns("TicketCompanyCode").Value))
						' The Ticket column is the code plus usage padded to two digits: ticket
						' 'ABC' with usage 5 becomes 'ABC05'.
						MyValue.Ticket.Value = Ticket.Code.Value & TicketUsage.ToString("00")
						MyValue.Price.Value = CDbl(MyResult.rdoColumns("TicketPrice").Value)
						' Quantity is stored as an Integer converted from the summed value, while
						' price and amount stay Double.
						MyValue.Quantity = CInt(MyResult.rdoColumns("Quantity").Value)
						MyValue.Amount.Value = CDbl(MyResult.rdoColumns("SAmount").Value)
						MyValue.PriceGroupCode.Value = GGlobal.TrimObj(MyResult.rdoColumns("PriceGroupCode").Value)
						
						' Second-currency values are filled only when a second currency is
						' configured. If a Convert call returns False, the matching euro field is
						' left as it was.
						If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
							Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(MyValue.Price.Value, GDataGDGlobal_definst.GD.SecondCurrency, EuroTicketPrice)
							If Make Then MyValue.EuroPrice.Value = EuroTicketPrice
							Make = GDataGDGlobal_definst.GD.MainCurrency.Convert(MyValue.Amount.Value, GDataGDGlobal_definst.GD.SecondCurrency, Amount1)
							If Make Then MyValue.euroAmount.Value = Amount1
						End If
						
						' Group columns are filled only for a grouped report. Unused levels are
						' blanked so the reused MyValue does not carry another row's level 2 or 3
						' values.
						If DetailGroup Then
							FillData(grp1, Detail, MyResult, Ticket, TicketUsage, Col2, MyValue.Col1, MyValue.Col2)
							If NbGrp >= 2 Then
								FillData(grp2, Detail, MyResult, Ticket, TicketUsage, Col4, MyValue.Col3, MyValue.Col4)
							Else 
								MyValue.Col3.Value = ""
								MyValue.Col4.Value = ""
							End If
							If NbGrp >= 3 Then
								FillData(grp3, Detail, MyResult, Ticket, TicketUsage, Col6, MyValue.Col5, MyValue.Col6)
							Else 
								MyValue.Col5.Value = ""
								MyValue.Col6.Value = ""
							End If
						End If
						' AddNew(True) stores the current MyValue state, and its result also
						' decides whether the loop continues.
						Make = MyValue.AddNew(True)
						
						If Make Then
							Cpt = Cpt + 1
							' Progress is shown after every 50th stored row (50, 100, ...),
							' counting only rows AddNew accepted.
							If Cpt Mod 50 = 0 Then
								GGlobal.DisplayStatus(StatusBar, GGlobal.MMessage.FindMessage(0, 1) & " (" & CStr(Cpt) & ")")
							End If
						End If
					End If
				End If
				' MoveNext runs for every row, kept or not; without it the loop would keep reading
				' the same row.
				MyResult.MoveNext()
			End While
		End If
	End Function
	
	''' <summary>
	''' Writes one grouping level's code and label for the current row into colCode and colLabel, a
	''' MyValue column pair. The first Select sets the code and, for most criteria, a lookup key s.
	''' The second Select keeps a label already set, builds one from the ticket or validity, or
	''' looks s up in LabelList.
	''' </summary>
	Private Sub FillData(ByVal grp As ESaleBookGrpCriteria, ByVal detail As Boolean, ByVal myResult As GBasic.GMDBResultSet, ByVal Ticket As GData.GTicket, ByVal TicketUsage As Integer, ByVal LabelList As GBasic.GCollectionGBString, ByRef colCode As GBasic.GBString, ByRef colLabel As GBasic.GBString)
		
		Dim s As New GBasic.GBString
		
		Select Case grp
			Case ESaleBookGrpCriteria.ESBGCTicketPrice
				' The price code is padded to nine integer and nine decimal digits so codes sort
				' as text in price order: 12.5 becomes '000000012.500000000'. The label is the
				' formatted currency amount.
				colCode.Value = CDbl(myResult.rdoColumns("TicketPrice").Value).ToString(New String("0"c, 9) & "." & New String("0"c, 9))
				colLabel.Value = GDataGDGlobal_definst.GD.MainCurrency.FormatCurrency(myResult.rdoColumns("TicketPrice").Value, True)
			Case ESaleBookGrpCriteria.ESBGCVoucher
				' The Voucher column exists only when Make selected it because some level groups
				' by voucher. The same holds for Shift, UserCode, CashDeskModelCode, CashDeskCode,
				' StartValidityDate and ExternalRef below, so selection and use must stay in step.
				colCode.SQLToVB(myResult.rdoColumns("Voucher"))
				s.Value = colCode.Value
			Case ESaleBookGrpCriteria.ESBGCTime
				' Time grouping uses unit code plus two-digit usage as its code, so unit 'J' with
				' usage 5 gives 'J05'. Its label comes from FindBestValidityLabel in the second
				' Select.
				colCode.Value = Ticket.Unit_Code.Value & TicketUsage.ToString("00")
			Case ESaleBookGrpCriteria.ESbGCProduct
				colCode.Value = Ticket.ProductType_Code.Value
				' s is the key FindLabel searches in LabelList: a company code, a hyphen, then the
				' code, for example 'C-P1' for company C and product type P1.
				s.Value = Ticket.ProductType_CompanyCode.Value & "-" & Ticket.ProductType_Code.Value
			Case ESaleBookGrpCriteria.ESBGCCustomer
				colCode.Value = Ticket.CustomerType_Code.Value
				s.Value = Ticket.CustomerType_CompanyCode.Value & "-" & Ticket.CustomerType_Code.Value
			Case ESaleBookGrpCriteria.ESBGCProductCustomer
				colCode.Value = Ticket.ProductType_Code.Value & Ticket.CustomerType_Code.Value
				' The product-customer code joins the two type codes without a separator, while
				' its key uses the ticket's own company and hyphens.
				s.Value = Ticket.CompanyCode.Value & "-" & Ticket.ProductType_Code.Value & "-" & Ticket.CustomerType_Code.Value
			Case ESaleBookGrpCriteria.ESBGCTicket
				' Ticket grouping uses the same code-plus-usage form as MyValue.Ticket. s is blank
				' because the label is taken from the ticket in the second Select, and only when
				' detail is False.
				colCode.Value = Ticket.Code.Value & TicketUsage.ToString("00")
				s.Value = ""
			Case ESaleBookGrpCriteria.ESBGCStatGroup
				' The stat, type and accounting group codes are labels found in the group
				' collections under the company, code and min unit key Make also uses for
				' CodeLibelles. The found text then becomes part of the key for LabelList.
				colCode.Value = GGlobal.FindLabel(TicketStats, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(CInt(Ticket.MinUnit)))
				s.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
			Case ESaleBookGrpCriteria.ESBGCTicketType
				colCode.Value = GGlobal.FindLabel(TicketTypes, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(CInt(Ticket.MinUnit)))
				s.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
			Case ESaleBookGrpCriteria.ESBGCTicketacc
				colCode.Value = GGlobal.FindLabel(TicketAccs, Ticket.CompanyCode.Value & Ticket.Code.Value & CStr(CInt(Ticket.MinUnit)))
				s.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
			Case ESaleBookGrpCriteria.ESBGCPriceGroup
				colCode.SQLToVB(myResult.rdoColumns("PriceGroupCode").Value)
				s.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
			Case ESaleBookGrpCriteria.ESBGCShift
				' The shift code is the SQL-built shift text; s stays blank, so the label is
				' FindLabel on an empty key.
				colCode.SQLToVB(myResult.rdoColumns("Shift").Value)
				s.Value = ""
			Case ESaleBookGrpCriteria.ESBGCUser
				colCode.SQLToVB(myResult.rdoColumns("UserCode").Value)
				s.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
			Case ESaleBookGrpCriteria.ESBGCCashDeskModel
				colCode.SQLToVB(myResult.rdoColumns("CashDeskModelCode").Value)
				s.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
			Case ESaleBookGrpCriteria.ESBGCCashdesk
				colCode.SQLToVB(myResult.rdoColumns("CashDeskCode").Value)
				s.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
			Case ESaleBookGrpCriteria.ESBGCContractCustomer
				colCode.SQLToVB(myResult.rdoColumns("ContractCustomerCode").Value)
				s.Value = Ticket.CompanyCode.Value & "-" & colCode.Value
			Case ESaleBookGrpCriteria.ESBGCStartValidity
				' Date codes use DateFormatStringRevDB and labels DateFormatString. Both are set
				' here, so the second Select leaves them untouched.
				Dim MyDate As New GBasic.GBDate(CDate(myResult.rdoColumns("StartValidityDate").Value))
				colCode.Value = MyDate.DateFormatStringRevDB
				colLabel.Value = MyDate.DateFormatString
			Case ESaleBookGrpCriteria.ESBGCDate
				' AccountingDate is selected whenever any level groups by date, so this read is
				' always backed by the query.
				Dim MyDate As New GBasic.GBDate(CDate(myResult.rdoColumns("AccountingDate").Value))
				colCode.Value = MyDate.DateFormatStringRevDB
				colLabel.Value = MyDate.DateFormatString
			Case ESaleBookGrpCriteria.ESBGCContractCustomerType
				' The contract customer-type, contract and contract-type levels blank code and key
				' first, so rows without a customer get empty values. With a customer, Make has
				' already dropped rows whose customer is not in Clients.
				s.Value = ""
				colCode.Value = ""
				If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
					Dim Customer As GCustomer
					Customer = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
					colCode.Value = Customer.CustomerType.Value
					s.Value = Customer.CompanyCode.Value & "-" & Customer.CustomerType.Value
				End If
			Case ESaleBookGrpCriteria.ESBGCContract
				s.Value = ""
				colCode.Value = ""
				If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
					Dim Customer As GCustomer
					Customer = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
					colCode.Value = Customer.ContractCode.Value
					s.Value = Customer.CompanyCode.Value & "-" & Customer.ContractCode.Value
				End If
			Case ESaleBookGrpCriteria.ESBGCContractType
				s.Value = ""
				colCode.Value = ""
				If Not IsDBNull(myResult.rdoColumns("ContractCustomerCode").Value) Then
					Dim Customer As GCustomer
					Customer = Clients.FindItem(GGlobal.TrimObj(myResult.rdoColumns("ContractCustomerCode").Value))
					' The contract-type code is a message text looked up by the numeric contract
					' type, and its key is that number as text, so type 2 gives key '2'.
					colCode.Value = GDataGDGlobal_definst.GD.MMessage.FindMessage(60, CInt(Customer.ContractType))
					s.Value = CStr(CInt(Customer.ContractType))
				End If
			Case ESaleBookGrpCriteria.ESBGCExternalRef
				colCode.SQLToVB(myResult.rdoColumns("ExternalRef"))
				s.Value = colCode.Value
		End Select
		Select Case grp
			' Price, date and start-validity labels were set in the first Select and are kept as
			' they are.
			Case ESaleBookGrpCriteria.ESBGCTicketPrice, ESaleBookGrpCriteria.ESBGCDate, ESaleBookGrpCriteria.ESBGCStartValidity
			Case ESaleBookGrpCriteria.ESBGCTicket
				If Not detail Then colLabel.Value = Ticket.Label.Value
			Case ESaleBookGrpCriteria.ESBGCTime
				' The time label is chosen by FindBestValidityLabel from the ticket's unit
				' company, unit code and usage.
				colLabel.Value = GGlobal.FindBestValidityLabel(Ticket.Unit_CompanyCode.Value, Ticket.Unit_Code.Value, TicketUsage)
			Case Else
				' Every other criterion takes its label from LabelList under key s; a criterion
				' with no case in the first Select leaves s empty.
				colLabel.Value = GGlobal.FindLabel(LabelList, s.Value)
		End Select
		
	End Sub
	
	''' <summary>
	''' Configures the shared report object and launches it. Header must run first, because it
	''' resets the object and fills the first formula slots, while Edit writes its own slots without
	''' resetting.
	''' </summary>
	Public Sub Edit(ByRef destination As Short, ByRef grp1 As ESaleBookGrpCriteria, ByRef grp2 As ESaleBookGrpCriteria, ByRef grp3 As ESaleBookGrpCriteria, ByRef Detail As Boolean, ByRef DetailGroup As Boolean, ByRef RTitle As GBasic.GBString, ByRef CalendarCode As GBasic.GBString, ByRef Graph As EGraphicType)
		Dim FileName As String = ""
		
		Dim NbC As Short

		Dim NbGrp As Integer = GGlobal.GiveNbGrp(grp1, grp2, grp3)
		Dim Temp As Boolean
        Dim EuroSimple As New GBasic.GBDouble
		Temp = True
		
		' An explicit RTitle wins. Otherwise a grouped report builds the title from the first
		' level's message and appends the 2 variant for levels 2 and 3, while an ungrouped report
		' uses the simple title.
		If RTitle.Value = "" Then
			If DetailGroup Then
				' A grp1 with no case here, such as payment type or VAT rate, leaves ReportTitle
				' unchanged.
				Select Case grp1
					Case ESaleBookGrpCriteria.ESBGCTime
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitle)
					Case ESaleBookGrpCriteria.ESbGCProduct
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleProd)
					Case ESaleBookGrpCriteria.ESBGCCustomer
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCust)
					Case ESaleBookGrpCriteria.ESBGCProductCustomer
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleProdCust)
					Case ESaleBookGrpCriteria.ESBGCTicket
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicket)
					Case ESaleBookGrpCriteria.ESBGCTicketType
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketType)
					Case ESaleBookGrpCriteria.ESBGCTicketacc
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketAcc)
					Case ESaleBookGrpCriteria.ESBGCDate
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleDate)
					Case ESaleBookGrpCriteria.ESBGCPriceGroup
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitlePriceGroup)
					Case ESaleBookGrpCriteria.ESBGCShift
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleShift)
					Case ESaleBookGrpCriteria.ESBGCUser
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleUser)
					Case ESaleBookGrpCriteria.ESBGCCashDeskModel
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCashDeskModel)
					Case ESaleBookGrpCriteria.ESBGCCashdesk
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCashDesk)
					Case ESaleBookGrpCriteria.ESBGCContractCustomer
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractcustomer)
					Case ESaleBookGrpCriteria.ESBGCStartValidity
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleValidity)
					Case ESaleBookGrpCriteria.ESBGCContractCustomerType
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractCustomerType)
					Case ESaleBookGrpCriteria.ESBGCContract
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContract)
					Case ESaleBookGrpCriteria.ESBGCContractType
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractType)
					Case ESaleBookGrpCriteria.ESBGCStatGroup
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleStatGroup)
					Case ESaleBookGrpCriteria.ESBGCVoucher
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleVoucher)
					Case ESaleBookGrpCriteria.ESBGCTicketPrice
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketPrice)
					Case ESaleBookGrpCriteria.ESBGCExternalRef
						GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ELTitleExternalRef)
				End Select
				If NbGrp >= 2 Then
					Select Case grp2
						Case ESaleBookGrpCriteria.ESBGCTime
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitle2)
						Case ESaleBookGrpCriteria.ESbGCProduct
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleProd2)
						Case ESaleBookGrpCriteria.ESBGCCustomer
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCust2)
						Case ESaleBookGrpCriteria.ESBGCProductCustomer
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleProdCust2)
						Case ESaleBookGrpCriteria.ESBGCTicket
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicket2)
						Case ESaleBookGrpCriteria.ESBGCTicketType
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketType2)
						Case ESaleBookGrpCriteria.ESBGCTicketacc
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketAcc2)
						Case ESaleBookGrpCriteria.ESBGCDate
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleDate2)
						Case ESaleBookGrpCriteria.ESBGCPriceGroup
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitlePriceGroup2)
						Case ESaleBookGrpCriteria.ESBGCShift
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleShift2)
						Case ESaleBookGrpCriteria.ESBGCUser
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleUser2)
						Case ESaleBookGrpCriteria.ESBGCCashDeskModel
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCashDeskModel2)
						Case ESaleBookGrpCriteria.ESBGCCashdesk
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCashDesk2)
						Case ESaleBookGrpCriteria.ESBGCContractCustomer
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractcustomer2)
						Case ESaleBookGrpCriteria.ESBGCStartValidity
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleValidity2)
						Case ESaleBookGrpCriteria.ESBGCContractCustomerType
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractCustomerType2)
						Case ESaleBookGrpCriteria.ESBGCContract
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContract2)
						Case ESaleBookGrpCriteria.ESBGCContractType
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractType2)
						Case ESaleBookGrpCriteria.ESBGCStatGroup
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleStatGroup2)
						Case ESaleBookGrpCriteria.ESBGCVoucher
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleVoucher2)
						Case ESaleBookGrpCriteria.ESBGCTicketPrice
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketPrice2)
						Case ESaleBookGrpCriteria.ESBGCExternalRef
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleExternalRef2)
					End Select
				End If
				' The third level is named in the title only when no graph is requested.
				If NbGrp >= 3 And Graph = EGraphicType.EGTNone Then
					Select Case grp3
						Case ESaleBookGrpCriteria.ESBGCTime
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitle2)
						Case ESaleBookGrpCriteria.ESbGCProduct
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleProd2)
						Case ESaleBookGrpCriteria.ESBGCCustomer
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCust2)
						Case ESaleBookGrpCriteria.ESBGCProductCustomer
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleProdCust2)
						Case ESaleBookGrpCriteria.ESBGCTicket
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicket2)
						Case ESaleBookGrpCriteria.ESBGCTicketType
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketType2)
						Case ESaleBookGrpCriteria.ESBGCTicketacc
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketAcc2)
						Case ESaleBookGrpCriteria.ESBGCDate
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleDate2)
						Case ESaleBookGrpCriteria.ESBGCPriceGroup
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitlePriceGroup2)
						Case ESaleBookGrpCriteria.ESBGCShift
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleShift2)
						Case ESaleBookGrpCriteria.ESBGCUser
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleUser2)
						Case ESaleBookGrpCriteria.ESBGCCashDeskModel
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCashDeskModel2)
						Case ESaleBookGrpCriteria.ESBGCCashdesk
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleCashDesk2)
						Case ESaleBookGrpCriteria.ESBGCContractCustomer
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractcustomer2)
						Case ESaleBookGrpCriteria.ESBGCStartValidity
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleValidity2)
						Case ESaleBookGrpCriteria.ESBGCContractCustomerType
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractCustomerType2)
						Case ESaleBookGrpCriteria.ESBGCContract
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContract2)
						Case ESaleBookGrpCriteria.ESBGCContractType
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleContractType2)
						Case ESaleBookGrpCriteria.ESBGCStatGroup
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleStatGroup2)
						Case ESaleBookGrpCriteria.ESBGCVoucher
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleVoucher2)
						Case ESaleBookGrpCriteria.ESBGCTicketPrice
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleTicketPrice2)
						Case ESaleBookGrpCriteria.ESBGCExternalRef
							GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleExternalRef2)
					End Select
				End If
				' The detail suffix comes after all level names.
				If Detail Then
					GGlobal.GRI.CR.ReportTitle = GGlobal.GRI.CR.ReportTitle & " " & GGlobal.MMessage.FindMessage(7, ELabel.ELTitleDetail)
				End If
			Else
				GGlobal.GRI.CR.ReportTitle = GGlobal.MMessage.FindMessage(7, ELabel.ETitleSimple)
			End If
		Else
			GGlobal.GRI.CR.ReportTitle = RTitle.Value
		End If
		
		' The window title always mirrors the final report title, whichever branch set it.
		GGlobal.GRI.CR.WindowTitle = GGlobal.GRI.CR.ReportTitle
		
		' Edit's formulas occupy slots NbC+0 to NbC+23, that is 6 to 29, after the slots Header
		' writes.
		NbC = 6
		GGlobal.GRI.CR.FFormulas(NbC + 0) = "FGH1Quantity='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(7, ELabel.ELQuantity)) & "'"
		GGlobal.GRI.CR.FFormulas(NbC + 1) = "FGH1Amount='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(7, ELabel.ELAmount)) & "'"
		GGlobal.GRI.CR.FFormulas(NbC + 2) = "FGF1Total='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(7, ELabel.ELTotal)) & "'"
		GGlobal.GRI.CR.FFormulas(NbC + 3) = "FRFGeneral='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(7, ELabel.ELGeneral)) & "'"
		Dim s As String
		' When the currency is written with a blank, the space goes on the side facing the number:
		' code 'XYZ' shown first becomes 'XYZ ', shown after becomes ' XYZ'.
		s = GDataGDGlobal_definst.GD.MainCurrency.CodeAlpha.VBtoCR
		If GDataGDGlobal_definst.GD.MainCurrency.WithBlank.Value Then
			If GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value Then
				s = s & " "
			Else 
				s = " " & s
			End If
		End If
		GGlobal.GRI.CR.FFormulas(NbC + 4) = "FCodeAlpha='" & s & "'"
		GGlobal.GRI.CR.FFormulas(NbC + 5) = "FFormat='" & GDataGDGlobal_definst.GD.MainCurrency.CFormat.VBtoCR() & "'"
		' The second-currency formulas (slots 12 to 14) are written only when a conversion rate is
		' found, and the rate is rounded to 8 decimals.
		If Not GDataGDGlobal_definst.GD.SecondCurrency Is Nothing Then
			Temp = GDataGDGlobal_definst.GD.MainCurrency.FindConvertRateIn(GDataGDGlobal_definst.GD.SecondCurrency, EuroSimple)
			If Temp Then
				GGlobal.GRI.CR.FFormulas(NbC + 6) = "FSecondCodeAlpha='" & GDataGDGlobal_definst.GD.SecondCurrency.CodeAlpha.VBtoCR() & "'"
				GGlobal.GRI.CR.FFormulas(NbC + 7) = "FSecondFormat='" & GDataGDGlobal_definst.GD.SecondCurrency.CFormat.VBtoCR() & "'"
				GGlobal.GRI.CR.FFormulas(NbC + 8) = "FSecondRate='" & GBasicGBGlobal_definst.GB.RoundDouble(EuroSimple.Value, 8) & "'"
			End If
		End If
		' The FIsDate flags mark levels grouped by accounting date or start validity, whose codes
		' FillData formats as dates. The FIsNum flags below mark ticket-price levels, whose codes
		' are padded numbers.
		If grp1 = ESaleBookGrpCriteria.ESBGCDate Or grp1 = ESaleBookGrpCriteria.ESBGCStartValidity Then
			GGlobal.GRI.CR.FFormulas(NbC + 9) = "FIsDate='1'"
		Else 
			GGlobal.GRI.CR.FFormulas(NbC + 9) = "FIsDate='0'"
		End If
		If grp2 = ESaleBookGrpCriteria.ESBGCDate Or grp2 = ESaleBookGrpCriteria.ESBGCStartValidity Then
			GGlobal.GRI.CR.FFormulas(NbC + 10) = "FIsDate2='1'"
		Else 
			GGlobal.GRI.CR.FFormulas(NbC + 10) = "FIsDate2='0'"
		End If
		If grp3 = ESaleBookGrpCriteria.ESBGCDate Or grp3 = ESaleBookGrpCriteria.ESBGCStartValidity Then
			GGlobal.GRI.CR.FFormulas(NbC + 11) = "FIsDate3='1'"
		Else 
			GGlobal.GRI.CR.FFormulas(NbC + 11) = "FIsDate3='0'"
		End If
		GGlobal.GRI.CR.FFormulas(NbC + 12) = "FIsNum1='" & IIf(grp1 = ESaleBookGrpCriteria.ESBGCTicketPrice, "1", "0") & "'"
		GGlobal.GRI.CR.FFormulas(NbC + 13) = "FIsNum2='" & IIf(grp2 = ESaleBookGrpCriteria.ESBGCTicketPrice, "1", "0") & "'"
		GGlobal.GRI.CR.FFormulas(NbC + 14) = "FIsNum3='" & IIf(grp3 = ESaleBookGrpCriteria.ESBGCTicketPrice, "1", "0") & "'"
		' Str puts a leading space before a positive number, so Trim is needed: NbGrp 2 gives '
		' 2', then '2'.
		GGlobal.GRI.CR.FFormulas(NbC + 15) = "FNbGrp='" & Trim(Str(NbGrp)) & "'"
		
		' IIf yields 1 or 0, written into the formula as '1' or '0'.
		GGlobal.GRI.CR.FFormulas(NbC + 16) = "FDetailGroup='" & IIf(DetailGroup, 1, 0) & "'"
		' With no calendar, the formula is still written, with an empty value.
		If Not CalendarCode Is Nothing Then
			GGlobal.GRI.CR.FFormulas(NbC + 17) = "FCalendarCode='" & CalendarCode.Value & "'"
		Else 
			GGlobal.GRI.CR.FFormulas(NbC + 17) = "FCalendarCode=''"
		End If
		
		' Detail chooses both the config key read for the report file name (ReportEuro or
		' ReportEuroSimple under ReportSaleBook) and whether the detail column captions are
		' written. ReadString's result replaces Temp, so a failed rate lookup above does not
		' matter here.
		If Detail Then
			Temp = GGlobal.Config.ReadString("ReportSaleBook", "ReportEuro", "", FileName, False)
			GGlobal.GRI.CR.FFormulas(NbC + 18) = "FGH1Ticket='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(7, ELabel.ELTicket)) & "'"
			GGlobal.GRI.CR.FFormulas(NbC + 19) = "FGH1Label='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(7, ELabel.ELLabel)) & "'"
			GGlobal.GRI.CR.FFormulas(NbC + 20) = "FGH1Price='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(7, ELabel.ELPrice)) & "'"
			GGlobal.GRI.CR.FFormulas(NbC + 21) = "FGH1PriceGroupCode='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(7, ELabel.ELPriceGroup)) & "'"
		Else 
			Temp = GGlobal.Config.ReadString("ReportSaleBook", "ReportEuroSimple", "", FileName, False)
		End If
		' If no report file name could be read, Edit stops before the graph settings, file name
		' and launch, so nothing is started.
		If Not Temp Then Exit Sub
		' A graph sets the chart type string, a report-footer section format, the caption holding
		' the EYLabelGraph message, and FGraph TRUE. A Graph other than bars or pie gets all of
		' these except a chart type. Without a graph, only FGraph FALSE is written.
		If Graph <> EGraphicType.EGTNone Then
			Select Case Graph
				Case EGraphicType.EGTBars
					GGlobal.GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;SIDEBYSIDE"
				Case EGraphicType.EGTPie
					GGlobal.GRI.CR.GraphType(0) = "REPORTHDR.0.4;0;PIE"
			End Select
			GGlobal.GRI.CR.SectionFormat(0) = "REPORTFTR.0.0;F;;;;;;;;"
			GGlobal.GRI.CR.FFormulas(NbC + 22) = "FGraph='TRUE'"
			GGlobal.GRI.CR.GraphText(0) = "REPORTHDR.0.4;0;;;;;;;" & GGlobal.MMessage.FindMessage(7, ELabel.EYLabelGraph) & ";"
		Else 
			GGlobal.GRI.CR.FFormulas(NbC + 22) = "FGraph='FALSE'"
		End If
		' FSymbolPlace is Before when SymbolFirst is set and After otherwise.
		GGlobal.GRI.CR.FFormulas(NbC + 23) = "FSymbolPlace='" & IIf(GDataGDGlobal_definst.GD.MainCurrency.SymbolFirst.Value, "Before", "After") & "'"
		
		' The file name read from the configuration is resolved relative to G7Path.
		GGlobal.GRI.CR.ReportFileName = GBasicGBGlobal_definst.GB.G7Path & "\" & FileName
		
		GGlobal.GRI.CR.Destination = destination
		GGlobal.GRI.CR.WindowState = System.Windows.Forms.FormWindowState.Maximized
		
		' InitCR runs after every property above is set, and Action is assigned last to start the
		' output.
		GGlobal.GRI.InitCR()
		GGlobal.GRI.CR.Action = 1
	End Sub
	
	''' <summary>
	''' Resets the report object and writes the heading formulas. Slot 0 holds the print time and
	''' active season, 1 the editing company, and 2 the selected companies. Slots 3 and 4 hold the
	''' date range or, with a calendar, slot 3 alone holds the calendar code. Each criteria
	''' collection then gets its heading through MakeReportFilter, in the order listed.
	''' </summary>
	Public Sub Header(ByVal Company As GData.GCompany, ByVal companys As String, ByVal Stats As GCollectionGCriteria, ByVal Vouchs As GCollectionGCriteria, ByVal shifts As GCollectionGCriteria, ByVal Users As GCollectionGCriteria, ByVal CDMs As GCollectionGCriteria, ByVal CDs As GCollectionGCriteria, ByVal Tickets As GCollectionGCriteria, ByVal Units As GCollectionGCriteria, ByVal ProductTypes As GCollectionGCriteria, ByVal CustomerTypes As GCollectionGCriteria, ByVal Validities As GCollectionGCriteria, ByVal Types As GCollectionGCriteria, ByVal Accs As GCollectionGCriteria, ByVal PGs As GCollectionGCriteria, ByVal CCs As GCollectionGCriteria, ByVal TCCs As GCollectionGCriteria, ByVal TCs As GCollectionGCriteria, ByVal Cs As GCollectionGCriteria, ByVal SVDs As GCollectionGCriteria, ByVal Amounts As GCollectionGCriteria, ByVal OperationTypes As GCollectionGCriteria, ByVal Deposits As GCollectionGCriteria, ByVal Supervisors As GCollectionGCriteria, ByVal ExternalRefs As GCollectionGCriteria, ByVal DateDeb As GBasic.GBDate, ByVal DateEnd As GBasic.GBDate, ByVal CalendarCode As GBasic.GBString)
		GGlobal.GRI.CR.Reset()
		
		GGlobal.GRI.CR.FFormulas(0) = "FRHNow='" & GBasicGBGlobal_definst.GB.VBtoCR(GGlobal.MMessage.FindMessage(1, 0)) & " " & Now & " - " & GBasicGBGlobal_definst.GB.VBtoCR(GBasicGBGlobal_definst.GB.ActiveSeasonLabel) & "'"
		
		GGlobal.GRI.CR.FFormulas(1) = "FRHEditComp='" & Company.Name.VBtoCR & " (" & Company.Code.VBtoCR & ")'"
		
		GGlobal.GRI.CR.FFormulas(2) = "FRHCompany='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHCompany), TABUC) & ": " & GBasicGBGlobal_definst.GB.VBtoCR(companys) & "'"
		
		If CalendarCode Is Nothing Then
			GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELBeginDate), TABUC) & ": " & DateDeb.DateFormatString & "'"
			' The end-date label uses TABUP instead of TABUC.
			GGlobal.GRI.CR.FFormulas(4) = "FRHEndDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELEndDate), TABUP) & ": " & DateEnd.DateFormatString & "'"
		Else 
			' With a calendar, slot 4 is left unwritten.
			GGlobal.GRI.CR.FFormulas(3) = "FRHBeginDate='" & GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ECalendar), TABUC) & ": " & CalendarCode.Value & "'"
		End If
		' Filter lines are cleared before the MakeReportFilter calls add one per criteria
		' collection.
		ClearReportFilter()
		
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHShift), TABUC) & ": ", shifts, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHUser), TABUC) & ": ", Users, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHCashDeskModel), TABUC) & ": ", CDMs, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHCashDesk), TABUC) & ": ", CDs, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHTicket), TABUC) & ": ", Tickets, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHProductType), TABUC) & ": ", ProductTypes, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHCustomerType), TABUC) & ": ", CustomerTypes, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHUnit), TABUC) & ": ", Units, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHValidity), TABUC) & ": ", Validities, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHAccGrp), TABUC) & ": ", Accs, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHtype), TABUC) & ": ", Types, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHPG), TABUC) & ": ", PGs, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHCC), TABUC) & ": ", CCs, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHTCC), TABUC) & ": ", TCCs, False)
		' TCs is the only collection passed with True as the last argument.
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHTC), TABUC) & ": ", TCs, True)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHC), TABUC) & ": ", Cs, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELStartValidity), TABUC) & ": ", SVDs, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHAmount), TABUC) & ": ", Amounts, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHStats), TABUC) & ": ", Stats, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHVoucher), TABUC) & ": ", Vouchs, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHDeposit), TABUC) & ": ", Deposits, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELOpeType), TABUC) & ": ", OperationTypes, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHSupervisor), TABUC) & ": ", Supervisors, False)
		MakeReportFilter(GBasicGBGlobal_definst.GB.Tabul(GGlobal.MMessage.FindMessage(7, ELabel.ELHExternalRef), TABUC) & ": ", ExternalRefs, False)
		
	End Sub
	
	''' <summary>
	''' For each group message, takes it and the next two in circular order, and runs BasicTest when
	''' IsStatGroupDisconnected returns True. Test ends with the last BasicTest result, or True if
	''' none ran, so an earlier False is overwritten.
	''' </summary>
	Public Function Test(ByVal CompanyCode As GBasic.GBString, ByVal StartDate As GBasic.GBDate, ByVal EndDate As GBasic.GBDate, ByVal grps As GBasic.GCollectionGMessage, ByVal BLog As GBasic.GLogFile, ByVal StatusBar As GUI.GStatusBar) As Boolean
		Dim a, b, c As Integer
		Dim compteur As Integer
		
		Test = True
		
		compteur = grps.Count
		For a = 1 To compteur
			' With 4 groups, a=1 gives b=2, c=3; a=3 gives b=4, c=1; a=4 gives b=1, c=2. With a
			' single group, all three indices are 1.
			b = CInt(IIf(a >= grps.Count, 1, a + 1))
			c = CInt(IIf(b >= grps.Count, 1, b + 1))
			If GGlobal.GRI.IsStatGroupDisconnected(CompanyCode, CType(grps.Item(a).Code, ESaleBookGrpCriteria), CType(grps.Item(b).Code, ESaleBookGrpCriteria), CType(grps.Item(c).Code, ESaleBookGrpCriteria), Nothing) Then Test = BasicTest(StatusBar, BLog, CompanyCode, StartDate, EndDate, CType(grps.Item(a).Code, ESaleBookGrpCriteria), CType(grps.Item(b).Code, ESaleBookGrpCriteria), CType(grps.Item(c).Code, ESaleBookGrpCriteria))
		Next a
	End Function
	
	''' <summary>
	''' Logs a header, runs Make on this instance for StartDate to EndDate with the given levels, no
	''' calendar, and detail and grouping on, then logs the result.
	''' </summary>
	Private Function BasicTest(ByVal StatusBar As GUI.GStatusBar, ByVal BLog As GBasic.GLogFile, ByVal CompanyCode As GBasic.GBString, ByVal StartDate As GBasic.GBDate, ByVal EndDate As GBasic.GBDate, ByVal grp1 As ESaleBookGrpCriteria, ByVal grp2 As ESaleBookGrpCriteria, ByVal grp3 As ESaleBookGrpCriteria) As Boolean
		Dim BReportSaleBook As New GReportSaleBook
		Dim empty As New GCollectionGCriteria
		
		BLog.Log("================================================", False, True)
		BLog.Log("Journal des ventes [" & StartDate.DateFormatString & "]-[" & EndDate.DateFormatString & "]", True, True)
		BLog.Log(grp1.ToString & ", " & grp2.ToString & ", " & grp3.ToString, False, True)
		' One shared empty collection serves most criteria, and new ones serve the last three.
		' Because none is Nothing, Make still loads contract customers and checks every contract
		' row against them.
		BasicTest = Make(CompanyCode, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, empty, New GCollectionGCriteria, New GCollectionGCriteria, New GCollectionGCriteria, StartDate, EndDate, Nothing, grp1, grp2, grp3, True, True, StatusBar)
		BLog.Log("Fin de traitement: " & BasicTest, True, True)
	End Function
End Class
