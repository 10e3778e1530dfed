Imports System.Drawing

Namespace GBasicCS

    ''' <summary>How a text field of a ticket is printed: font, frame, alignment, rotation and colours.</summary>
    Public Class PrintTextParam

        Public Alignment As StringAlignment
        Public LineAlignment As StringAlignment
        Public FontHeight As Single
        Public FontWidth As Single
        Public FontName As String = ""
        Public Frame As SizeF
        Public Rotation As Integer
        Public Style As FontStyle
        Public WhiteOnBlack As Boolean
        Public TextColor As Integer
        Public BackColor As Integer

    End Class

End Namespace
