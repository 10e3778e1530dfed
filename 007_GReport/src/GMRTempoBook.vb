' Empties the TempoBook table and adds rows to it from GRTempoBook objects through the shared
' GGlobal.MDB connection. Each row is one literal INSERT built from the object's members. A failed
' query gives False and sets the class and method name in the shared GB.Error record.
Imports GTools.Math
Imports DAO
Imports GTools.Database
Imports GDeclaration

Public Class GMRTempoBook


    ''' <summary>
    ''' Removes all TempoBook rows with one unfiltered DELETE and returns the ExecuteQuery flag
    ''' unchanged.
    ''' </summary>
    Public Function DeleteAllGRTempoBook(ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String
        Dim myReturn As Boolean = True

        ' C'est toute la stock qui doit revenir à zero
        ' -------------------------------------------
        mySQLQuery = "DELETE FROM TempoBook"

        ' Execute Commande SQL
        ' ---------------
        myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRTempoBook"
            GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRTempoBook"
        End If

        Return myReturn
    End Function

    ''' <summary>
    ''' Thirteen columns are filled by position. Every value, the QuantityS and QuantityR counts
    ''' included, goes through VBtoSQL, so each member decides its own quoting.
    ''' </summary>
    Public Function AddNewGRTempoBook(ByVal RTempoBook As GRTempoBook, ByVal GCommit As Boolean) As Boolean


        Dim mySQLQuery As String
        Dim myReturn As Boolean = True

        mySQLQuery = "INSERT INTO TempoBook ("
        mySQLQuery = mySQLQuery & "CompanyCode,CompanyName,CardNumber,QuantityS,Send,QuantityR,Receive,Col1,Col2,Col3,Col4,Col5,Col6)"

        ' VALUES follows the closing parenthesis of the column list with no space; the parenthesis
        ' alone separates the two parts.
        mySQLQuery = mySQLQuery & "VALUES (" & RTempoBook.CompanyCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.CompanyName.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.CardNumber.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.QuantityS.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.Send.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.QuantityR.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.Receive.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.Col1.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.Col2.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.Col3.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.Col4.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.Col5.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTempoBook.Col6.VBtoSQL

        mySQLQuery = mySQLQuery & ")"

        ' myReturn starts as True, so the query always runs here.
        If myReturn Then
            myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)
        End If

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GRTempoBook"
            GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRTempoBook"
            ' Info is emptied so that an earlier failure's detail is not carried into this one.
            GBasicGBGlobal_definst.GB.Error.Info = String.Empty
        End If
        Return myReturn
    End Function


End Class
