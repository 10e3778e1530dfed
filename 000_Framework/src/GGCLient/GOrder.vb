Imports GBasic

Namespace GGCLient

    ''' <summary>A client's order, to be printed or picked up later (table CurrentOrder while in work).</summary>
    Public Class GOrder

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Client_Code As New GBString
        Public ContractCustomer_Code As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public Voucher As New GBString
        Public OrderDate As New GBDate
        Public EditionDate As New GBDate
        Public ExpectedSaleDate As New GBDate
        Public CancelDate As New GBDate
        Public CancelReason_ListCode As New GBString
        Public TotalAmount As New GBDouble
        Public ExternalRef As New GBString
        Public SendToHome As New GBBoolean
        Public SaleCashDeskModel As New GBString
        Public WorkTable As GDeclaration.EOrderWorkTable

        ''' <summary>Adds the order to its work table; in one transaction when GCommit is set.</summary>
        Public Function AddNew(ByVal GCommit As Boolean) As Boolean
            Return GGCGlobal.GGC.WriteRow("CurrentOrder", Me, GCommit)
        End Function

    End Class

End Namespace
