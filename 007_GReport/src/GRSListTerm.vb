' Holds one term-account row of a report listing: company, contract customer, voucher, amounts,
' operation count and date. The values are exposed through plain get/set properties. AddNew passes
' the object and GCommit to GGlobal.MRSListTerm.AddNewGRSListTerm and returns what that call
' returns. The constructor clears strings and zeroes numbers through Class_Initialize_Renamed,
' while OperationDate keeps whatever value the new GBDate starts with.
Option Strict Off
Option Explicit On
Public Class GRSListTerm
	
	Private mvarCompanyCode As New GBasic.GBString
	Private mvarCompanyName As New GBasic.GBString
	Private mvarContractCustomerCode As New GBasic.GBString
	Private mvarContractCustomerName As New GBasic.GBString
	Private mvarVoucher As New GBasic.GBString
	Private mvarAmount As New GBasic.GBDouble
	Private mvarEuroAmount As New GBasic.GBDouble
	Private mvarNbOperation As Integer
	Private mvarOperationDate As New GBasic.GBDate
	
	
	Public Property CompanyCode() As GBasic.GBString
		Get
			CompanyCode = mvarCompanyCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyCode = value
		End Set
	End Property
	
	Public Property CompanyName() As GBasic.GBString
		Get
			CompanyName = mvarCompanyName
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarCompanyName = value
		End Set
	End Property
	
	Public Property ContractCustomerCode() As GBasic.GBString
		Get
			ContractCustomerCode = mvarContractCustomerCode
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarContractCustomerCode = value
		End Set
	End Property
	
	Public Property ContractCustomerName() As GBasic.GBString
		Get
			ContractCustomerName = mvarContractCustomerName
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarContractCustomerName = value
		End Set
	End Property
	
	Public Property Voucher() As GBasic.GBString
		Get
			Voucher = mvarVoucher
		End Get
		Set(ByVal Value As GBasic.GBString)
			mvarVoucher = value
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


    Public Property EuroAmount() As GBasic.GBDouble
        Get
            EuroAmount = mvarEuroAmount
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarEuroAmount = value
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


    Public Property OperationDate() As GBasic.GBDate
        Get
            OperationDate = mvarOperationDate
        End Get
        Set(ByVal Value As GBasic.GBDate)
            mvarOperationDate = value
        End Set
    End Property

    ''' <summary>
    ''' Sends the current property values of this row together with GCommit. The Boolean result
    ''' comes straight from the AddNewGRSListTerm call.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRSListTerm.AddNewGRSListTerm(Me, GCommit)

    End Function

    ''' <summary>
    ''' Assigns into the existing wrapper objects. Every string becomes empty and both amounts and
    ''' the operation count become zero. OperationDate is not touched.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Me.mvarCompanyCode.Value = String.Empty
        Me.mvarCompanyName.Value = String.Empty
        Me.mvarContractCustomerCode.Value = String.Empty
        Me.mvarContractCustomerName.Value = String.Empty
        Me.mvarVoucher.Value = String.Empty
        Me.mvarAmount.Value = 0
        Me.mvarEuroAmount.Value = 0
        Me.mvarNbOperation = 0
    End Sub
    ''' <summary>
    ''' Calls the initialisation after the base constructor, so each new row starts in the cleared
    ''' state.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Sets each wrapper field, including OperationDate, to Nothing; the Integer count is left as
    ''' it is.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Me.mvarCompanyCode = Nothing
        Me.mvarCompanyName = Nothing
        Me.mvarContractCustomerCode = Nothing
        Me.mvarContractCustomerName = Nothing
        Me.mvarVoucher = Nothing
        Me.mvarAmount = Nothing
        Me.mvarEuroAmount = Nothing
        Me.mvarOperationDate = Nothing
    End Sub
End Class
