' Holds one row of stock held at a desk for a report: a code, paper code and label, input date,
' quantity, unprinted quantity, start and end number, and a remark. There is no constructor of its
' own, so wrapper fields start as new objects with their default Value, and Integers start at 0.
' Callers fill the properties and then call AddNew, which passes the object to
' GGlobal.MRModelStockStateBook rather than to a holder named after this class.
Imports GBasic

Public Class GRStockOnDeskBook
    Private mvarCode As New GBString
    Private mvarPaperCode As New GBString
    Private mvarPaperLabel As New GBString
    ''' <summary>
    ''' No initializer sets this date, so it holds the GBDate default until assigned, not the
    ''' current time as in the term and start books.
    ''' </summary>
    Private mvarInputDate As New GBDate
    Private mvarQuantity As Integer
    ''' <summary>
    ''' Quantity and QuantityUnprinted are independent. For example, Quantity 100 and
    ''' QuantityUnprinted 40 imply nothing about the printed count here.
    ''' </summary>
    Private mvarQuantityUnprinted As Integer
    ''' <summary>
    ''' The number range is stored as given, and nothing checks that StartNum is not above EndNum.
    ''' </summary>
    Private mvarStartNum As Integer
    Private mvarEndNum As Integer
    Private mvarRemark As New GBString

    public Property PaperCode() as GBasic.GBString
        Get
            PaperCode = mvarPaperCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarPaperCode = Value
        End Set
    End Property

    Public Property code() As GBasic.GBString
        Get
            code = mvarCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCode = Value
        End Set
    End Property

    public Property InputDate() as GBasic.GBDate
        Get
            InputDate = mvarInputDate
        End Get
        Set(ByVal Value As GBasic.GBDate)
            mvarInputDate = Value
        End Set
    End Property


    Public Property PaperLabel() As GBasic.GBString
        Get
            PaperLabel = mvarPaperLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarPaperLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared without parentheses, which VB treats the same as an empty parameter list.
    ''' </summary>
    public Property QuantityUnprinted  as Integer
        Get
            QuantityUnprinted  = mvarQuantityUnprinted 
        End Get
        Set(ByVal Value As Integer)
            mvarQuantityUnprinted  = Value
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

    Public Property StartNum() As Integer
        Get
            StartNum = mvarStartNum
        End Get
        Set(ByVal Value As Integer)
            mvarStartNum = Value
        End Set
    End Property

    Public Property EndNum() As Integer
        Get
            EndNum = mvarEndNum
        End Get
        Set(ByVal Value As Integer)
            mvarEndNum = Value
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

#Region "CRUD Methods"
    ''' <summary>
    ''' GCommit must be supplied and is passed ByRef; the result is the Boolean returned by
    ''' AddNewGRStockOnDeskBook.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRModelStockStateBook.AddNewGRStockOnDeskBook(Me, GCommit)
    End Function
#End Region

    Private Sub Class_Terminate_Renamed()
        mvarCode = Nothing
        mvarPaperCode = Nothing
        mvarPaperLabel = Nothing
        mvarInputDate = Nothing
        mvarRemark = Nothing
    End Sub

End Class
