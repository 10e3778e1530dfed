' Stand-in for a licence key (dongle) as its driver reads it.
Namespace Dongle

    ''' <summary>
    ''' Stands in for what the dongle driver reads from a key: the company number it licenses, its
    ''' option bits and the lock key that ties a cash desk to the machine.
    ''' </summary>
    Public Class DongleKey

        Public Company As Integer
        Public Options As Integer
        Public LockKey As String = ""

    End Class

End Namespace
