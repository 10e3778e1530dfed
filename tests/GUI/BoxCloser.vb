Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Closes, from another thread, the next window the test opens (a message box), keeping its
''' caption and its text (Mono's message box keeps the text in its field msgbox_text).
''' </summary>
Friend Class BoxCloser

    Public Caption As String
    Public Text As String
    Private ReadOnly mThread As New Thread(AddressOf Run) With {.IsBackground = True}

    Public Sub New()
        mThread.Start()
    End Sub

    ''' <summary>Waits until the box has been closed (or 10 seconds have passed without one).</summary>
    Public Sub Join()
        mThread.Join()
    End Sub

    Private Sub Run()
        For i As Integer = 1 To 100
            Thread.Sleep(100)
            If Application.OpenForms.Count > 0 Then
                Dim box As Form = Application.OpenForms(0)
                Caption = box.Text
                Dim f As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If f IsNot Nothing Then Text = CStr(f.GetValue(box))
                box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
                Exit Sub
            End If
        Next
    End Sub

End Class
