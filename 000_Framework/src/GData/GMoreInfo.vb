Imports GBasic

Namespace GData

    ''' <summary>An extra information of a sale (table MoreInfo).</summary>
    Public Class GMoreInfo

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public MIType As Integer

    End Class

End Namespace
