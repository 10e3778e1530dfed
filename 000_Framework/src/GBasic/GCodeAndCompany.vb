Namespace GBasic

    ''' <summary>A thing of the data named by its code and the company of the code (a support, a link).</summary>
    Public Class GCodeAndCompany

        Public Code As String = ""
        Public CompanyCode As String = ""

    End Class

End Namespace
