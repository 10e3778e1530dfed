' Holds one VAT report row: company code, ticket, label, total, tax and HT amounts, six generic
' text columns and a reporting period. AddNew saves it through GGlobal.MRSaleBook.AddNewGRVATBook,
' which goes through the sale book module, not an MR module named after this class.
' Class_Initialize_Renamed blanks the columns, ticket and label and zeroes the three amounts.
' CompanyCode and the period fields are created by New but left at their constructed state.
Option Strict Off
Option Explicit On
Public Class GRVATBook
	
	Private mvarCompanyCode As GBasic.GBString
	Private mvarTicket As GBasic.GBString
	''' <summary>
	''' The three amounts are independent wrappers, and setting one never updates the others. A
	''' caller that fills HTAmount and TaxAmount must set Amount separately.
	''' </summary>
	Private mvarTaxAmount As GBasic.GBDouble
	Private mvarHTAmount As GBasic.GBDouble
	Private mvarAmount As GBasic.GBDouble
	Private mvarLabel As GBasic.GBString
	
	''' <summary>
	''' Six text columns with no fixed meaning in this class, each starting as an empty string.
	''' </summary>
	Private mvarCol1 As GBasic.GBString
	Private mvarCol2 As GBasic.GBString
	Private mvarCol3 As GBasic.GBString
	Private mvarCol4 As GBasic.GBString
	Private mvarCol5 As GBasic.GBString
	Private mvarCol6 As GBasic.GBString
	Private mvarPeriodStartDate As GBasic.GBDate
	Private mvarPeriodEndDate As GBasic.GBDate
	Private mvarPeriodLabel As GBasic.GBString
	
	Public Property CompanyCode() As GBasic.GBString
		Get
			CompanyCode = mvarCompanyCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyCode = Value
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
	
	Public Property Label() As GBasic.GBString
		Get
			Label = mvarLabel
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarLabel = Value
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
	
	Public Property Col3() As GBasic.GBString
		Get
			Col3 = mvarCol3
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol3 = Value
		End Set
	End Property
	
	Public Property Col4() As GBasic.GBString
		Get
			Col4 = mvarCol4
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol4 = Value
		End Set
	End Property
	
	Public Property Col5() As GBasic.GBString
		Get
			Col5 = mvarCol5
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol5 = Value
		End Set
	End Property
	
	Public Property Col6() As GBasic.GBString
		Get
			Col6 = mvarCol6
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCol6 = Value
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
	
	Public Property TaxAmount() As GBasic.GBDouble
		Get
			TaxAmount = mvarTaxAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarTaxAmount = Value
		End Set
	End Property
	
	Public Property HTAmount() As GBasic.GBDouble
		Get
			HTAmount = mvarHTAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarHTAmount = Value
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
	''' Passes this row to GGlobal.MRSaleBook.AddNewGRVATBook and returns its Boolean result
	''' unchanged. Because GCommit is ByRef, the callee can change the caller's variable.
	''' </summary>
	Public Function AddNew(ByRef GCommit As Boolean) As Boolean
		AddNew = GGlobal.MRSaleBook.AddNewGRVATBook(Me, GCommit)
	End Function
	
	''' <summary>
	''' Gives the columns, ticket, label and amounts their starting values, "" or 0. It writes into
	''' the wrappers, so it must run after New has created them.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		mvarCol1.Value = ""
		mvarCol2.Value = ""
		mvarTaxAmount.Value = 0
		mvarHTAmount.Value = 0
		mvarAmount.Value = 0
		mvarCol3.Value = ""
		mvarCol4.Value = ""
		mvarCol5.Value = ""
		mvarCol6.Value = ""
		mvarTicket.Value = ""
		mvarLabel.Value = ""
	End Sub
	
	''' <summary>
	''' All fifteen wrappers are created here, including CompanyCode and the period fields that the
	''' initializer skips, so reading those properties returns an object, not Nothing.
	''' </summary>
	Public Sub New()
		mvarCompanyCode = New GBasic.GBString
		mvarTicket = New GBasic.GBString
		mvarTaxAmount = New GBasic.GBDouble
		mvarHTAmount = New GBasic.GBDouble
		mvarAmount = New GBasic.GBDouble
		mvarLabel = New GBasic.GBString
		mvarCol1 = New GBasic.GBString
		mvarCol2 = New GBasic.GBString
		mvarCol3 = New GBasic.GBString
		mvarCol4 = New GBasic.GBString
		mvarCol5 = New GBasic.GBString
		mvarCol6 = New GBasic.GBString
		mvarPeriodStartDate = New GBasic.GBDate
		mvarPeriodEndDate = New GBasic.GBDate
		mvarPeriodLabel = New GBasic.GBString
		Class_Initialize_Renamed()
	End Sub
	
	''' <summary>
	''' Sets the column, ticket, label and amount references to Nothing; the company and period
	''' fields are not cleared here.
	''' </summary>
	Private Sub Class_Terminate_Renamed()
		mvarCol1 = Nothing
		mvarCol2 = Nothing
		mvarCol3 = Nothing
		mvarCol4 = Nothing
		mvarCol5 = Nothing
		mvarCol6 = Nothing
		mvarTicket = Nothing
		mvarLabel = Nothing
		mvarAmount = Nothing
		mvarTaxAmount = Nothing
		mvarHTAmount = Nothing
	End Sub
End Class
