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
        ''' dateDeb to dateEnd (table IntegrationOrder); none when the database cannot be read.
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
