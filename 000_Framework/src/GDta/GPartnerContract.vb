Imports GBasic

Namespace GDta

    ''' <summary>A partner's right to sell a contract (table PartnerContract), and the contract's published tickets.</summary>
    Public Class GPartnerContract

        ''' <summary>
        ''' Find fills all four codes, but GetPublishedTicket filters only by the contract pair.
        ''' Those two must be set, by Find or directly, before GetPublishedTicket is called.
        ''' </summary>
        Public Partner_CompanyCode As New GBString
        Public Partner_Code As New GBString
        Public Contract_CompanyCode As New GBString
        Public Contract_Code As New GBString

        Public Function Find(ByVal partnerCompanyCode As GBString, ByVal partnerCode As GBString, ByVal contractCompanyCode As GBString, ByVal contractCode As GBString) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT * FROM PartnerContract WHERE Partner_CompanyCode=@p0 AND Partner_Code=@p1 AND Contract_CompanyCode=@p2 AND Contract_Code=@p3", partnerCompanyCode.Value, partnerCode.Value, contractCompanyCode.Value, contractCode.Value)
            ' When no row matches, the fields keep what they held before the call.
            If r Is Nothing Then Return False
            Partner_CompanyCode.SQLToVB(r("Partner_CompanyCode"))
            Partner_Code.SQLToVB(r("Partner_Code"))
            Contract_CompanyCode.SQLToVB(r("Contract_CompanyCode"))
            Contract_Code.SQLToVB(r("Contract_Code"))
            Return True
        End Function

        ''' <summary>The contract's published ticket for a product, consumer category and price category; False (GB.Error filled) when there is none.</summary>
        Public Function GetPublishedTicket(ByVal productID As GBString, ByVal consumerCategoryID As GBString, ByVal priceCategoryID As GBString, ByRef publishedTicket As GPublishedTicket) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT * FROM PublishedTicket WHERE Contract_CompanyCode=@p0 AND Contract_Code=@p1 AND ProductID=@p2 AND ConsumerCategoryID=@p3 AND PriceCategoryID=@p4", Contract_CompanyCode.Value, Contract_Code.Value, productID.Value, consumerCategoryID.Value, priceCategoryID.Value)
            If r Is Nothing Then
                ' The context joins contract, product, consumer category and price category with
                ' "|", for example "C1|P7|AD|N", so the missing combination can be read back from
                ' GB.Error.
                GBGlobal.GB.Error.InitWithString("No published ticket for the product.", GBasic.GDeclaration.EErrorLevel.EError, "GPartnerContract", "GetPublishedTicket", Contract_Code.Value & "|" & productID.Value & "|" & consumerCategoryID.Value & "|" & priceCategoryID.Value)
                Return False
            End If
            ' A ticket the caller passes in is filled in place, so other references to it see the
            ' new values. Only Nothing is replaced by a new one.
            If publishedTicket Is Nothing Then publishedTicket = New GPublishedTicket
            publishedTicket.Read(r)
            Return True
        End Function

    End Class

End Namespace
