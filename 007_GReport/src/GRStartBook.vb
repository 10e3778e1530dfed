' Holds one opening-cash row for a report: company, user, accounting date, position number, three
' start-cash values and a remark. The constructor runs the initializer, which gives strings an
' empty value, numbers zero and the accounting date the current time. Callers fill the properties
' and then call AddNew, which passes the object to GGlobal.MRStartBook for storing.
Imports GBasic

Public Class GRStartBook

    Private mvarCompanyCode As New GBString
    Private mvarCompanyName As New GBString
    Private mvarUserCode As New GBString
    Private mvarUserLabel As New GBString
    ''' <summary>
    ''' StartCashInitial, StartCash and StartCashEuro are kept side by side, and nothing here links
    ''' them. A caller must set each one it needs; for example, setting StartCash to 200 leaves
    ''' StartCashEuro at 0.
    ''' </summary>
    Private mvarStartCashInitial As New GBDouble
    ''' <summary>
    ''' Set to Now by the initializer, so an unassigned accounting date is the object's creation
    ''' time, not an empty date.
    ''' </summary>
    Private mvarAccountingDate As New GBDate
    ''' <summary>
    ''' A plain Integer that starts at 0. The setter accepts any value, negative ones included.
    ''' </summary>
    Private mvarPositionNumber As Integer
    Private mvarStartCashEuro As New GBDouble
    Private mvarStartCash As New GBDouble
    Private mvarRemark As New GBString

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
    Public Property UserCode() As GBasic.GBString
        Get
            UserCode = mvarUserCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarUserCode = Value
        End Set
    End Property
    Public Property UserLabel() As GBasic.GBString
        Get
            UserLabel = mvarUserLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarUserLabel = Value
        End Set
    End Property
    Public Property StartCashInitial() As GBasic.GBDouble
        Get
            StartCashInitial = mvarStartCashInitial
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarStartCashInitial = Value
        End Set
    End Property
    Public Property AccountingDate() As GBasic.GBDate
        Get
            AccountingDate = mvarAccountingDate
        End Get
        Set(ByVal Value As GBasic.GBDate)
            mvarAccountingDate = Value
        End Set
    End Property
    Public Property PositionNumber() As Integer
        Get
            PositionNumber = mvarPositionNumber
        End Get
        Set(ByVal Value As Integer)
            mvarPositionNumber = Value
        End Set
    End Property
    Public Property StartCashEuro() As GBasic.GBDouble
        Get
            StartCashEuro = mvarStartCashEuro
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarStartCashEuro = Value
        End Set
    End Property
    Public Property StartCash() As GBasic.GBDouble
        Get
            StartCash = mvarStartCash
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarStartCash = Value
        End Set
    End Property
    Public Property Remark() As GBasic.GBString
        Get
            Remark = mvarRemark
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarRemark = Value
        End Set
    End Property

    ''' <summary>
    ''' GCommit defaults to True when omitted and is passed ByRef, so the callee can change a
    ''' variable the caller passed. The Boolean returned by AddNewGRStartBook is the result.
    ''' </summary>
    Public Function AddNew(Optional ByRef GCommit As Boolean = True) As Boolean
        AddNew = GGlobal.MRStartBook.AddNewGRStartBook(Me, GCommit)
    End Function
    ''' <summary>
    ''' Called from New. It sets the Value of each existing wrapper rather than replacing it, so
    ''' each field keeps the object created at its declaration; the remark starts empty like the
    ''' other strings.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCompanyCode.Value = String.Empty
        mvarCompanyName.Value = String.Empty
        mvarUserCode.Value = String.Empty
        mvarUserLabel.Value = String.Empty
        mvarStartCashInitial.Value = 0
        mvarAccountingDate.Value = Now
        mvarPositionNumber = 0
        mvarStartCashEuro.Value = 0
        mvarStartCash.Value = 0
        mvarRemark.Value = String.Empty
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarCompanyName = Nothing
        mvarUserCode = Nothing
        mvarUserLabel = Nothing
        mvarStartCashInitial = Nothing
        mvarAccountingDate = Nothing
        mvarStartCashEuro = Nothing
        mvarStartCash = Nothing
        mvarRemark = Nothing
    End Sub
End Class
