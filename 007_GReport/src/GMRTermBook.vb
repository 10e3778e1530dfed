' Empties the TermBook table and appends rows to it from GRTermBook objects, one literal INSERT
' per object, on the shared GGlobal.MDB connection. Date values are formatted for the database
' type that MDB reports. A failed query returns False and records the class, the method and the
' company code in the shared GB.Error record.
Imports GTools.Math
Imports DAO
Imports GTools.Database
Imports GDeclaration

Public Class GMRTermBook


    ''' <summary>
    ''' Removes every TermBook row with one unfiltered DELETE so the table can be rebuilt.
    ''' </summary>
    Public Function DeleteAllGRTermBook(ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String
        Dim myReturn As Boolean = True

        ' C'est toute la stock qui doit revenir à zero
        ' -------------------------------------------
        mySQLQuery = "DELETE FROM TermBook"

        ' Execute Commande SQL
        ' ---------------
        myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GMRTermBook"
            GBasicGBGlobal_definst.GB.Error.Method = "DeleteAllGRTermBook"
        End If

        Return myReturn
    End Function

    ''' <summary>
    ''' Thirty-one columns are matched by position. Unlike RSTermBook there is no company name
    ''' column, StartValidityDate comes fourth, and the row also carries price group, info, user,
    ''' cash desk and period fields. A new field must be added at the same place in both lists.
    ''' </summary>
    Public Function AddNewGRTermBook(ByVal RTermBook As GRTermBook, ByVal GCommit As Boolean) As Boolean

        Dim mySQLQuery As String
        Dim myReturn As Boolean = True

        mySQLQuery = "INSERT INTO TermBook (CompanyCode,ContractCustomerCode,ContractCustomerName,StartValidityDate"
        mySQLQuery = mySQLQuery & ",Voucher,OperationType,Ticket,Label,SaleDate,Price,EuroPrice,Quantity,OrderQuantity"
        mySQLQuery = mySQLQuery & ",TermAmount,EuroTermAmount,CashAmount,EuroCashAmount,Amount,EuroAmount,OrderAmount"
        mySQLQuery = mySQLQuery & ",EuroOrderAmount,Col1,Col2,pricegroupcode,Info,UserCode,CashDeskCode,CashDeskModelCode"
        mySQLQuery = mySQLQuery & ",PeriodStartDate,PeriodEndDate,PeriodLabel)"

        mySQLQuery = mySQLQuery & " VALUES (" & RTermBook.CompanyCode.VBtoSQL


        mySQLQuery = mySQLQuery & "," & RTermBook.ContractCustomerCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.ContractCustomerName.VBtoSQL
        ' Both the validity date and the sale date are converted with GGlobal.MDB.BaseType, so the
        ' literal is formed for the connected database type.
        mySQLQuery = mySQLQuery & "," & RTermBook.StartValidityDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & "," & RTermBook.Voucher.VBtoSQL
        ' OperationType, Quantity and OrderQuantity are written by CStr as bare, unquoted
        ' literals.
        mySQLQuery = mySQLQuery & "," & CStr(RTermBook.OperationType)

        mySQLQuery = mySQLQuery & "," & RTermBook.Ticket.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.Label.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.SaleDate.DateVBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & "," & RTermBook.Price.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.EuroPrice.VBtoSQL
        mySQLQuery = mySQLQuery & "," & CStr(RTermBook.Quantity)
        mySQLQuery = mySQLQuery & "," & CStr(RTermBook.OrderQuantity)
        mySQLQuery = mySQLQuery & "," & RTermBook.TermAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.EuroTermAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.CashAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.EuroCashAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.Amount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.euroAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.OrderAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.EuroOrderAmount.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.Col1.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.Col2.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.PriceGroupCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.Info.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.UserCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.CashDeskCode.VBtoSQL
        mySQLQuery = mySQLQuery & "," & RTermBook.CashDeskModelCode.VBtoSQL
        ' The period bounds go through DateTimeVBtoSQL, not the DateVBtoSQL used for the validity
        ' and sale dates; both converters take the database type.
        mySQLQuery = mySQLQuery & "," & RTermBook.PeriodStartDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & "," & RTermBook.PeriodEndDate.DateTimeVBtoSQL(GGlobal.MDB.BaseType)
        mySQLQuery = mySQLQuery & "," & RTermBook.PeriodLabel.VBtoSQL


        mySQLQuery = mySQLQuery & ")"

        If myReturn Then
            myReturn = GGlobal.MDB.ExecuteQuery(mySQLQuery)
        End If

        If Not myReturn Then
            GBasicGBGlobal_definst.GB.Error.Class = "GRTermBook"
            GBasicGBGlobal_definst.GB.Error.Method = "AddNewGRTermBook"
            ' Only the company code is put into Info, so it is the one value that identifies the
            ' row whose insert failed.
            GBasicGBGlobal_definst.GB.Error.Info = RTermBook.CompanyCode.Value
        End If
        Return myReturn
    End Function

End Class
