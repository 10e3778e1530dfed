' Empties and fills the MIPaymentBook table through GGlobal.MDB and honours GCommit. When GCommit
' is True, each call opens its own transaction around the statement and ends it with the
' statement's result. When it is False, the statement runs without a transaction of its own.
Imports GData.GDataDTO.GMR
Imports GBasic

Public Class GMRMIPaymentBook
    ''' <summary>
    ''' supprime toutes les lignes de la table MIPaymentBook
    ''' </summary>
    ''' <param name="GCommit"></param>
    ''' <remarks></remarks>
    Public Function DeleteAllGRMIPaymentBook( _
       ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        ' If BeginTransaction fails, lRes becomes False, so the DELETE is skipped and only the
        ' error is recorded.
        If GCommit Then lRes = GGlobal.MDB.BeginTransaction
        Sql = "DELETE FROM MIPaymentBook"
        If lRes Then
            lRes = GGlobal.MDB.ExecuteQuery(Sql)
            ' EndTransaction receives the DELETE result, so the transaction is ended with the
            ' outcome of the statement.
            If GCommit Then GGlobal.MDB.EndTransaction(lRes)
        End If
        If Not lRes Then
            With GB.Error
                .Class = "GMRMIPaymentBook"
                .Method = "DeleteAllGRMIPaymentBook"
            End With
        End If

        Return lRes
    End Function
    ''' <summary>
    ''' ajoute un enregistrement dans la table MIPaymentBook
    ''' </summary>
    ''' <param name="RMIPaymentBook"></param>
    ''' <remarks></remarks>
    Public Function AddNewGRMIPaymentBook( _
        ByVal RMIPaymentBook As GRMIPaymentBook, _
        ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        ' The statement is built before any transaction starts. Values follow the column order,
        ' with Col1Bis between Col1 and Col2 and no Col6.
        Sql = "INSERT INTO MIPaymentBook (CompanyCode,Amount,EuroAmount"
        Sql = Sql & ",Col1,Col1Bis,Col2,Col3,Col4,Col5"
        Sql = Sql & ",PeriodStartDate,PeriodEndDate,PeriodLabel)"
        Sql = Sql & " VALUES (" & RMIPaymentBook.CompanyCode.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.Amount.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.EuroAmount.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.Col1.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.Col1Bis.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.Col2.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.Col3.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.Col4.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.Col5.VBtoSQL
        Sql = Sql & "," & RMIPaymentBook.PeriodStartDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & RMIPaymentBook.PeriodEndDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & RMIPaymentBook.PeriodLabel.VBtoSQL
        Sql = Sql & ")"

        ' With GCommit True, the insert runs only if BeginTransaction succeeded, and
        ' EndTransaction then receives its result.
        If GCommit Then lRes = GGlobal.MDB.BeginTransaction
        If lRes Then lRes = GGlobal.MDB.ExecuteQuery(Sql)
        If GCommit Then GGlobal.MDB.EndTransaction(lRes)

        If Not lRes Then
            With GB.Error
                .Class = "GRMIPaymentBook"
                .Method = "AddNewGRMIPaymentBook"
                .Info = String.Empty
            End With
        End If

        Return lRes
    End Function
End Class
