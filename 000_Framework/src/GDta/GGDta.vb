Imports GBasic

Namespace GDta

    ''' <summary>GDta's shared services.</summary>
    Public Class GGDta

        Private Shared ReadOnly mDatabase As New DtaDatabase

        ''' <summary>Connects the online-order database; False when it cannot.</summary>
        Public Shared Function Init() As Boolean
            Return mDatabase.Open()
        End Function

        ''' <summary>
        ''' The orders of the company integrated into the accounts with an accounting date from
        ''' dateDeb to dateEnd (IntegrationOrder: the orders of table [Order] with an accounting date); none when the database cannot be read.
        ''' </summary>
        Public Shared Function GetIntegratedOrder(ByVal company As GBString, ByVal dateDeb As GBDate, ByVal dateEnd As GBDate) As List(Of IntegrationOrder)
            Dim list As New List(Of IntegrationOrder)
            Dim rows As DataTable = mDatabase.Query("SELECT AccountingDate, ConfirmationNumber, TotalAmount FROM IntegrationOrder WHERE CompanyCode=@p0 AND AccountingDate>=@p1 AND AccountingDate<=@p2 ORDER BY AccountingDate, ConfirmationNumber", company.Value, dateDeb.Value.Date.ToString("yyyy-MM-dd HH:mm:ss"), dateEnd.Value.Date.AddDays(1).AddSeconds(-1).ToString("yyyy-MM-dd HH:mm:ss"))
            If rows Is Nothing Then Return list
            For Each r As DataRow In rows.Rows
                Dim o As New IntegrationOrder
                o.AccountingDate.SQLToVB(r("AccountingDate"))
                o.ConfirmationNumber.SQLToVB(r("ConfirmationNumber"))
                o.TotalAmount = CDec(r("TotalAmount"))
                list.Add(o)
            Next
            Return list
        End Function

        ''' <summary>The driver of the online-order database.</summary>
        Public Shared ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
            Get
                Return mDatabase.BaseType
            End Get
        End Property

        ''' <summary>Runs a query (the code's own SQL) on the online-order database.</summary>
        Public Shared Function ExecuteQueryWithResultNoNbr(ByVal sql As String, ByRef result As GMDBResultSet) As Boolean
            Return mDatabase.ExecuteQueryWithResultNoNbr(sql, result)
        End Function

        ''' <summary>Reads the online-sale settings of the company (table Config) into config; False when it has none.</summary>
        Public Shared Function GetConfig(ByVal companyCode As GBString, ByRef config As GConfig) As Boolean
            If config Is Nothing Then config = New GConfig(companyCode.Value)
            Return config.Read(companyCode.Value)
        End Function

        ''' <summary>A query of GDta's own, its values as parameters @p0, @p1 ...; Nothing when it fails.</summary>
        Friend Shared Function Query(ByVal sql As String, ByVal ParamArray values As Object()) As DataTable
            Return mDatabase.Query(sql, values)
        End Function

        ''' <summary>The first row of a query of GDta's own; Nothing when there is none.</summary>
        Friend Shared Function Row(ByVal sql As String, ByVal ParamArray values As Object()) As DataRow
            Dim rows As DataTable = mDatabase.Query(sql, values)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return Nothing
            Return rows.Rows(0)
        End Function

        ''' <summary>A statement of GDta's own, its values as parameters @p0, @p1 ...</summary>
        Friend Shared Function Execute(ByVal sql As String, ByVal ParamArray values As Object()) As Boolean
            Return mDatabase.Execute(sql, values)
        End Function

        ''' <summary>The online-order database as the database dialog configures it.</summary>
        Public Shared Function GetDatabaseConfigurator() As IDatabaseConfigurator
            Return mDatabase
        End Function

        ''' <summary>The online-order database: the data source GPath\INI\GDta.ini [Database] GDta names.</summary>
        Private Class DtaDatabase
            Inherits GDBGlobal

            Public Sub New()
                MyBase.New("GDta", False)
            End Sub

            Public Function Open() As Boolean
                Return InitCompany("")
            End Function

        End Class

    End Class

End Namespace
