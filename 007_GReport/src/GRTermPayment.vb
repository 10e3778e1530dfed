' Holds one term payment report row and saves itself through
' GGlobal.MRTermPayment.AddNewGRTermPayment. A row has contract customer code and label, a byte
' payment type, an operation count, a local amount and a euro amount, voucher, cashier code and
' name, a payment date and a reporting period. New creates the wrappers and then
' Class_Initialize_Renamed blanks the text, zeroes the numbers and puts the payment date into
' GBDate's null state. The period fields are created but left at their constructed state.
Option Strict Off
Option Explicit On
Public Class GRTermPayment
	
	Private mvarCompanyCode As GBasic.GBString
	Private mvarContractCustomerCode As GBasic.GBString
	Private mvarContractCustomerLabel As GBasic.GBString
	''' <summary>
	''' OrderPaymentType is a raw Byte code, so only 0 to 255 fit. Under Option Strict Off,
	''' assigning a larger number is converted at run time and raises an OverflowException while
	''' integer overflow checks are on.
	''' </summary>
	Private mvarOrderPaymentType As Byte
	''' <summary>
	''' NbOperation is a plain Integer count that starts at 0.
	''' </summary>
	Private mvarNbOperation As Integer
	Private mvarAmount As GBasic.GBDouble
	Private mvarEuroAmount As GBasic.GBDouble
	Private mvarVoucher As GBasic.GBString
	Private mvarCashierCode As GBasic.GBString
	Private mvarCashierName As GBasic.GBString
	''' <summary>
	''' PDate starts in GBDate's null state, not at Now as the dates in GRTermBook do, so a payment
	''' saved without a date keeps that null state.
	''' </summary>
	Private mvarPDate As GBasic.GBDate
	
	Private mvarPeriodStartDate As GBasic.GBDate
	Private mvarPeriodEndDate As GBasic.GBDate
	Private mvarPeriodLabel As GBasic.GBString
	
	Public Property PDate() As GBasic.GBDate
		Get
			PDate = mvarPDate
		End Get
		Set(ByVal Value As GBasic.GBDate)
			mvarPDate = Value
		End Set
	End Property
	
	Public Property CashierCode() As GBasic.GBString
		Get
			CashierCode = mvarCashierCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCashierCode = Value
		End Set
	End Property
	
	Public Property CashierName() As GBasic.GBString
		Get
			CashierName = mvarCashierName
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCashierName = Value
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
	
	Public Property ContractCustomerLabel() As GBasic.GBString
		Get
			ContractCustomerLabel = mvarContractCustomerLabel
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarContractCustomerLabel = Value
		End Set
	End Property
	
	Public Property OrderPaymentType() As Byte
		Get
			OrderPaymentType = mvarOrderPaymentType
		End Get
		Set(ByVal Value As Byte)
			mvarOrderPaymentType = Value
		End Set
	End Property
	
	Public Property NbOperation() As Integer
		Get
			NbOperation = mvarNbOperation
		End Get
		Set(ByVal Value As Integer)
			mvarNbOperation = Value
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
	
	Public Property EuroAmount() As GBasic.GBDouble
		Get
			EuroAmount = mvarEuroAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarEuroAmount = Value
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
	''' Returns the Boolean from GGlobal.MRTermPayment.AddNewGRTermPayment for this instance.
	''' GCommit is ByRef, so the callee's changes to it reach the caller.
	''' </summary>
	Public Function AddNew(ByRef GCommit As Boolean) As Boolean
		AddNew = GGlobal.MRTermPayment.AddNewGRTermPayment(Me, GCommit)
	End Function
	
	''' <summary>
	''' Resets the customer, amount, voucher, cashier and date fields; the period fields are not
	''' touched here.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		mvarCompanyCode.Value = ""
		mvarContractCustomerCode.Value = ""
		mvarContractCustomerLabel.Value = ""
		mvarOrderPaymentType = 0
		mvarNbOperation = 0
		mvarAmount.Value = 0
		mvarEuroAmount.Value = 0
		mvarVoucher.Value = ""
		mvarCashierCode.Value = ""
		mvarCashierName.Value = ""
		' SetDateNull is a method call on the wrapper, so it needs mvarPDate to have been created
		' by New before this line runs.
		mvarPDate.SetDateNull()
	End Sub
	
	''' <summary>
	''' Creates each wrapper first and calls Class_Initialize_Renamed last. OrderPaymentType and
	''' NbOperation are value types and need no New.
	''' </summary>
	Public Sub New()
		mvarCompanyCode = New GBasic.GBString
		mvarContractCustomerCode = New GBasic.GBString
		mvarContractCustomerLabel = New GBasic.GBString
		mvarAmount = New GBasic.GBDouble
		mvarEuroAmount = New GBasic.GBDouble
		mvarVoucher = New GBasic.GBString
		mvarCashierCode = New GBasic.GBString
		mvarCashierName = New GBasic.GBString
		mvarPDate = New GBasic.GBDate
		mvarPeriodStartDate = New GBasic.GBDate
		mvarPeriodEndDate = New GBasic.GBDate
		mvarPeriodLabel = New GBasic.GBString
		
		Class_Initialize_Renamed()
	End Sub
	
	Private Sub Class_Terminate_Renamed()
		mvarCompanyCode = Nothing
		mvarContractCustomerCode = Nothing
		mvarContractCustomerLabel = Nothing
		mvarAmount = Nothing
		mvarEuroAmount = Nothing
		mvarVoucher = Nothing
		mvarCashierCode = Nothing
		mvarCashierName = Nothing
		mvarPDate = Nothing
		mvarPeriodStartDate = Nothing
		mvarPeriodEndDate = Nothing
		mvarPeriodLabel = Nothing
	End Sub
End Class
