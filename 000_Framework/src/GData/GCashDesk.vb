Imports GBasic

Namespace GData

    ''' <summary>A cash desk of a company (table CashDesk), with the lock key of the licence key plugged into it.</summary>
    Public Class GCashDesk

        Public CompanyCode As New GBString
        Public Code As New GBString
        Public Label As New GBString
        Public LockKey As New GBString
        Public TypeCode As New GBLong

        Public Enum ECashDeskType
            ECashDesk = GDeclaration.ECashDeskType.ECashDesk
            ECentral = GDeclaration.ECashDeskType.ECentral
            EAdmin = GDeclaration.ECashDeskType.EAdmin
        End Enum

        Public Function TypeCodeIs(ByVal type As GDeclaration.ECashDeskType) As Boolean
            Return TypeCode.Value = type
        End Function

    End Class

End Namespace
