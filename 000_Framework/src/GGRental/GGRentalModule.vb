Namespace GGRental

    ''' <summary>GGRental's shared helpers, reached unqualified under Imports GGRental.</summary>
    Public Module GGRentalModule

        ''' <summary>GRent, reached as GGRental.GRent or bare under Imports GGRental.</summary>
        Public ReadOnly Property GRent() As GRentGlobal
            Get
                Return GRentGlobal.GRent
            End Get
        End Property

    End Module

End Namespace
