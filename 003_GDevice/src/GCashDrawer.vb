Option Strict Off
Option Explicit On

''' <summary>
''' The cash drawer's settings: the lines of the [CashDrawer] section, kept as read and written
''' back as they are by GGDevice.Save (no code of the device layer reads them).
''' </summary>
Public Class GCashDrawer

    Private Shared mKeys() As String = {}
    Private Shared mValues() As String = {}

    Public Shared Sub LoadCashDrawer()
        Dim n As Short
        If Not GDevI.Config.ReadSection("CashDrawer", n, mKeys, mValues) Then
            mKeys = New String() {}
            mValues = New String() {}
        End If
    End Sub

    ''' <summary>The section as ini text, "" when there is none.</summary>
    Public Shared Function SaveCashDrawer() As String
        If mKeys.Length = 0 Then Return ""
        Dim text As String = "[CashDrawer]" & vbCrLf
        For i As Integer = 0 To mKeys.Length - 1
            text &= mKeys(i) & "=" & mValues(i) & vbCrLf
        Next
        Return text
    End Function

End Class
