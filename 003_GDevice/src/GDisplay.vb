''' <summary>The customer display of the cash desk (ini [Display]).</summary>
Public Class GDisplay
    Public ExistDisplay As Boolean
    Public DisplayType As New GDisplayType
    Public Param As String = ""
    Public Message As String = ""
End Class
