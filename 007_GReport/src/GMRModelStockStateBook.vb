' Writes two stock reports through GGlobal.MDB: the ModelStockStateBook table and the
' StockOnDeskBook table. Each ModelStockStateBook row holds a code and paper code with total,
' used, sent and unused quantities and a stock value. Each StockOnDeskBook row holds a quantity, a
' start and end number and an input date. Each table has a delete-all method and a single-row
' insert. Every method returns the ExecuteQuery result and records the failing method in GB.Error
' when it is False.
Imports GData.GDataDTO.GMR
Imports GBasic

Public Class GMRModelStockStateBook
    ''' <summary>
    ''' supprime toutes les lignes de la table ModelStockStateBook
    ''' </summary>
    ''' <param name="GCommit"></param>
    ''' <remarks></remarks>
    Public Function DeleteAllGRModelStockStateBook( _
       ByVal GCommit As Boolean) As Boolean
        Dim Sql As String = "DELETE FROM ModelStockStateBook"
        Dim lRes As Boolean = GGlobal.MDB.ExecuteQuery(Sql)
        If Not lRes Then
            With GB.Error
                .Class = "GMRModelStockStateBook"
                .Method = "DeleteAllGRModelStockStateBook"
            End With
        End If
        Return lRes
    End Function
    ''' <summary>
    ''' ajoute un enregistrement dans la table ModelStockStateBook
    ''' </summary>
    ''' <param name="RModelStockStateBook"></param>
    ''' <remarks></remarks>
    Public Function AddNewGRModelStockStateBook( _
        ByVal RModelStockStateBook As GRModelStockStateBook, _
        ByVal GCommit As Boolean) As Boolean
        Dim Sql As String = "INSERT INTO ModelStockStateBook ("
        Sql &= "Code,PaperCode,PaperLabel,QuantityTotal,QuantityUsed,QuantitySend,QuantityUnused,CurrencyCode,StockValue)"
        ' Values follow the nine columns named above. The four quantities are appended by plain
        ' string conversion; the code, paper fields, currency code and stock value go through
        ' VBtoSQL.
        Sql &= " VALUES (" & RModelStockStateBook.code.VBtoSQL
        Sql &= "," & RModelStockStateBook.PaperCode.VBtoSQL
        Sql &= "," & RModelStockStateBook.PaperLabel.VBtoSQL
        Sql &= "," & RModelStockStateBook.QuantityTotal
        Sql &= "," & RModelStockStateBook.QuantityUsed
        Sql &= "," & RModelStockStateBook.QuantitySend
        Sql &= "," & RModelStockStateBook.QuantityUnused
        Sql &= "," & RModelStockStateBook.CurrencyCode.VBtoSQL
        Sql &= "," & RModelStockStateBook.StockValue.VBtoSQL
        Sql &= ")"

        Dim lRes As Boolean = GGlobal.MDB.ExecuteQuery(Sql)

        If Not lRes Then
            With GB.Error
                .Class = "GRModelStockStateBook"
                .Method = "AddNewGRModelStockStateBook"
                .Info = String.Empty
            End With
        End If

        Return lRes
    End Function

    Public Function AddNewGRStockOnDeskBook(ByVal RStockOnDeskBook As GRStockOnDeskBook, ByVal GCommit As Boolean) As Boolean
        Dim Sql As String = "INSERT INTO StockOnDeskBook ("
        Sql &= "Code,PaperCode,PaperLabel,Quantity,QuantityUnprinted,StartNum,EndNum,InputDate,Remark)"
        ' Values follow the nine columns named above. Quantity, QuantityUnprinted, StartNum and
        ' EndNum go in by plain string conversion. InputDate goes through DateVBtoSQL rather than
        ' the DateTimeVBtoSQL used for period dates elsewhere.
        Sql &= " VALUES (" & RStockOnDeskBook.code.VBtoSQL
        Sql &= "," & RStockOnDeskBook.PaperCode.VBtoSQL
        Sql &= "," & RStockOnDeskBook.PaperLabel.VBtoSQL
        Sql &= "," & RStockOnDeskBook.Quantity
        Sql &= "," & RStockOnDeskBook.QuantityUnprinted
        Sql &= "," & RStockOnDeskBook.StartNum
        Sql &= "," & RStockOnDeskBook.EndNum
        Sql &= "," & RStockOnDeskBook.InputDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        Sql &= "," & RStockOnDeskBook.Remark.VBtoSQL
        Sql &= ")"

        Dim lRes As Boolean = GGlobal.MDB.ExecuteQuery(Sql)

        If Not lRes Then
            With GB.Error
                ' Errors from this insert carry the same Class text as the ModelStockStateBook
                ' insert, so the Method value tells the two apart.
                .Class = "GRModelStockStateBook"
                .Method = "AddNewGRStockOnDeskBook"
                .Info = String.Empty
            End With
        End If

        Return lRes
    End Function

    Public Function DeleteAllGRStockOnDeskBook(ByVal GCommit As Boolean) As Boolean
        ' Removes every StockOnDeskBook row. ModelStockStateBook is cleared separately by
        ' DeleteAllGRModelStockStateBook.
        Dim Sql As String = "DELETE FROM StockOnDeskBook"
        Dim lRes As Boolean = GGlobal.MDB.ExecuteQuery(Sql)
        If Not lRes Then
            With GB.Error
                .Class = "GMRModelStockStateBook"
                .Method = "DeleteAllGRStockOnDeskBook"
            End With
        End If
        Return lRes
    End Function

End Class
