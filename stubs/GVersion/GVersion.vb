''' <summary>Stand-in for GVersion.exe (the database version tool): nothing to update, it ends at once.</summary>
Module GVersion

    Function Main(ByVal args As String()) As Integer
        Return 0
    End Function

End Module
