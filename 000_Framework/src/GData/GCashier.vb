Imports GBasic

Namespace GData

    ''' <summary>
    ''' A user (cashier) of a company, as GD.Connect reads it (table Cashier): codes, names, whether
    ''' an administrator, and the rights granted (table CashierRight).
    ''' </summary>
    Public Class GCashier

        Public Code As New GBString
        Public CompanyCode As New GBString
        Public Name As New GBString
        Public Surname As New GBString

        Private mAdmin As Boolean
        Private mRights As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Public Function IsAdmin() As Boolean
            Return mAdmin
        End Function

        ''' <summary>True when the cashier holds the right (e.g. "SImport"); otherwise False with GB.Error telling which.</summary>
        Public Function Allow(ByVal right As String) As Boolean
            If mRights.Contains(right) Then Return True
            GBGlobal.GB.Error.InitWithString("The user " & Code.Value & " does not have the right " & right & ".", GBasic.GDeclaration.EErrorLevel.EError, "GCashier", "Allow", right)
            Return False
        End Function

        Friend Sub SetRights(ByVal admin As Boolean, ByVal rights As IEnumerable(Of String))
            mAdmin = admin
            mRights = New HashSet(Of String)(rights, StringComparer.OrdinalIgnoreCase)
        End Sub

    End Class

End Namespace
