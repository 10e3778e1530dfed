Imports Mono.Data.Sqlite
Imports GBasic

''' <summary>
''' A fresh installation folder for a database test (GB.G7Path points at it, with one SQL Server
''' "SRV"); Access files and data sources made from schema SQL. Paths are written as the code
''' writes them, with backslashes.
''' </summary>
Public Class DbTest
    Implements IDisposable

    Public ReadOnly Folder As String

    ''' <summary>The accounting tables (part) that the GA queries read and update.</summary>
    Public Const GASchema As String =
        "CREATE TABLE CashState (CompanyCode varchar(5), InternalRef varchar(34), UserCode varchar(5), CashDeskCode varchar(5), CashDeskModelCode varchar(5), PositionNumber int, AccountingDate datetime);" &
        "CREATE TABLE SaleOperation (CompanyCode varchar(5), CashState_InternalRef varchar(34), InternalRef varchar(34), ContractCustomerCode varchar(5), OperationDate datetime, Amount float, BMoreInfo bit);" &
        "CREATE TABLE SaleMoreInfo (SaleOperation_CompanyCode varchar(5), SaleOperation_CashStateRef varchar(34), SaleOperation_InternalRef varchar(34), MoreInfoCompanyCode varchar(5), MoreInfoCode varchar(5));" &
        "INSERT INTO CashState VALUES ('C1', 'CS1', 'U1', 'CD1', 'M1', 3, '2026-03-04 00:00:00');" &
        "INSERT INTO SaleOperation VALUES ('C1', 'CS1', 'S1', 'K1', '2026-03-04 14:37:10', 10.004, 0), ('C1', 'CS1', 'S2', 'K1', '2026-03-04 14:40:00', 5.004, 0), ('C1', 'CS1', 'S3', NULL, '2026-03-04 09:05:00', 1, 0);" &
        "INSERT INTO SaleMoreInfo VALUES ('C1', 'CS1', 'S1', 'C1', 'MI');"

    Public Sub New()
        Folder = IO.Path.Combine(IO.Path.GetTempPath(), "gbtest" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(Folder, "SQLServer", "SRV"))
        GB.G7Path = Folder
    End Sub

    ''' <summary>An Access file Folder\name holding the schema (run as Jet SQL); its path as the code writes it.</summary>
    Public Function NewMdb(ByVal name As String, ByVal schema As String) As String
        SqliteConnection.CreateFile(IO.Path.Combine(Folder, name))
        Dim db As New GMDBDAO
        Assert.True(db.Init(Folder & "\" & name) AndAlso db.ExecuteQuery(schema))
        db.Dispose()
        Return Folder & "\" & name
    End Function

    ''' <summary>An open database of each driver, holding the schema: an Access DSN and a SQL Server DSN.</summary>
    Public Function OpenDsn(ByVal driver As GDeclaration.EDBDriverType, ByVal schema As String) As GMDB
        Dim dsn As New GDsn
        If driver = GDeclaration.EDBDriverType.ESQLServer Then
            IO.File.WriteAllText(IO.Path.Combine(Folder, "script.sql"), schema)
            Dim server As New GSQLServer
            Assert.True(server.Connect("SRV", "sa", "") AndAlso server.CreateDatabase("GA", Folder & "\script.sql"))
            dsn.InitSQLServer("GA_SQL", "SRV", "GA")
        Else
            dsn.InitAccess("GA_MDB", NewMdb("GAccount.mdb", schema))
        End If
        Assert.True(dsn.AddNew(False))
        Dim db As New GMDB
        Assert.True(db.Init(dsn.Name))
        Assert.Equal(driver, db.BaseType)
        Return db
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Mono.Data.Sqlite.SqliteConnection.ClearAllPools()
        IO.Directory.Delete(Folder, True)
    End Sub

End Class
