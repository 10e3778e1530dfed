Namespace GSale

    ''' <summary>The enums of GSale.</summary>
    Public Module GDeclaration

        ''' <summary>
        ''' Kind of a row of a shift's SOperation table (column OperationType). A transaction opens with
        ''' a FirstTransaction row, then holds its sales and its payments. The sales that make the
        ''' turnover (the shift-file list sums OperationType IN (0,4,7,10,13)) are Sale, ExchangeSale,
        ''' OrderExchangeSale, VoucherSale and ExemptedSale; the cancellations carry negative amounts.
        ''' </summary>
        Public Enum EOperation
            EType_Sale = 0
            EType_CancelSale = 1
            EType_Deposit = 2
            EType_Withdraw = 3
            EType_ExchangeSale = 4
            EType_CancelOrderSale = 5
            EType_PayCreditCustomer = 6
            EType_OrderExchangeSale = 7
            EType_FirstTransaction = 8
            EType_VoucherSale = 10
            EType_VoucherSaleCancel = 11
            EType_CreditVoucherSale = 12
            EType_CreditVoucherSaleCancel = 15
            ''' <summary>A ticket given with a main sale (MainInternalRef, LinkQuantity per main ticket).</summary>
            EType_ExemptedSale = 13
            ESale = 0
            ECompensation = 4
            EReceipt = 4
            EReturn = 7
            EDepositSale = 10
            ' The online-order integration's names (001): a ticket sold, a linked ticket (given with
            ' a main sale: ExemptedSale), a sale taken back (CancelSale) and the linked ticket taken
            ' back with it, a take-back turned down, the payment lines (Deposit: money in,
            ' Withdraw: money out) and the row that opens a transaction (a shift's first row too).
            TicketSale = 0
            CuponSale = 13
            TicketCancel = 1
            MAmount = 1
            CuponCancel = 14
            MCupon = 14
            TicketReject = 16
            CuponReject = 17
            RatioP = 2
            RatioM = 3
            SClose = 8
            eSponsoring = 8
        End Enum

        ''' <summary>Flag of a cash state's Status (shift files, and CashState in accounting) set once the shift is closed.</summary>
        <Flags()> Public Enum ECashStateStatus
            ECSSClosed = 2
        End Enum

    End Module

End Namespace
