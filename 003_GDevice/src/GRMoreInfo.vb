' Holds one extra key/value entry attached to a request, identified by a company code and a code.
' GRequest keeps these entries in RMoreInfos and adds them through AddMoreInfo, which skips a code
' already present. FindMoreInfo looks them up by both keys.
Imports GKDLibCS.Coding.Rental
Imports SkiData.FiscalDeviceInterface

'/--------------------------------------------------------------------------------------\ 
'/  TYPE                 : Request.GRMoreInfo
'/  ROLE                 : Structure for "more" Request infos
'/--------------------------------------------------------------------------------------\ 
Public Class GRMoreInfo
    Public CompanyCode As String                                     ' company for info
    Public Code As String                                            ' identifier
    Public Value As String                                           ' value
    Public Sub New()
    End Sub
    Public Sub New(ByVal companyCode As String, ByVal code As String, ByVal value As String)
        Me.CompanyCode = companyCode
        Me.Code = code
        Me.Value = value
    End Sub
End Class
