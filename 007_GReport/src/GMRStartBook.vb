' Empties the StartBook table and inserts GRStartBook rows into it, one per AddNewGRStartBook
' call. Each method returns the Boolean from GGlobal.MDB.ExecuteQuery and sets GB.Error fields
' when it is False.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Public Class GMRStartBook
    Public Function DeleteAllGRStartBook(ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        DeleteAllGRStartBook = True
        SQLQuery = "Delete From StartBook"
        DeleteAllGRStartBook = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not DeleteAllGRStartBook Then
            GB.Error.Class = "GMRStartBook"
            GB.Error.Method = "DeleteAllGRStartBook"
        End If
    End Function

    Public Function AddNewGRStartBook(ByVal RStartBook As GRStartBook, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        AddNewGRStartBook = True
        SQLQuery = "INSERT INTO StartBook (CompanyCode,CompanyName,UserCode,UserLabel,StartCashInitial"
        ' These ten columns pair by position with the ten values appended below.
        SQLQuery = SQLQuery & ",AccountingDate,PositionNumber,StartCashEuro,StartCash,Remark)"
        SQLQuery = SQLQuery & " VALUES (" & RStartBook.CompanyCode.VBtoSQL
        SQLQuery = SQLQuery & "," & RStartBook.CompanyName.VBtoSQL
        SQLQuery = SQLQuery & "," & RStartBook.UserCode.VBtoSQL
        SQLQuery = SQLQuery & "," & RStartBook.UserLabel.VBtoSQL
        SQLQuery = SQLQuery & "," & RStartBook.StartCashInitial.VBtoSQL
        ' AccountingDate is written as a date only, formatted for the Access driver type named
        ' here rather than an account or connection setting.
        SQLQuery = SQLQuery & "," & RStartBook.AccountingDate.DateVBtoSQL(GBasic.GDeclaration.EDBDriverType.Access)
        ' PositionNumber is joined by implicit string conversion, without VBtoSQL.
        SQLQuery = SQLQuery & "," & RStartBook.PositionNumber
        SQLQuery = SQLQuery & "," & RStartBook.StartCashEuro.VBtoSQL
        SQLQuery = SQLQuery & "," & RStartBook.StartCash.VBtoSQL
        SQLQuery = SQLQuery & "," & RStartBook.Remark.VBtoSQL
        SQLQuery = SQLQuery & ")"
        If AddNewGRStartBook Then AddNewGRStartBook = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not AddNewGRStartBook Then
            GB.Error.Class = "GRStartBook"
            GB.Error.Method = "AddNewGRStartBook"
            GB.Error.Info = RStartBook.CompanyCode.Value & " " & RStartBook.CompanyName.Value
        End If
    End Function

End Class
