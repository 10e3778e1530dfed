' Stand-in for the licence key (dongle) driver: no key is attached, none can be made.
Namespace Dongle

    ''' <summary>
    ''' Stands in for the driver of the licence key (dongle) plugged into the machine: it lists the
    ''' keys attached and reads a key's company number, options and lock key. No key is attached to
    ''' this machine and none can be made, so every search finds none (LastError = ErrorNoKey).
    ''' </summary>
    Public Class DongleDriver

        Public Const ErrorNone As Integer = 0
        Public Const ErrorNoKey As Integer = 1

        ''' <summary>The keys attached to this machine: none.</summary>
        Private ReadOnly mAttached As New List(Of DongleKey)

        Public LastError As Integer = ErrorNone

        ''' <summary>The attached key of the company, Nothing when there is none.</summary>
        Public Function FindKey(ByVal company As Integer) As DongleKey
            For Each k As DongleKey In mAttached
                If k.Company = company Then
                    LastError = ErrorNone
                    Return k
                End If
            Next
            LastError = ErrorNoKey
            Return Nothing
        End Function

        ''' <summary>The first attached key, Nothing when there is none.</summary>
        Public Function FirstKey() As DongleKey
            If mAttached.Count = 0 Then
                LastError = ErrorNoKey
                Return Nothing
            End If
            LastError = ErrorNone
            Return mAttached(0)
        End Function

    End Class

End Namespace
