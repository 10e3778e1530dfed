Imports GBasic

Namespace GDta

    ''' <summary>A web cash desk of the 370 access control (table [370WebCashDesk]): its client ID at the access control.</summary>
    Public Class G370WebCashDesk

        Public CompanyCode As New GBString
        Public ID As Integer
        Public ClientID As New GBString

        Public Function Find(ByVal companyCode As GBString, ByVal id As Integer) As Boolean
            Dim r As DataRow = GGDta.Row("SELECT * FROM [370WebCashDesk] WHERE CompanyCode=@p0 AND ID=@p1", companyCode.Value, id)
            If r Is Nothing Then Return False
            Me.CompanyCode.SQLToVB(r("CompanyCode"))
            Me.ID = CInt(Val(r("ID") & ""))
            ClientID.SQLToVB(r("ClientID"))
            Return True
        End Function

    End Class

End Namespace
