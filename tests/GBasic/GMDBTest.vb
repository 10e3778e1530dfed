Imports GBasic

''' <summary>The data access jobs, with the SQL of the parts, on SQLite files made for each test.</summary>
<Collection("Database")>
Public Class GMDBTest

    <Fact>
    Public Sub ReportPeriodsAreEmptiedFilledAndFoundInTheReportMdb()
        Using t As New DbTest
            Dim MDB As New GMDBDAO
            Assert.True(MDB.Init(t.NewMdb("GReport.mdb", "CREATE TABLE TMP_Periods (StartDate datetime, EndDate datetime, Label varchar(50)); INSERT INTO TMP_Periods VALUES ('2026-01-01 00:00:00', '2026-12-31 00:00:00', 'Old')")))
            ' EndDate is the last second of the month, so an evening accounting date on the final
            ' day still satisfies EndDate >= date. A midnight end would miss it.
            Dim StartDate As New GBDate(#3/1/2026#), EndDate As New GBDate(#3/31/2026 11:59:59 PM#), label As New GBString("March")
            ' 007 GGlobal.vb:329, 361-364 (MakeTMPPeriods)
            Assert.True(MDB.ExecuteQuery("DELETE * FROM TMP_Periods"))
            Dim req As String = "INSERT INTO TMP_Periods(StartDate, EndDate, Label)"
            ' Every date literal comes from DateTimeVBtoSQL for MDB.BaseType, so the same SQL text
            ' serves either driver.
            req = req & " VALUES (" & StartDate.DateTimeVBtoSQL(MDB.BaseType)
            req = req & "," & EndDate.DateTimeVBtoSQL(MDB.BaseType)
            req = req & "," & label.VBtoSQL
            req = req & ")"
            Assert.True(MDB.ExecuteQuery(req))
            ' 007 GGlobal.vb:387-392 (FindSalePeriod)
            Dim AccountingDate As New GBDate(#3/31/2026 6:00:00 PM#)
            Dim sql As String = "SELECT StartDate, EndDate, Label"
            sql = sql & " FROM TMP_Periods"
            sql = sql & " WHERE StartDate<=" & AccountingDate.DateTimeVBtoSQL(MDB.BaseType)
            sql = sql & " AND EndDate>=" & AccountingDate.DateTimeVBtoSQL(MDB.BaseType)
            Dim rs As DAO.Recordset = Nothing, Nbr As Integer
            Assert.True(MDB.ExecuteQueryWithResult(sql, rs, Nbr))
            Assert.Equal(1, Nbr)
            Assert.Equal("March", rs.Fields("Label").Value)
            Assert.Equal(#3/1/2026#, CDate(rs.Fields("StartDate").Value))
            ' The second close on the already closed recordset raises no error.
            GMDBDAO.SafeCloseResult(rs)
            GMDBDAO.SafeCloseResult(rs)
            MDB.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub InvoicingTablesAreReadFromAnotherFileWithJetIn()
        Using t As New DbTest
            Dim schema As String = "CREATE TABLE Config (CompanyCode varchar(5), Label varchar(20));"
            Dim path As String = t.NewMdb("O'Brien.mdb", schema & "INSERT INTO Config VALUES ('C1', 'Kept')")
            Dim db As New GMDBDAO
            Assert.True(db.Init(t.NewMdb("GInvoicing.mdb", schema)))
            ' 006 GGlobal.vb:95, 108
            Dim sqlPath As String = Replace(path, "'", "''")
            Assert.True(db.ExecuteQuery("INSERT INTO Config SELECT * FROM Config in '" & sqlPath & "'"))
            Assert.False(db.ExecuteQuery("INSERT INTO Config SELECT * FROM Config in '" & t.Folder & "\Missing.mdb'"))
            Dim rs As DAO.Recordset = Nothing, n As Integer
            Assert.True(db.ExecuteQueryWithResult("SELECT Label FROM Config", rs, n))
            Assert.Equal(1, n)
            Assert.Equal("Kept", rs("Label").Value)
            db.Dispose()
            Assert.False(IO.File.Exists(IO.Path.Combine(t.Folder, "Missing.mdb")))
        End Using
    End Sub

    <Fact>
    Public Sub SeasonPeriodsAreMovedAndCutInOneTransaction()
        Using t As New DbTest
            Dim db As New GMDBDAO
            Assert.True(db.Init(t.NewMdb("GData.mdb", "CREATE TABLE Period (Code varchar(5), StartDate datetime, EndDate datetime);" &
                "INSERT INTO Period VALUES ('P1', '2026-03-20 00:00:00', '2026-04-30 00:00:00'), ('P2', '2026-04-10 00:00:00', '2026-04-20 00:00:00')")))
            Dim nbDays As Integer = 10, EndSeason As New GBDate(#4/15/2026#), sql As String
            ' 006 GGlobal.vb:244-262 (TranslateAllPeriods)
            EndSeason.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, 1, EndSeason.Value)
            EndSeason.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Second, -1, EndSeason.Value)
            Assert.True(db.BeginTransaction())
            ' The shift must run before the delete and the cut, because both compare shifted
            ' dates. P1 moves ten days, starts before the season end and ends after it, so its end
            ' is cut to EndSeason. P2, once shifted, starts past the end and is deleted.
            Assert.True(db.ExecuteQuery("UPDATE Period SET StartDate=dateadd('d'," & CType(nbDays, String) & ",Period.StartDate)"))
            Assert.True(db.ExecuteQuery("UPDATE Period SET EndDate=dateadd('d'," & CType(nbDays, String) & ",Period.EndDate)"))
            Assert.True(db.ExecuteQuery("DELETE FROM Period WHERE StartDate >=" + EndSeason.DateTimeVBtoSQL(db.BaseType)))
            sql = "UPDATE Period SET EndDate=" + EndSeason.DateTimeVBtoSQL(db.BaseType)
            sql = sql + " WHERE EndDate >" + EndSeason.DateTimeVBtoSQL(db.BaseType)
            Assert.True(db.ExecuteQuery(sql))
            Assert.True(db.EndTransaction(True))
            ' This second transaction is rolled back with EndTransaction(False), so its delete is
            ' undone and P1 remains.
            Assert.True(db.BeginTransaction() AndAlso db.ExecuteQuery("DELETE FROM Period") AndAlso db.EndTransaction(False))
            Dim rs As DAO.Recordset = Nothing, n As Integer
            Assert.True(db.ExecuteQueryWithResult("SELECT * FROM Period", rs, n))
            Assert.Equal(1, n)
            Assert.Equal(#3/30/2026#, rs("StartDate").Value)
            Assert.Equal(#4/15/2026 11:59:59 PM#, rs("EndDate").Value)
            db.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub FreeBookRowIsAddedWithItsPictureThroughDao()
        Using t As New DbTest
            Dim MDB As New GMDBDAO
            Assert.True(MDB.Init(t.NewMdb("GReport.mdb", "CREATE TABLE FreeBook (CompanyCode varchar(5), NumTicket int, Info1 varchar(255), Info2 varchar(255), PeriodEndDate datetime, PictureInfo1 longbinary, PictureInfo2 longbinary)")))
            Dim picture As String = t.Folder & "\A12.jpg"
            IO.File.WriteAllBytes(IO.Path.Combine(t.Folder, "A12.jpg"), New Byte() {1, 2, 3})
            ' 007 GMRFreeBook.vb:93-163 (AddNewDAOGRFreeBook)
            Dim lTableDAO As DAO.Recordset = MDB.Base.OpenRecordset("FreeBook", DAO.RecordsetTypeEnum.dbOpenTable)
            With lTableDAO
                .AddNew()
                .Fields("CompanyCode").Value = "C1"
                .Fields("NumTicket").Value = 7
                .Fields("PeriodEndDate").Value = #3/31/2026#
                If MDB.CopyPictureIntoField(.Fields("PictureInfo1"), picture) Then .Fields("Info1").Value = " " Else .Fields("Info1").Value = picture
                If MDB.CopyPictureIntoField(.Fields("PictureInfo2"), t.Folder & "\B7.jpg") Then .Fields("Info2").Value = " " Else .Fields("Info2").Value = t.Folder & "\B7.jpg"
                .Update()
            End With
            lTableDAO.Close()
            Dim rs As DAO.Recordset = Nothing, n As Integer
            Assert.True(MDB.ExecuteQueryWithResult("SELECT * FROM FreeBook", rs, n))
            Assert.Equal(1, n)
            Assert.Equal(New Byte() {1, 2, 3}, CType(rs.Fields("PictureInfo1"), DAO._Field).Value)
            Assert.Equal(" ", rs.Fields.Item("Info1").Value)
            Assert.Equal(t.Folder & "\B7.jpg", rs.Fields("Info2").Value)
            Assert.True(IsDBNull(rs.Fields("PictureInfo2").Value))
            Assert.Equal(#3/31/2026#, rs.Fields("PeriodEndDate").Value)
            MDB.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub AccessTableIsTransferredToSqlServerByFieldType()
        Using t As New DbTest
            Const schema As String = "CREATE TABLE Season (Code varchar(5), StartDate datetime, Zipped bit, Status int, Rate float);"
            Dim MDB As New GMDBDAO
            Assert.True(MDB.Init(t.NewMdb("GData.mdb", schema & "INSERT INTO Season VALUES ('W''26', '2026-03-04 00:00:00', 1, 2, 0.5), ('S26', NULL, 0, 3, 1.25)")))
            Dim DestMDB As GMDB = t.OpenDsn(GDeclaration.EDBDriverType.ESQLServer, schema)
            Const sourceTableName As String = "Season"
            ' 006 frmDBTransfert.vb:566-587, 623-700 (CopyDataBetweenTables)
            Dim SourceTableDef As DAO.TableDef = Nothing
            ' The table definition is looked up by name. An empty SourceTableName shows it is a
            ' local table, not a linked one. The SELECT TOP 1 checks that the destination has the
            ' same number of columns.
            For Each TmpTableDef As DAO.TableDef In MDB.Base.TableDefs
                If TmpTableDef.Name = sourceTableName Then SourceTableDef = TmpTableDef
            Next
            Assert.Equal(2, SourceTableDef.RecordCount)
            Assert.Equal("", SourceTableDef.SourceTableName)
            Dim rdoTable As GMDBResultSet = Nothing
            Assert.True(DestMDB.ExecuteQueryWithResultNoNbr("SELECT TOP 1 * FROM [" & sourceTableName & "]", rdoTable))
            Assert.Equal(SourceTableDef.Fields.Count, rdoTable.FieldCount())
            Dim sFields As String = ""
            For i As Integer = 0 To SourceTableDef.Fields.Count - 1
                sFields = sFields & SourceTableDef.Fields(i).Name & If(i <> SourceTableDef.Fields.Count - 1, ", ", "")
            Next
            Dim frs As DAO.Recordset = Nothing, NumRows As Integer
            Assert.True(MDB.ExecuteQueryWithResult("SELECT " & sFields & " FROM [" & sourceTableName & "]", frs, NumRows))
            ' Each row becomes one INSERT, and each value is formatted by its DAO field type. Null
            ' becomes NULL. Text goes through GBString, so W'26 has its quote doubled. Long values
            ' are written raw. Doubles go through GBDouble, independent of culture. Booleans take
            ' the destination driver's form. Dates go through DateVBtoSQL, which keeps only the
            ' date.
            frs.MoveFirst()
            While frs.EOF = False
                Dim sql As String = "INSERT INTO [" & sourceTableName & "] (" & sFields & ") VALUES("
                For i As Integer = 0 To frs.Fields.Count - 1
                    If IsDBNull(frs.Fields(i).Value) Then
                        sql = sql & "NULL"
                    Else
                        Select Case frs.Fields(i).Type
                            Case DAO.DataTypeEnum.dbChar, DAO.DataTypeEnum.dbMemo, DAO.DataTypeEnum.dbText
                                Dim TextField As New GBString
                                TextField.SQLToVB(frs.Fields(i))
                                sql = sql & TextField.VBtoSQL
                            Case DAO.DataTypeEnum.dbLong
                                sql = sql & frs.Fields(i).Value
                            Case DAO.DataTypeEnum.dbDouble
                                Dim DblField As New GBDouble
                                DblField.SQLToVB(frs.Fields(i))
                                sql = sql & DblField.VBtoSQL
                            Case DAO.DataTypeEnum.dbBoolean
                                Dim BoolField As New GBBoolean
                                BoolField.SQLToVB(frs.Fields(i).Value)
                                sql = sql & BoolField.VBtoSQL(DestMDB.BaseType)
                            Case DAO.DataTypeEnum.dbDate
                                Dim DateField As New GBDate
                                DateField.SQLToVB(frs.Fields(i))
                                sql = sql & DateField.DateVBtoSQL(DestMDB.BaseType)
                        End Select
                    End If
                    If i <> frs.Fields.Count - 1 Then sql = sql & ", "
                Next
                Assert.True(DestMDB.ExecuteQuery(sql & ")"))
                frs.MoveNext()
            End While
            frs.Close()
            Dim rs As GMDBResultSet = Nothing, n As Integer
            ' Matching on Zipped=1, the yyyyMMdd date and Rate=0.5 finds the row whose apostrophe
            ' came back restored.
            Assert.True(DestMDB.ExecuteQueryWithResult("SELECT * FROM Season WHERE Zipped=1 AND StartDate='20260304' AND Rate=0.5", rs, n))
            Assert.Equal(1, n)
            Assert.Equal("W'26", rs("Code").Value)
            MDB.Dispose()
            DestMDB.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub DataSourcesOfBothTypesAreAddedFoundAndDeleted()
        Using t As New DbTest
            Dim path As String = t.NewMdb("GInvoicing.mdb", "CREATE TABLE Config (CompanyCode varchar(5))")
            ' 006 GMFileSeason.vb:805-826 (CopyConfInvoicing)
            Dim myDsn As New GDsn
            ' A DSN is found before it is added only if it already exists. After AddNew and Save,
            ' GMDB.Init by name picks the Access base type.
            Assert.False(myDsn.Find("GInvoicing"))
            myDsn.InitAccess("GInvoicing", path)
            Assert.True(myDsn.AddNew(False))
            Assert.True(myDsn.Save(False))
            Dim dbDest As New GMDB
            Assert.True(dbDest.Init("GInvoicing"))
            Assert.Equal(GDeclaration.EDBDriverType.EDBAccess, dbDest.BaseType)
            dbDest.Dispose()
            ' 007 GReport.vb:79 (Access only), 006 GMReset.vb:291 (SQL Server only)
            Dim found As New GDsn
            ' Find matches the name ignoring case and can be restricted to a driver type.
            ' Restricting it to another type fails.
            Assert.True(found.Find("ginvoicing", GDeclaration.EDBDriverType.EDBDriverACCESS))
            Assert.Equal(path, found.AccessDBQ)
            Assert.False(found.Find("GInvoicing", CType(2, GDeclaration.EDBDriverType)))
            ' 006 frmDBConfig.vb:108-110: repointed at a SQL Server database
            found.InitSQLServer(found.Name, "SRV", "GInvoicing01")
            ' After Update, a Find restricted to the other type succeeds and reports the server
            ' and database. GMDB.Init now fails and no .mdf appears, so Init does not create the
            ' database. Once Delete has run, Find and Update both fail.
            Assert.True(found.Update(False))
            Assert.True(myDsn.Find("GInvoicing", CType(2, GDeclaration.EDBDriverType)))
            Assert.Equal("SRV", myDsn.SQLServer)
            Assert.Equal("GInvoicing01", myDsn.SQLDatabase)
            Assert.False(dbDest.Init("GInvoicing"))
            Assert.False(IO.File.Exists(IO.Path.Combine(t.Folder, "SQLServer", "SRV", "GInvoicing01.mdf")))
            Assert.True(myDsn.Delete(False))
            Assert.False(found.Find("GInvoicing"))
            Assert.False(found.Update(False))
        End Using
    End Sub

    <Fact>
    Public Sub SqlServerDatabaseIsCreatedBackedUpDroppedAndRestored()
        Using t As New DbTest
            Dim GA As GMDB = t.OpenDsn(GDeclaration.EDBDriverType.ESQLServer, DbTest.GASchema)
            GA.Dispose()
            Dim server As New GSQLServer
            ' SRV is listed because DbTest created its folder. Connecting to an unknown server
            ' fails.
            Assert.Contains("SRV", GSQLServer.GetAvailableServerNames().Cast(Of String)())
            Assert.False(server.Connect("OTHER", "sa", ""))
            ' 006 GBackup.vb:695-708, GMReset.vb:293-305, GBackup.vb:745-756
            Assert.True(server.Connect("SRV", "sa", ""))
            Assert.True(server.IsExistDatabase("GA"))
            Assert.Equal({"GA"}, server.GetDatabaseNames().Cast(Of String)())
            ' Backup, drop and restore leave GA as it was. A second drop of the missing database
            ' fails. After Disconnect, reopening the DSN shows the three sale rows again.
            Assert.True(server.BackupDB("GA", t.Folder & "\Accounting.bak", "Accounting"))
            Assert.True(server.DeleteDatabase("GA"))
            Assert.False(server.IsExistDatabase("GA"))
            Assert.False(server.DeleteDatabase("GA"))
            Assert.True(server.RestoreDB("GA", t.Folder & "\Accounting.bak", "Accounting"))
            server.Disconnect()
            Assert.True(GA.Init("GA_SQL"))
            Dim rs As GMDBResultSet = Nothing, n As Integer
            Assert.True(GA.ExecuteQueryWithResult("SELECT * FROM SaleOperation", rs, n))
            Assert.Equal(3, n)
            GA.Dispose()
            ' 006 frmDBCreate.vb:255: a script that fails leaves no database
            IO.File.WriteAllText(IO.Path.Combine(t.Folder, "bad.sql"), "CREATE TABLE A (X int)" & vbLf & "GO" & vbLf & "CREATE TABLE A (X int)")
            Assert.True(server.Connect("SRV", "sa", ""))
            Assert.False(server.CreateDatabase("Bad", t.Folder & "\bad.sql"))
            Assert.False(server.IsExistDatabase("Bad"))
        End Using
    End Sub

    <Fact>
    Public Sub InvoicingConfigIsCopiedRowsThenLogo()
        Using t As New DbTest
            Const schema As String = "CREATE TABLE Config (CompanyCode varchar(5), Label varchar(20), Since datetime, Logo image)"
            Dim dbSource As GMDB = t.OpenDsn(GDeclaration.EDBDriverType.ESQLServer, schema)
            Assert.True(dbSource.ExecuteQuery("INSERT INTO Config VALUES ('C1', 'One', '20260304', NULL)"))
            Dim dbDest As GMDB = t.OpenDsn(GDeclaration.EDBDriverType.EDBAccess, schema)
            ' 006 GMFileSeason.vb:889-898 (CopyTable)
            Dim dtSource As New DataTable
            ' The source rows pass through a DataTable into the Access table. UpdateBlob then
            ' writes the logo bytes to the rows matching the WHERE text. The Access date literal
            ' confirms the date survived, and "logo" shows that column lookup ignores case. A
            ' single MoveNext reaching EOF proves exactly one row was copied.
            Assert.True(dbSource.ExecuteQueryWithResultNoNbr(String.Format("SELECT * FROM {0}", "Config"), dtSource))
            Assert.True(dbDest.InsertDataTable(dtSource, "Config"))
            ' 006 GMFileSeason.vb:866-870
            Dim GTmp As New GBString("C1")
            Assert.True(dbDest.UpdateBlob("Config", "Logo", " WHERE CompanyCode " & GTmp.VBtoSQLEgal(), New Byte() {9, 8}))
            Dim rs As GMDBResultSet = Nothing
            Assert.True(dbDest.ExecuteQueryWithResultNoNbr("SELECT * FROM Config WHERE Since=#03/04/2026#", rs))
            Assert.Equal("One", rs.rdoColumns("Label").Value)
            Assert.Equal(New Byte() {9, 8}, rs.rdoColumns("logo").Value)
            rs.MoveNext()
            Assert.True(rs.EOF)
            dbSource.Dispose()
            dbDest.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub DatabasesAreCompactedInPlace()
        Using t As New DbTest
            Dim path As String = t.NewMdb("GData.mdb", "CREATE TABLE Period (Code varchar(5)); INSERT INTO Period VALUES ('P1')")
            ' 006 GMCompactDB.vb:14-18
            Assert.True(GB.CompactDatabase(path, True))
            Assert.True(GB.CompactDatabase(t.Folder & "\C1\GAccount.mdb", True))
            Assert.False(GB.CompactDatabase(t.Folder & "\C1\GAccount.mdb", False))
            Dim db As New GMDBDAO
            Dim rs As DAO.Recordset = Nothing, n As Integer
            Assert.True(db.Init(path) AndAlso db.ExecuteQueryWithResult("SELECT Code FROM Period", rs, n))
            Assert.Equal(1, n)
            db.Dispose()
        End Using
    End Sub

End Class
