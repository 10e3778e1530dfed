Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace GXMask

    ''' <summary>
    ''' An input field as the forms set it up. Without a Mask it is a plain text (MaxLength,
    ''' PasswordChar). With one it takes VB6 mask characters (# a digit, ? a letter, A/a a letter or
    ''' digit, &amp; any character, other characters shown as they are, / and : as this machine's
    ''' separators); empty places show the prompt _ and Text includes the prompts when
    ''' PromptInclude is set. Letters become upper case unless UpperLower is set (upper and lower
    ''' case kept). Change is raised whenever the text changes.
    ''' </summary>
    Public Class GMask
        Inherits UserControl
        Implements ISupportInitialize

        Public Event Change As EventHandler

        Private mBox As TextBoxBase
        Private mInitializing As Boolean
        Private mMask As String = ""
        Private mMaxLength As Short
        Private mPasswordChar As String = ""
        Private mPromptInclude As Boolean
        Private mUpperLower As Boolean
        Private mBorderStyle As Short = 1
        Private mGEnabled As Boolean = True

        Public Sub New()
            BuildBox()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            mInitializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            mInitializing = False
            BuildBox()
        End Sub

        ''' <summary>Builds the field for the settings (a TextBox, or a MaskedTextBox with a mask), keeping the text.</summary>
        Private Sub BuildBox()
            If mInitializing Then Exit Sub
            Dim oldText As String = If(mBox Is Nothing, "", Text)
            Dim pwd As Char = If(mPasswordChar = "", ChrW(0), mPasswordChar(0))
            If mMask = "" Then
                mBox = New TextBox With {.MaxLength = If(mMaxLength > 0, mMaxLength, 32767), .PasswordChar = pwd,
                    .CharacterCasing = If(mUpperLower, CharacterCasing.Normal, CharacterCasing.Upper)}
            Else
                mBox = New MaskedTextBox(If(mUpperLower, "", ">") & Replace(Replace(mMask, "#", "0"), "?", "L")) With {.PasswordChar = pwd,
                    .TextMaskFormat = If(mPromptInclude, MaskFormat.IncludePromptAndLiterals, MaskFormat.IncludeLiterals)}
            End If
            mBox.BorderStyle = If(mBorderStyle = 0, Windows.Forms.BorderStyle.None, Windows.Forms.BorderStyle.Fixed3D)
            mBox.BackColor = BackColor
            mBox.Enabled = mGEnabled
            mBox.Dock = DockStyle.Fill
            AddHandler mBox.TextChanged, Sub(s, e) RaiseEvent Change(Me, e)
            Do While Controls.Count > 0
                Controls(0).Dispose()
            Loop
            Controls.Add(mBox)
            Text = oldText
        End Sub

        ''' <summary>The text, with the mask's literals (and prompts when PromptInclude is set).</summary>
        <Browsable(True)>
        Public Overrides Property Text() As String
            Get
                Return mBox.Text
            End Get
            Set(ByVal value As String)
                If Not mUpperLower Then value = UCase(value)
                mBox.Text = value
            End Set
        End Property

        Public Property Mask() As String
            Get
                Return mMask
            End Get
            Set(ByVal value As String)
                mMask = If(value, "")
                BuildBox()
            End Set
        End Property

        Public Property MaxLength() As Short
            Get
                Return mMaxLength
            End Get
            Set(ByVal value As Short)
                mMaxLength = value
                BuildBox()
            End Set
        End Property

        ''' <summary>The character shown in place of each typed one ("" shows the text).</summary>
        Public Property PasswordChar() As String
            Get
                Return mPasswordChar
            End Get
            Set(ByVal value As String)
                mPasswordChar = If(value, "")
                BuildBox()
            End Set
        End Property

        Public Property PromptInclude() As Boolean
            Get
                Return mPromptInclude
            End Get
            Set(ByVal value As Boolean)
                mPromptInclude = value
                BuildBox()
            End Set
        End Property

        ''' <summary>True keeps upper and lower case; False turns letters to upper case.</summary>
        Public Property UpperLower() As Boolean
            Get
                Return mUpperLower
            End Get
            Set(ByVal value As Boolean)
                mUpperLower = value
                BuildBox()
            End Set
        End Property

        ''' <summary>0 no border, 1 a sunken border.</summary>
        Public Shadows Property BorderStyle() As Short
            Get
                Return mBorderStyle
            End Get
            Set(ByVal value As Short)
                mBorderStyle = value
                BuildBox()
            End Set
        End Property

        Public Property GEnabled() As Boolean
            Get
                Return mGEnabled
            End Get
            Set(ByVal value As Boolean)
                mGEnabled = value
                mBox.Enabled = value
            End Set
        End Property

        Public Property FontSize() As Short
            Get
                Return CShort(Font.SizeInPoints)
            End Get
            Set(ByVal value As Short)
                Font = New Font(Font.FontFamily, value, Font.Style)
            End Set
        End Property

        Public Property FontBold() As Boolean
            Get
                Return Font.Bold
            End Get
            Set(ByVal value As Boolean)
                Font = New Font(Font, If(value, Font.Style Or FontStyle.Bold, Font.Style And Not FontStyle.Bold))
            End Set
        End Property

        Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
            MyBase.OnBackColorChanged(e)
            mBox.BackColor = BackColor
        End Sub

    End Class

End Namespace
