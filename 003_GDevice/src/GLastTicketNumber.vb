''' <summary>
''' Holds a company code, a cash-desk code and a ticket number as three GBasic-typed properties.
''' Their backing fields start as new instances, so a getter returns an object even before any
''' setter runs, and each setter stores exactly what it is given, Nothing included.
''' </summary>
Public Class GLastTicketNumber
    Private mvarCompanyCode As New GBasic.GBString
    Private mvarCashDeskCode As New GBasic.GBString
    Private mvarTicketNumber As New GBasic.GBLong

    Public Property CompanyCode() As GBasic.GBString
        Get
            CompanyCode = mvarCompanyCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCompanyCode = Value
        End Set
    End Property

    Public Property CashDeskCode() As GBasic.GBString
        Get
            CashDeskCode = mvarCashDeskCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCashDeskCode = Value
        End Set
    End Property

    Public Property TicketNumber() As GBasic.GBLong
        Get
            TicketNumber = mvarTicketNumber
        End Get
        Set(ByVal Value As GBasic.GBLong)
            mvarTicketNumber = Value
        End Set
    End Property

End Class
