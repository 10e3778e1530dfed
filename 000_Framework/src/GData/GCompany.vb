Imports GBasic

Namespace GData

    ''' <summary>
    ''' A company of the main database (table Company), as GD.FindCompany reads it: its code, its
    ''' name, whether its non-administrators need the licence key (dongle), and the licences it
    ''' holds (table CompanyRight).
    ''' </summary>
    Public Class GCompany

        Public Code As New GBString
        Public Name As New GBString
        Public WithDongle As New GBBoolean
        ' the more infos that the free-ticket and term books print, and the discount of free sales
        Public FreeBookSaleDiscount_Code As New GBString
        Public FreeBookInfo1_Code As New GBString
        Public FreeBookInfo1_CompanyCode As New GBString
        Public FreeBookInfo2_Code As New GBString
        Public FreeBookInfo2_CompanyCode As New GBString
        Public TermBookInfo_Code As New GBString
        Public TermBookInfo_CompanyCode As New GBString
        Public IsOtherConfigSuppliers As Boolean
        ' the mail server reports are sent by
        Public MailServerName As New GBString
        Public MailServerPort As Integer
        Public Mail As New GBString
        Public MailServerLogin As New GBString
        Public MailServerPwd As New GBString
        Public MailSSL As New GBBoolean

        Private mRights As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>True when the company holds the licence right (e.g. "SAccount").</summary>
        Public Function Allow(ByVal right As String) As Boolean
            Return mRights.Contains(right)
        End Function

        Friend Sub SetRights(ByVal rights As IEnumerable(Of String))
            mRights = New HashSet(Of String)(rights, StringComparer.OrdinalIgnoreCase)
        End Sub

    End Class

End Namespace
