' Declares the ticket-code entries attached to a request. GRTicketCode carries one coupon's code,
' validity, price, permission data and domain number, and is kept in GCollectionGRTicketCode.
' GTicketItem pairs an identifier with a version. GRequest reads the domain number of the entry at
' index 1 as its pool number.
Imports GKDLibCS.Coding.Rental
Imports SkiData.FiscalDeviceInterface


Public Class GCollectionGRTicketCode
    Inherits GBasic.GGenericCollection(Of GRTicketCode)

End Class
Public Class GRTicketCode
    Public TicketCode As String = String.Empty
    ' value pass at Print function  for coupon  
    Public StartValidity As Date
    Public EndValidity As Date
    Public Price As Double
    Public NumberOfUnit As Integer
    Public PermissionType As Integer
    Public PermissionUPID As String
    Public PermissionSerialNumber As String
    Public OrderItemId As String
    Public DomainNumber As Integer
    Public TicketItem As GTicketItem
End Class


Public Class GTicketItem
    Public Id As String
    Public Version As Integer
    Public Sub New(id As String, ver As Integer)
        Me.Id = id
        Me.Version = ver
    End Sub
    Public Sub New()
    End Sub
End Class
