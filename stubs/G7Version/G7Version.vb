''' <summary>Stand-in for G7Version.exe (the database version tool): nothing to update, it ends at once.</summary>
Module G7Version

    Function Main(ByVal args As String()) As Integer
        Return 0
    End Function

End Module
