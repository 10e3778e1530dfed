Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports GUI
Imports GXMask

''' <summary>GMask as the designers set it up: a date mask with its prompts, upper case, a password.</summary>
<Collection("Windows")>
Public Class GMaskTest

    ''' <summary>
    ''' Sets the mask up the way a designer does, with its properties set between BeginInit and
    ''' EndInit; PromptInclude keeps the prompt characters in Text.
    ''' </summary>
    Private Shared Function NewMask(ByVal mask As String, ByVal upperLower As Boolean, ByVal passwordChar As String) As GMask
        Dim m As New GMask
        m.BeginInit()
        m.Mask = mask
        m.PromptInclude = True
        m.UpperLower = upperLower
        m.PasswordChar = passwordChar
        m.EndInit()
        Return m
    End Function

    <Fact>
    Public Sub DateMaskShowsThePromptsUntilADateIsTyped()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("fr-FR")
        Try
            ' With no date typed, the fr-FR date mask shows GU.NODATE, its prompts alone.
            Dim m As GMask = NewMask("##/##/####", True, "")
            Dim changes As Integer = 0
            ' Change is expected twice, once for each assignment of Text below, since each one
            ' changes the value.
            AddHandler m.Change, Sub() changes += 1
            Assert.Equal(GUIGlobal.GU.NODATE, m.Text)
            m.Text = "04/03/2026"
            Assert.Equal("04/03/2026", m.Text)
            m.Text = GUIGlobal.GU.NODATE
            Assert.Equal(GUIGlobal.GU.NODATE, m.Text)
            Assert.Equal(2, changes)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub LettersTurnUpperUnlessUpperLowerAndAPasswordIsHidden()
        ' With no mask and UpperLower False, typed letters turn upper case, so "ab1" becomes
        ' "AB1"; the mask "???" does the same below.
        Dim code As GMask = NewMask(Nothing, False, "")
        code.Text = "ab1"
        Assert.Equal("AB1", code.Text)
        Dim masked As GMask = NewMask("???", False, "")
        masked.Text = "abc"
        Assert.Equal("ABC", masked.Text)
        ' UpperLower True keeps "Secret" as it was typed, and PasswordChar "*" reaches the inner
        ' TextBox at Controls(0).
        Dim password As GMask = NewMask(Nothing, True, "*")
        password.Text = "Secret"
        Assert.Equal("Secret", password.Text)
        Assert.Equal("*"c, CType(password.Controls(0), TextBox).PasswordChar)
    End Sub

End Class
