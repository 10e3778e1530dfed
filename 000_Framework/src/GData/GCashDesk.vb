Imports GBasic

Namespace GData

    ''' <summary>A cash desk of a company (table CashDesk), with the lock key of the licence key plugged into it.</summary>
    Public Class GCashDesk

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public LockKey As New GBString

    End Class

End Namespace
