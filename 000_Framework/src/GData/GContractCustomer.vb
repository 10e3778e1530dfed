Imports GBasic

Namespace GData

    ''' <summary>A contract customer (table ContractCustomer).</summary>
    Public Class GContractCustomer

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Name As New GBString

    End Class

End Namespace
