' Holds one row of report data: a company code and name, a card number, a price group code, a
' ticket and label, a quantity, price and amount in two currency forms, a discount price and
' discount amount, and six free text columns. Callers set the properties and then call AddNew,
' which passes the object to GGlobal.MRCardBook.AddNewGRCardBook and returns that call's Boolean.
' The constructor blanks or zeroes most fields, and the finalizer sets the wrapped fields to
' Nothing when the instance is collected. Each property only stores and returns what it is given,
' with no calculation between prices, amounts and discounts.
Imports GBasic

'--------------------> GRCardBook
Public Class GRCardBook
    Private mvarCompanyCode As New GBString
    Private mvarCompanyName As New GBString
    Private mvarCol1 As New GBString
    Private mvarCol2 As New GBString
    Private mvarCol3 As New GBString
    Private mvarCol4 As New GBString
    Private mvarCol5 As New GBString
    Private mvarCol6 As New GBString
    Private mvarTicket As New GBString
    Private mvarPriceGroupCode As New GBString
    Private mvarLabel As New GBString
    ''' <summary>
    ''' Quantity is the only plain Integer field; every other value is a GBasic wrapper whose
    ''' content sits in its Value.
    ''' </summary>
    Private mvarQuantity As Integer
    Private mvarPrice As New GBDouble
    Private mvarEuroPrice As New GBDouble
    Private mvarAmount As New GBDouble
    Private mvarEuroAmount As New GBDouble
    ''' <summary>
    ''' The discount price and discount amount are stored as separate values beside Price and
    ''' Amount; nothing in the class derives one from another.
    ''' </summary>
    Private mvarDiscountPrice As New GBDouble
    Private mvarDiscountAmount As New GBDouble
    ''' <summary>
    ''' CardNumber is held as text, so any leading zeros the caller supplies are kept as given.
    ''' </summary>
    Private mvarCardNumber As New GBString
    ''' <summary>
    ''' Set replaces the whole wrapper object held in the field rather than changing the Value of
    ''' the existing one.
    ''' </summary>
    Public Property CompanyCode() As GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBString)
            mvarCompanyCode = Value
        End Set
    End Property
    Public Property CompanyName() As GBString
        Get
            CompanyName = mvarCompanyName
        End Get
        Set(ByVal Value As GBString)
            mvarCompanyName = Value
        End Set
    End Property
    Public Property Col1() As GBString
        Get
            Col1 = mvarCol1
        End Get
        Set(ByVal value As GBString)
            mvarCol1 = value
        End Set
    End Property
    Public Property Col2() As GBString
        Get
            Col2 = mvarCol2
        End Get
        Set(ByVal value As GBString)
            mvarCol2 = value
        End Set
    End Property
    Public Property Col3() As GBString
        Get
            Col3 = mvarCol3
        End Get
        Set(ByVal value As GBString)
            mvarCol3 = value
        End Set
    End Property
    Public Property Col4() As GBString
        Get
            Col4 = mvarCol4
        End Get
        Set(ByVal value As GBString)
            mvarCol4 = value
        End Set
    End Property
    Public Property Col5() As GBString
        Get
            Col5 = mvarCol5
        End Get
        Set(ByVal value As GBString)
            mvarCol5 = value
        End Set
    End Property
    Public Property Col6() As GBString
        Get
            Col6 = mvarCol6
        End Get
        Set(ByVal value As GBString)
            mvarCol6 = value
        End Set
    End Property
    Public Property PriceGroupCode() As GBString
        Get
            PriceGroupCode = mvarPriceGroupCode
        End Get
        Set(ByVal Value As GBString)
            mvarPriceGroupCode = Value
        End Set
    End Property
    Public Property Ticket() As GBString
        Get
            Ticket = mvarTicket
        End Get
        Set(ByVal Value As GBString)
            mvarTicket = Value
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
    Public Property Quantity() As Integer
        Get
            Quantity = mvarQuantity
        End Get
        Set(ByVal Value As Integer)
            mvarQuantity = Value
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

    Public Property EuroAmount() As GBDouble
        Get
            EuroAmount = mvarEuroAmount
        End Get
        Set(ByVal Value As GBDouble)
            mvarEuroAmount = Value
        End Set
    End Property
    Public Property Price() As GBDouble
        Get
            Price = mvarPrice
        End Get
        Set(ByVal Value As GBDouble)
            mvarPrice = Value
        End Set
    End Property
    Public Property EuroPrice() As GBDouble
        Get
            EuroPrice = mvarEuroPrice
        End Get
        Set(ByVal Value As GBDouble)
            mvarEuroPrice = Value
        End Set
    End Property
    Public Property DiscountPrice() As GBDouble
        Get
            DiscountPrice = mvarDiscountPrice
        End Get
        Set(ByVal Value As GBDouble)
            mvarDiscountPrice = Value
        End Set
    End Property
    Public Property DiscountAmount() As GBDouble
        Get
            DiscountAmount = mvarDiscountAmount
        End Get
        Set(ByVal Value As GBDouble)
            mvarDiscountAmount = Value
        End Set
    End Property
    Public Property CardNumber() As GBString
        Get
            CardNumber = mvarCardNumber
        End Get
        Set(ByVal Value As GBString)
            mvarCardNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes this instance and the GCommit flag to GGlobal.MRCardBook.AddNewGRCardBook and returns
    ''' its Boolean unchanged; GCommit is declared ByRef and forwarded as is.
    ''' </summary>
    Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRCardBook.AddNewGRCardBook(Me, GCommit)
    End Function

    ''' <summary>
    ''' Starting values are set in an order that differs from the field list; CompanyCode and
    ''' CompanyName are not set here and keep what their As New construction gives them.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarTicket.Value = String.Empty
        mvarPriceGroupCode.Value = String.Empty
        mvarLabel.Value = String.Empty
        mvarQuantity = 0
        mvarPrice.Value = 0
        mvarEuroPrice.Value = 0
        mvarEuroAmount.Value = 0
        mvarAmount.Value = 0
        mvarDiscountPrice.Value = 0
        mvarDiscountAmount.Value = 0
        ' CStr(0) yields the string "0", so a new record's CardNumber reads "0" rather than blank,
        ' unlike the other text fields.
        mvarCardNumber.Value = CStr(0)
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarCol6.Value = String.Empty
    End Sub
    ''' <summary>
    ''' MyBase.New runs first, then the As New field initializers, then Class_Initialize_Renamed, so
    ''' each wrapper exists before its Value is set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Drops the wrapped field objects; Quantity, an Integer, has nothing to release.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCol1 = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
        mvarCol6 = Nothing
        mvarTicket = Nothing
        mvarPriceGroupCode = Nothing
        mvarLabel = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing
        mvarPrice = Nothing
        mvarEuroPrice = Nothing
        mvarDiscountPrice = Nothing
        mvarDiscountAmount = Nothing
        mvarCardNumber = Nothing
    End Sub
    'UPGRADE_NOTE: Destroy a déplacé Terminate. Cliquez pour plus d'informations.
    Protected Overrides Sub Finalize()
        ' Runs only when the garbage collector finalizes the instance; the base finalizer is
        ' called last.
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
