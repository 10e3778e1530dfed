Imports GBasic

Namespace GData

    ''' <summary>A validity of a ticket (table Validity).</summary>
    Public Class GValidity

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString

    End Class

End Namespace
