' Keeps the RSTermBook table and reads it back. It empties the table, inserts one row per
' GRSTermBook object, and loads every row back into a list of GRSTermBook objects. Each insert is
' a literal SQL string built from the object's members, each converted to a literal by its own
' method, and run through the shared GGlobal.MDB connection. A failed query is reported only by a
' False return, with the class and method name left in the shared GBasicGBGlobal_definst.GB.Error
' record for the caller. Reading goes through a DAO recordset that InitReport maps field by field,
' by column name, onto a fresh object for each row.
Imports GTools.Math
Imports DAO
Imports GTools.Database
Imports GDeclaration

Friend Class GMRSTermBook
    ''' <summary>
    ''' Removes every row of RSTermBook with one unconditional DELETE, so a report can be rebuilt
    ''' from nothing, and returns the ExecuteQuery result as it is.
    ''' </summary>
    Public Function DeleteAllGRSTermBook(ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String
        Dim myReturn As Boolean = True

        ' C'est toute la stock qui doit revenir à zero
        ' -------------------------------------------
        mySQLQuery = "Delete From RSTermBook"

        ' Execute Commande SQL
        ' ---------------
        myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)

        ' Only the class and method are recorded here; Error.Info keeps whatever it held before.
        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRSTermBook"
            GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRSTermBook"
        End If

        Return myReturn
    End Function

    ''' <summary>
    ''' Appends one row built from RSTermBook and returns False if the query fails. The 25 column
    ''' names are matched to the 25 values by position only, so a new field must go in at the same
    ''' place in both lists.
    ''' </summary>
    Public Function AddNewGRSTermBook(ByVal RSTermBook As GRSTermBook, ByVal GCommit As Boolean) As Boolean
        Dim mySQLQuery As String
        Dim myReturn As Boolean = True

        mySQLQuery = "INSERT INTO RSTermBook (CompanyCode,CompanyName,ContractCustomerCode,ContractCustomerName,Voucher,OperationType,"
        mySQLQuery = mySQLQuery + "Ticket,TicketLabel,PriceGroupCode,PriceGroupLabel,SaleDate,StartValidityDate,UnitPrice,EuroUnitPrice,Quantity,OrderQuantity,"
        mySQLQuery = mySQLQuery + "TermAmount,EuroTermAmount,CashAmount,EuroCashAmount,Amount,EuroAmount,OrderAmount,EuroOrderAmount,Deposit)"

        ' Each text, code and amount member supplies its own SQL literal through VBtoSQL; the only
        ' separators in the value list are the commas added here.
        mySQLQuery = mySQLQuery & " VALUES (" & RSTermBook.CompanyCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.CompanyName.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.ContractCustomerCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.ContractCustomerName.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.Voucher.VBtoSQL
        ' OperationType, Quantity and OrderQuantity go through CStr and are written as bare,
        ' unquoted literals.
        mySQLQuery = mySQLQuery & "," & CStr(RSTermBook.OperationType)
        mySQLQuery = mySQLQuery & "," & RSTermBook.Ticket.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.TicketLabel.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.PriceGroupCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.PriceGroupLabel.VBtoSQL
        ' Dates are converted with GGlobal.MDB.BaseType, so the literal is formed for the database
        ' type the connection reports.
        mySQLQuery = mySQLQuery & "," & RSTermBook.SaleDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & "," & RSTermBook.StartValidityDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & "," & RSTermBook.UnitPrice.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.EuroUnitPrice.VBtoSQL
        mySQLQuery = mySQLQuery & "," & CStr(RSTermBook.Quantity)
        mySQLQuery = mySQLQuery & "," & CStr(RSTermBook.OrderQuantity)
        mySQLQuery = mySQLQuery & "," & RSTermBook.TermAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.EuroTermAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.CashAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.EuroCashAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.Amount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.euroAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.OrderAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RSTermBook.EuroOrderAmount.VBtoSQL
        ' Deposit is the only member other than the dates whose conversion also receives the
        ' database type.
        mySQLQuery = mySQLQuery & "," & RSTermBook.Deposit.VBtoSQL(GGlobal.MDB.BaseType)

        mySQLQuery = mySQLQuery & ")"

        If myReturn Then
            myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)
        End If

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GRSTermBook"
            GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRSTermBook"
            ' Info joins company code and name with a space, e.g. code C01 and name Nord give "C01
            ' Nord", so a failed insert can be traced to its row.
            GBasicGBGlobal_definst.GB.Error.Info = RSTermBook.CompanyCode.Value & " " & RSTermBook.CompanyName.Value
        End If

        Return myReturn
    End Function

    ''' <summary>
    ''' Appends one GRSTermBook per RSTermBook row to RSTermBooks and keeps whatever the list
    ''' already holds, so the list must exist before the call. Returns the status from
    ''' ExecuteQueryWithResult, so a successful query with zero rows returns True and leaves the
    ''' list unchanged.
    ''' </summary>
    Public Function GetReportSTermBooks(ByRef RSTermBooks As List(Of GRSTermBook)) As Boolean
        Dim mySQLQuery As String
        Dim count As Integer
        Dim myReportResult As DAO.Recordset = Nothing
        Dim myRSTermBook As New GRSTermBook
        Try
            ' The SELECT lists the columns in a different order from the INSERT, which does not
            ' matter because InitReport looks each field up by name. Every name InitReport reads
            ' must appear here. The query has no ORDER BY, so the order of the list follows
            ' whatever order the database returns.
            mySQLQuery = "SELECT CompanyCode, CompanyName, ContractCustomerCode, ContractCustomerName, Voucher, OperationType,"
            mySQLQuery = mySQLQuery & " Ticket, TicketLabel, PriceGroupCode, PriceGroupLabel, SaleDate, UnitPrice, EuroUnitPrice, Quantity, "
            mySQLQuery = mySQLQuery & " TermAmount, EuroTermAmount, CashAmount, EuroCashAmount, Amount, EuroAmount, OrderAmount,"
            mySQLQuery = mySQLQuery & " EuroOrderAmount, OrderQuantity, StartValidityDate, Deposit"
            mySQLQuery = mySQLQuery & " FROM RSTermBook"

            'Execute query and retrieve amount of records
            Dim returnValue As Boolean = GGlobal.MDB.ExecuteQueryWithResult(mySQLQuery, myReportResult, count)
            ' The loop runs only when the query succeeded and reported at least one record; with a
            ' count of 0 the recordset is never read.
            If returnValue And count > 0 Then
                While Not myReportResult.EOF
                    InitReport(myReportResult, myRSTermBook)
                    RSTermBooks.Add(myRSTermBook)
                    ' A new object is made for each row because the list stores the reference.
                    ' Filling one object again would make every entry show the last row.
                    myRSTermBook = Nothing
                    myRSTermBook = New GRSTermBook
                    myReportResult.MoveNext()
                End While
            End If
            Return returnValue
        Finally
            ' The Finally closes the recordset whether the loop ends normally or throws while
            ' mapping a row.
            If myReportResult IsNot Nothing Then
                myReportResult.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Copies the current recordset row into RSTermBook; moving the cursor is left to the caller.
    ''' Wrapped members parse their field through SQLToVB, while OperationType, Quantity and
    ''' OrderQuantity take Field.Value by plain assignment.
    ''' </summary>
    Private Sub InitReport(ByVal reportResult As DAO.Recordset, ByRef RSTermBook As GRSTermBook)
        RSTermBook.CompanyCode.SQLToVB(CType(reportResult.Fields("CompanyCode"), DAO._Field).Value)
        RSTermBook.CompanyName.SQLToVB(CType(reportResult.Fields("CompanyName"), DAO._Field).Value)
        RSTermBook.ContractCustomerCode.SQLToVB(CType(reportResult.Fields("ContractCustomerCode"), DAO._Field).Value)
        RSTermBook.ContractCustomerName.SQLToVB(CType(reportResult.Fields("ContractCustomerName"), DAO._Field).Value)
        RSTermBook.Voucher.SQLToVB(CType(reportResult.Fields("Voucher"), DAO._Field).Value)
        RSTermBook.OperationType = CType(reportResult.Fields("OperationType"), DAO._Field).Value
        RSTermBook.Ticket.SQLToVB(CType(reportResult.Fields("Ticket"), DAO._Field).Value)
        RSTermBook.TicketLabel.SQLToVB(CType(reportResult.Fields("TicketLabel"), DAO._Field).Value)
        RSTermBook.PriceGroupCode.SQLToVB(CType(reportResult.Fields("PriceGroupCode"), DAO._Field).Value)
        RSTermBook.PriceGroupLabel.SQLToVB(CType(reportResult.Fields("PriceGroupLabel"), DAO._Field).Value)
        RSTermBook.SaleDate.SQLToVB(CType(reportResult.Fields("SaleDate"), DAO._Field).Value)
        RSTermBook.StartValidityDate.SQLToVB(CType(reportResult.Fields("StartValidityDate"), DAO._Field).Value)
        RSTermBook.UnitPrice.SQLToVB(CType(reportResult.Fields("UnitPrice"), DAO._Field).Value)
        RSTermBook.EuroUnitPrice.SQLToVB(CType(reportResult.Fields("EuroUnitPrice"), DAO._Field).Value)
        RSTermBook.Quantity = CType(reportResult.Fields("Quantity"), DAO._Field).Value
        RSTermBook.TermAmount.SQLToVB(CType(reportResult.Fields("TermAmount"), DAO._Field).Value)
        RSTermBook.EuroTermAmount.SQLToVB(CType(reportResult.Fields("EuroTermAmount"), DAO._Field).Value)
        RSTermBook.CashAmount.SQLToVB(CType(reportResult.Fields("CashAmount"), DAO._Field).Value)
        RSTermBook.EuroCashAmount.SQLToVB(CType(reportResult.Fields("EuroCashAmount"), DAO._Field).Value)
        RSTermBook.Amount.SQLToVB(CType(reportResult.Fields("Amount"), DAO._Field).Value)
        RSTermBook.euroAmount.SQLToVB(CType(reportResult.Fields("EuroAmount"), DAO._Field).Value)
        RSTermBook.OrderAmount.SQLToVB(CType(reportResult.Fields("OrderAmount"), DAO._Field).Value)
        RSTermBook.EuroOrderAmount.SQLToVB(CType(reportResult.Fields("EuroOrderAmount"), DAO._Field).Value)
        RSTermBook.OrderQuantity = CType(reportResult.Fields("OrderQuantity"), DAO._Field).Value
        RSTermBook.Deposit.SQLToVB(CType(reportResult.Fields("Deposit"), DAO._Field).Value)
    End Sub
End Class
