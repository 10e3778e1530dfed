Namespace GBasic

    Public Interface IDatabaseConfigurator

    End Interface

End Namespace
