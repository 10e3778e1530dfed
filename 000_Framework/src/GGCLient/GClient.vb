Imports GBasic

Namespace GGCLient

    ''' <summary>A client of the clients' database (table Client).</summary>
    Public Class GClient

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Name As New GBString
        Public SurName As New GBString
        Public Sex As New GBString
        Public BirthDate As New GBDate
        Public MobilNumber As New GBString
        Public TelephonNumber As New GBString
        Public Mail As New GBString
        Public Mailing As New GBBoolean
        Public NPAI As New GBBoolean
        Public CExternalRef As New GBString
        Public Address1 As New GBString
        Public Address2 As New GBString
        Public Address3 As New GBString
        Public Address4 As New GBString
        Public Town As New GBString
        Public PostCode As New GBString
        Public Country_ListCode As New GBString
        Public Nationality_ListCode As New GBString
        Public ClientType As New GBString
        Public ContractCustomer_Code As New GBString
        Public ContractCustomer_CompanyCode As New GBString
        Public CardQuantity As Integer
        ''' <summary>The day the client was created (the date of the order that brought it).</summary>
        Public CreationDate As New GBDate

        ''' <summary>Writes the client over its row; in one transaction when GCommit is set.</summary>
        Public Function Update(ByVal GCommit As Boolean) As Boolean
            Return GGCGlobal.GGC.WriteRow("Client", Me, GCommit, {"CompanyCode", "Code"})
        End Function

        ''' <summary>Adds the client, created on orderDate (today when none is given); in one transaction when GCommit is set.</summary>
        Public Function AddNew(ByVal GCommit As Boolean, Optional ByVal OrderDate As GBDate = Nothing) As Boolean
            CreationDate.Value = If(OrderDate Is Nothing, Today, OrderDate.Value)
            Return GGCGlobal.GGC.WriteRow("Client", Me, GCommit)
        End Function

    End Class

End Namespace
