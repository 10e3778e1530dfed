' Stand-in for ComponentOne True DBGrid for .NET (C1.Win.C1TrueDBGrid): a cell style (colours and
' horizontal alignment). A display column's style is applied to its DataGridView column.
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1TrueDBGrid

    Public Class Style

        Private mOwner As C1DisplayColumn
        Private mAlign As AlignHorzEnum = AlignHorzEnum.Near

        Public ForeColor As Color
        Public BackColor As Color

        Friend Sub New(ByVal owner As C1DisplayColumn)
            mOwner = owner
        End Sub

        ''' <summary>A copy of a DataGridView cell style's colours, for a style event.</summary>
        Friend Sub New(ByVal cellStyle As DataGridViewCellStyle)
            ForeColor = cellStyle.ForeColor
            BackColor = cellStyle.BackColor
        End Sub

        Public Property HorizontalAlignment() As AlignHorzEnum
            Get
                Return mAlign
            End Get
            Set(ByVal value As AlignHorzEnum)
                mAlign = value
                If mOwner IsNot Nothing Then mOwner.Apply()
            End Set
        End Property

        ''' <summary>Writes this style's alignment and its colours that are set into a DataGridView style.</summary>
        Friend Sub CopyTo(ByVal cellStyle As DataGridViewCellStyle)
            Select Case mAlign
                Case AlignHorzEnum.Center : cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case AlignHorzEnum.Far : cellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                Case Else : cellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            End Select
            If Not ForeColor.IsEmpty Then cellStyle.ForeColor = ForeColor
            If Not BackColor.IsEmpty Then cellStyle.BackColor = BackColor
        End Sub

    End Class

End Namespace
