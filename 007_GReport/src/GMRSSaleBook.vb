' Clears, fills and reads the RSSaleBook table of sale lines (company, price group, ticket, label,
' quantity, unit prices and amounts). AddNewGRSSaleBook inserts one GRSSaleBook per call.
' GetReportSSaleBooks selects all rows and hands each record to InitReport, which fills a new
' GRSSaleBook that is appended to the caller's list. The class is Friend, so only code in the same
' assembly can call it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class GMRSSaleBook
    Public Function DeleteAllGRSSaleBook(ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        DeleteAllGRSSaleBook = True
        SQLQuery = "Delete From RSSaleBook"
        DeleteAllGRSSaleBook = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not DeleteAllGRSSaleBook Then
            GB.Error.Class = "GMRSSaleBook"
            GB.Error.Method = "DeleteAllGRSSaleBook"
        End If
    End Function

    Public Function AddNewGRSSaleBook(ByVal RSSaleBook As GRSSaleBook, ByVal GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        AddNewGRSSaleBook = True
        ' Eleven columns are listed, and eleven values follow in the same order. The two lists
        ' have to change together.
        SQLQuery = "INSERT INTO RSSaleBook (CompanyCode,CompanyName,PriceGroupCode,PriceGroupLabel,"
        SQLQuery = SQLQuery & "Ticket,Label,Quantity,UnitPrice,EuroUnitPrice,"
        SQLQuery = SQLQuery & "Amount,EuroAmount)"
        SQLQuery = SQLQuery & " VALUES (" & RSSaleBook.CompanyCode.VBtoSQL
        SQLQuery = SQLQuery & "," & RSSaleBook.CompanyName.VBtoSQL
        SQLQuery = SQLQuery & "," & RSSaleBook.PriceGroupCode.VBtoSQL
        SQLQuery = SQLQuery & "," & RSSaleBook.PriceGroupLabel.VBtoSQL
        SQLQuery = SQLQuery & "," & RSSaleBook.Ticket.VBtoSQL
        SQLQuery = SQLQuery & "," & RSSaleBook.Label.VBtoSQL
        ' Quantity is joined by implicit string conversion, without VBtoSQL, so its text appears
        ' unquoted.
        SQLQuery = SQLQuery & "," & RSSaleBook.Quantity
        SQLQuery = SQLQuery & "," & RSSaleBook.UnitPrice.VBtoSQL
        SQLQuery = SQLQuery & "," & RSSaleBook.EuroUnitPrice.VBtoSQL
        SQLQuery = SQLQuery & "," & RSSaleBook.Amount.VBtoSQL
        SQLQuery = SQLQuery & "," & RSSaleBook.euroAmount.VBtoSQL
        SQLQuery = SQLQuery & ")"
        If AddNewGRSSaleBook Then AddNewGRSSaleBook = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If Not AddNewGRSSaleBook Then
            GB.Error.Class = "GRSSaleBook"
            GB.Error.Method = "AddNewGRSSaleBook"
            ' Only the ticket is recorded as Info, so a failed insert is identified by its ticket
            ' value.
            GB.Error.Info = RSSaleBook.Ticket.Value
        End If
    End Function

    Public Function GetReportSSaleBooks(ByRef RSSaleBooks As List(Of GRSSaleBook)) As Boolean
        Dim SQLQuery As String
        Dim reportResult As DAO.Recordset = Nothing
        Dim lNbRecords As Integer
        Dim RSSaleBook As New GRSSaleBook
        Try
            SQLQuery = "SELECT CompanyCode, CompanyName, PriceGroupCode, PriceGroupLabel, Ticket, Label,"
            SQLQuery = SQLQuery & "Quantity, UnitPrice, EuroUnitPrice, Amount, EuroAmount"
            SQLQuery = SQLQuery & " FROM RSSaleBook"
            ' The recordset and record count come back from ExecuteQueryWithResult. Rows are read
            ' only if it returned True and the count is above zero.
            GetReportSSaleBooks = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, reportResult, lNbRecords)
            If GetReportSSaleBooks And lNbRecords > 0 Then
                While reportResult.EOF = False
                    InitReport(reportResult, RSSaleBook)
                    RSSaleBooks.Add(RSSaleBook)
                    ' A new GRSSaleBook per record keeps each list entry distinct. Without it,
                    ' every entry would hold the last row.
                    RSSaleBook = Nothing
                    RSSaleBook = New GRSSaleBook
                    reportResult.MoveNext()
                End While
            End If
        Finally
            ' The recordset is closed even when a field conversion throws. Exceptions are not
            ' caught here and reach the caller.
            If reportResult IsNot Nothing Then reportResult.Close()
        End Try
    End Function

    Private Sub InitReport(ByVal reportResult As DAO.Recordset, ByRef RSSaleBook As GRSSaleBook)
        RSSaleBook.CompanyCode.SQLToVB(reportResult.Fields("CompanyCode").Value)
        RSSaleBook.CompanyName.SQLToVB(reportResult.Fields("CompanyName").Value)
        RSSaleBook.PriceGroupCode.SQLToVB(reportResult.Fields("PriceGroupCode").Value)
        RSSaleBook.PriceGroupLabel.SQLToVB(reportResult.Fields("PriceGroupLabel").Value)
        RSSaleBook.Ticket.SQLToVB(reportResult.Fields("Ticket").Value)
        RSSaleBook.Label.SQLToVB(reportResult.Fields("Label").Value)
        ' Quantity is assigned straight from Field.Value, while the text and amount fields use
        ' SQLToVB.
        RSSaleBook.Quantity = reportResult.Fields("Quantity").Value
        RSSaleBook.UnitPrice.SQLToVB(reportResult.Fields("UnitPrice").Value)
        RSSaleBook.EuroUnitPrice.SQLToVB(reportResult.Fields("EuroUnitPrice").Value)
        RSSaleBook.Amount.SQLToVB(reportResult.Fields("Amount").Value)
        RSSaleBook.euroAmount.SQLToVB(reportResult.Fields("EuroAmount").Value)
    End Sub
End Class
