Imports GBasic

Namespace GDta

    ''' <summary>
    ''' An online order: a row of table [Order] of the online-order database, keyed by InternalRef. Its
    ''' AccountingDate stays null until the order is turned into sales.
    ''' </summary>
    Public Class GOrder

        Public InternalRef As New GBString
        Public OrderID As New GBString
        Public ConfirmationNumber As New GBString
        Public VoucherNumber As New GBString
        Public Contract_CompanyCode As New GBString
        Public Contract_Code As New GBString
        Public Partner_CompanyCode As New GBString
        Public Partner_Code As New GBString
        Public TicketSellerID As New GBString
        Public Contact_CompanyCode As New GBString
        Public Contact_ContactID As New GBString
        Public PaymentTransactionCode As New GBString
        Public OrderDate As New GBDate
        Public InsertDate As New GBDate
        Public AccountingDate As New GBDate

        ''' <summary>Reads the order with that internal reference; False when there is none.</summary>
        Public Function Find(ByVal internalRef As GBString) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT * FROM [Order] WHERE InternalRef=@p0", internalRef.Value)
            If r Is Nothing Then Return False
            Me.InternalRef.SQLToVB(r("InternalRef"))
            OrderID.SQLToVB(r("OrderID"))
            ConfirmationNumber.SQLToVB(r("ConfirmationNumber"))
            VoucherNumber.SQLToVB(r("VoucherNumber"))
            Contract_CompanyCode.SQLToVB(r("Contract_CompanyCode"))
            Contract_Code.SQLToVB(r("Contract_Code"))
            Partner_CompanyCode.SQLToVB(r("Partner_CompanyCode"))
            Partner_Code.SQLToVB(r("Partner_Code"))
            TicketSellerID.SQLToVB(r("TicketSellerID"))
            Contact_CompanyCode.SQLToVB(r("Contact_CompanyCode"))
            Contact_ContactID.SQLToVB(r("Contact_ContactID"))
            PaymentTransactionCode.SQLToVB(r("PaymentTransactionCode"))
            OrderDate.SQLToVB(r("OrderDate"))
            InsertDate.SQLToVB(r("InsertDate"))
            AccountingDate.SQLToVB(r("AccountingDate"))
            Return True
        End Function

        ''' <summary>Writes the order's accounting date back (the rest of the order is the sale channel's).</summary>
        Public Function Update(ByVal GCommit As Boolean) As Boolean
            Return GGDta.Execute("UPDATE [Order] SET AccountingDate=@p0 WHERE InternalRef=@p1", GGBasic.DateParam(AccountingDate), InternalRef.Value)
        End Function

        ''' <summary>The order's items (table OrderItem), in their order; replaces what items held.</summary>
        Public Function GetAllOrderItems(ByRef items As GCollectionGOrderItem) As Boolean
            If items Is Nothing Then items = New GCollectionGOrderItem
            items.Clear()
            Dim rows As DataTable = GGDta.Query("SELECT * FROM OrderItem WHERE Order_InternalRef=@p0 ORDER BY OrderItemID", InternalRef.Value)
            If rows Is Nothing Then Return False
            For Each r As DataRow In rows.Rows
                Dim item As New GOrderItem
                item.Read(r)
                items.Add(item, item.OrderItemID.Value)
            Next
            Return True
        End Function

        ''' <summary>The order's attributes (table OrderAttribute); replaces what attributes held.</summary>
        Public Function GetAllAttributes(ByRef attributes As GGenericCollection(Of GOrderAttribute)) As Boolean
            Return GOrderAttribute.ReadAll(attributes, "OrderAttribute", "Order_InternalRef=@p0", InternalRef.Value)
        End Function

    End Class

End Namespace
