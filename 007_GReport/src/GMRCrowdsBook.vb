' Clears and fills the CrowdsBook table through the shared connection GGlobal.MDB, one SQL
' statement per call. A caller empties the table with DeleteAllGRCrowdsBook and then inserts each
' record with AddNewGRCrowdsBook. Both methods return the Boolean result of ExecuteQuery. On
' failure they also write their class and method names into GB.Error so the caller can report
' where the statement failed.
Imports GData.GDataDTO.GMR
Imports GBasic

Public Class GMRCrowdsBook
    ''' <summary>
    ''' supprime toutes les lignes de la table CrowdsBook
    ''' </summary>
    ''' <param name="GCommit"></param>
    ''' <remarks></remarks>
    Public Function DeleteAllGRCrowdsBook( _
        ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        ' Deletes every row, since the statement has no WHERE clause.
        Sql = "DELETE FROM CrowdsBook"
        lRes = GGlobal.MDB.ExecuteQuery(Sql)
        If Not lRes Then
            With GB.Error
                .Class = "GMRCrowdsBook"
                .Method = "DeleteAllGRCrowdsBook"
            End With
        End If

        Return lRes
    End Function
    ''' <summary>
    ''' ajoute un enregistrement
    ''' </summary>
    ''' <param name="CrowdsBook"></param>
    ''' <param name="GCommit"></param>
    ''' <remarks></remarks>
    Public Function AddNewGRCrowdsBook( _
        ByVal CrowdsBook As GRCrowdsBook, _
        ByVal GCommit As Boolean) As Boolean
        Dim Sql As String
        Dim lRes As Boolean = True

        Sql = "INSERT INTO CrowdsBook (CrowdsCodeCompany,CrowdsTime,"
        Sql = Sql & "CrowdsCol1, CrowdsCol2, CrowdsCol3, CrowdsCol4, CrowdsCol5, CrowdsCol6,"
        Sql = Sql & "CrowdsNbTrans,"
        Sql = Sql & "PeriodStartDate,PeriodEndDate,PeriodLabel)"
        ' Values are concatenated in the same order as the column list above. Adding or moving a
        ' column means changing both lists, or values land in the wrong columns.
        Sql = Sql & " VALUES (" & CrowdsBook.CodeCompany.VBtoSQL
        Sql = Sql & "," & CrowdsBook.Time.VBtoSQL
        Sql = Sql & "," & CrowdsBook.Col1.VBtoSQL
        Sql = Sql & "," & CrowdsBook.Col2.VBtoSQL
        Sql = Sql & "," & CrowdsBook.Col3.VBtoSQL
        Sql = Sql & "," & CrowdsBook.Col4.VBtoSQL
        Sql = Sql & "," & CrowdsBook.Col5.VBtoSQL
        Sql = Sql & "," & CrowdsBook.Col6.VBtoSQL
        ' NbTrans is appended by plain string conversion rather than VBtoSQL. The two period dates
        ' are formatted according to GGlobal.MDB.BaseType.
        Sql = Sql & "," & CrowdsBook.NbTrans
        Sql = Sql & "," & CrowdsBook.PeriodStartDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & CrowdsBook.PeriodEndDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        Sql = Sql & "," & CrowdsBook.PeriodLabel.VBtoSQL
        Sql = Sql & ")"

        If lRes Then lRes = GGlobal.MDB.ExecuteQuery(Sql)

        If Not lRes Then
            With GB.Error
                .Class = "GRCrowdsBook"
                .Method = "AddNewGRCrowdsBook"
                ' Info pairs the company code with the time so a failed insert can be traced to
                ' its record.
                .Info = CrowdsBook.CodeCompany.Value & " " & CrowdsBook.Time.Value
            End With
        End If

        Return lRes
    End Function

End Class
