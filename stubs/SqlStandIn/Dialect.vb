' Stand-in for the database engines behind the code's SQL: the SQL a statement is written in.
Namespace SqlStandIn

    ''' <summary>
    ''' The SQL dialect a statement is written in: Jet SQL (Access files, DAO) or T-SQL (SQL Server
    ''' over ODBC). Both run on SQLite after SqlRewriter has turned what SQLite lacks into its own SQL.
    ''' </summary>
    Public Enum Dialect
        Jet = 1
        TSql = 2
    End Enum

End Namespace
