Namespace Skidata.Internationalization

    ''' <summary>
    ''' The translated-text resources of a program, one manager per program (MyInstance). Dispose,
    ''' at the end of the program, ends it; a later MyInstance starts a new manager.
    ''' </summary>
    Public Class ResourceFileManager
        Implements IDisposable

        Private Shared mInstance As ResourceFileManager

        Public Shared ReadOnly Property MyInstance() As ResourceFileManager
            Get
                If mInstance Is Nothing Then mInstance = New ResourceFileManager
                Return mInstance
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If mInstance Is Me Then mInstance = Nothing
        End Sub

    End Class

End Namespace
