Namespace GBasic

    ''' <summary>An entry of a list shown to the user: its code, the company of the code, its label.</summary>
    Public Class GItem

        Public Code As String = ""
        Public CompanyCode As String = ""
        Public Label As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal code As String, ByVal companyCode As String, ByVal label As String)
            Me.Code = code
            Me.CompanyCode = companyCode
            Me.Label = label
        End Sub

    End Class

End Namespace
