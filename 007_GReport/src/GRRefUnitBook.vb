' Holds one row of a unit sales book report: ticket and price group, a quantity with a price, an
' amount and a euro amount, six free text columns, a count and a labelled period. Values are
' wrappers exposed through get/set properties, and AddNew passes the whole record to
' GGlobal.MRRefUnitBook for insertion. The constructor creates every wrapper, then
' Class_Initialize_Renamed blanks most of them. CompanyCode and the three period fields keep
' whatever a fresh wrapper holds.
Option Strict Off
Option Explicit On
Imports GBasic.GDate
Imports GBasic.GBString
Imports GBasic.GBDouble

Public Class GRRefUnitBook
    Private mvarCompanyCode As GBasic.GBString
    Private mvarTicket As GBasic.GBString
    Private mvarPriceGroupCode As GBasic.GBString
    Private mvarLabel As GBasic.GBString
    ''' <summary>
    ''' Quantity is a plain Integer while Count is a GBDouble, so Quantity is used directly and
    ''' Count only through its Value.
    ''' </summary>
    Private mvarQuantity As Integer
    ''' <summary>
    ''' Price, Amount and EuroAmount are stored independently, and nothing here derives Amount from
    ''' Quantity and Price. A caller setting Quantity 3 and Price 2.5 must also set Amount to 7.5
    ''' itself if the report needs it.
    ''' </summary>
    Private mvarPrice As GBasic.GBDouble
    Private mvarAmount As GBasic.GBDouble
    Private mvarEuroAmount As GBasic.GBDouble
    Private mvarCol1 As GBasic.GBString
    Private mvarCol2 As GBasic.GBString
    Private mvarCol3 As GBasic.GBString
    Private mvarCol4 As GBasic.GBString
    Private mvarCol5 As GBasic.GBString
    Private mvarCol6 As GBasic.GBString
    Private mvarCount As GBasic.GBDouble
    ''' <summary>
    ''' The period fields are created in New but given no value by Class_Initialize_Renamed or by
    ''' any other method in this class.
    ''' </summary>
    Private mvarPeriodStartDate As GBasic.GBDate
    Private mvarPeriodEndDate As GBasic.GBDate
    Private mvarPeriodLabel As GBasic.GBString

    ''' <summary>
    ''' Each property is a straight pass-through: the getter returns the stored wrapper and the
    ''' setter assigns whatever it is given, Nothing included, without checks.
    ''' </summary>
    Public Property CompanyCode() As GBasic.GBString
        Get

            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarCompanyCode = Value
        End Set
    End Property 'CompanyCode

    Public Property PriceGroupCode() As GBasic.GBString
        Get

            PriceGroupCode = mvarPriceGroupCode
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarPriceGroupCode = Value
        End Set
    End Property 'PriceGroupCode

    Public Property Ticket() As GBasic.GBString
        Get

            Ticket = mvarTicket
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarTicket = Value
        End Set
    End Property 'Ticket

    Public Property Label() As GBasic.GBString
        Get

            Label = mvarLabel
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarLabel = Value
        End Set
    End Property 'Label

    Public Property Quantity() As Integer
        Get

            Quantity = mvarQuantity
        End Get
        Set(ByVal Value As Integer)

            mvarQuantity = Value
        End Set
    End Property 'Quantity

    Public Property Amount() As GBasic.GBDouble
        Get

            Amount = mvarAmount
        End Get
        Set(ByVal Value As GBasic.GBDouble)

            mvarAmount = Value
        End Set
    End Property 'Amount
    ''' <summary>
    ''' The property is spelt euroAmount while the field is mvarEuroAmount. Visual Basic names are
    ''' case-insensitive, so EuroAmount reaches this same property.
    ''' </summary>
    Public Property euroAmount() As GBasic.GBDouble
        Get

            euroAmount = mvarEuroAmount
        End Get
        Set(ByVal Value As GBasic.GBDouble)

            mvarEuroAmount = Value
        End Set
    End Property 'EuroAmount
    Public Property Price() As GBasic.GBDouble
        Get

            Price = mvarPrice
        End Get
        Set(ByVal Value As GBasic.GBDouble)

            mvarPrice = Value
        End Set
    End Property 'Price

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
    ''' Count is a GBDouble, so a fractional count can be stored; it starts at 0 like the other
    ''' numeric fields.
    ''' </summary>
    Public Property Count() As GBasic.GBDouble
        Get

            Count = mvarCount
        End Get
        Set(ByVal Value As GBasic.GBDouble)

            mvarCount = Value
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
    End Property 'PeriodStartDate

    Public Property PeriodEndDate() As GBasic.GBDate
        Get

            PeriodEndDate = mvarPeriodEndDate
        End Get
        Set(ByVal Value As GBasic.GBDate)

            mvarPeriodEndDate = Value
        End Set
    End Property 'PeriodEndDate

    ''' <summary>
    ''' Passes Me and GCommit to the module and returns its Boolean unchanged. The record is read as
    ''' it stands at call time, so all wanted fields must be set first.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean

        AddNew = GGlobal.MRRefUnitBook.AddNewGRRefUnitBook(Me, GCommit)
    End Function
    ''' <summary>
    ''' Called only from New, after all seventeen wrappers exist.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        ' CompanyCode and the period fields are not touched here, so they stay at the defaults of
        ' freshly built wrappers.
        mvarTicket.Value = String.Empty
        mvarPriceGroupCode.Value = String.Empty
        mvarLabel.Value = String.Empty
        mvarQuantity = 0
        mvarPrice.Value = 0
        mvarEuroAmount.Value = 0
        mvarAmount.Value = 0
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarCol6.Value = String.Empty
        mvarCount.Value = 0


    End Sub
    Public Sub New()

        MyBase.New()
        mvarCompanyCode = New GBasic.GBString
        mvarTicket = New GBasic.GBString
        mvarPriceGroupCode = New GBasic.GBString
        mvarLabel = New GBasic.GBString
        mvarPrice = New GBasic.GBDouble
        mvarAmount = New GBasic.GBDouble
        mvarEuroAmount = New GBasic.GBDouble
        mvarCol1 = New GBasic.GBString
        mvarCol2 = New GBasic.GBString
        mvarCol3 = New GBasic.GBString
        mvarCol4 = New GBasic.GBString
        mvarCol5 = New GBasic.GBString
        mvarCol6 = New GBasic.GBString
        mvarCount = New GBasic.GBDouble
        mvarPeriodStartDate = New GBasic.GBDate
        mvarPeriodEndDate = New GBasic.GBDate
        mvarPeriodLabel = New GBasic.GBString
        ' Must follow the wrapper creation above, because it writes into each wrapper's Value.
        Class_Initialize_Renamed()

    End Sub
    ''' <summary>
    ''' Run only from Finalize; it drops the references listed, which do not include
    ''' mvarCompanyCode.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarTicket = Nothing
        mvarPriceGroupCode = Nothing
        mvarLabel = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing
        mvarPrice = Nothing
        mvarCol1 = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
        mvarCol6 = Nothing
        mvarCount = Nothing
        mvarPeriodStartDate = Nothing
        mvarPeriodEndDate = Nothing
        mvarPeriodLabel = Nothing

    End Sub

    ''' <summary>
    ''' Clears the fields, then lets the base finaliser run last, at a time the garbage collector
    ''' chooses.
    ''' </summary>
    Protected Overrides Sub Finalize()

        Class_Terminate_Renamed()
        MyBase.Finalize()

    End Sub 'Finalize
End Class
