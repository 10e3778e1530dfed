Namespace GKDLibCS.Coding.Rental

    ''' <summary>
    ''' The state of a rental division coded on a key card, written by name in print requests;
    ''' NONE is the state of a division not yet given one.
    ''' </summary>
    Public Enum DIVISION_STATE
        NONE = 0
    End Enum

End Namespace
