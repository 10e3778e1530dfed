Imports System.Resources

Namespace Skidata.Internationalization

    ''' <summary>
    ''' The resource files of translated texts a program has opened, one manager per program
    ''' (MyInstance). Dispose, at the end of the program, closes them; a later MyInstance starts a
    ''' new manager.
    ''' </summary>
    Public Class ResourceFileManager
        Implements IDisposable

        Private Shared mInstance As ResourceFileManager
        Private ReadOnly mOpened As New Dictionary(Of String, ResourceSet)(StringComparer.OrdinalIgnoreCase)

        Public Shared ReadOnly Property MyInstance() As ResourceFileManager
            Get
                If mInstance Is Nothing Then mInstance = New ResourceFileManager
                Return mInstance
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each r As ResourceSet In mOpened.Values
                r.Close()
            Next
            mOpened.Clear()
            If mInstance Is Me Then mInstance = Nothing
        End Sub

    End Class

End Namespace
