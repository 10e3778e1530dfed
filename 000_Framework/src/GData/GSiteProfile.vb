Imports GBasic

Namespace GData

    ''' <summary>
    ''' A site profile: the settings that a site fixes for its cash desks (table SiteProfile, one
    ''' row per cash desk that has one).
    ''' </summary>
    Public Class GSiteProfile

        Public CompanyCode As New GBString
        Public CashDeskCode As New GBString

        ''' <summary>The profile of this machine's cash desk; Nothing when it has none.</summary>
        Public Shared Function FindProfileOfCurrentCashDesk() As GSiteProfile
            Dim desk As GCashDesk = Nothing
            If Not GDGlobal.GD.FindMyLocalCashDesk(GDGlobal.GD.CompanyCode, desk) Then Return Nothing
            If GDataProxy.Find("SiteProfile", "CompanyCode", desk.CompanyCode.Value, "CashDeskCode", desk.Code) Is Nothing Then Return Nothing
            Return New GSiteProfile With {.CompanyCode = desk.CompanyCode, .CashDeskCode = desk.Code}
        End Function

    End Class

End Namespace
