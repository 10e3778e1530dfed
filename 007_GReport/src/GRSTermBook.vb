' Holds one term-sale row for a report: company, contract customer, voucher, operation type,
' ticket and price group, sale and validity dates, unit prices and quantities, and term, cash,
' total and order amounts, each in a base and a euro field, plus a deposit flag. The constructor
' runs the initializer, which gives strings an empty value, numbers zero, the operation type
' EOTNone, the flag False, and both dates the current time. Callers fill the properties and then
' call AddNew, which passes the object and the commit flag to GGlobal.MRSTermBook. Every amount is
' stored as given; none is computed from another in this class.
Imports GBasic
Imports GDeclaration

Public Class GRSTermBook

    Private mvarCompanyCode As New GBString
    Private mvarCompanyName As New GBString
    Private mvarContractCustomerCode As New GBString
    Private mvarContractCustomerName As New GBString
    Private mvarVoucher As New GBString
    ''' <summary>
    ''' An enum from GDeclaration rather than a wrapper; the initializer sets it to EOTNone, and it
    ''' keeps that value until a caller assigns an operation type.
    ''' </summary>
    Private mvarOperationType As EOperationType
    Private mvarTicket As New GBString
    Private mvarTicketLabel As New GBString
    Private mvarPriceGroupCode As New GBString
    Private mvarPriceGroupLabel As New GBString
    ''' <summary>
    ''' Both dates are set to Now at construction, so a record whose dates were never assigned
    ''' carries the moment the object was created rather than an empty date. A caller that needs a
    ''' real sale or validity date must set it explicitly.
    ''' </summary>
    Private mvarSaleDate As New GBDate
    Private mvarStartValidityDate As New GBDate
    Private mvarUnitPrice As New GBDouble
    Private mvarEuroUnitPrice As New GBDouble
    ''' <summary>
    ''' Quantity and OrderQuantity are Integers, unlike the Short quantity in the sale book, so a
    ''' value such as 40000 fits here.
    ''' </summary>
    Private mvarQuantity As Integer
    ''' <summary>
    ''' Term, cash, total and order amounts each have a base and a euro field. None is derived from
    ''' another: for example, setting TermAmount to 100 and CashAmount to 50 leaves Amount at 0
    ''' until Amount is set itself.
    ''' </summary>
    Private mvarTermAmount As New GBDouble
    Private mvarEuroTermAmount As New GBDouble
    Private mvarCashAmount As New GBDouble
    Private mvarEuroCashAmount As New GBDouble
    Private mvarAmount As New GBDouble
    Private mvarEuroAmount As New GBDouble
    Private mvarOrderAmount As New GBDouble
    Private mvarEuroOrderAmount As New GBDouble
    Private mvarOrderQuantity As Integer
    ''' <summary>
    ''' Starts as False through the initializer, so a record counts as no deposit until a caller
    ''' sets it.
    ''' </summary>
    Private mvarDeposit As New GBBoolean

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

    ''' <summary>
    ''' Uses the GDeclaration enum type directly, so any member of EOperationType can be stored; the
    ''' setter does no checking.
    ''' </summary>
    Public Property OperationType() As GDeclaration.EOperationType
        Get
            OperationType = mvarOperationType
        End Get
        Set(ByVal value As GDeclaration.EOperationType)
            mvarOperationType = value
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
    Public Property TicketLabel() As GBasic.GBString
        Get
            TicketLabel = mvarTicketLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarTicketLabel = Value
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
    Public Property PriceGroupLabel() As GBasic.GBString
        Get
            PriceGroupLabel = mvarPriceGroupLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarPriceGroupLabel = Value
        End Set
    End Property

    Public Property SaleDate() As GBasic.GBDate
        Get
            SaleDate = mvarSaleDate
        End Get
        Set(ByVal value As GBasic.GBDate)
            mvarSaleDate = value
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
    Public Property UnitPrice() As GBasic.GBDouble
        Get
            UnitPrice = mvarUnitPrice
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarUnitPrice = Value
        End Set
    End Property
    Public Property EuroUnitPrice() As GBasic.GBDouble
        Get
            EuroUnitPrice = mvarEuroUnitPrice
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarEuroUnitPrice = Value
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
    ''' VB names are case-insensitive, so callers writing EuroAmount reach this lower-case property.
    ''' </summary>
    Public Property euroAmount() As GBasic.GBDouble
        Get
            euroAmount = mvarEuroAmount
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarEuroAmount = Value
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

    ''' <summary>
    ''' Unlike the sale book, GCommit has no default, so every caller must supply it. It is passed
    ''' ByRef to GGlobal.MRSTermBook.AddNewGRSTermBook, which can therefore change a variable the
    ''' caller passed, and the Boolean that call returns becomes the result.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRSTermBook.AddNewGRSTermBook(Me, GCommit)
    End Function

    ''' <summary>
    ''' Called from New. It sets the Value of each existing wrapper instead of replacing it, so
    ''' every field keeps the object created at its declaration.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCompanyCode.Value = String.Empty
        mvarCompanyName.Value = String.Empty
        mvarContractCustomerCode.Value = String.Empty
        mvarContractCustomerName.Value = String.Empty
        mvarVoucher.Value = String.Empty
        mvarOperationType = EOperationType.EOTNone
        mvarTicket.Value = String.Empty
        mvarTicketLabel.Value = String.Empty
        mvarPriceGroupCode.Value = String.Empty
        mvarPriceGroupLabel.Value = String.Empty
        ' Now is read twice, so the sale date and the validity date can differ by the few ticks
        ' between the two reads.
        mvarSaleDate.Value = Now
        mvarStartValidityDate.Value = Now
        mvarUnitPrice.Value = 0
        mvarEuroUnitPrice.Value = 0
        ' Integer fields need no wrapper; they already hold 0 by default, and they are set here
        ' alongside the others.
        mvarQuantity = 0
        mvarTermAmount.Value = 0
        mvarEuroTermAmount.Value = 0
        mvarCashAmount.Value = 0
        mvarEuroCashAmount.Value = 0
        mvarAmount.Value = 0
        mvarEuroAmount.Value = 0
        mvarOrderQuantity = 0
        mvarOrderAmount.Value = 0
        mvarEuroOrderAmount.Value = 0
        mvarDeposit.Value = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarCompanyName = Nothing
        mvarContractCustomerCode = Nothing
        mvarContractCustomerName = Nothing
        mvarVoucher = Nothing
        mvarTicket = Nothing
        mvarTicketLabel = Nothing
        mvarPriceGroupCode = Nothing
        mvarPriceGroupLabel = Nothing
        mvarSaleDate = Nothing
        mvarStartValidityDate = Nothing
        mvarUnitPrice = Nothing
        mvarEuroUnitPrice = Nothing
        mvarTermAmount = Nothing
        mvarEuroTermAmount = Nothing
        mvarCashAmount = Nothing
        mvarEuroCashAmount = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing
        mvarOrderAmount = Nothing
        mvarEuroOrderAmount = Nothing
        mvarDeposit = Nothing
    End Sub
End Class
