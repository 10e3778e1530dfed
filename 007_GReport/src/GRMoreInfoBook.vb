' Holds one record (a company code and name, a quantity, plain and euro amounts, a RefUnitCount
' value, seven column texts and a period) and hands itself to MRMoreInfoBook.AddNewGRMoreInfoBook
' through AddNew. New allocates every wrapper and then runs Class_Initialize_Renamed, which
' empties the seven column texts and zeroes the quantity and the three GBDouble values. The
' company fields and the period fields are allocated but given no value at construction.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GReport.GGlobal

Public Class GRMoreInfoBook

    Private mvarCompanyCode As GBString
    Private mvarCompanyName As GBString
    ''' <summary>
    ''' Quantity is a plain Integer. With Option Strict Off it accepts a Double through implicit
    ''' conversion with banker's rounding, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private mvarQuantity As Integer
    Private mvarAmount As GBDouble
    Private mvarEuroAmount As GBDouble
    ''' <summary>
    ''' RefUnitCount is a GBDouble like the two amounts and is zeroed with them on construction.
    ''' </summary>
    Private mvarRefUnitCount As GBDouble
    Private mvarCol1 As GBString
    Private mvarCol2 As GBString
    Private mvarCol3 As GBString
    Private mvarCol4 As GBString
    Private mvarCol5 As GBString
    Private mvarCol6 As GBString
    Private mvarCol7 As GBString

    Private mvarPeriodStartDate As GBDate
    Private mvarPeriodEndDate As GBDate
    Private mvarPeriodLabel As GBString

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

    ''' <summary>
    ''' The getter returns the wrapper object held in the field and the setter swaps in the object
    ''' passed; every property in this class follows this pattern.
    ''' </summary>
    Public Property Col1() As GBString
        Get
            Col1 = mvarCol1
        End Get
        Set(ByVal Value As GBString)
            mvarCol1 = Value
        End Set
    End Property

    Public Property Col2() As GBString
        Get
            Col2 = mvarCol2
        End Get
        Set(ByVal Value As GBString)
            mvarCol2 = Value
        End Set
    End Property


    Public Property Col3() As GBString
        Get
            Col3 = mvarCol3
        End Get
        Set(ByVal Value As GBString)
            mvarCol3 = Value
        End Set
    End Property

    Public Property Col4() As GBString
        Get
            Col4 = mvarCol4
        End Get
        Set(ByVal Value As GBString)
            mvarCol4 = Value
        End Set
    End Property

    Public Property Col5() As GBString
        Get
            Col5 = mvarCol5
        End Get
        Set(ByVal Value As GBString)
            mvarCol5 = Value
        End Set
    End Property

    Public Property Col6() As GBString
        Get
            Col6 = mvarCol6
        End Get
        Set(ByVal Value As GBString)
            mvarCol6 = Value
        End Set
    End Property

    Public Property Col7() As GBString
        Get
            Col7 = mvarCol7
        End Get
        Set(ByVal Value As GBString)
            mvarCol7 = Value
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

    ''' <summary>
    ''' Amount and euroAmount are independent; no conversion or cross-check between them happens in
    ''' this class.
    ''' </summary>
    Public Property Amount() As GBDouble
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As GBDouble)
            mvarAmount = Value
        End Set
    End Property

    Public Property euroAmount() As GBDouble
        Get
            euroAmount = mvarEuroAmount
        End Get
        Set(ByVal Value As GBDouble)
            mvarEuroAmount = Value
        End Set
    End Property

    Public Property RefUnitCount() As GBDouble
        Get
            RefUnitCount = mvarRefUnitCount
        End Get
        Set(ByVal Value As GBDouble)
            mvarRefUnitCount = Value
        End Set
    End Property

    Public Property PeriodLabel() As GBString
        Get
            PeriodLabel = mvarPeriodLabel
        End Get
        Set(ByVal Value As GBString)
            mvarPeriodLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' PeriodStartDate and PeriodEndDate accept any pair of dates; no start-before-end rule is
    ''' applied here.
    ''' </summary>
    Public Property PeriodStartDate() As GBDate
        Get
            PeriodStartDate = mvarPeriodStartDate
        End Get
        Set(ByVal Value As GBDate)
            mvarPeriodStartDate = Value
        End Set
    End Property

    Public Property PeriodEndDate() As GBDate
        Get
            PeriodEndDate = mvarPeriodEndDate
        End Get
        Set(ByVal Value As GBDate)
            mvarPeriodEndDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives the record and GCommit to MRMoreInfoBook and returns its Boolean. Fill the properties
    ''' before calling, because this method reads none of them itself.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = MRMoreInfoBook.AddNewGRMoreInfoBook(Me, GCommit)
    End Function

    ''' <summary>
    ''' Touches eleven fields: the seven columns receive an empty string, and Quantity, euroAmount,
    ''' Amount and RefUnitCount receive 0. It relies on New having created those wrappers.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarCol6.Value = String.Empty
        mvarCol7.Value = String.Empty
        mvarQuantity = 0
        mvarEuroAmount.Value = 0
        mvarAmount.Value = 0
        mvarRefUnitCount.Value = 0
    End Sub

    Sub New()
        MyBase.New()
        mvarCompanyCode = New GBString
        mvarCompanyName = New GBString
        mvarAmount = New GBDouble
        mvarEuroAmount = New GBDouble
        mvarRefUnitCount = New GBDouble
        mvarCol1 = New GBString
        mvarCol2 = New GBString
        mvarCol3 = New GBString
        mvarCol4 = New GBString
        mvarCol5 = New GBString
        mvarCol6 = New GBString
        mvarCol7 = New GBString

        mvarPeriodStartDate = New GBDate
        mvarPeriodEndDate = New GBDate
        mvarPeriodLabel = New GBString

        ' Placed after every allocation, because the initializer writes through the Value of the
        ' column and amount wrappers.
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Releases all fifteen wrapper fields by setting them to Nothing; Quantity is an Integer and
    ''' is not touched.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCol1 = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
        mvarCol6 = Nothing
        mvarCol7 = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing
        mvarCompanyCode = Nothing
        mvarCompanyName = Nothing
        mvarRefUnitCount = Nothing
        mvarPeriodStartDate = Nothing
        mvarPeriodEndDate = Nothing
        mvarPeriodLabel = Nothing
    End Sub
End Class
