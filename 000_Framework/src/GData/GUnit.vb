Imports GBasic

Namespace GData

    ''' <summary>A unit of tickets (table Unit).</summary>
    Public Class GUnit

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString

    End Class

End Namespace
