Namespace GSafe

    ''' <summary>GSafe's global object. The programs 004 and 005 only create it; its services come with the parts that call them.</summary>
    Public Class GSGlobal

    End Class

End Namespace
