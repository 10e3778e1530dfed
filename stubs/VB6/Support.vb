' Stand-in for the Visual Basic 6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6,
' which Mono lacks): the helpers the code calls - VB6's Format, list items' ItemData and text, and a
' form's default button.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        Private ReadOnly ItemData As New ConditionalWeakTable(Of Control, List(Of Integer))

        ''' <summary>
        ''' VB6's Format: a string holding a number or a date is formatted as that number or date, and
        ''' date styles use VB6's letters (m is the month, or the minutes right after h; n minutes; h
        ''' the 24-hour hour). Other styles go to Strings.Format.
        ''' </summary>
        Public Function Format(ByVal Expression As Object, ByVal Style As String) As String
            If TypeOf Expression Is String Then
                If IsNumeric(Expression) Then
                    Expression = CDbl(Expression)
                ElseIf IsDate(Expression) Then
                    Expression = CDate(Expression)
                End If
            End If
            If TypeOf Expression Is Date Then Return CDate(Expression).ToString(DateStyle(Style))
            Return Strings.Format(Expression, Style)
        End Function

        ''' <summary>A VB6 date style in .NET's letters; other characters stay.</summary>
        Private Function DateStyle(ByVal style As String) As String
            Dim sb As New StringBuilder
            Dim afterHour As Boolean
            For Each ch As Char In style
                Select Case Char.ToLowerInvariant(ch)
                    Case "m"c : sb.Append(If(afterHour, "m"c, "M"c))
                    Case "n"c : sb.Append("m"c) : afterHour = False
                    Case "h"c : sb.Append("H"c) : afterHour = True
                    Case "y"c, "d"c, "s"c : sb.Append(Char.ToLowerInvariant(ch)) : afterHour = False
                    Case Else : sb.Append(ch)
                End Select
            Next
            Return sb.ToString()
        End Function

        ''' <summary>The Integer kept with the list's item of that index (0 when none was set).</summary>
        Public Function GetItemData(ByVal Ctl As Control, ByVal Index As Integer) As Integer
            CheckIndex(Ctl, Index)
            Dim data As List(Of Integer) = ItemData.GetOrCreateValue(Ctl)
            Return If(Index < data.Count, data(Index), 0)
        End Function

        ''' <summary>Keeps an Integer with the list's (ListBox or ComboBox) item of that index.</summary>
        Public Sub SetItemData(ByVal Ctl As Control, ByVal Index As Integer, ByVal Value As Integer)
            CheckIndex(Ctl, Index)
            Dim data As List(Of Integer) = ItemData.GetOrCreateValue(Ctl)
            While data.Count <= Index
                data.Add(0)
            End While
            data(Index) = Value
        End Sub

        ''' <summary>The text the list shows for its item of that index.</summary>
        Public Function GetItemString(ByVal Ctl As Control, ByVal Index As Integer) As String
            CheckIndex(Ctl, Index)
            Return DirectCast(Ctl, ListControl).GetItemText(Items(Ctl)(Index))
        End Function

        ''' <summary>Makes the button its form's default (Enter) button, or no longer the default.</summary>
        Public Sub SetDefault(ByVal Btn As Button, ByVal Value As Boolean)
            Dim f As Form = Btn.FindForm()
            If f Is Nothing Then Return
            If Value Then
                f.AcceptButton = Btn
            ElseIf f.AcceptButton Is Btn Then
                f.AcceptButton = Nothing
            End If
        End Sub

        Private Function Items(ByVal ctl As Control) As IList
            If TypeOf ctl Is ListBox Then Return DirectCast(ctl, ListBox).Items
            Return DirectCast(ctl, ComboBox).Items
        End Function

        Private Sub CheckIndex(ByVal ctl As Control, ByVal index As Integer)
            If index < 0 OrElse index >= Items(ctl).Count Then Throw New ArgumentOutOfRangeException("Index")
        End Sub

    End Module

End Namespace
