Namespace GBasic

    ''' <summary>A thing of the data named by its code and the company of the code (a support, a link).</summary>
    Public Class GCodeAndCompany

        Public Code As String = ""
        Public CompanyCode As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal code As String, ByVal companyCode As String)
            Me.Code = code
            Me.CompanyCode = companyCode
        End Sub

    End Class

End Namespace
