Imports GBasic

Namespace GDta

    ''' <summary>
    ''' A business client of a partner (table PartnerB2B, keyed by the partner and B2BCode, the
    ''' seller's or the contact's B2B code): the contract customer its orders are sold to.
    ''' </summary>
    Public Class GPartnerB2B

        Public Partner_CompanyCode As New GBString
        Public Partner_Code As New GBString
        Public B2BCode As New GBString
        Public ContractCustomer_Code As New GBString
        Public ContracCustomer_CompanyCode As New GBString
        Public PayOnCredit As New GBBoolean

        Public Function Find(ByVal partnerCompanyCode As GBString, ByVal partnerCode As GBString, ByVal b2bCode As GBString) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT * FROM PartnerB2B WHERE Partner_CompanyCode=@p0 AND Partner_Code=@p1 AND B2BCode=@p2", partnerCompanyCode.Value, partnerCode.Value, b2bCode.Value)
            If r Is Nothing Then Return False
            Partner_CompanyCode.SQLToVB(r("Partner_CompanyCode"))
            Partner_Code.SQLToVB(r("Partner_Code"))
            B2BCode.SQLToVB(r("B2BCode"))
            ContractCustomer_Code.SQLToVB(r("ContractCustomer_Code"))
            ContracCustomer_CompanyCode.SQLToVB(r("ContractCustomer_CompanyCode"))
            PayOnCredit.SQLToVB(r("PayOnCredit"))
            Return True
        End Function

    End Class

End Namespace
