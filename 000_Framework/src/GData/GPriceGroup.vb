Imports GBasic

Namespace GData

    ''' <summary>A price group (table PriceGroup).</summary>
    Public Class GPriceGroup

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString

    End Class

End Namespace
