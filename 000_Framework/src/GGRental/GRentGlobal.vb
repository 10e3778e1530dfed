Namespace GGRental

    Public Class GRentGlobal

    End Class

End Namespace
