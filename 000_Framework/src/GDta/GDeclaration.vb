Namespace GDta

    ''' <summary>The enums of GDta (the codes the online-order database keeps); every spelling the parts use names its value.</summary>
    Public Class GDeclaration

        ''' <summary>An order item's operation (OrderItem.OperationType): a sale, or the cancellation of one.</summary>
        Public Enum EOperationType
            sold = 0
            EOT_Sale = 0
            OT_AddNew = 0
            Cancel = 1
        End Enum

        ''' <summary>Where an order item or ticket item stands (IntegrationStatus): not yet in the sales, or written into them.</summary>
        Public Enum EIntegrationStatus
            EIS_NotIntegrated = 0
            Integrated = 1
            IS_indbOK = 1
        End Enum

        ''' <summary>An order item's kind of order (OrderItem.OrderType).</summary>
        Public Enum EOrderType
            normal = 0
            ORDER_TYPE_SALES = 0
            replace = 1
        End Enum

        ''' <summary>The access control of the company's sales (Config.ACType).</summary>
        Public Enum EControlType
            CONTROL_TYPE_NONE = 0
            ac370 = 1
            hs2 = 2
        End Enum

        ''' <summary>An attribute's kind (column Type): text (StringValue) or picture (ImageValue).</summary>
        Public Enum EAttributeType
            TATString = 0
            Picture = 1
        End Enum

        Public Enum EGender
            Male = 0
            Female = 1
        End Enum

        ''' <summary>How a ticket item's data carrier is known (TicketItem.IdentificationType).</summary>
        Public Enum EIdentificationType
            NumberSerialTicketUnknowedByConpt = 0
            CoupledByNumber = 1
            UnknowedIdentification = 2
        End Enum

    End Class

End Namespace
