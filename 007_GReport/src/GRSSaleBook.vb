' Holds one sale row for a report: company, ticket, price group, a label, a quantity, and unit
' price and amount each kept in a base field and a euro field. The constructor runs the
' initializer, which gives every string field an empty value and every number zero. Callers fill
' the properties and then call AddNew, which hands the whole object to GGlobal.MRSSaleBook for
' storing. The class computes nothing itself, so Amount is never derived from Quantity and
' UnitPrice here.
Imports GBasic

Public Class GRSSaleBook

    ''' <summary>
    ''' Each wrapper field is created at its declaration, so the initializer can set its Value
    ''' straight away; a property setter then replaces the field with the value the caller passes.
    ''' </summary>
    Private mvarCompanyCode As New GBString
    Private mvarCompanyName As New GBString
    Private mvarTicket As New GBString
    Private mvarPriceGroupCode As New GBString
    Private mvarPriceGroupLabel As New GBString
    Private mvarLabel As New GBString
    ''' <summary>
    ''' Short limits the quantity to -32768 through 32767, so converting a larger Integer such as
    ''' 40000 into this property raises an overflow.
    ''' </summary>
    Private mvarQuantity As Short
    Private mvarUnitPrice As New GBDouble
    Private mvarEuroUnitPrice As New GBDouble
    Private mvarAmount As New GBDouble
    Private mvarEuroAmount As New GBDouble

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
    Public Property Ticket() As GBasic.GBString
        Get
            Ticket = mvarTicket
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarTicket = Value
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
    Public Property Label() As GBasic.GBString
        Get
            Label = mvarLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarLabel = Value
        End Set
    End Property
    Public Property Quantity() As Short
        Get
            Quantity = mvarQuantity
        End Get
        Set(ByVal Value As Short)
            mvarQuantity = Value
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

    ''' <summary>
    ''' Returns whatever AddNewGRSSaleBook returns for this instance. GCommit defaults to True when
    ''' omitted and is passed ByRef, so the callee can change a variable the caller passed; a
    ''' literal or omitted argument goes through a temporary and nothing is written back.
    ''' </summary>
    Public Function AddNew(Optional ByRef GCommit As Boolean = True) As Boolean
        AddNew = GGlobal.MRSSaleBook.AddNewGRSSaleBook(Me, GCommit)
    End Function

    ''' <summary>
    ''' Called from New. It sets the Value of each existing wrapper rather than replacing it, so
    ''' every field keeps the object created at its declaration. The base and euro amounts all start
    ''' at 0 and are never linked to one another.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCompanyCode.Value = String.Empty
        mvarCompanyName.Value = String.Empty
        mvarTicket.Value = String.Empty
        mvarPriceGroupCode.Value = String.Empty
        mvarPriceGroupLabel.Value = String.Empty
        mvarLabel.Value = String.Empty
        mvarQuantity = 0
        mvarUnitPrice.Value = 0
        mvarEuroUnitPrice.Value = 0
        mvarAmount.Value = 0
        mvarEuroAmount.Value = 0
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarCompanyName = Nothing
        mvarTicket = Nothing
        mvarPriceGroupCode = Nothing
        mvarPriceGroupLabel = Nothing
        mvarLabel = Nothing
        mvarUnitPrice = Nothing
        mvarEuroUnitPrice = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing
    End Sub
End Class
