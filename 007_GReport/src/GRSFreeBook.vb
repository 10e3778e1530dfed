' Holds one row of a free-ticket book report: company, ticket, a price group with its label, a
' ticket number, a label, an info quantity and text, and two label/value pairs of extra
' information. All twelve text fields are wrappers built in New, then blanked by
' Class_Initialize_Renamed, which also sets the two Integers to zero. AddNew passes the record to
' GGlobal.MRSFreeBook to be stored.
Option Strict Off
Option Explicit On

Public Class GRSFreeBook
    Private mvarCompanyCode As GBasic.GBString
    Private mvarCompanyName As GBasic.GBString
    Private mvarTicket As GBasic.GBString
    Private mvarPriceGroupCode As GBasic.GBString
    Private mvarPriceGroupLabel As GBasic.GBString
    ''' <summary>
    ''' NumTicket and InfoQte are plain Integers, so they have no Value member and start at zero.
    ''' </summary>
    Private mvarNumTicket As Integer
    Private mvarLabel As GBasic.GBString
    Private mvarInfoQte As Integer
    ''' <summary>
    ''' Info and InfoLabel form one text pair, and Info1Label/Info1Value and Info2Label/Info2Value
    ''' form two more. Nothing here checks that a value is filled when its label is, so a blank
    ''' label with a set value is stored as given.
    ''' </summary>
    Private mvarInfo As GBasic.GBString
    Private mvarInfoLabel As GBasic.GBString
    Private mvarInfo1Label As GBasic.GBString
    ''' <summary>
    ''' The info values are GBString, so a numeric value must be turned into text by the caller
    ''' before it is stored here.
    ''' </summary>
    Private mvarInfo1Value As GBasic.GBString
    Private mvarInfo2Label As GBasic.GBString
    Private mvarInfo2Value As GBasic.GBString

    ''' <summary>
    ''' These are plain pass-through properties. Setters take any wrapper, Nothing included, and the
    ''' reset code is not run again afterwards.
    ''' </summary>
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

    Public Property Ticket() As GBasic.GBString
        Get

            Ticket = mvarTicket
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarTicket = Value
        End Set
    End Property

    Public Property PriceGroupCode() As GBasic.GBString
        Get

            PriceGroupCode = mvarPriceGroupCode
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarPriceGroupCode = Value
        End Set
    End Property 'PriceGroupCode

    Public Property PriceGroupLabel() As GBasic.GBString
        Get

            PriceGroupLabel = mvarPriceGroupLabel
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarPriceGroupLabel = Value
        End Set
    End Property 'PriceGroupLabel

    Public Property NumTicket() As Integer
        Get

            NumTicket = mvarNumTicket
        End Get
        Set(ByVal Value As Integer)

            mvarNumTicket = Value
        End Set
    End Property

    Public Property Label() As GBasic.GBString
        Get

            Label = mvarLabel
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarLabel = Value
        End Set
    End Property 'Label

    ''' <summary>
    ''' InfoQte is independent of Info and the numbered values; setting one does not change the
    ''' others.
    ''' </summary>
    Public Property InfoQte() As Integer
        Get

            InfoQte = mvarInfoQte
        End Get
        Set(ByVal Value As Integer)

            mvarInfoQte = Value
        End Set
    End Property
    Public Property Info() As GBasic.GBString
        Get

            Info = mvarInfo
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarInfo = Value
        End Set
    End Property 'Info

    Public Property InfoLabel() As GBasic.GBString
        Get

            InfoLabel = mvarInfoLabel
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarInfoLabel = Value
        End Set
    End Property 'InfoLabel

    Public Property Info1Label() As GBasic.GBString
        Get

            Info1Label = mvarInfo1Label
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarInfo1Label = Value
        End Set
    End Property 'Info1Label

    Public Property Info1Value() As GBasic.GBString
        Get

            Info1Value = mvarInfo1Value
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarInfo1Value = Value
        End Set
    End Property 'Info1Value

    Public Property Info2Label() As GBasic.GBString
        Get

            Info2Label = mvarInfo2Label
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarInfo2Label = Value
        End Set
    End Property 'Info2Label

    Public Property Info2Value() As GBasic.GBString
        Get

            Info2Value = mvarInfo2Value
        End Get
        Set(ByVal Value As GBasic.GBString)

            mvarInfo2Value = Value
        End Set
    End Property 'Info2Value

    ''' <summary>
    ''' Sends Me with the caller's GCommit to the module and returns its Boolean. This method has no
    ''' failure path of its own.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean

        AddNew = GGlobal.MRSFreeBook.AddNewGRSFreeBook(Me, GCommit)

    End Function
    ''' <summary>
    ''' Called only from New, after the twelve wrappers have been created, because it writes into
    ''' each one's Value.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        mvarCompanyCode.Value = String.Empty
        mvarCompanyName.Value = String.Empty
        mvarTicket.Value = String.Empty
        mvarPriceGroupCode.Value = String.Empty
        mvarPriceGroupLabel.Value = String.Empty
        mvarNumTicket = 0
        mvarLabel.Value = String.Empty
        mvarInfoQte = 0
        mvarInfo.Value = String.Empty
        mvarInfoLabel.Value = String.Empty
        mvarInfo1Label.Value = String.Empty
        mvarInfo1Value.Value = String.Empty
        mvarInfo2Label.Value = String.Empty
        mvarInfo2Value.Value = String.Empty

    End Sub
    Public Sub New()

        MyBase.New()
        mvarCompanyCode = New GBasic.GBString
        mvarCompanyName = New GBasic.GBString
        mvarTicket = New GBasic.GBString
        mvarPriceGroupCode = New GBasic.GBString
        mvarPriceGroupLabel = New GBasic.GBString
        mvarLabel = New GBasic.GBString
        mvarInfo = New GBasic.GBString
        mvarInfoLabel = New GBasic.GBString
        mvarInfo1Label = New GBasic.GBString
        mvarInfo1Value = New GBasic.GBString
        mvarInfo2Label = New GBasic.GBString
        mvarInfo2Value = New GBasic.GBString
        ' Must run after every New above.
        Class_Initialize_Renamed()

    End Sub
    ''' <summary>
    ''' Run by Finalize; it releases the twelve wrapper references and leaves the Integers as they
    ''' are.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCompanyCode = Nothing
        mvarCompanyName = Nothing
        mvarTicket = Nothing
        mvarPriceGroupCode = Nothing
        mvarPriceGroupLabel = Nothing
        mvarLabel = Nothing
        mvarInfo = Nothing
        mvarInfoLabel = Nothing
        mvarInfo1Label = Nothing
        mvarInfo1Value = Nothing
        mvarInfo2Label = Nothing
        mvarInfo2Value = Nothing

    End Sub

    ''' <summary>
    ''' Clears the fields first and calls the base finaliser last, whenever the garbage collector
    ''' finalises the object.
    ''' </summary>
    Protected Overrides Sub Finalize()

        Class_Terminate_Renamed()
        MyBase.Finalize()

    End Sub 'Finalize
End Class
