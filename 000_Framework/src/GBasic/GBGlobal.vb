Namespace GBasic

    ''' <summary>
    ''' GBasic's global services. Every way the parts reach GB (GBGlobal.GB, an instance's GB,
    ''' GBasic.GB, bare GB) gives the one shared object.
    ''' </summary>
    Public Class GBGlobal

        Private Shared ReadOnly mGB As New GBGlobal

        Public Shared ReadOnly Property GB() As GBGlobal
            Get
                Return mGB
            End Get
        End Property

        ''' <summary>The installation: programs, message files, model databases.</summary>
        Public G7Path As String = GG7.GetPath("G7PATH")
        ''' <summary>The active season's data (DB, INI).</summary>
        Public GPath As String = GG7.GetPath("GPATH")
        Public GCurrentPath As String = GG7.GetPath("GCURRENTPATH")
        ''' <summary>This machine's data (LocalDB, LocalINI, Admin).</summary>
        Public GLocalPath As String = GG7.GetPath("GLOCALPATH")

        ''' <summary>SQL expressions per driver (GB.SQLConverter.GTrim(driver, expr)...).</summary>
        Public ReadOnly SQLConverter As New GSQLConverter

        ''' <summary>
        ''' A predicate on column for a criterion the user typed, without leading AND/OR: a comma list
        ''' gives col IN ('a','b'), a value with the % or _ wildcards col LIKE 'v' (* and ? are turned
        ''' into them first unless translate is False), any other col = 'v'; isEqual False gives
        ''' NOT IN, NOT LIKE and &lt;&gt;.
        ''' </summary>
        Public Function CreateSQLLimitation(ByVal isEqual As Boolean, ByVal column As String, ByVal value As String, Optional ByVal translate As Boolean = True) As String
            If InStr(value, ",") > 0 Then Return column & If(isEqual, " IN (", " NOT IN (") & PrepareEnumCriteria(value) & ")"
            Dim v As New GBString(value)
            If translate Then v.Value = v.TranslateLikeCriteria(False)
            If InStr(v.Value, "%") > 0 OrElse InStr(v.Value, "_") > 0 Then Return column & If(isEqual, " LIKE ", " NOT LIKE ") & v.VBtoSQL() & " "
            Return column & If(isEqual, v.VBtoSQLEgal(), v.VBtoSQLDiff())
        End Function

        ''' <summary>A comma list typed by the user as the items of an IN ( ): 'a','b' (items trimmed).</summary>
        Public Function PrepareEnumCriteria(ByVal list As String) As String
            Dim items As New List(Of String)
            For Each item As String In Split(list, ",")
                items.Add(New GBString(Trim(item)).VBtoSQL())
            Next
            Return Join(items.ToArray(), ",")
        End Function

        ''' <summary>
        ''' A comma list of tickets (code then two-digit usage, e.g. ABC05) as the ticket codes of an
        ''' IN ( ): 'ABC','XYZ'. An item without a two-digit usage is its own code.
        ''' </summary>
        Public Function PrepareTicketEnumCriteria(ByVal list As String) As String
            Dim items As New List(Of String)
            For Each item As String In Split(list, ",")
                Dim code As String = Trim(item)
                If Len(code) > 2 AndAlso Right(code, 2) Like "##" Then code = Left(code, Len(code) - 2)
                items.Add(New GBString(code).VBtoSQL())
            Next
            Return Join(items.ToArray(), ",")
        End Function

        ''' <summary>
        ''' Compacts the Access file at path in place. A missing file counts as done when
        ''' missingIsDone is True (a company's database may live on SQL Server instead).
        ''' </summary>
        Public Function CompactDatabase(ByVal path As String, ByVal missingIsDone As Boolean) As Boolean
            Dim file As String = SqlStandIn.SqliteDb.NativePath(path)
            If Not IO.File.Exists(file) Then Return missingIsDone
            Dim compacted As String = file & ".compact"
            Try
                If IO.File.Exists(compacted) Then IO.File.Delete(compacted)
                Call New DAO.DBEngine().CompactDatabase(file, compacted)
                IO.File.Delete(file)
                IO.File.Move(compacted, file)
                Return True
            Catch ex As Exception
                GMDB.ReportError(ex)
                Return False
            End Try
        End Function

    End Class

End Namespace
