Imports System.IO
Imports Microsoft.Win32

Namespace GBasic

    ''' <summary>
    ''' GBasic's global services. Every way the parts reach GB (GBGlobal.GB, an instance's GB,
    ''' GBasic.GB, bare GB) gives the one shared object: the installation's folders, the active
    ''' season, GBasic's settings, the shared error, and the file, folder, zip and number helpers.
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
        ''' <summary>The help files: G7Path\Help.</summary>
        Public GHelpPath As String = ""
        ''' <summary>A scratch folder of this machine, made and removed whole by its users: GLocalPath\Temp.</summary>
        Public Temp As String = ""
        ''' <summary>The drive of the exchange disk, ending in a separator (GBasic.ini [Parameters] Drive).</summary>
        Public Drive As String = ""

        ''' <summary>The active season (GPath\INI\GSeason.ini [Season] Code and Label).</summary>
        Public ActiveSeasonCode As String = ""
        Public ActiveSeasonLabel As String = ""
        ''' <summary>GBasic.ini [Database] Language.</summary>
        Public Language As String = ""
        ''' <summary>The login for database servers: Init's arguments, else GBasic.ini [Database] UserName and Password.</summary>
        Public UserName As String = ""
        Public Password As String = ""
        ''' <summary>The kind of the main database: GBasic.ini [Database] DriverType, ACCESS or another (SQL Server).</summary>
        Public DBDriverType As GDeclaration.EDBDriverType = GDeclaration.EDBDriverType.EAccess

        ''' <summary>The error every component fills and shows.</summary>
        Public ReadOnly [Error] As New GError
        ''' <summary>GBasic's settings file (GPath\INI\GBasic.ini once Init has run).</summary>
        Public ReadOnly Config As New GConfig
        Public ReadOnly FSystem As New GFSystem
        Public ReadOnly Dongle As New GDongle

        Private mLastRef As Double

        ''' <summary>True once Init has succeeded: the components that start GB themselves when needed look at it.</summary>
        Friend Initialized As Boolean

        ''' <summary>
        ''' Reads the installation's folders again (GG7), then, with readSettings, GBasic.ini and the
        ''' active season of GPath. userName and password, when given, are the database login.
        ''' False (GB.Error filled) when the installation folder or the season folder is not there.
        ''' </summary>
        Public Function Init(Optional ByVal readSettings As Boolean = True, Optional ByVal userName As String = "", Optional ByVal password As String = "") As Boolean
            G7Path = GG7.GetPath("G7PATH")
            GPath = GG7.GetPath("GPATH")
            GCurrentPath = GG7.GetPath("GCURRENTPATH")
            GLocalPath = GG7.GetPath("GLOCALPATH")
            Initialized = False
            GHelpPath = G7Path & "\Help"
            Temp = GLocalPath & "\Temp"
            For Each p In {New With {.Name = "G7PATH", .Value = G7Path}, New With {.Name = "GPATH", .Value = GPath}}
                If p.Value = "" OrElse Not Directory.Exists(GGBasic.NativePath(p.Value)) Then
                    [Error].InitWithString("Folder not found", GDeclaration.EErrorLevel.ECritical, "GBGlobal", "Init", p.Name & "=" & p.Value)
                    Return False
                End If
            Next
            If readSettings Then
                Dim s As String = ""
                Config.Init(GPath & "\INI\GBasic.ini")
                Config.ReadString("Database", "Language", "", Language)
                Config.ReadString("Database", "UserName", "", Me.UserName)
                Config.ReadString("Database", "Password", "", Me.Password)
                Config.ReadString("Database", "DriverType", "ACCESS", s)
                DBDriverType = If(UCase(s) = "ACCESS", GDeclaration.EDBDriverType.EAccess, GDeclaration.EDBDriverType.ESQLServer)
                Config.ReadString("Parameters", "Drive", "A:\", Drive)
                Config.ReadBoolean("Parameters", "NewCashDesk", False, GGBasic.IsNewCashDesk)
                Dim season As New GConfig(GPath & "\INI\GSeason.ini")
                season.ReadString("Season", "Code", "", ActiveSeasonCode)
                season.ReadString("Season", "Label", "", ActiveSeasonLabel)
            End If
            If userName <> "" Then Me.UserName = userName
            If password <> "" Then Me.Password = password
            Initialized = True
            Return True
        End Function

        ''' <summary>Fills GB.Error with a start-up failure, traces it and shows it in a message box.</summary>
        Public Sub ErrorInitMessage(ByVal text As String, ByVal cls As String, ByVal method As String, Optional ByVal info As String = "")
            [Error].InitWithString(text, GDeclaration.EErrorLevel.ECritical, cls, method, info)
            Call New GBasicCS.GTrace(GBasicCS.TraceSourceEnum.Tool).Print(GBasicCS.TraceLevel.Error, [Error].ToString())
            MsgBox(text, MsgBoxStyle.Critical, cls)
        End Sub

        ''' <summary>
        ''' A new reference, unique and rising: the milliseconds since 2000 on this clock, or one more
        ''' than the last reference when the clock has not moved on.
        ''' </summary>
        Public Function InternalRef() As Double
            SyncLock Me
                Dim ref As Double = Math.Floor((Now - #1/1/2000#).TotalMilliseconds)
                If ref <= mLastRef Then ref = mLastRef + 1
                mLastRef = ref
                Return ref
            End SyncLock
        End Function

        ' ---- text and numbers -------------------------------------------------------------

        ''' <summary>Text for a quoted report formula: quotes doubled.</summary>
        Public Function VBtoCR(ByVal text As String) As String
            Return New GBString(text).VBtoCR()
        End Function

        ''' <summary>text padded with spaces to width characters (longer text stays whole), to line up labels.</summary>
        Public Function Tabul(ByVal text As String, ByVal width As Short) As String
            Return (text & "").PadRight(width)
        End Function

        Public Function ReplaceAllSubString(ByVal text As String, ByVal find As String, ByVal replacement As String) As String
            Return Replace(text & "", find, replacement)
        End Function

        ''' <summary>value rounded to digits decimals, halves away from zero.</summary>
        Public Function RoundDouble(ByVal value As Double, ByVal digits As Integer) As Double
            Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>Equality of two amounts computed in floating point (closer than 1E-7).</summary>
        Public Function IsDoubleEQ(ByVal a As Double, ByVal b As Double) As Boolean
            Return Math.Abs(a - b) < 0.0000001
        End Function

        ''' <summary>The item of a VB Collection under key, Nothing when the key is not there.</summary>
        Public Function FindColItem(ByVal col As Collection, ByVal key As String) As Object
            If col Is Nothing OrElse Not col.Contains(key) Then Return Nothing
            Return col(key)
        End Function

        ''' <summary>
        ''' Stores the number of the last ticket produced on this machine (registry:
        ''' HKEY_CURRENT_USER\Software\GBasic, LastTicketProduced); 0 clears it.
        ''' </summary>
        Public Function LastTicketProducedStore(ByVal number As Integer) As Boolean
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\GBasic")
                k.SetValue("LastTicketProduced", number)
            End Using
            Return True
        End Function

        ''' <summary>The lock key of the licence key (dongle) plugged into this machine; False when none is.</summary>
        Public Function LockKey(ByRef key As GBString) As Boolean
            If key Is Nothing Then key = New GBString
            Return Dongle.LockKey(key)
        End Function

        ' ---- paths --------------------------------------------------------------------------

        ''' <summary>
        ''' directory and file joined by one \ ("C:\G7" and "ini\a.ini" or "\ini\a.ini" give
        ''' "C:\G7\ini\a.ini"); without file, directory ending in \.
        ''' </summary>
        Public Function ConcatDirectoryFile(ByVal directory As String, Optional ByVal file As String = "") As String
            Return (directory & "").TrimEnd("\"c, "/"c) & "\" & (file & "").TrimStart("\"c, "/"c)
        End Function

        ''' <summary>
        ''' Splits path: for a folder that is there, fileName "" and dirName its own name; otherwise
        ''' fileName its last part and dirName the name of the folder holding it.
        ''' </summary>
        Public Sub AnalyzePath(ByVal path As String, ByRef fileName As String, ByRef dirName As String)
            Dim p As String = GGBasic.NativePath(path).TrimEnd(IO.Path.DirectorySeparatorChar)
            If IO.Directory.Exists(p) Then
                fileName = ""
                dirName = IO.Path.GetFileName(p)
            Else
                fileName = IO.Path.GetFileName(p)
                dirName = IO.Path.GetFileName(IO.Path.GetDirectoryName(p))
            End If
        End Sub

        ''' <summary>True for a network path (\\server\share) or a path on a network drive.</summary>
        Public Function PathIsRemote(ByVal path As String) As Boolean
            Dim p As String = path & ""
            If p.StartsWith("\\") OrElse p.StartsWith("//") Then Return True
            Dim root As String = IO.Path.GetPathRoot(GGBasic.NativePath(p))
            Return root <> "" AndAlso IO.Directory.Exists(root) AndAlso New DriveInfo(root).DriveType = DriveType.Network
        End Function

        ''' <summary>True when the folder is there; with testWrite a file must also be writable in it.</summary>
        Public Function DirIsAccessible(ByVal path As String, Optional ByVal testWrite As Boolean = False) As Boolean
            Dim drive As New GDrive
            drive.Value = path
            Return IO.Directory.Exists(GGBasic.NativePath(path)) AndAlso drive.IsAccessible(testWrite, False, False)
        End Function

        ''' <summary>True when the file is there; with testWrite it must also open for writing.</summary>
        Public Function FileIsAccessible(ByVal path As String, Optional ByVal testWrite As Boolean = False) As Boolean
            Dim p As String = GGBasic.NativePath(path)
            If Not File.Exists(p) Then Return False
            If Not testWrite Then Return True
            Return Run(Sub() File.Open(p, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose(), "FileIsAccessible", path)
        End Function

        ' ---- files and folders -------------------------------------------------------------

        ''' <summary>Makes the folder and those above it; True when it is there afterwards.</summary>
        Public Function MakeDirectory(ByVal path As String) As Boolean
            Return Run(Sub() IO.Directory.CreateDirectory(GGBasic.NativePath(path)), "MakeDirectory", path)
        End Function

        ''' <summary>Removes the folder with all it holds (a linked folder inside loses its link only).</summary>
        Public Function DeleteAllDirectory(ByVal path As String) As Boolean
            Return Run(Sub() DeleteTree(GGBasic.NativePath(path)), "DeleteAllDirectory", path)
        End Function

        ''' <summary>Deletes the files of the folder that match mask, except those named in keep (a VB Collection of names).</summary>
        Public Function DeleteFilesInDirectory(ByVal path As String, ByVal mask As String, ByVal keep As Collection) As Boolean
            Return Run(Sub()
                           For Each f As String In GDirectory.ListFiles(path, mask, False)
                               Dim name As String = IO.Path.GetFileName(f)
                               If keep Is Nothing OrElse Not keep.Cast(Of Object).Any(Function(k) String.Equals(CStr(k), name, StringComparison.OrdinalIgnoreCase)) Then File.Delete(f)
                           Next
                       End Sub, "DeleteFilesInDirectory", path)
        End Function

        ''' <summary>Removes every sub-folder of the folder, keeping its own files.</summary>
        Public Function DeleteDirInDirectory(ByVal path As String) As Boolean
            Return Run(Sub()
                           For Each d As String In IO.Directory.GetDirectories(GGBasic.NativePath(path))
                               DeleteTree(d)
                           Next
                       End Sub, "DeleteDirInDirectory", path)
        End Function

        Public Function CopyFile(ByVal source As String, ByVal destination As String, Optional ByVal overwrite As Boolean = False) As Boolean
            Return Run(Sub() File.Copy(GGBasic.NativePath(source), GGBasic.NativePath(destination), overwrite), "CopyFile", source)
        End Function

        ''' <summary>Copies the files of source that match mask into destination (made when missing).</summary>
        Public Function CopyFilesInDirectory(ByVal source As String, ByVal destination As String, ByVal mask As String, Optional ByVal overwrite As Boolean = True) As Boolean
            Return CopyTree(source, destination, mask, overwrite, False)
        End Function

        ''' <summary>Copies the files of source that match mask, and all its sub-folders, into destination.</summary>
        Public Function CopyAllDirectory(ByVal source As String, ByVal destination As String, ByVal mask As String, ByVal overwrite As Boolean) As Boolean
            Return CopyTree(source, destination, mask, overwrite, True)
        End Function

        Private Function CopyTree(ByVal source As String, ByVal destination As String, ByVal mask As String, ByVal overwrite As Boolean, ByVal recurse As Boolean) As Boolean
            Dim src As String = GGBasic.NativePath(source).TrimEnd(IO.Path.DirectorySeparatorChar)
            Dim dst As String = GGBasic.NativePath(destination)
            Return Run(Sub()
                           IO.Directory.CreateDirectory(dst)
                           For Each f As String In GDirectory.ListFiles(src, mask, recurse)
                               Dim target As String = IO.Path.Combine(dst, f.Substring(src.Length + 1))
                               IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
                               File.Copy(f, target, overwrite)
                           Next
                       End Sub, "CopyAllDirectory", source)
        End Function

        Private Shared Sub DeleteTree(ByVal folder As String)
            If Not IO.Directory.Exists(folder) Then Exit Sub
            For Each d As String In IO.Directory.GetDirectories(folder)
                If (File.GetAttributes(d) And FileAttributes.ReparsePoint) <> 0 Then File.Delete(d) Else DeleteTree(d)
            Next
            For Each f As String In IO.Directory.GetFiles(folder)
                File.SetAttributes(f, FileAttributes.Normal)
                File.Delete(f)
            Next
            IO.Directory.Delete(folder)
        End Sub

        ' ---- zip ------------------------------------------------------------------------------

        ''' <summary>
        ''' Zips the files (paths or patterns) into zipFile with the options of GZip.ZIPFiles; False
        ''' with GB.Error filled when GZip answers an error code.
        ''' </summary>
        Public Function ZIPFiles(ByVal comment As String, ByVal files As GCollectionString, ByVal zipFile As String, ByVal recursePatterns As Boolean, ByVal recurseFolders As Boolean, ByVal relative As Boolean, ByVal exclude As String, ByVal password As String, ByVal factor As GDeclaration.EZipFactor, ByVal append As Boolean) As Boolean
            Dim list As String = String.Join(" ", files.Select(Function(f) """" & f & """"))
            Dim rc As Short = New GZip().ZIPFiles(comment, list, zipFile, recursePatterns, recurseFolders, relative, exclude, password, factor, append)
            If rc = GZip.ZE_OK Then Return True
            [Error].InitWithString("Zip failed", GDeclaration.EErrorLevel.EError, "GBGlobal", "ZIPFiles", zipFile, "", rc)
            Return False
        End Function

        ''' <summary>Unzips into destination the entries matching mask; comment gets the archive's comment.</summary>
        Public Function UnZIPFiles(ByVal zipFile As String, ByVal destination As String, ByVal mask As String, ByRef comment As String) As Boolean
            Dim rc As Short = New GZip().UnZIPFiles(zipFile, destination, mask, comment)
            If rc = GZip.ZE_OK Then Return True
            [Error].InitWithString("Unzip failed", GDeclaration.EErrorLevel.EError, "GBGlobal", "UnZIPFiles", zipFile, "", rc)
            Return False
        End Function

        ''' <summary>Runs a file job; an I/O failure fills GB.Error and gives False.</summary>
        Private Function Run(ByVal job As Action, ByVal method As String, ByVal path As String) As Boolean
            Try
                job()
                Return True
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                [Error].InitWithString(ex.Message, GDeclaration.EErrorLevel.EError, "GBGlobal", method, path)
                Return False
            End Try
        End Function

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
