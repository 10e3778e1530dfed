' Empties the StockStateBook table and refills it one GRStockStateBook object at a time, each as a
' literal INSERT run on the shared GGlobal.MDB connection. Failures come back as False, with the
' class and method name set in the shared GB.Error record.
Imports GTools.Math
Imports DAO
Imports GTools.Database
Imports GDeclaration

Public Class GMRStockStateBook

    ''' <summary>
    ''' A single DELETE with no filter removes every row of StockStateBook.
    ''' </summary>
    Public Function DeleteAllGRStockStateBook(ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String
        Dim myReturn As Boolean

        mySQLQuery = "DELETE FROM StockStateBook"

        myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRStockStateBook"
            GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRStockStateBook"
        End If
        Return myReturn
    End Function

    ''' <summary>
    ''' The eight columns are matched by position. The four stock quantities are written by CStr as
    ''' bare numbers; the paper code and label, currency code and stock value are written through
    ''' VBtoSQL.
    ''' </summary>
    Public Function AddNewGRStockStateBook(ByVal RStockStateBook As GRStockStateBook, ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String

        mySQLQuery = "INSERT INTO StockStateBook ("
        mySQLQuery = mySQLQuery & "PaperCode,PaperLabel,QuantityTotal,QuantityUsed,QuantitySend,QuantityUnused,CurrencyCode,StockValue)"

        mySQLQuery = mySQLQuery & " VALUES (" & RStockStateBook.PaperCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RStockStateBook.PaperLabel.VBtoSQL
        mySQLQuery = mySQLQuery & "," & CStr(RStockStateBook.QuantityTotal)
        mySQLQuery = mySQLQuery & "," & CStr(RStockStateBook.QuantityUsed)
        mySQLQuery = mySQLQuery & "," & CStr(RStockStateBook.QuantitySend)
        mySQLQuery = mySQLQuery & "," & CStr(RStockStateBook.QuantityUnused)
        mySQLQuery = mySQLQuery & "," & RStockStateBook.CurrencyCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RStockStateBook.StockValue.VBtoSQL
        mySQLQuery = mySQLQuery & ")"

        Dim SQLResult As Boolean
        SQLResult = GGlobal.MDB.ExecuteQuery(mySQLQuery)

        If Not SQLResult Then
            GBasicGBGlobal_definst.GB.Error.Class = "GRStockStateBook"
            GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRStockStateBook"
            ' Info is cleared so that a stale detail from an earlier failure is not shown for this
            ' insert.
            GBasicGBGlobal_definst.GB.Error.Info = String.Empty
        End If
        Return SQLResult
    End Function

End Class
