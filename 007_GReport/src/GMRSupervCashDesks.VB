Public Class GMRSupervCashDesks
    '
    ' Table of Supervision Cash Desks
    '

    Public Function AddNew(ByVal p_myGRSupervCD As GRSupervCashDesks, p_commit As Boolean) As Boolean
        Dim mySQLQuery As String
        Dim SQLResult As Boolean = True

        mySQLQuery = "INSERT INTO SupervCashDesks (CashDeskCode, CashDeskLabel, TreeLevel, HasFiles) VALUES"
        mySQLQuery = mySQLQuery & " (" & p_myGRSupervCD.CashDeskCode.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervCD.CashDeskLabel.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervCD.TreeLevel.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervCD.HasFiles.VBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & ")"

        If p_commit Then
            SQLResult = GGlobal.MDB.BeginTransaction
        End If

        If SQLResult Then
            SQLResult = GGlobal.MDB.ExecuteQuery(mySQLQuery)
        End If

        If p_commit Then
            GGlobal.MDB.EndTransaction(SQLResult)
        End If

        If Not SQLResult Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRSupervCashDesks"
            GBasicGBGlobal_definst.GB.Error.Method = "AddNew"
        End If
        Return SQLResult
    End Function

    Public Function Delete(ByVal p_myRecord As GRSupervCashDesks, p_commit As Boolean) As Boolean
        Dim mySQLQuery As String
        Dim SQLResult As Boolean = True

        mySQLQuery = "DELETE FROM SupervCashDesks WHERE"
        mySQLQuery = mySQLQuery & " CashDeskCode =" & p_myRecord.CashDeskCode.VBtoSQL

        If p_commit Then
            SQLResult = GGlobal.MDB.BeginTransaction
        End If

        If SQLResult Then
            SQLResult = GGlobal.MDB.ExecuteQuery(mySQLQuery)
        End If

        If p_commit Then
            GGlobal.MDB.EndTransaction(SQLResult)
        End If

        If Not SQLResult Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRSupervCashDesks"
            GBasicGBGlobal_definst.GB.Error.Method = "Delete"
        End If
        Return SQLResult
    End Function

    Public Function DeleteAll(p_commit As Boolean) As Boolean
        Dim mySQLQuery As String
        Dim SQLResult As Boolean = True

        mySQLQuery = "DELETE FROM SupervCashDesks"

        If p_commit Then
            SQLResult = GGlobal.MDB.BeginTransaction
        End If

        If SQLResult Then
            SQLResult = GGlobal.MDB.ExecuteQuery(mySQLQuery)
        End If

        If p_commit Then
            GGlobal.MDB.EndTransaction(SQLResult)
        End If

        If Not SQLResult Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRSupervCashDesks"
            GBasicGBGlobal_definst.GB.Error.Method = "DeleteAll"
        End If
        Return SQLResult
    End Function
End Class
