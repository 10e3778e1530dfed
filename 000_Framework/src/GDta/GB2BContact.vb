Imports GBasic

Namespace GDta

    ''' <summary>A business that ordered online (ContactType B2B), with the contract customer it was matched to.</summary>
    Public Class GB2BContact
        Inherits GContact

        Public ContractCustomer_CompanyCode As New GBString
        Public ContractCustomer_Code As New GBString
        Public PayOnCredit As New GBBoolean

        Protected Overrides Sub Read(ByVal r As DataRow)
            MyBase.Read(r)
            ContractCustomer_CompanyCode.SQLToVB(r("ContractCustomer_CompanyCode"))
            ContractCustomer_Code.SQLToVB(r("ContractCustomer_Code"))
            PayOnCredit.SQLToVB(r("PayOnCredit"))
        End Sub

        ''' <summary>Writes back the contract customer, PayOnCredit and UpdateNeeded.</summary>
        Public Overrides Function Update(ByVal GCommit As Boolean) As Boolean
            Return GGDta.Execute("UPDATE Contact SET ContractCustomer_CompanyCode=@p0, ContractCustomer_Code=@p1, PayOnCredit=@p2, UpdateNeeded=@p3 WHERE CompanyCode=@p4 AND ContactID=@p5", ContractCustomer_CompanyCode.Value, ContractCustomer_Code.Value, If(PayOnCredit.Value, 1, 0), If(UpdateNeeded.Value, 1, 0), CompanyCode.Value, ContactID.Value)
        End Function

    End Class

End Namespace
