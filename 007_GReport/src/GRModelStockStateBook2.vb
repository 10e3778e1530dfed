' Carries the same fields as GRModelStockStateBook (a code, a paper code and label, four Integer
' quantities, a GBDouble stock value and a currency code), but its AddNew sends the record to
' MRModelStockStateBook2 instead. New creates the five wrappers and nothing else, so the
' quantities begin at 0 and the text wrappers are left as freshly constructed.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GReport.GGlobal

Public Class GRModelStockStateBook2

    Private mvarCode As GBString
    Private mvarPaperCode As GBString
    Private mvarPaperLabel As GBString
    Private mvarQuantityTotal As Integer
    Private mvarQuantityUsed As Integer
    Private mvarQuantitySend As Integer
    Private mvarQuantityUnused As Integer
    Private mvarStockValue As GBDouble
    Private mvarCurrencyCode As GBString

    Public Property PaperCode() As GBString
        Get
            PaperCode = mvarPaperCode
        End Get
        Set(ByVal Value As GBString)
            mvarPaperCode = Value
        End Set
    End Property

    Public Property code() As GBString
        Get
            code = mvarCode
        End Get
        Set(ByVal Value As GBString)
            mvarCode = Value
        End Set
    End Property

    Public Property CurrencyCode() As GBString
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As GBString)
            mvarCurrencyCode = Value
        End Set
    End Property

    Public Property PaperLabel() As GBString
        Get
            PaperLabel = mvarPaperLabel
        End Get
        Set(ByVal Value As GBString)
            mvarPaperLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' QuantityTotal, QuantityUsed, QuantitySend and QuantityUnused have independent setters. No
    ''' sum or range check links them, and negative values are accepted.
    ''' </summary>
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

    ''' <summary>
    ''' Writes only the inner Value into the GBDouble allocated in New and keeps that object in the
    ''' field, whereas every other setter stores the object it receives.
    ''' </summary>
    Public Property StockValue() As GBDouble
        Get
            StockValue = mvarStockValue
        End Get
        Set(ByVal Value As GBDouble)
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

    Public Property QuantityUsed() As Integer
        Get
            QuantityUsed = mvarQuantityUsed
        End Get
        Set(ByVal Value As Integer)
            mvarQuantityUsed = Value
        End Set
    End Property

    ''' <summary>
    ''' The called routine lives in MRModelStockStateBook2, although its name matches the one
    ''' GRModelStockStateBook uses; the result and GCommit pass straight through.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = MRModelStockStateBook2.AddNewGRModelStockStateBook(Me, GCommit)
    End Function

    Sub New()
        MyBase.New()
        mvarCode = New GBString
        mvarPaperCode = New GBString
        mvarPaperLabel = New GBString
        mvarStockValue = New GBDouble
        mvarCurrencyCode = New GBString
    End Sub

    ''' <summary>
    ''' Clears the five object fields; the Integer quantities stay as they are.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarCode = Nothing
        mvarPaperCode = Nothing
        mvarPaperLabel = Nothing
        mvarCurrencyCode = Nothing
        mvarStockValue = Nothing
    End Sub
End Class
