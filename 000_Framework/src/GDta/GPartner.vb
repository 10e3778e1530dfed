Imports GBasic

Namespace GDta

    ''' <summary>
    ''' A partner of the online sale channel (table Partner): its orders are sold at its cash desk by
    ''' its user; Anonymous_* names the contact its anonymous orders carry.
    ''' </summary>
    Public Class GPartner

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public CashDeskCode As New GBString
        Public UserCode As New GBString
        Public Anonymous_CompanyCode As New GBString
        Public Anonymous_ContactID As New GBString

        Public Function Find(ByVal companyCode As GBString, ByVal code As GBString) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT * FROM Partner WHERE CompanyCode=@p0 AND Code=@p1", companyCode.Value, code.Value)
            If r Is Nothing Then Return False
            Me.CompanyCode.SQLToVB(r("CompanyCode"))
            Me.Code.SQLToVB(r("Code"))
            CashDeskCode.SQLToVB(r("CashDeskCode"))
            UserCode.SQLToVB(r("UserCode"))
            Anonymous_CompanyCode.SQLToVB(r("Anonymous_CompanyCode"))
            Anonymous_ContactID.SQLToVB(r("Anonymous_ContactID"))
            Return True
        End Function

        ''' <summary>The order item with that ID among the partner's orders, and its order; False when there is none.</summary>
        Public Function GetOrderItemData(ByVal orderItemID As GBString, ByRef order As GOrder, ByRef orderItem As GOrderItem) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT I.* FROM OrderItem I INNER JOIN [Order] O ON O.InternalRef=I.Order_InternalRef WHERE O.Partner_CompanyCode=@p0 AND O.Partner_Code=@p1 AND I.OrderItemID=@p2", CompanyCode.Value, Code.Value, orderItemID.Value)
            If r Is Nothing Then Return False
            If orderItem Is Nothing Then orderItem = New GOrderItem
            orderItem.Read(r)
            If order Is Nothing Then order = New GOrder
            Return order.Find(orderItem.Order_InternalRef)
        End Function

    End Class

End Namespace
