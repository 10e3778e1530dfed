' Clears and fills the MoreInfoBook table through GGlobal.MDB. DeleteAllGRMoreInfoBook empties it
' and AddNewGRMoreInfoBook inserts one row per call. Both return the ExecuteQuery result and
' record their method in GB.Error when it is False. The insert leaves Info empty, so no record
' detail is kept.
Imports GData.GDataDTO.GMR
Imports GBasic

Public Class GMRMoreInfoBook
    ''' <summary>
    ''' supprime toutes les lignes de la table MoreInfoBook
    ''' </summary>
    ''' <param name="GCommit"></param>
    ''' <remarks></remarks>
    Public Function DeleteAllGRMoreInfoBook( _
       ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        Sql = "DELETE FROM MoreInfoBook"
        ' Deletes every row, since the statement has no WHERE clause.
        lRes = GGlobal.MDB.ExecuteQuery(Sql)
        If Not lRes Then
            With GB.Error
                .Class = "GMRMoreInfoBook"
                .Method = "DeleteAllGRMoreInfoBook"
            End With
        End If

        Return lRes
    End Function
    ''' <summary>
    ''' ajoute un enregistrement dans la table MoreInfoBook
    ''' </summary>
    ''' <param name="RMoreInfoBook"></param>
    ''' <remarks></remarks>
    Public Function AddNewGRMoreInfoBook( _
        ByVal RMoreInfoBook As GRMoreInfoBook, _
        ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        Sql = "INSERT INTO MoreInfoBook (CompanyCode,"
        Sql = Sql & "Quantity,Amount,EuroAmount,RefUnitCount,"
        Sql = Sql & "Col1,Col2,Col3,Col4,Col5,Col6,Col7"
        Sql = Sql & ",PeriodStartDate,PeriodEndDate,PeriodLabel)"
        ' The 15 values must follow the column list order. Quantity is appended by plain string
        ' conversion; the amounts, RefUnitCount and Col1 to Col7 go through VBtoSQL.
        Sql = Sql & " VALUES (" & RMoreInfoBook.CompanyCode.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.Quantity
        Sql = Sql & "," & RMoreInfoBook.Amount.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.euroAmount.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.RefUnitCount.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.Col1.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.Col2.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.Col3.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.Col4.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.Col5.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.Col6.VBtoSQL
        Sql = Sql & "," & RMoreInfoBook.Col7.VBtoSQL
        ' Period dates are formatted with DateTimeVBtoSQL according to GGlobal.MDB.BaseType.
        Sql = Sql & "," & RMoreInfoBook.PeriodStartDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & RMoreInfoBook.PeriodEndDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & RMoreInfoBook.PeriodLabel.VBtoSQL
        Sql = Sql & ")"

        If lRes Then lRes = GGlobal.MDB.ExecuteQuery(Sql)

        If Not lRes Then
            With GB.Error
                .Class = "GRMoreInfoBook"
                .Method = "AddNewGRMoreInfoBook"
                .Info = String.Empty
            End With
        End If

        Return lRes
    End Function
End Class
