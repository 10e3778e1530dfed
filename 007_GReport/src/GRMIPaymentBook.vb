' Holds a company code, an amount and a euro amount, five numbered column texts plus an extra
' Col1Bis text, and a period, and passes itself to MRMIPaymentBook.AddNewGRMIPaymentBook through
' AddNew. New allocates every wrapper, then Class_Initialize_Renamed gives the company code and
' the six column texts an empty string and both amounts 0. The period fields are allocated but
' receive no value at construction.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GReport.GGlobal

Public Class GRMIPaymentBook

    Private mvarCompanyCode As GBString
    Private mvarAmount As GBDouble
    Private mvarEuroAmount As GBDouble

    Private mvarCol1 As GBString
    ''' <summary>
    ''' Col1Bis sits beside Col1 as a separate sixth column text with its own wrapper and is emptied
    ''' on construction like the other five.
    ''' </summary>
    Private mvarCol1Bis As GBString
    Private mvarCol2 As GBString
    Private mvarCol3 As GBString
    Private mvarCol4 As GBString
    Private mvarCol5 As GBString

    Private mvarPeriodStartDate As GBDate
    Private mvarPeriodEndDate As GBDate
    Private mvarPeriodLabel As GBString


    ''' <summary>
    ''' As with every property here, the setter stores the passed GBString object in the field
    ''' instead of writing into the field's existing Value.
    ''' </summary>
    Public Property CompanyCode() As GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBString)
            mvarCompanyCode = Value
        End Set
    End Property

    Public Property Col1() As GBString
        Get
            Col1 = mvarCol1
        End Get
        Set(ByVal Value As GBString)
            mvarCol1 = Value
        End Set
    End Property


    Public Property Col1Bis() As GBString
        Get
            Col1Bis = mvarCol1Bis
        End Get
        Set(ByVal Value As GBString)
            mvarCol1Bis = Value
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

    ''' <summary>
    ''' Amount and EuroAmount are kept independently; nothing here converts one into the other, and
    ''' both start at 0.
    ''' </summary>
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

    Public Property PeriodLabel() As GBString
        Get
            PeriodLabel = mvarPeriodLabel
        End Get
        Set(ByVal Value As GBString)
            mvarPeriodLabel = Value
        End Set
    End Property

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
    ''' GCommit is handed on untouched and the Boolean result comes straight from MRMIPaymentBook;
    ''' this class performs no validation before the call.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = MRMIPaymentBook.AddNewGRMIPaymentBook(Me, GCommit)
    End Function

    ''' <summary>
    ''' Writes through the Value of wrappers New has already created, so it depends on being the
    ''' last call in New.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCompanyCode.Value = String.Empty
        mvarCol1.Value = String.Empty
        mvarCol1Bis.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarEuroAmount.Value = 0
        mvarAmount.Value = 0
    End Sub

    Sub New()
        MyBase.New()
        mvarCompanyCode = New GBString
        mvarAmount = New GBDouble
        mvarEuroAmount = New GBDouble
        mvarCol1 = New GBString
        mvarCol1Bis = New GBString
        mvarCol2 = New GBString
        mvarCol3 = New GBString
        mvarCol4 = New GBString
        mvarCol5 = New GBString

        mvarPeriodStartDate = New GBDate
        mvarPeriodEndDate = New GBDate
        mvarPeriodLabel = New GBString

        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Sets each of the twelve wrapper fields to Nothing, the period fields included.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCol1 = Nothing
        mvarCol1Bis = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
        mvarCompanyCode = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing
        mvarPeriodStartDate = Nothing
        mvarPeriodEndDate = Nothing
        mvarPeriodLabel = Nothing
    End Sub
End Class
