' Holds one row of ticket numbering data: user, cash desk model and cash desk codes, a position
' number, an accounting date, first and last ticket numbers, a start date, a check number and two
' free text columns. Callers set the properties and call AddNew, which passes the object to
' GGlobal.MRCheckTicketNumber.AddNewGRCheckTicketNumber and returns that call's Boolean. The
' constructor blanks the text fields and zeroes the Integers, but starts both dates at the time of
' construction. The finalizer sets the wrapped fields to Nothing when the instance is collected.
Imports GBasic

'--------------------> GRCheckTicketNumber
Public Class GRCheckTicketNumber
    Private mvarUserCode As New GBString
    Private mvarCashDeskModelCode As New GBString
    Private mvarCashDeskCode As New GBString
    ''' <summary>
    ''' PositionNumber and the two ticket numbers are plain Integers; the class stores
    ''' NumFirstTicket and NumLastTicket as given, with no ordering enforced between them.
    ''' </summary>
    Private mvarPositionNumber As Integer
    Private mvarAccountingDate As New GBDate
    Private mvarNumFirstTicket As Integer
    Private mvarNumLastTicket As Integer
    Private mvarStartDate As New GBDate
    ''' <summary>
    ''' CheckNumber is held as text, so any leading zeros the caller supplies are kept.
    ''' </summary>
    Private mvarCheckNumber As New GBString
    Private mvarCol1 As New GBString
    Private mvarCol2 As New GBString
    Public Property UserCode() As GBString
        Get
            UserCode = mvarUserCode
        End Get
        Set(ByVal Value As GBString)
            mvarUserCode = Value
        End Set
    End Property
    Public Property CashDeskModelCode() As GBString
        Get
            CashDeskModelCode = mvarCashDeskModelCode
        End Get
        Set(ByVal Value As GBString)
            mvarCashDeskModelCode = Value
        End Set
    End Property
    Public Property CashDeskCode() As GBString
        Get
            CashDeskCode = mvarCashDeskCode
        End Get
        Set(ByVal Value As GBString)
            mvarCashDeskCode = Value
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
    Public Property AccountingDate() As GBDate
        Get
            AccountingDate = mvarAccountingDate
        End Get
        Set(ByVal Value As GBDate)
            mvarAccountingDate = Value
        End Set
    End Property
    Public Property NumFirstTicket() As Integer
        Get
            NumFirstTicket = mvarNumFirstTicket
        End Get
        Set(ByVal Value As Integer)
            mvarNumFirstTicket = Value
        End Set
    End Property
    Public Property NumLastTicket() As Integer
        Get
            NumLastTicket = mvarNumLastTicket
        End Get
        Set(ByVal Value As Integer)
            mvarNumLastTicket = Value
        End Set
    End Property
    Public Property StartDate() As GBDate
        Get
            StartDate = mvarStartDate
        End Get
        Set(ByVal Value As GBDate)
            mvarStartDate = Value
        End Set
    End Property
    Public Property CheckNumber() As GBString
        Get
            CheckNumber = mvarCheckNumber
        End Get
        Set(ByVal Value As GBString)
            mvarCheckNumber = Value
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
    Public Property Col2() As GBString
        Get
            Col2 = mvarCol2
        End Get
        Set(ByVal Value As GBString)
            mvarCol2 = Value
        End Set
    End Property
    ''' <summary>
    ''' Passes this instance and the GCommit flag to
    ''' GGlobal.MRCheckTicketNumber.AddNewGRCheckTicketNumber and returns its Boolean unchanged.
    ''' </summary>
    Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRCheckTicketNumber.AddNewGRCheckTicketNumber(Me, GCommit)
    End Function

    ''' <summary>
    ''' Text fields start blank and the Integers start at 0, so an unset ticket range reads as 0 to
    ''' 0.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarUserCode.Value = String.Empty
        mvarCashDeskModelCode.Value = String.Empty
        mvarCashDeskCode.Value = String.Empty
        mvarPositionNumber = 0
        ' Now is read separately for each date, so AccountingDate and StartDate can differ by the
        ' moment between these two lines; a caller that never sets them passes on the construction
        ' time.
        mvarAccountingDate.Value = Now
        mvarNumFirstTicket = 0
        mvarNumLastTicket = 0
        mvarStartDate.Value = Now
        mvarCheckNumber.Value = String.Empty
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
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
    ''' Drops the wrapped field objects; the three Integer fields have nothing to release.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarAccountingDate = Nothing
        mvarStartDate = Nothing
        mvarUserCode = Nothing
        mvarCashDeskModelCode = Nothing
        mvarCashDeskCode = Nothing
        mvarCheckNumber = Nothing
        mvarCol1 = Nothing
        mvarCol2 = Nothing
    End Sub
    'UPGRADE_NOTE: Destroy a déplacé Terminate. Cliquez pour plus d'informations.
    Protected Overrides Sub Finalize()
        ' Runs only when the garbage collector finalizes the instance; the base finalizer is
        ' called last.
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
