' Holds one term book report row for a contract customer. A row has ticket, voucher, operation
' type and label, sale and validity dates, prices, quantities, paired local and euro amounts for
' term, cash, total and order, a price group, info text, a deposit flag, cashier context and a
' reporting period. AddNew passes the filled instance to GGlobal.MRTermBook.AddNewGRTermBook. New
' creates the wrappers first; then Class_Initialize_Renamed blanks the text, zeroes the numbers,
' sets the operation type to EOTNone, sets Deposit to False and sets the sale and validity dates
' to the current time. The period fields are created but not given values, so they keep the state
' of a fresh GBDate or GBString until a caller sets them.
Option Strict Off
Option Explicit On
Public Class GRTermBook
	
	Private mvarCompanyCode As GBasic.GBString
	Private mvarContractCustomerCode As GBasic.GBString
	Private mvarContractCustomerName As GBasic.GBString
	Private mvarVoucher As GBasic.GBString
	''' <summary>
	''' OperationType is a GDeclaration.EOperationType enum value, not a wrapper, so it is assigned
	''' directly and starts at EOTNone.
	''' </summary>
	Private mvarOperationType As GDeclaration.EOperationType
	
	Private mvarTicket As GBasic.GBString
	Private mvarLabel As GBasic.GBString
	Private mvarSaleDate As GBasic.GBDate
	Private mvarStartValidityDate As GBasic.GBDate
	''' <summary>
	''' Every money figure has a plain field and a Euro field side by side. The class stores both
	''' and never converts one into the other, so callers must fill each of them.
	''' </summary>
	Private mvarPrice As GBasic.GBDouble
	Private mvarEuroPrice As GBasic.GBDouble
	''' <summary>
	''' Quantity and OrderQuantity are plain Integers that Class_Initialize_Renamed resets to 0 by
	''' direct assignment.
	''' </summary>
	Private mvarQuantity As Integer
	Private mvarTermAmount As GBasic.GBDouble
	Private mvarEuroTermAmount As GBasic.GBDouble
	Private mvarCashAmount As GBasic.GBDouble
	Private mvarEuroCashAmount As GBasic.GBDouble
	Private mvarAmount As GBasic.GBDouble
	Private mvarEuroAmount As GBasic.GBDouble
	Private mvarOrderAmount As GBasic.GBDouble
	Private mvarEuroOrderAmount As GBasic.GBDouble
	Private mvarOrderQuantity As Integer
	Private mvarPriceGroupCode As GBasic.GBString
	Private mvarInfo As GBasic.GBString
	''' <summary>
	''' Deposit is a GBBoolean wrapper, set to False when the object is built.
	''' </summary>
	Private mvarDeposit As GBasic.GBBoolean
	
	Private mvarCol1 As GBasic.GBString
	Private mvarCol2 As GBasic.GBString
	Private mvarUserCode As GBasic.GBString
	Private mvarCashDeskCode As GBasic.GBString
	Private mvarCashDeskModelCode As GBasic.GBString
	''' <summary>
	''' The period start, end and label are created in New but skipped by Class_Initialize_Renamed.
	''' </summary>
	Private mvarPeriodStartDate As GBasic.GBDate
	Private mvarPeriodEndDate As GBasic.GBDate
	Private mvarPeriodLabel As GBasic.GBString
	
	Public Property UserCode() As GBasic.GBString
		Get
			UserCode = mvarUserCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarUserCode = Value
		End Set
	End Property
	
	Public Property CashDeskCode() As GBasic.GBString
		Get
			CashDeskCode = mvarCashDeskCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCashDeskCode = Value
		End Set
	End Property
	
	Public Property CashDeskModelCode() As GBasic.GBString
		Get
			CashDeskModelCode = mvarCashDeskModelCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCashDeskModelCode = Value
		End Set
	End Property
	
	Public Property Info() As GBasic.GBString
		Get
			Info = mvarInfo
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarInfo = Value
		End Set
	End Property
	
	Public Property PriceGroupCode() As GBasic.GBString
		Get
			PriceGroupCode = mvarPriceGroupCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarPriceGroupCode = Value
		End Set
	End Property
	
	Public Property CompanyCode() As GBasic.GBString
		Get
			CompanyCode = mvarCompanyCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyCode = Value
		End Set
	End Property
	
	Public Property ContractCustomerCode() As GBasic.GBString
		Get
			ContractCustomerCode = mvarContractCustomerCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarContractCustomerCode = Value
		End Set
	End Property
	
	Public Property ContractCustomerName() As GBasic.GBString
		Get
			ContractCustomerName = mvarContractCustomerName
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarContractCustomerName = Value
		End Set
	End Property
	
	Public Property Voucher() As GBasic.GBString
		Get
			Voucher = mvarVoucher
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarVoucher = Value
		End Set
	End Property
	
	Public Property OperationType() As GDeclaration.EOperationType
		Get
			OperationType = mvarOperationType
		End Get
		Set(ByVal Value As GDeclaration.EOperationType)
			mvarOperationType = Value
		End Set
	End Property
	
	Public Property Ticket() As GBasic.GBString
		Get
			Ticket = mvarTicket
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarTicket = Value
		End Set
	End Property
	
	Public Property SaleDate() As GBasic.GBDate
		Get
			SaleDate = mvarSaleDate
		End Get
		Set(ByVal Value As GBasic.GBDate)
			mvarSaleDate = Value
		End Set
	End Property
	
	Public Property StartValidityDate() As GBasic.GBDate
		Get
			StartValidityDate = mvarStartValidityDate
		End Get
		Set(ByVal Value As GBasic.GBDate)
			mvarStartValidityDate = Value
		End Set
	End Property
	
	Public Property Price() As GBasic.GBDouble
		Get
			Price = mvarPrice
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarPrice = Value
		End Set
	End Property
	
	Public Property EuroPrice() As GBasic.GBDouble
		Get
			EuroPrice = mvarEuroPrice
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarEuroPrice = Value
		End Set
	End Property
	
	Public Property Quantity() As Integer
		Get
			Quantity = mvarQuantity
		End Get
		Set(ByVal Value As Integer)
			mvarQuantity = Value
		End Set
	End Property
	
	Public Property OrderQuantity() As Integer
		Get
			OrderQuantity = mvarOrderQuantity
		End Get
		Set(ByVal Value As Integer)
			mvarOrderQuantity = Value
		End Set
	End Property
	
	Public Property TermAmount() As GBasic.GBDouble
		Get
			TermAmount = mvarTermAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarTermAmount = Value
		End Set
	End Property
	
	Public Property EuroTermAmount() As GBasic.GBDouble
		Get
			EuroTermAmount = mvarEuroTermAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarEuroTermAmount = Value
		End Set
	End Property
	
	Public Property CashAmount() As GBasic.GBDouble
		Get
			CashAmount = mvarCashAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarCashAmount = Value
		End Set
	End Property
	
	Public Property EuroCashAmount() As GBasic.GBDouble
		Get
			EuroCashAmount = mvarEuroCashAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarEuroCashAmount = Value
		End Set
	End Property
	
	Public Property Amount() As GBasic.GBDouble
		Get
			Amount = mvarAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarAmount = Value
		End Set
	End Property
	
	''' <summary>
	''' Visual Basic ignores case in names, so callers can write EuroAmount or euroAmount and reach
	''' the same property.
	''' </summary>
	Public Property euroAmount() As GBasic.GBDouble
		Get
			euroAmount = mvarEuroAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarEuroAmount = Value
		End Set
	End Property
	
	Public Property OrderAmount() As GBasic.GBDouble
		Get
			OrderAmount = mvarOrderAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarOrderAmount = Value
		End Set
	End Property
	
	Public Property EuroOrderAmount() As GBasic.GBDouble
		Get
			EuroOrderAmount = mvarEuroOrderAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarEuroOrderAmount = Value
		End Set
	End Property
	
	Public Property Deposit() As GBasic.GBBoolean
		Get
			Deposit = mvarDeposit
		End Get
		Set(ByVal Value As GBasic.GBBoolean)
			mvarDeposit = Value
		End Set
	End Property
	
	Public Property Col1() As GBasic.GBString
		Get
			Col1 = mvarCol1
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol1 = Value
		End Set
	End Property
	
	Public Property Col2() As GBasic.GBString
		Get
			Col2 = mvarCol2
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol2 = Value
		End Set
	End Property
	
	Public Property Label() As GBasic.GBString
		Get
			Label = mvarLabel
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarLabel = Value
		End Set
	End Property
	
	Public Property PeriodLabel() As GBasic.GBString
		Get
			PeriodLabel = mvarPeriodLabel
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarPeriodLabel = Value
		End Set
	End Property
	
	Public Property PeriodStartDate() As GBasic.GBDate
		Get
			PeriodStartDate = mvarPeriodStartDate
		End Get
		Set(ByVal Value As GBasic.GBDate)
			mvarPeriodStartDate = Value
		End Set
	End Property
	
	Public Property PeriodEndDate() As GBasic.GBDate
		Get
			PeriodEndDate = mvarPeriodEndDate
		End Get
		Set(ByVal Value As GBasic.GBDate)
			mvarPeriodEndDate = Value
		End Set
	End Property
	
	''' <summary>
	''' Hands this row to GGlobal.MRTermBook.AddNewGRTermBook and returns its Boolean result.
	''' GCommit is passed ByRef, so the callee can update the caller's flag.
	''' </summary>
	Public Function AddNew(ByRef GCommit As Boolean) As Boolean
		AddNew = GGlobal.MRTermBook.AddNewGRTermBook(Me, GCommit)
	End Function
	
	''' <summary>
	''' Puts every field except the period ones into a known starting state. It dereferences each
	''' wrapper, so it depends on New having created them first.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		mvarCompanyCode.Value = ""
		mvarContractCustomerCode.Value = ""
		mvarContractCustomerName.Value = ""
		mvarVoucher.Value = ""
		mvarOperationType = GDeclaration.EOperationType.EOTNone
		
		mvarTicket.Value = ""
		mvarLabel.Value = ""
		' Both dates take Now, the system clock at construction. A row saved without setting them
		' therefore carries its creation time. Now is read twice, so the two values can differ
		' slightly.
		mvarSaleDate.Value = Now
		mvarStartValidityDate.Value = Now
		mvarPrice.Value = 0
		mvarEuroPrice.Value = 0
		mvarQuantity = 0
		mvarOrderQuantity = 0
		
		mvarTermAmount.Value = 0
		mvarEuroTermAmount.Value = 0
		mvarCashAmount.Value = 0
		mvarEuroCashAmount.Value = 0
		mvarAmount.Value = 0
		mvarEuroAmount.Value = 0
		mvarOrderAmount.Value = 0
		mvarEuroOrderAmount.Value = 0

		mvarCol1.Value = ""
		mvarCol2.Value = ""
		mvarPriceGroupCode.Value = ""
		mvarInfo.Value = ""
		mvarUserCode.Value = ""
		mvarCashDeskCode.Value = ""
		mvarCashDeskModelCode.Value = ""
		mvarDeposit.Value = False
	End Sub
	
	
	''' <summary>
	''' Creates every wrapper before calling Class_Initialize_Renamed. OperationType, Quantity and
	''' OrderQuantity are value types and need no New.
	''' </summary>
	Public Sub New()
		mvarCompanyCode = New GBasic.GBString
		mvarContractCustomerCode = New GBasic.GBString
		mvarContractCustomerName = New GBasic.GBString
		mvarVoucher = New GBasic.GBString
		mvarTicket = New GBasic.GBString
		mvarLabel = New GBasic.GBString
		mvarSaleDate = New GBasic.GBDate
		mvarStartValidityDate = New GBasic.GBDate
		mvarPrice = New GBasic.GBDouble
		mvarEuroPrice = New GBasic.GBDouble
		mvarTermAmount = New GBasic.GBDouble
		mvarEuroTermAmount = New GBasic.GBDouble
		mvarCashAmount = New GBasic.GBDouble
		mvarEuroCashAmount = New GBasic.GBDouble
		mvarAmount = New GBasic.GBDouble
		mvarEuroAmount = New GBasic.GBDouble
		mvarOrderAmount = New GBasic.GBDouble
		mvarEuroOrderAmount = New GBasic.GBDouble
		mvarPriceGroupCode = New GBasic.GBString
		mvarInfo = New GBasic.GBString
		mvarDeposit = New GBasic.GBBoolean
		mvarCol1 = New GBasic.GBString
		mvarCol2 = New GBasic.GBString
		mvarUserCode = New GBasic.GBString
		mvarCashDeskCode = New GBasic.GBString
		mvarCashDeskModelCode = New GBasic.GBString
		mvarPeriodStartDate = New GBasic.GBDate
		mvarPeriodEndDate = New GBasic.GBDate
		mvarPeriodLabel = New GBasic.GBString
		Class_Initialize_Renamed()
	End Sub
	
	''' <summary>
	''' Sets the wrapper references to Nothing, dropping the objects this row holds.
	''' </summary>
	Private Sub Class_Terminate_Renamed()
		mvarCompanyCode = Nothing
		mvarContractCustomerCode = Nothing
		mvarContractCustomerName = Nothing
		mvarVoucher = Nothing
		mvarTicket = Nothing
		mvarLabel = Nothing
		mvarSaleDate = Nothing
		mvarStartValidityDate = Nothing
		mvarPrice = Nothing
		mvarEuroPrice = Nothing
		mvarTermAmount = Nothing
		mvarEuroTermAmount = Nothing
		mvarCashAmount = Nothing
		mvarEuroCashAmount = Nothing
		mvarAmount = Nothing
		mvarEuroAmount = Nothing
		mvarOrderAmount = Nothing
		mvarEuroOrderAmount = Nothing
		mvarCol1 = Nothing
		mvarCol2 = Nothing
		mvarPriceGroupCode = Nothing
		mvarInfo = Nothing
		mvarUserCode = Nothing
		mvarCashDeskCode = Nothing
		mvarCashDeskModelCode = Nothing
		mvarPeriodStartDate = Nothing
		mvarPeriodEndDate = Nothing
		mvarPeriodLabel = Nothing
		mvarDeposit = Nothing
	End Sub
End Class
