' Extends the order and order-item types with in-memory collections, so an order can hold its
' items and each item its ticket items. IntegrationOrderItem is filled field by field from a plain
' order item or from itself. Its TicketItems are loaded through the base class.
Option Strict Off
Option Explicit On
Imports GSDControl
Imports GData
Imports GBasic
Imports GCard
Imports GBCard
Imports GKDLibCS

Public Class IntegrationOrder
    Inherits GDta.GOrder
    Public OrderItems As New GBasic.GGenericCollection(Of IntegrationOrderItem)

End Class

Public Class IntegrationOrderItem
    Inherits GDta.GOrderItem
    Public TicketItems As New GBasic.GGenericCollection(Of GDta.GTicketItem)

    ''' <summary>
    ''' Passes this item's TicketItems collection to the base loader and returns that loader's
    ''' success flag.
    ''' </summary>
    Public Function GetAllTicketItems() As Boolean
        Return MyBase.GetAllTicketItems(TicketItems)
    End Function

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the plain order item's fields one by one. TicketItems starts as a new empty
    ''' collection and is not filled here.
    ''' </summary>
    Public Sub New(ByVal go As GDta.GOrderItem)
        MyBase.New()

        Me.Order_InternalRef.Value = go.Order_InternalRef.Value
        Me.OrderItemID.Value = go.OrderItemID.Value
        Me.Contact_CompanyCode.Value = go.Contact_CompanyCode.Value
        Me.Contact_ContactID.Value = go.Contact_ContactID.Value
        Me.ProductID.Value = go.ProductID.Value
        Me.ConsumerCategoryID.Value = go.ConsumerCategoryID.Value
        Me.PriceCategoryID.Value = go.PriceCategoryID.Value
        Me.MainOrderItemID.Value = go.MainOrderItemID.Value
        Me.ValidityStartDate.Value = go.ValidityStartDate.Value
        Me.TicketPrice.Value = go.TicketPrice.Value
        Me.Quantity = go.Quantity
        Me.CurrencyCode.Value = go.CurrencyCode.Value
        Me.IsDepotTicket.Value = go.IsDepotTicket.Value
        Me.OperationType = go.OperationType
        Me.CanceledQuantity = go.CanceledQuantity
        Me.OrderType = go.OrderType
        Me.IntegrationStatus = go.IntegrationStatus
        Me.OrderItemType = go.OrderItemType
        Me.ReservationNumber.Value = go.ReservationNumber.Value
        Me.ErrorCode = go.ErrorCode
        Me.ErrorMessage.Value = go.ErrorMessage.Value
        Me.SuccessfulFlag = go.SuccessfulFlag

    End Sub
    ''' <summary>
    ''' Builds a new item and copies the order fields one by one into it.
    ''' </summary>
    Public Function Clone() As IntegrationOrderItem
        Dim ret As New IntegrationOrderItem

        ret.Order_InternalRef.Value = Me.Order_InternalRef.Value
        ret.OrderItemID.Value = Me.OrderItemID.Value
        ret.Contact_CompanyCode.Value = Me.Contact_CompanyCode.Value
        ret.Contact_ContactID.Value = Me.Contact_ContactID.Value
        ret.ProductID.Value = Me.ProductID.Value
        ret.ConsumerCategoryID.Value = Me.ConsumerCategoryID.Value
        ret.PriceCategoryID.Value = Me.PriceCategoryID.Value
        ret.MainOrderItemID.Value = Me.MainOrderItemID.Value
        ret.ValidityStartDate.Value = Me.ValidityStartDate.Value
        ret.TicketPrice.Value = Me.TicketPrice.Value
        ret.Quantity = Me.Quantity
        ret.CurrencyCode.Value = Me.CurrencyCode.Value
        ret.IsDepotTicket.Value = Me.IsDepotTicket.Value
        ret.OperationType = Me.OperationType
        ret.CanceledQuantity = Me.CanceledQuantity
        ret.OrderType = Me.OrderType
        ret.IntegrationStatus = Me.IntegrationStatus
        ret.OrderItemType = Me.OrderItemType
        ret.ReservationNumber.Value = Me.ReservationNumber.Value
        ret.ErrorCode = Me.ErrorCode
        ret.ErrorMessage.Value = Me.ErrorMessage.Value

        ' The collection is assigned by reference, so the clone and the original share one
        ' TicketItems. Adding or removing ticket items through either one shows in both.
        ret.TicketItems = Me.TicketItems
        Return ret
    End Function
End Class
