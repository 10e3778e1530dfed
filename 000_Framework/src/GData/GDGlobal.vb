Imports GBasic

Namespace GData

    ''' <summary>
    ''' GData's global services: the main database (the companies, their cashiers and cash desks)
    ''' and the login. Every way the parts reach GD (GDGlobal.GD, an instance's GD, GData.GD, bare
    ''' GD under Imports GData) gives the one shared object. Failures fill GB.Error.
    ''' </summary>
    Public Class GDGlobal

        Private Shared ReadOnly mGD As New GDGlobal

        Public Shared ReadOnly Property GD() As GDGlobal
            Get
                Return mGD
            End Get
        End Property

        Private ReadOnly mDB As New GMDB
        Private mDSN As String = ""

        ''' <summary>
        ''' Starts GB when it has not been started, then opens the main database: the data source
        ''' named by GPath\INI\GData.ini [Database] GData. False (GB.Error filled) when it cannot.
        ''' </summary>
        Public Function Init() As Boolean
            Dim GB As GBGlobal = GBGlobal.GB
            If Not GB.Initialized Then
                If Not GB.Init() Then Return False
            End If
            Dim config As New GConfig(GB.GPath & "\INI\GData.ini")
            mDSN = ""
            mDB.Dispose()
            If Not config.ReadString("Database", "GData", "", mDSN, True) Then Return False
            If Not New GDsn().Find(mDSN) Then
                GB.Error.InitWithString("Data source " & mDSN & " not found.", GBasic.GDeclaration.EErrorLevel.ECritical, "GDGlobal", "Init", mDSN)
                Return False
            End If
            Return mDB.Init(mDSN)
        End Function

        ''' <summary>The data source of the main database (GData.ini [Database] GData).</summary>
        Public ReadOnly Property DSN() As String
            Get
                Return mDSN
            End Get
        End Property

        ''' <summary>The driver of the main database: Access or SQL Server.</summary>
        Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
            Get
                Return mDB.BaseType
            End Get
        End Property

        ''' <summary>How many companies the main database holds.</summary>
        Public ReadOnly Property NumberOfCompany() As Integer
            Get
                Return CompanyCodes().Count
            End Get
        End Property

        ''' <summary>The code of the only company when the database holds one; empty otherwise.</summary>
        Public ReadOnly Property CompanyCode() As GBString
            Get
                Dim codes As List(Of String) = CompanyCodes()
                Return New GBString(If(codes.Count = 1, codes(0), ""))
            End Get
        End Property

        ''' <summary>Reads the company of that code into company (name, dongle flag, licences); False when there is none.</summary>
        Public Function FindCompany(ByRef code As GBString, ByRef company As GCompany) As Boolean
            Dim rs As GMDBResultSet = Nothing
            Dim n As Integer
            If company Is Nothing Then company = New GCompany
            If Not mDB.ExecuteQueryWithResult("SELECT Code, Name, WithDongle FROM Company WHERE Code" & code.VBtoSQLEgal(), rs, n) Then Return False
            If n = 0 Then
                GBGlobal.GB.Error.InitWithString("Company " & code.Value & " not found.", GBasic.GDeclaration.EErrorLevel.EError, "GDGlobal", "FindCompany", code.Value)
                Return False
            End If
            company.Code.SQLToVB(rs("Code"))
            company.Name.SQLToVB(rs("Name"))
            company.WithDongle.SQLToVB(rs("WithDongle"))
            If Not mDB.ExecuteQueryWithResult("SELECT RightCode FROM CompanyRight WHERE CompanyCode" & company.Code.VBtoSQLEgal(), rs, n) Then Return False
            company.SetRights(Values(rs, "RightCode"))
            Return True
        End Function

        ''' <summary>
        ''' The login: reads cashier cashierCode of company companyCode into cashier (names, admin
        ''' flag, rights), checking password when checkPassword is set. The back office logs in at
        ''' no cash desk: cashDesk stays as given (the unattended run finds its own with
        ''' FindCashDeskWithLockKey). False (GB.Error filled) for an unknown cashier or a wrong password.
        ''' </summary>
        Public Function Connect(ByRef companyCode As GBString, ByRef cashierCode As GBString, ByRef password As GBString, ByVal checkPassword As Boolean, ByRef cashier As GCashier, ByRef cashDesk As GCashDesk) As Boolean
            Dim rs As GMDBResultSet = Nothing
            Dim n As Integer
            Dim where As String = " WHERE CompanyCode" & companyCode.VBtoSQLEgal() & "AND "
            If Not mDB.ExecuteQueryWithResult("SELECT CompanyCode, Code, Name, Surname, Password, Administrator FROM Cashier" & where & "Code" & cashierCode.VBtoSQLEgal(), rs, n) Then Return False
            If n = 0 Then
                GBGlobal.GB.Error.InitWithString("Unknown user " & cashierCode.Value & " for company " & companyCode.Value & ".", GBasic.GDeclaration.EErrorLevel.EError, "GDGlobal", "Connect", companyCode.Value & "," & cashierCode.Value)
                Return False
            End If
            If checkPassword AndAlso GBString.ConvertFromSQL(rs("Password")) <> password.Value Then
                GBGlobal.GB.Error.InitWithString("Wrong password for user " & cashierCode.Value & ".", GBasic.GDeclaration.EErrorLevel.EError, "GDGlobal", "Connect", companyCode.Value & "," & cashierCode.Value)
                Return False
            End If
            If cashier Is Nothing Then cashier = New GCashier
            cashier.CompanyCode.SQLToVB(rs("CompanyCode"))
            cashier.Code.SQLToVB(rs("Code"))
            cashier.Name.SQLToVB(rs("Name"))
            cashier.Surname.SQLToVB(rs("Surname"))
            Dim admin As New GBBoolean
            admin.SQLToVB(rs("Administrator"))
            If Not mDB.ExecuteQueryWithResult("SELECT RightCode FROM CashierRight" & where & "CashierCode" & cashier.Code.VBtoSQLEgal(), rs, n) Then Return False
            cashier.SetRights(admin.Value, Values(rs, "RightCode"))
            If cashDesk Is Nothing Then cashDesk = New GCashDesk
            Return True
        End Function

        ''' <summary>Reads into cashDesk the cash desk of the company whose lock key is lockKey; False when there is none.</summary>
        Public Function FindCashDeskWithLockKey(ByRef companyCode As GBString, ByRef lockKey As GBString, ByRef cashDesk As GCashDesk) As Boolean
            Dim rs As GMDBResultSet = Nothing
            Dim n As Integer
            If cashDesk Is Nothing Then cashDesk = New GCashDesk
            If Not mDB.ExecuteQueryWithResult("SELECT CompanyCode, Code, Label, LockKey FROM CashDesk WHERE CompanyCode" & companyCode.VBtoSQLEgal() & "AND LockKey" & lockKey.VBtoSQLEgal(), rs, n) Then Return False
            If n = 0 Then
                GBGlobal.GB.Error.InitWithString("No cash desk of company " & companyCode.Value & " has the lock key " & lockKey.Value & ".", GBasic.GDeclaration.EErrorLevel.EError, "GDGlobal", "FindCashDeskWithLockKey", companyCode.Value & "," & lockKey.Value)
                Return False
            End If
            cashDesk.CompanyCode.SQLToVB(rs("CompanyCode"))
            cashDesk.Code.SQLToVB(rs("Code"))
            cashDesk.Label.SQLToVB(rs("Label"))
            cashDesk.LockKey.SQLToVB(rs("LockKey"))
            Return True
        End Function

        ''' <summary>The folder of the data shared by the machines (GSHAREDPATH).</summary>
        Public GSharedPath As String = GG7.GetPath("GSHAREDPATH")

        Public Function ConnectDB() As Boolean
            Return mDB.Init(mDSN)
        End Function

        Public Sub DisconnectDB()
            mDB.Dispose()
        End Sub

        ''' <summary>Runs GData's own query, its values as parameters @p0, @p1 ...; Nothing when it fails.</summary>
        Friend Function Query(ByVal sql As String, ByVal ParamArray values As Object()) As DataTable
            Return mDB.Query(sql, values)
        End Function

        ''' <summary>
        ''' Reads into cashDesk this machine's cash desk of the company: the one that
        ''' GLocalPath\LocalIni\GData.ini [CashDesk] names under the company code. False when there is none.
        ''' </summary>
        Public Function FindMyLocalCashDesk(ByVal companyCode As GBString, ByRef cashDesk As GCashDesk) As Boolean
            Dim code As String = ""
            Call New GConfig(GBGlobal.GB.GLocalPath & "\LocalIni\GData.ini").ReadString("CashDesk", companyCode.Value, "", code)
            Dim rows As DataTable = Query("SELECT CompanyCode, Code, Label, LockKey, TypeCode FROM CashDesk WHERE CompanyCode=@p0 AND Code=@p1", companyCode.Value, code)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then
                GBGlobal.GB.Error.InitWithString("This machine has no cash desk of company " & companyCode.Value & ".", GBasic.GDeclaration.EErrorLevel.EError, "GDGlobal", "FindMyLocalCashDesk", companyCode.Value)
                Return False
            End If
            If cashDesk Is Nothing Then cashDesk = New GCashDesk
            Dim row As DataRow = rows.Rows(0)
            cashDesk.CompanyCode.SQLToVB(row("CompanyCode"))
            cashDesk.Code.SQLToVB(row("Code"))
            cashDesk.Label.SQLToVB(row("Label"))
            cashDesk.LockKey.SQLToVB(row("LockKey"))
            cashDesk.TypeCode.SQLToVB(row("TypeCode"))
            Return True
        End Function

        ''' <summary>GData's settings (table Config), read from the database at each call.</summary>
        Public ReadOnly Property GDConfig() As GDConfig
            Get
                Dim config As New GDConfig
                Dim rows As DataTable = Query("SELECT * FROM Config")
                If rows IsNot Nothing AndAlso rows.Rows.Count > 0 Then
                    config.StartDate.SQLToVB(rows.Rows(0)("StartDate"))
                    config.EndDate.SQLToVB(rows.Rows(0)("EndDate"))
                    config.TermPayment_Code.SQLToVB(rows.Rows(0)("TermPayment_Code"))
                    If rows.Columns.Contains("TermPayment_CompanyCode") Then config.TermPayment_CompanyCode.SQLToVB(rows.Rows(0)("TermPayment_CompanyCode"))
                    If rows.Columns.Contains("UseControlTicketNumber") Then config.UseControlTicketNumber.SQLToVB(rows.Rows(0)("UseControlTicketNumber"))
                End If
                Return config
            End Get
        End Property

        Friend Function UpdateConfig(ByVal config As GDConfig, ByVal GCommit As Boolean) As Boolean
            Dim ret As Boolean = True
            If GCommit Then ret = mDB.BeginTransaction()
            If ret Then ret = mDB.Execute("UPDATE Config SET StartDate=@p0, EndDate=@p1", config.StartDate.Value.ToString("yyyy-MM-dd HH:mm:ss"), config.EndDate.Value.ToString("yyyy-MM-dd HH:mm:ss"))
            If GCommit Then mDB.EndTransaction(ret)
            Return ret
        End Function

        Public ReadOnly Property MainCurrency() As GCurrency
            Get
                Return ConfigCurrency("MainCurrencyCode")
            End Get
        End Property

        Public ReadOnly Property SecondCurrency() As GCurrency
            Get
                Return ConfigCurrency("SecondCurrencyCode")
            End Get
        End Property

        ''' <summary>The currency that a column of Config names; Nothing when it names none (no second currency).</summary>
        Private Function ConfigCurrency(ByVal column As String) As GCurrency
            Dim rows As DataTable = Query("SELECT c.* FROM Currency c INNER JOIN Config f ON c.Code = f." & column)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return Nothing
            Dim currency As New GCurrency
            currency.Code.SQLToVB(rows.Rows(0)("Code"))
            currency.CodeAlpha.SQLToVB(rows.Rows(0)("CodeAlpha"))
            currency.Label.SQLToVB(rows.Rows(0)("Label"))
            Fill(rows.Rows(0), currency)
            Return currency
        End Function

        ''' <summary>The codes of the companies, in order; none when they cannot be read.</summary>
        Private Function CompanyCodes() As List(Of String)
            Dim rs As GMDBResultSet = Nothing
            If Not mDB.ExecuteQueryWithResultNoNbr("SELECT Code FROM Company ORDER BY Code", rs) Then Return New List(Of String)
            Return Values(rs, "Code")
        End Function

        ''' <summary>One column of every row of a result, as text.</summary>
        Private Shared Function Values(ByVal rs As GMDBResultSet, ByVal column As String) As List(Of String)
            Dim list As New List(Of String)
            Do While Not rs.EOF
                list.Add(GBString.ConvertFromSQL(rs(column)))
                rs.MoveNext()
            Loop
            Return list
        End Function

        ' ---- what the reports read --------------------------------------------------------

        Public Function ExecuteQueryWithResult(ByVal sql As String, ByRef result As GMDBResultSet, ByRef nbr As Integer) As Boolean
            Return mDB.ExecuteQueryWithResult(sql, result, nbr)
        End Function

        Public Function ExecuteQueryWithResultNoNbr(ByVal sql As String, ByRef result As GMDBResultSet) As Boolean
            Return mDB.ExecuteQueryWithResultNoNbr(sql, result)
        End Function

        ''' <summary>The databases of the bed-day, commission and ride companies; Nothing: this installation has none.</summary>
        Public GDCBedDay As GDGlobal
        Public GDCComm As GDGlobal
        Public GDCRide As GDGlobal

        ''' <summary>Product codes are at most 5 characters here (Ticket.Code varchar(5)).</summary>
        Public ReadOnly IsLongProductCode As Boolean = False

        Private mMessages As GMMessage

        ''' <summary>GData's message file (G7Path\Message\GData.msg: section 60 names the contract types).</summary>
        Public ReadOnly Property MMessage() As GMMessage
            Get
                If mMessages Is Nothing Then
                    mMessages = New GMMessage
                    mMessages.Init(GBGlobal.GB.G7Path & "\Message\GData.msg")
                End If
                Return mMessages
            End Get
        End Property

        ''' <summary>The code of a kind of ticket group in TGroup.GroupType_Code: ACC, SKI, STAT, TYPE.</summary>
        Public Function GetGroupTypeCode(ByVal type As GDeclaration.EGroupTypeCode) As GBString
            Return New GBString({"ACC", "SKI", "STAT", "TYPE"}(CInt(type)))
        End Function

        ''' <summary>A system info list: its code is FREE or CCTYPE.</summary>
        Public Function GetSystemInfoList(ByVal type As GDeclaration.EInfoListType) As GInfoList
            Dim list As New GInfoList
            list.Code = If(type = GDeclaration.EInfoListType.EILTFree, "FREE", "CCTYPE")
            Return list
        End Function

        ''' <summary>Fills the fields of item named like the columns of row; False when there is no row.</summary>
        Friend Shared Function Fill(ByVal row As DataRow, ByVal item As Object) As Boolean
            If row Is Nothing Then Return False
            For Each c As DataColumn In row.Table.Columns
                Dim f = item.GetType().GetField(c.ColumnName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                If f Is Nothing Then Continue For
                Dim v As Object = f.GetValue(item)
                If v IsNot Nothing AndAlso v.GetType().GetMethod("SQLToVB") IsNot Nothing Then
                    CallByName(v, "SQLToVB", CallType.Method, row(c))
                ElseIf f.FieldType.IsEnum AndAlso Not IsDBNull(row(c)) Then
                    f.SetValue(item, [Enum].ToObject(f.FieldType, System.Convert.ToInt32(row(c))))
                ElseIf Not IsDBNull(row(c)) Then
                    f.SetValue(item, System.Convert.ChangeType(row(c), f.FieldType))
                End If
            Next
            Return True
        End Function

        Public Function FindMoreInfo(ByVal companyCode As GBString, ByVal code As GBString, ByRef info As GMoreInfo) As Boolean
            info = New GMoreInfo
            Return Fill(GDataProxy.Find("MoreInfo", "CompanyCode", companyCode, "Code", code), info)
        End Function

        Public Function FindPriceGroup(ByVal companyCode As GBString, ByVal code As GBString, ByRef group As GPriceGroup) As Boolean
            group = New GPriceGroup
            Return Fill(GDataProxy.Find("PriceGroup", "CompanyCode", companyCode, "Code", code), group)
        End Function

        Public Function FindPaymentType(ByVal companyCode As GBString, ByVal code As GBString, ByRef type As GPaymentType) As Boolean
            type = New GPaymentType
            Return Fill(GDataProxy.Find("PaymentType", "CompanyCode", companyCode, "Code", code), type)
        End Function

        Public Function FindContractCustomer(ByVal companyCode As GBString, ByVal code As GBString, ByRef customer As GContractCustomer) As Boolean
            customer = New GContractCustomer
            Return Fill(GDataProxy.Find("ContractCustomer", "CompanyCode", companyCode, "Code", code), customer)
        End Function

        Public Function FindTicket(ByVal companyCode As GBString, ByVal code As GBString, ByVal minUnit As Short, ByRef ticket As GTicket) As Boolean
            ticket = New GTicket
            Return Fill(GDataProxy.Find("Ticket", "CompanyCode", companyCode, "Code", code, "MinUnit", minUnit), ticket)
        End Function

        ''' <summary>The ticket of that code and usage, whatever its unit.</summary>
        Public Function FindTicketWithoutKey(ByVal companyCode As GBString, ByVal code As GBString, ByVal usage As Short, ByRef ticket As GTicket) As Boolean
            ticket = GDataProxy.GetTicket(companyCode, code, usage)
            Return ticket IsNot Nothing
        End Function

        Public Function FindInfoListItem(ByVal companyCode As GBString, ByVal listCode As GBString, ByVal code As GBString, ByRef item As GInfoListItem) As Boolean
            item = New GInfoListItem
            Return Fill(GDataProxy.Find("InfoListItem", "CompanyCode", companyCode, "InfoList_Code", listCode, "Code", code), item)
        End Function

        Public Function FindCurrency(ByVal companyCode As GBString, ByVal code As GBString, ByRef currency As GCurrency) As Boolean
            currency = New GCurrency
            Return Fill(GDataProxy.GetCurrency(companyCode, code), currency)
        End Function

        ''' <summary>The euro (currency EUR).</summary>
        Public ReadOnly Property EuroCurrency() As GCurrency
            Get
                Dim currency As New GCurrency
                Fill(GDataProxy.Find("Currency", "Code", "EUR"), currency)
                Return currency
            End Get
        End Property

        ' ---- what the online sales (001) read ---------------------------------------------

        Public Function FindUnit(ByVal companyCode As GBString, ByVal code As GBString, ByRef unit As GUnit) As Boolean
            unit = New GUnit
            Return Fill(GDataProxy.Find("Unit", "CompanyCode", companyCode, "Code", code), unit)
        End Function

        Public Function FindCashDeskModel(ByVal companyCode As GBString, ByVal code As GBString, ByRef model As GCashDeskModel) As Boolean
            model = New GCashDeskModel
            Return Fill(GDataProxy.Find("CashDeskModel", "CompanyCode", companyCode, "Code", code), model)
        End Function

        ''' <summary>The currency whose ISO code (Currency.CodeAlpha) is iso; False when there is none.</summary>
        Public Function FindCurrencyByCodeIso(ByVal iso As GBString, ByRef currency As GCurrency) As Boolean
            currency = New GCurrency
            Return Fill(GDataProxy.Find("Currency", "CodeAlpha", iso), currency)
        End Function

        ''' <summary>The ticket of that code and unit as the price group sells it (table PriceGroupTicket, which holds its tax, validity and printing there); False when the group does not sell it.</summary>
        Public Function FindTicketInPG(ByVal pgCompanyCode As GBString, ByVal pgCode As GBString, ByVal companyCode As GBString, ByVal code As GBString, ByVal minUnit As Short, ByRef ticket As GTicket) As Boolean
            Dim rows As DataTable = Query("SELECT t.*, p.Tax_CompanyCode, p.TaxCode, p.ValidityDateType, p.Duration, p.DurationUnit, p.EndSeason, p.ValidityDate, p.Printable FROM Ticket t " &
                "INNER JOIN PriceGroupTicket p ON p.CompanyCode = t.CompanyCode AND p.Ticket_Code = t.Code AND p.Ticket_MinUnit = t.MinUnit " &
                "WHERE p.PriceGroup_CompanyCode=@p0 AND p.PriceGroup_Code=@p1 AND t.CompanyCode=@p2 AND t.Code=@p3 AND t.MinUnit=@p4 ORDER BY t.Usage", pgCompanyCode.Value, pgCode.Value, companyCode.Value, code.Value, minUnit)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            ticket = New GTicket
            Return Fill(rows.Rows(0), ticket)
        End Function

        ''' <summary>The rate of the tax on that day: the rate of its latest start date not after the day (table TaxPeriod); False when none.</summary>
        Public Function FindTaxRate(ByVal companyCode As GBString, ByVal code As GBString, ByVal day As GBDate, ByRef rate As GBDouble) As Boolean
            Dim rows As DataTable = Query("SELECT Rate FROM TaxPeriod WHERE CompanyCode=@p0 AND Tax_Code=@p1 AND StartDate<=@p2 ORDER BY StartDate DESC", companyCode.Value, code.Value, day.DateTimeFormatStringDB())
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            If rate Is Nothing Then rate = New GBDouble
            rate.SQLToVB(rows.Rows(0)("Rate"))
            Return True
        End Function

    End Class

End Namespace
