' Holds one stock-state row per paper for a report: paper code and label, total, used, sent and
' unused quantities, a stock value and a currency code. There is no constructor of its own, so
' fields start from their declarations. Callers fill the properties and then call AddNew, which
' passes the object to GGlobal.MRStockStateBook.
Imports GBasic

Public Class GRStockStateBook

    Private mvarPaperCode As New GBString
    Private mvarPaperLabel As New GBString
    ''' <summary>
    ''' The four quantities are stored independently. For example, a total of 100 with 30 used and
    ''' 10 sent does not set QuantityUnused to 60; it keeps whatever was assigned.
    ''' </summary>
    Private mvarQuantityTotal As Integer
    Private mvarQuantityUsed As Integer
    Private mvarQuantitySend As Integer
    Private mvarQuantityUnused As Integer
    ''' <summary>
    ''' StockValue carries no currency of its own; CurrencyCode is a separate field that the caller
    ''' must set to match.
    ''' </summary>
    Private mvarStockValue As New GBDouble
    Private mvarCurrencyCode As New GBString

    public Property PaperCode() as GBasic.GBString
        Get
            PaperCode = mvarPaperCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarPaperCode = Value
        End Set
    End Property

    public Property CurrencyCode() as GBasic.GBString
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCurrencyCode = Value
        End Set
    End Property
    public Property PaperLabel() as GBasic.GBString
        Get
            PaperLabel = mvarPaperLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarPaperLabel = Value
        End Set
    End Property

    Public Property QuantityUnused() As Integer
        Get
            QuantityUnused = mvarQuantityUnused
        End Get
        Set(ByVal Value As Integer)
            mvarQuantityUnused = Value
        End Set
    End Property

    Public Property QuantityTotal() As Integer
        Get
            QuantityTotal = mvarQuantityTotal
        End Get
        Set(ByVal Value As Integer)
            mvarQuantityTotal = Value
        End Set
    End Property

    Public Property StockValue() As GBasic.GBDouble
        Get
            StockValue = mvarStockValue
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            ' Unlike the other setters, this one copies only the number into the field's existing
            ' GBDouble instead of storing the argument. The field object made at declaration is
            ' therefore kept, and the argument must not be Nothing because its Value is read.
            mvarStockValue.Value = Value.Value
        End Set
    End Property

    Public Property QuantitySend() As Integer
        Get
            QuantitySend = mvarQuantitySend
        End Get
        Set(ByVal Value As Integer)
            mvarQuantitySend = Value
        End Set
    End Property


    public Property QuantityUsed() as Integer
        Get
            QuantityUsed = mvarQuantityUsed
        End Get
        Set(ByVal Value As Integer)
            mvarQuantityUsed = Value
        End Set
    End Property

#Region "CRUD Methods"
    ''' <summary>
    ''' GCommit must be supplied and is passed ByRef; the result is the Boolean returned by
    ''' AddNewGRStockStateBook.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRStockStateBook.AddNewGRStockStateBook(Me, GCommit)
    End Function
#End Region

    Private Sub Class_Terminate_Renamed()
        mvarPaperCode = Nothing
        mvarPaperLabel = Nothing
        mvarCurrencyCode = Nothing
        mvarStockValue = Nothing
    End Sub

End Class
