''' <summary>A display model: its code and the label the settings keep with it.</summary>
Public Class GDisplayType
    Public Code As GDeclaration.EDisplayType
    Public Label As New GBasic.GBString
End Class
