Namespace GDta

    ''' <summary>An attribute of an order item (table OrderItemAttribute).</summary>
    Public Class GOrderItemAttribute
        Inherits GOrderAttribute

    End Class

End Namespace
