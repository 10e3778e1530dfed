Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports GPLApplication

Namespace GUI

    ''' <summary>
    ''' GUI's global services. Every way the parts reach GU (GUIGlobal.GU, an instance's GU, bare GU
    ''' under Imports GUI.GUIGlobal) gives the one shared object.
    ''' </summary>
    Public Class GUIGlobal

        Private Shared ReadOnly mGU As New GUIGlobal

        Public Shared ReadOnly Property GU() As GUIGlobal
            Get
                Return mGU
            End Get
        End Property

        ''' <summary>Colour of the label of a field that is not valid.</summary>
        Private Shared ReadOnly InvalidColor As Color = Color.Red

        Private mSplash As frmSplash

        ''' <summary>GUI's message file, under G7Path.</summary>
        Private Const MessageFile As String = "Message\GMGUI.mdb"

        ''' <summary>GUI's own texts, read by Init.</summary>
        Public ReadOnly Translator As New GTranslator

        ''' <summary>
        ''' Starts GUI: GB first when it has not been started (the programs read GB's folders right
        ''' after), then GUI's message file G7Path\Message\GMGUI.mdb. False (GB.Error filled) when
        ''' either fails.
        ''' </summary>
        Public Function Init() As Boolean
            Dim GB As GBasic.GBGlobal = GBasic.GBGlobal.GB
            If Not GB.Initialized Then
                If Not GB.Init() Then Return False
            End If
            Return Translator.Init(GB.G7Path & "\" & MessageFile)
        End Function

        ''' <summary>Shows the application's splash until UnloadSplash.</summary>
        Public Sub ShowSplash(ByVal app As ApplicationEnum)
            UnloadSplash()
            mSplash = New frmSplash(app)
            mSplash.Show()
            mSplash.Refresh()
        End Sub

        Public Sub UnloadSplash()
            If mSplash Is Nothing Then Exit Sub
            mSplash.Close()
            mSplash.Dispose()
            mSplash = Nothing
        End Sub

        ''' <summary>Shows the application's About box (name and version) until the user closes it.</summary>
        Public Sub ShowAbout(ByVal app As ApplicationEnum)
            Using f As New frmAbout(app)
                f.ShowDialog()
            End Using
        End Sub

        ''' <summary>Enables or disables a field; a disabled field takes the grey of a form.</summary>
        Public Sub SetEnabled(ByVal field As Control, ByVal enabled As Boolean)
            field.Enabled = enabled
            field.BackColor = If(enabled, SystemColors.Window, SystemColors.Control)
        End Sub

        ''' <summary>The text of an empty date field (mask ##/##/####, prompts included): __/__/____.</summary>
        Public ReadOnly Property NODATE() As String
            Get
                Dim sep As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
                Return "__" & sep & "__" & sep & "____"
            End Get
        End Property

        ''' <summary>Marks the field's label (red background) when valid is False, unmarks it otherwise; returns valid.</summary>
        Public Function IsFieldValid(ByVal valid As Boolean, ByVal label As Control) As Boolean
            label.BackColor = If(valid, Color.Empty, InvalidColor)
            Return valid
        End Function

        ''' <summary>True when the field's text is a date as this machine writes one.</summary>
        Public Function IsDateFieldValid(ByVal field As String) As Boolean
            Return IsDate(field)
        End Function

        ''' <summary>
        ''' True when both fields hold dates and the start is not after the end. Each label is marked
        ''' for its own date; both are marked when the start is after the end.
        ''' </summary>
        Public Function IsPeriodFieldValid(ByVal startField As String, ByVal endField As String, ByVal startLabel As Control, ByVal endLabel As Control) As Boolean
            Dim valid As Boolean = IsFieldValid(IsDateFieldValid(startField), startLabel) And IsFieldValid(IsDateFieldValid(endField), endLabel)
            If valid Then
                valid = CDate(startField) <= CDate(endField)
                IsFieldValid(valid, startLabel)
                IsFieldValid(valid, endLabel)
            End If
            Return valid
        End Function

        ''' <summary>
        ''' Lets the user choose among items (selected ones chosen at the start); returns the chosen
        ''' items, none when the user cancels. Without allowEmpty, OK needs a choice; sorted shows the
        ''' items in order.
        ''' </summary>
        Public Function AskItems(ByVal items As IEnumerable, ByVal selected As IEnumerable, ByVal title As String, ByVal message As String, ByVal mode As SelectionMode, ByVal allowEmpty As Boolean, ByVal sorted As Boolean, ByVal icon As Icon) As Object()
            Using f As New frmAskItems(items, selected, title, message, mode, allowEmpty, sorted, icon)
                If f.ShowDialog() = DialogResult.OK Then Return f.Chosen()
            End Using
            Return New Object() {}
        End Function

    End Class

End Namespace
