Namespace GBasic

    ''' <summary>Constants of the sale databases.</summary>
    Public Class GMDBConst

        ''' <summary>The kinds of sale row (SaleOperation.OperationType) that can be free tickets.</summary>
        Public Enum ENUM_SALEOPERATIONTYPE
            CreateTicket = 0
            CreateVoyage = 7
            Discount = 13
            FreeBook = 14
        End Enum

    End Class

End Namespace
