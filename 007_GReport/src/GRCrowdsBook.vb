' Holds one row of report data: a company code, a time as text, a transaction count, six free text
' columns and a reporting period with start, end and label. Callers set the properties and call
' AddNew, which passes the object to GGlobal.MRCrowdsBook.AddNewGRCrowdsBook and returns that
' call's Boolean. The count is stored in a GBDouble but read and written only as an Integer
' through NbTrans. The constructor gives a subset of the fields starting values, and the finalizer
' sets all wrapped fields to Nothing when the instance is collected.
Imports GBasic

'--------------------> GRCrowdsBook
Public Class GRCrowdsBook
    Private mvarCodeCompany As New GBString
    Private mvarTime As New GBString
    Private mvarCol1 As New GBString
    Private mvarCol2 As New GBString
    Private mvarCol3 As New GBString
    Private mvarCol4 As New GBString
    Private mvarCol5 As New GBString
    Private mvarCol6 As New GBString
    ''' <summary>
    ''' The transaction count lives in a GBDouble but is reached only through the Integer NbTrans
    ''' property.
    ''' </summary>
    Private mvarNbTrans As New GBDouble


    ''' <summary>
    ''' The three period fields describe the reporting span; nothing in the class checks that the
    ''' start comes before the end.
    ''' </summary>
    Private mvarPeriodStartDate As New GBDate
    Private mvarPeriodEndDate As New GBDate
    Private mvarPeriodLabel As New GBString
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

    Public Property CodeCompany() As GBString
        Get
            CodeCompany = mvarCodeCompany
        End Get
        Set(ByVal Value As GBString)
            mvarCodeCompany = Value
        End Set
    End Property
    ''' <summary>
    ''' Set widens the Integer into the wrapper and Get converts back with CInt; since the field is
    ''' private and only ever given Integer values or 0, the round trip is exact, so setting 37
    ''' reads back 37.
    ''' </summary>
    Public Property NbTrans() As Integer
        Get
            NbTrans = CInt(mvarNbTrans.Value)
        End Get
        Set(ByVal value As Integer)
            mvarNbTrans.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Time is kept as text rather than a date, so whatever format the caller supplies is stored as
    ''' is.
    ''' </summary>
    Public Property Time() As GBString
        Get
            Time = mvarTime
        End Get
        Set(ByVal Value As GBString)
            mvarTime = Value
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
    ''' Passes this instance and the GCommit flag to GGlobal.MRCrowdsBook.AddNewGRCrowdsBook and
    ''' returns its Boolean unchanged.
    ''' </summary>
    Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRCrowdsBook.AddNewGRCrowdsBook(Me, GCommit)
    End Function

    ''' <summary>
    ''' Only CodeCompany, Time, Col1, Col2 and the count get explicit starting values; Col3 to Col6
    ''' and the period fields keep what their As New construction gives them.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCodeCompany.Value = String.Empty
        mvarTime.Value = String.Empty
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarNbTrans.Value = 0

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
    ''' Drops every wrapped field object, including the period fields that Class_Initialize_Renamed
    ''' leaves untouched.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCodeCompany = Nothing
        mvarTime = Nothing
        mvarCol1 = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
        mvarCol6 = Nothing
        mvarNbTrans = Nothing

        mvarPeriodStartDate = Nothing
        mvarPeriodEndDate = Nothing
        mvarPeriodLabel = Nothing
    End Sub
    'UPGRADE_NOTE: Destroy a déplacé Terminate. Cliquez pour plus d'informations.
    Protected Overrides Sub Finalize()
        ' Runs only when the garbage collector finalizes the instance; the base finalizer is
        ' called last.
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
