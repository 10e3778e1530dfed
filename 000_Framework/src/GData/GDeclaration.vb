Namespace GData

    Public Module GDeclaration

    End Module

End Namespace
