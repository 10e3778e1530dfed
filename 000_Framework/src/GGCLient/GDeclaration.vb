Namespace GGCLient

    ''' <summary>The enums of GGCLient.</summary>
    Public Class GDeclaration

        ''' <summary>The client's fields that a more info can be filled from (CRMMapping.InfoClient).</summary>
        Public Enum EInfoClient
            Code = 0
            Name = 1
            SurName = 2
            Sex = 3
            BirthDate = 4
            Address1 = 5
            Address2 = 6
            Address3 = 7
            Address4 = 8
            PostCode = 9
            Town = 10
            Country = 11
            Nationality = 12
            Mail = 13
            Photo = 14
        End Enum

        ''' <summary>What moved a client's miles (MileHisto.OperationType).</summary>
        Public Enum EMileOperationType
            TicketSale = 0
        End Enum

        ''' <summary>The table an order is written to: the orders in work (CurrentOrder).</summary>
        Public Enum EOrderWorkTable
            O_WokingTable = 0
        End Enum

        ''' <summary>The table a payment order is written to: the payment orders of the orders (PaymentOrder).</summary>
        Public Enum EPaymentOrderWorkTable
            OR_OrderTable = 0
        End Enum

        ''' <summary>Where a payment order stands (PaymentOrder.InternalStatus).</summary>
        Public Enum EPayOrderInternalStatus
            POIS_EditChecked = 1
        End Enum

    End Class

End Namespace
