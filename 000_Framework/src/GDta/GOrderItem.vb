Imports GBasic

Namespace GDta

    ''' <summary>
    ''' An item of an online order: a row of table OrderItem (keyed by Order_InternalRef and
    ''' OrderItemID): a product bought Quantity times, its ticket items one per person. An add-on
    ''' names its main item in MainOrderItemID ("0" for a main item).
    ''' </summary>
    Public Class GOrderItem

        Public Enum OrderItemTypeEnum
            TICKET_ITEM = 0
            GroupItem = 1
        End Enum

        Public Order_InternalRef As New GBString
        Public OrderItemID As New GBString
        Public MainOrderItemID As New GBString
        Public Contact_CompanyCode As New GBString
        Public Contact_ContactID As New GBString
        Public ProductID As New GBString
        Public ConsumerCategoryID As New GBString
        Public PriceCategoryID As New GBString
        Public ValidityStartDate As New GBDate
        Public TicketPrice As New GBDouble
        Public Quantity As Integer
        Public CanceledQuantity As Integer
        Public CurrencyCode As New GBString
        Public IsDepotTicket As New GBBoolean
        Public OperationType As GDeclaration.EOperationType
        Public OrderType As GDeclaration.EOrderType
        Public OrderItemType As OrderItemTypeEnum
        Public IntegrationStatus As GDeclaration.EIntegrationStatus
        Public ReservationNumber As New GBString
        Public SuccessfulFlag As Boolean
        Public ErrorCode As Integer
        Public ErrorMessage As New GBString

        ''' <summary>
        ''' Each column is read by name, so the row must carry all of them. For numeric and enum
        ''' columns, appending "" turns a DBNull into "", which Val reads as 0. A null OrderItemType
        ''' therefore becomes TICKET_ITEM.
        ''' </summary>
        Friend Sub Read(ByVal r As DataRow)
            Order_InternalRef.SQLToVB(r("Order_InternalRef"))
            OrderItemID.SQLToVB(r("OrderItemID"))
            MainOrderItemID.SQLToVB(r("MainOrderItemID"))
            Contact_CompanyCode.SQLToVB(r("Contact_CompanyCode"))
            Contact_ContactID.SQLToVB(r("Contact_ContactID"))
            ProductID.SQLToVB(r("ProductID"))
            ConsumerCategoryID.SQLToVB(r("ConsumerCategoryID"))
            PriceCategoryID.SQLToVB(r("PriceCategoryID"))
            ValidityStartDate.SQLToVB(r("ValidityStartDate"))
            TicketPrice.SQLToVB(r("TicketPrice"))
            ' Val reads only the leading number, so "12abc" gives 12. CInt rounds half to even, so
            ' 2.5 gives 2.
            Quantity = CInt(Val(r("Quantity") & ""))
            CanceledQuantity = CInt(Val(r("CanceledQuantity") & ""))
            CurrencyCode.SQLToVB(r("CurrencyCode"))
            IsDepotTicket.SQLToVB(r("IsDepotTicket"))
            OperationType = CType(Val(r("OperationType") & ""), GDeclaration.EOperationType)
            OrderType = CType(Val(r("OrderType") & ""), GDeclaration.EOrderType)
            OrderItemType = CType(Val(r("OrderItemType") & ""), OrderItemTypeEnum)
            IntegrationStatus = CType(Val(r("IntegrationStatus") & ""), GDeclaration.EIntegrationStatus)
            ReservationNumber.SQLToVB(r("ReservationNumber"))
            ' The DBNull test comes first because CBool would throw on a DBNull. A null flag reads
            ' as False.
            SuccessfulFlag = Not IsDBNull(r("SuccessfulFlag")) AndAlso CBool(r("SuccessfulFlag"))
            ErrorCode = CInt(Val(r("ErrorCode") & ""))
            ErrorMessage.SQLToVB(r("ErrorMessage"))
        End Sub

        ''' <summary>The item's own ID in the database: a split copy's "&lt;id&gt;##n" is the item &lt;id&gt;.</summary>
        Friend Shared Function StoredID(ByVal id As String) As String
            ' A split copy's ID such as "17##2" has "##" at index 2, so "17" is returned. An ID
            ' without "##", including "", comes back unchanged. Only the first "##" counts:
            ' "a##b##c" gives "a".
            Dim i As Integer = id.IndexOf("##", StringComparison.Ordinal)
            If i < 0 Then Return id
            Return id.Substring(0, i)
        End Function

        ''' <summary>The item's ticket items (table TicketItem), in their order; replaces what ticketItems held.</summary>
        Public Function GetAllTicketItems(ByRef ticketItems As GGenericCollection(Of GTicketItem)) As Boolean
            ' Because the collection is passed ByRef, the caller gets the new collection made for
            ' Nothing. Clearing it before the query means a failed query returns False with the
            ' collection empty, not holding stale items.
            If ticketItems Is Nothing Then ticketItems = New GGenericCollection(Of GTicketItem)
            ticketItems.Clear()
            ' This query uses OrderItemID as it stands, without StoredID, so a split copy's
            ' "<id>##n" is matched as written.
            Dim rows As DataTable = GGDta.Query("SELECT * FROM TicketItem WHERE Order_InternalRef=@p0 AND OrderItemID=@p1 ORDER BY TicketItemID", Order_InternalRef.Value, OrderItemID.Value)
            ' Nothing means the query itself failed. An item with no ticket items gets an empty
            ' table, an empty collection and True.
            If rows Is Nothing Then Return False
            For Each r As DataRow In rows.Rows
                Dim t As New GTicketItem
                t.Read(r)
                ticketItems.Add(t)
            Next
            Return True
        End Function

        ''' <summary>The item's attributes (table OrderItemAttribute); replaces what attributes held.</summary>
        Public Function GetAllAttributes(ByRef attributes As GGenericCollection(Of GOrderItemAttribute)) As Boolean
            ' StoredID makes a split copy read the attributes stored under the item it was split
            ' from.
            Return GOrderAttribute.ReadAll(attributes, "OrderItemAttribute", "Order_InternalRef=@p0 AND OrderItemID=@p1", Order_InternalRef.Value, StoredID(OrderItemID.Value))
        End Function

        ''' <summary>Writes the item's IntegrationStatus (a split copy writes that of the item it was split from).</summary>
        Public Function UpdateIntegrationStatus(ByVal GCommit As Boolean) As Boolean
            ' The enum is written as its number, which Read turns back into the enum through Val.
            ' StoredID sends a split copy's status to the stored row.
            Return GGDta.Execute("UPDATE OrderItem SET IntegrationStatus=@p0 WHERE Order_InternalRef=@p1 AND OrderItemID=@p2", CInt(IntegrationStatus), Order_InternalRef.Value, StoredID(OrderItemID.Value))
        End Function

        ''' <summary>A copy of the item's fields.</summary>
        Public Function Clone() As GOrderItem
            ' MemberwiseClone leaves the copy sharing the original's GBString, GBDate, GBDouble
            ' and GBBoolean objects. The loop gives each of those fields a new object with the
            ' same Value, so setting a value on the copy leaves the original unchanged. Integers,
            ' enums and Booleans are value types and are already separate after MemberwiseClone.
            Dim c As GOrderItem = CType(MemberwiseClone(), GOrderItem)
            For Each f As Reflection.FieldInfo In GetType(GOrderItem).GetFields()
                Dim v As Object = f.GetValue(Me)
                ' A wrapper field that holds Nothing fails every TypeOf test, so it stays Nothing
                ' in the copy. Any other field type keeps what MemberwiseClone gave it.
                If TypeOf v Is GBString Then
                    f.SetValue(c, New GBString(CType(v, GBString).Value))
                ElseIf TypeOf v Is GBDate Then
                    f.SetValue(c, New GBDate(CType(v, GBDate).Value))
                ElseIf TypeOf v Is GBDouble Then
                    f.SetValue(c, New GBDouble(CType(v, GBDouble).Value))
                ElseIf TypeOf v Is GBBoolean Then
                    f.SetValue(c, New GBBoolean(CType(v, GBBoolean).Value))
                End If
            Next
            Return c
        End Function

    End Class

End Namespace
