' Empties the TempoDoublon table and inserts rows from GRTempoDoublon objects, each as one literal
' SQL statement run on the shared GGlobal.MDB connection. Both methods report failure only through
' their False result and the class and method name they set in the shared GB.Error record.
Imports GTools.Math
Imports DAO
Imports GTools.Database
Imports GDeclaration

Public Class GMRTempoDoublon


    ''' <summary>
    ''' Deletes every row of the table in one statement with no condition.
    ''' </summary>
    Public Function DeleteAllGRTempoDoublon(ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String
        Dim myReturn As Boolean = True

        ' C'est toute la stock qui doit revenir à zero
        ' -------------------------------------------
        mySQLQuery = "DELETE FROM tempodoublon"

        ' Execute Commande SQL
        ' ---------------
        myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRTempoDoublon"
            GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRTempoDoublon"
        End If

        Return myReturn
    End Function

    ''' <summary>
    ''' Seven columns are matched by position. CardNumber is written by CStr as a bare number, while
    ''' TempoDate and the other members go through VBtoSQL with no database type passed.
    ''' </summary>
    Public Function AddNewGRTempoDoublon(ByVal RTempoDoublon As GRTempoDoublon, ByVal GCommit As Boolean) As Boolean


        Dim mySQLQuery As String
        Dim myReturn As Boolean = True

        mySQLQuery = "INSERT INTO TempoDoublon ("
        mySQLQuery = mySQLQuery & "TempoDate,Usercode,cashdeskcode, CashDeskModelCode,CardNumber,BarCode,Credit)"

        mySQLQuery = mySQLQuery & "VALUES (" & RTempoDoublon.TempoDate.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoDoublon.UserCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoDoublon.CashDeskCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoDoublon.CashDeskModelCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & CStr(RTempoDoublon.CardNumber)
        mySQLQuery = mySQLQuery & "," & RTempoDoublon.BarCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoDoublon.Credit.VBtoSQL

        mySQLQuery = mySQLQuery & ")"

        If myReturn Then
            myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)
        End If

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GRTempoDoublon"
            GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRTempoDoublon"
            ' Info is set to empty so that only the class and method identify this failure.
            GBasicGBGlobal_definst.GB.Error.Info = String.Empty
        End If
        Return myReturn
    End Function


End Class
