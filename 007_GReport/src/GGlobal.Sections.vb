' What the first commit's GReport files name but do not declare: the message sections and message
' numbers of the card book, the cancel book's title section, the order of the term-payment rows.
Partial Module GGlobal

    ''' <summary>Message-file sections that the card book reads (EGDDomain positions).</summary>
    Public Enum Section
        SMessage = 0
        SGeneral = 1
        SSaleBook = 7
        SCardBook = 22
        SCardType = 23
    End Enum

    ''' <summary>Numbers of the waiting texts of section SMessage.</summary>
    Public Enum Msg
        MNow = 0
        MWait = 0
        EWrite = 1
    End Enum

    ''' <summary>The cancel book's message section (EGDDomain.CancelBook).</summary>
    Public Const ESMTitle As Integer = 12

    ''' <summary>OrderPaymentType of the term-payment rows of a contract customer (sorted after the payment types).</summary>
    Public Const EOPOTCustomerCodeLabel As Byte = 1

End Module
