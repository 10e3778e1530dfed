Namespace GAutomat

    ''' <summary>The key dispenser model beside an Evolis printer.</summary>
    Public Enum EvoKDModel
        Evo_NT_SP = 0
        Evo_SK = 1
    End Enum

End Namespace
