' Clears and fills the ModelStockStateBook2 table through GGlobal.MDB, one statement per call. It
' uses the same nine columns and value order as the ModelStockStateBook writer. Both methods
' return the ExecuteQuery result and store their class and method names in GB.Error when it is
' False.
Imports GData.GDataDTO.GMR
Imports GBasic

Public Class GMRModelStockStateBook2
    ''' <summary>
    ''' supprime toutes les lignes de la table ModelStockStateBook2
    ''' </summary>
    ''' <param name="GCommit"></param>
    ''' <remarks></remarks>
    Public Function DeleteAllGRModelStockStateBook( _
       ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        ' Deletes every row of ModelStockStateBook2, since the statement has no WHERE clause.
        Sql = "DELETE FROM ModelStockStateBook2"
        lRes = GGlobal.MDB.ExecuteQuery(Sql)
        If Not lRes Then
            With GB.Error
                .Class = "GMRModelStockStateBook"
                .Method = "DeleteAllGRModelStockStateBook"
            End With
        End If

        Return lRes
    End Function
    ''' <summary>
    ''' ajoute un enregistrement dans la table ModelStockStateBook2
    ''' </summary>
    ''' <param name="RModelStockStateBook2"></param>
    ''' <remarks></remarks>
    Public Function AddNewGRModelStockStateBook( _
        ByVal RModelStockStateBook2 As GRModelStockStateBook2, _
        ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        Sql = "INSERT INTO ModelStockStateBook2 ("
        Sql = Sql & "Code,PaperCode,PaperLabel,QuantityTotal,QuantityUsed,QuantitySend,QuantityUnused,CurrencyCode,StockValue)"
        ' Values follow the column list order. The four quantities go in by plain string
        ' conversion, and the other values through VBtoSQL.
        Sql = Sql & " VALUES (" & RModelStockStateBook2.code.VBtoSQL
        Sql = Sql & "," & RModelStockStateBook2.PaperCode.VBtoSQL
        Sql = Sql & "," & RModelStockStateBook2.PaperLabel.VBtoSQL
        Sql = Sql & "," & RModelStockStateBook2.QuantityTotal
        Sql = Sql & "," & RModelStockStateBook2.QuantityUsed
        Sql = Sql & "," & RModelStockStateBook2.QuantitySend
        Sql = Sql & "," & RModelStockStateBook2.QuantityUnused
        Sql = Sql & "," & RModelStockStateBook2.CurrencyCode.VBtoSQL
        Sql = Sql & "," & RModelStockStateBook2.StockValue.VBtoSQL
        Sql = Sql & ")"

        lRes = GGlobal.MDB.ExecuteQuery(Sql)

        If Not lRes Then
            With GB.Error
                .Class = "GRModelStockStateBook2"
                ' Info stays empty, so only the class and method identify a failed insert.
                .Method = "AddNewGRModelStockStateBook2"
                .Info = String.Empty
            End With
        End If

        Return lRes
    End Function
End Class
