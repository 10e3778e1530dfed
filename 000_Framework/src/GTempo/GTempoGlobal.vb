Namespace GTempo

    ''' <summary>The prepaid card component (Tempo).</summary>
    Public Class GTempoGlobal

        ''' <summary>
        ''' One instance for the process; GetCardComponent hands every caller this same card
        ''' database object.
        ''' </summary>
        Private Shared ReadOnly mCard As New GGTEMPO

        Public Shared Function GetCardComponent() As GGTEMPO
            Return mCard
        End Function

    End Class

End Namespace
