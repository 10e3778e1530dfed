Namespace GWGClient

    ''' <summary>
    ''' The global of the client-side components that keep a database open beside the admin layer's
    ''' own: the clients (GGC) and the rentals (GRent). Every way the parts reach GWGC gives the one
    ''' shared object.
    ''' </summary>
    Public Class GWGCGlobal

        Private Shared ReadOnly mGWGC As New GWGCGlobal

        Public Shared ReadOnly Property GWGC() As GWGCGlobal
            Get
                Return mGWGC
            End Get
        End Property

        ''' <summary>
        ''' Closes the clients' and the rentals' databases, so that their files can be moved; each
        ''' opens again at its next query.
        ''' </summary>
        Public Sub DisconnectAll()
            GGCLient.GGCGlobal.GGC.DisconnectDB()
            GGRental.GRentGlobal.GRent.DisconnectDB()
        End Sub

    End Class

End Namespace
