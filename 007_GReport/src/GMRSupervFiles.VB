Public Class GMRSupervFiles
    '
    ' Table of Supervision Files
    '

    Public Function AddNew(ByVal p_myGRSupervF As GRSupervFiles, p_commit As Boolean) As Boolean
        Dim mySQLQuery As String
        Dim SQLResult As Boolean = True

        mySQLQuery = "INSERT INTO SupervFiles (CashDeskCode, FileName, FCashDeskModel, FCashDesk, FUser, FPositionNb, FCreationDate, FAccountingDate, FStatus, FTurnover) VALUES"
        mySQLQuery = mySQLQuery & " (" & p_myGRSupervF.CashDeskCode.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervF.FileName.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervF.FCashDeskModel.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervF.FCashDesk.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervF.FUser.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & CInt(p_myGRSupervF.FPositionNb)
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervF.FCreationDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervF.FAccountingDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervF.FStatus.VBtoSQL
        mySQLQuery = mySQLQuery & ", " & p_myGRSupervF.FTurnover.VBtoSQL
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
            GBasicGBGlobal_definst.GB.Error.Class = "GMRSupervFiles"
            GBasicGBGlobal_definst.GB.Error.Method = "AddNew"
        End If
        Return SQLResult
    End Function

    Public Function Delete(ByVal p_myRecord As GRSupervFiles, p_commit As Boolean) As Boolean
        Dim mySQLQuery As String
        Dim SQLResult As Boolean = True

        mySQLQuery = "DELETE FROM SupervFiles WHERE"
        mySQLQuery = mySQLQuery & " CashDeskCode =" & p_myRecord.CashDeskCode.VBtoSQL
        mySQLQuery = mySQLQuery & " AND FileName =" & p_myRecord.FileName.VBtoSQL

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
            GBasicGBGlobal_definst.GB.Error.Class = "GMRSupervFiles"
            GBasicGBGlobal_definst.GB.Error.Method = "Delete"
        End If
        Return SQLResult
    End Function

    Public Function DeleteAll(p_commit As Boolean) As Boolean
        Dim mySQLQuery As String
        Dim SQLResult As Boolean = True

        mySQLQuery = "DELETE FROM SupervFiles"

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
            GBasicGBGlobal_definst.GB.Error.Class = "GMRSupervFiles"
            GBasicGBGlobal_definst.GB.Error.Method = "DeleteAll"
        End If
        Return SQLResult
    End Function
End Class
