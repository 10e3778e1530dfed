' Holds one payment-type row of a report listing: code, label, order, operation count, amounts,
' date, difference and currency amount. Every value sits behind a plain get/set property. AddNew
' hands the whole object and GCommit to GGlobal.MRSListPayment.AddNewGRSListPayment and returns
' its result. The constructor sets strings to empty and numbers to zero through
' Class_Initialize_Renamed; OperationDate is not set there.
Option Strict Off
Option Explicit On 
Public Class GRSListPayment
	
	Private mvarPaymentTypeCode As New GBasic.GBString
	Private mvarLabel As New GBasic.GBString
	''' <summary>
	''' Stored as a Byte, so an order value must lie between 0 and 255.
	''' </summary>
	Private mvarOrderPaymentType As Byte
	Private mvarNbOperation As Integer
	Private mvarAmount As New GBasic.GBDouble
	Private mvarEuroAmount As New GBasic.GBDouble
	Private mvarOperationDate As New GBasic.GBDate
	Private mvarDifference As New GBasic.GBDouble
	Private mvarCurrencyAmount As New GBasic.GBString
	
	
	Public Property PaymentTypeCode() As GBasic.GBString
		Get
			PaymentTypeCode = mvarPaymentTypeCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarPaymentTypeCode = value
		End Set
	End Property
	
	Public Property Label() As GBasic.GBString
		Get
			Label = mvarLabel
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarLabel = value
		End Set
	End Property
	
	Public Property OrderPaymentType() As Byte
		Get
			OrderPaymentType = mvarOrderPaymentType
		End Get
		Set(ByVal Value As Byte)
			mvarOrderPaymentType = value
		End Set
	End Property
	
	Public Property NbOperation() As Integer
		Get
			NbOperation = mvarNbOperation
		End Get
		Set(ByVal Value As Integer)
			mvarNbOperation = value
		End Set
	End Property
	
	Public Property Amount() As GBasic.GBDouble
		Get
			Amount = mvarAmount
		End Get
		Set(ByVal Value As GBasic.GBDouble)
			mvarAmount = value
		End Set
	End Property


    Public Property CurrencyAmount() As GBasic.GBString
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCurrencyAmount = value
        End Set
    End Property


    Public Property EuroAmount() As GBasic.GBDouble
        Get
            EuroAmount = mvarEuroAmount
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarEuroAmount = value
        End Set
    End Property

    Public Property OperationDate() As GBasic.GBDate
        Get
            OperationDate = mvarOperationDate
        End Get
        Set(ByVal Value As GBasic.GBDate)
            mvarOperationDate = value
        End Set
    End Property
    Public Property Difference() As GBasic.GBDouble
        Get
            Difference = mvarDifference
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarDifference = value
        End Set
    End Property

    ''' <summary>
    ''' Passes Me, so the row is stored with whatever values its properties hold at the time of the
    ''' call.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRSListPayment.AddNewGRSListPayment(Me, GCommit)

    End Function

    ''' <summary>
    ''' Sets the wrapper values rather than replacing the wrappers, so the objects created with the
    ''' fields stay in place.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Me.mvarPaymentTypeCode.Value = String.Empty
        Me.mvarLabel.Value = String.Empty
        Me.mvarOrderPaymentType = 0
        Me.mvarNbOperation = 0
        Me.mvarAmount.Value = 0
        Me.mvarEuroAmount.Value = 0
        Me.mvarDifference.Value = 0
        Me.mvarCurrencyAmount.Value = 0
    End Sub
    ''' <summary>
    ''' Runs the initialisation right after the base constructor, so a new row starts with empty
    ''' codes and zero amounts.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Sets the wrapper fields to Nothing; the Byte and Integer fields are left as they are.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Me.mvarPaymentTypeCode = Nothing
        Me.mvarLabel = Nothing
        Me.mvarAmount = Nothing
        Me.mvarEuroAmount = Nothing
        Me.mvarOperationDate = Nothing
        Me.mvarDifference = Nothing
        Me.mvarCurrencyAmount = Nothing
    End Sub
End Class
