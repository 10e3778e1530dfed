Namespace GSale

    Public Module GDeclaration

    End Module

End Namespace
