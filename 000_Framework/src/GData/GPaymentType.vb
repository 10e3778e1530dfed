Imports GBasic

Namespace GData

    ''' <summary>A payment type (table PaymentType).</summary>
    Public Class GPaymentType

        ''' <summary>
        ''' These fields are filled from a PaymentType row by GDataProxy.GetPaymentType through
        ''' GDGlobal.Fill.
        ''' </summary>
        Public Code As New GBString
        Public Label As New GBString
        Public DisplayOrder As Integer
        Public SortOrder As Integer

    End Class

End Namespace
