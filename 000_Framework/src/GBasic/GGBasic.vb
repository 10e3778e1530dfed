Namespace GBasic

    ''' <summary>
    ''' GBasic's shared helpers, reached unqualified under Imports GBasic.
    ''' </summary>
    Public Module GGBasic

        ''' <summary>GB, reached as GBasic.GB or bare under Imports GBasic.</summary>
        Public ReadOnly Property GB() As GBGlobal
            Get
                Return GBGlobal.GB
            End Get
        End Property

        ''' <summary>
        ''' The kinds of start-up failure a component tells through GB.ErrorInitMessage; the parts
        ''' name each kind under their own spellings.
        ''' </summary>
        Public Enum EInitMessages
            ''' <summary>A settings (ini) file, or a database it names, cannot be read.</summary>
            eInitMessagesConfigFileNotFound = 1
            EInitCannotReadFile = 1
            EIConfigFile = 1
            SKGUIGExport = 1
            EIM_CannotLoadBecauseDoesntExist = 1
            EGBIni = 1
            ''' <summary>The message file cannot be loaded.</summary>
            eInitMessagesNotRead = 2
            EInitCannotInitMessage = 2
            EIM_CannotLoad = 2
            EGBMessages = 2
        End Enum

        ''' <summary>Whether the cash desks are of the new kind (GB.Init reads it: GBasic.ini [Parameters] NewCashDesk).</summary>
        Public IsNewCashDesk As Boolean

        ''' <summary>The start of a start-up failure text; the caller adds what could not be read.</summary>
        Public Function MessageForInit(ByVal kind As EInitMessages) As String
            Select Case kind
                Case EInitMessages.EGBIni
                    Return "Cannot read the settings file"
                Case Else
                    Return "Cannot load the messages of"
            End Select
        End Function

        ''' <summary>The folder of the running program, without a closing separator.</summary>
        Public Function GetExePath() As String
            Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
        End Function

        ''' <summary>
        ''' The Luhn check digit of the digits of prefix followed by serial: from the right, every
        ''' other digit (the rightmost first) is doubled, 9 taken off a result over 9, and the digit
        ''' brings the sum to a multiple of 10. "7992739871" gives 3.
        ''' </summary>
        Public Function LuhnCheck(ByVal prefix As String, ByVal serial As String) As Integer
            Dim digits As String = prefix & serial
            Dim sum As Integer, doubled As Boolean = True
            For i As Integer = digits.Length - 1 To 0 Step -1
                Dim d As Integer = AscW(digits(i)) - AscW("0"c)
                If doubled Then
                    d *= 2
                    If d > 9 Then d -= 9
                End If
                sum += d
                doubled = Not doubled
            Next
            Return (10 - sum Mod 10) Mod 10
        End Function

        ''' <summary>A path with the separators of this system (the parts write \ everywhere).</summary>
        Friend Function NativePath(ByVal path As String) As String
            If path Is Nothing OrElse IO.Path.DirectorySeparatorChar = "\"c Then Return path
            Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        ''' <summary>
        ''' Whether name matches mask, ignoring case: * for any characters, ? for one; "*.*" and "*"
        ''' match every name, as they do for Dir.
        ''' </summary>
        Friend Function MaskMatches(ByVal name As String, ByVal mask As String) As Boolean
            If mask = "*.*" OrElse mask = "*" OrElse mask = "" Then Return True
            Dim pattern As String = "^" & Text.RegularExpressions.Regex.Escape(mask).Replace("\*", ".*").Replace("\?", ".") & "$"
            Return Text.RegularExpressions.Regex.IsMatch(name, pattern, Text.RegularExpressions.RegexOptions.IgnoreCase)
        End Function

        ''' <summary>True for a database null (or no value at all).</summary>
        Public Function IsDBValueNull(ByVal v As Object) As Boolean
            Return v Is Nothing OrElse IsDBNull(v)
        End Function

        ''' <summary>
        ''' The value behind what a caller hands to SQLToVB: a plain value as it is, or the Value of a
        ''' column, field or GB value object.
        ''' </summary>
        Friend Function ColumnValue(ByVal v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) OrElse TypeOf v Is String OrElse TypeOf v Is ValueType Then Return v
            Return v.Value
        End Function

        ''' <summary>A date as a parameter of the framework's own SQL: as the database keeps it, a null for the null date.</summary>
        Friend Function DateParam(ByVal d As GBDate) As Object
            If d.DateTimeIsNull() Then Return DBNull.Value
            Return d.DateTimeFormatStringDB()
        End Function

        Public Function VBtoSQL(ByVal v As GBString) As String
            Return v.VBtoSQL()
        End Function

        Public Function VBtoSQL(ByVal v As GBDouble) As String
            Return v.VBtoSQL()
        End Function

        Public Function VBtoSQL(ByVal v As GBBoolean, ByVal driver As GDeclaration.EDBDriverType) As String
            Return v.VBtoSQL(driver)
        End Function

        Public Function VBtoSQLEgal(ByVal v As GBString) As String
            Return v.VBtoSQLEgal()
        End Function

        Public Function DateVBtoSQL(ByVal v As GBDate, ByVal driver As GDeclaration.EDBDriverType) As String
            Return v.DateVBtoSQL(driver)
        End Function

        Public Function DateTimeVBtoSQL(ByVal v As GBDate, ByVal driver As GDeclaration.EDBDriverType) As String
            Return v.DateTimeVBtoSQL(driver)
        End Function

        ''' <summary>A column's value as a GBString.</summary>
        Public Function SQLtoVB(ByVal v As Object) As GBString
            SQLtoVB = New GBString
            SQLtoVB.SQLToVB(v)
        End Function

    End Module

End Namespace
