Imports GBasic

Namespace GSDControl

    ''' <summary>
    ''' An access control (the gates that check the tickets) and its database, the data source
    ''' GPath\INI\GSDControl.ini [Database] GSDControl names.
    ''' </summary>
    Public Class GAccessControl
        Inherits GDBGlobal

        ''' <summary>The access control in use: Nothing until GSDGlobal.Init or a host starts one.</summary>
        Public Shared CurrentAccessControl As GAccessControl

        Public Sub New()
            MyBase.New("GSDControl", False)
        End Sub

        Private mCompanyCode As String = ""

        ''' <summary>Connects to the access control's database for the company; Value False when it cannot be reached.</summary>
        Public Function Connect(ByVal companyCode As String) As ValidationView
            mCompanyCode = companyCode
            Return New ValidationView With {.Value = DB IsNot Nothing}
        End Function

        ''' <summary>
        ''' The permission of the reservation acReservationNumber of the web cash desk (table Permission):
        ''' the one given before, else a new one, the next serial number of that cash desk (its client id),
        ''' emitted by the connected company.
        ''' </summary>
        Public Function GetG7PermissionId(ByVal reservation As DTAReservationIdView, ByVal acReservationNumber As String) As G7PermissionIdView
            Const FindSql As String = "SELECT * FROM Permission WHERE ClientId=@p0 AND ReservationNumber=@p1 AND TicketItemId=@p2"
            Dim rows As DataTable = Query(FindSql, reservation.ClientId, acReservationNumber, reservation.TicketItemId)
            If rows IsNot Nothing AndAlso rows.Rows.Count = 0 Then
                rows = Query("SELECT MAX(SerialNumber) FROM Permission WHERE CashDeskCode=@p0", reservation.ClientId)
                Dim serial As Integer = If(rows Is Nothing OrElse IsDBNull(rows.Rows(0)(0)), 0, CInt(rows.Rows(0)(0))) + 1
                Execute("INSERT INTO Permission (ClientId, TicketItemId, ReservationNumber, CashDeskCode, SerialNumber, CompanyCode) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                        reservation.ClientId, reservation.TicketItemId, acReservationNumber, reservation.ClientId, serial, mCompanyCode)
                rows = Query(FindSql, reservation.ClientId, acReservationNumber, reservation.TicketItemId)
            End If
            Dim view As New G7PermissionIdView
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return view
            view.CashDeskCode = GBString.ConvertFromSQL(rows.Rows(0)("CashDeskCode"))
            view.SerialNumber = CInt(rows.Rows(0)("SerialNumber"))
            view.CompanyCode = GBString.ConvertFromSQL(rows.Rows(0)("CompanyCode"))
            Return view
        End Function

    End Class

End Namespace
