' Carries one record: a payment type code and label, an OrderPaymentType byte, an operation count,
' plain, euro and other-currency amounts with a currency format and alpha code, a difference, an
' operation date, six column texts and a period. The record hands itself to
' MRListPayment.AddNewGRListPayment through AddNew. New allocates every wrapper object first and
' then calls Class_Initialize_Renamed, which gives a subset of them empty or zero values. All
' properties pass wrapper objects through unchanged, and none validates its input.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GReport.GGlobal

Public Class GRListPayment

    Private mvarPaymentTypeCode As GBString
    Private mvarLabel As GBString
    ''' <summary>
    ''' Byte holds only 0 to 255. With Option Strict Off, an Integer such as 300 assigned to
    ''' OrderPaymentType is converted implicitly and raises OverflowException, while 255 is stored
    ''' as is.
    ''' </summary>
    Private mvarOrderPaymentType As Byte
    Private mvarNbOperation As Integer
    Private mvarAmount As GBDouble
    Private mvarEuroAmount As GBDouble
    ''' <summary>
    ''' Difference is allocated in New but gets no value from Class_Initialize_Renamed, so until it
    ''' is set it holds the starting value of a new GBDouble.
    ''' </summary>
    Private mvarDifference As GBDouble
    Private mvarCurrencyAmount As GBDouble
    Private mvarCurrencyFormat As GBString
    Private mvarCurrencyCodeAlpha As GBString
    Private mvarOperationDate As GBDate

    Private mvarCol1 As GBString
    Private mvarCol2 As GBString
    Private mvarCol3 As GBString
    Private mvarCol4 As GBString
    Private mvarCol5 As GBString
    Private mvarCol6 As GBString

    Private mvarPeriodStartDate As GBDate
    Private mvarPeriodEndDate As GBDate
    Private mvarPeriodLabel As GBString

    ''' <summary>
    ''' Of the six columns, only Col1 and Col2 are emptied on construction; Col3 to Col6 keep the
    ''' state of a new GBString.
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

    Public Property PaymentTypeCode() As GBString
        Get
            PaymentTypeCode = mvarPaymentTypeCode
        End Get
        Set(ByVal Value As GBString)
            mvarPaymentTypeCode = Value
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

    Public Property OrderPaymentType() As Byte
        Get
            OrderPaymentType = mvarOrderPaymentType
        End Get
        Set(ByVal Value As Byte)
            mvarOrderPaymentType = Value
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

    ''' <summary>
    ''' Stored alongside Amount and CurrencyAmount. Nothing here derives one amount from another or
    ''' checks them against CurrencyFormat or CurrencyCodeAlpha.
    ''' </summary>
    Public Property euroAmount() As GBDouble
        Get
            euroAmount = mvarEuroAmount
        End Get
        Set(ByVal Value As GBDouble)
            mvarEuroAmount = Value
        End Set
    End Property

    Public Property CurrencyAmount() As GBDouble
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal Value As GBDouble)
            mvarCurrencyAmount = Value
        End Set
    End Property

    Public Property CurrencyFormat() As GBString
        Get
            CurrencyFormat = mvarCurrencyFormat
        End Get
        Set(ByVal Value As GBString)
            mvarCurrencyFormat = Value
        End Set
    End Property

    Public Property OperationDate() As GBDate
        Get
            OperationDate = mvarOperationDate
        End Get
        Set(ByVal Value As GBDate)
            mvarOperationDate = Value
        End Set
    End Property

    Public Property CurrencyCodeAlpha() As GBString
        Get
            CurrencyCodeAlpha = mvarCurrencyCodeAlpha
        End Get
        Set(ByVal Value As GBString)
            mvarCurrencyCodeAlpha = Value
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

    Public Property PeriodLabel() As GBString
        Get
            PeriodLabel = mvarPeriodLabel
        End Get
        Set(ByVal Value As GBString)
            mvarPeriodLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' PeriodStartDate and PeriodEndDate are stored independently; no ordering between them is
    ''' enforced.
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
    ''' The result is exactly the Boolean returned by MRListPayment. This method adds no checks of
    ''' its own, so any property left at its initial value is passed on as is.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = MRListPayment.AddNewGRListPayment(Me, GCommit)
    End Function

    ''' <summary>
    ''' Writes into the wrappers New has just created. The type code, label, currency format, alpha
    ''' code, Col1 and Col2 become empty strings, the three amounts become 0, and the Byte and
    ''' Integer counters are set to 0.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarPaymentTypeCode.Value = String.Empty
        mvarLabel.Value = String.Empty
        mvarOrderPaymentType = 0
        mvarNbOperation = 0
        mvarAmount.Value = 0
        mvarEuroAmount.Value = 0
        mvarCurrencyAmount.Value = 0
        mvarCurrencyFormat.Value = String.Empty
        mvarCurrencyCodeAlpha.Value = String.Empty
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
    End Sub

    Sub New()
        MyBase.New()
        mvarPaymentTypeCode = New GBString
        mvarLabel = New GBString
        mvarAmount = New GBDouble
        mvarEuroAmount = New GBDouble
        mvarDifference = New GBDouble
        mvarCurrencyAmount = New GBDouble
        mvarCurrencyFormat = New GBString
        mvarCurrencyCodeAlpha = New GBString
        mvarOperationDate = New GBDate

        mvarCol1 = New GBString
        mvarCol2 = New GBString
        mvarCol3 = New GBString
        mvarCol4 = New GBString
        mvarCol5 = New GBString
        mvarCol6 = New GBString

        mvarPeriodStartDate = New GBDate
        mvarPeriodEndDate = New GBDate
        mvarPeriodLabel = New GBString

        ' Has to follow the allocations above, because the initializer writes into each wrapper's
        ' Value and would find fields not yet assigned if called first.
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Sets the wrapper fields to Nothing, the column and period wrappers included; value-type
    ''' fields are left alone.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarPaymentTypeCode = Nothing
        mvarLabel = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing
        mvarCurrencyAmount = Nothing
        mvarCurrencyFormat = Nothing
        mvarCurrencyCodeAlpha = Nothing
        mvarOperationDate = Nothing

        mvarCol1 = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
        mvarCol6 = Nothing

        mvarPeriodStartDate = Nothing
        mvarPeriodEndDate = Nothing
        mvarPeriodLabel = Nothing
    End Sub
End Class
