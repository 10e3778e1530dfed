' Holds one row of payment data: a payment type code and its ordering value, a label, an operation
' count, an amount and a currency amount, a format string, a CodeAlpha value and a difference.
' Callers set the properties and call AddNew, which passes the object to
' GGlobal.MRCashState.AddNewGRCashState and returns that call's Boolean. The constructor gives
' every property-backed value a blank or zero start, and the finalizer sets most wrapped fields to
' Nothing when the instance is collected.
Imports GBasic

'--------------------> GRCashState
Public Class GRCashState

	Private mvarPaymentTypeCode As New GBString
	''' <summary>
	''' OrderPaymentType is held in a GBLong and starts at 0.
	''' </summary>
	Private mvarOrderPaymentType As New GBLong
	Private mvarLabel As New GBString
	Private mvarNbOperation As Integer
	Private mvarAmount As New GBDouble
	Private mvarCurrencyAmount As New GBDouble
	Private mvarFormat As New GBString
	Private mvarCodeAlpha As New GBString
    Private mvarUserCode As New GBString
    Private mvarCashDeskModelCode As New GBString
    Private mvarDifference As New GBDouble
	Public Property PaymentTypeCode() As GBString
		Get
			PaymentTypeCode = mvarPaymentTypeCode
		End Get
		Set(ByVal Value As GBString)
			mvarPaymentTypeCode = Value
		End Set
	End Property
	Public Property OrderPaymentType() As GBLong
		Get
			OrderPaymentType = mvarOrderPaymentType
		End Get
		Set(ByVal Value As GBLong)
			mvarOrderPaymentType = Value
		End Set
	End Property
	Public Property Label() As GBString
		Get
			Label = mvarLabel
		End Get
		Set(ByVal Value As GBString)
			mvarLabel = Value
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
	Public Property Amount() As GBDouble
		Get
			Amount = mvarAmount
		End Get
		Set(ByVal Value As GBDouble)
			mvarAmount = Value
		End Set
	End Property
    Public Property currencyAmount() As GBDouble
        Get
            currencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal value As GBDouble)
            mvarCurrencyAmount = value
        End Set
    End Property
	''' <summary>
	''' Exposes mvarFormat under the name Format_Renamed, so callers must use that name to reach it.
	''' </summary>
	Public Property Format_Renamed() As GBString
		Get
			Format_Renamed = mvarFormat
		End Get
		Set(ByVal Value As GBString)
			mvarFormat = Value
		End Set
	End Property
	Public Property CodeAlpha() As GBString
		Get
			CodeAlpha = mvarCodeAlpha
		End Get
		Set(ByVal Value As GBString)
			mvarCodeAlpha = Value
		End Set
	End Property
	Public Property Difference() As GBDouble
		Get
			Difference = mvarDifference
		End Get
		Set(ByVal Value As GBDouble)
			mvarDifference = Value
		End Set
	End Property

	''' <summary>
	''' Passes this instance and the GCommit flag to GGlobal.MRCashState.AddNewGRCashState and
	''' returns its Boolean unchanged.
	''' </summary>
	Function AddNew(ByRef GCommit As Boolean) As Boolean
		AddNew = GGlobal.MRCashState.AddNewGRCashState(Me, GCommit)
	End Function

	''' <summary>
	''' Every value reachable through a property starts blank or zero here, so any property a caller
	''' leaves unset still holds that default when AddNew passes the object on.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
      mvarPaymentTypeCode.Value = String.Empty
       mvarOrderPaymentType.Value = 0
      mvarLabel.Value = String.Empty
       mvarNbOperation = 0
       mvarAmount.Value = 0
       mvarCurrencyAmount.Value = 0
       mvarFormat.Value = String.Empty
      mvarCodeAlpha.Value = String.Empty
       mvarDifference.Value = 0
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
    Private Sub Class_Terminate_Renamed()
        mvarPaymentTypeCode = Nothing
        mvarLabel = Nothing
        mvarAmount = Nothing
        mvarCurrencyAmount = Nothing
        mvarFormat = Nothing
        mvarCodeAlpha = Nothing
        mvarDifference = Nothing
    End Sub
	'UPGRADE_NOTE: Destroy a déplacé Terminate. Cliquez pour plus d'informations.
	Protected Overrides Sub Finalize()
		' Runs only when the garbage collector finalizes the instance; the base finalizer is
		' called last.
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub
End Class
