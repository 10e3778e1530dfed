Namespace GSDControl

    ''' <summary>The permission the access control gave a reservation: its cash desk, serial number and emitting company.</summary>
    Public Class G7PermissionIdView

        Public CashDeskCode As String = ""
        Public SerialNumber As Integer
        Public CompanyCode As String = ""

    End Class

End Namespace
