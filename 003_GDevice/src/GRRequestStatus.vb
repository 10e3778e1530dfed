Imports GKDLibCS.Coding.Rental
Imports SkiData.FiscalDeviceInterface

'/--------------------------------------------------------------------------------------\ 
'/  TYPE                 : Request.GRRequestStatus
'/  ROLE                 : Structure for "status" Request infos
'/--------------------------------------------------------------------------------------\ 
Public Class GRRequestStatus
    ''' <summary>
    ''' A status snapshot. DDate starts at the creation time.
    ''' </summary>
    Public DDate As New GBasic.GBDate                                     ' date
    Public Status As GDeclaration.ERequestStatus                          ' define in ePrinterStat, status of processing account
    Public StatusText As String                                           ' Status as string
    Public NumberOfPrinted As Short                                       ' num of printed
    Public Quantity As Short                                              ' Quantity to print
    '/  NOM FUNCTION       : Class_Initialize
    '/  ROLE               : Initialize class
    '/  DATE CREATION      : 03/01/2018
    '/  DATE MODIFICATION  : 03/01/2018
    '/--------------------------------------------------------------------------------------\ 
    Private Sub Class_Initialize_Renamed()
        DDate.Value = Now
        Status = GDeclaration.ERequestStatus.ERSNone
        StatusText = ""
        NumberOfPrinted = 0
        ' Starts at 0, unlike GRequest.Quantity, which starts at 1. Callers must set it before
        ' use.
        Quantity = 0
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
End Class
