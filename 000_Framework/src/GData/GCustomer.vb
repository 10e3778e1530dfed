Imports GBasic

Namespace GData

    ''' <summary>A contract customer as the reports list it: its company, code, name, customer type and contract.</summary>
    Public Class GCustomer

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Name As New GBString
        Public CustomerType As New GBString
        Public ContractCode As New GBString
        Public ContractType As Integer

    End Class

End Namespace
