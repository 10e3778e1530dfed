Namespace GAutomat

    ''' <summary>The enums of GAutomat.</summary>
    Public Module GDeclaration

        ''' <summary>The ticket printer of a vending machine.</summary>
        Public Enum EAutPrinterType
            NotSpecified = 0
            Evolis = 1
            EvolisColibri = 2
            EvoANZ = 3
            KamposIDCard = 4
            InternalEvolis = 5
            Kampos = 6
            KamposPaper = 7
            EvoOki = 8
        End Enum

    End Module

End Namespace
