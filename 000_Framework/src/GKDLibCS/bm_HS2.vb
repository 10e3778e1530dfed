Namespace GKDLibCS.Coding.Handshake

    ''' <summary>
    ''' A handshake (HS2) ticket barcode: its digits are the emitting cash desk's id (3) and the
    ''' ticket's id (7), e.g. "0050001234" is desk 5, ticket 1234; other characters are skipped.
    ''' </summary>
    Public Class bm_HS2

        Public CashDeskID As Integer
        Public TicketID As Integer

        ''' <summary>The cash desk and ticket the barcode text codes; an ArgumentException when it has fewer than 10 digits.</summary>
        Public Shared Function FromBarcodeString(ByVal barcode As String) As bm_HS2
            Dim digits As String = New String(barcode.Where(Function(c) Char.IsDigit(c)).ToArray())
            If digits.Length < 10 Then Throw New ArgumentException("Not an HS2 barcode: " & barcode)
            Return New bm_HS2 With {.CashDeskID = CInt(digits.Substring(0, 3)), .TicketID = CInt(digits.Substring(3, 7))}
        End Function

    End Class

End Namespace
