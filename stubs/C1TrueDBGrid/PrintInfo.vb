' Stand-in for ComponentOne True DBGrid for .NET (C1.Win.C1TrueDBGrid): the grid's print and print
' preview settings that the designers set. Nothing in the code prints a grid, so they are kept only.
Imports System.Drawing

Namespace C1.Win.C1TrueDBGrid

    Public Class PrintInfo
        Public PageSettings As System.Drawing.Printing.PageSettings
    End Class

    Public Class PreviewInfo
        Public Location As Point
        Public Size As Size
        ''' <summary>Zoom of the preview window, in percent.</summary>
        Public ZoomFactor As Double
    End Class

End Namespace
