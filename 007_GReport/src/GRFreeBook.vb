' Holds one record (company code, ticket, price group, labels, info texts, six column texts and a
' period) in GBasic wrapper objects and passes itself to an MRFreeBook routine through AddNew.
' Construction has two steps: New allocates a fresh wrapper for each text and date field, then
' Class_Initialize_Renamed empties most text wrappers and zeroes the counters. Callers fill the
' properties and then call AddNew, which picks one of two MRFreeBook routines from two picture
' flags. Class_Terminate_Renamed releases the wrapper references.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GReport.GGlobal

Public Class GRFreeBook

    Private mvarCompanyCode As GBString
    Private mvarTicket As GBString
    Private mvarPriceGroupCode As GBString
    Private mvarNumTicket As Integer
    Private mvarLabel As GBString
    Private mvarInfoQte As Integer
    Private mvarInfo As GBString
    Private mvarInfoLabel As GBString
    Private mvarInfo1 As GBString
    Private mvarInfo2 As GBString
    ''' <summary>
    ''' Six free text columns with no fixed meaning in this class; each is emptied on construction.
    ''' </summary>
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
    ''' Like every property here, the getter returns the wrapper object itself and the setter stores
    ''' the object passed in, not just its Value.
    ''' </summary>
    Public Property CompanyCode() As GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBString)
            mvarCompanyCode = Value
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

    Public Property PriceGroupCode() As GBString
        Get
            PriceGroupCode = mvarPriceGroupCode
        End Get
        Set(ByVal Value As GBString)
            mvarPriceGroupCode = Value
        End Set
    End Property

    Public Property NumTicket() As Integer
        Get
            NumTicket = mvarNumTicket
        End Get
        Set(ByVal Value As Integer)
            mvarNumTicket = Value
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

    Public Property InfoQte() As Integer
        Get
            InfoQte = mvarInfoQte
        End Get
        Set(ByVal Value As Integer)
            mvarInfoQte = Value
        End Set
    End Property

    Public Property Info() As GBString
        Get
            Info = mvarInfo
        End Get
        Set(ByVal Value As GBString)
            mvarInfo = Value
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

    Public Property Info1() As GBString
        Get
            Info1 = mvarInfo1
        End Get
        Set(ByVal Value As GBString)
            mvarInfo1 = Value
        End Set
    End Property

    Public Property Info2() As GBString
        Get
            Info2 = mvarInfo2
        End Get
        Set(ByVal Value As GBString)
            mvarInfo2 = Value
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

    Public Property InfoLabel() As GBString
        Get
            InfoLabel = mvarInfoLabel
        End Get
        Set(ByVal Value As GBString)
            mvarInfoLabel = Value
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
    ''' No check ties PeriodStartDate to PeriodEndDate; any pair of dates, in either order, is
    ''' stored as given.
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
    ''' Returns the Boolean from whichever MRFreeBook routine it calls. If PictureInfo1 or
    ''' PictureInfo2 is True, the record goes to AddNewDAOGRFreeBook with both flags and GCommit is
    ''' not passed on. Only when both flags are False does AddNewGRFreeBook receive GCommit.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean, ByRef PictureInfo1 As Boolean, ByRef PictureInfo2 As Boolean) As Boolean
        ' Or evaluates both flags, so PictureInfo1 = False with PictureInfo2 = True still takes
        ' the first branch.
        If PictureInfo1 Or PictureInfo2 Then
            AddNew = MRFreeBook.AddNewDAOGRFreeBook(Me, PictureInfo1, PictureInfo2)
        Else
            AddNew = MRFreeBook.AddNewGRFreeBook(Me, GCommit)
        End If
    End Function

    ''' <summary>
    ''' Sets fourteen of the fifteen GBString fields to an empty string and both Integer counters to
    ''' 0. PeriodLabel and the two period dates are not touched and keep the state New gave them.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCompanyCode.Value = String.Empty
        mvarTicket.Value = String.Empty
        mvarPriceGroupCode.Value = String.Empty
        mvarNumTicket = 0
        mvarLabel.Value = String.Empty
        mvarInfoQte = 0
        mvarInfo.Value = String.Empty
        mvarInfoLabel.Value = String.Empty
        mvarInfo1.Value = String.Empty
        mvarInfo2.Value = String.Empty
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarCol6.Value = String.Empty
    End Sub

    Sub New()
        MyBase.New()
        mvarCompanyCode = New GBString
        mvarTicket = New GBString
        mvarPriceGroupCode = New GBString
        mvarLabel = New GBString
        mvarInfo = New GBString
        mvarInfoLabel = New GBString
        mvarInfo1 = New GBString
        mvarInfo2 = New GBString
        mvarCol1 = New GBString
        mvarCol2 = New GBString
        mvarCol3 = New GBString
        mvarCol4 = New GBString
        mvarCol5 = New GBString
        mvarCol6 = New GBString
        mvarPeriodStartDate = New GBDate
        mvarPeriodEndDate = New GBDate
        mvarPeriodLabel = New GBString
        ' Must follow the allocations above, because the initializer writes into the Value of each
        ' wrapper just created; calling it earlier would act on fields not yet assigned.
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Sets every wrapper field, the period fields included, to Nothing; NumTicket and InfoQte are
    ''' Integers and are left as they are.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarTicket = Nothing
        mvarPriceGroupCode = Nothing
        mvarLabel = Nothing
        mvarInfo = Nothing
        mvarInfoLabel = Nothing
        mvarInfo1 = Nothing
        mvarInfo2 = Nothing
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
