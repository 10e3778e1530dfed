Imports GBasic

Namespace GDta

    ''' <summary>An online order integrated into the accounts: its accounting date, confirmation number and total.</summary>
    Public Class IntegrationOrder

        Public AccountingDate As New GBDate
        Public ConfirmationNumber As New GBString
        Public TotalAmount As Decimal

    End Class

End Namespace
