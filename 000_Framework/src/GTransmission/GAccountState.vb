Imports GBasic

Namespace GTransmission

    ''' <summary>A shift the central site has received: one row of table AccountState.</summary>
    Public Class GAccountState

        Public PositionNumber As Integer
        Public AccountingDate As New GBDate

    End Class

End Namespace
