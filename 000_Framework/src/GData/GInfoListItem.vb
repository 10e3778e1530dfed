Imports GBasic

Namespace GData

    ''' <summary>An item of an info list (table InfoListItem).</summary>
    Public Class GInfoListItem

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString

    End Class

End Namespace
