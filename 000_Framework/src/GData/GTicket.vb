Imports GBasic

Namespace GData

    ''' <summary>A ticket of the reference database (table Ticket), as GD.FindTicket and GDataProxy.GetTicket read it.</summary>
    Public Class GTicket

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public MinUnit As Short
        Public Unit_Code As New GBString
        Public Unit_CompanyCode As New GBString
        Public ProductType_Code As New GBString
        Public ProductType_CompanyCode As New GBString
        Public CustomerType_Code As New GBString
        Public CustomerType_CompanyCode As New GBString
        Public UsedForStock As New GBBoolean

    End Class

End Namespace
