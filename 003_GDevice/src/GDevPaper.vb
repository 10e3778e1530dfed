''' <summary>A paper of a company loaded in one paper source of a printer (ini PaperSource_n=company-paper).</summary>
Public Class GDevPaper
    Public CompanyCode As New GBasic.GBString
    Public PaperCode As New GBasic.GBString
    Public PaperSourceCode As GDeclaration.EPaperSource
End Class
