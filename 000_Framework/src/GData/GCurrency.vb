Imports GBasic

Namespace GData

    ''' <summary>A currency of GData (table Currency): its code and label.</summary>
    Public Class GCurrency

        Public Code As New GBString
        Public Label As New GBString

    End Class

End Namespace
