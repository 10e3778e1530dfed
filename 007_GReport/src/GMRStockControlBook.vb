' Empties the StockControlBook table and fills it from GRStockControlBook objects, one literal
' INSERT per object, through the shared GGlobal.MDB connection. Both methods return the query's
' success flag. On failure they leave the class and method name in the shared GB.Error record
' instead of raising.
Imports GTools.Math
Imports DAO
Imports GTools.Database
Imports GDeclaration

Public Class GMRStockControlBook

    ''' <summary>
    ''' Clears the whole table with one DELETE and no filter, so rows from an earlier run are gone
    ''' before new ones are added.
    ''' </summary>
    Public Function DeleteAllGRStockControlBook(ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String
        Dim myReturn As Boolean

        mySQLQuery = "DELETE FROM StockControlBook"

        myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRStockControlBook"
            GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRStockControlBook"
        End If
        Return myReturn
    End Function

    ''' <summary>
    ''' The eleven columns are filled by position. The QuantityNPr member goes into the column named
    ''' NPrQty.
    ''' </summary>
    Public Function AddNewGRStockControlBook(ByVal RStockControlBook As GRStockControlBook, ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String

        mySQLQuery = "INSERT INTO StockControlBook ("
        mySQLQuery = mySQLQuery & "PaperCode,PaperLabel,QuantityUsed,QuantityPrinted,NPrQty,"
        mySQLQuery = mySQLQuery & "StartNum, EndNum, Col1, Col2, Col3, Col4)"

        mySQLQuery = mySQLQuery & " VALUES (" & RStockControlBook.PaperCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RStockControlBook.PaperLabel.VBtoSQL
        ' The quantities and the StartNum and EndNum values are written by CStr as bare numbers.
        ' The paper fields and the Col fields get their literals from VBtoSQL.
        mySQLQuery = mySQLQuery & "," & CStr(RStockControlBook.QuantityUsed)
        mySQLQuery = mySQLQuery & "," & CStr(RStockControlBook.QuantityPrinted)
        mySQLQuery = mySQLQuery & "," & CStr(RStockControlBook.QuantityNPr)

        mySQLQuery = mySQLQuery & "," & CStr(RStockControlBook.StartNum)
        mySQLQuery = mySQLQuery & "," & CStr(RStockControlBook.EndNum)
        mySQLQuery = mySQLQuery & "," & RStockControlBook.Col1.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RStockControlBook.Col2.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RStockControlBook.Col3.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RStockControlBook.Col4.VBtoSQL
        mySQLQuery = mySQLQuery & ")"

        Dim SQLResult As Boolean
        SQLResult = GGlobal.MDB.ExecuteQuery(mySQLQuery)

        If Not SQLResult Then
            GBasicGBGlobal_definst.GB.Error.Class = "GRStockControlBook"
            GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRStockControlBook"
            ' Info is reset to empty so that the detail of an earlier failure is not reported with
            ' this one.
            GBasicGBGlobal_definst.GB.Error.Info = String.Empty
        End If
        Return SQLResult
    End Function

End Class
