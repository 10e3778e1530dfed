Imports GBasic

Namespace GDta

    ''' <summary>A contract (catalog) of the online sale channel (table Contract): its sales use its cash desk model.</summary>
    Public Class GContract

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public CashDeskModelCode As New GBString

        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT * FROM Contract WHERE CompanyCode=@p0 AND Code=@p1", companyCode.Value, code.Value)
            If r Is Nothing Then Return False
            Me.CompanyCode.SQLToVB(r("CompanyCode"))
            Me.Code.SQLToVB(r("Code"))
            CashDeskModelCode.SQLToVB(r("CashDeskModelCode"))
            Return True
        End Function

    End Class

End Namespace
