Imports GKDLibCS.Coding.Rental
Imports SkiData.FiscalDeviceInterface

'/--------------------------------------------------------------------------------------\ 
'/  TYPE                 : Request.GRRental
'/  ROLE                 : Structure for rental 
'/--------------------------------------------------------------------------------------\ 
Public Class GRRental
    ''' <summary>
    ''' One rented article on a division. TicketCode may be Nothing when no coupon applies.
    ''' </summary>
    Public Division           As Short                        ' Division number
    Public DivisionState As GKDLibCS.Coding.Rental.DIVISION_STATE  ' Division state
    Public ArticleCode        As Integer                      ' Article id
    Public Stick As Boolean                                   ' true if the division needs to be coded on the keycard
    Public TicketCode As String                               ' coupon code valid for this item if applicable
End Class
