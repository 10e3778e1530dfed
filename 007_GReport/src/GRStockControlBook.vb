' Holds one stock-control row per paper for a report: paper code and label, used, printed and NPr
' quantities, a start and end number, and four text columns. There is no constructor of its own,
' so fields start with whatever their declarations give them: new wrapper objects whose Value is
' left at the wrapper's own default, and Integers at 0. Callers fill the properties and then call
' AddNew, which passes the object to GGlobal.MRStockControlBook.
Imports GBasic

Public Class GRStockControlBook
    
    ''' <summary>
    ''' With no initializer in this class, these wrappers are never given an explicit empty Value,
    ''' unlike the strings in the sale and term books.
    ''' </summary>
    Private mvarPaperCode As New GBString
    Private mvarPaperLabel As New GBString
    ''' <summary>
    ''' The three quantities are stored independently. For example, QuantityUsed 10 and
    ''' QuantityPrinted 8 leave QuantityNPr unchanged, because no difference is computed.
    ''' </summary>
    Private mvarQuantityUsed As Integer
    Private mvarQuantityPrinted As Integer
    Private mvarQuantityNPr As Integer
    ''' <summary>
    ''' StartNum and EndNum are not checked against each other or against any quantity, so a range
    ''' such as 50 to 20 is stored as given.
    ''' </summary>
    Private mvarStartNum As Integer
    Private mvarEndNum As Integer
    ''' <summary>
    ''' Generic text columns whose meaning is set by the caller and the report; each one is only
    ''' stored and returned.
    ''' </summary>
    Private mvarCol1 As New GBString
    Private mvarCol2 As New GBString
    Private mvarCol3 As New GBString
    Private mvarCol4 As New GBString
    Private mvarCol5 As New GBString

    public Property PaperCode() as GBasic.GBString
        Get
            PaperCode = mvarPaperCode
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarPaperCode = Value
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
    public Property QuantityUsed() as Integer
        Get
            QuantityUsed = mvarQuantityUsed
        End Get
        Set(ByVal Value As Integer)
            mvarQuantityUsed = Value
        End Set
    End Property

    Public Property QuantityPrinted() As Integer
        Get
            QuantityPrinted = mvarQuantityPrinted
        End Get
        Set(ByVal Value As Integer)
            mvarQuantityPrinted = Value
        End Set
    End Property

    public Property QuantityNPr() as Integer
        Get
            QuantityNPr = mvarQuantityNPr
        End Get
        Set(ByVal Value As Integer)
            mvarQuantityNPr = Value
        End Set
    End Property
    public Property StartNum() as Integer
        Get
            StartNum = mvarStartNum
        End Get
        Set(ByVal Value As Integer)
            mvarStartNum = Value
        End Set
    End Property
    public Property EndNum() as Integer
        Get
            EndNum = mvarEndNum
        End Get
        Set(ByVal Value As Integer)
            mvarEndNum = Value
        End Set
    End Property
    public Property Col1() as GBasic.GBString
        Get
            Col1 = mvarCol1
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCol1 = Value
        End Set
    End Property
 public Property Col2() as GBasic.GBString
        Get
            Col2 = mvarCol2
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCol2 = Value
        End Set
 End Property
 public Property Col3() as GBasic.GBString
        Get
            Col3 = mvarCol3
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCol3 = Value
        End Set
 End Property
 public Property Col4() as GBasic.GBString
        Get
            Col4 = mvarCol4
        End Get
        Set(ByVal Value As GBasic.GBString)
            mvarCol4 = Value
        End Set
 End Property

#Region "CRUD Methods"
    ''' <summary>
    ''' GCommit must be supplied and is passed ByRef to AddNewGRStockControlBook, whose Boolean
    ''' result is returned unchanged.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = GGlobal.MRStockControlBook.AddNewGRStockControlBook(Me, GCommit)
    End Function
#End Region

    Private Sub Class_Terminate_Renamed()
        mvarPaperCode = Nothing
        mvarPaperLabel = Nothing
        mvarCol1 = Nothing
        mvarCol2 = Nothing
        mvarCol3 = Nothing
        mvarCol4 = Nothing
        mvarCol5 = Nothing
    End Sub

End Class
