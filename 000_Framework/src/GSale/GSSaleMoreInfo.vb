Imports GBasic

Namespace GSale

    ''' <summary>
    ''' An information given with a sale (table SSaleMoreInfo of a shift file): Code names the
    ''' information, NumOrder the ticket of the sale it is for.
    ''' </summary>
    Public Class GSSaleMoreInfo

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Info As New GBString
        Public NumOrder As Short
        Public Quantity As Integer
        ''' <summary>The information is kept with the sale (the accounts take it over).</summary>
        Public Store As New GBBoolean

    End Class

End Namespace
