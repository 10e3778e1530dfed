' Holds one row of tempo book report data, made of wrapped text and double values, and hands
' itself to GGlobal.MRTempoBook for storage through AddNew. New creates the wrapper objects first
' and then calls Class_Initialize_Renamed, which blanks the text fields and zeroes the numbers.
' The properties read and replace the wrapper objects themselves, not their inner values. Col1 to
' Col6 are six text columns with no fixed meaning in this class.
Option Strict Off
Option Explicit On
Public Class GRTempoBook
	
	''' <summary>
	''' Each backing field is a GBasic wrapper whose inner Value is set through .Value, so the
	''' wrapper object has to exist before anything can write to it.
	''' </summary>
	Private mvarCompanyCode As GBasic.GBString
	Private mvarCompanyName As GBasic.GBString
	Private mvarCardNumber As GBasic.GBString
	''' <summary>
	''' Sent and received figures each come as a pair, QuantityS with Send and QuantityR with
	''' Receive. All four are separate doubles that start at 0, and none is computed from another.
	''' </summary>
	Private mvarQuantityS As GBasic.GBDouble
	Private mvarSend As GBasic.GBDouble
	Private mvarQuantityR As GBasic.GBDouble
	Private mvarReceive As GBasic.GBDouble
	Private mvarCredit As GBasic.GBDouble
	''' <summary>
	''' These six generic text columns start as empty strings and are filled only by callers.
	''' </summary>
	Private mvarCol1 As GBasic.GBString
	Private mvarCol2 As GBasic.GBString
	Private mvarCol3 As GBasic.GBString
	Private mvarCol4 As GBasic.GBString
	Private mvarCol5 As GBasic.GBString
	Private mvarCol6 As GBasic.GBString
	
	Public Property CompanyCode() As GBasic.GBString
		Get
			CompanyCode = mvarCompanyCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyCode = Value
		End Set
	End Property
	
	Public Property CompanyName() As GBasic.GBString
		Get
			CompanyName = mvarCompanyName
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyName = Value
		End Set
	End Property
	
	Public Property CardNumber() As GBasic.GBString
		Get
			CardNumber = mvarCardNumber
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCardNumber = Value
		End Set
	End Property
	
	Public Property QuantityS() As GBasic.GBDouble
		Get
			QuantityS = mvarQuantityS
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarQuantityS = Value
		End Set
	End Property
	
	Public Property QuantityR() As GBasic.GBDouble
		Get
			QuantityR = mvarQuantityR
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarQuantityR = Value
		End Set
	End Property
	
	Public Property Send() As GBasic.GBDouble
		Get
			Send = mvarSend
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarSend = Value
		End Set
	End Property
	
	Public Property Receive() As GBasic.GBDouble
		Get
			Receive = mvarReceive
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarReceive = Value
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
	
	''' <summary>
	''' Passes this instance to GGlobal.MRTempoBook.AddNewGRTempoBook and returns that call's
	''' Boolean result unchanged. GCommit is ByRef, so any value the callee assigns to it reaches
	''' the caller's own variable.
	''' </summary>
	Public Function AddNew(ByRef GCommit As Boolean) As Boolean
		AddNew = GGlobal.MRTempoBook.AddNewGRTempoBook(Me, GCommit)
	End Function
	
	''' <summary>
	''' Sets the starting value of every wrapper behind a public property: "" for text and 0 for
	''' numbers. It dereferences each of those fields, so it may run only after New has created
	''' them.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		mvarCompanyCode.Value = ""
		mvarCompanyName.Value = ""
		mvarCardNumber.Value = ""
		mvarQuantityS.Value = 0
		mvarQuantityR.Value = 0
		mvarSend.Value = 0
		mvarReceive.Value = 0
		mvarCol1.Value = ""
		mvarCol2.Value = ""
		mvarCol3.Value = ""
		mvarCol4.Value = ""
		mvarCol5.Value = ""
		mvarCol6.Value = ""
	End Sub
	
	''' <summary>
	''' The wrappers must be created before Class_Initialize_Renamed runs. In the other order, its
	''' .Value assignments would run on Nothing and throw a NullReferenceException.
	''' </summary>
	Public Sub New()
		mvarCompanyCode = New GBasic.GBString
		mvarCompanyName = New GBasic.GBString
		mvarCardNumber = New GBasic.GBString
		mvarQuantityS = New GBasic.GBDouble
		mvarSend = New GBasic.GBDouble
		mvarQuantityR = New GBasic.GBDouble
		mvarReceive = New GBasic.GBDouble
		mvarCredit = New GBasic.GBDouble
		mvarCol1 = New GBasic.GBString
		mvarCol2 = New GBasic.GBString
		mvarCol3 = New GBasic.GBString
		mvarCol4 = New GBasic.GBString
		mvarCol5 = New GBasic.GBString
		mvarCol6 = New GBasic.GBString
		Class_Initialize_Renamed()
	End Sub
	
	''' <summary>
	''' Clears the listed wrapper references by setting them to Nothing, so after it runs those
	''' fields no longer hold their objects.
	''' </summary>
	Private Sub Class_Terminate_Renamed()
		mvarCompanyCode = Nothing
		mvarCompanyName = Nothing
		mvarCardNumber = Nothing
		mvarQuantityS = Nothing
		mvarQuantityR = Nothing
		mvarSend = Nothing
		mvarCol1 = Nothing
		mvarCol2 = Nothing
		mvarCol3 = Nothing
		mvarCol4 = Nothing
		mvarCol5 = Nothing
		mvarCol6 = Nothing
	End Sub
End Class
