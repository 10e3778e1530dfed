Imports GBasic

Namespace GGCLient

    ''' <summary>
    ''' The clients global (CRM): the clients' database, the data source GPath\INI\GGCLient.ini
    ''' [Database] GGCLient names (table Client and its badges, and what sales wrote for the clients:
    ''' their orders, payment orders and miles), and the folder of the clients' photos. Every way the
    ''' parts reach GGC gives the one shared object. Failures fill GB.Error.
    ''' </summary>
    Public Class GGCGlobal
        Inherits GDBGlobal

        Private Shared ReadOnly mGGC As New GGCGlobal

        Public Shared ReadOnly Property GGC() As GGCGlobal
            Get
                Return mGGC
            End Get
        End Property

        ''' <summary>The tables that sales write for the clients.</summary>
        Private Shared ReadOnly SaleTables() As String = {"MileHisto", "PaymentOrder", "SMIOrder", "SOOrder", "CurrentOrder"}
        ''' <summary>The tables of the clients themselves.</summary>
        Private Shared ReadOnly ClientTables() As String = {"BadgeHisto", "Client"}

        Public Sub New()
            MyBase.New("GGCLient", False)
        End Sub

        ''' <summary>
        ''' Starts GB when it has not been started, then opens the clients' database. When it cannot,
        ''' with showError the error is also shown in a message box titled caption.
        ''' </summary>
        Public Function Init(ByVal showError As Boolean, ByVal caption As String) As Boolean
            Dim GB As GBGlobal = GBGlobal.GB
            If (GB.Initialized OrElse GB.Init()) AndAlso InitDB("") Then Return True
            If GB.Initialized Then GetDSN() ' an unknown data source fills GB.Error
            If showError Then MsgBox(GB.Error.ToString(), MsgBoxStyle.Critical, caption)
            Return False
        End Function

        ''' <summary>The folder of the clients' photos (&lt;code&gt;.jpg): GGCLient.ini [Database] PhotoPath.</summary>
        Public Property GClientPhotoPath() As String
            Get
                Dim path As String = ""
                Config.ReadString("Database", "PhotoPath", "", path)
                Return path
            End Get
            Set(ByVal value As String)
                Config.WriteString("Database", "PhotoPath", value)
            End Set
        End Property

        ''' <summary>The clients' database keeps the clients' photos (GClientPhotoPath) beside it.</summary>
        Protected Overrides ReadOnly Property HasPhotoPath() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Empties, in one transaction, what sales wrote for the clients (their orders, payment orders
        ''' and miles); with all, the clients and their badges as well.
        ''' </summary>
        Public Function ResetClients(ByVal all As Boolean) As Boolean
            Dim base As GMDB = DB
            If base Is Nothing OrElse Not base.BeginTransaction() Then Return False
            Dim tables As New List(Of String)(SaleTables)
            If all Then tables.AddRange(ClientTables)
            Dim ok As Boolean = True
            For Each table As String In tables
                ok = ok AndAlso ExecuteQuery("DELETE FROM " & table)
            Next
            Return base.EndTransaction(ok) AndAlso ok
        End Function

        ''' <summary>The clients' settings (table CConfig), read at each call.</summary>
        Public ReadOnly Property CConfig() As GCConfig
            Get
                Dim config As New GCConfig
                Dim rows As DataTable = Query("SELECT * FROM CConfig")
                If rows IsNot Nothing AndAlso rows.Rows.Count > 0 Then GData.GDGlobal.Fill(rows.Rows(0), config)
                Return config
            End Get
        End Property

        ''' <summary>The folder of the clients' photos (GClientPhotoPath).</summary>
        Public ReadOnly Property PathPhoto() As String
            Get
                Return GClientPhotoPath
            End Get
        End Property

        ''' <summary>The last order and payment-order numbers given (the part keeps them after each order).</summary>
        Public LastOrderCode As Long
        Public LastPayOrderCode As Long

        ''' <summary>Reads the client of that code into client; False when there is none.</summary>
        Public Function FindClient(ByVal companyCode As GBString, ByVal code As GBString, ByRef client As GClient) As Boolean
            Return FindRow("SELECT * FROM Client WHERE CompanyCode=@p0 AND Code=@p1", client, companyCode.Value, code.Value)
        End Function

        ''' <summary>Reads the client whose outside reference (CExternalRef) is ref into client; False when there is none.</summary>
        Public Function FindClientFromRef(ByVal companyCode As GBString, ByVal ref As GBString, ByRef client As GClient) As Boolean
            Return FindRow("SELECT * FROM Client WHERE CompanyCode=@p0 AND CExternalRef=@p1", client, companyCode.Value, ref.Value)
        End Function

        ''' <summary>The badge of that serial number into badge (with last, the one given last); False when there is none.</summary>
        Public Function FindBadgeHistoFromSerialNumber(ByVal companyCode As GBString, ByVal serialNumber As GBString, ByVal last As Boolean, ByRef badge As GBadgeHisto) As Boolean
            Return FindRow("SELECT * FROM BadgeHisto WHERE CompanyCode=@p0 AND SerialNumber=@p1 ORDER BY InsertDate" & If(last, " DESC", ""), badge, companyCode.Value, serialNumber.Value)
        End Function

        ''' <summary>The client's field that the more info is filled from (table CRMMapping); False when it maps to none.</summary>
        Public Function FindInfoClientCorrespondToMI(ByVal companyCode As GBString, ByVal code As GBString, ByRef info As GDeclaration.EInfoClient) As Boolean
            Dim rows As DataTable = Query("SELECT InfoClient FROM CRMMapping WHERE MoreInfo_CompanyCode=@p0 AND MoreInfo_Code=@p1", companyCode.Value, code.Value)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            info = CType(CInt(rows.Rows(0)(0)), GDeclaration.EInfoClient)
            Return True
        End Function

        ''' <summary>The highest number among the client codes that are prefix and 7 digits (0 when none).</summary>
        Public Function FindLastClientCodeInDB(ByVal prefix As GBString, ByRef last As Integer) As Boolean
            last = CInt(LastNumber("Client", prefix.Value, 7))
            Return True
        End Function

        ''' <summary>The highest number among the order codes that are the cash desk code and 12 digits (0 when none).</summary>
        Public Function FindLastOrderCodeInDB(ByVal cashDeskCode As GBString, ByRef last As Long) As Boolean
            last = LastNumber("CurrentOrder", Trim(cashDeskCode.Value), 12)
            Return True
        End Function

        ''' <summary>The highest number among the payment-order codes that are the cash desk code and 12 digits (0 when none).</summary>
        Public Function FindLastPaymentOrderCodeInDB(ByVal cashDeskCode As GBString, ByRef last As Long) As Boolean
            last = LastNumber("PaymentOrder", Trim(cashDeskCode.Value), 12)
            Return True
        End Function

        Private Function LastNumber(ByVal table As String, ByVal prefix As String, ByVal digits As Integer) As Long
            Dim last As Long = 0
            Dim n As Long
            Dim rows As DataTable = Query("SELECT Code FROM [" & table & "]")
            If rows Is Nothing Then Return 0
            For Each row As DataRow In rows.Rows
                Dim code As String = GBString.ConvertFromSQL(row(0))
                If code.Length = prefix.Length + digits AndAlso code.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) AndAlso Long.TryParse(code.Substring(prefix.Length), n) Then last = Math.Max(last, n)
            Next
            Return last
        End Function

        ''' <summary>Drops the company's orders left without a line (an online order whose lines all failed).</summary>
        Public Function CompactOrderOfDTA(ByVal companyCode As GBString) As Boolean
            Return Execute("DELETE FROM CurrentOrder WHERE CompanyCode=@p0 AND NOT EXISTS (SELECT * FROM SOOrder s WHERE s.CompanyCode=CurrentOrder.CompanyCode AND s.Order_Code=CurrentOrder.Code)", companyCode.Value)
        End Function

        Public Function BeginTransaction() As Boolean
            Return DB IsNot Nothing AndAlso DB.BeginTransaction()
        End Function

        ''' <summary>Commits (commit set) or rolls back the transaction.</summary>
        Public Function EndTransaction(ByVal commit As Boolean) As Boolean
            Return DB IsNot Nothing AndAlso DB.EndTransaction(commit)
        End Function

        ''' <summary>Reads the first row of the query into item (a new one when Nothing); False when there is none.</summary>
        Private Function FindRow(Of T As New)(ByVal sql As String, ByRef item As T, ByVal ParamArray values As Object()) As Boolean
            Dim rows As DataTable = Query(sql, values)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return False
            If item Is Nothing Then item = New T
            Return GData.GDGlobal.Fill(rows.Rows(0), item)
        End Function

        ''' <summary>
        ''' Writes the public fields of item into the columns of the same name (renames: pairs of field
        ''' and column): a new row, or with keys an update of the row those columns select; in one
        ''' transaction when GCommit is set.
        ''' </summary>
        Friend Function WriteRow(ByVal table As String, ByVal item As Object, ByVal GCommit As Boolean, Optional ByVal keys As String() = Nothing, Optional ByVal renames As String() = Nothing) As Boolean
            Dim shape As DataTable = Query("SELECT * FROM [" & table & "] WHERE 1=0")
            If shape Is Nothing Then Return False
            Dim names As New List(Of String)
            Dim values As New List(Of Object)
            For Each f As Reflection.FieldInfo In item.GetType().GetFields()
                Dim column As String = f.Name
                If renames IsNot Nothing AndAlso Array.IndexOf(renames, column) Mod 2 = 0 Then column = renames(Array.IndexOf(renames, column) + 1)
                If Not shape.Columns.Contains(column) Then Continue For
                names.Add(column)
                values.Add(ColumnValue(f.GetValue(item)))
            Next
            Dim sql As String
            If keys Is Nothing Then
                sql = "INSERT INTO [" & table & "] ([" & String.Join("],[", names) & "]) VALUES (" & String.Join(",", names.Select(Function(n, i) "@p" & i)) & ")"
            Else
                sql = "UPDATE [" & table & "] SET " & String.Join(",", names.Select(Function(n, i) "[" & n & "]=@p" & i)) & " WHERE " & String.Join(" AND ", keys.Select(Function(k) "[" & k & "]=@p" & names.IndexOf(k)))
            End If
            If GCommit AndAlso Not BeginTransaction() Then Return False
            Dim ok As Boolean = Execute(sql, values.ToArray())
            If GCommit Then EndTransaction(ok)
            Return ok
        End Function

        ''' <summary>A field's value as a column takes it: the null date as a null, a flag as 1 or 0, an enum as its number.</summary>
        Private Shared Function ColumnValue(ByVal v As Object) As Object
            If TypeOf v Is GBDate Then Return GGBasic.DateParam(v)
            If TypeOf v Is GBBoolean Then Return If(CType(v, GBBoolean).Value, 1, 0)
            If TypeOf v Is [Enum] Then Return CInt(v)
            If v IsNot Nothing AndAlso v.GetType().GetField("Value") IsNot Nothing Then Return v.GetType().GetField("Value").GetValue(v)
            Return v
        End Function

    End Class

End Namespace
