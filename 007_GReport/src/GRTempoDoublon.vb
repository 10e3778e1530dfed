' Carries one report record made of a date held as text, user and cash-desk codes, an integer card
' number, a barcode and a credit amount, and saves itself through
' GGlobal.MRTempoDoublon.AddNewGRTempoDoublon. New builds the wrapper objects before
' Class_Initialize_Renamed gives them their starting values.
Option Strict Off
Option Explicit On
Public Class GRTempoDoublon
	
	''' <summary>
	''' TempoDate is kept as a text wrapper, not a GBDate, so no date parsing or checking happens
	''' here.
	''' </summary>
	Private mvarTempoDate As GBasic.GBString
	Private mvarUserCode As GBasic.GBString
	Private mvarCashDeskCode As GBasic.GBString
	Private mvarCashDeskModelCode As GBasic.GBString
	''' <summary>
	''' CardNumber is a plain Integer, not a wrapper, so it needs no New and is reset by direct
	''' assignment to 0.
	''' </summary>
	Private mvarCardNumber As Integer
	Private mvarBarCode As GBasic.GBString
	Private mvarCredit As GBasic.GBDouble
	
	Public Property TempoDate() As GBasic.GBString
		Get
			TempoDate = mvarTempoDate
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarTempoDate = Value
		End Set
	End Property
	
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
	
	Public Property CardNumber() As Integer
		Get
			CardNumber = mvarCardNumber
		End Get
		Set(ByVal Value As Integer)
			mvarCardNumber = Value
		End Set
	End Property
	
	Public Property BarCode() As GBasic.GBString
		Get
			BarCode = mvarBarCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarBarCode = Value
		End Set
	End Property
	
	Public Property Credit() As GBasic.GBDouble
		Get
			Credit = mvarCredit
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarCredit = Value
		End Set
	End Property
	
	''' <summary>
	''' Returns whatever GGlobal.MRTempoDoublon.AddNewGRTempoDoublon returns for this instance.
	''' Because GCommit is ByRef, the callee can change the caller's flag.
	''' </summary>
	Public Function AddNew(ByRef GCommit As Boolean) As Boolean
		AddNew = GGlobal.MRTempoDoublon.AddNewGRTempoDoublon(Me, GCommit)
	End Function
	
	Private Sub Class_Initialize_Renamed()
		mvarTempoDate.Value = ""
		mvarUserCode.Value = ""
		mvarCashDeskCode.Value = ""
		mvarBarCode.Value = ""
		mvarCardNumber = 0
		mvarCredit.Value = 0
	End Sub
	
	''' <summary>
	''' Only the wrapper fields are created here, because the Integer card number already exists as
	''' a value. Class_Initialize_Renamed must come last, since it writes into the wrappers.
	''' </summary>
	Public Sub New()
		mvarTempoDate = New GBasic.GBString
		mvarUserCode = New GBasic.GBString
		mvarCashDeskCode = New GBasic.GBString
		mvarCashDeskModelCode = New GBasic.GBString
		mvarBarCode = New GBasic.GBString
		mvarCredit = New GBasic.GBDouble
		Class_Initialize_Renamed()
	End Sub
	
	Private Sub Class_Terminate_Renamed()
		mvarTempoDate = Nothing
		mvarUserCode = Nothing
		mvarCashDeskCode = Nothing
		mvarBarCode = Nothing
		mvarCredit = Nothing
	End Sub
End Class
