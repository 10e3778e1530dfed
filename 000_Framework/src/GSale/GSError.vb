Imports GBasic

Namespace GSale

    ''' <summary>An error met with a sale (table SError of a shift file): its code, date, source and text.</summary>
    Public Class GSError

        ''' <summary>Where the error came from.</summary>
        Public Enum SErrorSource
            ''' <summary>The integration of an online order: the sale channel's error on the item.</summary>
            IntegrationImportError = 1
        End Enum

        Public ErrorInternalRef As Double
        Public ErrorCode As Integer
        Public ErrorDate As New GBDate
        Public Source As SErrorSource
        Public PrinterCode As Integer
        Public Label As New GBString

    End Class

End Namespace
