Imports GBasic

Namespace GDta

    ''' <summary>
    ''' A ticket item: one person's ticket of an order item, a row of table TicketItem (keyed by
    ''' Order_InternalRef and TicketItemID). The sales write back its ticket number, control numbers and
    ''' IntegrationStatus.
    ''' </summary>
    Public Class GTicketItem

        ''' <summary>
        ''' Order_InternalRef and TicketItemID select the row for both Update and GetAllAttributes.
        ''' OrderItemID is in neither filter.
        ''' </summary>
        Public Order_InternalRef As New GBString
        Public OrderItemID As New GBString
        Public TicketItemID As New GBString
        Public Contact_CompanyCode As New GBString
        Public Contact_ContactID As New GBString
        Public IntegrationStatus As GDeclaration.EIntegrationStatus
        Public IsCanceled As New GBBoolean
        Public TicketNumber As Integer
        Public Identification As New GBString
        Public IdentificationType As GDeclaration.EIdentificationType
        Public ReservationNumber As New GBString
        Public ACReservationNumber As New GBString
        Public PermissionSerialNumber As New GBString
        Public ACPermissionSerialNumber As New GBString
        Public ErrorCode As Integer
        Public ErrorMessage As New GBString

        ''' <summary>A booking without a data carrier: its carrier is not known.</summary>
        Public ReadOnly Property IsBookingWithoutDataCarrier() As Boolean
            Get
                Return IdentificationType = GDeclaration.EIdentificationType.UnknowedIdentification
            End Get
        End Property

        ''' <summary>
        ''' Columns are read by name, so a missing column throws. A null numeric or enum column
        ''' becomes "" and then 0 through Val.
        ''' </summary>
        Friend Sub Read(ByVal r As DataRow)
            Order_InternalRef.SQLToVB(r("Order_InternalRef"))
            OrderItemID.SQLToVB(r("OrderItemID"))
            TicketItemID.SQLToVB(r("TicketItemID"))
            Contact_CompanyCode.SQLToVB(r("Contact_CompanyCode"))
            Contact_ContactID.SQLToVB(r("Contact_ContactID"))
            IntegrationStatus = CType(Val(r("IntegrationStatus") & ""), GDeclaration.EIntegrationStatus)
            IsCanceled.SQLToVB(r("IsCanceled"))
            ' CInt of Val turns "" into 0 and rounds a fraction half to even.
            TicketNumber = CInt(Val(r("TicketNumber") & ""))
            Identification.SQLToVB(r("Identification"))
            IdentificationType = CType(Val(r("IdentificationType") & ""), GDeclaration.EIdentificationType)
            ReservationNumber.SQLToVB(r("ReservationNumber"))
            ACReservationNumber.SQLToVB(r("ACReservationNumber"))
            PermissionSerialNumber.SQLToVB(r("PermissionSerialNumber"))
            ACPermissionSerialNumber.SQLToVB(r("ACPermissionSerialNumber"))
            ErrorCode = CInt(Val(r("ErrorCode") & ""))
            ErrorMessage.SQLToVB(r("ErrorMessage"))
        End Sub

        ''' <summary>Writes the ticket item back, found by its order and TicketItemID (its item stays the one stored).</summary>
        Public Function Update(ByVal GCommit As Boolean) As Boolean
            ' Values bind by position to @p0 through @p14, so the SET and WHERE lists and the
            ' argument list must stay in the same order. IsCanceled is written as 1 or 0 and the
            ' two enums as their numbers, the forms Read converts back. OrderItemID is neither set
            ' nor filtered on, so the row stays under the item it was stored with.
            Return GGDta.Execute("UPDATE TicketItem SET Contact_CompanyCode=@p0, Contact_ContactID=@p1, IntegrationStatus=@p2, IsCanceled=@p3, TicketNumber=@p4, Identification=@p5, IdentificationType=@p6, ReservationNumber=@p7, ACReservationNumber=@p8, PermissionSerialNumber=@p9, ACPermissionSerialNumber=@p10, ErrorCode=@p11, ErrorMessage=@p12 WHERE Order_InternalRef=@p13 AND TicketItemID=@p14",
                Contact_CompanyCode.Value, Contact_ContactID.Value, CInt(IntegrationStatus), If(IsCanceled.Value, 1, 0), TicketNumber, Identification.Value, CInt(IdentificationType), ReservationNumber.Value, ACReservationNumber.Value, PermissionSerialNumber.Value, ACPermissionSerialNumber.Value, ErrorCode, ErrorMessage.Value, Order_InternalRef.Value, TicketItemID.Value)
        End Function

        ''' <summary>The ticket item's attributes (table TicketItemAttribute); replaces what attributes held.</summary>
        Public Function GetAllAttributes(ByRef attributes As GGenericCollection(Of GTicketItemAttribute)) As Boolean
            ' The filter uses TicketItemID directly with the order, so a ticket item reads its own
            ' attributes whichever order item it sits under.
            Return GOrderAttribute.ReadAll(attributes, "TicketItemAttribute", "Order_InternalRef=@p0 AND TicketItemID=@p1", Order_InternalRef.Value, TicketItemID.Value)
        End Function

    End Class

End Namespace
