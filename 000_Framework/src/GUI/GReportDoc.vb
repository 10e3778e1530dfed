Imports System.Windows.Forms
Imports GBasic

Namespace GUI

    ''' <summary>
    ''' A report as the reports fill it before handing it to the report engine: its file, title,
    ''' formulas ("Name='text'"), parameters ("Name;value;TRUE"), graphs, section formats, the
    ''' data source of its tables (Connect "DSN=...") and where it goes. Action = 1 prints it: the
    ''' engine reads the tables of the data source as the report file lays them out, and shows
    ''' them in a window (Destination 0) or writes them to GLocalPath\Temp\&lt;report file name&gt;.txt.
    ''' The arrays are fields so that both FFormulas(i) = s and set_FFormulas(i, s) work.
    ''' </summary>
    Public Class GReportDoc

        Private Const Slots As Integer = 100

        Public FFormulas(Slots) As String
        Public ParameterFields(Slots) As String
        Public SectionFormat(Slots) As String
        Public GraphType(Slots) As String
        Public GraphText(Slots) As String

        Public ReportTitle As String = ""
        Public WindowTitle As String = ""
        Public ReportFileName As String = ""
        Public SubreportToChange As String = ""
        Public Connect As String = ""
        Public Destination As Short
        Public WindowState As FormWindowState
        Public MSMail_Subject As String = ""
        Public MailServer As String = ""
        Public MailPort As Object
        Public MailAddress As String = ""
        Public MailAttachment As String = ""
        Public MailLogin As String = ""
        Public MailPassword As String = ""
        Public MailSSL As Object

        Public Sub set_FFormulas(ByVal i As Short, ByVal s As String)
            FFormulas(i) = s
        End Sub

        Public Sub Set_SectionFormat(ByVal i As Short, ByVal s As String)
            SectionFormat(i) = s
        End Sub

        Public Sub set_GraphType(ByVal i As Short, ByVal s As String)
            GraphType(i) = s
        End Sub

        Public Sub set_GraphText(ByVal i As Short, ByVal s As String)
            GraphText(i) = s
        End Sub

        ''' <summary>Clears formulas, parameters, graphs, section formats and titles.</summary>
        Public Sub Reset()
            For Each a In {FFormulas, ParameterFields, SectionFormat, GraphType, GraphText}
                Array.Clear(a, 0, a.Length)
            Next
            ReportTitle = ""
            WindowTitle = ""
            SubreportToChange = ""
        End Sub

        ''' <summary>The mail the report is sent by when it goes to mail: its server, address, attachment and account.</summary>
        Public Sub SetMailParam(ByVal server As String, ByVal port As Object, ByVal mail As String, ByVal attachment As String, ByVal login As String, ByVal password As String, ByVal ssl As Object)
            MailServer = server
            MailPort = port
            MailAddress = mail
            MailAttachment = attachment
            MailLogin = login
            MailPassword = password
            MailSSL = ssl
        End Sub

        ''' <summary>1 prints the report (see the class); any other value does nothing.</summary>
        Public Property Action() As Short
            Get
                Return 0
            End Get
            Set(ByVal value As Short)
                If value <> 1 Then Return
                Dim dsn As New GDsn
                Dim name As String = ""
                For Each part In Connect.Split(";"c)
                    If part.Trim().ToUpperInvariant().StartsWith("DSN=") Then name = part.Trim().Substring(4)
                Next
                If Not dsn.Find(name, GBasic.GDeclaration.EDBDriverType.EAccess) Then
                    GBGlobal.GB.Error.InitWithString("Data source " & name & " not found.", GBasic.GDeclaration.EErrorLevel.ECritical, "GReportDoc", "Action", Connect)
                    Throw New InvalidOperationException("Data source " & name & " not found.")
                End If
                Dim output As String = GBGlobal.GB.GLocalPath & "\Temp\" & IO.Path.GetFileNameWithoutExtension(ReportFileName.Replace("\"c, "/"c)) & ".txt"
                Call ReportEngine.ReportEngine.Print(ReportFileName, dsn.AccessDBQ, ReportTitle, WindowTitle, FFormulas, ParameterFields, Destination, output)
            End Set
        End Property

    End Class

End Namespace
