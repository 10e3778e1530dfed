' Holds one row of an anomalies report in memory and passes it to a separate store for insertion.
' The constructor sets every text field to an empty value, every number to zero and every date to
' a null state. Callers then set the properties they need and call AddNew. Each property reads and
' writes one private backing field with no checks or conversion, so whatever a caller assigns is
' exactly what AddNew passes on.
Option Strict Off
Option Explicit On 
Public Class GRAnomaliesBook

#Region "Table-row properties"
    ''' <summary>
    ''' Every property here has the same shape: the getter returns its mvar field and the setter
    ''' replaces it without validation, so zero, negative or out-of-order values reach AddNew
    ''' unchanged.
    ''' </summary>
    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCompanyCode = value
        End Set
    End Property

    Public Property CashDeskModelCode() As GBasic.GBString
        Get
            CashDeskModelCode = mvarCashDeskModelCode
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCashDeskModelCode = value
        End Set
    End Property

    Public Property CashDeskCode() As GBasic.GBString
        Get
            CashDeskCode = mvarCashDeskCode
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCashDeskCode = value
        End Set
    End Property

    Public Property UserCode() As GBasic.GBString
        Get
            UserCode = mvarUserCode
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarUserCode = value
        End Set
    End Property

    Public Property PositionNumber() As Integer
        Get
            PositionNumber = mvarPositionNumber
        End Get
        Set(ByVal value As Integer)
            mvarPositionNumber = value
        End Set
    End Property

    Public Property TransactionCode() As Integer
        Get
            TransactionCode = mvarTransactionCode
        End Get
        Set(ByVal value As Integer)
            mvarTransactionCode = value
        End Set
    End Property

    ''' <summary>
    ''' SOperation_InternalRef is typed Double, while ErrorInternalRef is Integer, so only this
    ''' reference accepts fractional values; New starts it at 0.
    ''' </summary>
    Public Property SOperation_InternalRef() As Double
        Get
            SOperation_InternalRef = mvarSOperation_InternalRef
        End Get
        Set(ByVal value As Double)
            mvarSOperation_InternalRef = value
        End Set
    End Property

    ''' <summary>
    ''' TicketQuantity and RealNumberOfPrinted are Short, so any value assigned to them must fit the
    ''' range -32768 to 32767.
    ''' </summary>
    Public Property TicketQuantity() As Short
        Get
            TicketQuantity = mvarTicketQuantity
        End Get
        Set(ByVal value As Short)
            mvarTicketQuantity = value
        End Set
    End Property

    Public Property TicketNumber() As Integer
        Get
            TicketNumber = mvarTicketNumber
        End Get
        Set(ByVal value As Integer)
            mvarTicketNumber = value
        End Set
    End Property

    Public Property NumFirstTicket() As Integer
        Get
            NumFirstTicket = mvarNumFirstTicket
        End Get
        Set(ByVal value As Integer)
            mvarNumFirstTicket = value
        End Set
    End Property

    Public Property RealNumberOfPrinted() As Short
        Get
            RealNumberOfPrinted = mvarRealNumberOfPrinted
        End Get
        Set(ByVal value As Short)
            mvarRealNumberOfPrinted = value
        End Set
    End Property

    Public Property ErrorInternalRef() As Integer
        Get
            ErrorInternalRef = mvarErrorInternalRef
        End Get
        Set(ByVal value As Integer)
            mvarErrorInternalRef = value
        End Set
    End Property

    ''' <summary>
    ''' ErrorDate starts from a date-and-time null set by SetDateTimeNull in New, while the period
    ''' start and end dates start from SetDateNull, so the two kinds of date begin from different
    ''' null states.
    ''' </summary>
    Public Property ErrorDate() As GBasic.GBDate
        Get
            ErrorDate = mvarErrorDate
        End Get
        Set(ByVal value As GBasic.GBDate)
            mvarErrorDate = value
        End Set
    End Property

    Public Property ErrorCode() As Integer
        Get
            ErrorCode = mvarErrorCode
        End Get
        Set(ByVal value As Integer)
            mvarErrorCode = value
        End Set
    End Property

    Public Property ErrorLabel() As GBasic.GBString
        Get
            ErrorLabel = mvarErrorLabel
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarErrorLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Col1 to Col6 are six general text columns with no fixed meaning in this class; each starts
    ''' empty and holds whatever text the caller puts in.
    ''' </summary>
    Public Property Col1() As GBasic.GBString
        Get
            Col1 = mvarCol1
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCol1 = value
        End Set
    End Property

    Public Property Col2() As GBasic.GBString
        Get
            Col2 = mvarCol2
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCol2 = value
        End Set
    End Property

    Public Property Col3() As GBasic.GBString
        Get
            Col3 = mvarCol3
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCol3 = value
        End Set
    End Property

    Public Property Col4() As GBasic.GBString
        Get
            Col4 = mvarCol4
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCol4 = value
        End Set
    End Property

    Public Property Col5() As GBasic.GBString
        Get
            Col5 = mvarCol5
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCol5 = value
        End Set
    End Property

    Public Property Col6() As GBasic.GBString
        Get
            Col6 = mvarCol6
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarCol6 = value
        End Set
    End Property

    ''' <summary>
    ''' PeriodLabel, PeriodStartDate and PeriodEndDate describe the reporting period attached to the
    ''' row; New leaves the label empty and both dates null, and nothing here checks that the start
    ''' comes before the end.
    ''' </summary>
    Public Property PeriodLabel() As GBasic.GBString
        Get
            PeriodLabel = mvarPeriodLabel
        End Get
        Set(ByVal value As GBasic.GBString)
            mvarPeriodLabel = value
        End Set
    End Property

    Public Property PeriodStartDate() As GBasic.GBDate
        Get
            PeriodStartDate = mvarPeriodStartDate
        End Get
        Set(ByVal value As GBasic.GBDate)
            mvarPeriodStartDate = value
        End Set
    End Property

    Public Property PeriodEndDate() As GBasic.GBDate
        Get
            PeriodEndDate = mvarPeriodEndDate
        End Get
        Set(ByVal value As GBasic.GBDate)
            mvarPeriodEndDate = value
        End Set
    End Property

#End Region

#Region "Table-row values"
    ''' <summary>
    ''' Each GBString and GBDate field is created with New at its declaration, so the constructor
    ''' can set its Value or call its null method without allocating it first.
    ''' </summary>
    Private mvarCompanyCode As New GBasic.GBString 'local copy
    Private mvarCashDeskModelCode As New GBasic.GBString 'local copy
    Private mvarCashDeskCode As New GBasic.GBString 'local copy
    Private mvarUserCode As New GBasic.GBString 'local copy
    Private mvarPositionNumber As Integer 'local copy
    Private mvarTransactionCode As Integer 'local copy
    Private mvarSOperation_InternalRef As Double 'local copy
    Private mvarTicketQuantity As Short 'local copy
    Private mvarTicketNumber As Integer 'local copy
    Private mvarNumFirstTicket As Integer 'local copy
    Private mvarRealNumberOfPrinted As Short 'local copy
    Private mvarErrorInternalRef As Integer 'local copy
    Private mvarErrorDate As New GBasic.GBDate 'local copy
    Private mvarErrorCode As Integer 'local copy
    Private mvarErrorLabel As New GBasic.GBString 'local copy
    Private mvarCol1 As New GBasic.GBString 'local copy
    Private mvarCol2 As New GBasic.GBString 'local copy
    Private mvarCol3 As New GBasic.GBString 'local copy
    Private mvarCol4 As New GBasic.GBString 'local copy
    Private mvarCol5 As New GBasic.GBString 'local copy
    Private mvarCol6 As New GBasic.GBString 'local copy
    Private mvarPeriodStartDate As New GBasic.GBDate 'local copy
    Private mvarPeriodEndDate As New GBasic.GBDate 'local copy
    Private mvarPeriodLabel As New GBasic.GBString 'local copy
#End Region

    ''' <summary>
    ''' Hands this row to GGlobal.MRAnomaliesBook.AddNewGRAnomaliesBook and returns that call's
    ''' Boolean unchanged; GCommit is ByRef, so the callee can change the caller's variable.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRAnomaliesBook.AddNewGRAnomaliesBook(Me, GCommit)
    End Function

    ''' <summary>
    ''' Gives every field a defined starting value, so a row saved without setting some properties
    ''' still carries empty text, zero numbers and null dates rather than leftover values.
    ''' </summary>
    Public Sub New()
        mvarCompanyCode.Value = String.Empty
        mvarCashDeskModelCode.Value = String.Empty
        mvarCashDeskCode.Value = String.Empty
        mvarUserCode.Value = String.Empty
        mvarPositionNumber = 0
        mvarTransactionCode = 0
        mvarSOperation_InternalRef = 0
        mvarTicketQuantity = 0
        mvarTicketNumber = 0
        mvarNumFirstTicket = 0
        mvarRealNumberOfPrinted = 0
        mvarErrorInternalRef = 0
        mvarErrorDate.SetDateTimeNull()
        mvarErrorCode = 0
        mvarErrorLabel.Value = String.Empty
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarCol6.Value = String.Empty
        mvarPeriodStartDate.SetDateNull()
        mvarPeriodEndDate.SetDateNull()
        mvarPeriodLabel.Value = String.Empty
    End Sub
End Class
