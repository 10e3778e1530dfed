' Stand-in for the online sale channel of the vending machines (the remote service that 002's
' GAutomat.GDTAConfigurator talks to): an HTTP server on this machine serving each point of sale's
' configuration and catalogs from a data folder, and recording which catalogs are enabled for sale.
'
'   SaleChannel <data folder> [<prefix>, default http://localhost:8085/salechannel/]
'
' Data folder: <short name>\users.txt (user=password lines), <short name>\<point of sale>\config.txt (Key=Value
' lines), catalogs.txt (Id;Name lines), enabled.txt (the ids enabled for sale, one a line; written by the server).
' Requests (plain text, UTF-8), each with the query shortName, userName, password, pointOfSale:
'   GET config    the point of sale's config.txt
'   GET catalogs  Id;Name;1|0 lines (1: enabled for sale)
'   GET stamp     a stamp of config.txt and catalogs.txt, changing when either changes
'   POST enabled  the body's ids (one a line) become the catalogs enabled for sale
' A wrong short name, user name or password gets 401, an unknown point of sale 404, each with its message.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text

Module SaleChannel

    Private mData As String

    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: SaleChannel <data folder> [<prefix>]")
            Return 2
        End If
        mData = Path.GetFullPath(args(0))
        Dim prefix As String = If(args.Length > 1, args(1), "http://localhost:8085/salechannel/")
        If Not prefix.EndsWith("/") Then prefix &= "/"
        Dim listener As New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("Sale channel listening at " & prefix & " on " & mData)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim status As Integer = 200
            Dim answer As String
            Try
                answer = Serve(context.Request, status)
            Catch ex As Exception
                status = 500
                answer = ex.Message
            End Try
            Console.WriteLine(context.Request.HttpMethod & " " & context.Request.Url.AbsolutePath & " " & status)
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(answer)
            context.Response.StatusCode = status
            context.Response.ContentType = "text/plain; charset=utf-8"
            context.Response.ContentLength64 = bytes.Length
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Function

    Private Function Serve(ByVal request As HttpListenerRequest, ByRef status As Integer) As String
        Dim q = request.QueryString
        Dim channel As String = Folder(mData, q("shortName"))
        Dim password As String = Nothing
        If channel IsNot Nothing AndAlso File.Exists(Path.Combine(channel, "users.txt")) Then
            For Each line As String In File.ReadAllLines(Path.Combine(channel, "users.txt"))
                If line.StartsWith(q("userName") & "=") Then password = line.Substring(line.IndexOf("="c) + 1)
            Next
        End If
        If password Is Nothing OrElse password <> q("password") Then
            status = 401
            Return "Wrong short name, user name or password."
        End If
        Dim pos As String = Folder(channel, q("pointOfSale"))
        If pos Is Nothing Then
            status = 404
            Return "Unknown point of sale " & q("pointOfSale") & "."
        End If
        Dim ids As New List(Of String)
        For Each line As String In File.ReadAllLines(Path.Combine(pos, "catalogs.txt"))
            If line.Contains(";") Then ids.Add(line.Split(";"c)(0))
        Next
        Dim enabledFile As String = Path.Combine(pos, "enabled.txt")
        Dim enabled As New List(Of String)
        If File.Exists(enabledFile) Then enabled.AddRange(File.ReadAllLines(enabledFile))

        Select Case request.HttpMethod & " " & request.Url.Segments.Last()
            Case "GET config"
                Return File.ReadAllText(Path.Combine(pos, "config.txt"))
            Case "GET catalogs"
                Dim text As New StringBuilder
                For Each line As String In File.ReadAllLines(Path.Combine(pos, "catalogs.txt"))
                    If line.Contains(";") Then text.AppendLine(line & ";" & If(enabled.Contains(line.Split(";"c)(0)), "1", "0"))
                Next
                Return text.ToString()
            Case "GET stamp"
                Using sha As SHA1 = SHA1.Create()
                    Dim data() As Byte = File.ReadAllBytes(Path.Combine(pos, "config.txt")).Concat(File.ReadAllBytes(Path.Combine(pos, "catalogs.txt"))).ToArray()
                    Return BitConverter.ToString(sha.ComputeHash(data)).Replace("-", "")
                End Using
            Case "POST enabled"
                Dim body As String
                Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
                    body = reader.ReadToEnd()
                End Using
                Dim chosen() As String = body.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each id As String In chosen
                    If Not ids.Contains(id) Then
                        status = 404
                        Return "Unknown catalog " & id & "."
                    End If
                Next
                File.WriteAllLines(enabledFile, chosen)
                Return chosen.Length & " catalogs enabled for sale."
        End Select
        status = 404
        Return "Unknown request " & request.HttpMethod & " " & request.Url.AbsolutePath & "."
    End Function

    ''' <summary>The subfolder of that name (a plain name, no path); Nothing when there is none.</summary>
    Private Function Folder(ByVal parent As String, ByVal name As String) As String
        If String.IsNullOrEmpty(name) OrElse name <> Path.GetFileName(name) OrElse name.StartsWith(".") Then Return Nothing
        Dim f As String = Path.Combine(parent, name)
        Return If(Directory.Exists(f), f, Nothing)
    End Function

End Module
