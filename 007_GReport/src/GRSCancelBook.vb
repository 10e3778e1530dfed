' Holds one row of a cancellation book report with company, ticket and price group identifiers, a
' quantity, and unit prices and amounts with euro counterparts, plus a ticket number. The
' constructor builds the nine wrapper fields, then Class_Initialize_Renamed blanks every field,
' including the two plain Integers. AddNew hands the filled record to GGlobal.MRSCancelBook.
Option Strict Off
Option Explicit On

Public Class GRSCancelBook
    Private mvarCompanyCode As GBasic.GBString
    Private mvarCompanyName As GBasic.GBString
    Private mvarTicket As GBasic.GBString
    Private mvarPriceGroupCode As GBasic.GBString
    Private mvarLabel As GBasic.GBString
    ''' <summary>
    ''' Quantity and NumTicket are plain Integers, not wrappers, so they need no New and are never
    ''' set to Nothing.
    ''' </summary>
    Private mvarQuantity As Integer
    ''' <summary>
    ''' Unit prices and amounts are stored as given, with no calculation between them. For example,
    ''' Quantity 2 at UnitPrice 4 leaves Amount at 0 until a caller sets 8.
    ''' </summary>
    Private mvarUnitPrice As GBasic.GBDouble
    Private mvarEuroUnitPrice As GBasic.GBDouble
    Private mvarAmount As GBasic.GBDouble
    Private mvarEuroAmount As GBasic.GBDouble
    Private mvarNumTicket As Integer

    ''' <summary>
    ''' Every property returns or replaces its field directly, with no validation; Nothing is
    ''' accepted.
    ''' </summary>
    Public Property CompanyCode() As GBasic.GBString
        Get

            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarCompanyCode = Value
        End Set
    End Property 'CompanyCode

    Public Property CompanyName() As GBasic.GBString
        Get

            CompanyName = mvarCompanyName
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarCompanyName = Value
        End Set
    End Property 'CompanyName

    Public Property Ticket() As GBasic.GBString
        Get

            Ticket = mvarTicket
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarTicket = Value
        End Set
    End Property 'Ticket

    Public Property PriceGroupCode() As GBasic.GBString
        Get

            PriceGroupCode = mvarPriceGroupCode
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarPriceGroupCode = Value
        End Set
    End Property 'PriceGroupCode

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

    Public Property UnitPrice() As GBasic.GBDouble
        Get

            UnitPrice = mvarUnitPrice
        End Get
        Set(ByVal Value As GBasic.GBDouble)

            mvarUnitPrice = Value
        End Set
    End Property 'UnitPrice

    Public Property EuroUnitPrice() As GBasic.GBDouble
        Get

            EuroUnitPrice = mvarEuroUnitPrice
        End Get
        Set(ByVal Value As GBasic.GBDouble)

            mvarEuroUnitPrice = Value
        End Set
    End Property 'EuroUnitPrice

    Public Property Amount() As GBasic.GBDouble
        Get

            Amount = mvarAmount
        End Get
        Set(ByVal Value As GBasic.GBDouble)

            mvarAmount = Value
        End Set
    End Property 'Amount

    ''' <summary>
    ''' The lower-case spelling changes nothing: Visual Basic resolves both EuroAmount and
    ''' euroAmount to this property.
    ''' </summary>
    Public Property euroAmount() As GBasic.GBDouble
        Get

            euroAmount = mvarEuroAmount
        End Get
        Set(ByVal Value As GBasic.GBDouble)

            mvarEuroAmount = Value
        End Set
    End Property 'euroAmount

    Public Property NumTicket() As Integer
        Get

            NumTicket = mvarNumTicket
        End Get
        Set(ByVal Value As Integer)

            mvarNumTicket = Value
        End Set
    End Property 'NumTicket

    ''' <summary>
    ''' Returns the module's Boolean unchanged. Me is passed, so the module sees the fields in their
    ''' state at this call.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean

        AddNew = GGlobal.MRSCancelBook.AddNewGRSCancelBook(Me, GCommit)
    End Function
    ''' <summary>
    ''' Called only from New. It writes through Value on all nine wrappers, so they must already
    ''' exist.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        mvarCompanyCode.Value = String.Empty
        mvarCompanyName.Value = String.Empty
        mvarTicket.Value = String.Empty
        mvarPriceGroupCode.Value = String.Empty
        mvarLabel.Value = String.Empty
        mvarQuantity = 0
        mvarUnitPrice.Value = 0
        mvarEuroUnitPrice.Value = 0
        mvarAmount.Value = 0
        mvarEuroAmount.Value = 0
        mvarNumTicket = 0


    End Sub
    Public Sub New()

        MyBase.New()
        mvarCompanyCode = New GBasic.GBString
        mvarCompanyName = New GBasic.GBString
        mvarTicket = New GBasic.GBString
        mvarPriceGroupCode = New GBasic.GBString
        mvarLabel = New GBasic.GBString
        mvarUnitPrice = New GBasic.GBDouble
        mvarEuroUnitPrice = New GBasic.GBDouble
        mvarAmount = New GBasic.GBDouble
        mvarEuroAmount = New GBasic.GBDouble
        ' Kept last so that every wrapper it writes into has already been created.
        Class_Initialize_Renamed()

    End Sub
    ''' <summary>
    ''' Runs from Finalize and drops the nine wrapper references; the Integer fields need no
    ''' clearing.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarCompanyName = Nothing
        mvarTicket = Nothing
        mvarPriceGroupCode = Nothing
        mvarLabel = Nothing
        mvarUnitPrice = Nothing
        mvarEuroUnitPrice = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing

    End Sub

    ''' <summary>
    ''' Field clearing happens before the base finaliser, at a time the garbage collector chooses.
    ''' </summary>
    Protected Overrides Sub Finalize()

        Class_Terminate_Renamed()
        MyBase.Finalize()

    End Sub 'Finalize
End Class
