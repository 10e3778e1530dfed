Namespace GSafe

    ''' <summary>GSafe's global object. The programs 004 and 005 only create it; its services come with the parts that call them.</summary>
    Public Class GSGlobal

        Private Shared ReadOnly mGSA As New GSGlobal

        ''' <summary>GSafe's one object, however it is reached.</summary>
        Public Shared ReadOnly Property GSA() As GSGlobal
            Get
                Return mGSA
            End Get
        End Property

        ''' <summary>Starts GB when it has not been started; False (GB.Error filled) when it cannot.</summary>
        Public Function Init() As Boolean
            Return GBasic.GBGlobal.GB.Initialized OrElse GBasic.GBGlobal.GB.Init()
        End Function

    End Class

End Namespace
