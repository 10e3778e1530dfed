Imports System.Drawing
Imports System.IO

Namespace GBasicCS

    ''' <summary>Small conversions.</summary>
    Public Class Tool

        ''' <summary>The picture held in bytes (JPEG, PNG, BMP...), as a bitmap that does not need the bytes any more.</summary>
        Public Shared Function BitmapFromByteArray(ByVal bytes() As Byte) As Bitmap
            Using ms As New MemoryStream(bytes), img As Image = Image.FromStream(ms)
                Return New Bitmap(img)
            End Using
        End Function

    End Class

End Namespace
