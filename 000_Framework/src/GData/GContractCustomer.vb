Imports GBasic

Namespace GData

    ''' <summary>A contract customer (table ContractCustomer).</summary>
    Public Class GContractCustomer

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Name As New GBString
        ''' <summary>Its sales are entered as orders (vouchers): a cancel pass precedes them.</summary>
        Public OrderEntry As New GBBoolean

        ''' <summary>Reads the contract customer of that code; False when there is none.</summary>
        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Return GDGlobal.Fill(GDataProxy.GetContractCustomer(companyCode, code), Me)
        End Function

    End Class

End Namespace
