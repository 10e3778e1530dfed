' Holds one row of report data as a plain record: a ticket and label, a quantity, price and amount
' in two currency forms, a ticket count, a price group, a company code, six free text columns and
' a reporting period with start, end and label. Callers fill the properties, then call AddNew,
' which passes the whole object to GGlobal.MRCancelBook.AddNewGRCancelBook and returns that call's
' Boolean result. The constructor gives most fields blank or zero starting values, and the
' finalizer sets the wrapped fields to Nothing when the instance is collected. No property checks
' or converts its input, so each stores exactly what the caller assigns.
Imports GBasic

'--------------------> GRCancelBook
Public Class GRCancelBook

	''' <summary>
	''' Most values are GBasic wrappers created with As New, so each one already exists when the
	''' constructor body runs, and Class_Initialize_Renamed can set its Value directly.
	''' </summary>
	Private mvarCompanyCode As New GBString
    Private mvarTicket As New GBString
    Private mvarLabel As New GBString
    ''' <summary>
    ''' Quantity and NumTicket are plain Integers rather than wrappers, so they start at 0 and have
    ''' nothing to release in Class_Terminate_Renamed.
    ''' </summary>
    Private mvarQuantity As Integer
    Private mvarPrice As New GBDouble
    Private mvarEuroPrice As New GBDouble
    Private mvarAmount As New GBDouble
    Private mvarEuroAmount As New GBDouble
    Private mvarNumTicket As Integer
    Private mvarPriceGroup As New GBString

    Private mvarCol1 As New GBString
    Private mvarCol2 As New GBString
    Private mvarCol3 As New GBString
    Private mvarCol4 As New GBString
    Private mvarCol5 As New GBString
    Private mvarCol6 As New GBString
    Private mvarPeriodStartDate As New GBDate
    Private mvarPeriodEndDate As New GBDate
    Private mvarPeriodLabel As New GBString

    ''' <summary>
    ''' Set replaces the whole GBString object held in the field rather than changing the Value of
    ''' the one already there.
    ''' </summary>
    Public Property PriceGroup() As GBString
        Get
            PriceGroup = mvarPriceGroup
        End Get
        Set(ByVal Value As GBString)
            mvarPriceGroup = Value
        End Set
    End Property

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
	Public Property Ticket() As GBString
		Get
			Ticket = mvarTicket
		End Get
		Set(ByVal Value As GBString)
			mvarTicket = Value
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
	Public Property Quantity() As Integer
		Get
			Quantity = mvarQuantity
		End Get
		Set(ByVal Value As Integer)
			mvarQuantity = Value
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
	Public Property euroAmount() As GBDouble
		Get
			euroAmount = mvarEuroAmount
		End Get
		Set(ByVal Value As GBDouble)
			mvarEuroAmount = Value
		End Set
	End Property
	Public Property Price() As GBDouble
		Get
			Price = mvarPrice
		End Get
		Set(ByVal Value As GBDouble)
			mvarPrice = Value
		End Set
	End Property
    Public Property EuroPrice() As GBDouble
        Get
            EuroPrice = mvarEuroPrice
        End Get
        Set(ByVal Value As GBDouble)
            mvarEuroPrice = Value
        End Set
    End Property
    Public Property NumTicket() As Integer
        Get
            NumTicket = mvarNumTicket
        End Get
        Set(ByVal value As Integer)
            mvarNumTicket = value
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
	''' Passes this instance and the GCommit flag to GGlobal.MRCancelBook.AddNewGRCancelBook and
	''' returns its Boolean unchanged; GCommit is declared ByRef and forwarded as is.
	''' </summary>
	Function AddNew(ByRef GCommit As Boolean) As Boolean
		AddNew = GGlobal.MRCancelBook.AddNewGRCancelBook(Me, GCommit)
	End Function

    ''' <summary>
    ''' Blanks the text fields and zeroes the numbers; CompanyCode and the three period fields are
    ''' not set here and keep whatever their As New construction gives them.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarCol1.Value = String.Empty
        mvarCol2.Value = String.Empty
        mvarCol3.Value = String.Empty
        mvarCol4.Value = String.Empty
        mvarCol5.Value = String.Empty
        mvarCol6.Value = String.Empty
        mvarTicket.Value = String.Empty
        mvarLabel.Value = String.Empty
        mvarQuantity = 0
        mvarPrice.Value = 0
        mvarEuroPrice.Value = 0
        mvarEuroAmount.Value = 0
        mvarAmount.Value = 0
        mvarEuroAmount.Value = 0
        mvarNumTicket = 0
        mvarPriceGroup.Value = String.Empty
    End Sub
	''' <summary>
	''' MyBase.New runs first, then the As New field initializers, then Class_Initialize_Renamed, so
	''' every wrapped field exists before its Value is assigned.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
    ''' <summary>
    ''' Sets each wrapped field to Nothing; the two Integer fields need no clearing.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCol1 = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
        mvarCol6 = Nothing
        mvarTicket = Nothing
        mvarLabel = Nothing
        mvarAmount = Nothing
        mvarEuroAmount = Nothing
        mvarPrice = Nothing
        mvarEuroPrice = Nothing
        mvarPriceGroup = Nothing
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
