Namespace GBCard

    ''' <summary>The enums of GBCard.</summary>
    Public Class GDeclaration

        ''' <summary>What a sold product brings to a card: a sale, or a credit back (a cancellation).</summary>
        Public Enum ESoldProductType
            SOLD_PRODUCT_TYPE_SALES = 0
            SOLD_PRODUCT_TYPE_CREDIT = 1
        End Enum

    End Class

End Namespace
