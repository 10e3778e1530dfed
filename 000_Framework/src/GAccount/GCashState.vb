Imports GBasic

Namespace GAccount

    ''' <summary>A shift as accounting holds it: one row of table CashState.</summary>
    Public Class GCashState

        ''' <summary>Flags: 1 locked, 2 stopped, 4 transmitted, 8 accounted.</summary>
        Public Status As Short
        Public PositionNumber As Integer
        Public AccountingDate As New GBDate

    End Class

End Namespace
