Imports GBasic

Namespace GData

    ''' <summary>A model of cash desk (table CashDeskModel): a point where orders can be picked up.</summary>
    Public Class GCashDeskModel

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString

    End Class

End Namespace
