Namespace GData

    ''' <summary>The enums of GData.</summary>
    Public Module GDeclaration

        ''' <summary>What a cash desk is (CashDesk.TypeCode): a sale desk, the central desk, the administration desk.</summary>
        Public Enum ECashDeskType
            ECashDesk = 0
            ECentral = 1
            EAdmin = 2
        End Enum

        ''' <summary>The databases that a site profile can fix for its cash desks.</summary>
        Public Enum EDatabaseDescriptor
            EDADatabase = 1
            EDBPrintGlob = 2
            EDIBuyer = 3
            EDIGlobal = 4
        End Enum

    End Module

End Namespace
